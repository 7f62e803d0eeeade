Imports System.Data.OleDb

Public Class clsExcelOleDb

    ''' <summary>
    ''' Holt für jedes Worksheet eine Datatable, HeaderText wird von erster Zeile übernommen, erste Zeile dann aus DT gelöscht
    ''' </summary>
    ''' <param name="cnnStr">Connection-String</param>
    ''' <returns>Datenset mit Tabellen je Worksheet</returns>
    Public Shared Function GetDsFromXls(ByVal cnnStr As String) As DataSet
        Dim hdr As Boolean = True

        ' "HDR=NO" or "HDR=0" anywhere in the string, in any case, means the first row comes back
        ' as data and is turned into captions below.
        If cnnStr.IndexOf("HDR=NO", StringComparison.CurrentCultureIgnoreCase) > -1 Or
           cnnStr.IndexOf("HDR=0", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            hdr = False
        End If

        Dim ds As New DataSet

        Using cnn As New OleDbConnection(cnnStr)
            Try
                cnn.Open()
                Dim dt As DataTable = cnn.GetOleDbSchemaTable(
                                OleDbSchemaGuid.Tables,
                                New Object() {Nothing, Nothing, Nothing, "TABLE"})
                ' The schema table is added first, so ds.Tables(0) lists the sheets and the sheet
                ' tables follow it.
                ds.Tables.Add(dt)
                For Each row As DataRow In dt.Rows
                    Dim sheetName As String = row("TABLE_NAME").ToString
                    Using cmd As OleDbCommand = cnn.CreateCommand()
                        ' Brackets are needed because sheet names end in "$" and may contain
                        ' spaces.
                        cmd.CommandText = "SELECT * FROM [" & sheetName & "] "
                        Dim tbl As DataTable = New DataTable(sheetName)
                        tbl.Load(cmd.ExecuteReader())

                        If hdr = False AndAlso tbl.Rows.Count > 0 Then
                            ' With HDR=NO the first row holds the column headers:
                            '   use it as the columns' captions
                            '   and then remove it as it is not data

                            For Each column As DataColumn In tbl.Columns
                                column.Caption = tbl.Rows(0)(column.ColumnName).ToString()
                            Next
                            tbl.Rows.RemoveAt(0)
                            tbl.AcceptChanges()
                        End If

                        ds.Tables.Add(tbl)
                    End Using
                Next
            Catch excExcelds As Exception
                MsgBox(excExcelds.Message, vbCritical)
                Throw
            Finally
                cnn.Close()
                cnn.Dispose()
            End Try
        End Using
        Return ds
    End Function
End Class
