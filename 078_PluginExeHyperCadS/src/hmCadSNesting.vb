''' <summary>
''' Builds a DataSet of grid column settings: a LayCol table with one row per column of the NcData
''' table, and a LayColCellAppearance table of colour rules tied to those rows by Key. DataLoad
''' fills default rows from the clsDsNcData schema, merges in a saved XML file and then forces fixed
''' settings for certain keys. DataLoadLocalize clears, reloads and builds DicLay, a lookup from
''' column Key to its LayColCellAppearance objects. DicLayFill reads the appearance rows of
''' clsGlobal.DsLayCols rather than this instance, so DicLay reflects that shared object when it is
''' called. LayColCellAppearance turns one appearance row into typed values with ARGB colours.
''' </summary>
<Serializable()> _
Public Class clsDsLayCols
    Inherits System.Data.DataSet

    ''' <summary>
    ''' Nothing until DicLayFill runs through DataLoadLocalize; keys are LayCol Key values, and each
    ''' list holds that key's appearance rules.
    ''' </summary>
    Public DicLay As Dictionary(Of String, List(Of LayColCellAppearance))

    ''' <summary>
    ''' Deserialization constructor; it skips Initialize, so the tables come from the serialized
    ''' info instead.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
         ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Passes straight to DataSet serialization; DicLay is a plain field the base class does not
    ''' write, so it is not carried across.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, _
      SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
        ByVal context As System.Runtime.Serialization.StreamingContext)

        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Builds the schema immediately so the tables exist before DataLoad, ReadXml or Merge touch
    ''' them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Creates both tables and their relation; on any exception it shows a message box and leaves
    ''' the schema partly built.
    ''' </summary>
    Private Sub Initialize()
        Try
            ' DataSet Name.
            Me.DataSetName = "LayCols"

            '-----------------------------------------------------------
            'add layCol Table
            Dim dt As DataTable = Me.Tables.Add("LayCol")

            ' - Columns.
            dt.Columns.Add(Me.CreateDataColumn("Key", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("Name", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("Datatype", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("Caption", GetType(System.String), System.Data.MappingType.Attribute, 50))

            ' The Int16 and Boolean columns pass -1, the DataColumn default for no length limit.
            dt.Columns.Add(Me.CreateDataColumn("System", GetType(System.Int16), System.Data.MappingType.Attribute, -1))

            dt.Columns.Add(Me.CreateDataColumn("MultiLine", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("CharacterCasing", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("SortAlphaNumeric", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            '  -Add overrride
            dt.Columns.Add(Me.CreateDataColumn("ActivationAdd", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("StyleAdd", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            '  - Edit override
            dt.Columns.Add(Me.CreateDataColumn("ActivationEdit", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("StyleEdit", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            'is Edit for Import
            '- Importexcel Vorgaben 
            dt.Columns.Add(Me.CreateDataColumn("ActivationImp", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("StyleImp", GetType(System.Int16), System.Data.MappingType.Attribute, -1))
            'Cols for every Row -> for edit Grid
            '- Check Required
            dt.Columns.Add(Me.CreateDataColumn("RequiredPrt", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("RequiredElc", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("RequiredAsm", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("RequiredOrd", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("RequiredPrg", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))
            dt.Columns.Add(Me.CreateDataColumn("RequiredSht", GetType(System.Boolean), System.Data.MappingType.Attribute, -1))

            ' DataSource and MaskInput allow up to 255 characters; the other string columns allow
            ' 50.
            dt.Columns.Add(Me.CreateDataColumn("DataSource", GetType(System.String), System.Data.MappingType.Attribute, 255))
            dt.Columns.Add(Me.CreateDataColumn("ValueMember", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("DisplayMember", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("MaskInput", GetType(System.String), System.Data.MappingType.Attribute, 255))

            ' - Primary key.
            Dim columns(0) As System.Data.DataColumn
            ' columns(0) holds one element, so the primary key is only the first column, Key, and
            ' LayCol allows one row per Key.
            Dim i As Integer
            For i = 0 To columns.Length - 1
                columns(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = columns
            dt = Nothing

            '-----------------------------------------------------------
            'add appearances Table
            dt = Me.Tables.Add("LayColCellAppearance")

            ' - Columns.
            dt.Columns.Add(Me.CreateDataColumn("Key", GetType(System.String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(Me.CreateDataColumn("Compare", GetType(System.String), System.Data.MappingType.Attribute, 20))
            ' Value, BackColor and ForeColor use the overload without maxLength; the Int32 colours
            ' are ARGB values that LayColCellAppearance reads with Color.FromArgb.
            dt.Columns.Add(Me.CreateDataColumn("Value", GetType(System.String), System.Data.MappingType.Attribute))
            dt.Columns.Add(Me.CreateDataColumn("BackColor", GetType(System.Int32), System.Data.MappingType.Attribute))
            dt.Columns.Add(Me.CreateDataColumn("ForeColor", GetType(System.Int32), System.Data.MappingType.Attribute))

            ' - Primary key.
            Dim cols(2) As System.Data.DataColumn
            ' cols(2) holds three elements, so the key is Key plus Compare plus Value; one column
            ' can carry several rules, but an exact repeat of all three is rejected.
            For i = 0 To cols.Length - 1
                cols(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = cols
            dt = Nothing

            ' - build relation
            Dim nameCol1 As String = "LayCol" : Dim nameCol2 As String = "LayColCellAppearance"
            ' The arguments are swapped in the format, giving the name
            ' FK_LayColCellAppearance_LayCol; the relation makes LayCol.Key the parent and the
            ' appearance Key the child, and by default it adds a foreign-key constraint, so every
            ' appearance row needs a LayCol row with the same Key.
            Dim nameRelation As String = String.Format("FK_{1}_{0}", nameCol1, nameCol2)
            Dim arrCols1(0) As System.Data.DataColumn
            With Me.Tables(nameCol1)
                arrCols1(0) = .Columns(0)
            End With
            Dim arrCols2(0) As System.Data.DataColumn
            With Me.Tables(nameCol2)
                arrCols2(0) = .Columns(0)
            End With
            With Me.Relations.Add(nameRelation, arrCols1, arrCols2)
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves MaxLength at its default, so no length limit.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, _
                    ByVal dataType As System.Type, ByVal type As System.Data.MappingType) As System.Data.DataColumn

        Dim column As System.Data.DataColumn = New System.Data.DataColumn(columnName, dataType)
        With column
            .ColumnMapping = type
        End With
        Return column
    End Function
    ''' <summary>
    ''' Same as the overload above, but it also sets MaxLength.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, _
                    ByVal dataType As System.Type, ByVal type As System.Data.MappingType, _
                    ByVal maxLength As Integer) As System.Data.DataColumn

        Dim column As System.Data.DataColumn = New System.Data.DataColumn(columnName, dataType)
        With column
            .ColumnMapping = type
            .MaxLength = maxLength
        End With
        Return column
    End Function
    ''' <summary>
    ''' Order matters: default rows first, AcceptChanges, a merge from the XML file, then forced
    ''' values per key. Adding the rows again without Clear would break the primary key, so
    ''' DataLoadLocalize clears first.
    ''' </summary>
    Public Sub DataLoad()
        Try

            ' The columns of this object's NcData table are the source list; each one becomes a
            ' LayCol row.
            Dim dsNcData As New clsDsNcData

            For Each col As DataColumn In dsNcData.Tables("NcData").Columns
                Dim dr1 As DataRow : dr1 = Me.Tables(0).NewRow
                dr1("Key") = col.ColumnName
                dr1("Name") = col.Caption
                ' For example, a String column with MaxLength 50 gives "String (50)", while an
                ' Int32 column with -1 gives "Int32".
                If col.MaxLength = -1 Then
                    dr1("Datatype") = String.Format("{0}", col.DataType.Name)
                Else
                    dr1("Datatype") = String.Format("{0} ({1})", col.DataType.Name, col.MaxLength)
                End If
                dr1("Caption") = DBNull.Value
                dr1("System") = 0
                dr1("MultiLine") = 0
                ' Only lengths above 255 turn MultiLine on: 1000 gives 1, while 255 and -1 stay 0.
                If col.MaxLength > 255 Then
                    dr1("MultiLine") = 1
                End If
                dr1("CharacterCasing") = 0
                dr1("SortAlphaNumeric") = False
                '- Add overrride
                dr1("ActivationAdd") = 0
                dr1("StyleAdd") = 0
                '- Edit override
                dr1("ActivationEdit") = 0
                dr1("StyleEdit") = 0
                'is Edit for Import
                '- Importexcel Vorgaben
                dr1("ActivationImp") = 0
                dr1("StyleImp") = 0
                'Cols for every Row -> for edit Grid
                '- Check Required
                dr1("RequiredPrt") = False
                dr1("RequiredElc") = False
                dr1("RequiredAsm") = False
                dr1("RequiredOrd") = False
                dr1("RequiredPrg") = False
                dr1("RequiredSht") = False

                Me.Tables(0).Rows.Add(dr1)
            Next

            For Each dr1 As DataRow In Me.Tables(0).Rows
                ' Keys are compared in lower case, so the casing of the NcData column names does
                ' not matter; the ColumnStyle values are stored in the Int16 Style columns.
                Select Case dr1("Key").ToString.ToLower

                    Case "adresstext", "machineset", "material", "nestmode", "partnumber", "projectnumber"
                        dr1("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                        dr1("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                        dr1("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown

                    Case "dataarchive", "released"
                        dr1("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                        dr1("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                        dr1("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox

                End Select
            Next
            ' Accepting first marks the defaults as unchanged. Merge then overwrites rows that
            ' share a primary key with values from the file and adds rows found only in the file,
            ' including any appearance rules.
            Me.AcceptChanges()

            'load tablestructure from xml
            Dim dsTmp As New clsDsLayCols
            Dim file As String = EvteVik.GetFileLayCols()
            If System.IO.File.Exists(file) Then
                dsTmp.ReadXml(file)
                Me.Merge(dsTmp)
            End If
            dsTmp = Nothing

            For Each dr1 As DataRow In Me.Tables(0).Rows
                ' Name is always recomputed from the resource manager, with Key as the second
                ' argument, so a Name stored in the XML never survives.
                dr1("Name") = clsGlobal.Rm.GetString("Tables_NcData_Columns_" & dr1("Key").ToString & "_Caption", dr1("Key").ToString)
                If dr1("Name").ToString.Length = 0 Then dr1("Name") = dr1("Key").ToString
                ' A DBNull Caption gives an empty string, so new rows take Name as Caption, while
                ' a non-empty Caption from the file is kept.
                If dr1("Caption").ToString.Length = 0 Then dr1("Caption") = dr1("Name")
                ' These cases run after the merge, so they override the file; for example, machine
                ' always gets DropDownValidate and is required everywhere, whatever the XML says.
                Select Case dr1("Key").ToString.ToLower

                    Case "datatype"
                        dr1("System") = 1
                        dr1("MultiLine") = 0
                        '- Add overrride
                        dr1("ActivationAdd") = 0
                        dr1("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                        '- Edit override
                        dr1("ActivationEdit") = 0
                        dr1("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                        'is Edit for Import
                        '- Importexcel Vorgaben 
                        dr1("ActivationImp") = 0
                        dr1("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                        'Cols for every Row -> for edit Grid
                        '- Check Required
                        dr1("RequiredPrt") = True
                        dr1("RequiredElc") = True
                        dr1("RequiredAsm") = True
                        dr1("RequiredOrd") = True
                        dr1("RequiredPrg") = True
                        dr1("RequiredSht") = True

                    ' EditButton when adding, but when editing and importing, Activation is 1 and
                    ' the style is Default.
                    Case "filename", "programnumber"
                        dr1("System") = 1
                        dr1("MultiLine") = 0
                        '- Add overrride
                        dr1("ActivationAdd") = 0
                        dr1("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                        '- Edit override
                        dr1("ActivationEdit") = 1
                        dr1("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.Default
                        'is Edit for Import
                        '- Importexcel Vorgaben 
                        dr1("ActivationImp") = 1
                        dr1("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.Default
                        'Cols for every Row -> for edit Grid
                        '- Check Required
                        dr1("RequiredPrt") = True
                        dr1("RequiredElc") = True
                        dr1("RequiredAsm") = True
                        dr1("RequiredOrd") = True
                        dr1("RequiredPrg") = True
                        dr1("RequiredSht") = True

                    Case "machine"
                        dr1("System") = 1
                        dr1("MultiLine") = 0
                        '- Add overrride
                        dr1("ActivationAdd") = 0
                        dr1("StyleAdd") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                        '- Edit override
                        dr1("ActivationEdit") = 0
                        dr1("StyleEdit") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                        'is Edit for Import
                        '- Importexcel Vorgaben 
                        dr1("ActivationImp") = 0
                        dr1("StyleImp") = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                        'Cols for every Row -> for edit Grid
                        '- Check Required
                        dr1("RequiredPrt") = True
                        dr1("RequiredElc") = True
                        dr1("RequiredAsm") = True
                        dr1("RequiredOrd") = True
                        dr1("RequiredPrg") = True
                        dr1("RequiredSht") = True

                    ' These keys get only a System value; their styles keep whatever the defaults
                    ' or the file supplied.
                    Case "double01", "double02"
                        dr1("System") = 4
                    Case "elecreffilename", "elecfamily"
                        dr1("System") = 3
                    Case "elecprioritypart", "elecpriority"
                        dr1("System") = 3
                    Case "neststatus"
                        dr1("System") = 2

                End Select
            Next
            ' Accepting again marks the final loaded state as unchanged.
            Me.AcceptChanges()

        Catch ex As Exception
            ' Errors are shown and swallowed, so callers continue with whatever rows were loaded.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Clear empties the rows of both tables but keeps the schema and relation, which lets DataLoad
    ''' add its rows again without key clashes; only errors from DicLayFill reach the caller,
    ''' because DataLoad catches its own.
    ''' </summary>
    Public Sub DataLoadLocalize()
        Try
            Me.Clear()
            Me.DataLoad()

            DicLayFill()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets each column Caption of every table from a resource key built from the names, such as
    ''' DataSet_LayCols_Table_LayCol_Column_Key_Caption, passing the column name as the second
    ''' argument.
    ''' </summary>
    Public Sub Localize()
        Dim myTable As DataTable
        Dim myCol As DataColumn
        Try
            For Each myTable In Me.Tables
                For Each myCol In myTable.Columns
                    myCol.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, myTable.TableName, myCol.ColumnName), myCol.ColumnName)
                Next
            Next
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' A new dictionary replaces the old one on every call, so an empty appearance table leaves
    ''' DicLay empty rather than Nothing.
    ''' </summary>
    Private Sub DicLayFill()
        Me.DicLay = New Dictionary(Of String, List(Of LayColCellAppearance))
        Dim tbl As DataTable = clsGlobal.DsLayCols.Tables("LayColCellAppearance")
        If tbl.Rows.Count = 0 Then
            Exit Sub
        End If
        If tbl.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim tdv As DataView = tbl.DefaultView
        ' ToTable with distinct True returns each Key once, so the Add below never meets a
        ' duplicate key.
        Dim dtDalCols As DataTable = CType(tdv.ToTable(True, "Key"), DataTable)

        For Each drDalCol As DataRow In dtDalCols.Rows
            Dim key As String = drDalCol("Key").ToString
            Dim listLay As New List(Of LayColCellAppearance)
            ' Apostrophes are doubled so a key containing one stays a literal inside the filter
            ' string.
            Dim drs() As DataRow = tbl.Select(String.Format("key='{0}'", key.Replace("'", "''")))
            For Each dr2 As DataRow In drs
                listLay.Add(New LayColCellAppearance(dr2))
            Next
            Me.DicLay.Add(key, listLay)
        Next
    End Sub
End Class


''' <summary>
''' A snapshot of one LayColCellAppearance row; the constructor is the only code shown that fills
''' it.
''' </summary>
Public Class LayColCellAppearance
    Private _AppearanceKey As String
    Private _Key As String
    Private _Compare As String
    Private _Value As String
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property
    Public Property Compare() As String
        Get
            Return _Compare
        End Get
        Set(ByVal value As String)
            _Compare = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
    ''' <summary>
    ''' Color.Empty marks a missing colour, which HasBackColor tests.
    ''' </summary>
    Private _BackColor As Color = Color.Empty
    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
        End Set
    End Property
    Private _ForeColor As Color = Color.Empty
    Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As Color)
            _ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' A DBNull colour becomes Color.Empty; otherwise the Int32 is read as ARGB, so -65536 gives
    ''' opaque red. AppearanceKey is built once here, and the Key, Compare and Value setters do not
    ''' update it.
    ''' </summary>
    Public Sub New(ByRef dr2 As DataRow)
        Me._Key = dr2("Key").ToString
        Me._Compare = dr2("Compare").ToString
        Me._Value = dr2("Value").ToString
        If IsDBNull(dr2("BackColor")) Then
            Me._BackColor = Color.Empty
        Else
            Me._BackColor = Color.FromArgb(CInt(dr2("BackColor")))
        End If
        If IsDBNull(dr2("ForeColor")) Then
            Me._ForeColor = Color.Empty
        Else
            Me._ForeColor = Color.FromArgb(CInt(dr2("ForeColor")))
        End If

        ' For example, Key "Material", Compare "=" and Value "Steel" give "Material_=_Steel"; a
        ' DBNull Value contributes an empty string.
        _AppearanceKey = String.Format("{0}_{1}_{2}", _Key, _Compare, _Value)
    End Sub
    Public ReadOnly Property AppearanceKey() As String
        Get
            Return _AppearanceKey
        End Get
    End Property
    ''' <summary>
    ''' Color equality also compares internal state, so a stored 0, which FromArgb turns into
    ''' transparent black, still counts as having a colour.
    ''' </summary>
    Public Function HasBackColor() As Boolean
        Return _BackColor <> Color.Empty
    End Function
    Public Function HasForeColor() As Boolean
        Return _ForeColor <> Color.Empty
    End Function
End Class
