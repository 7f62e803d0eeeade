' Builds a setup-sheet PDF from an XML report file and a chosen .rpx template, for the job the
' host currently holds. On Shown it looks up installation directories and fills a dictionary that
' a property grid displays. When the host has job data, that lookup starts from the program named
' in the job's call string. Shown also lists the templates, fills the option set from the host
' grid's value list and reads the licence day count. CreateSheet writes the job row and a
' formatted option block into the XML, runs the viewer executable to render a PDF into the temp
' directory, and moves the PDF to the NC directory. Settings and dock layout are loaded on Load
' and saved on FormClosing, unless Ctrl+Alt+F4 set the removal flag; Disposed then deletes the
' stored layout files.
Option Explicit On

Imports MelneNor
Imports EvteVik
Imports MelneNorSettings
Imports MelneNorResources
Imports JalleLia
Imports GalsaRen

Imports PluginIface.PluginDllIface
Imports System.IO
Imports System.Text
Imports System.Linq
Imports System.Xml.Linq
Imports System.Threading

Public Class frmSheet

#Region " Properties "

    Private myHost As IPluginHost = Nothing
    ''' <summary>Sets the IPluginHost interface supported by plug-in, when plug-in dll is loaded.</summary>
    Public Property PluginHost() As IPluginHost
        Get
            Return Me.myHost
        End Get
        Set(ByVal value As IPluginHost)
            Me.myHost = value
        End Set
    End Property

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' Every data access in this form goes through Plugin.Parent (objCamData, objUltraGrid,
    ''' DataUpdateToDb), so the host must set this before the form is shown.
    ''' </summary>
    Private myPlugin As IPlugin = Nothing
    ''' <summary>Sets the IPlugin branch for resources strings and the custom label to be added to Mastercam.</summary>
    Public Property Plugin() As IPlugin
        Get
            Return Me.myPlugin
        End Get
        Set(ByVal value As IPlugin)
            Me.myPlugin = value
        End Set
    End Property

#End Region

#Region " Private Data "

    ''' <summary>
    ''' Licence days from the Shown check. CreateSheet returns at once while this is zero or
    ''' negative, which also covers the list double-click, not just the disabled OK button.
    ''' </summary>
    Private _lngDays As Long = 0

    ''' <summary>
    ''' Created in Shown and read by key in GetXmlFile, GetRpxFiles and CreateSheet. CreateSheet
    ''' reads the items at click time, so it uses whatever values they hold then.
    ''' </summary>
    Private _Dic As Dictionary(Of String, DictionaryItem)

    ''' <summary>
    ''' Passed to the clsRegistry lookup in Shown and then copied into _Dic. The viewer path is
    ''' built from _Directory, and the XML and template directories from _SharedDir.
    ''' </summary>
    Private _LastInstalledVersion As String = ""
    Private _Directory As String = ""
    Private _SharedDir As String = ""

#End Region

#Region " Form "

    ''' <summary>
    ''' Disposed runs after FormClosing. When the removal flag is set, FormClosing skips saving the
    ''' layout and this handler deletes the *.xml and *.dat files the helper finds in the user
    ''' documents directory.
    ''' </summary>
    Private Sub frmSheet_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            ' Within this form the flag is set only by Ctrl+Alt+F4 in KeyDown.
            If clsGlobal.bolLayoutRemove Then
                Dim FileList As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir(), 0, enumFileSearchMode.UseExtension, "*.*", "*.xml|*.dat")
                EvteVik.EvteVik.FilesDelete(FileList, False, False, False, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Application settings are always saved. User layout, label width and dock XML are saved only
    ''' when no layout removal was requested.
    ''' </summary>
    Private Sub frmSheet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' save settings
            clsGlobal.StA.Save()

            ' save layout
            If Not clsGlobal.bolLayoutRemove Then
                MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
                With clsGlobal.StU
                    If clsGlobal.LayoutSave Then
                        ' Read back in Shown to restore the property grid's label column width.
                        clsGlobal.StU(Me.Name & ".LabelWidth", Nothing) = Me.GalsaRen1.LabelWidth
                    End If
                End With
                clsGlobal.StU.Save()
                ' This file name must match the one built in UltraDockManagerInit, or the saved
                ' layout will not be reloaded.
                Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, "UltraDockManager1"))
                Me.UltraDockManager1.SaveAsXML(FileName)
            End If

            ' Runs on both paths, whether or not the layout is kept.
            clsGlobal.RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' KeyPreview, set in Load, lets the form see this key before the focused child control does.
    ''' The test requires F4 with both Alt and Ctrl held.
    ''' </summary>
    Private Sub frmSheet_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Pressing Alt+F4 raises the FormClosing event with 
            ' CloseReason.ApplicationClosing. Pressing Ctrl+F4 
            ' raises FormClosing with the CloseReason UserClosing. 
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                ' The flag is set before Close so that FormClosing skips saving and Disposed
                ' deletes the layout files.
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' StU must exist before LayoutLoadSize reads it. The dock layout is loaded before the pane
    ''' captions are set, and the Exists checks leave a pane unlabelled if the loaded layout lacks
    ''' it.
    ''' </summary>
    Private Sub frmSheet_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsGlobal.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())

            Me.Icon = My.Resources.icPlugin
            Me.KeyPreview = True

            MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MyForm.CursorPosition(Me)

            UltraDockManagerInit()

            Me.Icon = clsGlobal.RmI.GetIcon("frmSheet")
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Einrichteblatt erstellen")

            Me.OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Me.Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            Me.lb_WSK.Text = clsGlobal.RmI.GetString(Me.Name & "_lb_WSK_Text", "Kommentar")
            If Me.UltraDockManager1.ControlPanes.Exists("GalsaRen1") Then
                Dim CP As Infragistics.Win.UltraWinDock.DockableControlPane = Me.UltraDockManager1.ControlPanes("GalsaRen1")
                CP.Text = clsGlobal.RmI.GetString(Me.Name & "_GalsaRen1_Text", "Eigenschaften")
                CP.TextTab = CP.Text
                CP.ToolTipCaption = CP.Text
                CP.ToolTipTab = CP.Text
            End If
            If Me.UltraDockManager1.ControlPanes.Exists("Panel_WSK") Then
                Dim CP As Infragistics.Win.UltraWinDock.DockableControlPane = Me.UltraDockManager1.ControlPanes("Panel_WSK")
                CP.Text = clsGlobal.RmI.GetString(Me.Name & "_Panel_WSK_Text", "WSK")
                CP.TextTab = CP.Text
                CP.ToolTipCaption = CP.Text
                CP.ToolTipTab = CP.Text
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmSheet_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' With job data, the program for the registry lookup comes from the call string after
            ' ReplaceParams has substituted the job filename. Without job data, the default
            ' installation is used.
            If Me.Plugin.Parent.objCamData IsNot Nothing Then
                Dim strFilename As String = Me.Plugin.Parent.objCamData.Filename
                Dim strPepsCall As String = Me.Plugin.Parent.objCamData.GetValStr("PepsCall")
                strPepsCall = Me.Plugin.Parent.objCamData.ReplaceParams(strPepsCall, strFilename, Nothing, Nothing)
                clsRegistry.GetMastercamByPrg(clsGlobal.GetPrgFromPrgCall(strPepsCall), _LastInstalledVersion, _Directory, _SharedDir)
            Else
                clsRegistry.GetMastercam(_LastInstalledVersion, _Directory, _SharedDir)
            End If

            ' Recreated each time Shown runs, so the items always reflect the current job and
            ' registry values.
            _Dic = New Dictionary(Of String, DictionaryItem)
            _Dic.Add("LastInstalledVersion", New DictionaryItem("LastInstalledVersion", _LastInstalledVersion, "Mastercam", "LastInstalledVersion", "", True))
            _Dic.Add("Directory", New DictionaryItem("Directory", _Directory, "Mastercam", "Directory", "", True))
            _Dic.Add("SharedDir", New DictionaryItem("SharedDir", _SharedDir, "Mastercam", "SharedDir", "", True))

            ' Without job data the three job items are empty strings. An empty FullFileJob then
            ' matches the first XML file whose MCXFILE-LONG element is missing or empty.
            _Dic.Add("Filename", New DictionaryItem("Filename", If(Me.myPlugin.Parent.objCamData IsNot Nothing, Me.myPlugin.Parent.objCamData.Filename, ""), "CAMMAN", "Filename", "", True))
            _Dic.Add("FullFileJob", New DictionaryItem("FullFileJob", If(Me.myPlugin.Parent.objCamData IsNot Nothing, Me.myPlugin.Parent.objCamData.GetFile("FullFileJob"), ""), "CAMMAN", "FullFileJob", "", True))
            _Dic.Add("NcDir", New DictionaryItem("NcDir", If(Me.myPlugin.Parent.objCamData IsNot Nothing, Me.myPlugin.Parent.objCamData.DirNc, ""), "CAMMAN", "NcDir", "", True))

            ' The viewer executable is located under the install directory, while the XML and
            ' template directories sit under the shared directory.
            _Dic.Add("ActiveReports_Viewer", New DictionaryItem("ActiveReports_Viewer", Path.Combine(_Directory, "common\reports\ActiveReports_Viewer.exe"), "Mastercam-Report", "ActiveReports_Viewer", "", True))
            _Dic.Add("XmlDir", New DictionaryItem("XmlDir", Path.Combine(_SharedDir, "common\reports\XML"), "Mastercam-Report", "XmlDir", "", True))
            _Dic.Add("RpxDir", New DictionaryItem("RpxDir", Path.Combine(_SharedDir, "common\reports\SST"), "Mastercam-Report", "RpxDir", "", True))
            ' Must be added after XmlDir and FullFileJob, because GetXmlFile reads both from _Dic.
            _Dic.Add("XmlFile", New DictionaryItem("XmlFile", GetXmlFile(), "Mastercam-Report", "XmlFile", "", True))

            ' Each item's labels are looked up by key. For key NcDir the lookups are
            ' DictionaryItem_NcDir_Category and DictionaryItem_NcDir_DisplayName, both falling
            ' back to "NcDir"; the description falls back to empty.
            For Each kvp As KeyValuePair(Of String, DictionaryItem) In _Dic
                kvp.Value.Category = clsGlobal.RmI.GetString("DictionaryItem_" & kvp.Value.Key & "_Category", kvp.Value.Key)
                kvp.Value.DisplayName = clsGlobal.RmI.GetString("DictionaryItem_" & kvp.Value.Key & "_DisplayName", kvp.Value.Key)
                kvp.Value.Description = clsGlobal.RmI.GetString("DictionaryItem_" & kvp.Value.Key & "_Description", "")
            Next kvp
            Me.GalsaRen1.SelectedObject = New DictionaryPropertyGridAdapter(_Dic)
            ' Reads RpxDir from _Dic. If the directory is missing, the exception skips the rest of
            ' Shown, including the licence check, so _lngDays stays 0 and CreateSheet refuses to
            ' run.
            GetRpxFiles()

            With clsGlobal.StU
                ' Runs only when a width is already stored. The 40% fallback (a 300 px grid gives
                ' 120) applies only if the store returns no value for the key.
                If clsGlobal.StU(Me.Name & ".LabelWidth", Nothing) IsNot Nothing Then
                    Me.Refresh()
                    Me.GalsaRen1.Visible = False
                    Me.GalsaRen1.LabelWidth = CInt(clsGlobal.StU(Me.Name & ".LabelWidth", CInt(Me.GalsaRen1.Width * 0.4)))
                    Me.GalsaRen1.Visible = True
                    Me.Refresh()
                End If
            End With

            FillWSK()

            ' lizenz prüfen
            Dim ToDo As New clsGicLic
            ' A result of zero or less disables OK and marks the status red. A positive result
            ' shows the remaining days.
            _lngDays = ToDo.Msg(Me.Handle, 0)
            If _lngDays <= 0 Then
                ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("msg_Demo_1", "Lizenz ist abgelaufen!")
                ToolStripStatusLabel1.BackColor = Color.Tomato
                OK_Button.Enabled = False
            Else
                ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("msg_Demo_2", "Laufzeit: {0} Tage!", _lngDays)
                ToolStripStatusLabel1.BackColor = Color.LightGreen
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Lists *.xml at the top level of XmlDir and orders them by the reverse of clsFileInfoSorter's
    ''' order. It skips files whose root element is SETUPSHEET and returns the first file whose
    ''' MCXFILE-LONG matches FullFileJob, ignoring case, or an empty string. A missing directory or
    ''' malformed XML throws into Shown's catch.
    ''' </summary>
    Private Function GetXmlFile() As String
        Dim Result As String = String.Empty
        Dim XmlDir = CStr(_Dic.Item("XmlDir").Value)
        Dim FileName As String = CStr(_Dic.Item("FullFileJob").Value)
        Dim DI As New System.IO.DirectoryInfo(XmlDir)
        Dim FileInfoList As List(Of System.IO.FileInfo) = DI.GetFiles("*.xml", System.IO.SearchOption.TopDirectoryOnly).ToList
        FileInfoList.Sort(New clsFileInfoSorter)
        FileInfoList.Reverse()
        Dim strMcxFileLong As String = String.Empty
        Dim strMcxFileShort As String = String.Empty
        Dim xml As XDocument = Nothing
        For Each FI As System.IO.FileInfo In FileInfoList
            xml = XDocument.Load(FI.FullName)
            If xml.Root IsNot Nothing AndAlso xml.Root.Name.LocalName <> "SETUPSHEET" Then
                If xml.Root.Element("MCXFILE-LONG") IsNot Nothing Then
                    strMcxFileLong = xml.Root.Element("MCXFILE-LONG").Value
                Else
                    strMcxFileLong = String.Empty
                End If
                If xml.Root.Element("MCXFILE-SHORT") IsNot Nothing Then
                    strMcxFileShort = xml.Root.Element("MCXFILE-SHORT").Value
                Else
                    strMcxFileShort = String.Empty
                End If

                If strMcxFileLong.ToLower = FileName.ToLower Then
                    Result = FI.FullName
                    Exit For
                End If
            End If
        Next FI
        Return Result
    End Function

    Private Sub GetRpxFiles()
        Dim RpxDir As String = CStr(_Dic.Item("RpxDir").Value)
        Dim DI As New System.IO.DirectoryInfo(RpxDir)
        Dim FiList As List(Of System.IO.FileInfo) = DI.GetFiles("*.rpx", System.IO.SearchOption.TopDirectoryOnly).ToList
        ' Walks backwards so that RemoveAt does not shift entries not yet visited; template names
        ' beginning with "-" are hidden from the list.
        For n As Integer = FiList.Count - 1 To 0 Step -1
            With FiList(n)
                If .Name.StartsWith("-") Then
                    FiList.RemoveAt(n)
                End If
            End With
        Next n

        With Me.ListBox1
            .Font = New System.Drawing.Font(Me.Font.FontFamily, 12)
            .Items.Clear()
            ' The list holds FileInfo objects: Name is shown and FullName is the value, and
            ' CreateSheet casts SelectedItem back to FileInfo.
            .DataSource = New BindingSource(FiList, Nothing)
            .DisplayMember = "Name"
            .ValueMember = "FullName"
        End With
        ' The full path stored by CreateSheet on the last run. It is reselected by
        ' case-insensitive comparison, through a late-bound FullName call that relies on Option
        ' Strict being off.
        Dim SelectedRpxFile As String = CStr(clsGlobal.StU("RpxFile", "")) 'FullName
        If SelectedRpxFile.Length > 0 Then
            For i As Integer = 0 To Me.ListBox1.Items.Count - 1
                If Me.ListBox1.Items.Item(i).FullName.ToLower = SelectedRpxFile.ToLower Then
                    Me.ListBox1.SelectedIndex = i
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Double-click and OK share the same path, including the licence and input checks.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        CreateSheet()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        CreateSheet()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Init UltraDock "

    ''' <summary>
    ''' Loads the saved dock layout if its file exists; otherwise only the drag style is set.
    ''' Failures are shown, and loading the form continues.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        Try
            UDockMng.SuspendSTAThreadWarning(Me.UltraDockManager1)
            Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, "UltraDockManager1"))
            If File.Exists(FileName) Then
                Me.UltraDockManager1.LoadFromXML(FileName)
            Else
                Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWithIndicators
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region " private Sub "

    ''' <summary>
    ''' Each early exit leaves the form open with a status message: no licence days, no XML file, no
    ''' template selected, or no option chosen. On success the row values are stored, the XML is
    ''' updated, the PDF is rendered and moved, and the form closes with OK.
    ''' </summary>
    Private Sub CreateSheet()
        Try
            If _lngDays <= 0 Then
                Exit Sub
            End If

            ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("Status_Run", "erstelle Einrichteblatt ...")
            ToolStripStatusLabel1.BackColor = SystemColors.Window

            ' Disposing the wait cursor at the end of the Using block also covers the Exit Sub
            ' paths inside it.
            Using New MelneNor.WaitCursor
                Dim XmlFile = CStr(_Dic.Item("XmlFile").Value)
                If XmlFile.Length = 0 Then
                    ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("Status_Error", "XML-Datei fehlt!")
                    ToolStripStatusLabel1.BackColor = Color.Tomato
                    Exit Sub
                End If

                If Me.ListBox1.SelectedItem Is Nothing Then
                    Exit Sub
                End If

                Dim fi As System.IO.FileInfo = CType(Me.ListBox1.SelectedItem, System.IO.FileInfo)
                Dim RpxFile As String = fi.FullName
                ' The template is remembered before the option check, so it stays selected on the
                ' next opening even if that check exits.
                clsGlobal.StU("RpxFile", Nothing) = RpxFile

                If Me.uos_WSK.Value Is Nothing OrElse Me.uos_WSK.Value Is System.DBNull.Value Then
                    ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("Status_Error_WSK", "Werker - Selbstkontrolle fehlt!")
                    ToolStripStatusLabel1.BackColor = Color.Tomato
                    Exit Sub
                End If

                Dim bolDataChanged As Boolean
                bolDataChanged = False

                Dim Integer02 As Integer = CInt(Me.uos_WSK.Value) 'is saved in mcgfile
                Dim Text06 As String = Me.tb_WSK.Text
                ' A DBNull cell never equals the integer, so a null cell counts as a change. The
                ' database update is made only when at least one of the two values differs.
                If Not Me.myPlugin.Parent.objCamData.drD("Integer02").Equals(Integer02) Then
                    Me.myPlugin.Parent.objCamData.drD("Integer02") = Integer02
                    bolDataChanged = True
                End If
                ' DBNull.ToString gives an empty string, so an empty text box against a null cell
                ' is not a change.
                If Me.myPlugin.Parent.objCamData.drD("Text06").ToString <> Text06 Then
                    Me.myPlugin.Parent.objCamData.drD("Text06") = Text06
                    bolDataChanged = True
                End If
                If bolDataChanged Then
                    Me.myPlugin.Parent.DataUpdateToDb()
                End If
                Dim WSK As String = GetWSK(Integer02)

                Dim xml As XDocument 'System.Xml.Linq
                xml = XDocument.Load(XmlFile)
                Dim xeFirst As XElement = xml.Root.Element("NCFILE")
                Dim tag As String = String.Empty
                Dim strIndex As String = String.Empty
                Dim text As String = String.Empty
                Dim xe As XElement = Nothing
                ' Every column of the job row is mirrored into the XML as CAMMAN- plus the
                ' upper-cased column name; for example Text06 becomes CAMMAN-TEXT06. New elements
                ' go before the first NCFILE element, or at the end of the root if there is none.
                ' The row already holds the values written just above.
                For Each col As DataColumn In Me.myPlugin.Parent.objCamData.drD.Table.Columns
                    tag = "CAMMAN-" & col.ColumnName.ToUpper
                    strIndex = String.Empty
                    text = Me.myPlugin.Parent.objCamData.drD.Item(col.ColumnName).ToString
                    xe = xml.Root.Element(tag)
                    If xe IsNot Nothing Then
                        If xe.Value <> text Then
                            xe.Value = text
                        End If
                    Else
                        xe = New XElement(tag)
                        xe.Value = text
                        If xeFirst IsNot Nothing Then
                            xeFirst.AddBeforeSelf(xe)
                        Else
                            xml.Root.Add(xe)
                        End If
                    End If
                Next
                'USER-VARIABLE
                tag = "CAMMAN-WSK"
                ' The option block from GetWSK is written the same way under CAMMAN-WSK.
                strIndex = String.Empty
                text = WSK
                xe = xml.Root.Element(tag)
                If xe IsNot Nothing Then
                    If xe.Value <> text Then
                        xe.Value = text
                    End If
                Else
                    xe = New XElement(tag)
                    xe.Value = text
                    If xeFirst IsNot Nothing Then
                        xeFirst.AddBeforeSelf(xe)
                    Else
                        xml.Root.Add(xe)
                    End If
                End If
                ' Saved to the same file the viewer is about to read.
                xml.Save(XmlFile)

                Dim ActiveReports_Viewer As String = CStr(_Dic.Item("ActiveReports_Viewer").Value)
                ' The temp PDF is named after the template (Sheet.rpx gives Sheet.pdf); the target
                ' is the job Filename plus .pdf in NcDir.
                Dim FilePdfTmp As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir(), System.IO.Path.ChangeExtension(fi.Name, ".pdf"))
                Dim FilePdfNc As String = EvteVik.EvteVik.PathCombine(CStr(_Dic.Item("NcDir").Value), CStr(_Dic.Item("Filename").Value & ".pdf"))
                ' An old temp PDF is deleted first, so the existence check after the viewer exits
                ' reflects this run only.
                If File.Exists(FilePdfTmp) Then
                    EvteVik.EvteVik.FileDelete(FilePdfTmp, False)
                End If
                Dim strParameters As String = String.Format("""{0}"" ""{1}"" ""{2}"" /pdf", XmlFile, RpxFile, FilePdfTmp)
                Dim ProcessStartInfo As New ProcessStartInfo
                With ProcessStartInfo
                    .FileName = ActiveReports_Viewer
                    .Arguments = strParameters
                    .WindowStyle = ProcessWindowStyle.Normal
                    .UseShellExecute = False
                End With
                Using proc = System.Diagnostics.Process.Start(ProcessStartInfo)

                    Dim sW As New System.Diagnostics.Stopwatch
                    sW.Start()
                    ' Polls every 100 ms until the viewer's main window title contains "[" or 60
                    ' seconds pass. It then asks the window to close and waits for the process to
                    ' exit with no time limit, which holds the UI thread until then.
                    Do Until proc.MainWindowTitle.IndexOf("[") > -1
                        Thread.Sleep(100)
                        proc.Refresh()
                        If sW.ElapsedMilliseconds >= 60000 Then
                            Exit Do
                        End If
                    Loop
                    Thread.Sleep(100)

                    proc.CloseMainWindow()
                    proc.WaitForExit()
                    sW.Stop()
                End Using

                If File.Exists(FilePdfTmp) Then
                    ' File.Move throws if the target exists, so an earlier PDF for the job is
                    ' deleted first. If no PDF was produced, nothing is moved, but the form still
                    ' reports ready and closes.
                    If File.Exists(FilePdfNc) Then
                        EvteVik.EvteVik.FileDelete(FilePdfNc, True)
                    End If
                    File.Move(FilePdfTmp, FilePdfNc)
                End If
            End Using

            ToolStripStatusLabel1.Text = clsGlobal.RmI.GetString("Status_Ready", "fertig ...")
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The option set gets the entries of the host grid's Integer02 value list, skipping DBNull
    ''' entries. Integer02 and Text06 are preselected from the active row only when it is a data
    ''' row. A missing active row throws into the catch.
    ''' </summary>
    Private Sub FillWSK()
        Try
            Dim v = CType(Me.Plugin.Parent.objUltraGrid.DisplayLayout.Bands(0).Columns("Integer02").ValueList, Infragistics.Win.IValueList)

            With Me.uos_WSK
                .ItemSpacingHorizontal = 5
                .ItemSpacingVertical = 5

                .Items.Clear()
                For i As Integer = 0 To v.ItemCount - 1
                    If v.GetValue(i) IsNot System.DBNull.Value Then
                        .Items.Add(v.GetValue(i), v.GetText(i))
                    End If
                Next
            End With
            If Me.Plugin.Parent.objUltraGrid.ActiveRow.IsDataRow Then
                If Me.Plugin.Parent.objUltraGrid.ActiveRow.Cells("Integer02").Value IsNot System.DBNull.Value Then
                    Me.uos_WSK.Value = Me.Plugin.Parent.objUltraGrid.ActiveRow.Cells("Integer02").Value
                End If
                If Me.Plugin.Parent.objUltraGrid.ActiveRow.Cells("Text06").Value IsNot System.DBNull.Value Then
                    Me.tb_WSK.Text = CStr(Me.Plugin.Parent.objUltraGrid.ActiveRow.Cells("Text06").Value)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one line per option, splitting its text at the first hyphen. Example: item text "P1 -
    ''' Check length" with value 2 and Integer02 2 gives ": P1       (X)  Check length". Each item
    ''' text needs a hyphen, or sarr(1) raises an index error. Lines are joined without a trailing
    ''' newline.
    ''' </summary>
    Private Function GetWSK(ByVal Integer02 As Integer) As String
        Dim sb As New StringBuilder
        Dim e = uos_WSK.Items.GetEnumerator
        Dim sarr() As String
        Dim sz As String
        Do While e.MoveNext
            Dim i As Infragistics.Win.ValueListItem = CType(e.Current, Infragistics.Win.ValueListItem)
            sarr = i.DisplayText.Split(New Char() {"-"c}, 2)
            If i.DataValue = Integer02 Then
                sz = "(X)"
            Else
                sz = "( )"
            End If
            If sb.Length > 0 Then
                sb.AppendLine()
            End If
            sb.Append(": " & sarr(0).Trim.PadRight(9, " "c) & sz & "  " & sarr(1).Trim)
        Loop

        Return sb.ToString
    End Function

#End Region

End Class
