' Builds a DataSet named TRANS holding one "transfer" table whose eight columns are all written as
' XML attributes, several with length limits. The parameterless constructor calls Initialize to
' create this schema, while the serialization constructor and GetObjectData defer entirely to
' DataSet, so a deserialized instance takes its tables from the stream instead. Localize replaces
' each column caption with a resource string looked up through clsGlobal.RmI.
Imports System.Runtime.Serialization
Imports System.Security.Permissions

<Serializable()> Public Class clsDsT
  Inherits DataSet

  Sub New()
    Initialize()
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
         ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
       ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub

  Private Sub Initialize()
    Try
      Me.DataSetName = "TRANS"
      Dim tblT As DataTable = Me.Tables.Add("transfer")
      tblT.Columns.Add(CreateDataColumn("GruppeID", GetType(Guid), System.Data.MappingType.Attribute))
      ' The MaxLength limit means a PDMID longer than 14 characters is rejected when it is
      ' assigned to a row.
      tblT.Columns.Add(CreateDataColumn("PDMID", GetType(String), System.Data.MappingType.Attribute, 14))
      tblT.Columns.Add(CreateDataColumn("Objekt", GetType(String), System.Data.MappingType.Attribute, 250))
      tblT.Columns.Add(CreateDataColumn("Version", GetType(String), System.Data.MappingType.Attribute, 2))
      tblT.Columns.Add(CreateDataColumn("Modus", GetType(Short), System.Data.MappingType.Attribute))
      tblT.Columns.Add(CreateDataColumn("Name", GetType(String), System.Data.MappingType.Attribute, 50))
      tblT.Columns.Add(CreateDataColumn("Filename", GetType(String), System.Data.MappingType.Attribute, 225))
      tblT.Columns.Add(CreateDataColumn("Machine", GetType(String), System.Data.MappingType.Attribute, 100))

      ' The array has one element, so only the first column, GruppeID, forms the primary key; each
      ' row's GruppeID must therefore be unique and non-null.
      Dim colP As DataColumn() = New DataColumn(0) {}
      For i As Integer = 0 To colP.Length - 1
        colP(i) = tblT.Columns(i)
      Next i
      tblT.PrimaryKey = colP
      ' Only drops the local reference; the table stays in Tables.
      tblT = Nothing


    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Function CreateDataColumn(ByVal columnName As String, _
  ByVal dataType As System.Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
    Dim column As DataColumn = New DataColumn(columnName, dataType)
    column.ColumnMapping = type
    column.MaxLength = maxLength
    Return column
  End Function

  Private Function CreateDataColumn(ByVal columnName As String, _
  ByVal dataType As System.Type, ByVal type As MappingType) As DataColumn
    Dim column As DataColumn = New DataColumn(columnName, dataType)
    column.ColumnMapping = type
    ' MaxLength keeps its default of -1, which places no length limit on the column.
    Return column
  End Function

  Public Sub Localize()
    Try
      For Each tbl As DataTable In Me.Tables
        For Each col As DataColumn In tbl.Columns
          ' For example, column PDMID looks up key
          ' DataSet_TRANS_Table_transfer_Column_PDMID_Caption, with the column name passed as the
          ' second argument.
          col.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, tbl.TableName, col.ColumnName), col.ColumnName)
        Next
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
