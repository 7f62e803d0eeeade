Imports System.Runtime.Serialization

''' <summary>
''' The ERP order book: one row per order line, the columns F1 to F9 of the workbook (F1 date,
''' F2 order number, F3 customer, F4 quantity, F5 file name, F6 multi-line text, F7, F8, F9 date).
''' </summary>
Public Class clsDsErp
  Inherits DataSet

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub

  Public Sub New()
    MyBase.New()
    DataSetName = "ERP"
    ' The table is named as the workbook's first sheet (OleDb names a sheet "Name$").
    Dim dt As DataTable = Tables.Add("Sheet1$")
    For i As Integer = 1 To 9
      dt.Columns.Add("F" & i, GetType(String))
    Next
  End Sub

  Public Sub Localize()
    Try
      For Each dt As DataTable In Tables
        For Each dc As DataColumn In dt.Columns
          dc.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, dt.TableName, dc.ColumnName), dc.ColumnName)
        Next
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the table from the workbook that cnnStr names, read by clsExcelOleDb: from the sheet of
  ''' the table's name, else from the first sheet, column by position. The table takes that sheet's
  ''' name, so it is written back into its own sheet.
  ''' </summary>
  Public Sub DataLoadFromXls(ByVal cnnStr As String)
    Clear()
    ' Tables(0) of the result lists the sheets; one table per sheet follows.
    Dim ds As DataSet = clsExcelOleDb.GetDsFromXls(cnnStr)
    If ds.Tables.Count < 2 Then Exit Sub
    Dim dtXls As DataTable = If(ds.Tables.IndexOf(Tables(0).TableName) > 0, ds.Tables(Tables(0).TableName), ds.Tables(1))
    Tables(0).TableName = dtXls.TableName
    For Each dr As DataRow In dtXls.Rows
      Tables(0).Rows.Add(dr.ItemArray.Take(Tables(0).Columns.Count).ToArray)
    Next
    AcceptChanges()
  End Sub

  ''' <summary>
  ''' The rows as XML (no schema), as stored in EXTRA.Memo01 and in the import log.
  ''' </summary>
  Public Function DsToString() As String
    Using sw As New IO.StringWriter
      WriteXml(sw)
      Return sw.ToString
    End Using
  End Function

  ''' <summary>
  ''' Replaces the rows with those of a DsToString text; an empty text leaves the tables empty.
  ''' </summary>
  Public Sub DsFromString(ByVal value As String)
    Clear()
    If value.Length > 0 Then
      Using sr As New IO.StringReader(value)
        ReadXml(sr, XmlReadMode.IgnoreSchema)
      End Using
    End If
    AcceptChanges()
  End Sub

End Class
