''' <summary>
''' Builds the schema for a nesting result named NstResult: a root Nst table with child tables for
''' ordered parts, sheets and programs, and, below each program, its parts, their order assignments
''' and additional parts. Most tables also get columns copied from the NcData table of
''' JalleLia.DsNcData, renamed with an XP, XO or XS prefix, so their shape follows that other
''' dataset. Keys and nested relations are all set up in Initialize before any row can be added, and
''' Localize can then fill column captions from resource strings. Serialization is left to the
''' DataSet base class.
''' </summary>
<Serializable()> _
Public Class clsDsNstPrg
    Inherits DataSet

    ''' <summary>
    ''' Used when the dataset is deserialized; Initialize is not called here, so the tables and
    ''' relations come from the serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Leaves the writing to DataSet, and the attribute demands serialization formatter permission
    ''' from callers.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()

        Initialize()
    End Sub

    Private Sub Initialize()
        Try
            DataSetName = "NstResult"


            ' Created only so that the columns of its NcData table can be read as a template; if
            ' NcData were absent, the loops below would fail and the Catch would end the build
            ' early.
            Dim dsCnc As New JalleLia.DsNcData


            Dim dt As DataTable

            dt = Tables.Add("Nst")
            dt.Columns.Add(CreateDataColumn("Id", GetType(String), System.Data.MappingType.Element))

            ' Primary keys in this method are taken by position, not by name: here dc(0) picks Id,
            ' and later arrays of two or four elements pick the first two or four columns, so the
            ' fixed columns must stay first and in this order.
            Dim dc(0) As DataColumn, i As Integer
            For i = 0 To dc.Length - 1
                dc(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc

            dt = Nothing


            dt = Tables.Add("NstOrdPrt")
            dt.Columns.Add(CreateDataColumn("Id", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Ord", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Prt", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Asm", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValSet", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValDiff", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            Dim c As DataColumn
            ' Every NcData column except filename, in any letter case, is added again as XP plus
            ' its name, keeping its type and mapping; a column Len becomes XPLen. The Contains
            ' check keeps the same name from being added twice.
            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XP" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XP" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' The same columns are added a second time with the XO prefix, so each NcData field
            ' appears once per prefix in this table.
            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XO" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XO" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' Key of NstOrdPrt is the first four columns: Id, Ord, Prt and Asm.
            Dim dc4(3) As DataColumn
            For i = 0 To dc4.Length - 1
                dc4(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc4
            dt = Nothing

            dt = Tables.Add("NstSht")
            dt.Columns.Add(CreateDataColumn("Id", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Sht", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValSet", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValDiff", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XS" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XS" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' Key of NstSht is Id and Sht; the XS columns come after them and are not part of it.
            Dim dc1(1) As DataColumn
            For i = 0 To dc1.Length - 1
                dc1(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc1
            dt = Nothing

            dt = Tables.Add("NstPrg")
            dt.Columns.Add(CreateDataColumn("Id", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Prg", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Sht", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Utilisation", GetType(Double), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XS" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XS" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' Key is Id and Prg. The relation from NstPrg to NstPrgPrts below also puts a unique
            ' constraint on Prg alone, so each program name may appear only once in this table.
            Dim dc2(1) As DataColumn
            For i = 0 To dc2.Length - 1
                dc2(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc2
            dt = Nothing

            dt = Tables.Add("NstPrgPrts")
            dt.Columns.Add(CreateDataColumn("Prg", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Prt", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XP" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XP" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' Key is Prg and Prt, the same pair that the last two relations use as parent columns.
            Dim dcs(1) As DataColumn
            For i = 0 To dcs.Length - 1
                dcs(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dcs
            dt = Nothing

            dt = Tables.Add("NstPrgOrdPrts")
            dt.Columns.Add(CreateDataColumn("Prg", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Ord", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Prt", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Asm", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            ' Like NstOrdPrt, this table carries both XP and XO copies of the NcData columns.
            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XP" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XP" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c
            For Each c In dsCnc.Tables("NcData").Columns
                If Not dt.Columns.Contains("XO" & c.ColumnName) And
                        c.ColumnName.ToLower <> "filename" Then
                    dt.Columns.Add(CreateDataColumn("XO" & c.ColumnName, c.DataType, c.ColumnMapping))
                End If
            Next c

            ' Key is Prg, Ord, Prt and Asm.
            Dim dcso(3) As DataColumn
            For i = 0 To dcso.Length - 1
                dcso(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dcso
            dt = Nothing

            ' This table has only fixed columns, and none are copied from NcData.
            dt = Tables.Add("NstPrgAddPrts")
            dt.Columns.Add(CreateDataColumn("Prg", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Prt", GetType(String), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("ValActual", GetType(Int32), System.Data.MappingType.Element))
            dt.Columns.Add(CreateDataColumn("Path", GetType(String), System.Data.MappingType.Element))

            Dim dca(1) As DataColumn
            For i = 0 To dca.Length - 1
                dca(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dca
            dt = Nothing

            ' Now Create the relations...!
            Dim par As String
            Dim ctr As String
            Dim Rel As String
            Dim parCol(0) As DataColumn
            Dim ctrCol(0) As DataColumn
            ' The format swaps its arguments, so relation names read FK_child_parent; here the
            ' name is FK_NstOrdPrt_Nst. Each relation adds a foreign key constraint, so a child
            ' row needs a parent row with the same key value unless that value is null, and Nested
            ' writes child rows inside their parent element in XML.
            par = "Nst" : ctr = "NstOrdPrt" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCol(0) = Tables(par).Columns(0)
            ctrCol(0) = Tables(ctr).Columns(0)
            Relations.Add(Rel, parCol, ctrCol).Nested = True

            par = "Nst" : ctr = "NstSht" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCol(0) = Tables(par).Columns(0)
            ctrCol(0) = Tables(ctr).Columns(0)
            Relations.Add(Rel, parCol, ctrCol).Nested = True

            par = "Nst" : ctr = "NstPrg" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCol(0) = Tables(par).Columns(0)
            ctrCol(0) = Tables(ctr).Columns(0)
            Relations.Add(Rel, parCol, ctrCol).Nested = True

            ' Prg is looked up by name because it is the second column of NstPrg but the first of
            ' NstPrgPrts.
            par = "NstPrg" : ctr = "NstPrgPrts" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCol(0) = Tables(par).Columns("Prg")
            ctrCol(0) = Tables(ctr).Columns("Prg")
            Relations.Add(Rel, parCol, ctrCol).Nested = True

            ' Relations keyed on Prg and Prt together mean that an order or additional part row
            ' must match an existing NstPrgPrts row on both values.
            Dim parCols(1) As DataColumn
            Dim ctrCols(1) As DataColumn
            par = "NstPrgPrts" : ctr = "NstPrgOrdPrts" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCols(0) = Tables(par).Columns("Prg")
            parCols(1) = Tables(par).Columns("Prt")

            ctrCols(0) = Tables(ctr).Columns("Prg")
            ctrCols(1) = Tables(ctr).Columns("Prt")
            Relations.Add(Rel, parCols, ctrCols).Nested = True

            par = "NstPrgPrts" : ctr = "NstPrgAddPrts" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCols(0) = Tables(par).Columns("Prg")
            parCols(1) = Tables(par).Columns("Prt")

            ctrCols(0) = Tables(ctr).Columns("Prg")
            ctrCols(1) = Tables(ctr).Columns("Prt")
            Relations.Add(Rel, parCols, ctrCols).Nested = True

        Catch Exc As Exception

            ' A failure stops the build at the failing step, leaving later tables and relations
            ' missing with only the message box as a sign.
            MsgBox(Exc.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function


    ''' <summary>
    ''' Sets each column's Caption from a key built as
    ''' DataSet_{set}_Table_{table}_Column_{column}_Caption; for column Id of table Nst the key is
    ''' DataSet_NstResult_Table_Nst_Column_Id_Caption. Columns starting with XP, XO or XS, in any
    ''' letter case, get a caption only when the lookup returns non-empty text, and otherwise they
    ''' keep their current caption.
    ''' </summary>
    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                For Each c As DataColumn In dt.Columns
                    If c.ColumnName.StartsWith("XP", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim val As String = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), "")
                        If val.Length > 0 Then
                            c.Caption = val
                        End If
                    ElseIf c.ColumnName.StartsWith("XO", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim val As String = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), "")
                        If val.Length > 0 Then
                            c.Caption = val
                        End If
                    ElseIf c.ColumnName.StartsWith("XS", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim val As String = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), "")
                        If val.Length > 0 Then
                            c.Caption = val
                        End If
                    Else
                        ' Fixed columns pass their own name as the second argument, whereas the
                        ' prefixed columns pass an empty string and test the result.
                        c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                    End If

                Next
            Next
        Catch Exc As Exception

            ' An error leaves the columns handled so far captioned and the rest unchanged.
            MsgBox(Exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
