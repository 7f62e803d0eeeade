' Defines a DataSet named CtlFileDir with a single "Dirs" table of Dir, SubDir and Exes strings,
' each written to XML as an element. The constructor builds the schema. DataLoad then replaces the
' contents from an XML file, and Localize sets each column caption from the shared resource
' manager. Each of these three methods catches its own errors and shows them in a message box
' instead of passing them to the caller.
Imports MelneNorResources.MelneNorResourceManager

Public Class DsCtlFileDir
	Inherits DataSet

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
				Me.DataSetName = "CtlFileDir"
				Dim t As DataTable=tables.Add ( "Dirs" )

				t.Columns.Add(CreateDataColumn("Dir",GetType(String),MappingType.Element))
				t.Columns.Add(CreateDataColumn("SubDir",GetType(String),MappingType.Element))
				t.Columns.Add(CreateDataColumn("Exes",GetType(String),MappingType.Element))

				' The array has two slots, so the primary key is Dir plus SubDir and leaves out
				' Exes; a second row with the same Dir and SubDir is rejected.
				Dim fields(1) As DataColumn
				Dim i As Integer
				For i=0 To fields.Length - 1 
					fields(i) = t.Columns(i)
				Next
				t.PrimaryKey = fields
				t = Nothing
			Catch ex As Exception
				MsgBox(ex.ToString, MsgBoxStyle.Critical)
			End Try
		End Sub

		Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, _
			ByVal type As MappingType) As DataColumn

			Dim column As New DataColumn(columnName, dataType)
			column.ColumnMapping = type
			Return column
		End Function

	Public Sub DataLoad(xmlFile As String)

	Try

		' Clearing first means a missing file leaves the set empty instead of keeping old rows;
		' AcceptChanges then marks the read rows as unchanged.
		Me.clear()

		If System.IO.File.Exists(xmlFile ) Then
			Me.ReadXml(xmlFile)
		End If

		Me.AcceptChanges()

	Catch ex As Exception
		MsgBox(ex.ToString, MsgBoxStyle.Critical)
	End Try

	End Sub
		
	Public Sub Localize()
		Try
			Dim t As DataTable, c As DataColumn
			For Each t In Me.Tables
				For Each c In t.Columns
					c.Caption = clsGlobal.RmI.GetString _
				   (String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, t.TableName, c.ColumnName), _
				   c.ColumnName )
				Next
			Next
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

End Class
