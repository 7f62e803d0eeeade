Imports System.Data.OleDb

Public Class clsExcelOleDb
  ''' <summary>
  ''' Legge il file Excel indicato da cnnStr e lo converte in DataSet
  ''' </summary>
  Public Shared Function GetDsFromXls(cnnStr As String) As DataSet
    Dim hdr As Boolean = True

    ' With HDR=NO the provider returns the header row as data, so that row is turned into the
    ' captions and removed.
    If (cnnStr.IndexOf("HDR=NO", StringComparison.CurrentCultureIgnoreCase) > -1 Or
        cnnStr.IndexOf("HDR=0", StringComparison.CurrentCultureIgnoreCase) > -1) Then
      hdr = False
    End If

    Dim ds As New DataSet
    Using cnn As New OleDbConnection(cnnStr)
      Try
        cnn.Open()
        Dim dt As DataTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                                                      New Object() {Nothing, Nothing, Nothing, "TABLE"})

        ds.Tables.Add(dt)
        For Each row As DataRow In dt.Rows
          Dim tableName As String = row("TABLE_NAME").ToString()
          Using cmd As OleDbCommand = cnn.CreateCommand()
            cmd.CommandText = ("SELECT * FROM [" & tableName & "] ")
            Dim dtx As New DataTable(tableName)
            dtx.Load(cmd.ExecuteReader())

            ''Elimino la prima riga e si assume
            ''che sia l'intestazione dei campi
            If (Not hdr AndAlso dtx.Rows.Count > 0) Then
              For Each col As DataColumn In dtx.Columns
                col.Caption = dtx.Rows(0)(col.ColumnName).ToString
              Next
              dtx.Rows.RemoveAt(0)
              dtx.AcceptChanges()
            End If

            ds.Tables.Add(dtx)
          End Using
        Next

      Catch ex As Exception
        ' On error a message is shown and the error is passed on to the caller.
        MsgBox(ex.Message, MsgBoxStyle.Critical)
        Throw
      Finally
        cnn.Close()
        cnn.Dispose()
      End Try
    End Using

    Return ds
  End Function
End Class
