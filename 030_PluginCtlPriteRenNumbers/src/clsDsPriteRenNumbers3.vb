' Holds a three-level code hierarchy in a typed DataSet named "DS", with tables T1, T2 and T3, and
' moves it to and from XML strings. The constructor builds the tables, keys and relations before
' any data arrives. ReadXmlString finds which of three XML layouts it was given and converts the
' two other layouts through ReadDs2 into T1 to T3. WriteXmlString turns blank strings into nulls
' before writing, and Sort rebuilds every table in key order while keeping the relations.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization
Imports System.Security.Permissions


''' <summary>
''' Every column is written as an XML attribute, so a row serializes as one element named after its
''' table.
''' </summary>
<System.Serializable()> Public Class clsDsPriteRenNumbers3
    Inherits DataSet

    ''' <summary>
    ''' Serialization constructor that restores the DataSet from the stored state.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Passes serialization to the base DataSet; it declares a demand for serialization-formatter
    ''' permission.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
        ' Tables and relations must exist before any load, because ReadDs2, Sort and Localize
        ' address T1 to T3 by name.
        Me.Initialize()
    End Sub      'New


    ''' <summary>
    ''' Any exception is shown in a critical message box, and the schema is left as far as it got.
    ''' </summary>
    Private Sub Initialize()

        Try
            '
            'Set dataset name
            '
            Me.DataSetName = "DS"

            '
            'Create data table for 6-digit of HS code
            '
            Dim e As MappingType = MappingType.Attribute

            '
            'T1 table
            'U1-Core Value; U1N-Localized Value
            '
            Dim Tb1 As DataTable = Me.Tables.Add("T1")
            ' T1 is the top level, keyed by U1 alone.
            With Tb1
                .Columns.Add(Me.CreateDataColumn("U1", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U1N", GetType(String), e, -1))

                'Constraints & Keys
                Dim pk(0) As DataColumn
                Dim i As Integer
                For i = 0 To pk.Length - 1
                    pk(i) = .Columns(i)
                Next
                ' Setting a primary key also makes its columns non-nullable, which
                ' DataTableSetDbNull relies on to skip key columns.
                .PrimaryKey = pk
            End With

            '
            'T2 table
            'U1-Parent HS Code, U2-Core Value, U2N-Localized Value
            '
            Dim Tb2 As DataTable = Me.Tables.Add("T2")
            ' T2 rows are keyed by the parent code U1 together with their own code U2.
            With Tb2
                .Columns.Add(Me.CreateDataColumn("U1", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U2", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U2N", GetType(String), e, -1))
                ' U2 must be unique over the whole table, not just under one parent, so the same
                ' U2 under two different U1 values is rejected even though the composite key would
                ' allow it.
                .Columns("U2").Unique = True

                'Constraints & Keys
                Dim pk(1) As DataColumn
                Dim i As Integer
                For i = 0 To pk.Length - 1
                    pk(i) = .Columns(i)
                Next
                ' The key is the first two columns, U1 and U2, because the loop copies columns 0
                ' to pk.Length - 1.
                .PrimaryKey = pk
            End With

            '
            'T3 table
            'U2-Parent NORSAVAN Code, U3-Core Value, U3N-Localized Value
            '
            Dim Tb3 As DataTable = Me.Tables.Add("T3")
            ' T3 repeats both ancestor codes, so each row carries its full path U1, U2, U3.
            With Tb3
                .Columns.Add(Me.CreateDataColumn("U1", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U2", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U3", GetType(String), e, -1))
                .Columns.Add(Me.CreateDataColumn("U3N", GetType(String), e, -1))
                ' As in T2, U3 is unique across all rows regardless of its parents.
                .Columns("U3").Unique = True

                'Constraints & Keys
                Dim pk(2) As DataColumn
                Dim i As Integer
                For i = 0 To pk.Length - 1
                    pk(i) = .Columns(i)
                Next
                ' Key is (U1, U2, U3), the three leading columns.
                .PrimaryKey = pk
            End With

            '
            'Create default relationship
            '

            'Create relationship between table 6 and 8
            Dim rname As String = "T1"
            Dim cname As String = "T2"
            ' The arguments are swapped in the pattern, so "T1" and "T2" give the name "FK_T2_T1".
            Dim relationname As String = String.Format("FK_{1}_{0}", rname, cname)
            ' Parent columns are the first pk1.Length columns of the parent, here only T1.U1.
            Dim pk1(0) As DataColumn
            With Me.Tables(rname)
                For i As Integer = 0 To pk1.Length - 1
                    pk1(i) = .Columns(i)
                Next
            End With
            ' Child columns take the same leading positions in the child, which is why U1 is
            ' column 0 in both T1 and T2.
            Dim fk1(0) As DataColumn
            With Me.Tables(cname)
                For i As Integer = 0 To fk1.Length - 1
                    fk1(i) = .Columns(i)
                Next
            End With
            ' Relations.Add also creates a foreign key constraint, so a T2 row needs a matching T1
            ' row while constraints are enforced.
            Relations.Add(relationname, pk1, fk1)

            'Create relationship between table 8 and 10
            rname = "T2"
            cname = "T3"
            ' Gives "FK_T3_T2".
            relationname = String.Format("FK_{1}_{0}", rname, cname)
            ' Two columns this time: T2's (U1, U2) is matched to T3's (U1, U2), so a T3 row must
            ' point at an existing (U1, U2) pair in T2.
            Dim pk2(1) As DataColumn
            With Me.Tables(rname)
                For i As Integer = 0 To pk2.Length - 1
                    pk2(i) = .Columns(i)
                Next
            End With
            Dim fk2(1) As DataColumn
            With Me.Tables(cname)
                For i As Integer = 0 To fk2.Length - 1
                    fk2(i) = .Columns(i)
                Next
            End With
            Relations.Add(relationname, pk2, fk2)


        Catch ex As Exception
            ' Schema errors are only reported, not rethrown, so the caller gets an object that may
            ' be partly built.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub 'Initialize


    ''' <summary>
    ''' A maxLength of -1 keeps the column's default length; every call in this class passes -1.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, _
                                       ByVal maxLength As Integer) As DataColumn

        Dim myDataColumn As New DataColumn(columnName, dataType)
        With myDataColumn
            .ColumnMapping = type
            If maxLength > -1 Then .MaxLength = maxLength
        End With
        Return myDataColumn

    End Function 'CreateDataColumn


    ''' <summary>
    ''' Captions & descriptions
    ''' This sub is executed after loading data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Localize()

        ' Meant to run after data is loaded; it changes captions only, not data.
        Try
            'Captions & descriptions
            For Each dt As DataTable In Tables
                For Each dc As DataColumn In dt.Columns
                    ' The resource key is built from dataset, table and column names, for example
                    ' "DataSet_DS_Table_T1_Column_U1_Caption", with the column name passed as the
                    ' second argument.
                    dt.Columns(dc.ColumnName).Caption = clsGlobal.RmI.GetString( _
                        String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, dc.ColumnName), _
                        dc.ColumnName)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub 'Localize


    ''' <summary>
    ''' Runs only from WriteXmlString, so the stored data is changed in place as a side effect of
    ''' serializing.
    ''' </summary>
    Private Sub DataTableSetDbNull()
        'Set [] to DBNULL.value for all defined character data
        'columns to avoid headaches in dataentry forms where DBNULL.value may have
        'been silently assigned to any string data column
        If Not IsEmpty() Then
            For Each dt As DataTable In Me.Tables

                For Each dc As DataColumn In dt.Columns
                    ' Key columns have AllowDBNull set to False by their primary keys, so key
                    ' values are never nulled here.
                    If dc.DataType Is GetType(System.String) AndAlso dc.AllowDBNull Then
                        For Each dr As DataRow In dt.Rows
                            ' Whitespace counts as blank: "  " becomes DBNull, while "A " is kept
                            ' as it is.
                            If Not IsDBNull(dr(dc.ColumnName)) AndAlso dr(dc.ColumnName).ToString.Trim.Length = 0 Then
                                dr(dc.ColumnName) = DBNull.Value
                            End If
                        Next
                    End If
                Next
            Next
            ' Commits the changes so that the nulling does not show up as pending row edits.
            Me.AcceptChanges()
        End If
    End Sub 'DataTableSetDbNull


    ''' <summary>
    ''' Write to xml string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteXmlString() As String

        ' An empty dataset serializes to an empty string instead of an XML document with no rows.
        Dim xmlData As String = String.Empty
        If Not IsEmpty() Then
            ' Null values are left out of attribute-mapped XML, so blank localized values vanish
            ' from the output instead of being written as empty attributes.
            DataTableSetDbNull()
            Using sw As New StringWriter()
                'Must use IgnoreSchema option to enhance performance
                WriteXml(sw, XmlWriteMode.IgnoreSchema)
                ' With no inline schema, readers must infer tables and columns from element and
                ' attribute names, and GetXmlFormat does this.
                xmlData = sw.ToString
            End Using
        End If

        Return xmlData

    End Function 'WriteXmlString


    ''' <summary>
    ''' Read from xml string
    ''' </summary>
    ''' <param name="xmlData">Xml string</param>
    ''' <remarks></remarks>
    Public Sub ReadXmlString(ByRef xmlData As String)

        'Check if xml string is identical to current
        If WriteXmlString.Equals(xmlData) Then Exit Sub

        ' Loading replaces all rows; nothing is merged with what was held before.
        Clear()
        Try
            ' Null or empty input leaves the dataset cleared.
            If xmlData Is Nothing OrElse xmlData.Length = 0 Then Exit Sub

            'Check xml format
            Dim f As Integer
            ' 3 is read directly, 2 and 1 are converted through ReadDs2, and 0 leaves the dataset
            ' empty without an error.
            f = GetXmlFormat(xmlData)
            ' Layout 3 matches this schema, so ReadXml fills T1 to T3 directly.
            If f = 3 Then
                'Read current format (ds3)
                Using sr As New StringReader(xmlData)
                    ReadXml(sr)
                End Using
                Me.AcceptChanges()
            ElseIf f = 2 Then
                '
                'Older version (ds2)
                '
                Dim ds2 As New clsDsPriteRenNumbers2
                ' The layout-2 XML is loaded into its own typed dataset so that ReadDs2 can read
                ' its TH, TB, TU and THU tables.
                Using sr As New StringReader(xmlData)
                    ds2.ReadXml(sr)
                End Using
                ds2.AcceptChanges()
                ' ReadDs2 trims values and maps them into T1 to T3.
                ReadDs2(ds2)
            ElseIf f = 1 Then
                '
                'Older version (ds)
                '
                Dim ds As New clsDsPriteRenNumbers
                ' Layout 1 has no parent codes on its TB and TU rows, so it is first rebuilt as
                ' layout 2 in dst and then passed to ReadDs2.
                Using sr As New StringReader(xmlData)
                    ds.ReadXml(sr)
                End Using
                ds.AcceptChanges()

                ' Only the H, B and U columns of dst are filled here, so the localized columns
                ' stay empty.
                Dim dst As New clsDsPriteRenNumbers2

                Dim H As String = String.Empty
                Dim B As String = String.Empty
                Dim U As String = String.Empty
                '
                'Load TH table
                '
                Dim lst_h As New List(Of String)
                ' Each TH row becomes a heading; lst_h keeps them in read order for the defaults
                ' below.
                For Each dr As DataRow In ds.Tables("TH").Rows
                    H = CStr(dr("H"))
                    dst.Tables("TH").Rows.Add(H)

                    'Save to heading list
                    lst_h.Add(H)
                Next

                '
                'Load THB table
                '
                Dim dic_norsavan As New Dictionary(Of String, String)
                ' THB rows give explicit H-B pairs; a B listed twice makes Dictionary.Add throw,
                ' and the Catch then clears everything.
                For Each dr As DataRow In ds.Tables("THB").Rows
                    H = CStr(dr("H"))
                    B = CStr(dr("B"))
                    dst.Tables("TB").Rows.Add(H, B)

                    'Save to norsavan dictonary
                    dic_norsavan.Add(B, H)
                Next

                '
                'Load TB table
                '
                Dim lst_b As New List(Of String)
                ' TB rows that already got a parent from THB are skipped; the rest have no parent
                ' yet.
                For Each dr As DataRow In ds.Tables("TB").Rows
                    B = CStr(dr("B"))
                    ' Example: THB holds (H1, B1), and TB holds B1 and B2, so only B2 goes to
                    ' lst_b.
                    If Not dic_norsavan.ContainsKey(B) Then lst_b.Add(B)
                Next

                '
                'Load TU table
                '
                Dim lst_u As New List(Of String)
                For Each dr As DataRow In ds.Tables("TU").Rows
                    ' lst_u is only used to test whether any TU rows exist; the rows are read
                    ' again below.
                    lst_u.Add(dr("U"))
                Next

                ' Every B without a parent is put under the first heading.
                If lst_b.Count > 0 Then
                    '
                    'Process TB tables
                    '
                    If lst_h.Count = 0 Then
                        ' With no heading read, a placeholder heading "H000000" is created so the
                        ' B rows still get a parent.
                        H = "H000000"
                        dst.Tables("TH").Rows.Add(H)
                        lst_h.Add(H)
                    End If
                    'Pick the first one
                    H = lst_h.Item(0)

                    For Each B In lst_b
                        dst.Tables("TB").Rows.Add(H, B)

                        'Save to dictionary                        
                        dic_norsavan.Add(B, H)
                    Next
                End If

                ' Every U row is attached to one B and its heading, because layout 1 gives U rows
                ' no parent.
                If lst_u.Count > 0 Then
                    '
                    'Process TU table
                    '
                    If dic_norsavan.Count = 0 Then
                        'Add heading(H)
                        If lst_h.Count = 0 Then
                            ' Same placeholder heading as above, used when no headings exist at
                            ' all.
                            H = "H000000"
                            dst.Tables("TH").Rows.Add(H)
                            lst_h.Add(H)
                        End If

                        'Pick the first one
                        H = lst_h.Item(0)

                        'Add norsavan
                        B = "B000000"
                        ' With no B codes at all, a placeholder "B000000" is created under the
                        ' chosen heading.
                        dst.Tables("TB").Rows.Add(H, B)

                        'Save to dictionary                        
                        dic_norsavan.Add(B, H)
                    End If

                    'Pick the first one
                    B = dic_norsavan.Keys(0)
                    ' Takes the first key the dictionary yields and looks up its heading, so all U
                    ' rows get the same (H, B) pair.
                    H = dic_norsavan.Item(B)

                    ' Example: with pairs B1->H1 and B2->H1, each U row is added as (H1, B1, U).
                    For Each dr As DataRow In ds.Tables("TU").Rows
                        U = CStr(dr("U"))
                        dst.Tables("TU").Rows.Add(H, B, U)
                    Next
                End If

                ' Commits dst so that ReadDs2 reads settled rows.
                dst.AcceptChanges()
                ReadDs2(dst)
            End If

        Catch ex As Exception
            ' Any failure, from a format check, a duplicate key or a constraint, leaves the
            ' dataset empty rather than half loaded.
            Clear()
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub 'ReadXmlString


    ''' <summary>
    ''' Read different format dataset data into ds3 format
    ''' </summary>
    ''' <param name="ds2"></param>
    ''' <remarks></remarks>
    Private Sub ReadDs2(ByVal ds2 As DataSet)

        ' Exceptions here are not caught locally; they reach the Catch in ReadXmlString, which
        ' clears the data.
        Dim H As String = String.Empty
        Dim HN As String = String.Empty
        Dim B As String = String.Empty
        Dim BN As String = String.Empty
        Dim U As String = String.Empty
        Dim UN As String = String.Empty
        '
        'Load TH table
        '
        For Each dr As DataRow In ds2.Tables("TH").Rows
            ' Values are trimmed, and an empty localized text becomes DBNull instead of "".
            H = dr("H").ToString.Trim
            HN = dr("HN").ToString.Trim
            ' Headings become T1 rows, so they must be added before T2 rows that point to them.
            Tables("T1").Rows.Add(H, IIf(HN.Length = 0, DBNull.Value, HN))
        Next

        For Each dr As DataRow In ds2.Tables("TB").Rows
            H = dr("H").ToString.Trim
            B = dr("B").ToString.Trim
            BN = dr("BN").ToString.Trim
            Tables("T2").Rows.Add(H, B, IIf(BN.Length = 0, DBNull.Value, BN))
        Next

        For Each dr As DataRow In ds2.Tables("TU").Rows
            H = dr("H").ToString.Trim
            B = dr("B").ToString.Trim
            U = dr("U").ToString.Trim
            UN = dr("UN").ToString.Trim
            Tables("T3").Rows.Add(H, B, U, IIf(UN.Length = 0, DBNull.Value, UN))
        Next

        ' THU rows name a U directly under a heading, and they are stored in T2 as second-level
        ' entries with U used as the U2 code.
        For Each dr As DataRow In ds2.Tables("THU").Rows
            H = dr("H").ToString.Trim
            ' U and UN are read into B and BN because the row goes into T2's U2 and U2N columns.
            B = dr("U").ToString.Trim
            BN = dr("UN").ToString.Trim
            '
            'Remove dup if found
            '
            If Tables("T2").Rows.Find(New Object() {H, B}) Is Nothing Then
                Tables("T2").Rows.Add(H, B, IIf(BN.Length = 0, DBNull.Value, BN))
            End If
        Next

        ' All imported rows are committed so that the dataset starts unchanged.
        Me.AcceptChanges()

    End Sub 'ReadDs2


    ''' <summary>
    ''' Get xml string format & version
    ''' </summary>
    ''' <param name="xmlData"></param>
    ''' <returns>
    ''' 0: Unknown format
    ''' 1: ds (clsDsPriteRenNumbers.vb)
    ''' 2: ds2 (clsDsPriteRenNumbers2.vb)
    ''' 3: ds3 (clsDsPriteRenNumbers3.vb)
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetXmlFormat(ByVal xmlData As String) As Integer

        ' The XML is loaded into an untyped DataSet only to see which tables and columns it holds.
        Dim f As Integer = 0
        Try
            ' Tables and columns are inferred from the XML, so only the names that appear in the
            ' data count.
            Dim ds As New DataSet
            Using sr As New StringReader(xmlData)
                ds.ReadXml(sr)
            End Using
            ds.AcceptChanges()

            ' T1 appears only in layout 3, so it is checked first.
            If ds.Tables.Contains("T1") Then 'Current format (ds3)
                f = 3
            ElseIf ds.Tables.Contains("THB") Then 'Older format (ds)
                f = 1
            ElseIf ds.Tables.Contains("TB") Then 'Older format (ds or ds2)
                ' Layout 2 keeps the parent H on TB rows, so a TB without an H column means layout
                ' 1.
                If ds.Tables("TB").Columns.Contains("H") Then
                    f = 2
                Else
                    f = 1
                End If
            ElseIf ds.Tables.Contains("TU") Then 'Older format (ds or ds2)
                ' The same test on TU: an H column means layout 2.
                If ds.Tables("TU").Columns.Contains("H") Then
                    f = 2
                Else
                    f = 1
                End If
            ElseIf ds.Tables.Contains("TH") Then
                ' TH alone, with no TB, TU or THB, is treated as layout 2.
                f = 2
            Else
                f = 0
            End If

        Catch ex As Exception
            ' XML that cannot be parsed counts as unknown, so ReadXmlString loads nothing.
            f = 0
        End Try

        Return f

    End Function 'GetXmlFormat


    ''' <summary>
    ''' Is dataset empty
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsEmpty()

        ' Returns True when no table has a row, and also when there are no tables at all.
        Dim blnEmpty As Boolean = True
        For Each dt As DataTable In Tables
            If dt.Rows.Count > 0 Then
                blnEmpty = False
                Exit For
            End If
        Next
        Return blnEmpty

    End Function 'IsEmpty


    ''' <summary>
    ''' Sort all tables
    ''' </summary>    
    ''' <remarks></remarks>
    Public Sub Sort()

        Try
            ' Each table's DefaultView keeps its sort order after this method returns.
            Dim dv As DataView = Nothing

            'Clone a dataset to save original relation
            Dim ds As DataSet = Me.Clone()

            ' The clone copies the schema with its relations and constraints but no rows.
            dv = Me.Tables("T1").DefaultView
            dv.Sort = "U1"
            ' Parents are merged before children, T1 then T2 then T3, so the foreign key checks in
            ' the clone find their parent rows.
            ds.Tables("T1").Merge(dv.ToTable)

            dv = Me.Tables("T2").DefaultView
            dv.Sort = "U2"
            ds.Tables("T2").Merge(dv.ToTable)

            dv = Me.Tables("T3").DefaultView
            dv.Sort = "U3"
            ds.Tables("T3").Merge(dv.ToTable)

            'Performing this will remove all rows not sorted
            Me.Clear()

            ' Clear empties the tables, and Merge refills them from the clone in sorted order, U1
            ' for T1, U2 for T2 and U3 for T3.
            Me.Merge(ds)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub 'Sort

End Class 'clsDsPriteRenNumbers3
