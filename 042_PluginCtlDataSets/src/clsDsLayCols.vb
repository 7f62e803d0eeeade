' Builds a DataSet named "LayCols" that holds grid layout settings for each column of the NcData
' table, with a LayCol table of per-column flags and styles and a child LayColCellAppearance table
' of appearance rules linked to it by Key. DataLoad first creates default rows from the columns of
' a fresh clsDsNcData, then merges a saved XML file from clsGlobal.GetFileLayCols over them, and
' then localizes names and forces fixed settings for certain system columns. DataLoadLocalize runs
' Clear, DataLoad and DicLayFill in that order. DicLayFill groups the appearance rows by Key into
' DicLay, reading them from clsGlobal.DsLayCols rather than from this instance.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.IO

<Serializable()> _
Public Class clsDsLayCols
  Inherits DataSet
  ''' <summary>
  ''' Maps a column Key to its appearance rules. It stays Nothing until DicLayFill runs, and a key
  ''' with no rules has no entry.
  ''' </summary>
  Public DicLay As Dictionary(Of String, List(Of LayColCellAppearance))

#Region "Serialization"
  ''' <summary>
  ''' The deserialization constructor does not call Initialize, so the tables come from the
  ''' serialized data only.
  ''' </summary>
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub
  <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
#End Region

#Region "Init"
  Public Sub New()
    MyBase.New()
    Initialize()
  End Sub

  ''' <summary>
  ''' Define datatables and relations and Initialize
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub Initialize()
    ' Any failure while building the schema is shown in a message box and not rethrown, which
    ' leaves the dataset with only the tables built so far.
    Try
      DataSetName = "LayCols"

      Dim _Column As DataColumn()
      Dim ParentColumn As DataColumn()
      Dim ChildColumn As DataColumn()
      Dim DtMain As DataTable
      Dim DtCellAppearance As DataTable
      Dim ParentTable As String
      Dim ChildTable As String
      Dim RelationName As String

      'DtMain
      '******
      DtMain = Tables.Add("LayCol")
      ' A MaxLength of 50 on these string columns makes the DataColumn reject longer values when
      ' they are assigned.
      DtMain.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute, 50))
      DtMain.Columns.Add(CreateDataColumn("Name", GetType(String), MappingType.Attribute, 50))
      DtMain.Columns.Add(CreateDataColumn("Datatype", GetType(String), MappingType.Attribute, 50))
      DtMain.Columns.Add(CreateDataColumn("Caption", GetType(String), MappingType.Attribute, 50))

      ' A MaxLength of -1 is the DataColumn default, so the non-string columns get no length
      ' limit.
      DtMain.Columns.Add(CreateDataColumn("System", GetType(Short), MappingType.Attribute, -1))
      DtMain.Columns.Add(CreateDataColumn("MultiLine", GetType(Short), MappingType.Attribute, -1)) '0-NONE,1-ENABLED,2-DISABLED          NOT ACTIV
      DtMain.Columns.Add(CreateDataColumn("CharacterCasing", GetType(Short), MappingType.Attribute, -1)) '0-NONE,1-LOWER,3-UPPER          
      DtMain.Columns.Add(CreateDataColumn("SortAlphaNumeric", GetType(Boolean), MappingType.Attribute, -1)) 'True,False                   

      DtMain.Columns.Add(CreateDataColumn("ActivationAdd", GetType(Short), MappingType.Attribute, -1)) '0-NONE,1-ENABLED,2-DISABLED        
      DtMain.Columns.Add(CreateDataColumn("StyleAdd", GetType(Short), MappingType.Attribute, -1))
      DtMain.Columns.Add(CreateDataColumn("ActivationEdit", GetType(Short), MappingType.Attribute, -1)) '0-NONE,1-ENABLED,2-DISABLED      
      DtMain.Columns.Add(CreateDataColumn("StyleEdit", GetType(Short), MappingType.Attribute, -1))

      DtMain.Columns.Add(CreateDataColumn("ActivationImp", GetType(Short), MappingType.Attribute, -1)) '0-NONE,1-ENABLED,2-DISABLED       
      DtMain.Columns.Add(CreateDataColumn("StyleImp", GetType(Short), MappingType.Attribute, -1))

      DtMain.Columns.Add(CreateDataColumn("RequiredPrt", GetType(Boolean), MappingType.Attribute, -1))

      DtMain.Columns.Add(CreateDataColumn("RequiredElc", GetType(Boolean), MappingType.Attribute, -1)) 'SECONDARY ELECTRIC SETTING
      DtMain.Columns.Add(CreateDataColumn("RequiredAsm", GetType(Boolean), MappingType.Attribute, -1)) 'SECONDARY ASSEMBLY SETTING
      DtMain.Columns.Add(CreateDataColumn("RequiredOrd", GetType(Boolean), MappingType.Attribute, -1)) 'SECONDARY ORDER SETTING
      DtMain.Columns.Add(CreateDataColumn("RequiredPrg", GetType(Boolean), MappingType.Attribute, -1))
      DtMain.Columns.Add(CreateDataColumn("RequiredSht", GetType(Boolean), MappingType.Attribute, -1))

      DtMain.Columns.Add(CreateDataColumn("DataSource", GetType(String), MappingType.Attribute, 255))
      DtMain.Columns.Add(CreateDataColumn("ValueMember", GetType(String), MappingType.Attribute, 50))
      DtMain.Columns.Add(CreateDataColumn("DisplayMember", GetType(String), MappingType.Attribute, 50))

      ' The primary key is only the first column, Key, so each NcData column name can appear once,
      ' and Merge matches saved rows to default rows on it.
      ReDim _Column(0)
      Dim ix As Integer
      For ix = 0 To _Column.Length - 1
        _Column(ix) = DtMain.Columns(ix)
      Next
      DtMain.PrimaryKey = _Column
      DtMain = Nothing

      'DtCellAppearance
      '****************
      DtCellAppearance = Tables.Add("LayColCellAppearance")
      DtCellAppearance.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute, 50))
      DtCellAppearance.Columns.Add(CreateDataColumn("Compare", GetType(String), MappingType.Attribute, 20))
      DtCellAppearance.Columns.Add(CreateDataColumn("Value", GetType(String), MappingType.Attribute))
      DtCellAppearance.Columns.Add(CreateDataColumn("BackColor", GetType(Integer), MappingType.Attribute))
      DtCellAppearance.Columns.Add(CreateDataColumn("ForeColor", GetType(Integer), MappingType.Attribute))

      ' The primary key is made of Key, Compare and Value, the first three columns, so the same
      ' column can have several rules as long as they differ in comparison or value.
      ReDim _Column(2)
      For ix = 0 To _Column.Length - 1
        _Column(ix) = DtCellAppearance.Columns(ix)
      Next
      DtCellAppearance.PrimaryKey = _Column
      DtCellAppearance = Nothing

      'relation
      '********
      ParentTable = "LayCol"
      ChildTable = "LayColCellAppearance"
      ' The child table name comes first, which gives "FK_LayColCellAppearance_LayCol".
      RelationName = String.Format("FK_{1}_{0}", ParentTable, ChildTable)
      ReDim ParentColumn(0)
      With Tables(ParentTable)
        ParentColumn(0) = .Columns(0)
      End With
      ReDim ChildColumn(0)
      With Tables(ChildTable)
        ChildColumn(0) = .Columns(0)
      End With
      ' Relations.Add creates a foreign key constraint by default, so an appearance row whose Key
      ' has no LayCol row is rejected while constraints are enforced.
      Relations.Add(RelationName, ParentColumn, ChildColumn)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' As CreateDataColumn with Type and MappingType
  ''' </summary>
  ''' <param name="columnName">-</param>
  ''' <param name="dataType">As System.Type</param>
  ''' <param name="type">As MappingType</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType) _
      As DataColumn

    ' This overload leaves MaxLength at its default of -1, so Value, BackColor and ForeColor have
    ' no length limit.
    Dim dc As DataColumn = New DataColumn(columnName, dataType)
    dc.ColumnMapping = type
    Return dc

  End Function

  Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, ByVal maxLength As Integer) _
      As DataColumn

    Dim dc As DataColumn = New DataColumn(columnName, dataType)
    dc.ColumnMapping = type
    dc.MaxLength = maxLength
    Return dc

  End Function
#End Region

#Region "Load"

  ''' <summary>
  ''' First Load All Columns in Dataset then overwrite with Xml
  ''' Xml with CellAppearance
  ''' </summary>
  Public Sub DataLoad()
    Try
      'MAIN
      '****
      Dim DbNcData As New clsDsNcData
      ' Adds one default LayCol row for each column of the NcData table, with the column name as
      ' Key and the column caption as Name.
      For Each Col As DataColumn In DbNcData.Tables("NcData").Columns
        Dim NewRow As DataRow = Tables(0).NewRow
        NewRow("Key") = Col.ColumnName
        NewRow("Name") = Col.Caption

        ' A String column with MaxLength 50 is shown as "String (50)", while an Int32 column with
        ' MaxLength -1 is shown as "Int32".
        If Col.MaxLength = -1 Then
          NewRow("Datatype") = String.Format("{0}", Col.DataType.Name)
        Else
          NewRow("Datatype") = String.Format("{0} ({1})", Col.DataType.Name, Col.MaxLength)
        End If

        NewRow("Caption") = System.DBNull.Value

        NewRow("System") = 0
        NewRow("MultiLine") = 0

        ' Text columns longer than 255 characters start with MultiLine set to 1.
        If Col.MaxLength > 255 Then NewRow("MultiLine") = 1

        NewRow("CharacterCasing") = 0
        NewRow("SortAlphaNumeric") = False

        NewRow("ActivationAdd") = 0
        NewRow("StyleAdd") = 0
        NewRow("ActivationEdit") = 0
        NewRow("StyleEdit") = 0

        NewRow("ActivationImp") = 0
        NewRow("StyleImp") = 0

        NewRow("RequiredPrt") = False
        NewRow("RequiredElc") = False
        NewRow("RequiredAsm") = False
        NewRow("RequiredOrd") = False
        NewRow("RequiredPrg") = False
        NewRow("RequiredSht") = False

        Tables(0).Rows.Add(NewRow)
      Next
      ' The second pass sets grid editor styles by lower-cased key. The Infragistics ColumnStyle
      ' values are stored in the Short columns through implicit conversion under Option Strict
      ' Off.
      For Each MyRow As DataRow In Tables(0).Rows
        Select Case MyRow("Key").ToString.ToLower
          Case "adresstext", "machineset", "material", "nestmode", "partnumber", "projectnumber"
            MyRow("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
            MyRow("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
            MyRow("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
          Case "dataarchive", "released"
            MyRow("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            MyRow("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            MyRow("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        End Select
      Next
      ' Marks the defaults as unchanged before the saved settings are merged over them.
      AcceptChanges()

      'IN-XML
      '******
      Dim DsSource As New clsDsLayCols
      Dim StrFile As String = clsGlobal.GetFileLayCols()
      ' Without the file, the defaults built above stay in place.
      If IO.File.Exists(StrFile) Then
        DsSource.ReadXml(StrFile)
        Merge(DsSource)
      End If
      DsSource = Nothing

      For Each MyRow As DataRow In Tables(0).Rows
        ' Name is overwritten on every load with the resource string from clsGlobal.Rm, so a Name
        ' saved in the XML is not kept. The key is passed as the second argument.
        MyRow("Name") = clsGlobal.Rm.GetString("Tables_NcData_Columns_" & MyRow("Key").ToString & "_Caption", MyRow("Key").ToString)
        If MyRow("Name").ToString.Length = 0 Then
          MyRow("Name") = MyRow("Key").ToString
        End If
        ' A Caption left as DBNull by the defaults gives an empty string here and takes the Name,
        ' while a caption saved in the XML survives.
        If MyRow("Caption").ToString.Length = 0 Then
          MyRow("Caption") = MyRow("Name")
        End If
        ' These assignments run after the merge, so the XML cannot change the fixed settings of
        ' these system columns. The System value is 1, 2, 3 or 4 depending on the key.
        Select Case MyRow("Key").ToString.ToLower
          Case "datatype"
            MyRow("System") = 1
            MyRow("MultiLine") = 0
            MyRow("ActivationAdd") = 0
            MyRow("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
            MyRow("ActivationEdit") = 0
            MyRow("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
            MyRow("ActivationImp") = 0
            MyRow("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList

            MyRow("RequiredPrt") = True
            MyRow("RequiredElc") = True
            MyRow("RequiredAsm") = True
            MyRow("RequiredOrd") = True
            MyRow("RequiredPrg") = True
            MyRow("RequiredSht") = True
          Case "filename", "programnumber"
            MyRow("System") = 1
            MyRow("MultiLine") = 0
            MyRow("ActivationAdd") = 0
            MyRow("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
            MyRow("ActivationEdit") = 1
            MyRow("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.Default
            MyRow("ActivationImp") = 1
            MyRow("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.Default

            MyRow("RequiredPrt") = True
            MyRow("RequiredElc") = True
            MyRow("RequiredAsm") = True
            MyRow("RequiredOrd") = True
            MyRow("RequiredPrg") = True
            MyRow("RequiredSht") = True
          Case "machine"
            MyRow("System") = 1
            MyRow("MultiLine") = 0
            MyRow("ActivationAdd") = 0
            MyRow("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
            MyRow("ActivationEdit") = 0
            MyRow("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
            MyRow("ActivationImp") = 0
            MyRow("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate

            MyRow("RequiredPrt") = True
            MyRow("RequiredElc") = True
            MyRow("RequiredAsm") = True
            MyRow("RequiredOrd") = True
            MyRow("RequiredPrg") = True
            MyRow("RequiredSht") = True
          Case "double01", "double02"
            MyRow("System") = 4
          Case "elecreffilename", "elecfamily"
            MyRow("System") = 3
          Case "elecprioritypart", "elecpriority"
            MyRow("System") = 3
          Case "neststatus"
            MyRow("System") = 2
        End Select
      Next

      ' Accepting again makes the merged and forced values the unchanged baseline, so later row
      ' states only reflect edits made after loading.
      AcceptChanges()

    Catch ex As Exception
      ' Errors are only shown and not rethrown, so DataLoadLocalize still goes on to DicLayFill
      ' after a failed load.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Clear And Load
  ''' </summary>
  Public Sub DataLoadLocalize()
    Try
      ' Clearing first is needed because re-adding a column row with the same Key would break the
      ' LayCol primary key.
      Clear()
      DataLoad()
      DicLayFill()

    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Localize Dataset
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Localize()
    Try
      Dim column As DataColumn
      ' Each column caption is looked up with a key such as
      ' "DataSet_LayCols_Table_LayCol_Column_Key_Caption", with the column name passed as the
      ' second argument.
      For Each table As DataTable In Tables
        For Each column In table.Columns
          column.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, table.TableName, column.ColumnName), column.ColumnName)
        Next
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "Cell Appearance Dictionary"
  Private Sub DicLayFill()
    DicLay = New Dictionary(Of String, List(Of LayColCellAppearance))
    Dim DrL2 As DataRow
    Dim DrA2() As DataRow
    Dim Keys As String
    Dim ListLayColCellAppearance As List(Of LayColCellAppearance)
    ' The rules are read from the shared clsGlobal.DsLayCols, so DicLay reflects that dataset and
    ' not necessarily this instance.
    Dim Dt2 As DataTable = clsGlobal.DsLayCols.Tables("LayColCellAppearance")
    ' With no rules DicLay is left as an empty dictionary, not Nothing.
    If Dt2.Rows.Count = 0 Then Return
    If Dt2.Rows.Count = 0 Then Return
    Dim Dview As DataView = Dt2.DefaultView
    ' ToTable with distinct set to True yields each Key once, so the Add below does not meet a
    ' duplicate key.
    Dim DtKeys As DataTable = Dview.ToTable(True, "Key")
    For Each DrL3 As DataRow In DtKeys.Rows
      Keys = DrL3("Key").ToString
      ListLayColCellAppearance = New List(Of LayColCellAppearance)
      Erase DrA2
      ' Single quotes are doubled to escape them in the filter, so O'Neil becomes 'O''Neil'.
      DrA2 = Dt2.Select(String.Format("key='{0}'", Keys.Replace("'", "''")))
      For Each DrL2 In DrA2
        ' Each matching row becomes one LayColCellAppearance, added in the order Select returns
        ' the rows.
        Dim LayColCellAp As LayColCellAppearance = New LayColCellAppearance(DrL2)
        ListLayColCellAppearance.Add(LayColCellAp)
      Next
      DicLay.Add(Keys, ListLayColCellAppearance)
    Next
  End Sub
#End Region

End Class
