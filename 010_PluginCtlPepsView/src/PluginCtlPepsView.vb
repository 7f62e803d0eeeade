' Hosts an external viewer, created from a COM ProgId, inside a PictureBox, and opens files in it
' on a BackgroundWorker. Assigning Filename puts the path in a queue field and starts the worker
' if it is idle. DoWork then calls Open until no newer path has been queued. Open starts the
' viewer through OpenPeps on first use and sends it text commands through CallByName. Status and
' error texts come back to the UI thread through ReportProgress: percentage 0 means a normal
' status and 1 means an error. Init must run before LoadLayout and SaveLayout, because both build
' the toolbar layout file name from the values Init stores.
Imports MelneNor
Imports System.IO
Imports System.Threading
Imports MelneNorResources
Imports EvteVik
Imports MelneNorIniFile
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.ComponentModel
Imports PluginIface

Public Class PluginCtlPepsView

#Region "Declarations"
   ''' <summary>
   ''' Host and plugin references are only stored and returned here.
   ''' </summary>
   Private myHost As PluginCtlIface.IPluginHost = Nothing
   Private myPlugin As PluginCtlIface.IPlugin = Nothing

   ''' <summary>
   ''' Kept so the event helper built over UltraToolbarsManager1 stays referenced for the life of
   ''' the control.
   ''' </summary>
   Private _UTbsMngEvent As UTbsMngEvent

   Private _rm As MelneNorResourceManager

   'Siehe LocalizeCodeDescription ..............................................................................
   Private _MsgStatus As String = "Status: {0}"

   ''' <summary>
   ''' Executable path and the argument string passed to SetPepsWorkingEnv; the status label
   ''' double-click joins these two into a command line.
   ''' </summary>
   Private _PepsExe As String = String.Empty
   Private _PepsArgs As String = String.Empty
   Private _PepsVerStr As String = String.Empty
   ''' <summary>
   ''' Major file version of the running viewer process, set by GetPepsParameter. It stays 0 when no
   ''' process matched, and OpenPeps then takes the below-8 branch.
   ''' </summary>
   Private _PepsVer As Integer = 0
   Private _PepsDir As String = String.Empty
   Private _PepsDirSystem As String = String.Empty
   Private _PepsEnv As String = String.Empty
   Private _PepsIni As String = String.Empty

   Private _ProgId As String = "SolidCut.SolidCutApplication"

   ''' <summary>
   ''' Object created from _ProgId by CreateObject. _Peps is the interface read from its IGeneral
   ''' property. Both are set together and cleared together, and the tool handlers check only _Peps.
   ''' </summary>
   Private _PepsApp As Object
   Private _Peps As Object

   ''' <summary>
   ''' Wait times in milliseconds, read from the all-user settings in Load; 0 skips a wait.
   ''' </summary>
   Private _SleepAfterCreateInstance As Integer = 0
   Private _SleepAfterSetWorkingEnv As Integer = 0
   Private _SleepAfterGetIGeneral As Integer = 0
   Private _MacroFileImport As String = ""
   ''' <summary>
   ''' File size limit in bytes for Open; 0 or less turns the check off.
   ''' </summary>
   Private _MaxFileLength As Long = 0
   Private _ModeRegister As clsAllUserSettings.enumModeRegister = clsAllUserSettings.enumModeRegister.mrIgnor
   Private _ModeFilebrowse As clsAllUserSettings.enumModeFilebrowse = clsAllUserSettings.enumModeFilebrowse.mfIgnor

   Private _Filename As String
   Private _Parameter As String
   Private _Id As String

   ''' <summary>
   ''' PictureBox1 window handle, passed to the viewer as the -v argument.
   ''' </summary>
   Private _Handle As Integer = 0

   ''' <summary>
   ''' Latest path requested through Filename. DoWork clears it only when no newer path arrived
   ''' while Open was running.
   ''' </summary>
   Private _fileQueue As String = ""
   ''' <summary>
   ''' Path the worker is opening right now, used as the comparand when DoWork clears _fileQueue.
   ''' </summary>
   Private _fileQueueBgw As String = ""

   Private _frmName As String = ""
   Private _ComDocsAppUserDir As String = ""
#End Region

#Region "PluginHost"
   ''' <summary>
   ''' Path of the file last passed to Open; ToolOpen reopens it.
   ''' </summary>
   Private _FullFilename As String = Nothing
   Public Property PluginHost() As PluginCtlIface.IPluginHost
      Get
         Return Me.myHost
      End Get
      Set(ByVal Value As PluginCtlIface.IPluginHost)
         Me.myHost = Value
      End Set
   End Property
#End Region

#Region "Plugin"
   Public Property Plugin() As PluginCtlIface.IPlugin
      Get
         Return Me.myPlugin
      End Get
      Set(ByVal Value As PluginCtlIface.IPlugin)
         Me.myPlugin = Value
      End Set
   End Property
#End Region

#Region "New, InitializeComponent..."
   Public Sub New()
      MyBase.New()

      'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
      InitializeComponent()

      'Initialisierungen nach dem Aufruf von InitializeComponent() hinzufügen
   End Sub

   ''' <summary>
   ''' When the handle goes away, a running worker is stopped and the viewer is told to exit through
   ''' Close. Any error is shown in a message box, because the status bar may already be gone.
   ''' </summary>
   Private Sub PluginCtlPepsView_HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
      Try
         If Me.BackgroundWorker1.IsBusy Then
            Me.BackgroundWorker1.Abort()
            Me.BackgroundWorker1.Dispose()
         End If
         Me.Close()
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   Private Sub PluginCtlPepsView_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
      Try
         ' With exactly one child control, Load returns at once: settings are not read and the
         ' worker flags are not set, so the field defaults stay in effect.
         If Me.Controls.Count = 1 Then
            Exit Sub
         End If

         'LorvotroSettings laden
         StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
         SettingsDefault(StA)

         ' Each setting read here replaces the field default above. The two mode values are read
         ' as Integer and converted to their enums.
         Me._ProgId = CType(StA.item("ProgId"), String)
         Me._SleepAfterCreateInstance = CType(StA.item("SleepAfterCreateInstance"), Integer)
         Me._SleepAfterSetWorkingEnv = CType(StA.item("SleepAfterSetWorkingEnv"), Integer)
         Me._SleepAfterGetIGeneral = CType(StA.item("SleepAfterGetIGeneral"), Integer)
         Me._MacroFileImport = CType(StA.item("MacroFileImport"), String)
         Me._MaxFileLength = CType(StA.item("MaxFileLength"), Long)
         Me._ModeRegister = CType(StA.item("ModeRegister"), Integer)
         Me._ModeFilebrowse = CType(StA.item("ModeFilebrowse"), Integer)

         'Nötig? Oder Auto?
         Me._Handle = Me.PictureBox1.Handle.ToInt32

         ' WorkerReportsProgress must be on, because Open and OpenPeps send every status and error
         ' through ReportProgress.
         With Me.BackgroundWorker1
            .WorkerSupportsCancellation = True
            .WorkerReportsProgress = True
         End With

      Catch ex As Exception
         MsgBox(ex.Message, MsgBoxStyle.Critical, "PluginCtlPepsView_Load")
      End Try
   End Sub

#End Region

#Region "Properties: Filename..."
   ''' <summary>
   ''' The setter never blocks. If the worker is busy, the new path only replaces _fileQueue and the
   ''' running DoWork loop picks it up. DoWork reads the field, not the argument passed to
   ''' RunWorkerAsync.
   ''' </summary>
   Public Property Filename() As String
      Get
         Return Me._Filename
      End Get
      Set(ByVal value As String)
         Me._Filename = value

         If Me.BackgroundWorker1.IsBusy Then
            Me._fileQueue = Me._Filename
         Else
            Me._fileQueue = Me._Filename
            Me.BackgroundWorker1.RunWorkerAsync(Me._fileQueue)
         End If
      End Set
   End Property

   Public Property Parameter() As String
      Get
         Return Me._Parameter
      End Get
      Set(ByVal value As String)
         Me._Parameter = value
      End Set
   End Property

   Public Property Id() As String
      Get
         Return Me._Id
      End Get
      Set(ByVal value As String)
         Me._Id = value
      End Set
   End Property
#End Region

#Region "UltraTbsMng..."

   ''' <summary>
   ''' Builds the tool definitions, one docked toolbar and the ribbon, then hands them to
   ''' UTbsMng.Init together with the layout file path for this form and control.
   ''' </summary>
   Private Sub UltraTbsMngInit()
      Try
         Dim ToolCollection As New Dictionary(Of String, cUT)
         ToolCollection.Add("ToolOpen", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

         ToolCollection.Add("ToolPepsSystemSettings", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

         ToolCollection.Add("ToolViewT", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolMag", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolViewE", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolRedraw", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolPrint", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolCustomize", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))

         ToolCollection.Add("ToolSldVisHid1", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolSldVisHid0", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolSldVisTra1", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
         ToolCollection.Add("ToolSldVisTra0", New cUT(enumToolType.cUTCommand, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

         Dim TbsCollection As New Dictionary(Of String, cUB)
         Dim ToolRef As New List(Of cUTP)
         For Each item As KeyValuePair(Of String, cUT) In ToolCollection
            ' Every key added above starts with "Tool", so every tool also goes onto the toolbar
            ' docked on the right.
            If item.Key.StartsWith("Tool") Then
               ToolRef.Add(New cUTP(item.Key, Infragistics.Win.DefaultableBoolean.False))
            End If
         Next
         TbsCollection.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, ToolRef))

         Dim RbnCollection As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

         Dim LastUsedTools As New List(Of String)

         ' Must give the same file name that SaveLayout writes, or a saved layout would not be
         ' loaded again.
         Dim filename As String = System.IO.Path.Combine(Me._ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", Me._frmName, Me.Name, NameOf(UltraToolbarsManager1)))
         UTbsMng.Init(UltraToolbarsManager1, ToolCollection, TbsCollection, RbnCollection, filename, LastUsedTools)

         'WICHTIG! am Ende der Init ausführen - localisiert die Tools/Docks
         UTbsMng.Localize(UltraToolbarsManager1, RmI, "ToolRedraw")

         UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

         'Restorepoint HAS to be behind UTbsMng.Init
         UltraToolbarsManager1.CreateRestorePoint()

         Me._UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

      Catch ex As Exception
         MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
      End Try
   End Sub

   ''' <summary>
   ''' Four ribbon tabs, each with its groups. Every key listed in a group must also be a key in
   ''' ToolCollection from UltraTbsMngInit.
   ''' </summary>
   Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
      Dim Ret As New Dictionary(Of String, cURT)
      Dim GroupCollection As New Dictionary(Of String, cURTG)

      GroupCollection.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)({
                                                            New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False)
                                                            })))
      Ret.Add("RibbonTabFile", New cURT(False, GroupCollection))

      GroupCollection = New Dictionary(Of String, cURTG)
      GroupCollection.Add("RibbonTabConfig_Settings", New cURTG(False, New List(Of cUTP)({
                                                            New cUTP("ToolPepsSystemSettings", Infragistics.Win.DefaultableBoolean.False)
                                                            })))
      Ret.Add("RibbonTabConfig", New cURT(False, GroupCollection))

      GroupCollection = New Dictionary(Of String, cURTG)
      GroupCollection.Add("RibbonTabView_Settings", New cURTG(False, New List(Of cUTP)({
                                                              New cUTP("ToolViewT", Infragistics.Win.DefaultableBoolean.False),
                                                              New cUTP("ToolMag", Infragistics.Win.DefaultableBoolean.False),
                                                              New cUTP("ToolViewE", Infragistics.Win.DefaultableBoolean.False),
                                                              New cUTP("ToolRedraw", Infragistics.Win.DefaultableBoolean.False),
                                                              New cUTP("ToolPrint", Infragistics.Win.DefaultableBoolean.False)
                                                              })))
      GroupCollection.Add("RibbonTabView_Solid", New cURTG(False, New List(Of cUTP)({
                                                           New cUTP("ToolSldVisHid1", Infragistics.Win.DefaultableBoolean.False),
                                                           New cUTP("ToolSldVisHid0", Infragistics.Win.DefaultableBoolean.False),
                                                           New cUTP("ToolSldVisTra1", Infragistics.Win.DefaultableBoolean.False),
                                                           New cUTP("ToolSldVisTra0", Infragistics.Win.DefaultableBoolean.False)
                                                           })))
      Ret.Add("RibbonTabView", New cURT(False, GroupCollection))

      GroupCollection = New Dictionary(Of String, cURTG)
      GroupCollection.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({
                                                            New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)
                                                            })))
      Ret.Add("RibbonTabLayout", New cURT(False, GroupCollection))

      Return Ret

   End Function

   ''' <summary>
   ''' Maps each tool key to a command string for the viewer. Errors go to the status bar, and the
   ''' wait cursor is always reset in Finally.
   ''' </summary>
   Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
      Try
         Me.UseWaitCursor = True

         ' Before the viewer exists, only ToolOpen and ToolCustomize do anything; every other
         ' click returns at once.
         If Me._Peps Is Nothing And Not (e.Tool.Key = "ToolOpen" Or e.Tool.Key = "ToolCustomize") Then
            Exit Sub
         End If
         If e.Tool.Key <> "" Then
            If e.Tool.Key = "ToolCustomize" Then
               UltraToolbarsManager1.Customize()

            ElseIf e.Tool.Key = "ToolViewT" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "view t")

            ElseIf e.Tool.Key = "ToolMag" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "mag")

            ElseIf e.Tool.Key = "ToolViewE" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "view e")

            ElseIf e.Tool.Key = "ToolSldVisHid1" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "SLD VIS HID 1")

            ElseIf e.Tool.Key = "ToolSldVisHid0" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "SLD VIS HID 0")

            ElseIf e.Tool.Key = "ToolSldVisTra1" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "SLD VIS TRA 1")

            ElseIf e.Tool.Key = "ToolSldVisTra0" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "SLD VIS TRA 0")

            ElseIf e.Tool.Key = "ToolPepsSystemSettings" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "dll SystemSettings.dll 'SysSet' 'AllPages'")

            ElseIf e.Tool.Key = "ToolPrint" Then
               CallByName(Me._Peps, "MacroExec", CallType.Method, "@@plot", "")

            ElseIf e.Tool.Key = "ToolRedraw" Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "red-1")

            ElseIf e.Tool.Key = "ToolOpen" Then
               ' Assigning the Filename property, not the field, makes its setter queue the last
               ' opened file and run the background open again.
               Me._Parameter = "open"
               Me.Filename = Me._FullFilename

            End If
         End If
      Catch ex As Exception
         StatusError(ex.Message)
      Finally
         Me.UseWaitCursor = False
      End Try

   End Sub

#End Region

#Region "Init, LoadLayout, SaveLayout"

   ''' <summary>
   ''' Only stores the form name and the user directory. LoadLayout and SaveLayout depend on both
   ''' values.
   ''' </summary>
   Public Sub Init(strFrmName As String, strComDocsAppUserDir As String)
      Try
         Me._frmName = strFrmName
         Me._ComDocsAppUserDir = strComDocsAppUserDir

      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   Public Sub LoadLayout()

      Try
         UltraTbsMngInit()

      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try

   End Sub

   ''' <summary>
   ''' Writes the layout only while the LayoutSave flag is set. String resources reported as missing
   ''' are saved in every case.
   ''' </summary>
   Public Sub SaveLayout()
      Try
         If LayoutSave Then
            Dim filename As String = ""
            filename = System.IO.Path.Combine(Me._ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", Me._frmName, Me.Name, NameOf(UltraToolbarsManager1)))
            UltraToolbarsManager1.SaveAsXml(filename, True)
         End If

         RmI.SaveMissingStrResources()
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

#End Region

#Region "Status, StatusError"
   ''' <summary>
   ''' Refresh repaints at once, because callers may keep the UI thread busy right after setting the
   ''' text. Errors are swallowed so a status update can never raise.
   ''' </summary>
   Private Sub Status(strText As String)
      Try
         With Me.ToolStripStatusLabel1
            .ForeColor = SystemColors.ControlText
            .Text = strText
            .Height = 17
            Me.Refresh()
         End With
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Same as Status but in an error colour. Multi-line texts, such as the one built on
   ''' double-click, go through here.
   ''' </summary>
   Private Sub StatusError(strText As String)
      Try
         With Me.ToolStripStatusLabel1
            .ForeColor = Color.Tomato
            .Text = strText
            Me.Refresh()
         End With
      Catch ex As Exception

      End Try
   End Sub
#End Region

   Public Property FullFilename() As String
      Get
         Return Me._FullFilename
      End Get
      Set(ByVal value As String)
         Me._FullFilename = value
      End Set
   End Property

   ''' <summary>
   ''' Runs on the worker thread, so all its feedback goes through ReportProgress. It returns False
   ''' only when the viewer cannot be started or a call throws. A missing file or missing template
   ''' still returns True.
   ''' </summary>
   Public Function Open(ByVal strFullFilename As String) As Boolean
      Try
         Me.UseWaitCursor = True

         Me._FullFilename = strFullFilename
         Me.BackgroundWorker1.ReportProgress(0, Me._FullFilename)

         ' The viewer starts on first use. OpenPeps leaves _PepsApp as Nothing on any failure, and
         ' that is checked right after.
         If Me._PepsApp Is Nothing Then
            OpenPeps()
         End If
         If Me._PepsApp Is Nothing Then
            Return False
         End If

         Dim DirComDocsApp As String = ComDocsAppDirAsm()
         Dim strFullFilenameLogo As String = Path.Combine(DirComDocsApp, "Logo.vdm")
         Dim strFullFilenameTemplate As String = Path.Combine(DirComDocsApp, "Template.vdm")

         'Check file existance
         If File.Exists(strFullFilename) Then
            Dim fi As IO.FileInfo
            fi = New IO.FileInfo(strFullFilename)

            'Check max filesize
            If fi.Length > Me._MaxFileLength AndAlso Me._MaxFileLength > 0 AndAlso (Me._Parameter Is Nothing OrElse Me._Parameter.IndexOf("/open", StringComparison.CurrentCultureIgnoreCase) = -1) Then
               If File.Exists(strFullFilenameTemplate) Then
                  CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & strFullFilenameTemplate & "'")
               End If
               Me.BackgroundWorker1.ReportProgress(1, RmI.GetString("Msg_MaxFileLength", "Maximal anzuzeigende Dateigröße überschritten!") & " - (" & Me._FullFilename & ")")

            Else
               'Open file
               If fi.Extension.ToLower = ".vdm" Then
                  If File.Exists(strFullFilenameLogo) Then
                     CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & strFullFilenameLogo & "'")
                  End If

                  CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & fi.FullName & "'")

               ElseIf fi.Extension.ToLower = ".svg" Then
                  ' .svg files get the template first; the import command runs only when
                  ' MacroFileImport is set, even though that text is not used for the import.
                  CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & strFullFilenameTemplate & "'")

                  'Import entfernen
                  If Me._MacroFileImport.Length > 0 Then
                     CallByName(Me._Peps, "CommandExec", CallType.Method, "DEL D")
                     CallByName(Me._Peps, "CommandExec", CallType.Method, String.Format("dll dex\dxmisc.dll ImportTalsarenSvgMac '{0}'", fi.FullName))
                     CallByName(Me._Peps, "CommandExec", CallType.Method, "view e")
                  End If

               Else
                  CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & strFullFilenameTemplate & "'")

                  'Import entfernen
                  If Me._MacroFileImport.Length > 0 Then
                     CallByName(Me._Peps, "CommandExec", CallType.Method, "DEL D")
                     ' MacroFileImport is used as a format string, with {0} replaced by the full
                     ' path of the file.
                     CallByName(Me._Peps, "CommandExec", CallType.Method, String.Format(Me._MacroFileImport, fi.FullName))
                     CallByName(Me._Peps, "CommandExec", CallType.Method, "view e")
                  End If
               End If
            End If

         Else
            If File.Exists(strFullFilenameTemplate) Then
               CallByName(Me._Peps, "CommandExec", CallType.Method, "open '" & strFullFilenameTemplate & "'")
            End If
         End If

         Return True

      Catch ex As COMException
         Me.BackgroundWorker1.ReportProgress(1, ex.Message)
         Me._PepsApp = Nothing
         Me._Peps = Nothing
         Return False

      Catch ex As Exception
         Me.BackgroundWorker1.ReportProgress(1, ex.Message)
         Return False

      Finally
         Me.UseWaitCursor = False

      End Try

   End Function

   ''' <summary>
   ''' Finds the viewer executable, checks its version, creates the COM instance, writes the env
   ''' file, sets the working environment and waits until the viewer reports ready. Any exception is
   ''' reported as an error and leaves both references as Nothing.
   ''' </summary>
   Private Sub OpenPeps()
      Try
         If Me._PepsApp Is Nothing Then
            'Getting Peps parameters from CommandLineArgs
            'Here we have to use _Parameter, because Me.Parameters will clear the array after the first call
            Dim clas As Dictionary(Of String, String) = Common.GetCommandLineArgs(Me._Parameter)
            Dim Country As String = "044"
            If clas.ContainsKey("country") Then
               Country = clas.Item("country")
            End If

            Dim msg As String = String.Empty
            ' A failed registration is reported but does not stop the start.
            If clsPeps.SolidcutExeRegister(Me._ModeRegister, True, msg) = False Then
               Me.BackgroundWorker1.ReportProgress(1, msg)
            End If

            Dim strPepsKey As String
            Dim bolIsX64 As Boolean = False
            ' The argument selects the registry view: False gives the 32-bit entry, True gives the
            ' 64-bit entry.
            strPepsKey = EvteVik.MelneNorPeps.GetPepsExeFromRegistry(bolIsX64)
            bolIsX64 = True
            Dim strPepsKey64 As String = EvteVik.MelneNorPeps.GetPepsExeFromRegistry(bolIsX64)

            Dim OtherVer As String = String.Empty
            Dim strPepsKeyLongPath As String = WinApi.GetLongPath(strPepsKey)
            Dim strPepsKey64LongPath As String = WinApi.GetLongPath(strPepsKey64)

            ' The entry matching this process's bitness is preferred. The other one is only a
            ' fallback, and in that case its file name without extension is kept in OtherVer.
            If Common.Is64BitApp() Then
               Me._PepsExe = strPepsKey64LongPath
               If Me._PepsExe.Length = 0 Then
                  Me._PepsExe = strPepsKeyLongPath
                  OtherVer = Path.GetFileNameWithoutExtension(strPepsKey)
               End If
            Else
               Me._PepsExe = strPepsKeyLongPath
               If Me._PepsExe.Length = 0 Then
                  Me._PepsExe = strPepsKey64LongPath
                  OtherVer = Path.GetFileNameWithoutExtension(strPepsKey64)
               End If
            End If

            ' OtherVer is kept only if it contains "~". GetPepsParameter searches for that extra
            ' process name only in this case.
            If OtherVer.IndexOf("~") = -1 Then
               OtherVer = String.Empty
            End If

            If Me._PepsExe.Length = 0 OrElse Not File.Exists(Me._PepsExe) Then
               Throw New Exception(RmI.GetString("msg_ErrorPeps_01", "PEPS 3D View ist nicht installiert!") + vbCrLf + Me._PepsExe)
            Else
               Dim strErrMsg As String = String.Empty
               Dim strFileVerDateStr As String = String.Empty
               If clsPeps.PepsProductVersionSupported(Me._PepsExe, strErrMsg, Me._PepsVerStr) = False Then
                  Throw New Exception(strErrMsg)
               End If
            End If

            'Create Instance from ProgId
            ' An unregistered ProgId throws, which ends in the Catch below.
            Me._PepsApp = CreateObject(Me._ProgId)
            If Me._SleepAfterCreateInstance > 0 Then
               Thread.Sleep(Me._SleepAfterCreateInstance)
            End If

            'Get and store PEPS 3DView directory
            GetPepsParameter(OtherVer)

            Dim DirComDocsApp As String = ComDocsAppDirAsm()

            ' Versions below 8 use the v7 files and section "peps". All others use the v8 files
            ' and section "COMMON". Each value is written only when it differs, ignoring case, so
            ' an unchanged env file is not rewritten.
            If Me._PepsVer < 8 Then
               Me._PepsEnv = Path.Combine(DirComDocsApp, "pepsv7.env")
               Me._PepsIni = Path.Combine(DirComDocsApp, "pepsv7.ini")

               Dim strCurrentPepsIni As String
               Dim strCurrentPepsPublicDir As String
               strCurrentPepsIni = MelneNorIniFile.MelneNorIniFile.GetINIValue(Me._PepsEnv, "peps", "pepsini")
               If strCurrentPepsIni Is Nothing OrElse strCurrentPepsIni.ToLower <> Me._PepsIni.ToLower Then
                  MelneNorIniFile.MelneNorIniFile.WriteINIValue(Me._PepsEnv, "peps", "pepsini", Me._PepsIni)
               End If
               strCurrentPepsPublicDir = MelneNorIniFile.MelneNorIniFile.GetINIValue(Me._PepsEnv, "peps", "pepspublic")
               If strCurrentPepsPublicDir Is Nothing OrElse DirComDocsApp.ToLower <> strCurrentPepsPublicDir.ToLower Then
                  MelneNorIniFile.MelneNorIniFile.WriteINIValue(Me._PepsEnv, "peps", "pepspublic", DirComDocsApp)
               End If

            Else
               'SolidCut Version 8
               Me._PepsEnv = Path.Combine(DirComDocsApp, "pepsv8.env")
               Me._PepsIni = Path.Combine(DirComDocsApp, "pepsv8.ini")

               Dim strCurrentPepsIni As String
               Dim strCurrentPepsPublicDir As String
               Dim strCurrentPepsFilebrowse As String
               Dim strPepsFilebrowse As String
               strCurrentPepsIni = MelneNorIniFile.MelneNorIniFile.GetINIValue(Me._PepsEnv, "COMMON", "pepsini")
               If strCurrentPepsIni Is Nothing OrElse strCurrentPepsIni.ToLower <> Me._PepsIni.ToLower Then
                  MelneNorIniFile.MelneNorIniFile.WriteINIValue(Me._PepsEnv, "COMMON", "pepsini", Me._PepsIni)
               End If
               strCurrentPepsPublicDir = MelneNorIniFile.MelneNorIniFile.GetINIValue(Me._PepsEnv, "COMMON", "pepspublic")
               If strCurrentPepsPublicDir Is Nothing OrElse DirComDocsApp.ToLower <> strCurrentPepsPublicDir.ToLower Then
                  MelneNorIniFile.MelneNorIniFile.WriteINIValue(Me._PepsEnv, "COMMON", "pepspublic", DirComDocsApp)
               End If
               ' filebrowse is written as the enum's integer value, and only when the mode is not
               ' mfIgnor.
               If Me._ModeFilebrowse <> clsAllUserSettings.enumModeFilebrowse.mfIgnor Then
                  strPepsFilebrowse = CInt(Me._ModeFilebrowse).ToString
                  strCurrentPepsFilebrowse = MelneNorIniFile.MelneNorIniFile.GetINIValue(Me._PepsEnv, "COMMON", "filebrowse")
                  If strCurrentPepsFilebrowse Is Nothing OrElse strPepsFilebrowse.ToLower <> strCurrentPepsFilebrowse.ToLower Then
                     MelneNorIniFile.MelneNorIniFile.WriteINIValue(Me._PepsEnv, "COMMON", "filebrowse", strPepsFilebrowse)
                  End If

               End If
            End If

            ' Example: _PepsDir "C:\P", env "D:\A\pepsv8.env", handle 1234 and the default country
            ' give: -d "C:\P" -s "D:\A\pepsv8.env" -v 1234 -c 044.
            Dim WorkingEnv As String = String.Format("-d ""{0}"" -s ""{1}"" -v {2} -c {3}", Me._PepsDir, Me._PepsEnv, Me._Handle, Country)
            Dim WorkingDir As String = String.Format("""{0}""", Me._PepsDirSystem)
            Me._PepsArgs = WorkingEnv

            'SetPepsWorkingEnv
            Me._PepsApp.SetPepsWorkingEnv(WorkingEnv, WorkingDir)
            If Me._SleepAfterSetWorkingEnv > 0 Then
               Thread.Sleep(Me._SleepAfterSetWorkingEnv)
            End If

            'Get Peps-Interface
            Me._Peps = CallByName(Me._PepsApp, "IGeneral", CallType.Get)
            If Me._SleepAfterGetIGeneral > 0 Then
               ' The wait is split into polls. For 5000 ms, Log10 gives 3, so c becomes 100 and i
               ' becomes 50: up to 100 sleeps of 50 ms, stopping as soon as QueryVariable(1)
               ' returns 1. For values under 100 ms, c is 1 and there is a single sleep of the
               ' full time.
               Dim c As Integer = CInt(Fix(Math.Log10(Me._SleepAfterGetIGeneral)))
               Dim i As Integer = Me._SleepAfterGetIGeneral
               If c = 0 Then
                  c = 1
               Else
                  c = CType(Math.Pow(10, c - 1), Integer)
                  i = CType(Me._SleepAfterGetIGeneral / c, Integer)
               End If
               For counter As Integer = 1 To c
                  Thread.Sleep(i)
                  If CallByName(Me._PepsApp, "QueryVariable", CallType.Method, 1) = 1 Then
                     Exit For
                  End If
               Next
               ' Still not ready after the whole wait: the exception ends in the Catch below,
               ' which clears both references.
               If CallByName(Me._PepsApp, "QueryVariable", CallType.Method, 1) = 0 Then
                  Throw New Exception(RmI.GetString("msg_ErrorPeps_02", "Fehler beim Initialisieren des PEPS 3D View!" + vbCrLf + "(SetPepsWorkingEnv({0}, {1}))" + vbCrLf + vbCrLf + "Lösung:" + vbCrLf + "Erhöhen Sie die Wartezeiten ins besonders für GetIGeneral!", WorkingEnv, WorkingDir))
               End If

            Else
               ' Without a configured wait, a viewer that is not ready is dropped silently, and
               ' Open then returns False.
               If CallByName(Me._PepsApp, "QueryVariable", CallType.Method, 1) = 0 Then
                  Me._PepsApp = Nothing
                  Me._Peps = Nothing
               End If
            End If

         Else
            Me._PepsApp = Nothing
            Me._Peps = Nothing
         End If

      Catch ex As Exception
         Me.BackgroundWorker1.ReportProgress(1, ex.Message)
         Me._PepsApp = Nothing
         Me._Peps = Nothing
      End Try

   End Sub

   ''' <summary>
   ''' Looks for processes named "solidcuta", plus the short name when one is given, and takes the
   ''' newest one that has no main window.
   ''' </summary>
   Private Sub GetPepsParameter(strShortName As String)

      Dim allPepsprocesses = Diagnostics.Process.GetProcessesByName("solidcuta").ToList()
      If strShortName.Length > 0 Then
         allPepsprocesses.AddRange(Diagnostics.Process.GetProcessesByName(strShortName))
      End If

      Try
         ' Processes whose start time cannot be read sort as DateTime.MinValue, so they come last.
         Dim pepsProcessesOrderedByStartTime = allPepsprocesses.OrderByDescending(Function(p) StartTimeNoException(p))

         For Each p In pepsProcessesOrderedByStartTime
            'Prüfung, ob es das richtige Pepsfenster ist
            If p.MainWindowHandle = 0 Then
               Me._PepsExe = Path.GetFullPath(ProcessExecutablePath(p))
               ' Example: exe "C:\A\Bin\x.exe" gives DirSystem "C:\A\Bin" and Dir "C:\A".
               Me._PepsDirSystem = Path.GetDirectoryName(Me._PepsExe)
               Me._PepsDir = Path.GetDirectoryName(Me._PepsDirSystem)
               Me._PepsVerStr = p.MainModule.FileVersionInfo.FileVersion
               Me._PepsVer = p.MainModule.FileVersionInfo.FileMajorPart
               ' If no process matches, the fields keep their earlier values.
               Exit For
            End If
         Next

      Finally
         'BEGIN Dispose
         For Each p In allPepsprocesses
            p.Dispose()
         Next
         'END Dispose
      End Try

   End Sub

   ''' <summary>
   ''' If MainModule throws, WMI is queried for all processes and matched on the process id. An
   ''' empty string comes back when nothing matches.
   ''' </summary>
   Public Function ProcessExecutablePath(ByVal p As Process) As String
      Try
         Return p.MainModule.FileName

      Catch
         Dim queryString As String = "SELECT ExecutablePath, ProcessID FROM Win32_Process"

         Using searcher As New ManagementObjectSearcher(queryString), queryCollection As ManagementObjectCollection = searcher.Get()
            For Each obj As ManagementObject In queryCollection
               Using obj
                  Dim processId As Object = obj("ProcessID")
                  Dim executablePath As Object = obj("ExecutablePath")

                  If executablePath IsNot Nothing Then
                     If processId.ToString() = p.Id.ToString() Then
                        Return executablePath.ToString()
                     End If
                  End If
               End Using
            Next
         End Using
      End Try

      Return ""

   End Function

   ''' <summary>
   ''' Hides exceptions from processes whose start time cannot be read, so the sort in
   ''' GetPepsParameter does not fail.
   ''' </summary>
   Private Function StartTimeNoException(p As Process) As DateTime
      Try
         Return p.StartTime

      Catch ex As Exception
         Return Nothing
      End Try
   End Function


   ''' <summary>
   ''' Runs only when _Peps is set. It asks the viewer to exit and then drops both references, so
   ''' the next Open starts a new instance.
   ''' </summary>
   Public Sub Close()

      Try
         If Me._Peps IsNot Nothing Then
            CallByName(Me._Peps, "Exit", CallType.Method)

            Me._Peps = Nothing
            Me._PepsApp = Nothing
         End If

      Catch ex As Exception
         StatusError(ex.Message)
      End Try

   End Sub

#Region "PictureBox1_SizeChanged..."
   ''' <summary>
   ''' Sends the current PictureBox handle so the viewer can adapt to the new size; this does
   ''' nothing until the viewer has started.
   ''' </summary>
   Private Sub PictureBox1_SizeChanged(sender As Object, e As System.EventArgs) Handles PictureBox1.SizeChanged
      Try
         If Me._Peps IsNot Nothing Then
            CallByName(Me._Peps, "ResizeViewer", CallType.Method, Me.PictureBox1.Handle.ToInt32)
         End If

      Catch ex As Exception
         StatusError(ex.Message)
      End Try
   End Sub
#End Region

#Region "BackgroundWorker1_DoWork..."
   ''' <summary>
   ''' Opens paths until the queue stays unchanged through a whole Open. Example: A is queued, and B
   ''' then C arrive while A is open. After A, the compare fails because the queue holds C, so C is
   ''' opened next and B is skipped.
   ''' </summary>
   Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
      Me.UseWaitCursor = True

      Do While Me._fileQueue IsNot Nothing
         Me._fileQueueBgw = Me._fileQueue
         Me.Open(Me._fileQueue)

         'Nur wenn keine Änderung an der _filequeue stattgefunden hat, ist es das letzte Open
         If Interlocked.CompareExchange(Me._fileQueue, Nothing, Me._fileQueueBgw) Is Me._fileQueueBgw Then
            Me._fileQueueBgw = Nothing
         End If
      Loop
   End Sub

#End Region

#Region "BackgroundWorker1_RunWorkerCompleted..."
   Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
      Try
         Me.UseWaitCursor = False
         ' A run aborted at HandleDestroyed ends as cancelled and is not started again.
         If e.Error IsNot Nothing Then
            StatusError(e.Error.Message)
         ElseIf Not e.Cancelled AndAlso Me._fileQueue IsNot Nothing Then
            Me.BackgroundWorker1.RunWorkerAsync(Me._fileQueue)
         End If

      Catch ex As Exception
         StatusError(ex.Message)
      End Try
   End Sub

#End Region

#Region "BackgroundWorker1_ProgressChanged..."
   ''' <summary>
   ''' Percentage 0 is a normal status; any other value is shown as an error.
   ''' </summary>
   Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
      Try
         If e.ProgressPercentage = 0 Then
            Status(e.UserState)
         Else
            StatusError(e.UserState)
         End If

      Catch ex As Exception
         StatusError(ex.Message)
      End Try
   End Sub

#End Region

#Region "ToolStripStatusLabel1"
   ''' <summary>
   ''' Builds the quoted executable plus the working environment arguments and copies them to the
   ''' clipboard. The command is appended to the status text unless it is already there, ignoring
   ''' case. Errors are swallowed.
   ''' </summary>
   Private Sub ToolStripStatusLabel1_DoubleClick(sender As Object, e As EventArgs) Handles ToolStripStatusLabel1.DoubleClick
      Try
         'Clipboard wegen eventuelem Fehler
         Dim PepsCmd As String = """" & Me._PepsExe & """" & " " & Me._PepsArgs
         ' Trim removes the trailing space left when _PepsArgs is empty, for example before the
         ' viewer has ever started.
         PepsCmd = PepsCmd.Trim
         If Me.ToolStripStatusLabel1.Text.Length = 0 Then
            StatusError(PepsCmd)
         ElseIf Me.ToolStripStatusLabel1.Text.ToLower.IndexOf(PepsCmd.ToLower) = -1 Then
            StatusError(Me.ToolStripStatusLabel1.Text & vbCrLf & vbCrLf & PepsCmd)
         End If
         Clipboard.SetText(PepsCmd)

      Catch ex As Exception

      End Try
   End Sub

#End Region

End Class
