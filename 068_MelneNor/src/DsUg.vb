''' <summary>
''' Builds a DataSet that stores grid layout settings as XML: a Grid table of grid-wide spacing and
''' appearance values, a Band table keyed per grid, and a Column table keyed per band, linked by two
''' nested relations. The parameterless constructor runs Initialize to build this schema, and the
''' deserialization constructor lets DataSet restore it instead. Localize sets a caption, and
''' DataLoad and DataSave move the data between the schema and the file named by XmlFile. Every
''' column is mapped as an XML attribute, so each row becomes one element, with its child rows
''' written inside it.
''' </summary>
<Serializable()>
Public Class DsUg
    Inherits DataSet
    ''' <summary>
    ''' Creates an empty instance with the full schema. Initialize must run here because no tables
    ''' exist until it does.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Initialize()
    End Sub
    ''' <summary>
    ''' The base constructor restores the schema and rows from the serialized data, so Initialize is
    ''' not called here. Calling it as well would try to add the Grid, Band and Column tables a
    ''' second time, and DataSet rejects duplicate table names.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
    ''' <summary>
    ''' Leaves all serialization to DataSet, pairing with the protected constructor above. The
    ''' attribute demands serialization-formatter permission from callers.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
    ''' <summary>
    ''' Adds the three tables, their primary keys and the two relations, in that order. The
    ''' relations look up key columns by name and need the tables to exist first. Parent key columns
    ''' must also be unique, which the primary keys set before them guarantee.
    ''' </summary>
    Private Sub Initialize()
        Try
            ' The name becomes the root element written by DataSave. Localize also builds it into
            ' its resource key, so "Ug" appears in every caption key.
            Me.DataSetName = "Ug"
            ' One row per grid, identified by Key alone.
            Dim tabUgGrid As DataTable = Tables.Add("Grid")
            ' Key must stay the first column added, because the primary-key loop below takes the
            ' leading columns by position.
            tabUgGrid.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("CellSpacing", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSpacingAfter", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSpacingBefore", GetType(Int16), MappingType.Attribute))
            ' Each Has flag is followed by the same ten appearance values: colors as Integer, font
            ' flags, size and alignments as Int16, and the font name as String. The same block
            ' repeats for the header, alternate row, row and row selector prefixes.
            tabUgGrid.Columns.Add(CreateDataColumn("HasAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("Appearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HasHeaderAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HeaderAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HasRowAlternateAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAlternateAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HasRowAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("HasRowSelectorAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgGrid.Columns.Add(CreateDataColumn("RowSelectorAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            ' In VB, Dim x(0) gives one element, so the loop copies only column 0. For Band, (1)
            ' copies Key and Band, and for Column, (2) copies Key, Band and Name. Inserting or
            ' reordering Add calls above therefore silently changes each key.
            Dim tabUgGrid_PrimaryKey(0) As DataColumn
            For index = 0 To tabUgGrid_PrimaryKey.Length - 1
                tabUgGrid_PrimaryKey(index) = tabUgGrid.Columns(index)
            Next
            tabUgGrid.PrimaryKey = tabUgGrid_PrimaryKey

            ' Keyed by Key plus Band, so the same band name can appear once under each grid.
            Dim tabUgBand As DataTable = Tables.Add("Band")
            tabUgBand.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute))
            tabUgBand.Columns.Add(CreateDataColumn("Band", GetType(String), MappingType.Attribute))
            tabUgBand.Columns.Add(CreateDataColumn("Hidden", GetType(Boolean), MappingType.Attribute))
            tabUgBand.Columns.Add(CreateDataColumn("RowLayoutStyle", GetType(Int16), MappingType.Attribute))
            tabUgBand.Columns.Add(CreateDataColumn("RowLayoutLabelPosition", GetType(Int16), MappingType.Attribute))
            tabUgBand.Columns.Add(CreateDataColumn("RowLayoutLabelStyle", GetType(Int16), MappingType.Attribute))
            Dim tabUgBand_PrimaryKey(1) As DataColumn
            For index = 0 To tabUgBand_PrimaryKey.Length - 1
                tabUgBand_PrimaryKey(index) = tabUgBand.Columns(index)
            Next
            tabUgBand.PrimaryKey = tabUgBand_PrimaryKey

            ' Keyed by Key, Band and Name, so column names are unique only within one band of one
            ' grid.
            Dim tabUgColumn As DataTable = Tables.Add("Column")
            tabUgColumn.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("Band", GetType(String), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("Name", GetType(String), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("Hidden", GetType(Boolean), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("VisiblePosition", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("Width", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("LabelPosition", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("LabelSpan", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("OriginX", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("OriginY", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("SpanX", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("SpanY", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("ActualCellSizeHeight", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("ActualCellSizeWidth", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("ActualLabelSizeHeight", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("ActualLabelSizeWidth", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HasCellAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("CellAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HasHeaderAppearance", GetType(Boolean), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_BackColor", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Bold", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Italic", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Name", GetType(String), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_SizeInPoints", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Strikeout", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Underline", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_ForeColor", GetType(Integer), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_TextHAlign", GetType(Int16), MappingType.Attribute))
            tabUgColumn.Columns.Add(CreateDataColumn("HeaderAppearance_TextVAlign", GetType(Int16), MappingType.Attribute))
            Dim tabUgColumn_PrimaryKey(2) As DataColumn
            For index = 0 To tabUgColumn_PrimaryKey.Length - 1
                tabUgColumn_PrimaryKey(index) = tabUgColumn.Columns(index)
            Next
            tabUgColumn.PrimaryKey = tabUgColumn_PrimaryKey

            ' The same variables are reused for both relations. Each relation is built from a
            ' parent table, a child table and matching column arrays.
            Dim ParentTableName, ChildTableName, RelationName As String
            Dim ParentColumn(), ChildColumn() As DataColumn
            ParentTableName = "Grid"
            ChildTableName = "Band"
            ' This gives "FK_Band_Grid" here and "FK_Column_Band" for the second relation.
            RelationName = "FK_" & ChildTableName & "_" & ParentTableName
            ReDim ParentColumn(0)
            With Me.Tables(ParentTableName)
                ParentColumn(0) = .Columns("Key")
            End With
            ReDim ChildColumn(0)
            With Me.Tables(ChildTableName)
                ChildColumn(0) = .Columns("Key")
            End With
            ' With this overload, Relations.Add also creates constraints, so a Band row whose Key
            ' matches no Grid row is rejected. Nested makes WriteXml write Band elements inside
            ' their Grid element, and ReadXml expects that same layout.
            Me.Relations.Add(RelationName, ParentColumn, ChildColumn).Nested = True

            ParentTableName = "Band"
            ChildTableName = "Column"
            RelationName = "FK_" & ChildTableName & "_" & ParentTableName
            ' ReDim without Preserve makes a fresh two-element array. The one-element arrays from
            ' the first relation are not reused.
            ReDim ParentColumn(1)
            With Me.Tables(ParentTableName)
                ParentColumn(0) = .Columns("Key")
                ParentColumn(1) = .Columns("Band")
            End With
            ReDim ChildColumn(1)
            With Me.Tables(ChildTableName)
                ChildColumn(0) = .Columns("Key")
                ChildColumn(1) = .Columns("Band")
            End With
            ' A Column row must match both Key and Band of an existing Band row. Column elements
            ' are then written inside their Band element.
            Me.Relations.Add(RelationName, ParentColumn, ChildColumn).Nested = True
        Catch e As Exception
            ' Any failure is shown in a modal critical message box and is not rethrown. The
            ' constructor then finishes with whatever tables and relations were added before the
            ' error.
            MsgBox(e.ToString, vbCritical + vbOKOnly + vbApplicationModal + vbDefaultButton1, vbNullString)
        End Try
    End Sub
    ''' <summary>
    ''' The mapping argument sets how WriteXml and ReadXml treat the column. Every call here passes
    ''' Attribute.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
        Dim column As DataColumn = New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        Return column
    End Function
    ''' <summary>
    ''' Sets only the caption of Grid.Key and leaves the rest unchanged. It can be called at any
    ''' time after construction, because it only reads the schema.
    ''' </summary>
    Public Sub Localize()
        Try
            Dim tableVar As DataTable
            Dim columnVar As DataColumn
            For Each tableVar In Tables
                If tableVar.TableName = "Grid" Then
                    For Each columnVar In tableVar.Columns
                        If columnVar.ColumnName = "Key" Then
                            ' With DataSetName "Ug", the lookup key is
                            ' "DataSet_Ug_Table_Grid_Column_Key_Caption". The column name itself
                            ' is passed as the second argument.
                            columnVar.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, tableVar.TableName, columnVar.ColumnName), columnVar.ColumnName)
                            Exit For
                        End If
                    Next
                    ' Leaves the table loop as soon as Grid has been handled, whether or not a Key
                    ' column was found.
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Errors are only displayed, so a failed lookup leaves the caption as it was.
            MsgBox(ex.ToString, vbCritical + vbOKOnly + vbApplicationModal + vbDefaultButton1, vbNullString)
        End Try
    End Sub

    ''' <summary>
    ''' Path used by both DataLoad and DataSave. It stays Nothing until XmlFile is set.
    ''' </summary>
    Private _XmlFile As String
    Public Property XmlFile() As String
        Get
            XmlFile = _XmlFile
        End Get
        Set(ByVal value As String)
            _XmlFile = value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing when the file is absent, including when XmlFile was never set, because
    ''' File.Exists returns False for Nothing.
    ''' </summary>
    Public Sub DataLoad()
        If IO.File.Exists(_XmlFile) Then
            ' Rows are read into the schema built by Initialize. The nested relations decide how
            ' child elements map to Band and Column rows.
            Me.ReadXml(_XmlFile)
            ' Marks all loaded rows Unchanged, so HasChanges and GetChanges then report only edits
            ' made after loading.
            Me.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Writes the current rows to XmlFile, overwriting the file. Unlike DataLoad, it does not check
    ''' the path first.
    ''' </summary>
    Public Sub DataSave()
        Me.WriteXml(_XmlFile)
    End Sub

End Class
