''' <summary>
''' Shared helpers that read NC file and machine settings from a database and turn them into
''' strings, paths or column maps. Each database method gets its connection string from
''' clsGlobal.StACam under the key "DcCnn" and builds its own connection through BrariTro. It loads
''' the query result into a DataTable, closes the connection, and then reads only the first row.
''' Errors are shown in a modal message box rather than thrown, and the caller gets False, an empty
''' string or whatever the dictionary already holds. GetMachine supplies the machine and machineset
''' values that MachineColumnValueGet expects.
''' </summary>
Public Class clsCamman

#Region "Function"

    ''' <summary>
    ''' Returns DefaultValue when Value is DBNull or Nothing, otherwise Value unchanged, so
    ''' NZ(DBNull.Value, "") gives "" and CStr is safe to apply afterwards.
    ''' </summary>
    Public Shared Function NZ(ByVal Value As Object, ByVal DefaultValue As Object)
        Dim ValueNZ As Object
        If IsDBNull(Value) Or IsNothing(Value) Then
            ValueNZ = DefaultValue
        Else
            ValueNZ = Value
        End If
        Return ValueNZ
    End Function
    ''' <summary>
    ''' Returns True only when an NCDATA row matches FileName; if none matches, machine and
    ''' machineset keep whatever the caller passed in.
    ''' </summary>
    Public Shared Function GetMachine(FileName As String, ByRef machine As String, ByRef machineset As String) As Boolean
        Dim MyCn As Data.Common.DbConnection = Nothing
        Try
            Dim StrCn As String = clsGlobal.StACam("DcCnn", "")
            Dim MyDc As New BrariTro.BrariTroCls(StrCn)
            MyDc.Init()
            Dim MyCm As Data.Common.DbCommand, Str As String = ""
            MyCn = MyDc.Pf.CreateConnection
            MyCn.ConnectionString = MyDc.CnnStr
            If MyCn.State = ConnectionState.Closed Then MyCn.Open()
            Str = "SELECT MACHINE, MACHINESET FROM NCDATA WHERE FILENAME = @FILENAME"
            MyCm = MyCn.CreateCommand
            MyCm.CommandText = Str
            MyCm.Parameters.Add(BrariTro.clsDbPf.CreateParameter(MyCm, "@FILENAME", System.Data.DbType.String, 225, FileName))
            BrariTro.clsDbPf.CommandFix(MyCm)
            Dim DT As New System.Data.DataTable("NCDATA")
            ' Load reads the whole result into memory, which is why the connection can be closed
            ' before the rows are read.
            DT.Load(MyCm.ExecuteReader)
            DT.AcceptChanges()
            If MyCn.State = ConnectionState.Open Then MyCn.Close()
            For Each DR As DataRow In DT.Rows
                machine = CStr(NZ(DR("MACHINE"), ""))

                machineset = CStr(NZ(DR("MACHINESET"), ""))
                ' Returning inside the loop means only the first matching row is used, even if
                ' there are duplicates.
                Return True
            Next
            Return False
        Catch ex As Exception
            If MyCn IsNot Nothing Then MyCn.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An empty or blank machine returns "" before any connection is opened. A ColumnCaptionName
    ''' that is not a MACHINE column throws when the row is read, which ends in the message box and
    ''' "".
    ''' </summary>
    Public Shared Function MachineColumnValueGet(ColumnCaptionName As String, machine As String,
                                                 machineset As String, FileName As String) As String
        Dim MyCn As Data.Common.DbConnection = Nothing
        Try
            Dim StrRtn As String = ""
            If machine.Trim.Length = 0 Then Return StrRtn
            Dim StrCn As String = clsGlobal.StACam("DcCnn", "")
            Dim MyDc As New BrariTro.BrariTroCls(StrCn)
            MyDc.Init()
            Dim MyCm As Data.Common.DbCommand, Str As String = ""
            MyCn = MyDc.Pf.CreateConnection
            MyCn.ConnectionString = MyDc.CnnStr
            If MyCn.State = ConnectionState.Closed Then MyCn.Open()
            Str = "SELECT * FROM MACHINE WHERE MACHINE = @MACHINE"
            MyCm = MyCn.CreateCommand
            MyCm.CommandText = Str
            MyCm.Parameters.Add(BrariTro.clsDbPf.CreateParameter(MyCm, "@MACHINE", System.Data.DbType.String, 100, machine))
            BrariTro.clsDbPf.CommandFix(MyCm)
            Dim DT As New System.Data.DataTable("MACHINE")
            DT.Load(MyCm.ExecuteReader)
            DT.AcceptChanges()
            If MyCn.State = ConnectionState.Open Then MyCn.Close()
            For Each DR As DataRow In DT.Rows
                StrRtn = CStr(NZ(DR(ColumnCaptionName), ""))
                Exit For
            Next
            If StrRtn.Length = 0 Then Return ""
            ' For directory columns, the path is normalised and then specialised:
            ' "D:\NC\%FChrFile\" with FileName "A123.nc" and machineset "2" becomes
            ' "D:\NC\%FChrFile", then "D:\NC\A", then "D:\NC\A\2".
            Select Case LCase(ColumnCaptionName)
                Case "ncdirectory", "pepsdirectory"
                    StrRtn = clsCamman.LastBackSlashRemove(StrRtn)
                    If 0 < InStr(1, StrRtn, "%FChrFile", vbTextCompare) Then
                        StrRtn = Replace(StrRtn, "%FChrFile", Left(FileName, 1), 1, -1, CompareMethod.Text)
                    End If
                    ' A machineset of "" or "0" means no subfolder is appended.
                    If "" <> machineset And "0" <> machineset Then
                        StrRtn &= "\" & machineset
                    End If
            End Select
            Return StrRtn
        Catch ex As Exception
            If MyCn IsNot Nothing Then MyCn.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' TrimEnd strips any mix of trailing spaces and backslashes, and Trim then removes surrounding
    ''' whitespace, so "C:\dir\ \" gives "C:\dir" and "C:\" gives "C:".
    ''' </summary>
    Public Shared Function LastBackSlashRemove(strDir As String) As String
        Return strDir.TrimEnd({" "c, "\"c}).Trim
    End Function
    ''' <summary>
    ''' Maps each NCDATA column name to the first matching row's value as a string, with nulls
    ''' turned into "". Keys are compared case-insensitively, and no match gives an empty
    ''' dictionary.
    ''' </summary>
    Public Shared Function GetColFieldValue(FileName As String) As Dictionary(Of String, String)
        Dim dicRtn As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Dim MyCn As Data.Common.DbConnection = Nothing
        Try
            Dim StrCn As String = clsGlobal.StACam("DcCnn", "")
            Dim MyDc As New BrariTro.BrariTroCls(StrCn)
            MyDc.Init()
            Dim MyCm As Data.Common.DbCommand, Str As String = ""
            MyCn = MyDc.Pf.CreateConnection
            MyCn.ConnectionString = MyDc.CnnStr
            If MyCn.State = ConnectionState.Closed Then MyCn.Open()
            Str = "SELECT * FROM NCDATA WHERE FILENAME = @FILENAME"
            MyCm = MyCn.CreateCommand
            MyCm.CommandText = Str
            MyCm.Parameters.Add(BrariTro.clsDbPf.CreateParameter(MyCm, "@FILENAME", System.Data.DbType.String, 225, FileName))
            BrariTro.clsDbPf.CommandFix(MyCm)
            Dim DT As New System.Data.DataTable("NCDATA")
            DT.Load(MyCm.ExecuteReader)
            DT.AcceptChanges()
            If MyCn.State = ConnectionState.Open Then MyCn.Close()
            For Each DR As DataRow In DT.Rows
                For Each DC As DataColumn In DT.Columns
                    dicRtn.Add(DC.ColumnName, CStr(NZ(DR(DC.ColumnName), "")))
                Next
                Exit For
            Next
            Return dicRtn
        Catch ex As Exception
            If MyCn IsNot Nothing Then MyCn.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            ' If the failure happens partway through the loop, the dictionary returned can be
            ' partly filled.
            Return dicRtn
        End Try
    End Function
    ''' <summary>
    ''' Finds sKey by primary key in the LayCol table and returns its Caption. The key itself is
    ''' returned when there is no row or the caption is null. Rows.Find throws if LayCol has no
    ''' primary key.
    ''' </summary>
    Public Shared Function CCapFld(sKey As String) As String
        Dim sRtn As String = sKey
        Dim DR As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(sKey)
        If DR IsNot Nothing AndAlso IsDBNull(DR("Caption")) = False Then
            sRtn = CStr(DR("Caption"))
        End If
        Return sRtn
    End Function

#End Region

End Class
