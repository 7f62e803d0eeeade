' Builds a DataSet named "Nst" whose five tables copy their column layouts from the same-named or
' related tables of a DsNcData instance, then adds default values, composite primary keys and
' three relations. NestCfgOrd, NestCfgSheet and NcDataOrd also append every NcData column, and
' NestCfgOrd and NcDataOrd append an "XO"-prefixed copy of each NcData column. Localize can run
' only after the schema exists, because it reads the built tables and columns. Initialize,
' Localize and the column-list helpers catch exceptions and show them in a message box instead of
' throwing, so callers may get a partly built schema or an empty result.
Imports System.Runtime.Serialization
Imports JalleLia

<Serializable>
Public Class clsDsNstCfg
  Inherits DataSet

  Public Sub New()
    Initialize()
  End Sub

  ''' <summary>
  ''' Deserialize.
  ''' </summary>
  ''' <param name="info">information.</param>
  ''' <param name="context">context.</param>
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    ' Initialize is not called here, because the base DataSet restores the tables and relations
    ' from the serialized data.
    MyBase.New(info, context)
  End Sub

  ''' <summary>
  ''' Get Object Data.
  ''' </summary>
  ''' <param name="info">information</param>
  ''' <param name="context">context</param>
  <System.Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
  Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub

  Private Sub Initialize()
    Try
      DataSetName = "Nst"

      'Table Machine
      Dim dsData As New DsNcData
      With Tables.Add("Machine")
        For Each Col As DataColumn In dsData.Tables("Machine").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next

        ' The key is taken by position, so it is whichever column comes first in the DsNcData
        ' Machine table.
        Dim pk(0 To 0) As DataColumn
        For intDx As Integer = 0 To pk.Length - 1
          pk(intDx) = .Columns(intDx)
        Next
        .PrimaryKey = pk
      End With

      'Table NestCfg
      With Tables.Add("NestCfg")
        For Each Col As DataColumn In dsData.Tables("NestCfg").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next
        .Columns("CfgOffset").DefaultValue = 0
        .Columns("CfgPartdistance").DefaultValue = 0

        ' These first two columns are also the parent side of both NestCfg relations below, so
        ' their values must be unique per row.
        Dim pk(0 To 1) As DataColumn
        For intDx As Integer = 0 To pk.Length - 1
          pk(intDx) = .Columns(intDx)
        Next
        .PrimaryKey = pk
      End With

      'Table NestCfgOrd
      With Tables.Add("NestCfgOrd")
        For Each Col As DataColumn In dsData.Tables("NestCfgOrd").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next

        ' Columns.Add throws DuplicateNameException if an NcData column shares a name with a
        ' NestCfgOrd column, and the catch then leaves the remaining tables and relations unbuilt.
        For Each Col As DataColumn In dsData.Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next

        For Each Col As DataColumn In dsData.Tables("NcData").Columns
          ' The Contains check skips an "XO" name that already exists in the table, so this loop
          ' cannot raise a duplicate-name error.
          If Not .Columns.Contains("XO" & Col.ColumnName) Then
            .Columns.Add(CreateDataColumn("XO" & Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
          End If
        Next
        .Columns("CfgOrdDataType").DefaultValue = 0
        .Columns("CfgOrdPrtPriority").DefaultValue = 50
        .Columns("CfgOrdPrtCount").DefaultValue = 0
        .Columns("CfgOrdPrtPrgCount").DefaultValue = 0

        ' The key is the first five columns by position; if the NestCfgOrd source has fewer than
        ' five, leading NcData columns become part of the key.
        Dim pk(0 To 4) As DataColumn
        For intDx As Integer = 0 To pk.Length - 1
          pk(intDx) = .Columns(intDx)
        Next
        .PrimaryKey = pk
      End With

      'Table NestCfgSheet
      With Tables.Add("NestCfgSheet")
        For Each Col As DataColumn In dsData.Tables("NestCfgSheet").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next
        For Each Col As DataColumn In dsData.Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next
        .Columns("CfgSheetCount").DefaultValue = 0
        .Columns("CfgSheetWidth").DefaultValue = 0
        .Columns("CfgSheetHeight").DefaultValue = 0

        Dim pk(0 To 2) As DataColumn
        For intDx As Integer = 0 To pk.Length - 1
          pk(intDx) = .Columns(intDx)
        Next
        .PrimaryKey = pk
      End With

      'Table NcDataOrd
      With Tables.Add("NcDataOrd")
        ' OrdPrtDiff is added first, so it is column 0 here; that is why this key is chosen by
        ' column name rather than by position. A MaxLength of -1 means no length limit.
        .Columns.Add(CreateDataColumn("OrdPrtDiff", GetType(Integer), MappingType.Attribute, -1))

        For Each Col As DataColumn In dsData.Tables("NestOrd").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next

        For Each Col As DataColumn In dsData.Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
        Next

        For Each Col As DataColumn In dsData.Tables("NcData").Columns
          If Not .Columns.Contains("XO" & Col.ColumnName) Then
            .Columns.Add(CreateDataColumn("XO" & Col.ColumnName, Col.DataType, Col.ColumnMapping, Col.MaxLength))
          End If
        Next

        Dim pk(0 To 2) As DataColumn
        pk(0) = .Columns("OrdFilename")
        pk(1) = .Columns("OrdPrtFilename")
        pk(2) = .Columns("OrdAsmFilename")
        .PrimaryKey = pk
      End With

      'Relationen
      Dim parentTableName As String
      Dim childTableName As String
      Dim relname As String

      Dim parentCols() As DataColumn
      Dim childCols() As DataColumn

      parentTableName = "NestCfg"
      childTableName = "NestCfgOrd"
      ' With parent NestCfg and child NestCfgOrd, this yields "FK_NestCfgOrd_NestCfg".
      relname = String.Format("FK_{1}_{0}", parentTableName, childTableName)

      ' Columns are paired by position, so column 0 and column 1 of both tables must have matching
      ' types or Relations.Add throws. The relation also adds a foreign key constraint on the
      ' child table.
      ReDim parentCols(0 To 1)
      With Tables(parentTableName)
        parentCols(0) = .Columns(0)
        parentCols(1) = .Columns(1)
      End With
      ReDim childCols(0 To 1)
      With Tables(childTableName)
        childCols(0) = .Columns(0)
        childCols(1) = .Columns(1)
      End With
      Relations.Add(relname, parentCols, childCols)

      parentTableName = "NestCfg"
      childTableName = "NestCfgSheet"
      relname = String.Format("FK_{1}_{0}", parentTableName, childTableName)

      ReDim parentCols(0 To 1)
      With Tables(parentTableName)
        parentCols(0) = .Columns(0)
        parentCols(1) = .Columns(1)
      End With
      ReDim childCols(0 To 1)
      With Tables(childTableName)
        childCols(0) = .Columns(0)
        childCols(1) = .Columns(1)
      End With
      Relations.Add(relname, parentCols, childCols)

      ' This relation matches by the column named "Machine"; if either table lacks it, the lookup
      ' gives Nothing and Relations.Add throws.
      parentTableName = "Machine"
      childTableName = "NcDataOrd"
      relname = String.Format("FK_{1}_{0}", parentTableName, childTableName)

      ReDim parentCols(0 To 0)
      With Tables(parentTableName)
        parentCols(0) = .Columns("Machine")
      End With
      ReDim childCols(0 To 0)
      With Tables(childTableName)
        childCols(0) = .Columns("Machine")
      End With
      Relations.Add(relname, parentCols, childCols)


    Catch ex As Exception
      ' After an error, the tables and relations created so far remain, and the constructor still
      ' returns normally.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Only name, type, mapping and maximum length are carried over; defaults, nullability and other
  ''' settings of the source column are not copied.
  ''' </summary>
  Private Function CreateDataColumn(columnName As String, dataType As Type, type As MappingType, maxLength As Integer) As DataColumn
    Dim col As New DataColumn(columnName, dataType)
    col.ColumnMapping = type
    col.MaxLength = maxLength
    Return col
  End Function

  Sub Localize()
    Try
      For Each tbl As DataTable In Tables
        ' Matches NestCfg, NestCfgOrd and NestCfgSheet by a case-insensitive prefix, plus
        ' NcDataOrd, so the Machine table keeps its default captions.
        If tbl.TableName.StartsWith("NestCfg", StringComparison.CurrentCultureIgnoreCase) Or tbl.TableName = "NcDataOrd" Then
          For Each Col As DataColumn In tbl.Columns
            ' And binds tighter than OrElse, so this reads as Cfg-prefix OrElse (Ord-prefix And
            ' not "ordernumber"). For example, OrdFilename in NcDataOrd looks up
            ' "DataSet_Nst_Table_NcDataOrd_Column_OrdFilename_Caption", while a column named
            ' OrderNumber keeps its caption.
            If Col.ColumnName.StartsWith("Cfg", StringComparison.CurrentCultureIgnoreCase) OrElse Col.ColumnName.StartsWith("Ord", StringComparison.CurrentCultureIgnoreCase) And Not Col.ColumnName.ToLower = "ordernumber" Then
              Col.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, tbl.TableName, Col.ColumnName), Col.ColumnName)
            ElseIf Col.ColumnName.StartsWith("XO", StringComparison.CurrentCultureIgnoreCase) Then
            End If
          Next
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Function GetLstDataColumn(strTablename As String) As List(Of String)
    Dim lst As New List(Of String)
    Try
      Dim tblEdit As DataTable = Nothing
      ' An unknown name gives Nothing here, the loop then throws NullReferenceException, and after
      ' the message box the empty list is returned.
      tblEdit = Tables(strTablename)
      For Each Col As DataColumn In tblEdit.Columns
        lst.Add(Col.ColumnName)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
    Return lst
  End Function
  Public Function GetStrDataColumns(strTablename As String, Optional strAlias As String = "") As String
    Dim str As String = ""
    Try
      Dim lst As List(Of String) = GetLstDataColumn(strTablename)
      ' With alias "t" and columns A and B, the result is "t.A, t.B"; without an alias it is "A,
      ' B".
      If strAlias.Length > 0 Then
        For intDx As Integer = 0 To lst.Count - 1
          lst(intDx) = strAlias + "." + lst(intDx)
        Next
      End If
      ' An unknown table gives an empty list, so the result is an empty string.
      str = Join(lst.ToArray, ", ")
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
    Return str
  End Function
End Class
