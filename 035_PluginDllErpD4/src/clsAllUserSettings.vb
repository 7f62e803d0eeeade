Imports System.ComponentModel

''' <summary>
''' All-user settings of the ERP import: the order file and its connection, the machine and author
''' of new records, the log folder and whether the ERP history may be edited.
''' </summary>
<Serializable(), DefaultPropertyAttribute("XlsFile")>
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' Every property setter sets this flag, and HasChanges reports it. Only a LoadSettings or
    ''' SaveSettings that finishes without an exception clears it. It is set even when the new value
    ''' equals the old one, so assigning "SLDWORKS" to a Machine that already holds "SLDWORKS" still
    ''' makes HasChanges True.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' The store that LoadSettings reads from and SaveSettings writes to. It is kept out of the
    ''' serialized state, so a deserialized instance holds no store.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    Private _XlsFile As String
    Private _XlsCnnStr As String
    Private _Machine As String
    Private _LoginName As String
    Private _LogDir As String
    Private _LogAllowUpdate As Boolean

    ''' <summary>
    ''' The fields are filled from the store at once, so a new instance mirrors the store.
    ''' LoadSettings shows any read error in a message box rather than throwing.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Adds only missing keys, with the values the forms take when a key is missing.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            ' These are the defaults for each key. The XlsCnnStr default keeps a literal {0} as
            ' its Data Source.
            Dim dic As New Dictionary(Of String, Object) From {
                {"XlsFile", "$(ComDocsAppPath)\PluginDllErpD4\Sample\Import\Auftragsbestand.xls"},
                {"XlsCnnStr", "Provider=" & BrariTro.clsAccdb.FindOleDbProvider() & ";Data Source={0};Extended Properties=""Excel 8.0;HDR=YES;TypeGuessRows=0;ImportMixedTypes=Text"""},
                {"Machine", "SLDWORKS"},
                {"LoginName", "ERP"},
                {"LogDir", clsGlobal.LogDirDefault},
                {"LogAllowUpdate", False}}
            For Each kv In dic
                ' Keys already in the store keep their values, so calling this before every
                ' construction never overwrites a user's setting.
                If Not objSt.ContainsKey(kv.Key) Then objSt.Item(kv.Key) = kv.Value
            Next
        Catch exError As Exception
            ' A failure shows the message only. Keys added before the failure stay in the store.
            MsgBox(exError.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    <DisplayName("XlsFile"), Description("XlsFile"), CategoryAttribute("Import")>
    Public Property XlsFile() As String
        Get
            Return _XlsFile
        End Get
        Set(ByVal Value As String)
            _XlsFile = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("XlsCnnStr"), Description("XlsCnnStr"), CategoryAttribute("Import")>
    Public Property XlsCnnStr() As String
        Get
            Return _XlsCnnStr
        End Get
        Set(ByVal Value As String)
            _XlsCnnStr = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("Machine"), Description("Machine"), CategoryAttribute("Import")>
    Public Property Machine() As String
        Get
            Return _Machine
        End Get
        Set(ByVal Value As String)
            _Machine = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("LoginName"), Description("LoginName"), CategoryAttribute("Import")>
    Public Property LoginName() As String
        Get
            Return _LoginName
        End Get
        Set(ByVal Value As String)
            _LoginName = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("LogDir"), Description("LogDir"), CategoryAttribute("Log")>
    Public Property LogDir() As String
        Get
            Return _LogDir
        End Get
        Set(ByVal Value As String)
            _LogDir = Value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' The converter shows and edits the Boolean through GalbeVex's localized yes/no converter.
    ''' </summary>
    <DisplayName("LogAllowUpdate"), Description("LogAllowUpdate"), CategoryAttribute("Log"),
     TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property LogAllowUpdate() As Boolean
        Get
            Return _LogAllowUpdate
        End Get
        Set(ByVal Value As Boolean)
            _LogAllowUpdate = Value
            _SettingsChanged = True
        End Set
    End Property

    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                _XlsFile = .Item("XlsFile")
                _XlsCnnStr = .Item("XlsCnnStr")
                _Machine = .Item("Machine")
                _LoginName = .Item("LoginName")
                _LogDir = .Item("LogDir")
                ' Only LogAllowUpdate is read with a default (False), and CBool turns the stored
                ' object into a Boolean.
                _LogAllowUpdate = CBool(.Item("LogAllowUpdate", False))
            End With
            ' If a read throws, this line is skipped, so the fields may be partly loaded and the
            ' flag keeps its earlier value.
            _SettingsChanged = False
        Catch exError As Exception
            MsgBox(exError.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                .Item("XlsFile") = _XlsFile
                .Item("XlsCnnStr") = _XlsCnnStr
                .Item("Machine") = _Machine
                .Item("LoginName") = _LoginName
                .Item("LogDir") = _LogDir
                .Item("LogAllowUpdate") = _LogAllowUpdate
                ' All six fields are written into the store before Save persists it. If Save
                ' throws, the flag stays set.
                .Save()
            End With
            _SettingsChanged = False
        Catch exError As Exception
            MsgBox(exError.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose releases nothing itself; it only suppresses finalization.
        GC.SuppressFinalize(Me)
    End Sub

End Class
