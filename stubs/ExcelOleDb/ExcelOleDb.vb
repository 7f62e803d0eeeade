' Stand-in for the Access engine's Excel driver behind System.Data.OleDb (OleDbConnection with
' "Extended Properties=Excel ...;HDR=YES|NO"). Mono has no OleDb: its OleDbConnection throws
' NotImplementedException, even from its finalizer. These classes of the same names stand in the
' global namespace, which Visual Basic searches before the file's "Imports System.Data.OleDb", so
' the parts that reference this project reach them with their code unchanged. The workbook is read
' by ClosedXML (Open XML content, whatever its extension): each sheet is a table "Name$" of text
' columns, named after the first row (HDR=YES) or F1, F2, ... (HDR=NO).
Imports System.Data.Common
Imports System.IO
Imports ClosedXML.Excel

Public NotInheritable Class OleDbSchemaGuid
  Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
End Class

Public Class OleDbConnection
  Implements IDisposable

  Private ReadOnly _File As String
  Private ReadOnly _Hdr As Boolean = True
  Private _Wb As XLWorkbook

  Public Sub New(connectionString As String)
    Dim csb As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
    Dim v As Object = Nothing
    If csb.TryGetValue("Data Source", v) Then _File = CStr(v).Trim.Trim(""""c).Replace("\"c, Path.DirectorySeparatorChar)
    If csb.TryGetValue("Extended Properties", v) Then
      Dim ep As String = CStr(v).Replace(" ", "").ToUpperInvariant
      _Hdr = Not (ep.Contains("HDR=NO") OrElse ep.Contains("HDR=0"))
    End If
  End Sub

  Public Sub Open()
    If String.IsNullOrEmpty(_File) OrElse Not File.Exists(_File) Then Throw New FileNotFoundException(String.Format("Could not find file '{0}'.", _File), _File)
    Using fs As New FileStream(_File, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
      _Wb = New XLWorkbook(fs)
    End Using
  End Sub

  ''' <summary>The sheets as TABLE_NAME "Name$" (TABLE_TYPE "TABLE"), in the workbook's order.</summary>
  Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
    Dim dt As New DataTable("Tables")
    dt.Columns.Add("TABLE_NAME", GetType(String))
    dt.Columns.Add("TABLE_TYPE", GetType(String))
    For Each ws In _Wb.Worksheets
      dt.Rows.Add(ws.Name & "$", "TABLE")
    Next
    Return dt
  End Function

  Public Function CreateCommand() As OleDbCommand
    Return New OleDbCommand(Me)
  End Function

  ''' <summary>A sheet's used rows as text; empty rows are left out.</summary>
  Friend Function ReadSheet(name As String) As DataTable
    Dim ws As IXLWorksheet = _Wb.Worksheet(name.TrimEnd("$"c))
    Dim dt As New DataTable(name)
    Dim rows = ws.RowsUsed.ToList
    Dim last As Integer = If(ws.LastColumnUsed Is Nothing, 0, ws.LastColumnUsed.ColumnNumber)
    For c As Integer = 1 To last
      Dim caption As String = If(_Hdr AndAlso rows.Count > 0, rows(0).Cell(c).GetFormattedString, "")
      dt.Columns.Add(If(caption.Length = 0 OrElse dt.Columns.Contains(caption), "F" & c, caption), GetType(String))
    Next
    For Each r In rows.Skip(If(_Hdr, 1, 0))
      dt.Rows.Add(Enumerable.Range(1, last).Select(Function(c) CObj(If(r.Cell(c).IsEmpty, DBNull.Value, r.Cell(c).GetFormattedString))).ToArray)
    Next
    Return dt
  End Function

  Public Sub Close()
    _Wb?.Dispose()
    _Wb = Nothing
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Close()
  End Sub
End Class

Public Class OleDbCommand
  Implements IDisposable

  Private ReadOnly _Cnn As OleDbConnection
  Public Property CommandText As String = ""

  Friend Sub New(cnn As OleDbConnection)
    _Cnn = cnn
  End Sub

  ''' <summary>Runs "SELECT * FROM [Name$]", the one statement the callers send.</summary>
  Public Function ExecuteReader() As IDataReader
    Dim m = Text.RegularExpressions.Regex.Match(CommandText, "^\s*SELECT\s+\*\s+FROM\s+\[([^\]]+)\]\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
    If Not m.Success Then Throw New NotSupportedException("The Excel driver stand-in runs only SELECT * FROM [Sheet$]: " & CommandText)
    Return _Cnn.ReadSheet(m.Groups(1).Value).CreateDataReader
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
  End Sub
End Class
