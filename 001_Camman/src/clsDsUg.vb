''' <summary>
''' Builds the schema of an untyped DataSet named Ug that stores grid layouts as three nested
''' tables, Grid, Band and Column, and reads and writes them as XML. The public constructor builds
''' the schema once. A caller then sets XmlFile and calls DataLoad to read the file when it exists,
''' and DataSave to write it back, which happens only while clsGlobal.LayoutSave is on. Grid rows
''' are keyed by Key, Band rows by Key plus Band, and Column rows by Key, Band and Name. Two nested
''' relations carry Key down from Grid to Band and Key plus Band down to Column, so each column
''' element is written inside its band and each band inside its grid.
''' </summary>
<Serializable()> Public Class clsDsUg
   Inherits DataSet
   ''' <summary>
   ''' Holds the path shared by DataLoad and DataSave. It stays Nothing until XmlFile is set, and
   ''' File.Exists then returns False, so DataLoad does nothing.
   ''' </summary>
   Private _XmlFile As String

   ''' <summary>
   ''' Runs when a serialized instance is rebuilt. The base DataSet constructor restores tables,
   ''' relations and rows from info, and Initialize is not called on this path.
   ''' </summary>
   Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

   ''' <summary>
   ''' Hands serialization straight to DataSet. The attribute demands the SerializationFormatter
   ''' permission from callers.
   ''' </summary>
   <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
   Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)
   End Sub

   ''' <summary>
   ''' Builds the empty schema only. No rows exist until DataLoad reads a file or a caller adds
   ''' them.
   ''' </summary>
   Public Sub New()
      Initialize()
   End Sub

   ''' <summary>
   ''' Creates the tables and their primary keys before the relations, because each relation looks
   ''' up tables and columns by name and needs them to exist. Every column is mapped as an XML
   ''' attribute, so each row is written as one element that carries its values as attributes. On
   ''' any exception the text is shown in a critical message box and the schema is left as far as it
   ''' got, instead of the exception leaving the constructor.
   ''' </summary>
   Private Sub Initialize()
      Try
         ' The set name becomes the XML root element and is also part of the resource key built in
         ' Localize.
         DataSetName = "Ug"

         Dim xDt As DataTable
         xDt = Me.Tables.Add("Grid")
         ' Key must stay the first column, because the primary key below is taken by position
         ' starting at column 0.
         xDt.Columns.Add(CreateDataColumn("Key", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellSpacing", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSpacingAfter", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSpacingBefore", GetType(System.Int16), System.Data.MappingType.Attribute))

         ' Each appearance group is a Has flag followed by back color, font parts, fore color and
         ' two alignments. The same eleven-column layout repeats for header, alternate row, row
         ' and row selector.
         xDt.Columns.Add(CreateDataColumn("HasAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         ' Colors are stored as Int32, and the font flags such as Bold as Int16 numbers rather
         ' than Boolean, so readers must convert them.
         xDt.Columns.Add(CreateDataColumn("Appearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Appearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("HasHeaderAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("HasRowAlternateAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAlternateAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("HasRowAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("HasRowSelectorAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowSelectorAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         ' keys(0) declares a one-element array, so the primary key is Key alone. Adding a second
         ' Grid row with an existing Key raises a ConstraintException.
         Dim keys(0) As DataColumn
         For i As Integer = 0 To keys.Length - 1
            keys(i) = xDt.Columns(i)
         Next
         xDt.PrimaryKey = keys

         ' Band rows are tied to a grid through Key, and Band tells apart the bands of one grid.
         xDt = Me.Tables.Add("Band")
         xDt.Columns.Add(CreateDataColumn("Key", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Band", GetType(System.String), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("Hidden", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowLayoutStyle", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowLayoutLabelPosition", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("RowLayoutLabelStyle", GetType(System.Int16), System.Data.MappingType.Attribute))

         ' keys0(1) has two elements, Key and Band. For example, (G1, B0) and (G1, B1) can both
         ' exist, but a second (G1, B0) is rejected.
         Dim keys0(1) As DataColumn
         For i As Integer = 0 To keys0.Length - 1
            keys0(i) = xDt.Columns(i)
         Next
         xDt.PrimaryKey = keys0

         xDt = Me.Tables.Add("Column")
         xDt.Columns.Add(CreateDataColumn("Key", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Band", GetType(System.String), System.Data.MappingType.Attribute))

         ' Name is the third column, so it completes the three-part primary key built below.
         ' Moving it would change the key.
         xDt.Columns.Add(CreateDataColumn("Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Hidden", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("VisiblePosition", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("Width", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("LabelPosition", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("LabelSpan", GetType(System.Int32), System.Data.MappingType.Attribute))

         ' The origin, span and actual size values are plain Int32 columns with no range checks in
         ' this class.
         xDt.Columns.Add(CreateDataColumn("OriginX", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("OriginY", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("SpanX", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("SpanY", GetType(System.Int32), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("ActualCellSizeHeight", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("ActualCellSizeWidth", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("ActualLabelSizeHeight", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("ActualLabelSizeWidth", GetType(System.Int32), System.Data.MappingType.Attribute))

         ' Column rows carry two appearance groups, cell and header, in the same layout as the
         ' Grid groups.
         xDt.Columns.Add(CreateDataColumn("HasCellAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("CellAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         xDt.Columns.Add(CreateDataColumn("HasHeaderAppearance", GetType(System.Boolean), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Bold", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Italic", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Name", GetType(System.String), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_SizeInPoints", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Strikeout", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_DataFont_Underline", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_TextHAlign", GetType(System.Int16), System.Data.MappingType.Attribute))
         xDt.Columns.Add(CreateDataColumn("HeaderAppearance_TextVAlign", GetType(System.Int16), System.Data.MappingType.Attribute))

         ' keys1(2) covers columns 0 to 2, that is Key, Band and Name. One column name can
         ' therefore appear once per band of each grid.
         Dim keys1(2) As DataColumn
         For i As Integer = 0 To keys1.Length - 1
            keys1(i) = xDt.Columns(i)
         Next
         xDt.PrimaryKey = keys1

         Dim parentTableName As String
         Dim childTableName As String

         Dim relationName As String
         Dim parentColumns() As System.Data.DataColumn
         Dim childColumns() As System.Data.DataColumn

         ' Grid.Key is the parent of Band.Key. With Nested set, WriteXml places each Band element
         ' inside its Grid element, and ReadXml maps that nesting back to rows.
         parentTableName = "Grid"
         childTableName = "Band"
         relationName = "FK_" & childTableName & "_" & parentTableName
         ReDim parentColumns(0)

         With Me.Tables(parentTableName)
            parentColumns(0) = .Columns("Key")
         End With
         ReDim childColumns(0)

         With Me.Tables(childTableName)
            childColumns(0) = .Columns("Key")
         End With

         ' This overload of Relations.Add also creates a foreign key constraint. A Band row whose
         ' Key has no Grid row is rejected while constraints are enforced.
         Me.Relations.Add(relationName, parentColumns, childColumns).Nested = True

         parentTableName = "Band"
         childTableName = "Column"
         relationName = "FK_" & childTableName & "_" & parentTableName
         ' ReDim without Preserve makes fresh two-element arrays for the second relation. The
         ' first relation keeps its own column arrays.
         ReDim parentColumns(1)

         With Me.Tables(parentTableName)
            parentColumns(0) = .Columns("Key")
            parentColumns(1) = .Columns("Band")
         End With
         ReDim childColumns(1)

         With Me.Tables(childTableName)
            childColumns(0) = .Columns("Key")
            childColumns(1) = .Columns("Band")
         End With

         ' Column rows are matched to their band on both Key and Band, because a band name alone
         ' can repeat across grids.
         Me.Relations.Add(relationName, parentColumns, childColumns).Nested = True

      Catch ex As Exception
         ' Reports the failure but swallows it, so the constructor returns with an incomplete
         ' schema.
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   ''' <summary>
   ''' Wraps the DataColumn constructor and sets the XML mapping. Every caller here passes
   ''' MappingType.Attribute.
   ''' </summary>
   Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType) As System.Data.DataColumn
      Dim dtc As New DataColumn(columnName, dataType)
      dtc.ColumnMapping = type

      Return dtc
   End Function

   ''' <summary>
   ''' Sets a caption only for the Key column of the Grid table. The inner loop and the outer loop
   ''' both exit at the first match, so every other column keeps its default caption, which is its
   ''' column name.
   ''' </summary>
   Public Sub Localize()
      Try
         For Each dt As DataTable In Tables
            If dt.TableName = "Grid" Then
               For Each dc As DataColumn In dt.Columns
                  If dc.ColumnName = "Key" Then
                     ' For this set the lookup key is DataSet_Ug_Table_Grid_Column_Key_Caption,
                     ' and the column name is passed alongside it.
                     dc.Caption = clsGlobal.Rm.GetString( _
                        String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, dt.TableName, dc.ColumnName), dc.ColumnName)
                     Exit For
                  End If
               Next
               Exit For
            End If
         Next
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub


   ''' <summary>
   ''' Must be set before DataLoad or DataSave is called.
   ''' </summary>
   Public Property XmlFile() As String
      Get
         Return _XmlFile
      End Get
      Set(Value As String)
         _XmlFile = Value
      End Set
   End Property

   ''' <summary>
   ''' ReadXml fills the schema built in Initialize. AcceptChanges then marks every loaded row
   ''' Unchanged, so later edits are tracked against the file contents.
   ''' </summary>
   Public Sub DataLoad()
      ' A missing file leaves the set empty, which covers the case where no layout has been saved
      ' yet.
      If System.IO.File.Exists(_XmlFile) Then
         Me.ReadXml(_XmlFile)
         Me.AcceptChanges()
      End If
   End Sub

   ''' <summary>
   ''' Writes only while clsGlobal.LayoutSave is true. WriteXml with a file name writes data without
   ''' an inline schema, which DataLoad can read back because the schema is rebuilt in code.
   ''' </summary>
   Public Sub DataSave()
      If clsGlobal.LayoutSave Then
         Me.WriteXml(_XmlFile)
      End If
   End Sub

End Class
