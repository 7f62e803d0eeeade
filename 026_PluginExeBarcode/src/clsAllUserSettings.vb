' Exposes one shared settings store and three barcode controls (QR code, Code128, Code39) as a
' single object whose properties a property grid can show and edit. Each barcode property reads
' and writes straight through to the matching control, so an edit takes effect on the control at
' once. Any setter that actually changes a value raises one shared dirty flag. LoadSettings copies
' stored values onto the controls, and SaveSettings copies them back and persists them. The shared
' SettingsDefault routine seeds missing keys, so every key that LoadSettings reads can be present
' before an instance is built.
Option Strict On
Option Explicit On

Imports System.IO
Imports GalbeVex
Imports Infragistics.Win.DataVisualization
Imports MelneNorSettings
Imports System.ComponentModel

''' <summary>
''' Serializable applies to the instance fields, but the store field is marked NonSerialized, so a
''' serialized copy carries the barcode references and the flag but no store. A deserialized copy
''' cannot load, save or report its path until a store is set again.
''' </summary>
<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' XmlEnum maps each member to its numeric text, so XML serialization writes "0" to "3" rather
    ''' than the member name. Renaming a member keeps existing XML readable. Changing a number does
    ''' not.
    ''' </summary>
    Public Enum enum_CopyToClipboardMode
        <System.Xml.Serialization.XmlEnum("0")>
        <Description("Off")>
        Off = 0

        <System.Xml.Serialization.XmlEnum("1")>
        <Description("File")>
        File = 1

        <System.Xml.Serialization.XmlEnum("2")>
        <Description("Directory")>
        Directory = 2

        <System.Xml.Serialization.XmlEnum("3")>
        <Description("Picture")>
        Picture = 3
    End Enum

#Region "Public Fields"
    ''' <summary>
    ''' Dirty flag shared by every setter. Only LoadSettings and SaveSettings clear it, and each
    ''' does so only when it gets through all its steps without an exception.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Key/value store that every value is loaded from and saved to. The constructor supplies it,
    ''' and this class never replaces it.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' The barcode controls are class instances, so these fields point at the caller's own
    ''' controls. Every property below changes the visible control directly, not a copy.
    ''' </summary>
    Private _QRCode As UltraQRCodeBarcode
    Private _Code128 As UltraCode128Barcode
    Private _Code39 As UltraCode39Barcode

    ''' <summary>
    ''' This is the only setting held in this class rather than on a control, so LoadSettings and
    ''' SaveSettings handle it as a plain field.
    ''' </summary>
    Private _CopyToClipboardMode As enum_CopyToClipboardMode
#End Region

#Region "New"
    ''' <summary>
    ''' ByRef lets the callee reassign the caller's variables, but nothing here does. The fields
    ''' simply keep the same control objects the caller holds.
    ''' </summary>
    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings,
                   ByRef QRCode As UltraQRCodeBarcode,
                   ByRef Code128 As UltraCode128Barcode,
                   ByRef Code39 As UltraCode39Barcode)
        _MelneNorSettings = objMelneNorSettings
        _QRCode = QRCode
        _Code128 = Code128
        _Code39 = Code39
        ' Loading here overwrites whatever the caller had set on the three controls with stored
        ' values. The store should therefore already hold every key, for example after
        ' SettingsDefault has run on it.
        LoadSettings()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Display text and description both use the property name as their key, and Category places
    ''' the entry in the "General" group of the grid. The same pattern repeats on every property
    ''' below.
    ''' </summary>
    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <CategoryAttribute("General"), LocalizedDisplayModeAttribute("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

    <DisplayName("CopyToClipboardMode")>
    <Description("CopyToClipboardMode")>
    <CategoryAttribute("General"), LocalizedDisplayModeAttribute("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property CopyToClipboardMode As enum_CopyToClipboardMode
        Get
            Return _CopyToClipboardMode
        End Get

        Set
            ' Setter pattern used by every editable property: the value is stored and the flag
            ' raised only when it differs. Assigning the current value again leaves HasChanges
            ' False.
            If Not _CopyToClipboardMode = Value Then
                _CopyToClipboardMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    '##########################################################
    '##########################################################
    '################################# QRCode

    <DisplayName("QRCode_BarsFillMode")>
    <Description("QRCode_BarsFillMode")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property QRCode_BarsFillMode As BarsFillMode
        Get
            ' No value is cached here. The getter always reports the control's live state,
            ' including changes made to the control by code outside this class.
            Return _QRCode.BarsFillMode
        End Get
        Set
            ' Comparing first avoids a redundant assignment on the control as well as a false
            ' dirty flag.
            If Not _QRCode.BarsFillMode = Value Then
                _QRCode.BarsFillMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_EncodingMode")>
    <Description("QRCode_EncodingMode")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("202")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property QRCode_EncodingMode As EncodingMode
        Get
            Return _QRCode.EncodingMode
        End Get
        Set
            If Not _QRCode.EncodingMode = Value Then
                _QRCode.EncodingMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_ErrorCorrectionLevel")>
    <Description("QRCode_ErrorCorrectionLevel")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("203")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property QRCode_ErrorCorrectionLevel As QRCodeErrorCorrectionLevel
        Get
            Return _QRCode.ErrorCorrectionLevel
        End Get
        Set
            If Not _QRCode.ErrorCorrectionLevel = Value Then
                _QRCode.ErrorCorrectionLevel = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_SizeVersion")>
    <Description("QRCode_SizeVersion")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("204")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property QRCode_SizeVersion As SizeVersion
        Get
            Return _QRCode.SizeVersion
        End Get
        Set
            If Not _QRCode.SizeVersion = Value Then
                _QRCode.SizeVersion = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_Stretch")>
    <Description("QRCode_Stretch")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("205")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property QRCode_Stretch As Windows.Media.Stretch
        Get
            Return _QRCode.Stretch
        End Get
        Set
            If Not _QRCode.Stretch = Value Then
                _QRCode.Stretch = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_WidthToHeightRatio")>
    <Description("QRCode_WidthToHeightRatio")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("206")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property QRCode_WidthToHeightRatio As Double
        Get
            Return _QRCode.WidthToHeightRatio
        End Get
        Set(value As Double)
            ' Doubles are compared exactly, so 1.0 against 1.0000001 counts as a change and raises
            ' the flag.
            If Not _QRCode.WidthToHeightRatio = value Then
                _QRCode.WidthToHeightRatio = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_XDimension")>
    <Description("QRCode_XDimension")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("207")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property QRCode_XDimension As Double
        Get
            Return _QRCode.XDimension
        End Get
        Set(value As Double)
            If Not _QRCode.XDimension = value Then
                _QRCode.XDimension = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_Data")>
    <Description("QRCode_Data")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("208")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property QRCode_Data As String
        Get
            Return _QRCode.Data
        End Get
        Set(value As String)
            ' In Visual Basic, string "=" treats Nothing and "" as equal, so switching Data
            ' between them is not recorded as a change.
            If Not _QRCode.Data = value Then
                _QRCode.Data = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("QRCode_Size")>
    <Description("QRCode_Size")>
    <CategoryAttribute("QRCode"), LocalizedDisplayModeAttribute("209")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property QRCode_Size As Drawing.Size
        Get
            Return _QRCode.Size
        End Get
        Set(value As Drawing.Size)
            ' Drawing.Size is a structure, so "=" compares Width and Height. Setting 190x190 over
            ' 190x190 raises nothing, while 190x191 does.
            If Not _QRCode.Size = value Then
                _QRCode.Size = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    '######################################################
    '######################################################
    '########################## Code128

    <DisplayName("Code128_ShowText")>
    <Description("Code128_ShowText")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("301")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property Code128_ShowText As Boolean
        Get
            ' The Code128 group mirrors the QR group but adds ShowText and CodeType, and it has no
            ' EncodingMode, ErrorCorrectionLevel or SizeVersion.
            Return _Code128.ShowText
        End Get
        Set
            If Not _Code128.ShowText = Value Then
                _Code128.ShowText = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_BarsFillMode")>
    <Description("Code128_BarsFillMode")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("302")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property Code128_BarsFillMode As BarsFillMode
        Get
            Return _Code128.BarsFillMode
        End Get
        Set
            If Not _Code128.BarsFillMode = Value Then
                _Code128.BarsFillMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_CodeType")>
    <Description("Code128_CodeType")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("303")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property Code128_CodeType As Code128CodeType
        Get
            Return _Code128.CodeType
        End Get
        Set
            If Not _Code128.CodeType = Value Then
                _Code128.CodeType = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_Stretch")>
    <Description("Code128_Stretch")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("304")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property Code128_Stretch As Windows.Media.Stretch
        Get
            Return _Code128.Stretch
        End Get
        Set
            If Not _Code128.Stretch = Value Then
                _Code128.Stretch = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_WidthToHeightRatio")>
    <Description("Code128_WidthToHeightRatio")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("305")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code128_WidthToHeightRatio As Double
        Get
            Return _Code128.WidthToHeightRatio
        End Get
        Set(value As Double)
            If Not _Code128.WidthToHeightRatio = value Then
                _Code128.WidthToHeightRatio = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_XDimension")>
    <Description("Code128_XDimension")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("306")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code128_XDimension As Double
        Get
            Return _Code128.XDimension
        End Get
        Set(value As Double)
            If Not _Code128.XDimension = value Then
                _Code128.XDimension = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_Data")>
    <Description("Code128_Data")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("307")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code128_Data As String
        Get
            Return _Code128.Data
        End Get
        Set(value As String)
            If Not _Code128.Data = value Then
                _Code128.Data = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code128_Size")>
    <Description("Code128_Size")>
    <CategoryAttribute("Code128"), LocalizedDisplayModeAttribute("308")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code128_Size As Drawing.Size
        Get
            Return _Code128.Size
        End Get
        Set(value As Drawing.Size)
            If Not _Code128.Size = value Then
                _Code128.Size = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    '######################################################
    '######################################################
    '########################## Code39

    <DisplayName("Code39_ShowText")>
    <Description("Code39_ShowText")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("401")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property Code39_ShowText As Boolean
        Get
            ' The Code39 group matches Code128 minus CodeType. Each of its keys appears in
            ' LoadSettings, SaveSettings and SettingsDefault, and a new property needs an entry in
            ' all three.
            Return _Code39.ShowText
        End Get
        Set
            If Not _Code39.ShowText = Value Then
                _Code39.ShowText = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_BarsFillMode")>
    <Description("Code39_BarsFillMode")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("402")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property Code39_BarsFillMode As BarsFillMode
        Get
            Return _Code39.BarsFillMode
        End Get
        Set
            If Not _Code39.BarsFillMode = Value Then
                _Code39.BarsFillMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_Stretch")>
    <Description("Code39_Stretch")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("404")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property Code39_Stretch As Windows.Media.Stretch
        Get
            Return _Code39.Stretch
        End Get
        Set
            If Not _Code39.Stretch = Value Then
                _Code39.Stretch = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_WidthToHeightRatio")>
    <Description("Code39_WidthToHeightRatio")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("405")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code39_WidthToHeightRatio As Double
        Get
            Return _Code39.WidthToHeightRatio
        End Get
        Set(value As Double)
            If Not _Code39.WidthToHeightRatio = value Then
                _Code39.WidthToHeightRatio = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_XDimension")>
    <Description("Code39_XDimension")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("406")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code39_XDimension As Double
        Get
            Return _Code39.XDimension
        End Get
        Set(value As Double)
            If Not _Code39.XDimension = value Then
                _Code39.XDimension = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_Data")>
    <Description("Code39_Data")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("407")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code39_Data As String
        Get
            Return _Code39.Data
        End Get
        Set(value As String)
            If Not _Code39.Data = value Then
                _Code39.Data = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Code39_Size")>
    <Description("Code39_Size")>
    <CategoryAttribute("Code39"), LocalizedDisplayModeAttribute("408")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Code39_Size As Drawing.Size
        Get
            Return _Code39.Size
        End Get
        Set(value As Drawing.Size)
            If Not _Code39.Size = value Then
                _Code39.Size = value
                _SettingsChanged = True
            End If
        End Set
    End Property

#End Region

#Region "Functions"
    ''' <summary> returns true, if something changed </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        ' Reports only edits made through this class's setters since the last completed load or
        ' save. Changes made directly on the control objects elsewhere are not counted.
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Assignments run in the order written, so a failure partway leaves earlier controls updated
    ''' and later ones untouched.
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            ' Key strings must match SaveSettings and SettingsDefault character for character. A
            ' mismatch makes the load read a different entry from the one that was saved or
            ' seeded.
            With _MelneNorSettings
                ' The stored object is unboxed to the enum. A value seeded by SettingsDefault is
                ' the enum itself, for example Directory (2), which converts directly.
                _CopyToClipboardMode = CType(.Item("CopyToClipboardMode"), enum_CopyToClipboardMode)
                Me._QRCode.BarsFillMode = CType(.Item("QRCode_BarsFillMode"), BarsFillMode)
                Me._QRCode.EncodingMode = CType(.Item("QRCode_EncodingMode"), EncodingMode)
                _QRCode.ErrorCorrectionLevel = CType(.Item("QRCode_ErrorCorrectionLevel"), QRCodeErrorCorrectionLevel)
                _QRCode.SizeVersion = CType(.Item("QRCode_SizeVersion"), SizeVersion)
                Me._QRCode.Stretch = CType(.Item("QRCode_Stretch"), Windows.Media.Stretch)
                ' CDbl accepts both Integer and Double. SettingsDefault stores the literal 1 as an
                ' Integer, and CDbl turns it into 1.0.
                Me._QRCode.WidthToHeightRatio = CDbl(.Item("QRCode_WidthToHeightRatio"))
                Me._QRCode.XDimension = CDbl(.Item("QRCode_XDimension"))
                Me._QRCode.Data = CStr(.Item("QRCode_Data"))
                ' The stored object must already be a size structure, because CType from Object
                ' performs no parsing. SettingsDefault puts a Drawing.Size of 190x190 here.
                Me._QRCode.Size = CType(.Item("QRCode_Size"), Size)

                Me._Code128.ShowText = CBool(.Item("Code128_ShowText"))
                Me._Code128.BarsFillMode = CType(.Item("Code128_BarsFillMode"), BarsFillMode)
                Me._Code128.CodeType = CType(.Item("Code128_CodeType"), Code128CodeType)
                Me._Code128.Stretch = CType(.Item("Code128_Stretch"), Windows.Media.Stretch)
                Me._Code128.WidthToHeightRatio = CDbl(.Item("Code128_WidthToHeightRatio"))
                Me._Code128.XDimension = CDbl(.Item("Code128_XDimension"))
                Me._Code128.Data = CStr(.Item("Code128_Data"))
                Me._Code128.Size = CType(.Item("Code128_Size"), Size)

                Me._Code39.ShowText = CBool(.Item("Code39_ShowText"))
                Me._Code39.BarsFillMode = CType(.Item("Code39_BarsFillMode"), BarsFillMode)
                Me._Code39.Stretch = CType(.Item("Code39_Stretch"), Windows.Media.Stretch)
                Me._Code39.WidthToHeightRatio = CDbl(.Item("Code39_WidthToHeightRatio"))
                Me._Code39.XDimension = CDbl(.Item("Code39_XDimension"))
                Me._Code39.Data = CStr(.Item("Code39_Data"))
                Me._Code39.Size = CType(.Item("Code39_Size"), Size)
            End With

            ' This runs only after every assignment succeeds. Writing to controls directly
            ' bypasses the setters, so the flag never rose during the load. Clearing it drops any
            ' edits made before the reload.
            _SettingsChanged = False
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the constructor still completes, and the controls
            ' keep whatever mix of old and loaded values they reached.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the live control values, not cached copies, so anything changed on the controls by
    ''' other code is saved too.
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            ' put current Setting into class of StoredVariables
            With _MelneNorSettings
                ' Values are stored as their runtime types (enums, Double, String, Size), which
                ' matches what the CType, CDbl, CStr and CBool calls in LoadSettings expect back.
                .Item("CopyToClipboardMode") = _CopyToClipboardMode

                .Item("QRCode_BarsFillMode") = Me._QRCode.BarsFillMode
                .Item("QRCode_EncodingMode") = _QRCode.EncodingMode
                .Item("QRCode_ErrorCorrectionLevel") = Me._QRCode.ErrorCorrectionLevel
                .Item("QRCode_SizeVersion") = Me._QRCode.SizeVersion
                .Item("QRCode_Stretch") = Me._QRCode.Stretch
                .Item("QRCode_WidthToHeightRatio") = Me._QRCode.WidthToHeightRatio
                .Item("QRCode_XDimension") = Me._QRCode.XDimension
                .Item("QRCode_Data") = Me._QRCode.Data
                .Item("QRCode_Size") = Me._QRCode.Size

                .Item("Code128_ShowText") = Me._Code128.ShowText
                .Item("Code128_BarsFillMode") = Me._Code128.BarsFillMode
                .Item("Code128_CodeType") = Me._Code128.CodeType
                .Item("Code128_Stretch") = Me._Code128.Stretch
                .Item("Code128_WidthToHeightRatio") = Me._Code128.WidthToHeightRatio
                .Item("Code128_XDimension") = Me._Code128.XDimension
                .Item("Code128_Data") = Me._Code128.Data
                .Item("Code128_Size") = Me._Code128.Size

                .Item("Code39_ShowText") = Me._Code39.ShowText
                .Item("Code39_BarsFillMode") = Me._Code39.BarsFillMode
                .Item("Code39_Stretch") = Me._Code39.Stretch
                .Item("Code39_WidthToHeightRatio") = Me._Code39.WidthToHeightRatio
                .Item("Code39_XDimension") = Me._Code39.XDimension
                .Item("Code39_Data") = Me._Code39.Data
                .Item("Code39_Size") = Me._Code39.Size

                ' Writing the entries alone only changes the store in memory. This call is what
                ' persists them, and it runs only after all entries are set.
                .Save()
            End With

            ' no changes yet
            _SettingsChanged = False
        Catch ex As Exception
            ' On failure the flag is not cleared, so HasChanges still reports True and the caller
            ' can try to save again.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call. Later calls find it True and skip the inner block.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Both branches are empty. The controls and the store are not disposed here, so their
        ' lifetime stays with whoever created them.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' This runs even when the object was already disposed, which is harmless because it only
        ' writes True again.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' This class declares no finalizer, so this call only keeps the standard disposable
        ' pattern intact.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary> save standard settings </summary>
    ''' <remarks> for standards always use English !!! </remarks>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        ' Shared so it can prepare a store before any instance exists. It only adds missing keys
        ' and never overwrites a value the user already saved.
        Try
            ' Reusing one variable keeps each key written once per pair of lines, so ContainsKey
            ' and Item always use the same spelling.
            Dim Name As String = ""

            Name = "CopyToClipboardMode"
            ' The default clipboard mode is Directory (2). It takes effect only when the key is
            ' absent, so running this on every start is idempotent.
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = enum_CopyToClipboardMode.Directory


            Name = "QRCode_BarsFillMode"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = BarsFillMode.FillSpace
            Name = "QRCode_EncodingMode"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = EncodingMode.Alphanumeric
            Name = "QRCode_ErrorCorrectionLevel"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = QRCodeErrorCorrectionLevel.Low
            Name = "QRCode_SizeVersion"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = SizeVersion.Version_07
            Name = "QRCode_Stretch"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = Windows.Media.Stretch.None
            Name = "QRCode_WidthToHeightRatio"
            ' An Integer literal is stored here, and LoadSettings converts it with CDbl, so 1
            ' becomes 1.0 on the control.
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 1
            Name = "QRCode_XDimension"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 1
            Name = "QRCode_Data"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = "http://barcode-vendor.example/"
            Name = "QRCode_Size"
            ' Size is stored as a Drawing.Size structure, which LoadSettings turns back into a
            ' size with CType.
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = New System.Drawing.Size(190, 190)


            Name = "Code128_ShowText"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = True
            Name = "Code128_BarsFillMode"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = BarsFillMode.FillSpace
            Name = "Code128_CodeType"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = Code128CodeType.Automatic
            Name = "Code128_Stretch"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = Windows.Media.Stretch.Fill
            Name = "Code128_WidthToHeightRatio"
            ' Here 30 is stored as an Integer, while the XDimension default of 0.5 below is
            ' already a Double. CDbl in LoadSettings accepts both.
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 30
            Name = "Code128_XDimension"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 0.5
            Name = "Code128_Data"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = "Sample Company"
            Name = "Code128_Size"
            ' Nothing in this routine calls Save, so these defaults live only in memory until the
            ' caller, or a later SaveSettings, persists the store.
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = New System.Drawing.Size(300, 60)


            Name = "Code39_ShowText"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = True
            Name = "Code39_BarsFillMode"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = BarsFillMode.FillSpace
            Name = "Code39_Stretch"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = Windows.Media.Stretch.Fill
            Name = "Code39_WidthToHeightRatio"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 30
            Name = "Code39_XDimension"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = 0.5
            Name = "Code39_Data"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = "+15550100123"
            Name = "Code39_Size"
            If Not objSt.ContainsKey(Name) Then objSt.Item(Name) = New System.Drawing.Size(300, 60)

        Catch ex As Exception
            ' Only the message is shown here, while LoadSettings and SaveSettings show the full
            ' exception text. Keys added before the error stay in the store.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
