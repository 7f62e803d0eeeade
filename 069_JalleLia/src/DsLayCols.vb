' Builds the grid column layout, one LayCol row for each column of the NcData table, plus cell
' appearance rules linked to those rows by Key. DataLoad makes default rows from the NcData
' schema, merges the saved layout file over them and then forces settings on certain keys.
' DataLoadLocalize is the full reload: it clears the set, runs DataLoad and rebuilds DicLay. The
' second step, DicLayFill, groups the appearance rows by key. Localize and LocalizeRelationName
' supply display text from the shared resource manager.
Imports Infragistics.Win.UltraWinGrid
Imports MelneNorResources.MelneNorResourceManager
Imports EvteVik.EvteVik
Imports MelneNor.Common

<Serializable()> _
Public Class DsLayCols
Inherits DataSet

''' <summary>
''' Stays Nothing until DicLayFill runs, which gives it a new dictionary on each call. It maps each
''' Key to the appearance rules built from that key's LayColCellAppearance rows.
''' </summary>
Public DicLay as Generic.Dictionary (Of String,Generic.List (Of LayColCellAppearance))

#Region "DataSet"
Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
	MyBase.New(info, context)
End Sub

<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
	MyBase.GetObjectData ( info , context )
End Sub

'''<summary>Create the DataSet</summary>
Public Sub New()
	Initialize
End Sub
	
Private Sub Initialize()
	Try
		Me.DataSetName = "LayCols"

		'LayCol
		Dim t1 As DataTable=tables.Add ( "LayCol" )
		t1.Columns.Add(CreateDataColumn("Key",GetType(System.String),MappingType.Attribute,50))
		t1.Columns.Add(CreateDataColumn("Name",GetType(System.String),MappingType.Attribute,50))
		t1.Columns.Add(CreateDataColumn("Datatype",GetType(System.String),MappingType.Attribute,50))
		t1.Columns.Add(CreateDataColumn("Caption", GetType(System.String), MappingType.Attribute, 50))

		t1.Columns.Add(CreateDataColumn("System",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("MultiLine",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("CharacterCasing",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("SortAlphaNumeric",GetType(System.Boolean),MappingType.Attribute,-1))

		t1.Columns.Add(CreateDataColumn("ActivationAdd",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("StyleAdd",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("ActivationEdit",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("StyleEdit",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("ActivationImp",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("StyleImp",GetType(System.Int16),MappingType.Attribute,-1))

		t1.Columns.Add(CreateDataColumn("RequiredPrt", GetType(System.Boolean), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("RequiredElc", GetType(System.Boolean), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("RequiredAsm", GetType(System.Boolean), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("RequiredOrd", GetType(System.Boolean), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("RequiredPrg", GetType(System.Boolean), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("RequiredSht", GetType(System.Boolean), MappingType.Attribute, -1))

		t1.Columns.Add(CreateDataColumn("DataSource", GetType(System.String), MappingType.Attribute, 255))
		t1.Columns.Add(CreateDataColumn("ValueMember" ,GetType(System.String),MappingType.Attribute,50))
		t1.Columns.Add(CreateDataColumn("DisplayMember", GetType(System.String), MappingType.Attribute, 50))
		t1.Columns.Add(CreateDataColumn("MaskInput", GetType(String), MappingType.Attribute, 255))
		t1.Columns.Add(CreateDataColumn("PercentCoreValue", GetType(System.Int32), MappingType.Attribute, -1))
		t1.Columns.Add(CreateDataColumn("ModeAdd",GetType(System.Int16),MappingType.Attribute,-1))
		t1.Columns.Add(CreateDataColumn("ModeCopy",GetType(System.Int16),MappingType.Attribute,-1))

		t1.Columns.Add(CreateDataColumn("DefaultValue", GetType(System.String), MappingType.Attribute, 2000))

		' With one slot, the key is Key alone. Each NcData column therefore has at most one row,
		' and Merge in DataLoad matches the file's rows to the default rows on it.
		Dim DCols(0) As DataColumn
		Dim i As Integer
				
		For i=0 To DCols.Length - 1 
			DCols(i) = t1.Columns(i)
		Next
		t1.PrimaryKey = DCols
		t1 = Nothing


		'ColumnAppearance
		Dim t2 As DataTable=tables.Add ( "LayColCellAppearance" )

		t2.Columns.Add(CreateDataColumn("Key",GetType(System.String),MappingType.Attribute,50))
		t2.Columns.Add(CreateDataColumn("Compare" ,GetType(System.String),MappingType.Attribute,20))
		t2.Columns.Add(CreateDataColumn("Value", GetType(System.String), MappingType.Attribute))
		t2.Columns.Add(CreateDataColumn("BackColor", GetType(System.Int32), MappingType.Attribute))
		t2.Columns.Add(CreateDataColumn("ForeColor", GetType(System.Int32), MappingType.Attribute))

		' Three slots make the key Key, Compare and Value. One column can hold many appearance
		' rules, but not two with the same compare and value.
		Dim a(2) As DataColumn
		For i=0 To a.Length - 1 
			a(i) = t2.Columns(i)
		Next
		t2.PrimaryKey = a
		t2 = Nothing
				
		'Relation
		Dim T1Name As String="LayCol"
		Dim T2Name As String="LayColCellAppearance"
		' The format puts the child table first, so the name is "FK_LayColCellAppearance_LayCol";
		' LocalizeRelationName splits such names on the underscore.
		Dim relName As String=string.Format("FK_{1}_{0}", T1Name, T2Name)

		Dim k(0), l(0) As DataColumn
		Dim it As DataTable=tables(T1Name)

		k(0)=it.Columns(0)
		it=Nothing

		it=Tables(T2Name)
		l(0)=it.Columns(0)
		it=Nothing

		' The parent is LayCol.Key and the child is LayColCellAppearance.Key. Adding the relation
		' this way also creates constraints, so an appearance row needs a LayCol row with the same
		' key.
		Relations.Add ( relName, k, l )

	Catch ex As Exception
		MsgBox(ex.ToString, MsgBoxStyle.Critical)
	End Try
End Sub

Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
	Dim column As New DataColumn(columnName, dataType)
	column.ColumnMapping = type
	Return column
End Function

Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
	Dim column As New DataColumn(columnName, dataType)
	column.ColumnMapping = type
	column.MaxLength = maxLength
	Return column
End Function

#End Region

''' <summary>
''' Runs in three stages that depend on their order: default rows from the NcData schema, then the
''' saved file merged over them, then names, captions and forced settings applied last so that
''' neither the defaults nor the file can change them. Any error stops the load and shows a message,
''' possibly with some rows already added.
''' </summary>
Public Sub DataLoad()
	Try

		Dim DsNc As New DsNcData

		For Each col As DataColumn In DsNc.Tables("NcData").Columns
			Dim NewRow As DataRow
			NewRow = Me.Tables(0).NewRow()
			NewRow("Key") = col.ColumnName
			NewRow("Name") = col.Caption
			If col.MaxLength = -1 Then
				NewRow("Datatype") = String.Format("{0}", col.DataType.Name)
			Else
				' For example, a String column with MaxLength 50 gives "String (50)"; with no
				' limit (-1) it gives just "String".
				NewRow("Datatype") = String.Format("{0} ({1})", col.DataType.Name, col.MaxLength)
			End If

			NewRow("Caption") = DBNull.Value

			NewRow("System") = 0
			NewRow("MultiLine") = 0
			' A column longer than 255, such as one of 2000, defaults to multi-line editing.
			If col.MaxLength > 255 Then NewRow("MultiLine") = 1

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

			NewRow("ModeAdd") = 0
			NewRow("ModeCopy") = 0

			NewRow("DefaultValue") = DBNull.Value

			Me.Tables(0).Rows.Add(NewRow)
		Next

		' These styles only shape the default rows; a saved file merged afterwards can still
		' replace them, except where the later pass forces a style.
		For Each Row As DataRow In Me.Tables(0).Rows
			Select Case Row.Item("Key").ToString.ToLower

				Case "adresstext", "machineset", "material", "nestmode", "partnumber", "projectnumber"

					Row.Item("StyleAdd") = ColumnStyle.DropDown
					Row.Item("StyleEdit") = ColumnStyle.DropDown
					Row.Item("StyleImp") = ColumnStyle.DropDown

				Case "dataarchive", "released"

					Row.Item("StyleAdd") = ColumnStyle.CheckBox
					Row.Item("StyleEdit") = ColumnStyle.CheckBox
					Row.Item("StyleImp") = ColumnStyle.CheckBox

			End Select
		Next

		' Accepting here makes the defaults the base state before the file is merged over them.
		Me.AcceptChanges()

		' A new DsLayCols gets the same schema from its constructor. Merge matches LayCol rows on
		' Key, so values from the file replace the defaults for known keys, and file rows with
		' other keys are added as new rows.
		Dim DsLayColsCust As New DsLayCols
		Dim XmlFileName As String = GetFileLayCols()

		If System.IO.File.Exists(XmlFileName) Then
			' A damaged file is only shown and skipped, so the names and forced settings below still
			' apply to the default rows.
			Try
				DsLayColsCust.ReadXml(XmlFileName)

				Me.Merge(DsLayColsCust)
			Catch ex As Exception
				MsgBox(ex.ToString, MsgBoxStyle.Critical)
			End Try

		End If

		DsLayColsCust = Nothing

		For Each Row As DataRow In Me.Tables(0).Rows

			' The name is always taken from the resources, replacing any name from the file; for
			' Key "Material" the lookup key is
			' "DataSet_Camman_Table_NcData_Columns_Material_Caption". Note "Columns" here, where
			' Localize uses "Column".
			Row.Item("Name") = clsGlobal.RmI.GetString _
				  (String.Format("DataSet_{0}_Table_{1}_Columns_{2}_Caption", "Camman", "NcData", Row.Item("Key").ToString), Row.Item("Key").ToString)

			If Row.Item("Name").ToString.Length = 0 Then
				Row.Item("Name") = Row.Item("Key").ToString
			End If
			' A null caption reads as an empty string, so only a caption saved in the file
			' survives; otherwise the caption copies the name.
			If Row.Item("Caption").ToString.Length = 0 Then
				Row.Item("Caption") = Row.Item("Name")
			End If

			' This pass runs after the merge, so the settings it forces win over the saved file.
			' Here System becomes 1 for datatype, programnumber, filename and machine, 2 for
			' neststatus and nestmode, 3 for the elec keys and 4 for double01 and double02.
			Select Case Row.Item("Key").ToString.ToLower

					' single Value
			Case "datatype" 
					Row.Item("System") = 1
					Row.Item("MultiLine") = 0
					' The activation ends at 0 unless it already reads as 0, whatever the file
					' held.
					If Not CInt(NZ(Row.Item("ActivationAdd"), 0)) = 0 Then Row.Item("ActivationAdd") = 0
					Row.Item("StyleAdd") = ColumnStyle.DropDownList
					Row.Item("StyleEdit") = ColumnStyle.DropDownList
					If Not CInt(NZ(Row.Item("ActivationImp"), 0)) = 0 Then Row.Item("ActivationImp") = 0
					Row.Item("StyleImp") = ColumnStyle.DropDownList
					Row.Item("RequiredPrt") = True
					Row.Item("RequiredElc") = True
					Row.Item("RequiredAsm") = True
					Row.Item("RequiredOrd") = True
					Row.Item("RequiredPrg") = True
					Row.Item("RequiredSht") = True
					Row.Item("ModeAdd") = 0
					Row.Item("ModeCopy") = 0
					Row.Item("DefaultValue") = DBNull.Value

					' multiValue
			Case "programnumber", "filename" 
					
					Row.Item("System") = 1
					Row.Item("MultiLine") = 0
					If Not CInt(NZ(Row.Item("ActivationAdd"), 0)) = 0 Then Row.Item("ActivationAdd") = 0
					Row.Item("StyleAdd") = ColumnStyle.EditButton
					' Edit and import activation are raised to 1 only when they read as 0, so
					' another non-zero value from the file is kept.
					If CInt(NZ(Row.Item("ActivationEdit"), 0)) = 0 Then Row.Item("ActivationEdit") = 1
					Row.Item("StyleEdit") = ColumnStyle.Default
					If CInt(NZ(Row.Item("ActivationImp"), 0)) = 0 Then Row.Item("ActivationImp") = 1
					Row.Item("StyleImp") = ColumnStyle.Default
					Row.Item("RequiredPrt") = True
					Row.Item("RequiredElc") = True
					Row.Item("RequiredAsm") = True
					Row.Item("RequiredOrd") = True
					Row.Item("RequiredPrg") = True
					Row.Item("RequiredSht") = True
					Row.Item("ModeAdd") = 0
					Row.Item("ModeCopy") = 0
					Row.Item("DefaultValue") = DBNull.Value

					' LKUP 1:n
			Case "machine" 
					
					Row.Item("System") = 1
					Row.Item("MultiLine") = 0
					If Not CInt(NZ(Row.Item("ActivationAdd"), 0)) = 0 Then Row.Item("ActivationAdd") = 0
					Row.Item("StyleAdd") = ColumnStyle.DropDownValidate
					Row.Item("StyleEdit") = ColumnStyle.DropDownValidate
					If Not CInt(NZ(Row.Item("ActivationImp"), 0)) = 0 Then Row.Item("ActivationImp") = 0
					Row.Item("StyleImp") = ColumnStyle.DropDownValidate
					Row.Item("RequiredPrt") = True
					Row.Item("RequiredElc") = True
					Row.Item("RequiredAsm") = True
					Row.Item("RequiredOrd") = True
					Row.Item("RequiredPrg") = True
					Row.Item("RequiredSht") = True

					' ModeAdd and ModeCopy are filled only when null. A row added from the file
					' without these attributes gets 0, while a saved value stays.
					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

					' LKUP 1:1 Datafield
			Case "double01", "double02"
					
					Row.Item("System") = 4

					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

					' LKUP 1:1
			Case "elecreffilename", "elecfamily"
					
					Row.Item("System") = 3

					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

					' LKUP SET
			Case "elecprioritypart", "elecpriority"
					
					Row.Item("System") = 3

					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

					' Status
			Case "neststatus"
					
					Row.Item("System") = 2

					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

					' Status
			Case "nestmode"
					
					Row.Item("System") = 2
					Row.Item("StyleAdd") = ColumnStyle.DropDownValidate
					Row.Item("StyleEdit") = ColumnStyle.DropDownValidate
					Row.Item("StyleImp") = ColumnStyle.DropDownValidate

					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

			Case Else
					If Row.Item("ModeAdd") Is DBNull.Value Then Row.Item("ModeAdd") = 0
					If Row.Item("ModeCopy") Is DBNull.Value Then Row.Item("ModeCopy") = 0

			End Select
		Next


		' Accepting again makes the forced values part of the loaded state, so they are not
		' reported as pending changes.
		Me.AcceptChanges()

	Catch ex As Exception
		MsgBox(ex.ToString, MsgBoxStyle.Critical)
	End Try
End Sub

''' <summary>
''' Clear is needed because Key is the primary key: a second DataLoad over existing rows would hit
''' duplicate keys. Errors are thrown on to the caller.
''' </summary>
Public Sub DataLoadLocalize()
	Try
		Clear()
		DataLoad()

		DicLayFill()

	Catch ex As Exception
		Throw
	End Try
End Sub

Public Sub Localize()
	Try
		For Each t As DataTable In Me.Tables
			For Each c As DataColumn In t.Columns
				c.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, t.TableName, c.ColumnName),
																		c.ColumnName)
			Next
		Next
	Catch ex As Exception
		MsgBox(ex.ToString, MsgBoxStyle.Critical)
	End Try
End Sub

''' <summary>
''' For example, with no resource text, "FK_LayColCellAppearance_LayCol" splits into FK,
''' LayColCellAppearance and LayCol and gives "LayCol 1 - ∞ LayColCellAppearance". A name with fewer
''' than three parts fails the index and is returned unchanged.
''' </summary>
Public Function LocalizeRelationName(relationName As String) As String
	Try
		Dim s As String = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Relation_{1}_Caption", Me.DataSetName, relationName), "")

		If s.Length = 0 Then
			Dim ar () As String = relationName.Split("_"c)
			s = ar(2) & " 1 - ∞ " & ar(1)
		End If

		Return s

	Catch ex As Exception
		Return relationName
	End Try
End Function

''' <summary>
''' With no appearance rows, DicLay is left as an empty dictionary rather than Nothing.
''' </summary>
Private Sub DicLayFill()
	DicLay = New Generic.Dictionary(Of String, Generic.List(Of LayColCellAppearance))

	Dim atTable As DataTable = Me.Tables("LayColCellAppearance")

	If atTable.Rows.Count = 0 OrElse atTable.Rows.Count = 0 Then Return

	' The distinct view gives each key once, so every key is added a single time.
	Dim keyTable As DataTable = atTable.DefaultView.ToTable(True, "Key")

	For Each r As DataRow In keyTable.Rows

		Dim AtList As New Generic.List(Of LayColCellAppearance)
		' Doubling single quotes keeps the filter well formed; a key O'Neil becomes key='O''Neil'.
		Dim at() As DataRow = atTable.Select("key='" & r("Key").ToString.Replace("'", "''") & "'")
		For Each Row As DataRow In at
			AtList.Add(New LayColCellAppearance(Row))
		Next

		DicLay.Add(r("Key").ToString, AtList)
	Next


End Sub

End Class
