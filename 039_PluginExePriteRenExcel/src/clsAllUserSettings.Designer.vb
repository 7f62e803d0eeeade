Imports System.ComponentModel
Imports System.IO
Imports GalbeVex

''' <summary>
''' Klasse für all user settings
''' </summary>
''' <remarks></remarks>
<Serializable(), DefaultPropertyAttribute("MySetting")>
Partial Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements SettingsIface.ISettings
  Implements IDisposable

#Region "Declarations"
  Private _SettingsChanged As Boolean = False
  ' Deklaration Klasse zum Abspeichern der User-Settings
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  ' temporäres Passwort für Punkt-Setting
  Private _Password As String = "<ENCRYPTION_KEY>"
  ' Deklaration Variablen all-user Settings
  Private disposedValue As Boolean

#End Region ' Declarations

#Region "Properties"

  ''' <summary>Geändert-Flag</summary>
  <Browsable(False)>
  Public Property SettingsChanged() As Boolean
    Get
      Return _SettingsChanged
    End Get
    Set(ByVal value As Boolean)
      _SettingsChanged = value
    End Set
  End Property

#End Region ' Properties

#Region "Constructor/Destructor"
  ''' <summary>
  ''' Konstruktor PluginExePriteRenExcelSettings
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    LoadSettings()
  End Sub

#End Region ' Constructor/Destructor

#Region "Public Properties"
  <DisplayName("AllUsersSettingsPath"), [Description]("AllUsersSettingsPath")>
  <Category("General")>
  <LocalizedDisplayMode("101")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      Return _MelneNorSettings.Path
    End Get
  End Property

#Region "Kategorie DirTpl"
  Private _DirTpl As String
  <DisplayName("DirTpl"), [Description]("DirTpl")>
  <Category("DirTpl")>
  <LocalizedDisplayMode("201")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DirTpl() As String
    Get
      Return _DirTpl
    End Get
    Set(ByVal value As String)
      If _DirTpl <> value Then
        _DirTpl = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region 'Kategorie DirTpl

#Region "Kategorie FileTpl"
  Private _FileTpl As String
  <DisplayName("FileTpl"), [Description]("FileTpl")>
  <Category("FileTpl")>
  <LocalizedDisplayMode("202")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML Files (*.xml)|*.xml", 0, True)>
  Public Property FileTpl() As String
    Get
      Return _FileTpl
    End Get
    Set(ByVal value As String)
      If _FileTpl <> value Then
        _FileTpl = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region 'Kategorie FileTpl

#Region "Kategorie FileUid"
  Private _FileUid As String
  <DisplayName("FileUid"), [Description]("FileUid")>
  <Category("FileUid")>
  <LocalizedDisplayMode("203")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML Files (*.xml)|*.xml", 0, True)>
  Public Property FileUid() As String
    Get
      Return _FileUid
    End Get
    Set(ByVal value As String)
      If _FileUid <> value Then
        _FileUid = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region 'Kategorie FileUid

#Region "Kategorie OALType"
  Private _OALType As enumOALType
  <DisplayName("OALType"), [Description]("OALType")>
  <Category("OALType")>
  <LocalizedDisplayMode("204")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property OALType() As enumOALType
    Get
      Return _OALType
    End Get
    Set(ByVal value As enumOALType)
      If _OALType <> value Then
        _OALType = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie OALType

#Region "Kategorie CnnDataSource"
  Private _CnnDataSource As String
  <DisplayName("CnnDataSource"), [Description]("CnnDataSource")>
  <Category("CnnDataSource")>
  <LocalizedDisplayMode("205")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CnnDataSource() As String
    Get
      Return _CnnDataSource
    End Get
    Set(ByVal value As String)
      If _CnnDataSource <> value Then
        _CnnDataSource = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CnnDataSource

#Region "Kategorie CnnInitialCatalog"
  Private _CnnInitialCatalog As String
  <DisplayName("CnnInitialCatalog"), [Description]("CnnInitialCatalog")>
  <Category("CnnInitialCatalog")>
  <LocalizedDisplayMode("206")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CnnInitialCatalog() As String
    Get
      Return _CnnInitialCatalog
    End Get
    Set(ByVal value As String)
      If _CnnInitialCatalog <> value Then
        _CnnInitialCatalog = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CnnInitialCatalog

#Region "Kategorie CnnUserId"
  Private _CnnUserId As String
  <DisplayName("CnnUserId"), [Description]("CnnUserId")>
  <Category("CnnUserId")>
  <LocalizedDisplayMode("207")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CnnUserId() As String
    Get
      Return _CnnUserId
    End Get
    Set(ByVal value As String)
      If _CnnUserId <> value Then
        _CnnUserId = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CnnUserId

#Region "Kategorie CnnPassword"
  Private _CnnPassword As String
  <DisplayName("CnnPassword"), [Description]("CnnPassword")>
  <Category("CnnPassword")>
  <PasswordPropertyText(True)>
  <LocalizedDisplayMode("208")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CnnPassword() As String
    Get
      Return _CnnPassword
    End Get
    Set(ByVal value As String)
      If _CnnPassword <> value Then
        _CnnPassword = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CnnPassword

#Region "Kategorie FileEdt"
  Private _FileEdt As String
  <DisplayName("FileEdt"), [Description]("FileEdt")>
  <Category("FileEdt")>
  <LocalizedDisplayMode("209")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML Files (*.xml)|*.xml", 0, True)>
  Public Property FileEdt() As String
    Get
      Return _FileEdt
    End Get
    Set(ByVal value As String)
      If _FileEdt <> value Then
        _FileEdt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie FileEdt

#Region "Kategorie ColumnInternal"
  Private _ColumnInternal As String
  <DisplayName("ColumnInternal"), [Description]("ColumnInternal")>
  <Category("ColumnInternal")>
  <LocalizedDisplayMode("210")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property ColumnInternal() As String
    Get
      Return _ColumnInternal
    End Get
    Set(ByVal value As String)
      If _ColumnInternal <> value Then
        _ColumnInternal = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie ColumnInternal

#Region "Kategorie ColumnExternal"
  Private _ColumnExternal As String
  <DisplayName("ColumnExternal"), [Description]("ColumnExternal")>
  <Category("ColumnExternal")>
  <LocalizedDisplayMode("211")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property ColumnExternal() As String
    Get
      Return _ColumnExternal
    End Get
    Set(ByVal value As String)
      If _ColumnExternal <> value Then
        _ColumnExternal = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie ColumnExternal

#Region "Kategorie CamColumnSearch"
  Private _CamColumnSearch As String
  <DisplayName("CamColumnSearch"), [Description]("CamColumnSearch")>
  <Category("CamColumnSearch")>
  <LocalizedDisplayMode("212")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CamColumnSearch() As String
    Get
      Return _CamColumnSearch
    End Get
    Set(ByVal value As String)
      If _CamColumnSearch <> value Then
        _CamColumnSearch = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CamColumnSearch

#Region "Kategorie CAQ"
  ' Datenbank-Datasource Sql-Server
  Private _CaqDataSource As String
  <DisplayName("CaqDataSource"), [Description]("CaqDataSource")>
  <Category("CaqDataSource")>
  <LocalizedDisplayMode("301")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqDataSource() As String
    Get
      Return _CaqDataSource
    End Get
    Set(ByVal value As String)
      If _CaqDataSource <> value Then
        _CaqDataSource = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Initial-Catalog Sql-Server
  Private _CaqInitialCatalog As String
  <DisplayName("CaqInitialCatalog"), [Description]("CaqInitialCatalog")>
  <Category("CaqInitialCatalog")>
  <LocalizedDisplayMode("302")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqInitialCatalog() As String
    Get
      Return _CaqInitialCatalog
    End Get
    Set(ByVal value As String)
      If _CaqInitialCatalog <> value Then
        _CaqInitialCatalog = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Userid Sql-Server
  Private _CaqUserId As String
  <DisplayName("CaqUserId"), [Description]("CaqUserId")>
  <Category("CaqUserId")>
  <LocalizedDisplayMode("303")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqUserId() As String
    Get
      Return _CaqUserId
    End Get
    Set(ByVal value As String)
      If _CaqUserId <> value Then
        _CaqUserId = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Passwort Sql-Server
  Private _CaqPassword As String
  <DisplayName("CaqPassword"), [Description]("CaqPassword")>
  <Category("CaqPassword")>
  <PasswordPropertyText(True)>
  <LocalizedDisplayMode("304")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqPassword() As String
    Get
      Return _CaqPassword
    End Get
    Set(ByVal value As String)
      If _CaqPassword <> value Then
        _CaqPassword = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _CaqSubDir As String
  <DisplayName("CaqSubDir"), [Description]("CaqSubDir")>
  <Category("CaqSubDir")>
  <LocalizedDisplayMode("305")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqSubDir() As String
    Get
      Return _CaqSubDir
    End Get
    Set(ByVal value As String)
      If _CaqSubDir <> value Then
        _CaqSubDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Filter
  Private _CaqFilter As String
  <DisplayName("CaqFilter"), [Description]("CaqFilter")>
  <Category("CaqFilter")>
  <LocalizedDisplayMode("306")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqFilter() As String
    Get
      Return _CaqFilter
    End Get
    Set(ByVal value As String)
      If _CaqFilter <> value Then
        _CaqFilter = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Filter
  Private _CaqFileNo As String
  <DisplayName("CaqFileNo"), [Description]("CaqFileNo")>
  <Category("CaqFileNo")>
  <LocalizedDisplayMode("307")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqFileNo() As String
    Get
      Return _CaqFileNo
    End Get
    Set(ByVal value As String)
      If _CaqFileNo <> value Then
        _CaqFileNo = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Dateiname
  Private _CaqFilename As String
  <DisplayName("CaqFilename"), [Description]("CaqFilename")>
  <Category("CaqFilename")>
  <LocalizedDisplayMode("308")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqFilename() As String
    Get
      Return _CaqFilename
    End Get
    Set(ByVal value As String)
      If _CaqFilename <> value Then
        _CaqFilename = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Dateiname Sonderzeichen auffüllen
  Private _CaqFilenameTotalWidth As Integer
  <DisplayName("CaqFilenameTotalWidth"), [Description]("CaqFilenameTotalWidth")>
  <Category("CaqFilenameTotalWidth")>
  <LocalizedDisplayMode("309")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property CaqFilenameTotalWidth() As Integer
    Get
      Return _CaqFilenameTotalWidth
    End Get
    Set(ByVal value As Integer)
      If _CaqFilenameTotalWidth <> value Then
        _CaqFilenameTotalWidth = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Unterverzeichnis für Datei-Ausgabe Job
  Private _CaqDirSubJob As String
  <DisplayName("CaqDirSubJob"), [Description]("CaqDirSubJob")>
  <Category("CaqDirSubJob")>
  <LocalizedDisplayMode("310")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property CaqDirSubJob() As String
    Get
      Return _CaqDirSubJob
    End Get
    Set(ByVal value As String)
      If _CaqDirSubJob <> value Then
        _CaqDirSubJob = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Unterverzeichnis für Datei-Ausgabe NC
  Private _CaqDirSubNc As String
  <DisplayName("CaqDirSubNc"), [Description]("CaqDirSubNc")>
  <Category("CaqDirSubNc")>
  <LocalizedDisplayMode("311")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property CaqDirSubNc() As String
    Get
      Return _CaqDirSubNc
    End Get
    Set(ByVal value As String)
      If _CaqDirSubNc <> value Then
        _CaqDirSubNc = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' HTMLTemplate
  Private _CaqHtmlTpl As String
  <DisplayName("CaqHtmlTpl"), [Description]("CaqHtmlTpl")>
  <Category("CaqHtmlTpl")>
  <LocalizedDisplayMode("312")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("HTML Files (*.html)|*.html", 0, True)>
  Public Property CaqHtmlTpl() As String
    Get
      Return _CaqHtmlTpl
    End Get
    Set(ByVal value As String)
      If _CaqHtmlTpl <> value Then
        _CaqHtmlTpl = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie CAQ

#Region "Kategorie DAS"
  ' Garage
  Private _DasFileGarage As String
  <DisplayName("DasFileGarage"), [Description]("DasFileGarage")>
  <Category("DasFileGarage")>
  <LocalizedDisplayMode("401")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML Files (*.xml)|*.xml", 0, True)>
  Public Property DasFileGarage() As String
    Get
      Return _DasFileGarage
    End Get
    Set(ByVal value As String)
      If _DasFileGarage <> value Then
        _DasFileGarage = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie DAS

#Region "Kategorie SMTP"
  ' Datenausgabeverzeichnis
  Private _SmtpDirTpl As String
  <DisplayName("SmtpDirTpl"), [Description]("SmtpDirTpl")>
  <Category("SmtpDirTpl")>
  <LocalizedDisplayMode("501")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property SmtpDirTpl() As String
    Get
      Return _SmtpDirTpl
    End Get
    Set(ByVal value As String)
      If _SmtpDirTpl <> value Then
        _SmtpDirTpl = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Email-Absender
  Private _SmtpEmailFrom As String
  <DisplayName("SmtpEmailFrom"), [Description]("SmtpEmailFrom")>
  <Category("SmtpEmailFrom")>
  <LocalizedDisplayMode("502")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpEmailFrom() As String
    Get
      Return _SmtpEmailFrom
    End Get
    Set(ByVal value As String)
      If _SmtpEmailFrom <> value Then
        _SmtpEmailFrom = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Email-Empfänger
  Private _SmtpEmailTo As String
  <DisplayName("SmtpEmailTo"), [Description]("SmtpEmailTo")>
  <Category("SmtpEmailTo")>
  <LocalizedDisplayMode("503")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpEmailTo() As String
    Get
      Return _SmtpEmailTo
    End Get
    Set(ByVal value As String)
      If _SmtpEmailTo <> value Then
        _SmtpEmailTo = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' SendMode
  Private _SmtpSendMode As Integer
  <DisplayName("SmtpSendMode"), [Description]("SmtpSendMode")>
  <Category("SmtpSendMode")>
  <LocalizedDisplayMode("504")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpSendMode() As Integer
    Get
      Return _SmtpSendMode
    End Get
    Set(ByVal value As Integer)
      If _SmtpSendMode <> value Then
        _SmtpSendMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Template-Field für Auftrgsnummer aus Cam
  Private _SmtpOrderFromCamFld As String
  <DisplayName("SmtpOrderFromCamFld"), [Description]("SmtpOrderFromCamFld")>
  <Category("SmtpOrderFromCamFld")>
  <LocalizedDisplayMode("505")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpOrderFromCamFld() As String
    Get
      Return _SmtpOrderFromCamFld
    End Get
    Set(ByVal value As String)
      If _SmtpOrderFromCamFld <> value Then
        _SmtpOrderFromCamFld = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Template-Field für Auftrgsnummer aus Cam
  Private _SmtpOrdernumberFromCamFld As String
  <DisplayName("SmtpOrdernumberFromCamFld"), [Description]("SmtpOrdernumberFromCamFld")>
  <Category("SmtpOrdernumberFromCamFld")>
  <LocalizedDisplayMode("506")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpOrdernumberFromCamFld() As String
    Get
      Return _SmtpOrdernumberFromCamFld
    End Get
    Set(ByVal value As String)
      If _SmtpOrdernumberFromCamFld <> value Then
        _SmtpOrdernumberFromCamFld = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Template-Field für Email-Empfänger aus Cam (Feldinhalt enthält Email-Adresse)
  Private _SmtpEmailToCamFld As String
  <DisplayName("SmtpEmailToCamFld"), [Description]("SmtpEmailToCamFld")>
  <Category("SmtpEmailToCamFld")>
  <LocalizedDisplayMode("507")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property SmtpEmailToCamFld() As String
    Get
      Return _SmtpEmailToCamFld
    End Get
    Set(ByVal value As String)
      If _SmtpEmailToCamFld <> value Then
        _SmtpEmailToCamFld = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie SMTP

#Region "Kategorie Order"
  ' Datenbank-Ausgabeverzeichnis
  Private _OrdDataSource As String
  <DisplayName("OrdDataSource"), [Description]("OrdDataSource")>
  <Category("OrdDataSource")>
  <LocalizedDisplayMode("601")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OrdDataSource() As String
    Get
      Return _OrdDataSource
    End Get
    Set(ByVal value As String)
      If _OrdDataSource <> value Then
        _OrdDataSource = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _OrdInitialCatalog As String
  <DisplayName("OrdInitialCatalog"), [Description]("OrdInitialCatalog")>
  <Category("OrdInitialCatalog")>
  <LocalizedDisplayMode("602")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OrdInitialCatalog() As String
    Get
      Return _OrdInitialCatalog
    End Get
    Set(ByVal value As String)
      If _OrdInitialCatalog <> value Then
        _OrdInitialCatalog = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _OrdUserId As String
  <DisplayName("OrdUserId"), [Description]("OrdUserId")>
  <Category("OrdUserId")>
  <LocalizedDisplayMode("603")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OrdUserId() As String
    Get
      Return _OrdUserId
    End Get
    Set(ByVal value As String)
      If _OrdUserId <> value Then
        _OrdUserId = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _OrdPassword As String
  <DisplayName("OrdPassword"), [Description]("OrdPassword")>
  <Category("OrdPassword")>
  <PasswordPropertyText(True)>
  <LocalizedDisplayMode("604")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OrdPassword() As String
    Get
      Return _OrdPassword
    End Get
    Set(ByVal value As String)
      If _OrdPassword <> value Then
        _OrdPassword = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _OrdSubDir As String
  <DisplayName("OrdSubDir"), [Description]("OrdSubDir")>
  <Category("OrdSubDir")>
  <LocalizedDisplayMode("605")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property OrdSubDir() As String
    Get
      Return _OrdSubDir
    End Get
    Set(ByVal value As String)
      If _OrdSubDir <> value Then
        _OrdSubDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region ' Kategorie Order

#Region "Kategorie Tnt"
  ' Datenbank-Ausgabeverzeichnis
  Private _TntDir As String
  <DisplayName("TntDir"), [Description]("TntDir")>
  <Category("Tnt")>
  <LocalizedDisplayMode("701")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property TntDir() As String
    Get
      Return _TntDir
    End Get
    Set(ByVal value As String)
      If _TntDir <> value Then
        _TntDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _TntFilePdf As String
  <DisplayName("TntFilePdf"), [Description]("TntFilePdf")>
  <Category("Tnt")>
  <LocalizedDisplayMode("702")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property TntFilePdf() As String
    Get
      Return _TntFilePdf
    End Get
    Set(ByVal value As String)
      If _TntFilePdf <> value Then
        _TntFilePdf = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Datenbank-Ausgabeverzeichnis
  Private _TntKdNr As String
  <DisplayName("TntKdNr"), [Description]("TntKdNr")>
  <Category("Tnt")>
  <LocalizedDisplayMode("703")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property TntKdNr() As String
    Get
      Return _TntKdNr
    End Get
    Set(ByVal value As String)
      If _TntKdNr <> value Then
        _TntKdNr = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region ' Kategorie Tnt

#Region "Kategorie Scan"
  ' Scan-Verzeichnis
  Private _ScanDir As String
  <DisplayName("ScanDir"), [Description]("ScanDir")>
  <Category("Scan")>
  <LocalizedDisplayMode("801")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property ScanDir() As String
    Get
      Return _ScanDir
    End Get
    Set(ByVal value As String)
      If _ScanDir <> value Then
        _ScanDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Scan-Suchmuster (Datenbank- und Exportdatei)
  Private _ScanSearchPattern As String
  <DisplayName("ScanSearchPattern"), [Description]("ScanSearchPattern")>
  <Category("Scan")>
  <LocalizedDisplayMode("802")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property ScanSearchPattern() As String
    Get
      Return _ScanSearchPattern
    End Get
    Set(ByVal value As String)
      If _ScanSearchPattern <> value Then
        _ScanSearchPattern = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Art Auswahldialog
  Private _ScanDlgMode As Integer
  <DisplayName("ScanDlgMode"), [Description]("ScanDlgMode")>
  <Category("Scan")>
  <LocalizedDisplayMode("803")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property ScanDlgMode() As Integer
    Get
      Return _ScanDlgMode
    End Get
    Set(ByVal value As Integer)
      If _ScanDlgMode <> value Then
        _ScanDlgMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie Scan

#Region "Kategorie Pdf"
  Private _PdfModeSettingsCam As Integer
  <DisplayName("PdfModeSettingsCam")>
  <Description("PdfModeSettingsCam")>
  <Category("Pdf")>
  <LocalizedDisplayMode("901")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 2, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property PdfModeSettingsCam() As Integer
    Get
      Return _PdfModeSettingsCam
    End Get
    Set(ByVal value As Integer)
      If _PdfModeSettingsCam <> value Then
        _PdfModeSettingsCam = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie Pdf

#Region "Kategorie DataLake"
  ' Data-Lake-Verzeichnis
  Private _DataLakeDir As String
  <DisplayName("DataLakeDir"), [Description]("DataLakeDir")>
  <Category("DataLake")>
  <LocalizedDisplayMode("931")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DataLakeDir() As String
    Get
      Return _DataLakeDir
    End Get
    Set(ByVal value As String)
      If _DataLakeDir <> value Then
        _DataLakeDir = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Suchmuster für Verzeichnisse
  Private _DataLakeSearchPatternDirs As String
  <DisplayName("DataLakeSearchPatternDirs"), [Description]("DataLakeSearchPatternDirs")>
  <Category("DataLake")>
  <LocalizedDisplayMode("310")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DataLakeSearchPatternDirs() As String
    Get
      Return _DataLakeSearchPatternDirs
    End Get
    Set(ByVal value As String)
      If _DataLakeSearchPatternDirs <> value Then
        _DataLakeSearchPatternDirs = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Extensions für Filterung Kunden-Jobnr. 
  Private _DataLakeSearchPatternExtensions As String
  <DisplayName("DataLakeSearchPatternExtensions"), [Description]("DataLakeSearchPatternExtensions")>
  <Category("DataLake")>
  <LocalizedDisplayMode("310")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DataLakeSearchPatternExtensions() As String
    Get
      Return _DataLakeSearchPatternExtensions
    End Get
    Set(ByVal value As String)
      If _DataLakeSearchPatternExtensions <> value Then
        _DataLakeSearchPatternExtensions = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' Exclusions für Filterung Kunden-Jobnr. 
  Private _DataLakeSearchPatternExclusions As String
  <DisplayName("DataLakeSearchPatternExclusions"), [Description]("DataLakeSearchPatternExclusions")>
  <Category("DataLake")>
  <LocalizedDisplayMode("311")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DataLakeSearchPatternExclusions() As String
    Get
      Return _DataLakeSearchPatternExclusions
    End Get
    Set(ByVal value As String)
      If _DataLakeSearchPatternExclusions <> value Then
        _DataLakeSearchPatternExclusions = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor_00
  Private _DataLakeUtNodeAppearanceBackColor_00 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor_00"), [Description]("DataLakeUtNodeAppearanceBackColor_00")>
  <Category("DataLake")>
  <LocalizedDisplayMode("320")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor_00() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor_00
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor_00 <> value Then
        _DataLakeUtNodeAppearanceBackColor_00 = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor_01
  Private _DataLakeUtNodeAppearanceBackColor_01 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor_01"), [Description]("DataLakeUtNodeAppearanceBackColor_01")>
  <Category("DataLake")>
  <LocalizedDisplayMode("321")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor_01() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor_01
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor_01 <> value Then
        _DataLakeUtNodeAppearanceBackColor_01 = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor_02
  Private _DataLakeUtNodeAppearanceBackColor_02 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor_02"), [Description]("DataLakeUtNodeAppearanceBackColor_02")>
  <Category("DataLake")>
  <LocalizedDisplayMode("322")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor_02() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor_02
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor_02 <> value Then
        _DataLakeUtNodeAppearanceBackColor_02 = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor_03
  Private _DataLakeUtNodeAppearanceBackColor_03 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor_03"), [Description]("DataLakeUtNodeAppearanceBackColor_03")>
  <Category("DataLake")>
  <LocalizedDisplayMode("323")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor_03() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor_03
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor_03 <> value Then
        _DataLakeUtNodeAppearanceBackColor_03 = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor2_01
  Private _DataLakeUtNodeAppearanceBackColor2_01 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor2_01"), [Description]("DataLakeUtNodeAppearanceBackColor2_01")>
  <Category("DataLake")>
  <LocalizedDisplayMode("324")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor2_01() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor2_01
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor2_01 <> value Then
        _DataLakeUtNodeAppearanceBackColor2_01 = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' TreeView-Node-Appearance BackColor2_02
  Private _DataLakeUtNodeAppearanceBackColor2_02 As Color
  <DisplayName("DataLakeUtNodeAppearanceBackColor2_02"), [Description]("DataLakeUtNodeAppearanceBackColor2_02")>
  <Category("DataLake")>
  <LocalizedDisplayMode("325")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeUtNodeAppearanceBackColor2_02() As Color
    Get
      Return _DataLakeUtNodeAppearanceBackColor2_02
    End Get
    Set(ByVal value As Color)
      If _DataLakeUtNodeAppearanceBackColor2_02 <> value Then
        _DataLakeUtNodeAppearanceBackColor2_02 = value
        _SettingsChanged = True
      End If
    End Set
  End Property


  ' ColumnChooser XML-Datei
  Private _DataLakeColChooserFile As String
  <DisplayName("DataLakeColChooserFile"), [Description]("DataLakeColChooserFile")>
  <Category("DataLake")>
  <LocalizedDisplayMode("324")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML-File (*.xml)|*.xml", 0, True)>
  Public Property DataLakeColChooserFile() As String
    Get
      Return _DataLakeColChooserFile
    End Get
    Set(ByVal value As String)
      If _DataLakeColChooserFile <> value Then
        _DataLakeColChooserFile = value
        _SettingsChanged = True
      End If
    End Set
  End Property


  ' PDF-Zusatzinfo-Datei für ClassInfo
  Private _DataLakePdfExtractionFile As String
  <DisplayName("DataLakePdfExtractionFile"), [Description]("DataLakePdfExtractionFile")>
  <Category("DataLake")>
  <LocalizedDisplayMode("325")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <LocalizedFileNameEditor("XML-File (*.xml)|*.xml", 0, True)>
  Public Property DataLakePdfExtractionFile() As String
    Get
      Return _DataLakePdfExtractionFile
    End Get
    Set(ByVal value As String)
      If _DataLakePdfExtractionFile <> value Then
        _DataLakePdfExtractionFile = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeUniqueIDCheck
  Private _DataLakeUniqueIDCheck As Integer
  <DisplayName("DataLakeUniqueIDCheck")>
  <Description("DataLakeUniqueIDCheck")>
  <Category("DataLake")>
  <LocalizedDisplayMode("331")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 3, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property DataLakeUniqueIDCheck() As Integer
    Get
      Return _DataLakeUniqueIDCheck
    End Get
    Set(ByVal value As Integer)
      If _DataLakeUniqueIDCheck <> value Then
        _DataLakeUniqueIDCheck = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeInfoFileFormat
  Private _DataLakeInfoFileFormat As Integer
  <DisplayName("DataLakeInfoFileFormat")>
  <Description("DataLakeInfoFileFormat")>
  <Category("DataLake")>
  <LocalizedDisplayMode("332")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 3, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property DataLakeInfoFileFormat() As Integer
    Get
      Return _DataLakeInfoFileFormat
    End Get
    Set(ByVal value As Integer)
      If _DataLakeInfoFileFormat <> value Then
        _DataLakeInfoFileFormat = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeJsonFileFormatting
  Private _DataLakeJsonFormatting As Integer
  <DisplayName("DataLakeJsonFormatting")>
  <Description("DataLakeJsonFormatting")>
  <Category("DataLake")>
  <LocalizedDisplayMode("333")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 1, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property DataLakeJsonFormatting() As Integer
    Get
      Return _DataLakeJsonFormatting
    End Get
    Set(ByVal value As Integer)
      If _DataLakeJsonFormatting <> value Then
        _DataLakeJsonFormatting = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeInfoFileContentFormat
  Private _DataLakeInfoFileContentFormat As Integer
  <DisplayName("DataLakeInfoFileContentFormat")>
  <Description("DataLakeInfoFileContentFormat")>
  <Category("DataLake")>
  <LocalizedDisplayMode("334")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 3, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property DataLakeInfoFileContentFormat() As Integer
    Get
      Return _DataLakeInfoFileContentFormat
    End Get
    Set(ByVal value As Integer)
      If _DataLakeInfoFileContentFormat <> value Then
        _DataLakeInfoFileContentFormat = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeExportFilenameMode
  Private _DataLakeExportFilenameMode As Integer
  <DisplayName("DataLakeExportFilenameMode")>
  <Description("DataLakeExportFilenameMode")>
  <Category("DataLake")>
  <LocalizedDisplayMode("335")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <LocalizedMinMax(0, 2, 1)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(Drawing.Design.UITypeEditor))>
  Public Property DataLakeExportFilenameMode() As Integer
    Get
      Return _DataLakeExportFilenameMode
    End Get
    Set(ByVal value As Integer)
      If _DataLakeExportFilenameMode <> value Then
        _DataLakeExportFilenameMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ' DataLakeOutlookSubject
  Private _DataLakeOutlookSubject As String
  <DisplayName("DataLakeOutlookSubject"), [Description]("DataLakeOutlookSubject")>
  <Category("DataLake")>
  <LocalizedDisplayMode("933")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataLakeOutlookSubject() As String
    Get
      Return _DataLakeOutlookSubject
    End Get
    Set(ByVal value As String)
      If _DataLakeOutlookSubject <> value Then
        _DataLakeOutlookSubject = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region ' Kategorie DataLake

#End Region

#Region "Is Changed"
  ''' <summary>
  ''' Abfrage, ob irgendeine Eigenschaft geändert wurde
  ''' </summary>
  ''' <returns>True/False</returns>
  ''' <remarks></remarks>
  Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
    Return _SettingsChanged
  End Function

#End Region ' Is Changed

#Region "Public Methods"
  ''' <summary>
  ''' Laden aller Settings 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
    Try
      With _MelneNorSettings

        ' Laden DirTpl
        _DirTpl = CType(.Item("DirTpl", Nothing), String)

        ' Laden FileTpl
        _FileTpl = CType(.Item("FileTpl", Nothing), String)

        ' Laden Uid-Datei
        _FileUid = CType(.Item("FileUid", Nothing), String)

        ' Laden OAL-Type PAB/GAL
        _OALType = CType(.Item("OALType", Nothing), enumOALType)

        ' Laden DataSource für PAB bzw. GAL-Konektion
        _CnnDataSource = CType(.Item("CnnDataSource", Nothing), String)

        ' Laden InitialCatalog für PAB bzw. GAL-Konektion
        _CnnInitialCatalog = CType(.Item("CnnInitialCatalog", Nothing), String)

        ' Laden UserId für PAB bzw. GAL-Konektion
        _CnnUserId = CType(.Item("CnnUserId", Nothing), String)

        ' Laden Password für PAB bzw. GAL-Konektion
        _CnnPassword = BrariTro.MelneNorDbCrypt.DecryptString(CType(.Item("CnnPassword", Nothing), String), _Password)

        ' Laden Edt-Datei
        _FileEdt = CType(.Item("FileEdt", Nothing), String)

        ' Laden Spaltenname Externer Adresstype
        _ColumnExternal = CType(.Item("ColumnExternal", Nothing), String)

        ' Laden Spaltenname Interner Adresstype
        _ColumnInternal = CType(.Item("ColumnInternal", Nothing), String)

        ' Laden Spaltenname zum Suchen in Cam
        _CamColumnSearch = CType(.Item("CamColumnSearch", Nothing), String)

        ' ######################### Kategorie CAQ ####################################
        ' Laden Datenbank-Data-Source
        _CaqDataSource = CType(.Item("CaqDataSource", Nothing), String)

        ' Laden Datenbank-Initial-Catalog
        _CaqInitialCatalog = CType(.Item("CaqInitialCatalog", Nothing), String)

        ' Laden Datenbank-Userid
        _CaqUserId = CType(.Item("CaqUserId", Nothing), String)

        ' Laden Datenbank-Passwort
        _CaqPassword = BrariTro.MelneNorDbCrypt.DecryptString(CType(.Item("CaqPassword", Nothing), String), _Password)

        ' Laden Datenbank-Ausgabeverzeichnis
        _CaqSubDir = CType(.Item("CaqSubDir", Nothing), String)

        ' Laden Filter
        _CaqFilter = CType(.Item("CaqFilter", Nothing), String)

        ' Laden Filter FileNo
        _CaqFileNo = CType(.Item("CaqFileNo", Nothing), String)

        ' Laden Dateiname
        _CaqFilename = CType(.Item("CaqFilename", Nothing), String)

        ' Laden Dateiname Sonderzeichen auffüllen
        _CaqFilenameTotalWidth = CType(.Item("CaqFilenameTotalWidth", Nothing), Integer)

        ' Laden Verzeichnis/Unterverzeichnis für Job-Dateien
        _CaqDirSubJob = CType(.Item("CaqDirSubJob", Nothing), String)

        ' Laden Verzeichnis/Unterverzeichnis für NC-Dateien
        _CaqDirSubNc = CType(.Item("CaqDirSubNc", Nothing), String)

        ' Laden HTML-Template-Datei 
        _CaqHtmlTpl = CType(.Item("CaqHtmlTpl", Nothing), String)


        ' ######################### Kategorie DAS    ####################################
        ' Laden Garage
        _DasFileGarage = CType(.Item("DasFileGarage", Nothing), String)

        ' Laden DirTpl
        _SmtpDirTpl = CType(.Item("SmtpDirTpl", Nothing), String)

        ' Laden Email-Absender
        _SmtpEmailFrom = CType(.Item("SmtpEmailFrom", Nothing), String)

        ' Laden Email-Empfänger
        _SmtpEmailTo = CType(.Item("SmtpEmailTo", Nothing), String)

        ' Laden SendMode
        _SmtpSendMode = CType(.Item("SmtpSendMode", Nothing), Integer)

        ' Laden Template-Field für Auftragsnummer aus Cam
        _SmtpOrderFromCamFld = CType(.Item("SmtpOrderFromCamFld", Nothing), String)

        ' Laden Template-Field für Auftragsnummer aus Cam
        _SmtpOrdernumberFromCamFld = CType(.Item("SmtpOrdernumberFromCamFld", Nothing), String)

        ' Laden Template-Field für Email-Empfänger aus Cam
        _SmtpEmailToCamFld = CType(.Item("SmtpEmailToCamFld", Nothing), String)

        ' ######################### Kategorie Order ####################################
        ' Laden Datenbank-Data-Source
        _OrdDataSource = CType(.Item("OrdDataSource", Nothing), String)

        ' Laden Datenbank-Initial-Catalog
        _OrdInitialCatalog = CType(.Item("OrdInitialCatalog", Nothing), String)

        ' Laden Datenbank-Userid
        _OrdUserId = CType(.Item("OrdUserId", Nothing), String)

        ' Laden Datenbank-Passwort
        _OrdPassword = BrariTro.MelneNorDbCrypt.DecryptString(CType(.Item("OrdPassword", Nothing), String), _Password)

        ' Laden Datenbank-Ausgabeverzeichnis
        _OrdSubDir = CType(.Item("OrdSubDir", Nothing), String)

        ' ######################### Kategorie Tnt ####################################
        ' Laden Datenbank-Ausgabeverzeichnis
        _TntDir = CType(.Item("TntDir", Nothing), String)

        ' Laden Datenbank-Ausgabeverzeichnis
        _TntFilePdf = CType(.Item("TntFilePdf", Nothing), String)

        ' Laden Datenbank-Ausgabeverzeichnis
        _TntKdNr = CType(.Item("TntKdNr", Nothing), String)

        ' ######################### Kategorie Scan ####################################
        ' Laden Kategorie Scan-Verzeichnis
        _ScanDir = CType(.Item("ScanDir", Nothing), String)

        ' Laden Kategorie Scan-SearchPattern
        _ScanSearchPattern = CType(.Item("ScanSearchPattern", Nothing), String)

        ' Laden Kategorie Scan-Dialogmode
        _ScanDlgMode = CType(.Item("ScanDlgMode", Nothing), Integer)

        ' Laden Kategorie PDF
        _PdfModeSettingsCam = CType(.Item("PdfModeSettingsCam", Nothing), Integer)

        ' Laden Kategorie DataLake
        ' Laden Data-Lake-Verzeichnis
        _DataLakeDir = CType(.Item("DataLakeDir", Nothing), String)

        ' Laden DataLakeSearchPatternDirs
        _DataLakeSearchPatternDirs = CType(.Item("DataLakeSearchPatternDirs", Nothing), String)

        ' Laden DataLakeSearchPatternExtensions
        _DataLakeSearchPatternExtensions = CType(.Item("DataLakeSearchPatternExtensions", Nothing), String)

        ' Laden DataLakeSearchPatternExclusions
        _DataLakeSearchPatternExclusions = CType(.Item("DataLakeSearchPatternExclusions", Nothing), String)

        ' Laden TreeView Node Appearance BackColor
        _DataLakeUtNodeAppearanceBackColor_00 = CType(.Item("DataLakeUtNodeAppearanceBackColor_00", Nothing), Color)

        ' Laden TreeView Node Appearance BackColor
        _DataLakeUtNodeAppearanceBackColor_01 = CType(.Item("DataLakeUtNodeAppearanceBackColor_01", Nothing), Color)

        ' Laden TreeView Node Appearance BackColor
        _DataLakeUtNodeAppearanceBackColor_02 = CType(.Item("DataLakeUtNodeAppearanceBackColor_02", Nothing), Color)

        ' Laden TreeView Node Appearance BackColor
        _DataLakeUtNodeAppearanceBackColor_03 = CType(.Item("DataLakeUtNodeAppearanceBackColor_03", Nothing), Color)

        ' Laden TreeView Node Appearance BackColor2
        _DataLakeUtNodeAppearanceBackColor2_01 = CType(.Item("DataLakeUtNodeAppearanceBackColor2_01", Nothing), Color)

        ' Laden TreeView Node Appearance BackColor2
        _DataLakeUtNodeAppearanceBackColor2_02 = CType(.Item("DataLakeUtNodeAppearanceBackColor2_02", Nothing), Color)

        ' Laden DataLakeColChooserFile
        _DataLakeColChooserFile = CType(.Item("DataLakeColChooserFile", Nothing), String)

        ' Laden DataLakePdfExtractionFile
        _DataLakePdfExtractionFile = CType(.Item("DataLakePdfExtractionFile", Nothing), String)

        ' Laden DataLakeUniqueIDCheck
        _DataLakeUniqueIDCheck = CType(.Item("DataLakeUniqueIDCheck", 3), Integer)

        ' Laden DataLakeInfoFileFormat
        _DataLakeInfoFileFormat = CType(.Item("DataLakeInfoFileFormat", 1), Integer)

        ' Laden DataLakeJsonFormatting
        _DataLakeJsonFormatting = CType(.Item("DataLakeJsonFormatting", 1), Integer)

        ' Laden DataLakeInfoFileContentFormat
        _DataLakeInfoFileContentFormat = CType(.Item("DataLakeInfoFileContentFormat", 1), Integer)

        ' Laden DataLakeExportFilenameMode
        _DataLakeExportFilenameMode = CType(.Item("DataLakeExportFilenameMode", 2), Integer)

        ' Laden DataLakeOutlookSubject
        _DataLakeOutlookSubject = CType(.Item("DataLakeOutlookSubject", Nothing), String)
      End With

      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Speichern aller Settings
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
    Try
      With _MelneNorSettings

        ' Speichern DirTpl
        .Item("DirTpl", Nothing) = _DirTpl

        ' Speichern FileTpl
        .Item("FileTpl", Nothing) = _FileTpl

        ' Speichern Datei UID
        .Item("FileUid", Nothing) = _FileUid

        ' Speichern OAL-Type PAB/GAL
        .Item("OALType", Nothing) = _OALType

        ' Speichern DataSource für GAL-Konektion
        .Item("CnnDataSource", Nothing) = _CnnDataSource

        ' Speichern InitialCatalog für GAL-Konektion
        .Item("CnnInitialCatalog", Nothing) = _CnnInitialCatalog

        ' Speichern UserId für GAL-Konektion
        .Item("CnnUserId", Nothing) = _CnnUserId

        ' Speichern Password für GAL-Konektion
        .Item("CnnPassword", Nothing) = BrariTro.MelneNorDbCrypt.EncryptString(_CnnPassword, _Password)

        ' Speichern Edt-Datei
        .Item("FileEdt", Nothing) = _FileEdt

        ' Speichern Spaltenname Externer Adresstype
        .Item("ColumnExternal", Nothing) = _ColumnExternal

        ' Speichern Spaltenname Interner Adresstype
        .Item("ColumnInternal", Nothing) = _ColumnInternal

        ' Speichern Spaltenname zum Suchen in Cam
        .Item("CamColumnSearch", Nothing) = _CamColumnSearch

        ' ######################### Kategorie CAQ ####################################
        ' Speichern Datenbank-Data-Source
        .Item("CaqDataSource", Nothing) = _CaqDataSource

        ' Speichern Datenbank-Initial-Catalog
        .Item("CaqInitialCatalog", Nothing) = _CaqInitialCatalog

        ' Speichern Datenbank-Userid
        .Item("CaqUserId", Nothing) = _CaqUserId

        ' Speichern Datenbank-Passwort
        .Item("CaqPassword", Nothing) = BrariTro.MelneNorDbCrypt.EncryptString(_CaqPassword, _Password)

        ' Speichern Datenbank-Ausgabeverzeichnis
        .Item("CaqSubDir", Nothing) = _CaqSubDir

        ' Speichern Filter
        .Item("CaqFilter", Nothing) = _CaqFilter

        ' Speichern Filter FileNo
        .Item("CaqFileNo", Nothing) = _CaqFileNo

        ' Speichern Dateiname
        .Item("CaqFilename", Nothing) = _CaqFilename

        ' Speichern Dateiname Sonderzeichen auffüllen
        .Item("CaqFilenameTotalWidth", Nothing) = _CaqFilenameTotalWidth

        ' Speichern Verzeichnis/Unterverzeichnis für Job-Dateien
        .Item("CaqDirSubJob", Nothing) = _CaqDirSubJob

        ' Speichern Verzeichnis/Unterverzeichnis für NC-Dateien
        .Item("CaqDirSubNc", Nothing) = _CaqDirSubNc

        ' Speichern HTML-Template-Datei 
        .Item("CaqHtmlTpl", Nothing) = _CaqHtmlTpl

        ' ######################### Kategorie DAS    ####################################
        ' Speichern Garage
        .Item("DasFileGarage", Nothing) = _DasFileGarage

        ' Speichern DirTpl
        .Item("SmtpDirTpl", Nothing) = _SmtpDirTpl

        ' Speichern Email-Absender
        .Item("SmtpEmailFrom", Nothing) = _SmtpEmailFrom

        ' Speichern Email-Empfänger
        .Item("SmtpEmailTo", Nothing) = _SmtpEmailTo

        ' Speichern SendMode
        .Item("SmtpSendMode", Nothing) = _SmtpSendMode

        ' Speichern Template-Field für Auftragsnummer aus Cam
        .Item("SmtpOrderFromCamFld", Nothing) = _SmtpOrderFromCamFld

        ' Speichern Template-Field für Auftragsnummer aus Cam
        .Item("SmtpOrdernumberFromCamFld", Nothing) = _SmtpOrdernumberFromCamFld

        ' Speichern Template-Field für Email-Empfänger aus Cam
        .Item("SmtpEmailToCamFld", Nothing) = _SmtpEmailToCamFld

        ' ######################### Kategorie Order ####################################
        ' Speichern Datenbank-Data-Source
        .Item("OrdDataSource", Nothing) = _OrdDataSource

        ' Speichern Datenbank-Initial-Catalog
        .Item("OrdInitialCatalog", Nothing) = _OrdInitialCatalog

        ' Speichern Datenbank-Userid
        .Item("OrdUserId", Nothing) = _OrdUserId

        ' Speichern Datenbank-Passwort
        .Item("OrdPassword", Nothing) = BrariTro.MelneNorDbCrypt.EncryptString(_OrdPassword, _Password)

        ' Speichern Datenbank-Ausgabeverzeichnis
        .Item("OrdSubDir", Nothing) = _OrdSubDir

        ' ######################### Kategorie Tnt ####################################
        ' Speichern Datenbank-Ausgabeverzeichnis
        .Item("TntDir", Nothing) = _TntDir

        ' Speichern Datenbank-Ausgabeverzeichnis
        .Item("TntFilePdf", Nothing) = _TntFilePdf

        ' Speichern Datenbank-Ausgabeverzeichnis
        .Item("TntKdNr", Nothing) = _TntKdNr

        ' ######################### Kategorie Scan ####################################
        ' Speichern Kategorie Scan-Verzeichnis
        .Item("ScanDir", Nothing) = _ScanDir

        ' Speichern Kategorie Scan-SearchPattern 
        .Item("ScanSearchPattern", Nothing) = _ScanSearchPattern

        ' Speichern Kategorie Scan-Dialogmode
        .Item("ScanDlgMode", Nothing) = _ScanDlgMode

        ' Speichern Kategorie PDF
        .Item("PdfModeSettingsCam", Nothing) = _PdfModeSettingsCam

        ' Speichern Kategorie DataLake
        ' Speichern Data-Lake-Verzeichnis
        .Item("DataLakeDir", Nothing) = _DataLakeDir

        ' Speichern DataLakeSearchPatternDirs
        .Item("DataLakeSearchPatternDirs", Nothing) = _DataLakeSearchPatternDirs

        ' Speichern DataLakeSearchPatternExtensions
        .Item("DataLakeSearchPatternExtensions", Nothing) = _DataLakeSearchPatternExtensions

        ' Speichern DataLakeSearchPatternExclusions
        .Item("DataLakeSearchPatternExclusions", Nothing) = _DataLakeSearchPatternExclusions

        ' Speichern TreeView Node Appearance BackColor
        .Item("DataLakeUtNodeAppearanceBackColor_00", Nothing) = _DataLakeUtNodeAppearanceBackColor_00

        ' Speichern TreeView Node Appearance BackColor
        .Item("DataLakeUtNodeAppearanceBackColor_01", Nothing) = _DataLakeUtNodeAppearanceBackColor_01

        ' Speichern TreeView Node Appearance BackColor
        .Item("DataLakeUtNodeAppearanceBackColor_02", Nothing) = _DataLakeUtNodeAppearanceBackColor_02

        ' Speichern TreeView Node Appearance BackColor
        .Item("DataLakeUtNodeAppearanceBackColor_03", Nothing) = _DataLakeUtNodeAppearanceBackColor_03

        ' Speichern TreeView Node Appearance BackColor2
        .Item("DataLakeUtNodeAppearanceBackColor2_01", Nothing) = _DataLakeUtNodeAppearanceBackColor2_01

        ' Speichern TreeView Node Appearance BackColor2
        .Item("DataLakeUtNodeAppearanceBackColor2_02", Nothing) = _DataLakeUtNodeAppearanceBackColor2_02

        ' Speichern FileColChooser
        .Item("DataLakeColChooserFile", Nothing) = _DataLakeColChooserFile

        ' Speichern DataLakePdfExtractionFile
        .Item("DataLakePdfExtractionFile", Nothing) = _DataLakePdfExtractionFile

        ' Speichern DataLakeUniqueIDCheck
        .Item("DataLakeUniqueIDCheck", Nothing) = _DataLakeUniqueIDCheck

        ' Speichern DataLakeInfoFileFormat
        .Item("DataLakeInfoFileFormat", Nothing) = _DataLakeInfoFileFormat

        ' Speichern DataLakeJsonFormatting
        .Item("DataLakeJsonFormatting", Nothing) = _DataLakeJsonFormatting

        ' Speichern DataLakeInfoFileContentFormat
        .Item("DataLakeInfoFileContentFormat", Nothing) = _DataLakeInfoFileContentFormat

        ' Speichern DataLakeExportFilenameMode
        .Item("DataLakeExportFilenameMode", Nothing) = _DataLakeExportFilenameMode

        ' Speichern DataLakeOutlookSubject
        .Item("DataLakeOutlookSubject", Nothing) = _DataLakeOutlookSubject

        .Save()
      End With

      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region ' Public Methods

#Region "Implementing IDisposable"

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)

    If Not Me.disposedValue Then
      ' Release all unmanaged resources
    End If
    Me.disposedValue = True

  End Sub

  ''' <summary>
  ''' IDisposable-Implementierung
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put any cleanup in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)

  End Sub

#End Region ' Implementing IDisposable

End Class ' clsAllUserSettings
