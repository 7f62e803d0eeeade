Imports System.Data

Partial Public Class clsMain

    ''' <summary>
    ''' Searches the address list (GAL, without one the PAB) by name, or by primary SMTP address when the filter holds
    ''' an "@"; bFirst keeps the first hit only. Errors go to the caller, which reports them in the command file.
    ''' </summary>
    Public Shared Function GetDataTableAddressListFind(strFilter As String, eType As enumOALType, bFirst As Boolean) As DataTable
        Dim dt As DataTable = GetDataTableSchemaAddressList()
        If strFilter.Length = 0 Then Return dt

        Redemption.RedemptionLoader.DllLocation64Bit = IO.Path.Combine(clsGlobal.AppDir(), "redemption64.dll")
        Redemption.RedemptionLoader.DllLocation32Bit = IO.Path.Combine(clsGlobal.AppDir(), "redemption.dll")
        Dim oSession As RDOSession = Redemption.RedemptionLoader.new_RDOSession()
        oSession.Logon()
        Try
            Dim oList As RDOAddressList = If(eType = enumOALType.GAL, oSession.AddressBook.GAL, Nothing)
            If oList Is Nothing Then oList = oSession.AddressBook.PAB

            Dim oEntries As Object
            If strFilter.IndexOf("@") > -1 Then
                Dim oSearch As RDOAddressListSearch = oList.Search()
                oSearch.Fields(MAPITags.PR_PrimarySMTPAddress) = strFilter
                oEntries = oSearch.GetResults
            Else
                oEntries = oList.ResolveNameEx(strFilter)
            End If
            For Each oEntry As RDOAddressEntry In oEntries
                Dim dr As DataRow = dt.NewRow
                For Each col As DataColumn In dt.Columns
                    If col.ColumnName.StartsWith("PR_") Then
                        dr(col) = RdoAddressEntityFieldValue(oEntry.Fields([Enum].Parse(GetType(MAPITags), col.ColumnName)))
                    ElseIf col.ColumnName <> "Country" Then
                        dr(col) = CallByName(oEntry, col.ColumnName, CallType.Get)
                    End If
                Next
                dt.Rows.Add(dr)
                If bFirst Then Exit For
            Next
        Finally
            oSession.Logoff()
        End Try
        Return dt
    End Function

End Class
