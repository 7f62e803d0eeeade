' Holds three user-editable settings, two template file paths and an integer CsvEn, and shows them
' in a property grid with localized captions and file pickers. The values are backed by a
' MelneNorSettings store that the constructor receives and reads at once. Property setters raise a
' change flag only when the value really differs. SaveSettings writes the fields back, saves the
' store and clears the flag. The shared SettingsDefault fills any missing keys in a store before
' the store is handed to this class.
Imports System.IO
Imports System.Reflection
Imports GalbeVex
Imports BrariTro
Imports MelneNorSettings

Imports System.ComponentModel

Imports SettingsIface
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

<Serializable(), _
DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements ISettings
    Implements IDisposable

#Region "Members"
    ''' <summary>
    ''' Dirty flag read by HasChanges. The setters set it on a real change, and a successful
    ''' LoadSettings or SaveSettings clears it.
    ''' </summary>
    Private _SettingsChanged As Boolean
    ''' <summary>
    ''' Not written when the object is serialized, and only the constructor assigns it.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
#End Region

#Region "Public Properties"

    'public via stdparameters

    <DisplayName("AllUsersSettingsPath"), _
     Description("AllUsersSettingsPath"), _
     Category("General"), _
     LocalizedDisplayMode("101"), _
     [ReadOnly](False), _
     Browsable(True)> _
    Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            ' Comes straight from the store passed to the constructor, so this fails if that store
            ' is Nothing.
            Return _MelneNorSettings.Path
        End Get
    End Property

    <DisplayName("CsvTpl"), _
     Description("CsvTpl"), _
     Category("Csv"), _
     LocalizedDisplayMode("201"), _
     [ReadOnly](False), _
     Browsable(True), _
     Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor)), _
     LocalizedFileNameEditorAttribute("CSV Files (*.csv)|*.csv", 0, True)> _
    Public Property CsvTpl() As String
        Get
            Return _CsvTpl
        End Get
        Set(ByVal value As String)
            ' The value is compared before it is assigned, so writing back the same value leaves
            ' HasChanges false. VB string comparison treats Nothing and "" as equal, so replacing
            ' Nothing with "" is not counted as a change.
            If _CsvTpl <> value Then
                _CsvTpl = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    Private _CsvTpl As String

    <DisplayName("CsvEn"), _
     Description("CsvEn"), _
     Category("Csv"), _
     LocalizedDisplayMode("202"), _
     [ReadOnly](False), _
     Browsable(True)> _
    Public Property CsvEn() As Integer
        Get
            Return _CsvEn
        End Get
        Set(ByVal value As Integer)
            ' A change flag is raised only for a different number, so reassigning the current
            ' integer does not mark the settings dirty.
            If _CsvEn <> value Then
                _CsvEn = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    Private _CsvEn As Integer

    <DisplayName("BatTpl"), _
     Description("BatTpl"), _
     Category("Bat"), _
     LocalizedDisplayMode("203"), _
     [ReadOnly](False), _
     Browsable(True), _
     Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor)), _
     LocalizedFileNameEditorAttribute("BAT Files (*.bat)|*.bat", 0, True)> _
    Public Property BatTpl() As String
        Get
            Return _BatTpl
        End Get
        Set(ByVal value As String)
            If _BatTpl <> value Then
                _BatTpl = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    Private _BatTpl As String

#End Region

#Region "ISettings"
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function

    Public Sub LoadSettings() Implements ISettings.LoadSettings
        Try
            With _MelneNorSettings
                ' The backing fields are set directly, bypassing the setters, so loading never
                ' raises the change flag. The fields are read in order, so a failure on CsvEn
                ' leaves CsvTpl already updated and BatTpl unchanged.
                _CsvTpl = .Item("CsvTpl", Nothing)
                ' The stored item is converted implicitly to Integer. A value that cannot convert
                ' throws, and the Catch shows the error and skips the flag reset below.
                _CsvEn = .Item("CsvEn", Nothing)
                _BatTpl = .Item("BatTpl", Nothing)
            End With
            ' This is reached only if all three reads succeeded, so the freshly loaded state
            ' counts as unchanged.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SaveSettings() Implements ISettings.SaveSettings
        Try
            With _MelneNorSettings
                ' All three values are written to the store before Save. If any step throws, the
                ' flag stays set, so HasChanges still reports unsaved edits.
                .Item("CsvTpl", Nothing) = _CsvTpl
                .Item("CsvEn", Nothing) = _CsvEn
                .Item("BatTpl", Nothing) = _BatTpl
                .Save()
            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Contructors & Destructor"

    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _SettingsChanged = False
        _MelneNorSettings = objMelneNorSettings
        ' Loading happens inside the constructor, so the store must be ready at construction.
        ' Calling SettingsDefault on it first gives every key a value.
        LoadSettings()
    End Sub

#End Region

#Region "Protected & Private Methods"

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' No resources are released here; the method only records that disposal has happened.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
        End If
        disposedValue = True
    End Sub
#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Writes only the keys the store lacks, so values the user already saved are kept. For an
    ''' assembly named X, a missing CsvTpl becomes "$(ComDocsAppPath)\X\CamGuixtTpl.csv", with the
    ''' placeholder left unexpanded. A missing CsvEn becomes 1252.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim key As String = ""

            key = "CsvTpl"
            If Not (objSt.ContainsKey(key)) Then
                objSt.Item(key, Nothing) = "$(ComDocsAppPath)\" & My.Application.Info.AssemblyName & "\CamGuixtTpl.csv"
            End If
            key = "CsvEn"
            If Not (objSt.ContainsKey(key)) Then
                objSt.Item(key, Nothing) = 1252
            End If
            key = "BatTpl"
            If Not (objSt.ContainsKey(key)) Then
                objSt.Item(key, Nothing) = "$(ComDocsAppPath)\" & My.Application.Info.AssemblyName & "\CamGuixtTpl.bat"
            End If

        Catch ex As Exception
            ' Unlike the other handlers, this one shows only the exception message, not the full
            ' stack text.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
