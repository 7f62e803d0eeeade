' Keeps a run log and handles files for a program that rewrites NC files. Log entries go into the
' ITEM table of the shared LogDs data set through LogWriteEntry and LogWriteException. LogToHtml
' and LogRowToHtml later turn that table into HTML, using column captions that DsLocalize fills
' from resources. Folder helpers derive the application's folder below the common documents folder
' and resolve $(...) placeholders and %variables% in configured paths. Filename helpers split NC
' file names on "-" or "_" to read or replace parts and to find companion tool files, and
' NcFileCreateNew writes a copy of an NC file with new #01 to #25 values. LogInit must run before
' any logging, and DsClampingparts must be loaded before GetClampingpart.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Win32
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Text
Imports System.Xml



''' <summary>
''' Every member is Shared, so the three data set fields act as process-wide state seen by every
''' caller.
''' </summary>
Public Class clsGlobal
    ''' <summary>
    ''' Log store whose ITEM table receives one row per entry; it stays Nothing until LogInit runs,
    ''' and every log method reads it through this field.
    ''' </summary>
    Public Shared LogDs As clsDsLog = Nothing
    Public Shared DtXlsx As clsDtXlsx = Nothing
    ''' <summary>
    ''' Lookup data for GetClampingpart, which searches its first table by primary key and reads the
    ''' NAME column.
    ''' </summary>
    Public Shared DsClampingparts As clsDsClampingparts = Nothing

    ''' <summary>
    ''' Creates the log data set only once; repeated calls keep the entries already written.
    ''' </summary>
    Public Shared Sub LogInit()
        If LogDs Is Nothing Then LogDs = New clsDsLog()
    End Sub

    ''' <summary>
    ''' Adds a row built from the exception message, in the same column order as LogWriteEntry. Any
    ''' failure, including LogDs still being Nothing before LogInit, is shown in a critical message
    ''' box instead of being thrown, so logging does not stop the caller.
    ''' </summary>
    Public Shared Sub LogWriteException(ByVal ex As Exception,
                                  ByVal severity As TraceEventType,
                                  ByVal methode As String,
                                  ByVal additionalInfo As String)
        Try
            With LogDs.Tables("ITEM")
                ' Values are positional: id, severity name such as "Error", method, text, extra
                ' info and timestamp, in the column order of the ITEM table. The id is the row
                ' count before the add, which is the new row's index.
                .Rows.Add(.Rows.Count, severity.ToString, methode, ex.Message, additionalInfo, Now)
                ' AcceptChanges marks the new row as unchanged, so the table never carries pending
                ' changes.
                .AcceptChanges()
            End With
        Catch ex1 As Exception
            MsgBox(ex1.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the index of the new row, which LogRowToHtml accepts as intRow to export just this
    ''' entry, or -1 when the row could not be added. Example: with 3 rows present, the entry gets
    ''' id 3 and 3 is returned.
    ''' </summary>
    Public Shared Function LogWriteEntry(ByVal message As String,
                                  ByVal severity As TraceEventType,
                                  ByVal methode As String,
                                  ByVal additionalInfo As String) As Integer
        Try
            With LogDs.Tables("ITEM")
                Dim Row As Integer
                Row = .Rows.Count
                .Rows.Add(Row, severity.ToString, methode, message, additionalInfo, Now)
                .AcceptChanges()
                Return Row
            End With
        Catch ex1 As Exception
            MsgBox(ex1.Message, MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes the whole log table as one HTML table into a new file in logDir and returns True. On
    ''' failure it logs the exception into the same table and returns False.
    ''' </summary>
    Public Shared Function LogToHtml(logDir As String) As Boolean
        Try
            ' Captions are refreshed before export because the header row prints Caption rather
            ' than ColumnName.
            DsLocalize(LogDs)
            Dim dt As DataTable = LogDs.Tables("ITEM")
            Dim strValue As String = ""
            Dim capture As DateTime = Now()
            ' The yyyyMMddHHmmssfff stamp puts 17 digits into the name, down to milliseconds, so
            ' each export normally gets its own file.
            Dim strFileHtml As String = System.IO.Path.Combine(logDir, "Log_SolreTix_" & capture.ToString("yyyyMMddHHmmssfff") & ".html")
            Dim builder As New StringBuilder()

            builder.AppendLine("<html>")
            builder.AppendLine("<head>")
            builder.AppendLine("<title>" & "Protokoll " & capture.ToString("dd.MM.yyyy HH:mm:ss fff") & "</title>")
            builder.AppendLine("</head>")
            builder.AppendLine("<body>")
            builder.AppendLine("<table border=" & Chr(34) & "1" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & ">")
            builder.AppendLine("<tr>")
            For Each col As DataColumn In dt.Columns
                builder.AppendLine(String.Format("<th>{0}</th>", col.Caption))
            Next
            builder.AppendLine("</tr>")
            For Each row As DataRow In dt.Rows()
                builder.AppendLine("<tr>")
                For Each col As DataColumn In dt.Columns
                    strValue = clsDbPf.NZ(row(col.ColumnName), "")
                    ' An empty value becomes &nbsp so that the cell still has content.
                    If strValue.Length() = 0 Then strValue = "&nbsp"
                    If col.ColumnName.ToUpper = "SEVERITY" Then
                        If strValue.StartsWith("E", StringComparison.CurrentCultureIgnoreCase) Then
                            builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#FF6347" & Chr(34) & ">{0}</td>", strValue))
                        ElseIf strValue.StartsWith("I", StringComparison.CurrentCultureIgnoreCase) Then
                            builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#9ACD32" & Chr(34) & ">{0}</td>", strValue))
                        Else
                            builder.AppendLine(String.Format("<td>{0}</td>", strValue))
                        End If
                    Else
                        builder.AppendLine(String.Format("<td>{0}</td>", strValue))
                    End If
                Next
                builder.AppendLine("</tr>")
            Next
            builder.AppendLine("</table>")
            builder.AppendLine("</body>")
            builder.AppendLine("</html>")
            File.WriteAllText(strFileHtml, builder.ToString(), Encoding.UTF8)
            Return True
        Catch ex As Exception
            ' GetMethod called here reports LogToHtml as the method name.
            LogWriteException(ex, TraceEventType.Error, GetMethod(), GetString("MsgLog", logDir) & vbCrLf & GetString("MsgStackTrace", ex.StackTrace))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exports one log row to logFile. Short fields go side by side in one row, and MESSAGE and
    ''' ADDITIONALINFO each get a caption row and a full-width value row. intRow is a row index such
    ''' as LogWriteEntry returns; an index outside the table raises an exception, which is logged
    ''' and yields False. logDir appears only in that error message.
    ''' </summary>
    Public Shared Function LogRowToHtml(logDir As String, logFile As String, intRow As Integer) As Boolean
        Try
            DsLocalize(LogDs)
            Dim dt As DataTable = LogDs.Tables("ITEM")
            Dim strValue As String = ""
            Dim intColumns As Integer = 0
            Dim capture As DateTime = Now()
            Dim builder As New StringBuilder()
            Dim rowData As DataRow = dt.Rows(intRow)

            builder.AppendLine("<html>")
            builder.AppendLine("<head>")
            builder.AppendLine("<title>" & "Protokoll " & capture.ToString("dd.MM.yyyy HH:mm:ss fff") & "</title>")
            builder.AppendLine("</head>")
            builder.AppendLine("<body>")
            builder.AppendLine("<table border=" & Chr(34) & "1" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & ">")
            builder.AppendLine("<tr>")
            For Each col As DataColumn In dt.Columns
                ' MESSAGE and ADDITIONALINFO are left out of the header here, and intColumns
                ' counts only the remaining columns.
                If col.ColumnName.ToUpper() <> "MESSAGE" AndAlso col.ColumnName.ToUpper() <> "ADDITIONALINFO" Then
                    builder.AppendLine(String.Format("<th align=" & Chr(34) & "left" & Chr(34) & ">{0}</th>", col.Caption))
                    intColumns += 1
                End If
            Next
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            ' A value is read for every column but written only for the columns the header kept,
            ' so header and value cells line up.
            For Each col As DataColumn In dt.Columns
                strValue = clsDbPf.NZ(rowData.Item(col.ColumnName), "")
                If strValue.Length() = 0 Then strValue = "&nbsp"
                If col.ColumnName.ToUpper() <> "MESSAGE" AndAlso col.ColumnName.ToUpper() <> "ADDITIONALINFO" Then
                    If col.ColumnName.ToUpper() = "SEVERITY" Then
                        If strValue.StartsWith("E", StringComparison.CurrentCultureIgnoreCase) Then
                            builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#FF6347" & Chr(34) & ">{0}</td>", strValue))
                        ElseIf strValue.StartsWith("I", StringComparison.CurrentCultureIgnoreCase) Then
                            builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#9ACD32" & Chr(34) & ">{0}</td>", strValue))
                        Else
                            builder.AppendLine(String.Format("<td>{0}</td>", strValue))
                        End If
                    Else
                        builder.AppendLine(String.Format("<td>{0}</td>", strValue))
                    End If
                End If
            Next
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            ' colspan is intColumns so the long fields span the row above. Example: with six
            ' columns, four appear in the header and the message cells get colspan="4".
            builder.AppendLine(String.Format("<th align=" & Chr(34) & "left" & Chr(34) & " colspan=" & Chr(34) & "{1}" & Chr(34) & ">{0}</th>", dt.Columns("MESSAGE").Caption, intColumns))
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            strValue = clsDbPf.NZ(rowData.Item("MESSAGE"), "")
            If strValue.Length() = 0 Then strValue = "&nbsp"
            ' CRLF line breaks in multi-line text are kept as <br> tags.
            strValue = strValue.Replace(vbCrLf, "<br>")
            builder.AppendLine(String.Format("<td colspan=" & Chr(34) & "{1}" & Chr(34) & ">{0}</td>", strValue, intColumns))
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            builder.AppendLine(String.Format("<th align=" & Chr(34) & "left" & Chr(34) & " colspan=" & Chr(34) & "{1}" & Chr(34) & ">{0}</th>", dt.Columns("ADDITIONALINFO").Caption, intColumns))
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            strValue = clsDbPf.NZ(rowData.Item("ADDITIONALINFO"), "")
            If strValue.Length() = 0 Then strValue = "&nbsp"
            strValue = strValue.Replace(vbCrLf, "<br>")
            builder.AppendLine(String.Format("<td colspan=" & Chr(34) & "{1}" & Chr(34) & ">{0}</td>", strValue, intColumns))
            builder.AppendLine("</tr>")
            builder.AppendLine("</table>")
            builder.AppendLine("</body>")
            builder.AppendLine("</html>")
            File.WriteAllText(logFile, builder.ToString(), Encoding.UTF8)
            Return True
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod(), GetString("MsgLog", logDir) & vbCrLf & GetString("MsgStackTrace", ex.StackTrace))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a fixed report with the columns Fehler, Status and Beschreibung. The first row always
    ''' shows intInteger02 shaded red with strMemo022; Filename appears only in the title.
    ''' </summary>
    Public Shared Function LogHtmlToNcFile(ByVal logFile As String,
                              ByVal Filename As String,
                              ByVal intInteger01 As Integer,
                              ByVal strMemo012 As String,
                              ByVal intInteger02 As Integer,
                              ByVal strMemo022 As String) As Boolean
        Try
            Dim capture As DateTime = Now()
            Dim builder As New StringBuilder()

            builder.AppendLine("<html>")
            builder.AppendLine("<head>")
            builder.AppendLine("<title>" & "Protokoll " & Filename & " " & capture.ToString("dd.MM.yyyy HH:mm:ss fff") & "</title>")
            builder.AppendLine("</head>")
            builder.AppendLine("<body>")
            builder.AppendLine("<table border=" & Chr(34) & "1" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & ">")
            builder.AppendLine("<tr>")
            builder.AppendLine(String.Format("<th>{0}</th>", "Fehler"))
            builder.AppendLine(String.Format("<th>{0}</th>", "Status"))
            builder.AppendLine(String.Format("<th>{0}</th>", "Beschreibung"))
            builder.AppendLine("</tr>")
            builder.AppendLine("<tr>")
            builder.AppendLine(String.Format("<td>{0}</td>", "ARTIKEL-NR,ZEICHNUNGS-NR"))
            builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#FF6347" & Chr(34) & ">{0}</td>", intInteger02))
            builder.AppendLine(String.Format("<td>{0}</td>", strMemo022))
            builder.AppendLine("</tr>")
            ' A zero or negative intInteger01 leaves out the green ÄENDERUNGS-INDEX row, so the
            ' table then has a single data row.
            If intInteger01 > 0 Then
                builder.AppendLine("<tr>")
                builder.AppendLine(String.Format("<td>{0}</td>", "ÄENDERUNGS-INDEX"))
                builder.AppendLine(String.Format("<td bgcolor=" & Chr(34) & "#9ACD32" & Chr(34) & ">{0}</td>", intInteger01))
                builder.AppendLine(String.Format("<td>{0}</td>", strMemo012))
                builder.AppendLine("</tr>")
            End If
            builder.AppendLine("</table>")
            builder.AppendLine("</body>")
            builder.AppendLine("</html>")
            File.WriteAllText(logFile, builder.ToString(), Encoding.UTF8)
            Return True
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod(), GetString("MsgLog", logFile) & vbCrLf & GetString("MsgStackTrace", ex.StackTrace))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up a resource string by name and formats it with args. The name itself is returned
    ''' when the resource is missing or when formatting throws, so callers always get text;
    ''' DsLocalize and DtLocalize rely on this to detect a missing caption. Example:
    ''' GetString("Unknown", 1) returns "Unknown".
    ''' </summary>
    Public Shared Function GetString(ByVal name As String, ByVal ParamArray args As Object()) As String
        Try
            Dim strString As String = My.Resources.ResourceManager.GetString(name)
            If IsNothing(strString) Then Return name
            ' With no arguments the text is returned unformatted, so braces in it need no
            ' escaping.
            If args.Length = 0 Then Return strString
            Return String.Format(strString, args)
        Catch ex As Exception
            Return name
        End Try
    End Function

    Public Shared Function AppDir() As String
        Return My.Application.Info.DirectoryPath
    End Function

    Public Shared Function ComDocsDir() As String
        ' Reads the common documents folder from the registry on every call; where the key is
        ' absent (Mono), EvteVik's folder. The value is an Object and is converted implicitly to
        ' String.
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
        If key Is Nothing Then Return EvteVik.EvteVik.ComDocsDir()
        Return key.GetValue("Common Documents")
    End Function

    ''' <summary>
    ''' Builds this application's folder below the common documents folder from where the program
    ''' runs. Under a recognised bin output folder the name comes from the project folder, and an
    ''' \addins\ tail is kept. The path is recalculated on each call and is not created.
    ''' </summary>
    Public Shared Function ComDocsAppDir() As String
        Dim strPath As String = AppDir()
        Dim return01 As String = strPath
        Dim intIndexBin As Integer = -1

        ' Kommen wir aus dem bin\debug Pfad?
        If return01.LastIndexOf("\bin\", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            ' Only these six build output layouts are recognised. Any other path containing
            ' "\bin\" is treated like an installed location. Example:
            ' C:\Dev\SolreTix\SolreTix\bin\Debug is cut before "\bin\Debug".
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\debug", StringComparison.CurrentCultureIgnoreCase)
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\x86\debug", StringComparison.CurrentCultureIgnoreCase)
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\x64\debug", StringComparison.CurrentCultureIgnoreCase)
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\release", StringComparison.CurrentCultureIgnoreCase)
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\x86\release", StringComparison.CurrentCultureIgnoreCase)
            If intIndexBin = -1 Then intIndexBin = return01.LastIndexOf("\bin\x64\release", StringComparison.CurrentCultureIgnoreCase)
        End If

        ' The match ignores case, so "\Addins\" is found too; the last occurrence counts.
        Dim v_add_pos As Integer = strPath.LastIndexOf("\addins\", StringComparison.CurrentCultureIgnoreCase)
        Dim v_add As String = String.Empty

        ' The add-in tail is split off only when it lies after the build output part, or when
        ' there is no build output part. Example: C:\Prog\Host\Addins\SolreTix gives "C:\Prog\Host"
        ' and "\Addins\SolreTix".
        If v_add_pos > -1 And (intIndexBin = -1 Or intIndexBin < v_add_pos) Then
            return01 = strPath.Substring(0, v_add_pos)
            v_add = strPath.Substring(v_add_pos)
        End If

        Dim v_dic As String = String.Empty

        ' A recognised build output path wins over the add-in cut: return01 is taken again from
        ' strPath, while v_add keeps any add-in tail found after bin. Example:
        ' C:\Dev\X\bin\Debug\Addins\Y gives C:\Dev\X, the walk below stops at "Dev", and the
        ' result is X\Addins\Y below the common documents folder.
        If intIndexBin > -1 Then
            return01 = strPath.Substring(0, intIndexBin)
            v_dic = Path.GetFileName(return01)
            Dim v_arr_DirParts As String() = return01.Split(New Char() {"\"c})

            ' Walks upward from the parent folder while each folder name contains the current
            ' name, and adopts the longer name each time. Example: parts C:, Dev, SolreTixSuite,
            ' SolreTix give "SolreTixSuite", and "Dev" stops the walk.
            For v_cnt = v_arr_DirParts.Length - 2 To 0 Step -1
                If v_arr_DirParts(v_cnt).IndexOf(v_dic, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    v_dic = v_arr_DirParts(v_cnt)
                Else
                    Exit For
                End If
            Next
        Else
            ' In the installed case the name is the last folder of AppDir, or of the part before
            ' \addins\ when that part was cut.
            v_dic = Path.GetFileName(return01)
        End If

        ' v_add is empty unless the add-in branch above was taken, so only a tail that was
        ' actually split off is appended. Example result: Host\Addins\SolreTix below the common
        ' documents folder.
        If v_add_pos > -1 Then v_dic &= v_add

        Return Path.Combine(ComDocsDir(), v_dic)
    End Function

    ''' <summary>
    ''' Per-user subfolder User\&lt;Windows user name&gt; of the application folder. It is created
    ''' together with any missing parent folders on first use, so callers can write into it straight
    ''' away.
    ''' </summary>
    Public Shared Function ComDocsAppUserDir() As String
        Dim v_Dir As String = Path.Combine(ComDocsAppDir(), "User\" & System.Environment.UserName)
        If Not Directory.Exists(v_Dir) Then Directory.CreateDirectory(v_Dir)
        Return v_Dir
    End Function

    Public Shared Function PfDir() As String
        Return Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles)
    End Function

    Public Shared Function PfX86Dir() As String
        Return Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFilesX86)
    End Function

    ''' <summary>
    ''' Prefers the x86 Program Files folder. Where ProgramFiles(x86) is not set, Environ returns an
    ''' empty string and the plain ProgramFiles value is used.
    ''' </summary>
    Public Shared Function Pf32Dir() As String
        Dim strDir As String = Environ("ProgramFiles(x86)")
        If strDir.Length() = 0 Then strDir = Environ("ProgramFiles")
        Return strDir
    End Function

    ''' <summary>
    ''' Reads ProgramW6432 directly; where that variable is not defined, the result is Nothing.
    ''' </summary>
    Public Shared Function Pf64Dir() As String
        Return Environment.GetEnvironmentVariable("ProgramW6432")
    End Function

    Public Shared Function ComAppDataDir() As String
        Return Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
    End Function

    Public Shared Function TmpDir() As String
        Return System.IO.Path.GetTempPath()
    End Function

    Public Shared Function WinDir() As String
        Return Environment.GetFolderPath(System.Environment.SpecialFolder.Windows)
    End Function

    ''' <summary>
    ''' Each placeholder is matched without regard to case, and every occurrence is replaced.
    ''' Example: "$(apppath)\cfg\%USERNAME%.xml" becomes the executable's folder followed by \cfg\,
    ''' the current user name and .xml.
    ''' </summary>
    Public Shared Function PathReplacePlaceholder(ByVal strPath As String) As String
        If strPath.IndexOf("$(AppPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(AppPath)", AppDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(ComDocsPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(ComDocsPath)", ComDocsDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(ComDocsAppPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(ComDocsAppPath)", ComDocsAppDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(PfPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(PfPath)", PfDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(PfX86Path)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(PfX86Path)", PfX86Dir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(Pf32Path)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(Pf32Path)", Pf32Dir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(Pf64Path)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(Pf64Path)", Pf64Dir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(ComAppDataPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(ComAppDataPath)", ComAppDataDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(TmpPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(TmpPath)", TmpDir(), 1, -1, CompareMethod.Text)
        ' $(Temp) is an alias of $(TmpPath); both insert GetTempPath, which ends in a separator.
        If strPath.IndexOf("$(Temp)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(Temp)", TmpDir(), 1, -1, CompareMethod.Text)
        If strPath.IndexOf("$(WinPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = Replace(strPath, "$(WinPath)", WinDir(), 1, -1, CompareMethod.Text)
        ' Environment variables are expanded last, so %NAME% parts inside values inserted above
        ' are expanded as well. Unknown variables stay as written.
        If strPath.IndexOf("%", StringComparison.CurrentCultureIgnoreCase) > -1 Then strPath = System.Environment.ExpandEnvironmentVariables(strPath)
        Return strPath
    End Function

    ''' <summary>
    ''' Returns the name of the method that called GetMethod, for use in log entries. Frames are
    ''' collected from GetMethod outward up to the first virtual method; any failure yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetMethod() As String
        Dim strMethode As String = String.Empty
        Dim methodNames As New List(Of String)()

        Try

            Dim trace As New StackTrace(True)
            For i As Integer = 0 To trace.FrameCount - 1
                Dim method As MethodBase = trace.GetFrame(i).GetMethod()
                If method.IsVirtual Then
                    Exit For
                Else
                    methodNames.Add(method.Name)
                End If
            Next
            ' Example: the frames GetMethod, LogToHtml, Run and then a virtual method give [Run,
            ' LogToHtml, GetMethod] after reversing and [LogToHtml] after both removals, so
            ' "LogToHtml" is returned. With fewer than three non-virtual frames the result is "".
            methodNames.Reverse()
            If methodNames.Count > 0 Then methodNames.RemoveAt(methodNames.Count - 1)
            If methodNames.Count > 0 Then methodNames.RemoveAt(0)
            If methodNames.Count = 0 Then Return ""
            Return methodNames(methodNames.Count - 1)
        Catch e As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Sets each column caption from a resource named DataSet_&lt;data
    ''' set&gt;_Table_&lt;table&gt;_Column_&lt;column&gt;_Caption. Example: column MESSAGE of table
    ''' ITEM in data set X looks up DataSet_X_Table_ITEM_Column_MESSAGE_Caption. Errors are rethrown
    ''' unchanged to the caller.
    ''' </summary>
    Public Shared Sub DsLocalize(ByRef ds As DataSet)
        Try
            For Each dt As DataTable In ds.Tables
                For Each column As DataColumn In dt.Columns
                    Dim strKey As String = String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", ds.DataSetName, dt.TableName, column.ColumnName)
                    dt.Columns(column.ColumnName).Caption = GetString(strKey)
                    ' GetString returns the key itself for a missing resource, so a caption equal
                    ' to the key means there is no translation, and the column name is used
                    ' instead.
                    If dt.Columns(column.ColumnName).Caption = strKey Then dt.Columns(column.ColumnName).Caption = column.ColumnName
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Does the same for a lone table, with keys that have no data set part, e.g.
    ''' Table_ITEM_Column_MESSAGE_Caption.
    ''' </summary>
    Public Shared Sub DtLocalize(ByRef dt As DataTable)
        Try
            For Each column As DataColumn In dt.Columns
                Dim strKey As String = String.Format("Table_{0}_Column_{1}_Caption", dt.TableName, column.ColumnName)
                dt.Columns(column.ColumnName).Caption = GetString(strKey)
                If dt.Columns(column.ColumnName).Caption = strKey Then dt.Columns(column.ColumnName).Caption = column.ColumnName
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Recomputed on each read from ComDocsAppDir and the assembly name, giving &lt;assembly
    ''' name&gt;_config.xml in the application folder.
    ''' </summary>
    Public Shared ReadOnly Property CfgFile() As String
        Get
            Return System.IO.Path.Combine(ComDocsAppDir(), My.Application.Info.AssemblyName & "_config.xml")
        End Get
    End Property

    ''' <summary>
    ''' Same folder and naming as CfgFile, with the suffix _config_Ds.xml.
    ''' </summary>
    Public Shared ReadOnly Property CfgDsFile() As String
        Get
            Return System.IO.Path.Combine(ComDocsAppDir(), My.Application.Info.AssemblyName & "_config_Ds.xml")
        End Get
    End Property

    ''' <summary>
    ''' Returns the first segment longer than two characters. Example: "AB-12345-03" splits into AB,
    ''' 12345 and 03 and gives "12345". With no such segment, or with no separator, the whole input
    ''' comes back.
    ''' </summary>
    Public Shared Function GetProjectNumber(strNcFilename As String) As String
        Dim strProjectNuber As String = strNcFilename
        ' "-" takes precedence, so a name containing both separators is split only on hyphens.
        If strNcFilename.IndexOf("-") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"-"})
            For Each strPart As String In v_arr_DirParts
                If strPart.Length > 2 Then
                    strProjectNuber = strPart
                    Exit For
                End If
            Next
        ElseIf strNcFilename.IndexOf("_") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"_"})
            For Each strPart As String In v_arr_DirParts
                If strPart.Length > 2 Then
                    strProjectNuber = strPart
                    Exit For
                End If
            Next
        End If
        Return strProjectNuber
    End Function

    ''' <summary>
    ''' Uses the last segment as the primary key value in the first table of DsClampingparts, and
    ''' returns its NAME or "" when no row matches. Example: "AB-12345-03" looks up "03"; a name
    ''' without separators is used whole as the key. Rows.Find requires that table to have a primary
    ''' key.
    ''' </summary>
    Public Shared Function GetClampingpart(strNcFilename As String) As String
        Dim strClampingpartNr As String = strNcFilename
        Dim strClampingpart As String = ""
        If strNcFilename.IndexOf("-") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"-"})
            strClampingpartNr = v_arr_DirParts(v_arr_DirParts.Count() - 1)
        ElseIf strNcFilename.IndexOf("_") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"_"})
            strClampingpartNr = v_arr_DirParts(v_arr_DirParts.Count() - 1)
        End If
        Dim Row As DataRow = DsClampingparts.Tables(0).Rows.Find(strClampingpartNr)
        If Not (Row Is Nothing) Then strClampingpart = clsDbPf.NZ(Row("NAME"), "")
        Return strClampingpart
    End Function

    ''' <summary>
    ''' Replaces the second segment with strProjectNumber. Splitting on a separator that is present
    ''' yields at least two parts, so index 1 exists. Example: "AB-12345-03" with "67890" gives
    ''' "AB-67890-03"; without a separator, the result is just the project number.
    ''' </summary>
    Public Shared Function GetNcFilenameChange(strNcFilename As String, strProjectNumber As String) As String
        Dim strNcFilenameChanged As String = strNcFilename
        If strNcFilename.IndexOf("-") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"-"})
            v_arr_DirParts(1) = strProjectNumber
            strNcFilenameChanged = String.Join("-", v_arr_DirParts)
        ElseIf strNcFilename.IndexOf("_") > -1 Then
            Dim v_arr_DirParts As String() = strNcFilename.Split(New Char() {"_"})
            v_arr_DirParts(1) = strProjectNumber
            strNcFilenameChanged = String.Join("_", v_arr_DirParts)
        Else
            strNcFilenameChanged = strProjectNumber
        End If
        Return strNcFilenameChanged
    End Function

    ''' <summary>
    ''' Returns the first entry whose name ends with strExtension, ignoring case, or "" when none
    ''' matches or the list is empty.
    ''' </summary>
    Public Shared Function GetFileFromListByExtension(lstFile As Generic.List(Of String), strExtension As String) As String
        For Each strFile As String In lstFile
            If strFile.EndsWith(strExtension, StringComparison.CurrentCultureIgnoreCase) Then
                Return strFile
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Checks only the file name, lower-cased: a leading "t" with .tap or .ini, the same names
    ''' GetToolFileFromNcFile builds.
    ''' </summary>
    Public Shared Function IsToolFile(strFile As String) As Boolean
        Dim strToolFile As String = Path.GetFileName(strFile).ToLower
        If strToolFile.StartsWith("t") And strToolFile.EndsWith(".tap") Then
            Return True
        ElseIf strToolFile.StartsWith("t") And strToolFile.EndsWith(".ini") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the first tool file in list order, or "" when there is none.
    ''' </summary>
    Public Shared Function GetToolFileFromList(lstFile As Generic.List(Of String)) As String
        For Each strFile As String In lstFile
            If IsToolFile(strFile) Then
                Return strFile
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Builds the companion tool file path in the same folder: "t" plus the base name, with .tap
    ''' for .tap and .ini for .arc; other extensions give "". Example: C:\nc\AB-1.arc gives
    ''' C:\nc\tAB-1.ini. Whether the file exists is not checked.
    ''' </summary>
    Public Shared Function GetToolFileFromNcFile(strNcFile As String) As String
        Dim strToolFile As String = ""
        If strNcFile.EndsWith(".tap", StringComparison.CurrentCultureIgnoreCase) Then
            strToolFile = Path.Combine(Path.GetDirectoryName(strNcFile), "t" & Path.GetFileNameWithoutExtension(strNcFile) & ".tap")
        ElseIf strNcFile.EndsWith(".arc", StringComparison.CurrentCultureIgnoreCase) Then
            strToolFile = Path.Combine(Path.GetDirectoryName(strNcFile), "t" & Path.GetFileNameWithoutExtension(strNcFile) & ".ini")
        End If
        Return strToolFile
    End Function

    ''' <summary>
    ''' Cuts at the first dot, not the last as Path.GetFileNameWithoutExtension does, so "AB.01.tap"
    ''' gives "AB".
    ''' </summary>
    Public Shared Function MyGetFileNameWithoutExtension(path As String) As String
        Dim FileName As String = System.IO.Path.GetFileName(path)
        Dim intPos As Integer = FileName.IndexOf(".")
        If intPos = -1 Then Return FileName
        Return FileName.Substring(0, intPos)
    End Function

    ''' <summary>
    ''' Counterpart of the above: returns everything from the first dot on, e.g. ".01.tap", or ""
    ''' when there is no dot.
    ''' </summary>
    Public Shared Function MyGetExtension(path As String) As String
        Dim FileName As String = System.IO.Path.GetFileName(path)
        Dim intPos As Integer = FileName.IndexOf(".")
        If intPos = -1 Then Return ""
        Return FileName.Substring(intPos)
    End Function

    ''' <summary>
    ''' Writes strFileNcNew as a copy of strFileNcOrg. For each key #01 to #25 that is set in NcOrg,
    ''' each of its original lines is rebuilt with the value from NcNew, and the old line is
    ''' replaced in the file text. The original base name is then replaced by the new one
    ''' throughout, and the result is written with the same code page used for reading.
    ''' </summary>
    Public Shared Sub NcFileCreateNew(strFileNcNew As String, strFileNcOrg As String, ByRef NcNew As clsNc, ByRef NcOrg As clsNc, NcFileEncoding As Integer)
        Dim strNcFileNew As String = MyGetFileNameWithoutExtension(strFileNcNew)
        Dim strNcFileOrg As String = MyGetFileNameWithoutExtension(strFileNcOrg)
        ' NcFileEncoding is a code page number; Encoding.GetEncoding throws for one it does not
        ' know, before any file is read.
        Dim enc As Encoding = Encoding.GetEncoding(NcFileEncoding)
        Dim strContentFileNc As String = ""
        Dim strItem As String = ""
        Dim strItemNew As String = ""
        Dim strNcValue As String = ""
        Dim intPosStart As Integer = -1
        Dim intPosEnd As Integer = -1

        strContentFileNc = IO.File.ReadAllText(strFileNcOrg, enc)

        ' Keys are two-digit, "#01" to "#25", and NcNew's item with the same key supplies the new
        ' value.
        For intCycle As Integer = 1 To 25
            Dim NcItem As clsNcItem = NcOrg.Collection("#" & intCycle.ToString("00"))
            Dim NcItemNew As clsNcItem = NcNew.Collection("#" & intCycle.ToString("00"))
            strNcValue = NcItemNew.NcValue
            If NcItem.IsSet Then
                For Each strItem In NcItem.Org
                    ' A line containing "(#" is handled as the bracketed form; the ";#" form
                    ' applies only when no "(#" is found.
                    intPosStart = strItem.IndexOf("(#")
                    intPosEnd = strItem.IndexOf(";#")
                    If intPosStart > -1 Then
                        ' Keeps everything up to and including the marker and its two digits.
                        ' Example: "G0 (#03 12.5)" with the new value 20 becomes "G0 (#03 20)",
                        ' and with an empty value "G0 (#03 )".
                        strItemNew = strItem.Substring(0, intPosStart + 4)
                        If NcItemNew.NcValue.Length > 0 Then strItemNew &= " " & strNcValue Else If NcItemNew.NcValue.Length = 0 Then strItemNew &= " "
                        strItemNew &= ")"
                        ' String.Replace changes every identical line in the file, not just the
                        ' first one.
                        If strItem <> strItemNew Then strContentFileNc = strContentFileNc.Replace(strItem, strItemNew)
                    ElseIf intPosEnd > -1 Then
                        ' The semicolon form gets no closing bracket: "X ;#05 1" with the value 2
                        ' becomes "X ;#05 2", and with an empty value just "X ;#05".
                        strItemNew = strItem.Substring(0, intPosEnd + 4)
                        If NcItemNew.NcValue.Length > 0 Then strItemNew &= " " & strNcValue
                        If strItem <> strItemNew Then strContentFileNc = strContentFileNc.Replace(strItem, strItemNew)
                    End If
                Next
            End If
        Next

        ' Both names are cut at the first dot, and every occurrence in the content is replaced,
        ' including inside lines rewritten above.
        strContentFileNc = strContentFileNc.Replace(strNcFileOrg, strNcFileNew)
        If IO.File.Exists(strFileNcNew) Then IO.File.Delete(strFileNcNew)
        IO.File.WriteAllText(strFileNcNew, strContentFileNc, enc)
    End Sub

    ''' <summary>
    ''' Starts a program directly, so with UseShellExecute off FileName must be an executable, not a
    ''' document. It waits until the program is idle for input and returns its process id; any
    ''' failure shows the full exception text and returns -1.
    ''' </summary>
    Public Shared Function ShellNew(FileName As String, Arguments As String, Optional ByVal WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer

        Try

            ' Create new ProcessStartInfo object to set the different properties for the process to be started.
            Dim startInfo As New ProcessStartInfo()

            ' Set the window style as passed to the Shell command.
            With startInfo
                .FileName = FileName
                ' Nothing or empty arguments leave Arguments unset.
                If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then .Arguments = Arguments
                .WindowStyle = WindowStyle
                .UseShellExecute = False
            End With

            ' Finally start the process with the start information provided.
            Dim objProcess As Process
            objProcess = Process.Start(startInfo)
            objProcess.WaitForInputIdle()
            If Not (objProcess Is Nothing) Then Return objProcess.Id Else Return 0

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Maps revision letters to two-digit numbers, ignoring case and surrounding spaces: A gives
    ''' "01", Z gives "26", and " c" gives "03". Text that parses as Int16 is returned unchanged, as
    ''' is anything else, so "7" stays "7" rather than becoming "07".
    ''' </summary>
    Public Shared Function GetVersion(strValue As String) As String
        Dim intValue As Int16 = 0
        If Int16.TryParse(strValue, intValue) Then Return strValue
        Select Case strValue.Trim().ToUpper
            Case "A" : Return "01"
            Case "B" : Return "02"
            Case "C" : Return "03"
            Case "D" : Return "04"
            Case "E" : Return "05"
            Case "F" : Return "06"
            Case "G" : Return "07"
            Case "H" : Return "08"
            Case "I" : Return "09"
            Case "J" : Return "10"
            Case "K" : Return "11"
            Case "L" : Return "12"
            Case "M" : Return "13"
            Case "N" : Return "14"
            Case "O" : Return "15"
            Case "P" : Return "16"
            Case "Q" : Return "17"
            Case "R" : Return "18"
            Case "S" : Return "19"
            Case "T" : Return "20"
            Case "U" : Return "21"
            Case "V" : Return "22"
            Case "W" : Return "23"
            Case "X" : Return "24"
            Case "Y" : Return "25"
            Case "Z" : Return "26"
        End Select
        Return strValue
    End Function

End Class
