' Defines a dataset named LOG with one table, ITEM, that holds log entries and is built in code
' rather than from a schema file. The public constructor builds the columns and key. Localize can
' then set column captions from the shared resource manager. DataLoad clears the dataset and reads
' it from an XML file, and DataSave commits pending changes and writes it back. Each step catches
' its own errors and shows them in a message box instead of throwing, so callers never see an
' exception.
Imports System.Data.OleDb
Imports System.Runtime.Serialization

''' <summary>
''' Tabella Log
''' </summary>
Public Class clsDsLog
  Inherits DataSet
#Region "Costruttori e gestori MyBase"

  ''' <summary>
  ''' The serialization constructor restores the dataset without calling Initialize, so the table
  ''' and columns come from the serialized data.
  ''' </summary>
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub

  <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, serializationFormatter:=True)>
  Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.GetObjectData(info, context)

  End Sub
#End Region
#Region "Costruttor"
  ''' <summary>
  ''' Costruttor
  ''' </summary>
  Public Sub New()
    MyBase.new()
    Initialize()
  End Sub
#End Region
#Region "Initialize"
  Private Sub Initialize()
    Try
      DataSetName = "LOG"
      Dim dtL As DataTable = Tables.Add("ITEM")
      dtL.Columns.Add(CreateDataColumn("ID", GetType(Integer), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("DATE", GetType(Date), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("STATUS", GetType(String), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("FILENAME", GetType(String), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("ORDERNUMBER", GetType(String), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("DRAWINGNUMBER", GetType(String), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("PARTNUMBER", GetType(String), MappingType.Element))
      dtL.Columns.Add(CreateDataColumn("INFO", GetType(String), MappingType.Element))
      ' The array has upper bound 1, so it holds two elements and the primary key is the pair ID
      ' and DATE. Two rows may share an ID if their DATE differs, but a repeated pair raises a
      ' constraint error.
      Dim pk(1) As DataColumn
      For i As Integer = 0 To pk.Length - 1
        pk(i) = dtL.Columns(i)
      Next
      dtL.PrimaryKey = pk
      dtL = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region
#Region "CreateDataColumn"
  Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
    Return New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
  End Function
  Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
    Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
  End Function
#End Region
#Region "Localize"
  Public Sub Localize()
    Try
      For Each dt As DataTable In Tables
        For Each dc As DataColumn In dt.Columns
          ' For column STATUS the key becomes "DataSet_LOG_Table_ITEM_Column_STATUS_Caption", and
          ' the column name itself is passed as the second argument.
          dc.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, dt.TableName, dc.ColumnName), dc.ColumnName)
        Next
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region
#Region "DataSave - DataLoad - UpdateCDataSet"
  ''' <summary>
  ''' Carica Dataset leggendo da file.
  ''' <para>Non gestisce update da altra connesione.</para>
  ''' </summary>
  Public Sub DataLoad(ByVal xmlFile As String)
    Try
      ' Clearing comes before the existence check, so a missing file leaves the dataset empty
      ' rather than holding the old rows.
      Me.Clear()
      If (System.IO.File.Exists(xmlFile)) Then Me.ReadXml(xmlFile)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Salva il Dataset in xlmFile.
  ''' <para>Non gestisce update da altra connesione.</para>
  ''' </summary>
  Public Sub DataSave(ByVal xmlFile As String)
    Try
      ' Marks every row unchanged before writing, so the dataset stops tracking edits once saved,
      ' even if the write that follows fails.
      Me.AcceptChanges()
      Me.WriteXml(xmlFile)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

End Class
