' Lets the user pick one command from a list loaded from a command dataset, then either opens a
' URL or fills a CSV template with NCDATA rows for the current file names and launches a program
' or a generated batch file. Load reads the "filename" entry of CmdDic, so CmdDic must be assigned
' before the form loads. Load expands that entry into a list of file names and binds the list box.
' Shown runs the only command at once when just one exists. OK and double-click both go through
' Run, which closes the form with OK only after its launch steps finish without error.
Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions
Imports PluginExePriteRenGuixt.clsGlobal
Imports BrariTro
Imports System.Data.Common
Imports System.IO

Public Class dlgCmd
  Private _dsCmd As clsDsCmd
  ''' <summary>
  ''' Read only in Load; if it is still Nothing there, ContainsKey throws and Load's handler shows
  ''' the error.
  ''' </summary>
  Private _CmdDic As Dictionary(Of String, String)
  ''' <summary>Set all commands-parameter from CamIt</summary>
  Public Property CmdDic() As Dictionary(Of String, String)
    Get
      Return _CmdDic
    End Get
    Set(ByVal Value As Dictionary(Of String, String))
      _CmdDic = Value
    End Set
  End Property
  ''' <summary>
  ''' Holds the "filename" value with its quotes removed; stays empty when the key is absent, giving
  ''' a one-entry list holding an empty name.
  ''' </summary>
  Private _Filename As String = ""
  ''' <summary>
  ''' Filled once in Load and used both for the window caption and as the query parameters in Run.
  ''' </summary>
  Private _lstFilenames As List(Of String)
  ''' <summary>
  ''' No handler needed here because Run catches and reports its own exceptions.
  ''' </summary>
  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Call Run()
  End Sub

  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
    DialogResult = DialogResult.Cancel
    Close()
  End Sub

  ''' <summary>
  ''' Saving the selected index here is what lets Load restore the same command next time.
  ''' </summary>
  Private Sub dlgCmd_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      MelneNor.MyForm.LayoutSaveSize(Me, StU, clsGlobal.LayoutSave)
      StU.Value(Name & ".ListBox1.SelectedIndex") = ListBox1.SelectedIndex
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub dlgCmd_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      If CmdDic.ContainsKey("filename") Then _Filename = CmdDic("filename")
      ' Quotes must go before GetLstFilenames runs, since a trailing quote would defeat its
      ' EndsWith check on the file name.
      _Filename = _Filename.Replace("""", "")
      _lstFilenames = GetLstFilenames()
      ' Caption shows all file names joined by ", ", e.g. "a.nc, b.nc" for two entries.
      Text = Rm.GetString(Name & "_Text", "CAMMAN -> EMB5 - [{0}]", String.Join(", ", _lstFilenames.ToArray))
      Icon = My.Resources.icPlugin
      OK_Button.Text = ""
      Cancel_Button.Text = ""
      OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
      Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
      MelneNor.MyForm.LayoutLoadSize(Me, StU)
      MelneNor.MyForm.CursorPosition(Me)
      _dsCmd = New clsDsCmd
      _dsCmd.DataLoad(DsCmdFile)
      _dsCmd.Localize()
      With ListBox1
        .Font = New Font(.Font.FontFamily, 12)
        .Items.Clear()
        .DataSource = _dsCmd.Tables(0)
        .DisplayMember = "Caption"
        .ValueMember = "Key"
      End With
      ' Falls back to 0 when nothing was saved (-1) or the saved index no longer fits, e.g. 5
      ' saved but only 3 rows now.
      Dim Selected As Integer = CInt(StU.Value(Name & ".ListBox1.SelectedIndex", -1))
      If Selected = -1 OrElse Selected >= ListBox1.Items.Count Then Selected = 0
      ' Guarded because setting SelectedIndex 0 on an empty list throws.
      If ListBox1.Items.Count > 0 Then
        ListBox1.SelectedIndex = Selected
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
    Try
      Call Run()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Reads the selected row's settings, branches on URL arguments, otherwise resolves the program,
  ''' queries NCDATA, writes the CSV and starts the program or batch file; any exception is shown
  ''' and leaves the dialog open.
  ''' </summary>
  Private Sub Run()
    Try
      If ListBox1.SelectedIndex = -1 Then
        Exit Sub
      End If
      ' Code page defaults to 1252 and is used for reading both templates and writing both
      ' outputs.
      Dim Enc As Encoding = Encoding.GetEncoding(StA.Value("CsvEn", 1252))
      ' shared Vorlage
      Dim BatTpl As String = CStr(StA.Value("BatTpl", ""))
      Dim CsvTpl As String = CStr(StA.Value("CsvTpl", ""))
      Dim Prg As String = CType(ListBox1.SelectedItem, DataRowView).Row("Prg").ToString
      Dim Args As String = CType(ListBox1.SelectedItem, DataRowView).Row("Args").ToString
      ' A null WinStyle becomes 0, which is ProcessWindowStyle.Normal.
      Dim WinStyle As ProcessWindowStyle = CType(MelneNor.Common.NZ(CType(ListBox1.SelectedItem, DataRowView).Row("WinStyle"), 0), ProcessWindowStyle)
      ' Batch and CSV outputs have fixed file names inside the directories stored on the selected
      ' row.
      Dim Bat As String = EvteVik.EvteVik.PathCombine(CType(ListBox1.SelectedItem, DataRowView).Row("BatDir").ToString, "CamGuixt.bat")
      Dim Csv As String = EvteVik.EvteVik.PathCombine(CType(ListBox1.SelectedItem, DataRowView).Row("CsvDir").ToString, "CamGuixt.csv")
      Dim UseGuiXt As Boolean = False
      ' URL branch: no CSV is written. The URL is passed as arguments to Prg only when Prg is set
      ' and exists after placeholder expansion; otherwise the URL itself is opened through the
      ' shell.
      If Args.StartsWith("http://", StringComparison.CurrentCulture) Or Args.StartsWith("https://", StringComparison.CurrentCulture) Then
        ' Shellauführen
        If Prg.Length > 0 Then
          Prg = EvteVik.EvteVik.PathReplacePlaceholder(Prg)
          ' If not exists use the file in the registry
          UseGuiXt = File.Exists(Prg)
        End If
        If UseGuiXt Then
          ShellNew(Prg, Args, WinStyle)
        Else
          ' Prg leer -> shellexecute
          ' oder exe nicht gefunden -> shellexecute
          ShellExecute(Args, WinStyle)
        End If
        Exit Sub
      End If
      If Prg.Length > 0 Then UseGuiXt = True ' reg only
      ' http://www.msfn.org/board/topic/143039-script-to-determine-install-path-for-sap-gui/
      If Prg.Length = 0 Then Prg = GetRegKeyGetValue(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", "saplgpad.exe")
      If Prg.Length = 0 Then Prg = GetRegKeyGetValue(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", "saplgpad.exe")
      If Prg.Length = 0 Then Prg = GetRegKeyGetValue(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", "saplogon.exe")
      If Prg.Length = 0 Then Prg = GetRegKeyGetValue(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", "saplogon.exe")
      If Prg.Length = 0 Then Prg = "$(PfX86Path)\SAP\FrontEnd\SAPgui\guixt.exe"
      Prg = EvteVik.EvteVik.PathReplacePlaceholder(Prg)
      ' From here UseGuiXt depends only on whether the resolved program exists; when false the
      ' batch-template route is used.
      UseGuiXt = File.Exists(Prg)
      ' Batch paths are expanded only when the batch route will actually be taken.
      If BatTpl.Length > 0 AndAlso UseGuiXt = False Then
        BatTpl = EvteVik.EvteVik.PathReplacePlaceholder(BatTpl)
        Bat = EvteVik.EvteVik.PathReplacePlaceholder(Bat)
      End If
      CsvTpl = EvteVik.EvteVik.PathReplacePlaceholder(CsvTpl)
      Csv = EvteVik.EvteVik.PathReplacePlaceholder(Csv)
      Dim strBatTxt As String = ""
      ' Reading the batch template first means a missing template aborts before any output file is
      ' touched.
      If BatTpl.Length > 0 AndAlso UseGuiXt = False Then
        ' Load BatTxt
        strBatTxt = File.ReadAllText(BatTpl, Enc)
        If File.Exists(Bat) Then
          EvteVik.EvteVik.FileDelete(Bat, False)
        End If
      End If
      ' Load CsvTxt
      Dim strCsvTxt As String
      ' The CSV template is required; a missing or empty path throws here and the outer handler
      ' reports it.
      strCsvTxt = File.ReadAllText(CsvTpl, Enc)
      If File.Exists(Csv) Then
        EvteVik.EvteVik.FileDelete(Csv, False)
      End If
      Dim strDcCnn As String = CStr(StACam.Value("DcCnn", ""))
      Dim Dc As New BrariTroCls(strDcCnn)
      Dc.Init()
      ' Create Connection
      Dim Cn As DbConnection = Dc.Pf.CreateConnection
      Cn.ConnectionString = Dc.CnnStr
      Dim sSql As String = ""
      Dim Cmd As DbCommand = Nothing
      Dim dt As New DataTable("NCDATA")
      ' Finally disposes command and connection even when the query fails; the exception still
      ' reaches the outer handler.
      Try
        If Cn.State = ConnectionState.Closed Then
          Cn.Open()
        End If
        ' Add Parameter and build sSql
        Dim lstParamNames As New List(Of String)
        Dim Idx As Integer = 0 ' GetName for Parameter
        Dim sParamName As String = ""
        Cmd = Cn.CreateCommand
        ' One parameter per file name, e.g. two names give @Filename1 and @Filename2, so names
        ' travel as values and never as SQL text.
        For Each sFilename As String In _lstFilenames
          Idx += 1
          sParamName = "@Filename" & Idx.ToString
          lstParamNames.Add(sParamName)
          Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, sParamName, DbType.String, 225, sFilename))
        Next
        ' Build sSql
        If lstParamNames.Count > 0 Then
          sSql = "SELECT * FROM NCDATA WHERE FILENAME IN (" & String.Join(", ", lstParamNames.ToArray) & ")"
          Cmd.CommandText = sSql
          clsDbPf.CommandFix(Cmd)
          ' Load takes the column types from the reader, and the Double check below depends on
          ' them.
          dt.Load(Cmd.ExecuteReader)
          dt.AcceptChanges()
        End If
      Finally
        If Cmd IsNot Nothing Then Cmd.Dispose()
        If Cn IsNot Nothing Then Cn.Dispose()
      End Try
      ' ListOfItemReplace
      Dim lstIr As New List(Of clsItemReplace)
      ' Lazily captures the text between "$(" and the next ")", e.g. "$(A);$(B)" yields "A" and
      ' "B"; repeated placeholders each get their own item.
      Dim pattern As String = "(?<=\$\()(.*?)(?=\))" ' In BEIDEN FÄLLEN: e.g. "$(Bemerkung)", reicht: "Bemerkung" ?<= = nicht einschließen, ?= = nicht einschließen
      ' find all matches
      Dim matches As MatchCollection = System.Text.RegularExpressions.Regex.Matches(strCsvTxt, pattern)
      ' for each matche create clsItemReplace
      For Each m As Match In matches
        lstIr.Add(New clsItemReplace(m.Value))
      Next
      Dim sb As New StringBuilder
      Dim strReplace As String = ""
      ' Each row gets a fresh copy of the whole template, so the output holds one filled template
      ' per row.
      For Each dr As DataRow In dt.Rows
        Dim strReplaced As String = strCsvTxt
        ' Replace all
        For Each cIr As clsItemReplace In lstIr
          If dr.Table.Columns.Contains(cIr.Field) Then
            strReplace = dr(cIr.Field).ToString.Trim
            ' Turning ";" into "," keeps data from adding semicolons to the output.
            strReplace = strReplace.Replace(";", ",")
            ' Double values switch decimal commas to dots, e.g. "1,5" becomes "1.5". The item is
            ' forced to Normal, and since items are shared that stays for all later rows.
            If dr.Table.Columns(cIr.Field).DataType Is GetType(Double) Then
              strReplace = strReplace.Replace(",", ".")
              cIr.ReplaceType = enumReplaceType.Normal
            End If
            ' Picks one line: LF becomes CR, runs of CR collapse, so "A" CR LF CR LF "B" splits to
            ' ["A","B"] and AryIndex 1 gives "B". The line is cut to StrFromLineLength when that
            ' is above 0; an out-of-range index gives "".
            If cIr.ReplaceType = enumReplaceType.StrFromLine Then
              strReplace = strReplace.Replace(vbLf, vbCr)
              Do While strReplace.IndexOf(vbCr & vbCr) > -1
                strReplace = strReplace.Replace(vbCr & vbCr, vbCr)
              Loop
              Dim ary() As String = strReplace.Split(CChar(vbCr))
              If ary.Length > cIr.AryIndex Then
                strReplace = ary(cIr.AryIndex)
                If cIr.StrFromLineLength > 0 And strReplace.Length > cIr.StrFromLineLength Then
                  strReplace = strReplace.Substring(0, cIr.StrFromLineLength)
                End If
              Else
                strReplace = ""
              End If
              strReplaced = strReplaced.Replace(cIr.Find, strReplace)
            ElseIf cIr.ReplaceType = enumReplaceType.StrToLine Then
              ' Splits on the first character of the separator, e.g. "10x20" with "x" and index 0
              ' gives "10"; an out-of-range index gives "".
              Dim ary() As String = strReplace.Split(CChar(cIr.StrToLineSeparator))
              If ary.Length > cIr.AryIndex Then
                strReplace = ary(cIr.AryIndex)
              Else
                strReplace = ""
              End If
              strReplaced = strReplaced.Replace(cIr.Find, strReplace)
            Else
              strReplaced = strReplaced.Replace(cIr.Find, strReplace)
            End If
          Else
            ' Placeholders naming no column are removed from the output.
            strReplaced = strReplaced.Replace(cIr.Find, "")
          End If
        Next
        ' The test is on the template: without CRLF each row gets a line break appended, otherwise
        ' the template's own line endings separate rows.
        If strCsvTxt.IndexOf(vbCrLf) = -1 Then
          ' ohne vbCrLf append(line)
          sb.AppendLine(strReplaced)
        Else
          sb.Append(strReplaced)
        End If
      Next
      ' Write all to Outputfile
      EvteVik.EvteVik.FileDirectoryCreate(Csv)
      If File.Exists(Csv) Then
        EvteVik.EvteVik.FileDelete(Csv, False)
      End If
      File.WriteAllText(Csv, sb.ToString, Enc)
      ' Direct route: every "$(CSV)" in Args, matched ignoring case, becomes the CSV path.
      If UseGuiXt Then
        Args = MelneNor.Text.Vb6Replace(Args, "$(CSV)", Csv, 1, -1, StringComparison.CurrentCultureIgnoreCase)
        ShellNew(Prg, Args, WinStyle)
      Else
        ' Batch route: "$(EXE)" and "$(CSV)" in the template are filled, then the batch file is
        ' started without arguments.
        If BatTpl.Length > 0 Then
          Dim ostrBatText As String = strBatTxt
          ostrBatText = MelneNor.Text.Vb6Replace(ostrBatText, "$(EXE)", Prg, 1, -1, StringComparison.CurrentCultureIgnoreCase)
          ostrBatText = MelneNor.Text.Vb6Replace(ostrBatText, "$(CSV)", Csv, 1, -1, StringComparison.CurrentCultureIgnoreCase)
          EvteVik.EvteVik.FileDirectoryCreate(Bat)
          File.WriteAllText(Bat, ostrBatText, Enc)
          ShellNew(Bat, "", WinStyle)
        End If
      End If
      DialogResult = System.Windows.Forms.DialogResult.OK
      Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Run closes the form on success, so a single command runs without the user having to choose.
  ''' </summary>
  Private Sub dlgCmd_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ' Wenn nur ein Eintrag vorhanden ist, diesen gleich ausführen, Form nicht anzeigen 
    Try
      If ListBox1.Items.Count = 1 AndAlso ListBox1.SelectedIndex = 0 Then
        Run()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Opens the hive in the given view and the subkey named by name read-only, returning value key,
  ''' or "" when the subkey or value is missing; both keys are closed.
  ''' </summary>
  Private Function GetRegKeyGetValue(ByVal hKey As Microsoft.Win32.RegistryHive, view As Microsoft.Win32.RegistryView, ByVal name As String, ByVal key As String) As String
    Dim strResult As String = ""
    ' http://www.dotnet-lexikon.de/Namespace/Microsoft.Win32/Class/RegistryKey/Method/OpenBaseKey.1469.aspx
    Dim BaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(hKey, view)
    If BaseKey IsNot Nothing Then
      Dim SubKey As Microsoft.Win32.RegistryKey = BaseKey.OpenSubKey(name, False)
      If SubKey IsNot Nothing Then
        strResult = CStr(SubKey.GetValue(key, ""))
        SubKey.Close()
      End If
      BaseKey.Close()
    End If
    Return strResult
  End Function
  ''' <summary>Funktion to startup a File with Arguments</summary>
  ''' <param name="FileName">Filename of the Program (EXE or BAT)</param>
  ''' <param name="Arguments">Arguments Parameter</param>
  ''' <param name="WindowStyle">Startup Window</param>
  ''' <returns>Process.Start/ProcessStartInfo die PID</returns>
  Public Function ShellNew(ByVal FileName As String, ByVal Arguments As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
    Try
      Dim psi As New Diagnostics.ProcessStartInfo
      With psi
        .FileName = FileName
        If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then
          .Arguments = Arguments
        End If
        .WindowStyle = WindowStyle
        .UseShellExecute = False
      End With
      Dim prc As Process = Process.Start(psi)
      If prc IsNot Nothing Then Return prc.Id
      Return 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
      Return -1
    End Try
  End Function
  ''' <summary>
  ''' Wrapper around Process.Start to handle errors
  ''' </summary>
  ''' <param name="FileName">File to execute, can be an executable program or a document like a Word or HTML file</param>
  ''' <param name="WindowStyle">How to display the Program</param>
  ''' <returns>Process.Start/ProcessStartInfo die PID</returns>
  Public Function ShellExecute(ByVal FileName As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
    ' http://www.cyberforum.ru/vb-net/thread1325599.html
    Try
      ' UseShellExecute True lets a URL or document open with its associated handler.
      Dim prc As Process =
      Process.Start(New ProcessStartInfo With {
          .FileName = FileName,
          .WindowStyle = WindowStyle,
          .UseShellExecute = True
        })
      If prc IsNot Nothing Then Return prc.Id
      Return 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
      Return -1
    End Try
  End Function
  ''' <summary>
  ''' Expects _Filename already set. A name ending in "CamInfo.xml" (any case) expands to the
  ''' Filename column of that file's NCDATA table, with nulls as ""; any other name becomes the
  ''' single entry.
  ''' </summary>
  Public Function GetLstFilenames() As List(Of String)
    Dim lst As New List(Of String)
    If _Filename.EndsWith("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) Then
      Dim dt As DataTable = clsMain.GetDsCamInfo(_Filename).Tables("NCDATA")
      For Each dr As DataRow In dt.Rows
        lst.Add(CStr(MelneNor.Common.NZ(dr("Filename"), "")))
      Next
    Else
      lst.Add(_Filename)
    End If
    Return lst
  End Function
End Class
