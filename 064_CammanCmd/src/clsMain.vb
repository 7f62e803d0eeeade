' Runs a batch of database commands read from CamCmd.txt in the temp directory and reports each
' outcome as key=value lines in CamResult.txt, plus CamResult.xml for the XML query. Main picks a
' settings file, deletes old result files, and parses the command file into blocks. It then loads
' settings and opens one connection, which every block shares, and passes each block to a handler
' chosen by its "cmd" value. Handlers append their own lines and return True or False, which Main
' writes as result=1 or result=0 under a [id] header. All state lives in shared fields, so the
' result paths and connection key that Main sets are what the handlers use.
Imports System.IO
Imports CammanCmdIface
Imports Microsoft.Win32


''' <summary>
''' Every member that does work is Shared, so all instances, including ones called through a
''' remoting proxy because of MarshalByRefObject, share the same result paths, settings and registry
''' values; Execute only forwards into Main.
''' </summary>
<Serializable()> _
Public Class clsMain
    Inherits MarshalByRefObject
    Implements CommanCmdIface

#Region " Klassendeklarationen "

    ''' <summary>
    ''' Subkey path opened read-only under HKEY_CURRENT_USER by GetPepsCamStatus.
    ''' </summary>
    Private Const _RegSecKeyCamman As String = "Software\Lanvono\Camman"

    ''' <summary>
    ''' Full path of CamResult.txt, set near the start of each Main run; handlers append to it and
    ''' depend on Main having set it first.
    ''' </summary>
    Private Shared _txtResult As String = ""
    ''' <summary>
    ''' Full path of CamResult.xml; only XmlDbSelect writes it, and Main deletes any earlier copy
    ''' before running the blocks.
    ''' </summary>
    Private Shared _xmlResult As String = ""
    ''' <summary>
    ''' Code page 1252 is used both to read CamCmd.txt and to write CamResult.txt, so whatever
    ''' writes the command file and reads the results must use the same encoding.
    ''' </summary>
    Private Shared _encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    ''' <summary>DBCnn</summary>
    Private Shared _DataCnnKey As String = ""

    Private Shared _Password As String = "<password>"

    ''' <summary>
    ''' Copied from registry values by GetPepsCamStatus; because these fields are shared and
    ''' assigned only there, they keep earlier values when the registry key is absent.
    ''' </summary>
    Private Shared _Active As Integer = 0
    Private Shared _EXE As String = ""
    Private Shared _PATH As String = ""
    Private Shared _DataSource As String = ""
    Private Shared _DataProvider As String = ""
    Private Shared _CnnStrBase As String = ""

#End Region

#Region " Ctor "

    ''' <summary>
    ''' Holds no per-instance state; a parameterless constructor lets hosts create the object before
    ''' calling Execute.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region " new Public "

    ''' <summary>
    ''' Interface entry point; hosted calls and command-line starts therefore follow the same path
    ''' through Main, with the same arguments.
    ''' </summary>
    Public Sub Execute(args() As String) Implements CammanCmdIface.CommanCmdIface.Execute
        clsMain.Main(args)
    End Sub

    ''' <summary>
    ''' args(0) is optional and only chooses the settings file; the commands always come from
    ''' CamCmd.txt in the temp directory.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main(ByVal args As String())
        Try


            Dim settingsFile As String = EvteVik.EvteVik.AllUserSettingsFileCam()

            ' The default is replaced only when args(0) is an existing directory that contains
            ' Camman.xml: for args(0) = "C:\Job", "C:\Job\Camman.xml" is used if it exists;
            ' otherwise the default is kept without any message.
            If args.Length > 0 Then
                If System.IO.Directory.Exists(args(0)) Then
                    Dim settingsFilePath As String = EvteVik.EvteVik.PathCombine(args(0), "Camman.xml")
                    If System.IO.File.Exists(settingsFilePath) Then
                        settingsFile = settingsFilePath
                    End If
                End If
            End If

            ' Old results are deleted first, because everything after this only appends, and a
            ' caller must not mistake the previous run's output for this run's.
            _txtResult = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir(), "CamResult.txt")
            If System.IO.File.Exists(_txtResult) Then
                System.IO.File.Delete(_txtResult)
            End If

            _xmlResult = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir(), "CamResult.xml")
            If System.IO.File.Exists(_xmlResult) Then
                System.IO.File.Delete(_xmlResult)
            End If

            Dim camcmdFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir(), "CamCmd.txt")
            ' A missing command file produces a single err= line and no result= lines; Exit Try
            ' skips the rest, so no connection is opened.
            If Not System.IO.File.Exists(camcmdFilename) Then
                System.IO.File.AppendAllText(_txtResult, String.Format("err=CamCmd.txt ({0}) is missing!", camcmdFilename) & ControlChars.CrLf, _encoding)
                Exit Try
            End If

            Dim camcmdList As List(Of String) = System.IO.File.ReadAllLines(camcmdFilename, _encoding).ToList()

            Dim camCmd As New Dictionary(Of String, Dictionary(Of String, String))
            Dim camCmdKeyValuePairSeparator() As Char = New Char() {"="c}
            Dim camCmdKey As String = ""
            Dim camCmdKeyValuePair() As String

            Dim camCmdKeyValue As Dictionary(Of String, String)

            ' Parsing: a line whose trimmed text starts with "cmd" and has "=" after its first
            ' character opens a new block, and later key=value lines go into the current block.
            ' Lines starting with ";", blank lines and lines before the first cmd line are
            ' dropped. The limit of 2 in Split keeps later "=" in the value, so "where=a=b" gives
            ' key "where" and value "a=b". Keys are case-sensitive, so handlers find only
            ' lowercase "cmd", "id", "filename", "machine" and "cwd".
            For Each camCmdLine As String In camcmdList
                If camCmdLine.Trim().StartsWith("cmd") AndAlso camCmdLine.IndexOf("=") > 0 Then
                    camCmdKeyValue = New Dictionary(Of String, String)
                    camCmdKeyValuePair = camCmdLine.Split(camCmdKeyValuePairSeparator, 2)
                    ' A key repeated inside one block makes Dictionary.Add throw; the outer Catch
                    ' logs it, and no block runs.
                    camCmdKeyValue.Add(camCmdKeyValuePair(0), camCmdKeyValuePair(1))
                    ' A fresh GUID keys each block, so two blocks with the same id are still kept
                    ' apart.
                    camCmdKey = System.Guid.NewGuid().ToString()
                    camCmd.Add(camCmdKey, camCmdKeyValue)
                ElseIf Not camCmdLine.Trim().StartsWith(";") AndAlso camCmdLine.Trim().Length > 0 _
                    AndAlso camCmdLine.IndexOf("=") > 0 AndAlso camCmdKey.Length > 0 Then

                    camCmdKeyValuePair = camCmdLine.Split(camCmdKeyValuePairSeparator, 2)
                    camCmd(camCmdKey).Add(camCmdKeyValuePair(0), camCmdKeyValuePair(1))
                End If

            Next

            ' Covers a file with no "cmd=" line at all; as with a missing file, only an err= line
            ' is written.
            If camCmd.Count = 0 Then
                System.IO.File.AppendAllText(_txtResult, String.Format("err=CamCmd.txt ({0}) missing cmd!", camcmdFilename) & ControlChars.CrLf, _encoding)
                Exit Try
            End If

            ' Registry values are read before the settings file; GetPepsCamStatus reports its own
            ' errors with a message box and does not stop the run.
            GetPepsCamStatus()
            'Camman.xml, AllUserSettings.xml
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(settingsFile)

            ' PepsCountry falls back to "049" when the setting is absent. An empty
            ' MultiProgramCallValuesField turns off the filename redirection in
            ' DbSelectFilenameMultiProgramCall.
            clsGlobal.Country = clsGlobal.StACam.Prop("PepsCountry", "049")
            clsGlobal.MultiProgramCallValuesField = clsGlobal.StACam.Prop("MultiProgramCallValuesField", "")

            'DataCnn
            Dim _DataCnn As New BrariTro.BrariTroCls(clsGlobal.StACam.Prop("DcCnn", ""))
            ' Init is called before the key, the factory and the connection string are read from
            ' the object.
            _DataCnn.Init()
            _DataCnnKey = _DataCnn.DataCnnKey

            ' One connection serves every block. The inner Finally closes it even when an
            ' exception leaves the loop, for example when a block lacks an "id" or "cmd" key; that
            ' lookup is outside the handlers' own Try, so the remaining blocks are skipped and the
            ' outer Catch logs the error.
            Dim dbCnn As IDbConnection = _DataCnn.Pf.CreateConnection()
            dbCnn.ConnectionString = _DataCnn.CnnStr
            dbCnn.Open()
            Try

                For Each camCmdItem As KeyValuePair(Of String, Dictionary(Of String, String)) In camCmd

                    ' Each block yields "[id]", "cmd=…", "id=…", then the handler's lines, then
                    ' "result=1" or "result=0" and an empty line. Handlers catch their own errors,
                    ' so one failing block does not stop the blocks after it.
                    File.AppendAllText(_txtResult, String.Format("[{0}]", camCmdItem.Value("id")) & ControlChars.CrLf, _encoding)
                    File.AppendAllText(_txtResult, String.Format("cmd={0}", camCmdItem.Value("cmd")) & ControlChars.CrLf, _encoding)
                    File.AppendAllText(_txtResult, String.Format("id={0}", camCmdItem.Value("id")) & ControlChars.CrLf, _encoding)

                    ' The comparison is case-sensitive: "Select" falls through to the unknown_cmd
                    ' branch.
                    Select Case camCmdItem.Value("cmd")

                        Case "select"
                            If DbSelect(dbCnn, camCmdItem.Value) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & vbCrLf & vbCrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & vbCrLf & vbCrLf, _encoding)
                            End If

                        Case "insert"
                            If DbInsert(dbCnn, camCmdItem.Value) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            End If

                        Case "update"
                            If DbUpdate(dbCnn, camCmdItem.Value) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & vbCrLf & vbCrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & vbCrLf & vbCrLf, _encoding)
                            End If

                        Case "select_machine"
                            If DbSelectMachine(dbCnn, camCmdItem.Value) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            End If

                        Case "select_machines"
                            If DbSelectMachines(dbCnn) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            End If

                        Case "captions"
                            If DbCaptions() Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & ControlChars.CrLf & ControlChars.CrLf, _encoding)
                            End If

                        Case "xmlselect"
                            If XmlDbSelect(dbCnn, camCmdItem.Value) Then
                                File.AppendAllText(_txtResult, String.Format("result={0}", "1") & vbCrLf & vbCrLf, _encoding)
                            Else
                                File.AppendAllText(_txtResult, String.Format("result={0}", "0") & vbCrLf & vbCrLf, _encoding)
                            End If

                        ' An unknown command gets an err line and result=0, and the loop goes on
                        ' to the next block.
                        Case Else
                            File.AppendAllText(_txtResult, String.Format("err={0}", "unknown_cmd") & ControlChars.CrLf, _encoding)
                            File.AppendAllText(_txtResult, String.Format("result={0}", "0") & vbCrLf & vbCrLf, _encoding)

                    End Select

                Next
            Finally
                dbCnn.Close()
            End Try


        Catch ex As Exception
            ' The error is first appended to the result file. If that write also fails, for
            ' example because the failure came before the result path was set, a system-modal
            ' message box shows both messages.
            Try
                File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Catch exW As Exception
                MsgBox(exW.Message & ControlChars.CrLf & ControlChars.CrLf & ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
            End Try
            Exit Try
        End Try

    End Sub

    ''' <summary>
    ''' Opens the 32-bit registry view, so the same registry location is read whether the process
    ''' runs as 32-bit or 64-bit. A missing subkey leaves every field unchanged, and any exception
    ''' is shown in a message box, not raised.
    ''' </summary>
    Private Shared Sub GetPepsCamStatus()

        Try
            Dim rKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32)
            If (rKey Is Nothing) Then Exit Try
            Dim rSubKey As RegistryKey = rKey.OpenSubKey(_RegSecKeyCamman, False)
            If (rSubKey IsNot Nothing) Then

                _Active = Val(rSubKey.GetValue("Active"))
                _EXE = CStr(rSubKey.GetValue("EXE"))
                _PATH = CStr(rSubKey.GetValue("PATH"))
                _DataSource = CStr(rSubKey.GetValue("DataSource"))
                _DataProvider = CStr(rSubKey.GetValue("DataProvider"))
                _CnnStrBase = CStr(rSubKey.GetValue("CnnStr"))

                rSubKey.Close()
            End If
            rKey.Close()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Exit Try
        End Try

    End Sub

#End Region

#Region " new Private "

    ''' <summary>
    ''' Reports one NCDATA record. The requested filename may first be redirected by
    ''' DbSelectFilenameMultiProgramCall, and the handler then writes a count line. For a match it
    ''' writes VdmFilename (the name as requested), every NCDATA column of the first matching row,
    ''' and DirJob and DirNc worked out by CamData from that row and the configured country. The
    ''' result is False only when an exception is caught.
    ''' </summary>
    Private Shared Function DbSelect(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As Boolean

        Try
            Dim _PJob As New JalleLia.DsNcData()

            Dim filename As String = dicItem("filename")
            Dim filenameNcData As String = filename

            'neu ab 25.08.2014 
            'MultiProgram falls es die DirectoryType vorschreibt 
            Dim filenameMultiProgramCall As String = DbSelectFilenameMultiProgramCall(dbCnn, dicItem)
            ' Example: the block asks for "P100" and the lookup returns "JOB7"; every later query
            ' uses JOB7, but VdmFilename still reports P100.
            If (filenameMultiProgramCall.Length > 0) Then filenameNcData = filenameMultiProgramCall

            'Directories
            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmd.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameNcData))

            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim c As Integer = dbCmd.ExecuteScalar()
            File.AppendAllText(_txtResult, String.Format("count={0}", c) & ControlChars.CrLf, _encoding)

            ' Zero matches still counts as success; callers tell "not found" apart by the count=0
            ' line before result=1.
            If c = 0 Then
                Return True
            Else
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "VdmFilename", filename) & ControlChars.CrLf, _encoding)

                'Main
                Dim dbCmdM As IDbCommand = dbCnn.CreateCommand()
                dbCmdM.Connection = dbCnn
                dbCmdM.CommandText = "SELECT MACHINE FROM NCDATA WHERE FILENAME=@FILENAME"
                dbCmdM.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameNcData))

                BrariTro.clsDbPf.CommandFix(dbCmdM)
                Dim machine As String = dbCmdM.ExecuteScalar()

                'Main
                Dim dbCmdMain As IDbCommand = dbCnn.CreateCommand()
                dbCmdMain.Connection = dbCnn
                dbCmdMain.CommandText = "SELECT * FROM MACHINE WHERE MACHINE=@MACHINE"
                dbCmdMain.Parameters.Add(DbCreateParameter(dbCmdMain, "@MACHINE", machine))

                BrariTro.clsDbPf.CommandFix(dbCmdMain)
                ' Loads the row of the machine assigned to the NCDATA record into the Machine
                ' table. FillMachineLocal then receives the key saved in Main, and AcceptChanges
                ' marks the loaded rows unchanged.
                With _PJob.Tables("Machine")
                    .Load(dbCmdMain.ExecuteReader)
                    .AcceptChanges()
                End With
                _PJob.FillMachineLocal(clsMain._DataCnnKey)
                _PJob.Tables("Machine").AcceptChanges()

                Dim dbCmdNcdata As IDbCommand = dbCnn.CreateCommand()
                dbCmdNcdata.Connection = dbCnn
                dbCmdNcdata.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
                dbCmdNcdata.Parameters.Add(DbCreateParameter(dbCmdNcdata, "@FILENAME", filenameNcData))

                BrariTro.clsDbPf.CommandFix(dbCmdNcdata)
                With _PJob.Tables("NCDATA")
                    .Load(dbCmdNcdata.ExecuteReader)
                    .AcceptChanges()
                End With
                ' Only the first matching row is written. GetDbVal turns database nulls into empty
                ' values and writes doubles with a dot.
                For Each dc As DataColumn In _PJob.Tables("NCDATA").Columns
                    File.AppendAllText(_txtResult, String.Format("{0}={1}", dc.ColumnName, GetDbVal(dc, _PJob.Tables("NCDATA").Rows(0)(dc.ColumnName))) & ControlChars.CrLf, _encoding)
                Next

                Dim nc As New JalleLia.CamData(clsGlobal.Country, _PJob.Tables("NCDATA").Rows(0))
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "DirJob", nc.DirJob) & ControlChars.CrLf, _encoding)
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "DirNc", nc.DirNc) & ControlChars.CrLf, _encoding)


                Return True
            End If


        Catch ex As Exception
            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns either an empty string, meaning "keep the requested filename", or the FILENAME of
    ''' another NCDATA row. That row must list the requested name in the configured field, and its
    ''' own FILENAME must appear as a whole path segment of the block's "cwd". There is no Try here,
    ''' so database errors surface in the calling handler's Catch.
    ''' </summary>
    Private Shared Function DbSelectFilenameMultiProgramCall(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As String

        Dim filename As String = dicItem("filename")
        Dim filenameNcDataNew As String = String.Empty

        ' An empty setting turns the feature off entirely.
        If clsGlobal.MultiProgramCallValuesField.Length = 0 _
            Then Return filenameNcDataNew

        'Feldname wird in das SQL eingesetzt, daher nur einfache Bezeichner zulassen
        If Not System.Text.RegularExpressions.Regex.IsMatch(clsGlobal.MultiProgramCallValuesField, "^\w+$") _
            Then Return filenameNcDataNew

        'MultiProgram nur ausführen, falls die CWD so aufgebaut ist, dass sie auch Multiprogram ermöglicht
        If Not dicItem.ContainsKey("cwd") _
            Then Return filenameNcDataNew

        Dim cwd As String = dicItem("cwd")
        If cwd.Length = 0 _
            Then Return filenameNcDataNew

        ' The trailing backslash lets the last folder match too: "D:\NC\JOB7" becomes
        ' "D:\NC\JOB7\", which contains "\JOB7\".
        If Not cwd.EndsWith("\") Then cwd &= "\"

        'check ob DirectoryType überhaupt MultipeProgramCall vorschreibt
        Dim DirectoryTypeAttrib As Integer = 0
        Dim dbCmdM As IDbCommand = Nothing

        Dim machine As String = String.Empty
        Dim count As Integer = 0

        dbCmdM = dbCnn.CreateCommand()
        dbCmdM.Connection = dbCnn
        dbCmdM.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, "@FILENAME", filename))

        BrariTro.clsDbPf.CommandFix(dbCmdM)
        count = dbCmdM.ExecuteScalar()
        ' When the requested filename exists, its machine's DirectoryType decides. If bit 1 or bit
        ' 2 is set (for example 1, 2 or 3) and cwd already contains "\filename\", there is no
        ' redirection. If neither bit is set (for example 4), there is also none. Only a set bit
        ' with a cwd lacking the name, or a filename missing from NCDATA, goes on to the search
        ' below.
        If (count > 0) Then

            dbCmdM = dbCnn.CreateCommand()
            dbCmdM.Connection = dbCnn
            dbCmdM.CommandText = "SELECT MACHINE FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, "@FILENAME", filename))

            BrariTro.clsDbPf.CommandFix(dbCmdM)
            machine = dbCmdM.ExecuteScalar()

            dbCmdM = dbCnn.CreateCommand()
            dbCmdM.Connection = dbCnn
            dbCmdM.CommandText = "SELECT DirectoryType FROM MACHINE WHERE MACHINE=@MACHINE"
            dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, "@MACHINE", machine))

            BrariTro.clsDbPf.CommandFix(dbCmdM)
            DirectoryTypeAttrib = dbCmdM.ExecuteScalar()
            If ((DirectoryTypeAttrib And 1) = 1 Or (DirectoryTypeAttrib And 2) = 2) Then
                'NcDirectory with/wthout subdirs
                If cwd.IndexOf("\" & filename & "\", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    Return filenameNcDataNew
                End If
            Else
                'non nc directory
                Return filenameNcDataNew
            End If
        End If

        dbCmdM = dbCnn.CreateCommand()
        dbCmdM.Connection = dbCnn
        ' The four LIKE patterns find the name as the whole field value, or as the first, last or
        ' middle entry of a semicolon-separated list; for P100, "P100", "P100;X", "A;P100" and
        ' "A;P100;B" all match. The count avoids loading rows when nothing matches.
        dbCmdM.CommandText = String.Format("SELECT COUNT(*) FROM NCDATA WHERE {0} LIKE @{0}_1 OR {0} LIKE @{0}_2 OR {0} LIKE @{0}_3 OR {0} LIKE @{0}_4", clsGlobal.MultiProgramCallValuesField)

        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_1", clsGlobal.MultiProgramCallValuesField), String.Format("{0}", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_2", clsGlobal.MultiProgramCallValuesField), String.Format("{0};%", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_3", clsGlobal.MultiProgramCallValuesField), String.Format("%;{0}", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_4", clsGlobal.MultiProgramCallValuesField), String.Format("%;{0};%", filename)))

        BrariTro.clsDbPf.CommandFix(dbCmdM)
        count = dbCmdM.ExecuteScalar()
        If (count = 0) Then Return filenameNcDataNew

        dbCmdM = dbCnn.CreateCommand()
        dbCmdM.Connection = dbCnn
        dbCmdM.CommandText = String.Format("SELECT Filename FROM NCDATA WHERE {0} LIKE @{0}_1 OR {0} LIKE @{0}_2 OR {0} LIKE @{0}_3 OR {0} LIKE @{0}_4", clsGlobal.MultiProgramCallValuesField)

        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_1", clsGlobal.MultiProgramCallValuesField), String.Format("{0}", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_2", clsGlobal.MultiProgramCallValuesField), String.Format("{0};%", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_3", clsGlobal.MultiProgramCallValuesField), String.Format("%;{0}", filename)))
        dbCmdM.Parameters.Add(DbCreateParameter(dbCmdM, String.Format("@{0}_4", clsGlobal.MultiProgramCallValuesField), String.Format("%;{0};%", filename)))

        BrariTro.clsDbPf.CommandFix(dbCmdM)
        Dim dtL As New DataTable("NCDATA")
        With dtL
            .Load(dbCmdM.ExecuteReader)
            .AcceptChanges()
        End With

        ' The first row in reader order whose FILENAME appears as "\name\" in cwd wins, ignoring
        ' case. With cwd "D:\NC\job7\OP1\" and candidates JOB5 and JOB7, JOB7 is returned; if none
        ' matches, the result stays empty.
        For Each dr As DataRow In dtL.Rows
            Dim filenameNcData As String = dr.Item(0).ToString
            If cwd.IndexOf("\" & filenameNcData & "\", StringComparison.CurrentCultureIgnoreCase) > -1 _
                Then filenameNcDataNew = filenameNcData : Exit For
        Next

        Return filenameNcDataNew

    End Function

    ''' <summary>
    ''' Creates a record for the block's filename and machine, then writes any other block keys that
    ''' name NCDATA columns, then reports the stored record the same way DbSelect does. Which tables
    ''' get the insert depends on whether the DATA table can be queried.
    ''' </summary>
    Private Shared Function DbInsert(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As Boolean

        Try
            Dim filenameDb As String = ""

            ' A block without a "machine" key throws here and is reported as err with result=0;
            ' the Length check catches only an empty value.
            Dim filename As String = dicItem("filename")
            Dim machine As String = dicItem("machine")

            If machine.Length = 0 Then
                File.AppendAllText(_txtResult, "err=Machine is missing!" & ControlChars.CrLf, _encoding)
                Return False
            End If

            'Primary Key ?
            Dim isJobNumber As Boolean = False
            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM DATA"
            BrariTro.clsDbPf.CommandFix(dbCmd)
            ' This query only probes for the DATA table: any failure sets isJobNumber, and the
            ' record then goes directly into NCDATA.
            Try
                Dim count As Integer = dbCmd.ExecuteScalar()
            Catch ex As Exception
                isJobNumber = True
            End Try

            Dim primaryKeyDefaultValue As String = "?"
            ' Any "?" in the name asks for a generated key, seeded with each "?" replaced by "0".
            ' An all-"?" name such as "????" uses MaxNum mode with length 4, taken from "0000". A
            ' mixed name such as "P??" uses Standard mode with seed "P00". Both paths report
            ' basefilename (as requested) and filename (as stored).
            If filename.IndexOf(primaryKeyDefaultValue) > -1 Then
                Dim pgData As clsPGData = Nothing
                filenameDb = filename.Replace(primaryKeyDefaultValue, "0")
                If filename.Replace(primaryKeyDefaultValue, "").Length = 0 Then
                    pgData = New clsPGData(True, JalleLia.INcDataPk.enumPrimaryKeyMode.MaxNum, 0, CInt(filenameDb.LongCount()), 1, System.Windows.Forms.CharacterCasing.Normal)
                Else
                    pgData = New clsPGData(True, JalleLia.INcDataPk.enumPrimaryKeyMode.Standard, 0, 0, 1, System.Windows.Forms.CharacterCasing.Normal)
                End If
                filenameDb = JalleLia.NcDataPk.GetNewPrimaryKey(filenameDb, True, dbCnn, pgData, isJobNumber)
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "basefilename", filename) & ControlChars.CrLf, _encoding)
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "filename", filenameDb) & ControlChars.CrLf, _encoding)

            Else
                filenameDb = filename
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "basefilename", filename) & ControlChars.CrLf, _encoding)
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "filename", filenameDb) & ControlChars.CrLf, _encoding)
            End If

            'In Tabelle Data eintragen
            If isJobNumber Then
                'NcData
                Dim dbCmdNcInsert As IDbCommand = dbCnn.CreateCommand()
                dbCmdNcInsert.Connection = dbCnn
                dbCmdNcInsert.CommandText = "INSERT INTO NCDATA (FILENAME, PROGRAMNUMBER, MACHINE, DATATYPE, CREATEDATE) VALUES(@FILENAME, @PROGRAMNUMBER, @MACHINE, @DATATYPE, @CREATEDATE)"
                dbCmdNcInsert.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))
                dbCmdNcInsert.Parameters.Add(DbCreateParameter(dbCmd, "@PROGRAMNUMBER", filenameDb))
                dbCmdNcInsert.Parameters.Add(DbCreateParameter(dbCmd, "@MACHINE", machine))
                dbCmdNcInsert.Parameters.Add(DbCreateParameter(dbCmd, "@DATATYPE", 0))
                ' The escaped slashes keep "/" literal, so the stored text is always
                ' month/day/year with a 24-hour time, whatever date separator the current culture
                ' uses.
                dbCmdNcInsert.Parameters.Add(DbCreateParameter(dbCmd, "@CREATEDATE", Now.ToString("MM\/dd\/yyyy HH:mm:ss")))
                BrariTro.clsDbPf.CommandFix(dbCmdNcInsert)
                ' A failed insert is rolled back and rethrown; the outer Catch reports it as err
                ' with result=0.
                dbCmdNcInsert.Transaction = dbCnn.BeginTransaction()
                Try
                    dbCmdNcInsert.ExecuteNonQuery()
                    dbCmdNcInsert.Transaction.Commit()
                Catch ex As Exception
                    dbCmdNcInsert.Transaction.Rollback()
                    Throw ex
                End Try

            End If

            ' The DATA row and the three FILENAME-only rows share one transaction, so either all
            ' four are committed or none is.
            If Not isJobNumber Then
                '!!! Data wenn Schema nicht identisch zu PEPS, muss anderst gemacht werden !!!
                'Data
                Dim dbCmdData As IDbCommand = dbCnn.CreateCommand()
                dbCmdData.Connection = dbCnn
                dbCmdData.CommandText = "INSERT INTO DATA (FILENAME, PROGRAMNUMBER, MACHINE, DATATYPE, CREATEDATE) VALUES(@FILENAME, @PROGRAMNUMBER, @MACHINE, @DATATYPE, @CREATEDATE)"
                dbCmdData.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))
                dbCmdData.Parameters.Add(DbCreateParameter(dbCmd, "@PROGRAMNUMBER", filenameDb))
                dbCmdData.Parameters.Add(DbCreateParameter(dbCmd, "@MACHINE", machine))
                dbCmdData.Parameters.Add(DbCreateParameter(dbCmd, "@DATATYPE", 0))
                dbCmdData.Parameters.Add(DbCreateParameter(dbCmd, "@CREATEDATE", Now.ToString("MM\/dd\/yyyy HH:mm:ss")))
                BrariTro.clsDbPf.CommandFix(dbCmdData)

                Dim dbCmdXtnd As IDbCommand = dbCnn.CreateCommand()
                dbCmdXtnd.Connection = dbCnn
                dbCmdXtnd.CommandText = "INSERT INTO ELECTRODE (FILENAME) VALUES(@FILENAME)"
                dbCmdXtnd.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))
                BrariTro.clsDbPf.CommandFix(dbCmdXtnd)

                Dim dbCmdElectrode As IDbCommand = dbCnn.CreateCommand()
                dbCmdElectrode.Connection = dbCnn
                dbCmdElectrode.CommandText = "INSERT INTO EXTRA (FILENAME) VALUES(@FILENAME)"
                dbCmdElectrode.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))
                BrariTro.clsDbPf.CommandFix(dbCmdElectrode)

                Dim dbCmdNest As IDbCommand = dbCnn.CreateCommand()
                dbCmdNest.Connection = dbCnn
                dbCmdNest.CommandText = "INSERT INTO NEST (FILENAME) VALUES(@FILENAME)"
                dbCmdNest.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))
                BrariTro.clsDbPf.CommandFix(dbCmdNest)

                Dim dbTransaction As IDbTransaction = dbCnn.BeginTransaction()
                Try
                    dbCmdData.Transaction = dbTransaction
                    dbCmdXtnd.Transaction = dbTransaction
                    dbCmdElectrode.Transaction = dbTransaction
                    dbCmdNest.Transaction = dbTransaction

                    dbCmdData.ExecuteNonQuery()
                    dbCmdXtnd.ExecuteNonQuery()
                    dbCmdElectrode.ExecuteNonQuery()
                    dbCmdNest.ExecuteNonQuery()

                    dbTransaction.Commit()
                Catch ex As Exception
                    dbTransaction.Rollback()
                    Throw ex
                End Try

            End If

            'Update with other properties
            Dim dbCmdSelectNc As IDbCommand = dbCnn.CreateCommand()
            dbCmdSelectNc.Connection = dbCnn
            dbCmdSelectNc.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmdSelectNc.Parameters.Add(DbCreateParameter(dbCmdSelectNc, "@FILENAME", filenameDb))
            BrariTro.clsDbPf.CommandFix(dbCmdSelectNc)

            Dim dtNcData As New DataTable("NCDATA")
            dtNcData.Load(dbCmdSelectNc.ExecuteReader)
            dtNcData.AcceptChanges()

            Dim dbCmdUpdateNc As IDbCommand = dbCnn.CreateCommand()
            dbCmdUpdateNc.Connection = dbCnn
            Dim dbUpdateList As New List(Of String)
            For Each kv As KeyValuePair(Of String, String) In dicItem
                If kv.Key.ToLower() <> "filename" And kv.Key.ToLower() <> "machine" _
                    AndAlso dtNcData.Columns.Contains(kv.Key) _
                    Then
                    dbUpdateList.Add(String.Format("{0} = @{0}", kv.Key))
                    ' Example: a block with "DESCRIPTION=Part A" produces "UPDATE NCDATA SET
                    ' DESCRIPTION = @DESCRIPTION WHERE FILENAME=@FILENAME", and the value is
                    ' converted to the column's type by DbCreateParameter2.
                    dbCmdUpdateNc.Parameters.Add(DbCreateParameter2(dbCmdUpdateNc, "@" & kv.Key, kv.Value, dtNcData.Columns(kv.Key).DataType))
                End If
            Next

            If dbUpdateList.Count > 0 Then
                dbCmdUpdateNc.CommandText = "UPDATE NCDATA SET " & Join(dbUpdateList.ToArray(), ", ") & " WHERE FILENAME=@FILENAME"
                dbCmdUpdateNc.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameDb))

                BrariTro.clsDbPf.CommandFix(dbCmdUpdateNc)
                dbCmdUpdateNc.Transaction = dbCnn.BeginTransaction()
                Try
                    dbCmdUpdateNc.ExecuteNonQuery()
                    dbCmdUpdateNc.Transaction.Commit()
                Catch ex As Exception
                    dbCmdUpdateNc.Transaction.Rollback()
                    Throw ex
                End Try
            End If

            ' Reporting uses the machine from the block, not one read back from NCDATA. Rows(0)
            ' below needs an NCDATA row for filenameDb; without one, the error is reported after
            ' the inserts have already been committed.
            Dim _PJob As New JalleLia.DsNcData()

            Dim dbCmdMain As IDbCommand = dbCnn.CreateCommand()
            dbCmdMain.Connection = dbCnn
            dbCmdMain.CommandText = "SELECT * FROM MACHINE WHERE MACHINE=@MACHINE"
            dbCmdMain.Parameters.Add(DbCreateParameter(dbCmdMain, "@MACHINE", machine))

            BrariTro.clsDbPf.CommandFix(dbCmdMain)
            With _PJob.Tables("Machine")
                .Load(dbCmdMain.ExecuteReader)
                .AcceptChanges()
            End With
            _PJob.FillMachineLocal(clsMain._DataCnnKey)
            _PJob.Tables("Machine").AcceptChanges()


            Dim dbCmdNcdata As IDbCommand = dbCnn.CreateCommand()
            dbCmdNcdata.Connection = dbCnn
            dbCmdNcdata.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmdNcdata.Parameters.Add(DbCreateParameter(dbCmdNcdata, "@FILENAME", filenameDb))

            BrariTro.clsDbPf.CommandFix(dbCmdNcdata)
            With _PJob.Tables("NCDATA")
                .Load(dbCmdNcdata.ExecuteReader)
                .AcceptChanges()
            End With
            For Each dc As DataColumn In _PJob.Tables("NCDATA").Columns
                File.AppendAllText(_txtResult, String.Format("{0}={1}", dc.ColumnName, GetDbVal(dc, _PJob.Tables("NCDATA").Rows(0)(dc.ColumnName))) & ControlChars.CrLf, _encoding)
            Next


            Dim nc As New JalleLia.CamData(clsGlobal.Country, _PJob.Tables("NCDATA").Rows(0))
            File.AppendAllText(_txtResult, String.Format("{0}={1}", "DirJob", nc.DirJob) & ControlChars.CrLf, _encoding)
            File.AppendAllText(_txtResult, String.Format("{0}={1}", "DirNc", nc.DirNc) & ControlChars.CrLf, _encoding)

            Return True


        Catch ex As Exception
            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Changes an existing NCDATA record. Unlike DbInsert, only "filename" is excluded, so a block
    ''' can reassign "machine". A missing record, or a block with no matching column keys, still
    ''' returns True, after the count line and without running any statement.
    ''' </summary>
    Private Shared Function DbUpdate(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As Boolean

        Try
            Dim filename As String = dicItem("filename")


            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmd.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filename))

            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim c As Integer = dbCmd.ExecuteScalar()
            File.AppendAllText(_txtResult, String.Format("count={0}", c) & ControlChars.CrLf, _encoding)

            If c = 0 Then
                Return True
            Else

                Dim dbCmdSelectNcdata As IDbCommand = dbCnn.CreateCommand()
                dbCmdSelectNcdata.Connection = dbCnn
                dbCmdSelectNcdata.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
                dbCmdSelectNcdata.Parameters.Add(DbCreateParameter(dbCmdSelectNcdata, "@FILENAME", filename))
                BrariTro.clsDbPf.CommandFix(dbCmdSelectNcdata)

                Dim dtNcData As New DataTable("NCDATA")
                dtNcData.Load(dbCmdSelectNcdata.ExecuteReader)
                dtNcData.AcceptChanges()

                Dim dbCmdUpdateNc As IDbCommand = dbCnn.CreateCommand()
                dbCmdUpdateNc.Connection = dbCnn
                Dim dbUpdateList As New List(Of String)
                For Each kv As KeyValuePair(Of String, String) In dicItem
                    If kv.Key.ToLower() <> "filename" _
                        AndAlso dtNcData.Columns.Contains(kv.Key) _
                        Then
                        dbUpdateList.Add(String.Format("{0} = @{0}", kv.Key))
                        dbCmdUpdateNc.Parameters.Add(DbCreateParameter2(dbCmdUpdateNc, "@" & kv.Key, kv.Value, dtNcData.Columns(kv.Key).DataType))
                    End If
                Next

                ' Without this early return, a block with no usable keys would build "UPDATE
                ' NCDATA SET  WHERE …", which is invalid SQL.
                If dbUpdateList.Count = 0 Then Return True

                dbCmdUpdateNc.CommandText = "UPDATE NCDATA SET " & Join(dbUpdateList.ToArray(), ", ") & " WHERE FILENAME=@FILENAME"
                dbCmdUpdateNc.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filename))

                BrariTro.clsDbPf.CommandFix(dbCmdUpdateNc)
                dbCmdUpdateNc.Transaction = dbCnn.BeginTransaction()
                Try
                    dbCmdUpdateNc.ExecuteNonQuery()
                    dbCmdUpdateNc.Transaction.Commit()
                Catch ex As Exception
                    dbCmdUpdateNc.Transaction.Rollback()
                    Throw ex
                End Try

                Return True
            End If

        Catch ex As Exception
            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes a count line for the block's "machine" and, when found, every column of the first
    ''' matching MACHINE row as name=value.
    ''' </summary>
    Private Shared Function DbSelectMachine(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As Boolean

        Try
            Dim machine As String = dicItem("machine")


            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM MACHINE WHERE MACHINE=@MACHINE"
            dbCmd.Parameters.Add(DbCreateParameter(dbCmd, "@MACHINE", machine))

            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim c As Integer = dbCmd.ExecuteScalar()
            File.AppendAllText(_txtResult, String.Format("count={0}", c) & ControlChars.CrLf, _encoding)

            If c = 0 Then
                Return True
            Else

                Dim dbCmdNcdata As IDbCommand = dbCnn.CreateCommand()
                dbCmdNcdata.Connection = dbCnn
                dbCmdNcdata.CommandText = "SELECT * FROM MACHINE WHERE MACHINE=@MACHINE"
                dbCmdNcdata.Parameters.Add(DbCreateParameter(dbCmdNcdata, "@MACHINE", machine))
                BrariTro.clsDbPf.CommandFix(dbCmdNcdata)

                Dim dtMachine As New DataTable("MACHINE")
                dtMachine.Load(dbCmdNcdata.ExecuteReader)
                dtMachine.AcceptChanges()
                For Each dc As DataColumn In dtMachine.Columns
                    File.AppendAllText(_txtResult, String.Format("{0}={1}", dc.ColumnName, GetDbVal(dc, dtMachine.Rows(0)(dc.ColumnName))) & ControlChars.CrLf, _encoding)
                Next

                Return True
            End If
        Catch ex As Exception

            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Lists machine names: "count=2" followed by one "MACHINE=…" line per row, for example
    ''' MACHINE=M1 and MACHINE=M2. The column name is written as the provider returns it.
    ''' </summary>
    Private Shared Function DbSelectMachines(ByRef dbCnn As IDbConnection) As Boolean

        Try
            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM MACHINE"

            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim c As Integer = dbCmd.ExecuteScalar()
            File.AppendAllText(_txtResult, String.Format("count={0}", c) & ControlChars.CrLf, _encoding)

            If c = 0 Then
                Return True
            Else

                dbCmd = dbCnn.CreateCommand()
                dbCmd.Connection = dbCnn
                dbCmd.CommandText = "SELECT MACHINE FROM MACHINE"
                BrariTro.clsDbPf.CommandFix(dbCmd)

                Dim dt As New DataTable("MACHINE")
                dt.Load(dbCmd.ExecuteReader)
                dt.AcceptChanges()
                For Each dr As DataRow In dt.Rows
                    For Each dc As DataColumn In dt.Columns
                        File.AppendAllText(_txtResult, String.Format("{0}={1}", dc.ColumnName, GetDbVal(dc, dr(dc.ColumnName))) & ControlChars.CrLf, _encoding)
                    Next
                Next

                Return True
            End If
        Catch ex As Exception

            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Does not use the shared connection; DsLayCols loads and localises its own caption data. Each
    ''' row is written as Key=Caption, with "" passed to MelneNor.Common.NZ as the fallback value.
    ''' </summary>
    Private Shared Function DbCaptions() As Boolean

        Dim dtLayCol As DataTable = Nothing

        Try
            Dim _DsLayCols As New JalleLia.DsLayCols
            _DsLayCols.DataLoadLocalize()
            dtLayCol = _DsLayCols.Tables("LayCol")
            File.AppendAllText(_txtResult, String.Format("count={0}", dtLayCol.Rows.Count) & ControlChars.CrLf, _encoding)

            For Each drLayCol As DataRow In dtLayCol.Rows
                File.AppendAllText(_txtResult, String.Format("{0}={1}", MelneNor.Common.NZ(drLayCol("Key"), ""), MelneNor.Common.NZ(drLayCol("Caption"), "")) & ControlChars.CrLf, _encoding)
            Next

            Return True

        Catch ex As Exception
            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same redirection and count as DbSelect. It writes every matching NCDATA row, not only the
    ''' first, to CamResult.xml with the schema included, so the reader can rebuild a typed table.
    ''' It then reports the file path with an xml= line.
    ''' </summary>
    Private Shared Function XmlDbSelect(ByRef dbCnn As IDbConnection, ByRef dicItem As Dictionary(Of String, String)) As Boolean

        Try
            Dim filename As String = dicItem("filename")
            Dim filenameNcData As String = filename

            Dim filenameMultiProgramCall As String = DbSelectFilenameMultiProgramCall(dbCnn, dicItem)
            If (filenameMultiProgramCall.Length > 0) Then filenameNcData = filenameMultiProgramCall

            Dim dbCmd As IDbCommand = dbCnn.CreateCommand()
            dbCmd.Connection = dbCnn
            dbCmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
            dbCmd.Parameters.Add(DbCreateParameter(dbCmd, "@FILENAME", filenameNcData))

            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim c As Integer = dbCmd.ExecuteScalar()
            File.AppendAllText(_txtResult, String.Format("count={0}", c) & ControlChars.CrLf, _encoding)

            If c = 0 Then
                Return True
            Else
                File.AppendAllText(_txtResult, String.Format("{0}={1}", "VdmFilename", filename) & ControlChars.CrLf, _encoding)

                Dim dbCmdNcData As IDbCommand = dbCnn.CreateCommand()
                dbCmdNcData.Connection = dbCnn
                dbCmdNcData.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
                dbCmdNcData.Parameters.Add(DbCreateParameter(dbCmdNcData, "@FILENAME", filenameNcData))
                BrariTro.clsDbPf.CommandFix(dbCmdNcData)
                Dim dtNcData As New DataTable("NCDATA")
                dtNcData.Load(dbCmdNcData.ExecuteReader)
                dtNcData.AcceptChanges()
                ' WriteXml replaces the file, so with several xmlselect blocks in one run, only
                ' the last block's rows remain.
                dtNcData.WriteXml(_xmlResult, XmlWriteMode.WriteSchema)

                File.AppendAllText(_txtResult, String.Format("xml={0}", _xmlResult) & ControlChars.CrLf, _encoding)

                Return True
            End If


        Catch ex As Exception

            File.AppendAllText(_txtResult, String.Format("err={0}", ex.Message) & ControlChars.CrLf, _encoding)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The value is passed through unchanged, so the provider infers the parameter type from the
    ''' .NET value.
    ''' </summary>
    Private Shared Function DbCreateParameter(ByRef dbCmd As IDbCommand, ByVal strParameterName As String, ByVal objParameterValue As Object) As IDbDataParameter

        Dim dbParameter As IDbDataParameter = dbCmd.CreateParameter()
        dbParameter.ParameterName = strParameterName
        dbParameter.Value = objParameterValue
        Return dbParameter

    End Function

    ''' <summary>
    ''' An empty value becomes DBNull, so a block line such as "DESCRIPTION=" clears that column.
    ''' Integer types are parsed strictly, and text like "abc" throws, so the handler reports err
    ''' with result=0. Dates are parsed with the current culture before clsDbPf.GetDateTime converts
    ''' them, and any other type is passed as the original string.
    ''' </summary>
    Private Shared Function DbCreateParameter2(ByRef dbCmd As IDbCommand, ByVal strParameterName As String, ByVal strParameterValue As String, ByVal objType As Type) As IDbDataParameter

        Dim dbParameter As IDbDataParameter = dbCmd.CreateParameter()
        dbParameter.ParameterName = strParameterName

        If strParameterValue Is Nothing OrElse strParameterValue.Length = 0 Then
            dbParameter.Value = DBNull.Value
        Else
            If objType = GetType(Int16) Then
                dbParameter.Value = Int16.Parse(strParameterValue)

            ElseIf objType = GetType(Integer) Then
                dbParameter.Value = Integer.Parse(strParameterValue)

            ElseIf objType = GetType(Double) Then 'Nachkommrstellen
                ' Val reads only a dot as the decimal separator and stops at the first invalid
                ' character, so "1,5" becomes "1.5" and yields 1.5, while "12abc" yields 12 and
                ' "abc" yields 0. Val returns a Double even for a Decimal column.
                dbParameter.Value = Val(strParameterValue.Replace(",", "."))

            ElseIf objType = GetType(Decimal) Then
                dbParameter.Value = Val(strParameterValue.Replace(",", "."))

            ElseIf objType = GetType(DateTime) Then
                dbParameter.Value = BrariTro.clsDbPf.GetDateTime(DateTime.Parse(strParameterValue))
            Else
                dbParameter.Value = strParameterValue
            End If
        End If
        Return dbParameter

    End Function

    ''' <summary>
    ''' Formats a column value for the result file. Nulls become "", and a Double shown as "1,5"
    ''' under a comma culture is written as "1.5", matching the dot that DbCreateParameter2 accepts
    ''' back. Other types, Decimal and DateTime included, keep their current-culture ToString form.
    ''' </summary>
    Private Shared Function GetDbVal(ByRef dc As DataColumn, ByRef objValue As Object) As String

        If IsDBNull(objValue) Then

            Return ""

        ElseIf dc.DataType = GetType(Double) Then

            Return objValue.ToString().Replace(",", ".")

        Else
            Return objValue.ToString()

        End If

    End Function

#End Region

End Class
