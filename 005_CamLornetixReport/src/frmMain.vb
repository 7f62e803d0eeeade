' When the form is first shown, it reads settings, loads the machine rows and the NC rows for the
' current project number from a database, and searches the disk for matching files for each NC
' row. It then writes an HTML table of the results to a temp file and shows that file in the
' embedded browser. Load restores the layout and button images, Shown runs the work, and
' FormClosing saves the layout and user settings. OK stays enabled unless some NC row found no
' file. WindowWrapper exposes a raw window handle as an IWin32Window.
Imports BrariTro
Imports EvteVik
Imports JalleLia
Imports System.Data.Common
Imports System.Text

Public Class frmMain
    Private _Hwnd As IntPtr
    ''' <summary>The command line switches clsMain.Main read (lowercase keys).</summary>
    Public Property args As Dictionary(Of String, String)
    Sub New()

        ' Dieser Aufruf ist erforderlich für den Designer.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
    ''' <summary>
    ''' Path of Camman.xml, set in Run; the shared settings it holds also supply the database
    ''' connection string.
    ''' </summary>
    Private _CamCfg As String = ""
    ''' <summary>
    ''' Connection wrapper created in Run; its provider factory and connection string are copied
    ''' into the two fields below, which open the connection.
    ''' </summary>
    Private _dbDc As BrariTroCls = Nothing
    Private _dbPf As DbProviderFactory = Nothing
    Private _CnnStr As String = Nothing
    ''' <summary>
    ''' Saves the layout and user settings on close; an error is reported but does not cancel the
    ''' close.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            clsFrm.LayoutSave(Me)
            clsGlobal.StU.Save()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the icon, a title carrying the project number, and the button images, then restores the
    ''' saved form layout.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.CamLornetixReport
            Me.Text = My.Resources.frmMain_Text & " (" & clsMain._ProjectNumber & ")"
            With Me
                .OK_Button.Image = My.Resources.Button_Accept.ToBitmap
                .Cancel_Button.Image = My.Resources.Button_Cancel.ToBitmap
                clsFrm.LayoutLoad(Me)
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Refresh paints the form before Run, which blocks the UI thread while it queries and
            ' searches files.
            Me.Refresh()
            Run()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the CAMMAN dataset (MACHINE, NCDATA, File), counts the matching files for each NC
    ''' row, renders the report and enables OK only if every row has files; any exception is shown
    ''' in a message box.
    ''' </summary>
    Private Sub Run()
        Dim cnn As System.Data.Common.DbConnection = Nothing
        Try
            Me.UseWaitCursor = True
            _CamCfg = PathCombine(EvteVik.EvteVik.ComDocsAppDir, "Camman.xml")
            Dim _StCmn As New MelneNorSettings.MelneNorSettings(_CamCfg)
            ' Shared settings come from Camman.xml, with defaults applied when a key is missing.
            Dim PepsCountry As String = _StCmn.Item("PepsCountry", "049")
            Dim FileSearchDepth As Integer = CInt(_StCmn.Item("FileSearchDepth", -1))
            Dim FileSearchMode As enumFileSearchMode = _StCmn.Item("FileSearchMode", enumFileSearchMode.Deep)
            ' Semicolon-separated NCDATA column names that set the report's column order; each one
            ' must exist in NCDATA (FileCount included), or building the header or cells throws
            ' and the outer handler reports it.
            Dim Columns As String = clsGlobal.StA.Item("Columns", "ProjectNumber;OrderNumber;ProjectName;PartNumber;Text06;FileCount")
            Dim FileLike As String = clsGlobal.StA.Item("FileLike", "*\Kd_CAD_Zg\*")

            Dim _DcCnn As String = _StCmn.Item("DcCnn", "")
            ' Runs before the wrapper is created and initialised; all queries below use the
            ' wrapper's Pf and CnnStr.
            System.Data.OleDb.Sqlite.AccessFactory.Register()
            _dbDc = New BrariTroCls(_DcCnn) : _dbDc.Init()
            _dbPf = _dbDc.Pf : _CnnStr = _dbDc.CnnStr

            'Read XML-Source File in to DataSet
            Dim xmlPath As String = PathCombine(ComDocsAppDir, "LayCols.xml")
            Dim ds As New DataSet("LayCols")
            ds.ReadXml(xmlPath)
            ds.AcceptChanges()
            ' Keying the caption table on Key lets Rows.Find look up captions by column name.
            ds.Tables(0).PrimaryKey = New DataColumn() {ds.Tables(0).Columns("Key")}

            cnn = _dbPf.CreateConnection
            cnn.ConnectionString = _CnnStr : If cnn.State = ConnectionState.Closed Then cnn.Open()

            Dim cmd As System.Data.Common.DbCommand = cnn.CreateCommand()
            cmd.CommandText = "SELECT * FROM MACHINE"
            Dim dtMACHINE As New DataTable("MACHINE")
            dtMACHINE.Load(cmd.ExecuteReader())
            dtMACHINE.AcceptChanges()
            ' The key on MACHINE lets each NC row find its machine; a Machine value with no match
            ' passes Nothing to CamData.
            dtMACHINE.PrimaryKey = New DataColumn() {dtMACHINE.Columns("MACHINE")}


            ' Create Parameter
            cmd = cnn.CreateCommand()
            cmd.CommandText = "SELECT * FROM NCDATA WHERE PROJECTNUMBER=@PROJECTNUMBER ORDER BY FILENAME"
            Dim prf = cmd.CreateParameter
            ' The project number is passed as a parameter, not concatenated into the SQL;
            ' CommandFix runs after the parameter is added.
            prf.ParameterName = "@PROJECTNUMBER" : prf.DbType = DbType.String : prf.Value = clsMain._ProjectNumber
            cmd.Parameters.Add(prf) : BrariTro.clsDbPf.CommandFix(cmd)
            Dim dtNCDATA As New DataTable("NCDATA")
            dtNCDATA.Load(cmd.ExecuteReader())
            dtNCDATA.AcceptChanges()
            ' FILENAME becomes the key and the parent of the File relation, so duplicate file
            ' names make this assignment throw.
            dtNCDATA.PrimaryKey = New DataColumn() {dtNCDATA.Columns("FILENAME")}

            For Each Col As DataColumn In dtNCDATA.Columns
                Dim dr = ds.Tables(0).Rows.Find(Col.ColumnName)
                ' Uses the LayCols caption, or the column name when that caption is null.
                If dr IsNot Nothing Then Col.Caption = NZ(dr.Item("Caption"), Col.ColumnName)
            Next Col

            ' Added after the caption loop, so it keeps its fixed caption rather than one from
            ' LayCols.
            dtNCDATA.Columns.Add("FileCount", GetType(Integer))
            dtNCDATA.Columns.Item("FileCount").Caption = "Dateien"

            ' Both tables are now in memory, so the file search runs without the connection; the
            ' Finally block still disposes it.
            If cnn.State = ConnectionState.Open Then cnn.Close()

            Dim dtFiles As New DataTable("File")
            dtFiles.Columns.Add("Filename", GetType(System.String))
            dtFiles.Columns.Add("File", GetType(System.String))
            ' The composite key means adding the same file twice for one NC file throws a
            ' ConstraintException.
            dtFiles.PrimaryKey = New DataColumn() {dtFiles.Columns("Filename"), dtFiles.Columns("File")}
            dtFiles.Columns.Item("Filename").Caption = dtNCDATA.Columns("Filename").Caption
            dtFiles.Columns.Item("File").Caption = "Datei"

            ' Create DataSet
            Dim dsCAMMAN As New DataSet("CAMMAN")
            dsCAMMAN.Tables.Add(dtMACHINE)
            dsCAMMAN.Tables.Add(dtNCDATA)
            dsCAMMAN.Tables.Add(dtFiles)

            'Create Relation 
            Dim ParentTable As String = "NcData"
            Dim ChildTable As String = "File"
            ' Gives "FK_File_NcData"; the lookups by "NcData" and "Filename" still match NCDATA
            ' and FILENAME because name lookups ignore case when the name is unique.
            Dim RelationName As String = String.Format("FK_{1}_{0}", ParentTable, ChildTable)

            Dim dtc(0) As DataColumn ' Parent
            Dim dp = dsCAMMAN.Tables(ParentTable)
            dtc(0) = dp.Columns("Filename")
            Dim dtr(0) As DataColumn ' Child
            Dim dc = dsCAMMAN.Tables(ChildTable)
            dtr(0) = dc.Columns("Filename")

            ' The relation also enforces a foreign key, so each File row's Filename must match an
            ' existing NCDATA FILENAME.
            dsCAMMAN.Relations.Add(RelationName, dtc, dtr)
            '
            Dim ProgressBar1 As ToolStripProgressBar = CType(StatusStrip1.Items.Item("ToolStripProgressBar1"), ToolStripProgressBar)
            ' One step per NC row plus a final step; for 3 rows Maximum is 4, the loop reaches 3
            ' and the step after it reaches 4.
            ProgressBar1.Value = 0 : ProgressBar1.Minimum = 0 : ProgressBar1.Maximum = dtNCDATA.Rows.Count + 1 : ProgressBar1.Visible = True
            StatusStrip1.Refresh()

            Dim cancreate As Boolean = True
            For Each Row As DataRow In dtNCDATA.Rows
                ProgressBar1.Value += 1
                Dim Machine As String = CStr(NZ(Row.Item("Machine"), ""))
                Dim Mcn = dtMACHINE.Rows.Find(Machine)
                Dim Data As New CamData(PepsCountry, Row, Mcn)
                Dim Files = New CamFiles(Data, FileSearchDepth, FileSearchMode)
                Dim File = Files.GetdicFileLikeSort(FileLike, False)
                Row.Item("FileCount") = File.Count
                ' One row without files disables OK; with no NC rows at all, cancreate stays True.
                If File.Count = 0 Then cancreate = False
                For Each kvp As KeyValuePair(Of String, CamFile) In File
                    ' Each matched file becomes a child row under the NC row's Filename.
                    dtFiles.Rows.Add(Data.Filename, kvp.Value.FullName)
                Next kvp
            Next Row
            dtNCDATA.AcceptChanges()
            ProgressBar1.Value += 1

            Dim Cols As List(Of String) = Columns.Split(CChar(";")).ToList
            ' A fixed name per assembly in the temp folder, so each run replaces the previous
            ' report.
            Dim fn As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, My.Application.Info.AssemblyName & ".html")
            Dim html As New StringBuilder
            html.AppendLine("<html>")
            html.AppendLine("<head>")
            html.AppendLine("<title>" & Me.Text & "</title>")
            html.AppendLine("</head>")
            html.AppendLine("<body>")
            html.AppendLine("<table border=""1"" style=""border-collapse:collapse;"" width=""100%"">")
            'Fieldname
            html.AppendLine("<tr bgcolor=""" & System.Drawing.ColorTranslator.ToHtml(Color.Gainsboro) & """>")
            For Each Colname As String In Cols
                html.AppendLine("<th align=""left"">" & dtNCDATA.Columns(Colname).Caption & "</th>")
            Next Colname
            html.AppendLine("</tr>")
            'Data
            For Each Row As DataRow In dtNCDATA.Rows
                ' Rows with files are coloured light green and rows without files navajo white.
                If Row.Item("FileCount") > 0 Then
                    html.AppendLine("<tr bgcolor=""" & System.Drawing.ColorTranslator.ToHtml(Color.LightGreen) & """>")
                Else
                    html.AppendLine("<tr bgcolor=""" & System.Drawing.ColorTranslator.ToHtml(Color.NavajoWhite) & """>")
                End If
                For Each Colname As String In Cols
                    ' NZ turns null or DBNull into a non-breaking space, so empty cells still draw
                    ' their borders.
                    html.AppendLine("<td>" & NZ(Row.Item(Colname), "&nbsp;") & "</td>")
                Next Colname
                html.AppendLine("</tr>")
            Next Row
            html.AppendLine("</table>")
            html.AppendLine("</body>")
            html.AppendLine("</html>")
            If System.IO.File.Exists(fn) Then EvteVik.EvteVik.FileDelete(fn, True)
            System.IO.File.WriteAllText(fn, html.ToString, System.Text.Encoding.UTF8)
            Me.WebBrowser1.Navigate("file:///" & fn.Replace(CChar("\"), CChar("/")))
            Me.Text = My.Resources.frmMain_Text & " (" & clsMain._ProjectNumber & ") - [" & fn & "]"
            ProgressBar1.Value = 0
            Me.OK_Button.Enabled = cancreate
            Me.Cancel_Button.Focus()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            ' Disposing in Finally releases the connection even when a step above fails.
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns DefaultValue when Value is Nothing or DBNull, otherwise Value unchanged.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNothing(Value) Then
            Return DefaultValue
        ElseIf IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Try
            ' Setting DialogResult before Close lets the code that showed the form as a dialog
            ' read the choice.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
''' <summary>
''' Wraps a window handle so it can be passed wherever an IWin32Window owner is expected.
''' </summary>
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window
    Private _hwnd As IntPtr

    Public Sub New(ByVal handle As IntPtr)
        _hwnd = handle
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property
End Class
