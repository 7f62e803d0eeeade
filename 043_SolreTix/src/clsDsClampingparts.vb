' Builds a DataSet named Clampingparts with one table of two string columns; any setup error is
' shown in a message box rather than thrown.
Imports System.Data
Public Class clsDsClampingparts
    Inherits DataSet
    Sub New()
        MyBase.New()
        Initialize()
    End Sub
    Private Sub Initialize()
        Try
            Me.DataSetName = "Clampingparts"


            With Me.Tables.Add("Clampingpart")
                .Columns.Add("ID", GetType(System.String))
                .Columns.Add("NAME", GetType(System.String))
                ' pk(0) has one slot, so only ID becomes the key and rows with duplicate IDs are
                ' rejected.
                Dim pk(0) As DataColumn
                For inx As Integer = 0 To pk.Length - 1
                    pk(inx) = .Columns(inx)
                Next inx
                .PrimaryKey = pk
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
