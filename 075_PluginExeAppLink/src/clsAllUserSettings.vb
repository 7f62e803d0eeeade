Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Media
Imports Infragistics.Win.DataVisualization
Imports GalbeVex
Imports SettingsIface
Imports MelneNorSettings

''' <summary>
''' Each editable property maps to one store key of the same name. Adding a setting needs four parts
''' with identical key text: the property, a line in LoadSettings, a line in SaveSettings and a
''' default in SettingsDefault.
''' </summary>
<Serializable>
<DefaultProperty("MySetting")>
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings
  Implements IDisposable

#Region " Private Variables "
  ''' <summary>
  ''' Every setter sets this flag when a value really changes. A successful LoadSettings or
  ''' SaveSettings clears it, and HasChanges reports it. Loading writes backing fields and controls
  ''' directly, so loading itself never raises it.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  ''' <summary>
  ''' This field is not serialized, so a serialized copy of this object carries no store.
  ''' AllUsersSettingsPath, LoadSettings and SaveSettings on such a copy have no store to read or
  ''' write.
  ''' </summary>
  <NonSerialized()>
  Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  ''' <summary>
  ''' These are references to controls passed in by the caller. This class neither creates nor
  ''' disposes them, and every barcode property reads and writes them live.
  ''' </summary>
  Private _QRCode As UltraQRCodeBarcode
  Private _Code128 As UltraCode128Barcode
  Private _Code39 As UltraCode39Barcode

#End Region ' Private Variables

  ''' <summary>
  ''' The barcode fields must be assigned before LoadSettings runs, because loading writes straight
  ''' into _QRCode, _Code128 and _Code39. If LoadSettings ran first, it would hit Nothing there and
  ''' end in the error box with the barcode values unloaded.
  ''' </summary>
  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings,
                 ByRef QRCode As UltraQRCodeBarcode,
                 ByRef Code128 As UltraCode128Barcode,
                 ByRef Code39 As UltraCode39Barcode)
    ' The store is assigned first and the three controls next, and LoadSettings runs only after
    ' all four fields are set, because it reads from the store and writes into each control. ByRef
    ' adds nothing once these lines have run. Each field holds the reference the caller passed, so
    ' if the caller later points its own variable at another control, this object keeps using the
    ' one it received here.
    _MelneNorSettings = objMelneNorSettings
    _QRCode = QRCode
    _Code128 = Code128
    _Code39 = Code39
    ' When this call succeeds, the object mirrors the store and HasChanges is False.
    LoadSettings()
  End Sub

#Region " Public Properties "
#Region " General "
  ''' <summary>
  ''' The getter asks the store for Path on every read and keeps no copy, so the grid shows whatever
  ''' path the store reports at that moment. If the constructor was given Nothing as the store,
  ''' reading this property throws a NullReferenceException.
  ''' </summary>
  <Category("General")>
  <DisplayName("AllUsersSettingsPath")>
  <Description("AllUsersSettingsPath")>
  <LocalizedDisplayModeAttribute("101")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public ReadOnly Property AllUsersSettingsPath As String
    Get
      ' Without a setter, the grid cannot change this value. The path belongs to the shared store
      ' passed to the constructor.
      Return _MelneNorSettings.Path
    End Get
  End Property
#End Region ' General

#Region " Acad "
  ''' <summary>
  ''' Dim at class level declares a Private field. Like every backing field below, it stays Nothing,
  ''' or 0 for the Integer fields, until LoadSettings assigns it. LoadSettings writes the field
  ''' directly, so neither the setter nor its change flag is involved.
  ''' </summary>
  Dim _AcadClassname As String
  ''' <summary>
  ''' The getter returns the field exactly as it was loaded or set, with no trimming or checking.
  ''' SettingsDefault gives this key a non-empty class name, while most Prg, Args and Wrd keys in
  ''' the same group default to an empty string.
  ''' </summary>
  <Category("Acad")>
  <DisplayName("AcadClassname")>
  <Description("AcadClassname")>
  <LocalizedDisplayModeAttribute("201")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property AcadClassname As String
    Get
      Return _AcadClassname
    End Get
    Set(ByVal value As String)
      ' VB string <> treats Nothing and "" as equal, so switching between them neither stores the
      ' new value nor marks the settings changed. Every string setter in this class follows the
      ' same rule.
      If _AcadClassname <> value Then
        ' Example: after a load that read "", setting Nothing changes nothing and leaves the flag
        ' as it was. Setting "X" stores the value and raises the flag, and setting "X" a second
        ' time does nothing.
        _AcadClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _AcadPrg As String
  ''' <summary>
  ''' The setter stores any string. There is no check here that it names an existing .exe, and the
  ''' file filter applies only to browsing.
  ''' </summary>
  <Category("Acad")>
  <DisplayName("AcadPrg")>
  <Description("AcadPrg")>
  <LocalizedDisplayModeAttribute("202")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
  Public Property AcadPrg As String
    Get
      Return _AcadPrg
    End Get
    Set(ByVal value As String)
      ' The value is stored as typed, with no normalising of the path. Two strings that name the
      ' same file but are spelled differently therefore count as a change.
      If _AcadPrg <> value Then
        _AcadPrg = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _AcadArgs As String
  ''' <summary>
  ''' No editor attribute is set here, so the grid edits this as plain text. The whole argument
  ''' string is kept as one value and is never split or quoted by this class.
  ''' </summary>
  <Category("Acad")>
  <DisplayName("AcadArgs")>
  <Description("AcadArgs")>
  <LocalizedDisplayModeAttribute("203")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property AcadArgs As String
    Get
      Return _AcadArgs
    End Get
    Set(ByVal value As String)
      If _AcadArgs <> value Then
        _AcadArgs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _AcadWrd As String
  ''' <summary>
  ''' The folder editor only helps the user pick a folder. The setter accepts any text, including a
  ''' folder that does not exist, and SettingsDefault gives this key an empty default.
  ''' </summary>
  <Category("Acad")>
  <DisplayName("AcadWrd")>
  <Description("AcadWrd")>
  <LocalizedDisplayModeAttribute("204")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property AcadWrd As String
    Get
      Return _AcadWrd
    End Get
    Set(ByVal value As String)
      If _AcadWrd <> value Then
        _AcadWrd = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Before a load this Integer field is 0. A store prepared by SettingsDefault holds 1000 under
  ''' this key, so after construction the field reads 1000.
  ''' </summary>
  Dim _AcadWt As Integer
  <Category("Acad")>
  <DisplayName("AcadWt")>
  <Description("AcadWt")>
  <LocalizedDisplayModeAttribute("205")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property AcadWt As Integer
    Get
      Return _AcadWt
    End Get
    Set(ByVal value As Integer)
      ' The comparison is against the current field value and not the last loaded one. Example:
      ' loaded 1000, set 1500 raises the flag, and setting 1000 again afterwards stores it but
      ' leaves the flag raised. Only a successful load or save clears the flag.
      If _AcadWt <> value Then
        _AcadWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _AcadTplDir As String
  ''' <summary>
  ''' Template folders follow the same pattern in every group: a folder editor, an empty default and
  ''' an unchecked string.
  ''' </summary>
  <Category("Acad")>
  <DisplayName("AcadTplDir")>
  <Description("AcadTplDir")>
  <LocalizedDisplayModeAttribute("206")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property AcadTplDir As String
    Get
      Return _AcadTplDir
    End Get
    Set(ByVal value As String)
      If _AcadTplDir <> value Then
        _AcadTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Acad

#Region " Excel "
  ''' <summary>
  ''' This category keeps only a class name and a template folder, with no program path, arguments,
  ''' working folder or wait value. LoadSettings, SaveSettings and SettingsDefault each handle
  ''' exactly these two keys for it, and the Outlook and Word categories follow the same two-key
  ''' layout.
  ''' </summary>
  Dim _ExcelClassname As String
  <Category("Excel")>
  <DisplayName("ExcelClassname")>
  <Description("ExcelClassname")>
  <LocalizedDisplayModeAttribute("301")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property ExcelClassname As String
    Get
      Return _ExcelClassname
    End Get
    Set(ByVal value As String)
      If _ExcelClassname <> value Then
        _ExcelClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _ExcelTplDir As String
  <Category("Excel")>
  <DisplayName("ExcelTplDir")>
  <Description("ExcelTplDir")>
  <LocalizedDisplayModeAttribute("302")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property ExcelTplDir As String
    Get
      Return _ExcelTplDir
    End Get
    Set(ByVal value As String)
      If _ExcelTplDir <> value Then
        _ExcelTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Excel

#Region " Inventor "
  Dim _InventorClassname As String
  <Category("Inventor")>
  <DisplayName("InventorClassname")>
  <Description("InventorClassname")>
  <LocalizedDisplayModeAttribute("401")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property InventorClassname As String
    Get
      Return _InventorClassname
    End Get
    Set(ByVal value As String)
      If _InventorClassname <> value Then
        _InventorClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The default for this key contains the text $(IvPath). This class stores and returns that text
  ''' unchanged and never expands it, so anything that uses the path must resolve the placeholder
  ''' itself.
  ''' </summary>
  Dim _InventorPrg As String
  <Category("Inventor")>
  <DisplayName("InventorPrg")>
  <Description("InventorPrg")>
  <LocalizedDisplayModeAttribute("402")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
  Public Property InventorPrg As String
    Get
      Return _InventorPrg
    End Get
    Set(ByVal value As String)
      If _InventorPrg <> value Then
        _InventorPrg = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Argument strings default to empty in every group. Because of the VB string comparison,
  ''' clearing an argument from "" to Nothing is not recorded as a change.
  ''' </summary>
  Dim _InventorArgs As String
  <Category("Inventor")>
  <DisplayName("InventorArgs")>
  <Description("InventorArgs")>
  <LocalizedDisplayModeAttribute("403")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property InventorArgs As String
    Get
      Return _InventorArgs
    End Get
    Set(ByVal value As String)
      If _InventorArgs <> value Then
        _InventorArgs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _InventorWrd As String
  <Category("Inventor")>
  <DisplayName("InventorWrd")>
  <Description("InventorWrd")>
  <LocalizedDisplayModeAttribute("404")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property InventorWrd As String
    Get
      Return _InventorWrd
    End Get
    Set(ByVal value As String)
      If _InventorWrd <> value Then
        _InventorWrd = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This key is loaded and saved the same way as AcadWt, and its default is 1000 as well.
  ''' </summary>
  Dim _InventorWt As Integer
  <Category("Inventor")>
  <DisplayName("InventorWt")>
  <Description("InventorWt")>
  <LocalizedDisplayModeAttribute("405")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property InventorWt As Integer
    Get
      Return _InventorWt
    End Get
    Set(ByVal value As Integer)
      If _InventorWt <> value Then
        _InventorWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _InventorTplDir As String
  <Category("Inventor")>
  <DisplayName("InventorTplDir")>
  <Description("InventorTplDir")>
  <LocalizedDisplayModeAttribute("406")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property InventorTplDir As String
    Get
      Return _InventorTplDir
    End Get
    Set(ByVal value As String)
      If _InventorTplDir <> value Then
        _InventorTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _InventorProps As String
  ''' <summary>
  ''' The value is kept as one String even though it is edited with a string-array editor. This
  ''' class stores whatever single string results, and the default is empty.
  ''' </summary>
  <Category("Inventor")>
  <DisplayName("InventorProps")>
  <Description("InventorProps")>
  <LocalizedDisplayModeAttribute("407")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property InventorProps As String
    Get
      Return _InventorProps
    End Get
    Set(ByVal value As String)
      If _InventorProps <> value Then
        _InventorProps = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Inventor

#Region " Outlook "
  ''' <summary>
  ''' Like the Excel category, this one has only a class name and a template folder.
  ''' </summary>
  Dim _OutlookClassname As String
  <Category("Outlook")>
  <DisplayName("OutlookClassname")>
  <Description("OutlookClassname")>
  <LocalizedDisplayModeAttribute("501")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OutlookClassname As String
    Get
      Return _OutlookClassname
    End Get
    Set(ByVal value As String)
      If _OutlookClassname <> value Then
        _OutlookClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _OutlookTplDir As String
  <Category("Outlook")>
  <DisplayName("OutlookTplDir")>
  <Description("OutlookTplDir")>
  <LocalizedDisplayModeAttribute("502")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property OutlookTplDir As String
    Get
      Return _OutlookTplDir
    End Get
    Set(ByVal value As String)
      If _OutlookTplDir <> value Then
        _OutlookTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Outlook

#Region " SldWorks "
  ''' <summary>
  ''' This category has seven keys, including a Props entry, the same layout as Inventor. The Acad,
  ''' SolidEdge and TopSolid categories have six keys each, with no Props entry.
  ''' </summary>
  Dim _SldWorksClassname As String
  <Category("SldWorks")>
  <DisplayName("SldWorksClassname")>
  <Description("SldWorksClassname")>
  <LocalizedDisplayModeAttribute("601")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SldWorksClassname As String
    Get
      Return _SldWorksClassname
    End Get
    Set(ByVal value As String)
      If _SldWorksClassname <> value Then
        _SldWorksClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SldWorksPrg As String
  <Category("SldWorks")>
  <DisplayName("SldWorksPrg")>
  <Description("SldWorksPrg")>
  <LocalizedDisplayModeAttribute("602")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
  Public Property SldWorksPrg As String
    Get
      Return _SldWorksPrg
    End Get
    Set(ByVal value As String)
      If _SldWorksPrg <> value Then
        _SldWorksPrg = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SldWorksArgs As String
  <Category("SldWorks")>
  <DisplayName("SldWorksArgs")>
  <Description("SldWorksArgs")>
  <LocalizedDisplayModeAttribute("603")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SldWorksArgs As String
    Get
      Return _SldWorksArgs
    End Get
    Set(ByVal value As String)
      If _SldWorksArgs <> value Then
        _SldWorksArgs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SldWorksWrd As String
  <Category("SldWorks")>
  <DisplayName("SldWorksWrd")>
  <Description("SldWorksWrd")>
  <LocalizedDisplayModeAttribute("604")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property SldWorksWrd As String
    Get
      Return _SldWorksWrd
    End Get
    Set(ByVal value As String)
      If _SldWorksWrd <> value Then
        _SldWorksWrd = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SldWorksWt As Integer
  <Category("SldWorks")>
  <DisplayName("SldWorksWt")>
  <Description("SldWorksWt")>
  <LocalizedDisplayModeAttribute("605")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SldWorksWt As Integer
    Get
      Return _SldWorksWt
    End Get
    Set(ByVal value As Integer)
      If _SldWorksWt <> value Then
        _SldWorksWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SldWorksTplDir As String
  <Category("SldWorks")>
  <DisplayName("SldWorksTplDir")>
  <Description("SldWorksTplDir")>
  <LocalizedDisplayModeAttribute("606")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property SldWorksTplDir As String
    Get
      Return _SldWorksTplDir
    End Get
    Set(ByVal value As String)
      If _SldWorksTplDir <> value Then
        _SldWorksTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' As with InventorProps, a string-array editor is attached to a String property. This class
  ''' keeps and saves whatever single string the editor hands back, and the default is empty.
  ''' </summary>
  Dim _SldWorksProps As String
  <Category("SldWorks")>
  <DisplayName("SldWorksProps")>
  <Description("SldWorksProps")>
  <LocalizedDisplayModeAttribute("607")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property SldWorksProps As String
    Get
      Return _SldWorksProps
    End Get
    Set(ByVal value As String)
      If _SldWorksProps <> value Then
        _SldWorksProps = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' SldWorks

#Region " SolidEdge "
  ''' <summary>
  ''' SolidEdge and TopSolid default their program path and working folder to empty strings.
  ''' Inventor and SldWorks write $( ) placeholder text into those two keys instead.
  ''' </summary>
  Dim _SolidEdgeClassname As String
  <Category("SolidEdge")>
  <DisplayName("SolidEdgeClassname")>
  <Description("SolidEdgeClassname")>
  <LocalizedDisplayModeAttribute("701")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SolidEdgeClassname As String
    Get
      Return _SolidEdgeClassname
    End Get
    Set(ByVal value As String)
      If _SolidEdgeClassname <> value Then
        _SolidEdgeClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SolidEdgePrg As String
  <Category("SolidEdge")>
  <DisplayName("SolidEdgePrg")>
  <Description("SolidEdgePrg")>
  <LocalizedDisplayModeAttribute("702")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
  Public Property SolidEdgePrg As String
    Get
      Return _SolidEdgePrg
    End Get
    Set(ByVal value As String)
      If _SolidEdgePrg <> value Then
        _SolidEdgePrg = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SolidEdgeArgs As String
  <Category("SolidEdge")>
  <DisplayName("SolidEdgeArgs")>
  <Description("SolidEdgeArgs")>
  <LocalizedDisplayModeAttribute("703")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SolidEdgeArgs As String
    Get
      Return _SolidEdgeArgs
    End Get
    Set(ByVal value As String)
      If _SolidEdgeArgs <> value Then
        _SolidEdgeArgs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SolidEdgeWrd As String
  <Category("SolidEdge")>
  <DisplayName("SolidEdgeWrd")>
  <Description("SolidEdgeWrd")>
  <LocalizedDisplayModeAttribute("704")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property SolidEdgeWrd As String
    Get
      Return _SolidEdgeWrd
    End Get
    Set(ByVal value As String)
      If _SolidEdgeWrd <> value Then
        _SolidEdgeWrd = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SolidEdgeWt As Integer
  <Category("SolidEdge")>
  <DisplayName("SolidEdgeWt")>
  <Description("SolidEdgeWt")>
  <LocalizedDisplayModeAttribute("705")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SolidEdgeWt As Integer
    Get
      Return _SolidEdgeWt
    End Get
    Set(ByVal value As Integer)
      If _SolidEdgeWt <> value Then
        _SolidEdgeWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _SolidEdgeTplDir As String
  <Category("SolidEdge")>
  <DisplayName("SolidEdgeTplDir")>
  <Description("SolidEdgeTplDir")>
  <LocalizedDisplayModeAttribute("706")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property SolidEdgeTplDir As String
    Get
      Return _SolidEdgeTplDir
    End Get
    Set(ByVal value As String)
      If _SolidEdgeTplDir <> value Then
        _SolidEdgeTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' SolidEdge

#Region " TopSolid "
  Dim _TopSolidClassname As String
  <Category("TopSolid")>
  <DisplayName("TopSolidClassname")>
  <Description("TopSolidClassname")>
  <LocalizedDisplayModeAttribute("801")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property TopSolidClassname As String
    Get
      Return _TopSolidClassname
    End Get
    Set(ByVal value As String)
      If _TopSolidClassname <> value Then
        _TopSolidClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _TopSolidPrg As String
  <Category("TopSolid")>
  <DisplayName("TopSolidPrg")>
  <Description("TopSolidPrg")>
  <LocalizedDisplayModeAttribute("802")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
  Public Property TopSolidPrg As String
    Get
      Return _TopSolidPrg
    End Get
    Set(ByVal value As String)
      If _TopSolidPrg <> value Then
        _TopSolidPrg = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _TopSolidArgs As String
  <Category("TopSolid")>
  <DisplayName("TopSolidArgs")>
  <Description("TopSolidArgs")>
  <LocalizedDisplayModeAttribute("803")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property TopSolidArgs As String
    Get
      Return _TopSolidArgs
    End Get
    Set(ByVal value As String)
      If _TopSolidArgs <> value Then
        _TopSolidArgs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _TopSolidWrd As String
  <Category("TopSolid")>
  <DisplayName("TopSolidWrd")>
  <Description("TopSolidWrd")>
  <LocalizedDisplayModeAttribute("804")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property TopSolidWrd As String
    Get
      Return _TopSolidWrd
    End Get
    Set(ByVal value As String)
      If _TopSolidWrd <> value Then
        _TopSolidWrd = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _TopSolidWt As Integer
  <Category("TopSolid")>
  <DisplayName("TopSolidWt")>
  <Description("TopSolidWt")>
  <LocalizedDisplayModeAttribute("805")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property TopSolidWt As Integer
    Get
      Return _TopSolidWt
    End Get
    Set(ByVal value As Integer)
      If _TopSolidWt <> value Then
        _TopSolidWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _TopSolidTplDir As String
  <Category("TopSolid")>
  <DisplayName("TopSolidTplDir")>
  <Description("TopSolidTplDir")>
  <LocalizedDisplayModeAttribute("806")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property TopSolidTplDir As String
    Get
      Return _TopSolidTplDir
    End Get
    Set(ByVal value As String)
      If _TopSolidTplDir <> value Then
        _TopSolidTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' TopSolid

#Region " Word "
  Dim _WordClassname As String
  <Category("Word")>
  <DisplayName("WordClassname")>
  <Description("WordClassname")>
  <LocalizedDisplayModeAttribute("901")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property WordClassname As String
    Get
      Return _WordClassname
    End Get
    Set(ByVal value As String)
      If _WordClassname <> value Then
        _WordClassname = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Dim _WordTplDir As String
  <Category("Word")>
  <DisplayName("WordTplDir")>
  <Description("WordTplDir")>
  <LocalizedDisplayModeAttribute("902")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property WordTplDir As String
    Get
      Return _WordTplDir
    End Get
    Set(ByVal value As String)
      If _WordTplDir <> value Then
        _WordTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region ' Word

#Region " Pdf "
  ''' <summary>
  ''' PdfTplDir is the only string setting in the Pdf category, and Pdf has no class name key,
  ''' unlike the program categories.
  ''' </summary>
  Dim _PdfTplDir As String
  <Category("Pdf")>
  <DisplayName("PdfTplDir")>
  <Description("PdfTplDir")>
  <LocalizedDisplayModeAttribute("912")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property PdfTplDir As String
    Get
      Return _PdfTplDir
    End Get
    Set(ByVal value As String)
      If _PdfTplDir <> value Then
        _PdfTplDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' LoadSettings reads this key with the same implicit Integer conversion as the wait values. A
  ''' stored value that cannot convert stops the load at this key, after every string and Integer
  ''' field before it has already been assigned.
  ''' </summary>
  Dim _PdfModeSettingsCam As Integer
  <Category("Pdf")>
  <DisplayName("PdfModeSettingsCam")>
  <Description("PdfModeSettingsCam")>
  <LocalizedDisplayModeAttribute("913")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
  <LocalizedMinMaxAttribute(0, 2, 1)>
  Public Property PdfModeSettingsCam As Integer
    Get
      Return _PdfModeSettingsCam
    End Get
    Set(ByVal value As Integer)
      ' Any grid range comes from the attributes. The setter itself checks only whether the value
      ' differs, and SettingsDefault writes 0.
      If _PdfModeSettingsCam <> value Then
        _PdfModeSettingsCam = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Pdf

#Region " QRCode "
  ''' <summary>
  ''' From here on, the properties have no backing field in this class, and every value lives only
  ''' in a control. Only the QRCode properties include EncodingMode, ErrorCorrectionLevel and
  ''' SizeVersion. Code128 adds ShowText and CodeType, and Code39 adds ShowText only.
  ''' </summary>
  <Category("QRCode")>
  <DisplayName("QRCode_BarsFillMode")>
  <Description("QRCode_BarsFillMode")>
  <LocalizedDisplayModeAttribute("201")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property QRCode_BarsFillMode As BarsFillMode
    Get
      ' The barcode properties keep no copy of their own. They read and write the control passed
      ' to the constructor, so a grid edit changes that control's look at once, before
      ' SaveSettings is ever called.
      Return _QRCode.BarsFillMode
    End Get
    Set(ByVal value As BarsFillMode)
      ' Enum values compare by their underlying number. Picking the entry the grid already shows
      ' therefore leaves both the control and the flag alone.
      If _QRCode.BarsFillMode <> value Then
        _QRCode.BarsFillMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_EncodingMode")>
  <Description("QRCode_EncodingMode")>
  <LocalizedDisplayModeAttribute("202")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property QRCode_EncodingMode As EncodingMode
    Get
      Return _QRCode.EncodingMode
    End Get
    Set(ByVal value As EncodingMode)
      If _QRCode.EncodingMode <> value Then
        _QRCode.EncodingMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_ErrorCorrectionLevel")>
  <Description("QRCode_ErrorCorrectionLevel")>
  <LocalizedDisplayModeAttribute("203")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property QRCode_ErrorCorrectionLevel As QRCodeErrorCorrectionLevel
    Get
      Return _QRCode.ErrorCorrectionLevel
    End Get
    Set(ByVal value As QRCodeErrorCorrectionLevel)
      If _QRCode.ErrorCorrectionLevel <> value Then
        _QRCode.ErrorCorrectionLevel = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_SizeVersion")>
  <Description("QRCode_SizeVersion")>
  <LocalizedDisplayModeAttribute("204")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property QRCode_SizeVersion As SizeVersion
    Get
      Return _QRCode.SizeVersion
    End Get
    Set(ByVal value As SizeVersion)
      If _QRCode.SizeVersion <> value Then
        _QRCode.SizeVersion = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stretch is the System.Windows.Media enum imported at the top of the file. SettingsDefault
  ''' gives the QR code Stretch.None and both linear codes Stretch.Fill.
  ''' </summary>
  <Category("QRCode")>
  <DisplayName("QRCode_Stretch")>
  <Description("QRCode_Stretch")>
  <LocalizedDisplayModeAttribute("205")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property QRCode_Stretch As Stretch
    Get
      Return _QRCode.Stretch
    End Get
    Set(ByVal value As Stretch)
      If _QRCode.Stretch <> value Then
        _QRCode.Stretch = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_WidthToHeightRatio")>
  <Description("QRCode_WidthToHeightRatio")>
  <LocalizedDisplayModeAttribute("206")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property QRCode_WidthToHeightRatio As Double
    Get
      Return _QRCode.WidthToHeightRatio
    End Get
    Set(ByVal value As Double)
      ' Doubles are compared exactly, so 1.0 against 1.0000001 counts as a change. NaN is never
      ' equal to anything, so assigning NaN raises the flag every time, even when the control
      ' already holds NaN.
      If _QRCode.WidthToHeightRatio <> value Then
        _QRCode.WidthToHeightRatio = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_XDimension")>
  <Description("QRCode_XDimension")>
  <LocalizedDisplayModeAttribute("207")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property QRCode_XDimension As Double
    Get
      Return _QRCode.XDimension
    End Get
    Set(ByVal value As Double)
      If _QRCode.XDimension <> value Then
        _QRCode.XDimension = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_Data")>
  <Description("QRCode_Data")>
  <LocalizedDisplayModeAttribute("208")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property QRCode_Data As String
    Get
      ' Returns whatever the control holds right now. After a successful load that is the stored
      ' text, which for a fresh store prepared by SettingsDefault is the default written there.
      Return _QRCode.Data
    End Get
    Set(ByVal value As String)
      ' Barcode Data uses the same VB string comparison as the string settings, so Nothing and ""
      ' count as equal and do not mark a change.
      If _QRCode.Data <> value Then
        _QRCode.Data = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("QRCode")>
  <DisplayName("QRCode_Size")>
  <Description("QRCode_Size")>
  <LocalizedDisplayModeAttribute("209")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property QRCode_Size As Size
    Get
      Return _QRCode.Size
    End Get
    Set(ByVal value As Size)
      ' The whole size value is compared, so changing only the width or only the height still
      ' marks a change. Example: with the default 190 by 190, setting 190 by 200 raises the flag.
      If _QRCode.Size <> value Then
        _QRCode.Size = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region ' QRCode

#Region " Code128 "
  ''' <summary>
  ''' The grid shows this Boolean through a converter attribute, but the setter still receives and
  ''' compares a plain Boolean. Both linear codes default ShowText to True.
  ''' </summary>
  <Category("Code128")>
  <DisplayName("Code128_ShowText")>
  <Description("Code128_ShowText")>
  <LocalizedDisplayModeAttribute("301")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property Code128_ShowText As Boolean
    Get
      Return _Code128.ShowText
    End Get
    Set(ByVal value As Boolean)
      If _Code128.ShowText <> value Then
        _Code128.ShowText = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code128")>
  <DisplayName("Code128_BarsFillMode")>
  <Description("Code128_BarsFillMode")>
  <LocalizedDisplayModeAttribute("302")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property Code128_BarsFillMode As BarsFillMode
    Get
      Return _Code128.BarsFillMode
    End Get
    Set(ByVal value As BarsFillMode)
      If _Code128.BarsFillMode <> value Then
        _Code128.BarsFillMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only Code128 exposes a code type. The three key lists all include Code128_CodeType, and none
  ''' of them has a matching Code39 key.
  ''' </summary>
  <Category("Code128")>
  <DisplayName("Code128_CodeType")>
  <Description("Code128_CodeType")>
  <LocalizedDisplayModeAttribute("303")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property Code128_CodeType As Code128CodeType
    Get
      Return _Code128.CodeType
    End Get
    Set(ByVal value As Code128CodeType)
      If _Code128.CodeType <> value Then
        _Code128.CodeType = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code128")>
  <DisplayName("Code128_Stretch")>
  <Description("Code128_Stretch")>
  <LocalizedDisplayModeAttribute("304")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property Code128_Stretch As Stretch
    Get
      Return _Code128.Stretch
    End Get
    Set(ByVal value As Stretch)
      If _Code128.Stretch <> value Then
        _Code128.Stretch = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Both linear codes default this ratio to 30 and XDimension to 0.5. The QR code defaults both
  ''' values to 1.
  ''' </summary>
  <Category("Code128")>
  <DisplayName("Code128_WidthToHeightRatio")>
  <Description("Code128_WidthToHeightRatio")>
  <LocalizedDisplayModeAttribute("305")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code128_WidthToHeightRatio As Double
    Get
      Return _Code128.WidthToHeightRatio
    End Get
    Set(ByVal value As Double)
      If _Code128.WidthToHeightRatio <> value Then
        _Code128.WidthToHeightRatio = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code128")>
  <DisplayName("Code128_XDimension")>
  <Description("Code128_XDimension")>
  <LocalizedDisplayModeAttribute("306")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code128_XDimension As Double
    Get
      Return _Code128.XDimension
    End Get
    Set(ByVal value As Double)
      If _Code128.XDimension <> value Then
        _Code128.XDimension = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Any text is accepted here, and this setter does not check it against the selected code type.
  ''' </summary>
  <Category("Code128")>
  <DisplayName("Code128_Data")>
  <Description("Code128_Data")>
  <LocalizedDisplayModeAttribute("307")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code128_Data As String
    Get
      Return _Code128.Data
    End Get
    Set(ByVal value As String)
      If _Code128.Data <> value Then
        _Code128.Data = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code128")>
  <DisplayName("Code128_Size")>
  <Description("Code128_Size")>
  <LocalizedDisplayModeAttribute("308")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code128_Size As Size
    Get
      Return _Code128.Size
    End Get
    Set(ByVal value As Size)
      If _Code128.Size <> value Then
        _Code128.Size = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region ' Code128

#Region " Code39 "
  <Category("Code39")>
  <DisplayName("Code39_ShowText")>
  <Description("Code39_ShowText")>
  <LocalizedDisplayModeAttribute("401")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property Code39_ShowText As Boolean
    Get
      Return _Code39.ShowText
    End Get
    Set(ByVal value As Boolean)
      ' Example: if the store held True, unticking sets the control to False and raises the flag,
      ' and ticking again restores True without clearing the flag.
      If _Code39.ShowText <> value Then
        _Code39.ShowText = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code39")>
  <DisplayName("Code39_BarsFillMode")>
  <Description("Code39_BarsFillMode")>
  <LocalizedDisplayModeAttribute("402")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property Code39_BarsFillMode As BarsFillMode
    Get
      Return _Code39.BarsFillMode
    End Get
    Set(ByVal value As BarsFillMode)
      If _Code39.BarsFillMode <> value Then
        _Code39.BarsFillMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The Code39 category has no CodeType entry, so its display numbering goes from 402 to 404.
  ''' </summary>
  <Category("Code39")>
  <DisplayName("Code39_Stretch")>
  <Description("Code39_Stretch")>
  <LocalizedDisplayModeAttribute("404")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property Code39_Stretch As Stretch
    Get
      Return _Code39.Stretch
    End Get
    Set(ByVal value As Stretch)
      If _Code39.Stretch <> value Then
        _Code39.Stretch = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code39")>
  <DisplayName("Code39_WidthToHeightRatio")>
  <Description("Code39_WidthToHeightRatio")>
  <LocalizedDisplayModeAttribute("405")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code39_WidthToHeightRatio As Double
    Get
      Return _Code39.WidthToHeightRatio
    End Get
    Set(ByVal value As Double)
      If _Code39.WidthToHeightRatio <> value Then
        _Code39.WidthToHeightRatio = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code39")>
  <DisplayName("Code39_XDimension")>
  <Description("Code39_XDimension")>
  <LocalizedDisplayModeAttribute("406")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code39_XDimension As Double
    Get
      Return _Code39.XDimension
    End Get
    Set(ByVal value As Double)
      If _Code39.XDimension <> value Then
        _Code39.XDimension = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code39")>
  <DisplayName("Code39_Data")>
  <Description("Code39_Data")>
  <LocalizedDisplayModeAttribute("407")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code39_Data As String
    Get
      Return _Code39.Data
    End Get
    Set(ByVal value As String)
      ' Same string rule as the other Data properties: Nothing and "" compare equal, so switching
      ' between them changes neither the control nor the flag.
      If _Code39.Data <> value Then
        _Code39.Data = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <Category("Code39")>
  <DisplayName("Code39_Size")>
  <Description("Code39_Size")>
  <LocalizedDisplayModeAttribute("408")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Code39_Size As Size
    Get
      Return _Code39.Size
    End Get
    Set(ByVal value As Size)
      If _Code39.Size <> value Then
        _Code39.Size = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Code39
#End Region ' Public Properties


  ''' <summary>
  ''' Returns True after any real change made through a property since the last successful load or
  ''' save.
  ''' </summary>
  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    ' Reading the flag does not clear it, so repeated calls give the same answer until a setter,
    ' load or save changes it. Example: False after construction, True after AcadArgs is set to
    ' "-x", False after a successful SaveSettings, and still True after a failed one.
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    ' If the constructor was given Nothing for a control, the first assignment to that control
    ' throws. Every string and Integer field read before that point already holds its new value.
    Try
      ' The With block binds _MelneNorSettings once. If it is Nothing, the first read throws and no
      ' field is loaded.
      With _MelneNorSettings
        ' load settings
        _AcadClassname = .Item("AcadClassname", Nothing)
        ' The same two-argument Item form is used for every read and write in this file, so a new
        ' key must be added with the same form in LoadSettings, SaveSettings and SettingsDefault.
        _AcadPrg = .Item("AcadPrg", Nothing)
        _AcadArgs = .Item("AcadArgs", Nothing)
        _AcadWrd = .Item("AcadWrd", Nothing)
        ' The stored value is converted implicitly to Integer. A value that cannot convert makes
        ' this line throw, and the rest of the load is skipped.
        _AcadWt = .Item("AcadWt", Nothing)
        _AcadTplDir = .Item("AcadTplDir", Nothing)
        _ExcelClassname = .Item("ExcelClassname", Nothing)
        _ExcelTplDir = .Item("ExcelTplDir", Nothing)
        _InventorClassname = .Item("InventorClassname", Nothing)
        _InventorPrg = .Item("InventorPrg", Nothing)
        _InventorArgs = .Item("InventorArgs", Nothing)
        _InventorWrd = .Item("InventorWrd", Nothing)
        ' Like AcadWt, this goes through an implicit conversion to Integer. A stored 1000 loads as
        ' 1000, and a value that cannot convert ends the load here.
        _InventorWt = .Item("InventorWt", Nothing)
        _InventorTplDir = .Item("InventorTplDir", Nothing)
        _InventorProps = .Item("InventorProps", Nothing)
        _OutlookClassname = .Item("OutlookClassname", Nothing)
        _OutlookTplDir = .Item("OutlookTplDir", Nothing)
        _SldWorksClassname = .Item("SldWorksClassname", Nothing)
        _SldWorksPrg = .Item("SldWorksPrg", Nothing)
        _SldWorksArgs = .Item("SldWorksArgs", Nothing)
        _SldWorksWrd = .Item("SldWorksWrd", Nothing)
        _SldWorksWt = .Item("SldWorksWt", Nothing)
        _SldWorksTplDir = .Item("SldWorksTplDir", Nothing)
        _SldWorksProps = .Item("SldWorksProps", Nothing)
        _SolidEdgeClassname = .Item("SolidEdgeClassname", Nothing)
        _SolidEdgePrg = .Item("SolidEdgePrg", Nothing)
        _SolidEdgeArgs = .Item("SolidEdgeArgs", Nothing)
        _SolidEdgeWrd = .Item("SolidEdgeWrd", Nothing)
        _SolidEdgeWt = .Item("SolidEdgeWt", Nothing)
        _SolidEdgeTplDir = .Item("SolidEdgeTplDir", Nothing)
        _TopSolidClassname = .Item("TopSolidClassname", Nothing)
        _TopSolidPrg = .Item("TopSolidPrg", Nothing)
        _TopSolidArgs = .Item("TopSolidArgs", Nothing)
        _TopSolidWrd = .Item("TopSolidWrd", Nothing)
        _TopSolidWt = .Item("TopSolidWt", Nothing)
        _TopSolidTplDir = .Item("TopSolidTplDir", Nothing)
        _WordClassname = .Item("WordClassname", Nothing)
        _WordTplDir = .Item("WordTplDir", Nothing)
        _PdfTplDir = .Item("PdfTplDir", Nothing)
        ' This is the last backing-field key. Everything after it goes straight into the barcode
        ' controls.
        _PdfModeSettingsCam = .Item("PdfModeSettingsCam", Nothing)
        ' These values go into the controls' own properties, not through the wrapper properties
        ' above, so loading never sets _SettingsChanged. Each value is converted implicitly from
        ' what the store returns, and a stored value that does not fit the property type throws
        ' here.
        _QRCode.BarsFillMode = .Item("QRCode_BarsFillMode", Nothing)
        _QRCode.EncodingMode = .Item("QRCode_EncodingMode", Nothing)
        _QRCode.ErrorCorrectionLevel = .Item("QRCode_ErrorCorrectionLevel", Nothing)
        _QRCode.SizeVersion = .Item("QRCode_SizeVersion", Nothing)
        _QRCode.Stretch = .Item("QRCode_Stretch", Nothing)
        _QRCode.WidthToHeightRatio = .Item("QRCode_WidthToHeightRatio", Nothing)
        _QRCode.XDimension = .Item("QRCode_XDimension", Nothing)
        _QRCode.Data = .Item("QRCode_Data", Nothing)
        ' The stored Size object is assigned as a whole. SettingsDefault writes a
        ' System.Drawing.Size here, so the store must hand back a value that converts to the
        ' control's Size type, or this line throws.
        _QRCode.Size = .Item("QRCode_Size", Nothing)
        ' Code128 values are read only after all nine QRCode values. A failure on any QRCode key
        ' therefore also leaves both linear barcodes as they were.
        _Code128.ShowText = .Item("Code128_ShowText", Nothing)
        _Code128.BarsFillMode = .Item("Code128_BarsFillMode", Nothing)
        _Code128.CodeType = .Item("Code128_CodeType", Nothing)
        _Code128.Stretch = .Item("Code128_Stretch", Nothing)
        _Code128.WidthToHeightRatio = .Item("Code128_WidthToHeightRatio", Nothing)
        _Code128.XDimension = .Item("Code128_XDimension", Nothing)
        _Code128.Data = .Item("Code128_Data", Nothing)
        _Code128.Size = .Item("Code128_Size", Nothing)
        ' Code39 is read last and has no CodeType key. A failure here leaves the QRCode and
        ' Code128 controls already loaded.
        _Code39.ShowText = .Item("Code39_ShowText", Nothing)
        _Code39.BarsFillMode = .Item("Code39_BarsFillMode", Nothing)
        _Code39.Stretch = .Item("Code39_Stretch", Nothing)
        _Code39.WidthToHeightRatio = .Item("Code39_WidthToHeightRatio", Nothing)
        _Code39.XDimension = .Item("Code39_XDimension", Nothing)
        _Code39.Data = .Item("Code39_Data", Nothing)
        _Code39.Size = .Item("Code39_Size", Nothing)
      End With
      ' This line is reached only when every assignment above succeeded. If any key fails to
      ' convert, the catch skips this line, so the flag keeps its old value. The fields after the
      ' failing key also keep their earlier values, so a failed load is partial.
      _SettingsChanged = False
    Catch ex As Exception
      ' Errors are shown to the user and swallowed, so LoadSettings never throws to its caller.
      ' The only trace left is that HasChanges is not reset.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Every setting is written, changed or not, and then the whole store is persisted by one Save
  ''' call.
  ''' </summary>
  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      ' The With block binds the store once. If it is Nothing, the first write throws, nothing is
      ' written, Save is never reached and the flag keeps its value.
      With _MelneNorSettings
        ' save settings
        .Item("AcadClassname", Nothing) = _AcadClassname
        ' Writes come from the backing fields and not from the public properties, so saving cannot
        ' raise the change flag itself.
        .Item("AcadPrg", Nothing) = _AcadPrg
        .Item("AcadArgs", Nothing) = _AcadArgs
        .Item("AcadWrd", Nothing) = _AcadWrd
        ' The Integer is written as an Integer, which LoadSettings converts straight back, so 1000
        ' round-trips as 1000.
        .Item("AcadWt", Nothing) = _AcadWt
        .Item("AcadTplDir", Nothing) = _AcadTplDir
        .Item("ExcelClassname", Nothing) = _ExcelClassname
        .Item("ExcelTplDir", Nothing) = _ExcelTplDir
        .Item("InventorClassname", Nothing) = _InventorClassname
        .Item("InventorPrg", Nothing) = _InventorPrg
        .Item("InventorArgs", Nothing) = _InventorArgs
        .Item("InventorWrd", Nothing) = _InventorWrd
        .Item("InventorWt", Nothing) = _InventorWt
        .Item("InventorTplDir", Nothing) = _InventorTplDir
        .Item("InventorProps", Nothing) = _InventorProps
        .Item("OutlookClassname", Nothing) = _OutlookClassname
        .Item("OutlookTplDir", Nothing) = _OutlookTplDir
        .Item("SldWorksClassname", Nothing) = _SldWorksClassname
        .Item("SldWorksPrg", Nothing) = _SldWorksPrg
        .Item("SldWorksArgs", Nothing) = _SldWorksArgs
        .Item("SldWorksWrd", Nothing) = _SldWorksWrd
        .Item("SldWorksWt", Nothing) = _SldWorksWt
        .Item("SldWorksTplDir", Nothing) = _SldWorksTplDir
        .Item("SldWorksProps", Nothing) = _SldWorksProps
        .Item("SolidEdgeClassname", Nothing) = _SolidEdgeClassname
        .Item("SolidEdgePrg", Nothing) = _SolidEdgePrg
        .Item("SolidEdgeArgs", Nothing) = _SolidEdgeArgs
        .Item("SolidEdgeWrd", Nothing) = _SolidEdgeWrd
        .Item("SolidEdgeWt", Nothing) = _SolidEdgeWt
        .Item("SolidEdgeTplDir", Nothing) = _SolidEdgeTplDir
        .Item("TopSolidClassname", Nothing) = _TopSolidClassname
        .Item("TopSolidPrg", Nothing) = _TopSolidPrg
        .Item("TopSolidArgs", Nothing) = _TopSolidArgs
        .Item("TopSolidWrd", Nothing) = _TopSolidWrd
        .Item("TopSolidWt", Nothing) = _TopSolidWt
        .Item("TopSolidTplDir", Nothing) = _TopSolidTplDir
        .Item("WordClassname", Nothing) = _WordClassname
        .Item("WordTplDir", Nothing) = _WordTplDir
        .Item("PdfTplDir", Nothing) = _PdfTplDir
        .Item("PdfModeSettingsCam", Nothing) = _PdfModeSettingsCam
        ' Barcode values are read live from the controls. Whatever is set on a control at this
        ' moment gets stored, including changes other code made to the control directly, which
        ' never went through these properties and never raised the flag.
        .Item("QRCode_BarsFillMode", Nothing) = _QRCode.BarsFillMode
        .Item("QRCode_EncodingMode", Nothing) = _QRCode.EncodingMode
        .Item("QRCode_ErrorCorrectionLevel", Nothing) = _QRCode.ErrorCorrectionLevel
        .Item("QRCode_SizeVersion", Nothing) = _QRCode.SizeVersion
        .Item("QRCode_Stretch", Nothing) = _QRCode.Stretch
        .Item("QRCode_WidthToHeightRatio", Nothing) = _QRCode.WidthToHeightRatio
        .Item("QRCode_XDimension", Nothing) = _QRCode.XDimension
        .Item("QRCode_Data", Nothing) = _QRCode.Data
        .Item("QRCode_Size", Nothing) = _QRCode.Size
        .Item("Code128_ShowText", Nothing) = _Code128.ShowText
        .Item("Code128_BarsFillMode", Nothing) = _Code128.BarsFillMode
        .Item("Code128_CodeType", Nothing) = _Code128.CodeType
        .Item("Code128_Stretch", Nothing) = _Code128.Stretch
        .Item("Code128_WidthToHeightRatio", Nothing) = _Code128.WidthToHeightRatio
        .Item("Code128_XDimension", Nothing) = _Code128.XDimension
        .Item("Code128_Data", Nothing) = _Code128.Data
        .Item("Code128_Size", Nothing) = _Code128.Size
        .Item("Code39_ShowText", Nothing) = _Code39.ShowText
        .Item("Code39_BarsFillMode", Nothing) = _Code39.BarsFillMode
        .Item("Code39_Stretch", Nothing) = _Code39.Stretch
        .Item("Code39_WidthToHeightRatio", Nothing) = _Code39.WidthToHeightRatio
        .Item("Code39_XDimension", Nothing) = _Code39.XDimension
        .Item("Code39_Data", Nothing) = _Code39.Data
        ' This is the last Item write. If it or any earlier write throws, Save below is skipped,
        ' and the in-memory store is left holding the keys written so far.
        .Item("Code39_Size", Nothing) = _Code39.Size
        ' This call must stay after all Item writes, because until it runs the new values exist
        ' only in the in-memory store.
        .Save()
      End With
      ' The flag is cleared only after .Save() returns. When a write or the save fails, the catch
      ' leaves the flag set, so HasChanges stays True and a caller can tell that the save did not
      ' complete.
      _SettingsChanged = False
    Catch ex As Exception
      ' As in LoadSettings, the failure is only displayed. SaveSettings returns normally, and
      ' HasChanges is the way to tell that it did not finish.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region " IDisposable Support "
  ''' <summary>
  ''' Dispose(Boolean) sets this field and reads it. No other member looks at it.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls

  ''' <summary>
  ''' Nothing is released here. The store and the barcode controls come from the caller and remain
  ''' the caller's to dispose, and disposedValue only records that Dispose ran.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    ' The field is set on every call, so after the first Dispose it stays True and later calls
    ' change nothing else.
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    ' This tells the runtime not to run a finalizer for this object once it has been disposed.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#Region " Settings Default "
  ''' <summary>load default settings</summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    ' Nothing here calls Save on objSt. The added defaults stay in memory until the store is
    ' saved, for example by SaveSettings.
    Try
      ' Each line assigns stKey first, so the ContainsKey test and the write on that line always
      ' use the same key text.
      Dim stKey As String = ""
      ' Each key is written only when it is missing, so values already in the store are never
      ' overwritten, and running this more than once changes nothing further. The key text here
      ' must match LoadSettings and SaveSettings exactly, or the loaded key gets no default.
      stKey = "AcadClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "AutoCAD.Application"
      ' An empty-string default loads as "", so the grid starts blank for this entry. The first
      ' non-empty value entered is the first change the setter records.
      stKey = "AcadPrg" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "AcadArgs" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "AcadWrd" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      ' Every program's wait default is 1000. The setters store any Integer, including zero or a
      ' negative value.
      stKey = "AcadWt" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1000
      stKey = "AcadTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "ExcelClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "Excel.Application"
      stKey = "ExcelTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "InventorClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "Inventor.Application"
      ' $(IvPath) is written as literal text, both here and in InventorWrd below. It comes back
      ' from LoadSettings with the placeholder still in it.
      stKey = "InventorPrg" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "$(IvPath)\Inventor.exe"
      stKey = "InventorArgs" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "InventorWrd" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "$(IvPath)"
      stKey = "InventorWt" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1000
      stKey = "InventorTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "InventorProps" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "OutlookClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "Outlook.Application"
      stKey = "OutlookTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "SldWorksClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "SldWorks.Application"
      ' Like the Inventor entries, $(SwPath) is kept as literal text in both the program path and
      ' the working folder.
      stKey = "SldWorksPrg" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "$(SwPath)\SldWorks.exe"
      stKey = "SldWorksArgs" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "SldWorksWrd" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "$(SwPath)"
      stKey = "SldWorksWt" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1000
      stKey = "SldWorksTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "SldWorksProps" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "SolidEdgeClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "SolidEdge.Application"
      stKey = "SolidEdgePrg" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "SolidEdgeArgs" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "SolidEdgeWrd" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "SolidEdgeWt" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1000
      stKey = "SolidEdgeTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "TopSolidClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "TopSolid.Application"
      stKey = "TopSolidPrg" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "TopSolidArgs" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "TopSolidWrd" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      stKey = "TopSolidWt" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1000
      stKey = "TopSolidTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "WordClassname" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "Word.Application"
      stKey = "WordTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""

      stKey = "PdfTplDir" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = ""
      ' 0 is written as an Integer, the same type as the PdfModeSettingsCam field, so loading it
      ' needs no widening.
      stKey = "PdfModeSettingsCam" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 0

      ' Enum defaults are stored as the enum type rather than as a bare integer, so the value
      ' written matches the type of the barcode property it is later loaded into.
      stKey = "QRCode_BarsFillMode" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(0, BarsFillMode)
      ' Each number is cast to its enum type and written as it stands. Changing one changes what a
      ' new store loads into the control, while stores that already hold the key keep their value.
      stKey = "QRCode_EncodingMode" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(2, EncodingMode)
      stKey = "QRCode_ErrorCorrectionLevel" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(0, QRCodeErrorCorrectionLevel)
      stKey = "QRCode_SizeVersion" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(7, SizeVersion)
      ' Stretch comes from System.Windows.Media, so the named members None and Fill are used here
      ' instead of numbers.
      stKey = "QRCode_Stretch" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = Stretch.None
      ' The default is stored as an Integer while the ratio properties are Double. Loading widens
      ' it, so 30 becomes 30.0 and 1 becomes 1.0.
      stKey = "QRCode_WidthToHeightRatio" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1
      stKey = "QRCode_XDimension" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 1
      ' This default is written only for a missing key. Editing the literal has no effect on
      ' stores that already contain QRCode_Data.
      stKey = "QRCode_Data" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "http://www.company.example/"
      ' Sizes are stored as System.Drawing.Size with width first: 190 by 190 for the QR code here,
      ' and 300 by 60 for both linear codes.
      stKey = "QRCode_Size" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = New System.Drawing.Size(190, 190)
      stKey = "Code128_ShowText" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = True
      stKey = "Code128_BarsFillMode" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(0, BarsFillMode)
      ' As with the other enum defaults, the cast keeps the stored value typed as Code128CodeType.
      ' LoadSettings assigns it to CodeType without a numeric conversion.
      stKey = "Code128_CodeType" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(0, Code128CodeType)
      stKey = "Code128_Stretch" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = Stretch.Fill
      stKey = "Code128_WidthToHeightRatio" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 30
      ' This default is already a Double, so 0.5 loads unchanged into XDimension.
      stKey = "Code128_XDimension" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 0.5
      ' Like the other Data defaults, this is a plain string that the barcode shows until the user
      ' changes it.
      stKey = "Code128_Data" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "Example Company Ltd"
      stKey = "Code128_Size" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = New System.Drawing.Size(300, 60)
      stKey = "Code39_ShowText" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = True
      stKey = "Code39_BarsFillMode" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = CType(0, BarsFillMode)
      stKey = "Code39_Stretch" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = Stretch.Fill
      stKey = "Code39_WidthToHeightRatio" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 30
      stKey = "Code39_XDimension" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = 0.5
      ' Whether this default text can be drawn as Code39 is not checked anywhere in this class.
      stKey = "Code39_Data" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = "+15550100123"
      stKey = "Code39_Size" : If Not objSt.ContainsKey(stKey) Then objSt.Item(stKey, Nothing) = New System.Drawing.Size(300, 60)

    Catch ex As Exception
      ' Only the message is shown here, while LoadSettings and SaveSettings show the whole
      ' exception. Keys added before the failing line stay added, and the lines after it are
      ' skipped.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try

  End Sub
#End Region ' Settings Default

End Class
