' Holds a set of four tables keyed by H, B and U strings with their names, linked H to B to U and
' H to U, and converts it to and from attribute-based XML. The public constructor builds the
' tables, keys and relations, while the serialization constructor restores them from serialized
' data instead. WriteXmlString first turns blank strings into nulls. ReadXmlString compares its
' input with that output before clearing the set and loading it. GetXmlFormat classifies the
' input: the current layout is read directly, and an older layout is read through
' clsDsPriteRenNumbers and rebuilt row by row. Sort rewrites the rows of the four tables in key
' order.
Option Explicit On


<Serializable()>
Public Class clsDsPriteRenNumbers2

    Inherits DataSet

    ''' <summary>
    ''' Deserialization constructor: the schema comes from the serialized data, so Initialize is not
    ''' called here.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Für den Aufruf der GetObjectData von Tabellen muss die Basisklasse aufgerufen werden.
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    <System.Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        ' Builds the schema. An error during it is shown in a message box and leaves the set with
        ' whatever tables were added before the failure.
        Initialize()
    End Sub

    ''' <summary>
    ''' Create DataSet and set its name.
    ''' </summary>
    Private Sub Initialize()
        Try

            DataSetName = "DS"

            Dim converter As MappingType = MappingType.Attribute
            'so wird ein Attribute aus der Spalte erzeugt.

            Dim pk() As DataColumn
            Dim pc() As DataColumn
            Dim strPrimary As String
            Dim strForeign As String
            Dim strRelationName As String

            '' Table 1 TH
            '
            Dim Tabelle As DataTable = Tables.Add("TH")
            Tabelle.Columns.Add(CreateDataColumn("H", GetType(String), converter, -1))
            Tabelle.Columns.Add(CreateDataColumn("HN", GetType(String), converter, -1))

            '' Primary key constraint
            '
            Dim pk_Columns(0) As DataColumn
            ' The key is the first N columns of each table, so column order matters; here N is 1,
            ' giving H alone.
            For i As Integer = 0 To pk_Columns.Length - 1
                pk_Columns(i) = Tabelle.Columns(i)
            Next
            Tabelle.PrimaryKey = pk_Columns
            Tabelle = Nothing

            '' Table 2 TB
            '
            Dim TTB As DataTable = Tables.Add("TB")
            TTB.Columns.Add(CreateDataColumn("H", GetType(String), converter, -1))
            TTB.Columns.Add(CreateDataColumn("B", GetType(String), converter, -1))
            TTB.Columns.Add(CreateDataColumn("BN", GetType(String), converter, -1))
            ' B must be unique across all of TB, so the same B cannot sit under two H values even
            ' though the key is (H, B).
            TTB.Columns("B").Unique = True


            '' Primary key constraint
            '
            Dim pk_TTB(1) As DataColumn
            ' pk_TTB(1) has two slots, so the key is (H, B).
            For i As Integer = 0 To pk_TTB.Length - 1
                pk_TTB(i) = TTB.Columns(i)
            Next
            TTB.PrimaryKey = pk_TTB
            TTB = Nothing

            '' Table 3 TU
            '
            Dim TTU As DataTable = Tables.Add("TU")
            TTU.Columns.Add(CreateDataColumn("H", GetType(String), converter, -1))
            TTU.Columns.Add(CreateDataColumn("B", GetType(String), converter, -1))
            TTU.Columns.Add(CreateDataColumn("U", GetType(String), converter, -1))
            TTU.Columns.Add(CreateDataColumn("UN", GetType(String), converter, -1))
            ' U is unique on its own in TU, and the three-slot array below makes the key (H, B,
            ' U).
            TTU.Columns("U").Unique = True


            '' Primary key constraint
            '
            Dim pk_TTU(2) As DataColumn
            For i As Integer = 0 To pk_TTU.Length - 1
                pk_TTU(i) = TTU.Columns(i)
            Next
            TTU.PrimaryKey = pk_TTU
            TTU = Nothing


            '' Table 4 THU
            '
            Dim TTHU As DataTable = Tables.Add("THU")
            TTHU.Columns.Add(CreateDataColumn("H", GetType(String), converter, -1))
            TTHU.Columns.Add(CreateDataColumn("U", GetType(String), converter, -1))
            TTHU.Columns.Add(CreateDataColumn("UN", GetType(String), converter, -1))
            ' U is unique within THU, and the two-slot array below makes the key (H, U).
            TTHU.Columns("U").Unique = True

            '' Primary key constraint
            '
            Dim pk_TTHU(1) As DataColumn
            For i As Integer = 0 To pk_TTHU.Length - 1
                pk_TTHU(i) = TTHU.Columns(i)
            Next
            TTHU.PrimaryKey = pk_TTHU
            TTHU = Nothing

            ''
            ''Table Relations
            ''
            strPrimary = "TH"
            strForeign = "TB"
            strRelationName = String.Format("FK_{1}_{0}", strPrimary, strForeign)
            ReDim pk(0)
            pk(0) = Tables.Item(strPrimary).Columns(0)           '--- H
            ReDim pc(0)
            pc(0) = Tables.Item(strForeign).Columns(0)           '--- H
            Relations.Add(strRelationName, pk, pc)

            strPrimary = "TB"
            strForeign = "TU"
            strRelationName = String.Format("FK_{1}_{0}", strPrimary, strForeign)
            ' pk and pc are resized to two so that TU rows point to a TB row by both H and B.
            ReDim pk(1)
            pk(0) = Tables.Item(strPrimary).Columns(0)           '--- H
            pk(1) = Tables.Item(strPrimary).Columns(1)           '--- B
            ReDim pc(1)
            pc(0) = Tables.Item(strForeign).Columns(0)           '--- H
            pc(1) = Tables.Item(strForeign).Columns(1)           '--- B
            Relations.Add(strRelationName, pk, pc)

            ' THU hangs from TH by H alone and has no link to TB or TU.
            strPrimary = "TH"
            strForeign = "THU"
            strRelationName = String.Format("FK_{1}_{0}", strPrimary, strForeign)
            ReDim pk(0)
            pk(0) = Tables.Item(strPrimary).Columns(0)           '--- H
            ReDim pc(0)
            pc(0) = Tables.Item(strForeign).Columns(0)           '--- H
            Relations.Add(strRelationName, pk, pc)

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
        Dim column As New DataColumn(columnName, dataType)
        With column
            .ColumnMapping = type
            ' Every caller passes -1, which leaves MaxLength at its default.
            If maxLength > -1 Then
                .MaxLength = maxLength
            End If
        End With
        Return column
    End Function

    ''' <summary>
    ''' Alle Captions der Columns auf die Sprache der Applikation bringen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Localize()

        Try

            For Each tab As DataTable In Tables
                For Each col As DataColumn In tab.Columns
                    ' The resource key combines set, table and column names, for example
                    ' DataSet_DS_Table_TH_Column_H_Caption, and the column name itself is passed
                    ' as the second argument to GetString.
                    tab.Columns(col.ColumnName).Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, tab.TableName, col.ColumnName), col.ColumnName)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Turns whitespace-only values in nullable string columns into DBNull and then accepts all
    ''' changes, so pending row states are lost. Null values are then left out of the XML written by
    ''' WriteXmlString.
    ''' </summary>
    Private Sub DataTableSetDbNull()

        If Not IsEmpty() Then
            For Each tab As DataTable In Tables
                For Each col As DataColumn In tab.Columns
                    If col.DataType Is GetType(System.String) Then
                        If col.AllowDBNull Then
                            For Each row As DataRow In tab.Rows
                                If Not IsDBNull(row.Item(col.ColumnName)) Then
                                    If row.Item(col.ColumnName).ToString.Trim.Length = 0 Then
                                        row.Item(col.ColumnName) = DBNull.Value
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Next
            Me.AcceptChanges()
        End If

    End Sub

    ''' <summary>
    ''' Erzeugt einen XML-String aus dem DataSet
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteXmlString() As String
        ' An empty set gives an empty string rather than an empty DS element. Writing also
        ' normalizes blanks and accepts changes as a side effect.
        Dim res As String = String.Empty
        If Not IsEmpty() Then
            DataTableSetDbNull()
            Using sw As New System.IO.StringWriter
                MyBase.WriteXml(sw, XmlWriteMode.IgnoreSchema)
                res = sw.ToString
            End Using
        End If
        Return res
    End Function


    Public Sub ReadXmlString(ByRef xmlData As String)

        ' Nothing is reloaded when the input matches the current serialized content. Because an
        ' empty set serializes to an empty string, empty input on an empty set also returns here.
        ' The comparison itself runs WriteXmlString, which alters blank values and accepts
        ' changes.
        If Not WriteXmlString.Equals(xmlData) Then

            ' The set is cleared before the input is checked, so null, empty, unreadable or
            ' unrecognized input leaves it empty. Errors after this point are shown by the
            ' catch below, which empties the set again.
            Clear() ' DataSet löschen

            Try

                If xmlData Is Nothing OrElse xmlData.Length = 0 Then
                    '' Kein XML
                    Exit Sub
                End If

                ' A result of 0 means unreadable or unrecognized, and the set then simply stays
                ' empty.
                Dim nXmlFormat As Integer = GetXmlFormat(xmlData)

                If nXmlFormat = 2 Then

                    Using sr As New System.IO.StringReader(xmlData)
                        ' ReadXml fills the existing tables, and AcceptChanges then marks the
                        ' loaded rows as unchanged.
                        ReadXml(sr)
                    End Using
                    Me.AcceptChanges()

                ElseIf nXmlFormat = 1 Then

                    ' The old layout is read into clsDsPriteRenNumbers and its rows are copied
                    ' over: TH keeps only H, THB pairs become TB rows, and dicB maps each B to its
                    ' H.
                    Dim compatibleDataSet As New clsDsPriteRenNumbers

                    Using sr As New System.IO.StringReader(xmlData)
                        compatibleDataSet.ReadXml(sr)
                    End Using


                    compatibleDataSet.AcceptChanges()

                    Dim sH As String = String.Empty
                    Dim sB As String = String.Empty
                    Dim sU As String = String.Empty
                    Dim lstH As New List(Of String)
                    For Each dtR As DataRow In compatibleDataSet.Tables("TH").Rows
                        sH = CStr(dtR.Item("H"))
                        Me.Tables("TH").Rows.Add(New Object() {sH})
                        lstH.Add(sH)
                    Next

                    Dim dicB As New Dictionary(Of String, String)
                    For Each dtR As DataRow In compatibleDataSet.Tables("THB").Rows
                        sH = CStr(dtR.Item("H"))
                        sB = CStr(dtR.Item("B"))
                        Me.Tables("TB").Rows.Add(New Object() {sH, sB})
                        ' dicB.Add throws on a B seen twice, which ends in the catch with the set
                        ' cleared.
                        dicB.Add(sB, sH)
                    Next
                    Dim lstB As New List(Of String)
                    ' Old TB rows with no THB entry are collected in lstB so they can be attached
                    ' to an H later.
                    For Each dtR As DataRow In compatibleDataSet.Tables("TB").Rows
                        sB = CStr(dtR.Item("B"))
                        If Not dicB.ContainsKey(sB) Then lstB.Add(sB)
                    Next

                    Dim lstU As New List(Of String)
                    For Each dtR As DataRow In compatibleDataSet.Tables("TU").Rows
                        lstU.Add(CStr(dtR.Item("U")))
                    Next

                    ' Orphan B values go under the first H, and H000000 is created if there is
                    ' none. For example, no TH rows and one orphan B1 give the TH row H000000 and
                    ' the TB row (H000000, B1).
                    If lstB.Count > 0 Then
                        If lstH.Count = 0 Then
                            sH = "H000000"
                            Me.Tables("TH").Rows.Add(New Object() {sH})
                            lstH.Add(sH)
                        End If
                        sH = lstH.Item(0)
                        For Each sB In lstB
                            Me.Tables("TB").Rows.Add(New Object() {sH, sB})
                            dicB.Add(sB, sH)
                        Next
                    End If

                    ' All U rows are placed under a single B: the first key enumerated from dicB,
                    ' together with its H. When no B exists, B000000 is created under the first H,
                    ' making H000000 first if needed. THU is not filled from the old layout.
                    If lstU.Count > 0 Then
                        If dicB.Count = 0 Then
                            If lstH.Count = 0 Then
                                sH = "H000000"
                                Me.Tables("TH").Rows.Add(New Object() {sH})
                                lstH.Add(sH)
                            End If
                            sH = lstH.Item(0)

                            sB = "B000000"
                            Me.Tables("TB").Rows.Add(New Object() {sH, sB})
                            dicB.Add(sB, sH)
                        End If
                        sB = dicB.Keys(0)
                        sH = dicB.Item(sB)
                        For Each dtR As DataRow In compatibleDataSet.Tables("TU").Rows
                            sU = CStr(dtR.Item("U"))
                            Me.Tables("TU").Rows.Add(New Object() {sH, sB, sU})
                        Next
                    End If

                End If

            Catch ex As Exception
                '' Kein XML oder kompatibles XML
                Clear()
                MsgBox(ex.ToString, vbCritical)
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Reads the text into an untyped DataSet and decides by the tables it infers. THB means the
    ''' old layout (1). Otherwise the first of TB or TU present decides: with an H column it is the
    ''' current layout (2), without one the old layout (1). TH alone gives 2, and anything else or a
    ''' read error gives 0. For example, XML with only TB(B, BN) returns 1.
    ''' </summary>
    Private Function GetXmlFormat(ByVal xmlData As String) As Integer
        Dim res As Integer = 0
        Try

            Dim tmpDataSet As New DataSet
            Using sr As New System.IO.StringReader(xmlData)
                tmpDataSet.ReadXml(sr)
            End Using
            tmpDataSet.AcceptChanges()

            If tmpDataSet.Tables.Contains("THB") Then
                '' Alte Version
                res = 1
            ElseIf tmpDataSet.Tables.Contains("TB") Then
                If tmpDataSet.Tables("TB").Columns.Contains("H") Then
                    res = 2
                Else
                    res = 1
                End If
            ElseIf tmpDataSet.Tables.Contains("TU") Then
                If tmpDataSet.Tables("TU").Columns.Contains("H") Then
                    res = 2
                Else
                    res = 1
                End If
            ElseIf tmpDataSet.Tables.Contains("TH") Then
                '' Aktuelle Version
                res = 2
            Else
                res = 0
            End If

        Catch ex As Exception
            res = 0
        End Try

        Return res
    End Function

    ''' <summary>
    ''' True only when every table in the set has zero rows.
    ''' </summary>
    Public Function IsEmpty()
        For Each tab As DataTable In Me.Tables
            If tab.Rows.Count > 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies each table's rows, ordered through its default view, into an empty clone, then clears
    ''' the set and merges the clone back so rows are stored in key order. Parents are merged before
    ''' children (TH, then THU and TB, then TU) so the clone's foreign-key constraints find their
    ''' parent rows. The default views keep their sort strings afterwards.
    ''' </summary>
    Public Sub Sort()
        Try
            Dim dtv As DataView = Nothing
            Dim dsTemp As DataSet = Me.Clone

            '' TH
            '
            dtv = Me.Tables("TH").DefaultView
            dtv.Sort = "H"
            dsTemp.Tables("TH").Merge(dtv.ToTable)

            '' THU
            '
            dtv = Me.Tables("THU").DefaultView
            dtv.Sort = "U"
            dsTemp.Tables("THU").Merge(dtv.ToTable)

            '' TB
            '
            dtv = Me.Tables("TB").DefaultView
            dtv.Sort = "B"
            dsTemp.Tables("TB").Merge(dtv.ToTable)

            '' TU
            '
            dtv = Me.Tables("TU").DefaultView
            dtv.Sort = "U"
            dsTemp.Tables("TU").Merge(dtv.ToTable)

            ' An error before this point leaves the rows untouched, while one during the merge
            ' back is only shown in a message box.
            Me.Clear()
            Me.Merge(dsTemp)
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

End Class
