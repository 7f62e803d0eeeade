Imports gicCtlPriteRenNumbers
Imports gicAppTools
Imports MelneNorDatabase

''' <summary>
''' Sets every column caption of a DataTable to a string looked up by a key made from the table and
''' column names.
''' </summary>
Public Class clsDgv

    Public Shared Sub DtLocalize(ByVal tableName As String, ByRef dt As DataTable)
        Try
            ' A failed lookup ends the loop and is rethrown, leaving earlier columns already
            ' relabelled.
            For Each dc As DataColumn In dt.Columns
                ' Key example: table NcFile, column Hash gives Tables_NcFile_Columns_Hash_Caption.
                dc.Caption = clsGlobal.Rm.GetString(String.Format("Tables_{0}_Columns_{1}_Caption", tableName, dc.ColumnName), dc.ColumnName)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
