' Defines a configuration DataSet named CFG whose constructor builds two string-only tables,
' MACHINE and PDF, each keyed on its first two columns.
Option Explicit On
Option Strict On


Public Class clsDsCfg
    Inherits DataSet
#Region "Constructors, methods and properties"
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Errors while building the schema are shown in a critical message box instead of being
    ''' thrown, so the constructor still returns an object whose tables may be incomplete.
    ''' </summary>
    Private Sub Initialize()
        Try
            ' ================================================================
            ' Init Dataset
            ' ================================================================
            With Me
                .DataSetName = "CFG"

                With .Tables.Add("MACHINE")
                    .Columns.Add("ID", GetType([String]))
                    .Columns.Add("DIRT", GetType([String]))
                    .Columns.Add("DIRC", GetType([String]))
                    .Columns.Add("DIRE", GetType([String]))
                    .Columns.Add("EXTS", GetType([String]))

                    ' primaryKeyColumns(1) declares two elements in VB, so the key is the
                    ' composite (ID, DIRT), and a row repeating both values is rejected.
                    Dim primaryKeyColumns(1) As DataColumn
                    For iColumn As Int32 = 0 To primaryKeyColumns.Length - 1
                        primaryKeyColumns(iColumn) = .Columns(iColumn)
                    Next
                    .PrimaryKey = primaryKeyColumns
                End With

                With .Tables.Add("PDF")
                    .Columns.Add("ID", GetType([String]))
                    .Columns.Add("DIR", GetType([String]))

                    ' Here the composite key is (ID, DIR), which covers every column of the table.
                    Dim primaryKeyColumns(1) As DataColumn
                    For iColumn As Int32 = 0 To primaryKeyColumns.Length - 1
                        primaryKeyColumns(iColumn) = .Columns(iColumn)
                    Next
                    .PrimaryKey = primaryKeyColumns
                End With

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


End Class
