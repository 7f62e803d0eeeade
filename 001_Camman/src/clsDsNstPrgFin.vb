''' <summary>
''' Defines the NstPrgFin dataset: three tables, prg, prt and ord, which share the same eleven
''' columns. Each is keyed on a longer leading run of those columns, and the three are linked parent
''' to child by foreign keys. The public constructor builds this schema through Initialize, and
''' Localize afterwards sets captions for the prg table only. Deserialization and GetObjectData
''' leave the work to the DataSet base class.
''' </summary>
<Serializable()> _
Public Class clsDsNstPrgFin
    Inherits DataSet

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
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
            DataSetName = "NstPrgFin"


            Dim dt As DataTable

            dt = Tables.Add("prg")
            dt.Columns.Add("prg", GetType(String))
            dt.Columns.Add("prt", GetType(String))
            dt.Columns.Add("ord", GetType(String))
            dt.Columns.Add("asm", GetType(String))
            dt.Columns.Add("dat", GetType(Date))
            dt.Columns.Add("v1", GetType(Integer))
            dt.Columns.Add("v2", GetType(Integer))
            dt.Columns.Add("w2", GetType(Integer))
            dt.Columns.Add("d2", GetType(Integer))
            dt.Columns.Add("v3", GetType(Integer))
            dt.Columns.Add("sty", GetType(Integer))

            ' In prg only the first column, prg, is the key, so each program appears once.
            Dim dc1(0) As DataColumn, i As Integer
            For i = 0 To dc1.Length - 1
                dc1(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc1
            dt = Nothing

            dt = Tables.Add("prt")
            dt.Columns.Add("prg", GetType(String))
            dt.Columns.Add("prt", GetType(String))
            dt.Columns.Add("ord", GetType(String))
            dt.Columns.Add("asm", GetType(String))
            dt.Columns.Add("dat", GetType(Date))
            dt.Columns.Add("v1", GetType(Integer))
            dt.Columns.Add("v2", GetType(Integer))
            dt.Columns.Add("w2", GetType(Integer))
            dt.Columns.Add("d2", GetType(Integer))
            dt.Columns.Add("v3", GetType(Integer))
            dt.Columns.Add("sty", GetType(Integer))

            ' prt is keyed on prg and prt, giving one row per part within a program.
            Dim dc2(1) As DataColumn, j As Integer
            For j = 0 To dc2.Length - 1
                dc2(j) = dt.Columns(j)
            Next
            dt.PrimaryKey = dc2
            dt = Nothing

            dt = Tables.Add("ord")
            dt.Columns.Add("prg", GetType(String))
            dt.Columns.Add("prt", GetType(String))
            dt.Columns.Add("ord", GetType(String))
            dt.Columns.Add("asm", GetType(String))
            dt.Columns.Add("dat", GetType(Date))
            dt.Columns.Add("v1", GetType(Integer))
            dt.Columns.Add("v2", GetType(Integer))
            dt.Columns.Add("w2", GetType(Integer))
            dt.Columns.Add("d2", GetType(Integer))
            dt.Columns.Add("v3", GetType(Integer))
            dt.Columns.Add("sty", GetType(Integer))

            ' ord is keyed on its first four columns: prg, prt, ord and asm.
            Dim dc3(3) As DataColumn, k As Integer
            For k = 0 To dc3.Length - 1
                dc3(k) = dt.Columns(k)
            Next
            dt.PrimaryKey = dc3
            dt = Nothing

            ' Now Create the relations...!
            Dim par As String
            Dim ctr As String
            Dim Rel As String
            Dim parCol(0) As DataColumn
            Dim ctrCol(0) As DataColumn
            ' The relation name comes out as FK_prt_prg. Constraints are created by default, so a
            ' prt row's prg value must exist in the prg table or be null, and because Nested is
            ' left unset these rows are not nested in XML.
            par = "prg" : ctr = "prt" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            parCol(0) = Tables(par).Columns(0)
            ctrCol(0) = Tables(ctr).Columns(0)
            Relations.Add(Rel, parCol, ctrCol)

            par = "prt" : ctr = "ord" : Rel = String.Format("FK_{1}_{0}", par, ctr)
            ' ReDim without Preserve gives parCol a new two-element array, so the array passed for
            ' the first relation is not refilled; ord rows must then match a prt row on both prg
            ' and prt.
            ReDim parCol(1)
            parCol(0) = Tables(par).Columns(0)
            parCol(1) = Tables(par).Columns(1)
            ReDim ctrCol(1)
            ctrCol(0) = Tables(ctr).Columns(0)
            ctrCol(1) = Tables(ctr).Columns(1)
            Relations.Add(Rel, parCol, ctrCol)
        Catch Exc As Exception

            ' A failure is shown in a message box, and the dataset keeps whatever tables and
            ' relations were added before it.
            MsgBox(Exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Localize()
        Try

            For Each dt As DataTable In Tables

                ' Only the prg table gets captions; for its column dat the lookup key is
                ' DataSet_NstPrgFin_Table_prg_Column_dat_Caption, with the column name passed as
                ' the second argument.
                If dt.TableName = "prg" Then
                    For Each c As DataColumn In dt.Columns
                        c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                    Next
                End If
            Next
        Catch Exc As Exception

            MsgBox(Exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
