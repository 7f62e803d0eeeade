Imports System.IO
Imports MelneNorResources

Public Class BrariTroGlobal
    ''' <summary>
    ''' Shared mutable field: assigning it changes the size for every caller.
    ''' </summary>
    Public Shared Size16 As System.Drawing.Size = New System.Drawing.Size(16, 16)

    Private Shared _RmI As MelneNorResourceManager = Nothing
    Public Shared ReadOnly Property RmI As MelneNorResourceManager
        Get
            ' Built on first use: "BrariTro.Resources" in the program's resource folder.
            If _RmI Is Nothing Then
                _RmI = New MelneNorResourceManager(GetType(BrariTroGlobal).Assembly.GetName.Name & ".Resources", GalbeVex.LocalizedGlobal.ResDir, False)
            End If
            Return _RmI
        End Get
    End Property

    ''' <summary>
    ''' Writes the connections of the standard and the demo database into the Dc XML; a key that is
    ''' already there keeps its connection.
    ''' </summary>
    Public Shared Sub SetDcDefaults(ByVal strDcXml As String, ByVal strDbStd As String, ByVal strDbDemo As String)
        Dim ds As New clsDsDc
        ds.DataLoad(strDcXml)
        For Each strDb As String In New String() {strDbStd, strDbDemo}
            If String.IsNullOrEmpty(strDb) Then Continue For
            Dim strProvider As String = Nothing, strSource As String = Nothing, strCnnStr As String = Nothing
            GetDcProperties(strDb, strProvider, strSource, strCnnStr)
            Dim dc As New BrariTroCls(strSource, strProvider, strCnnStr)
            If ds.Tables("Item").Rows.Find(dc.DataCnnKey) Is Nothing Then
                ds.Tables("Item").Rows.Add(dc.DataCnnKey, strProvider, strSource, strCnnStr)
            End If
        Next
        If ds.HasChanges Then
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strDcXml)))
            ds.DataSave(strDcXml)
        End If
    End Sub

    ''' <summary>
    ''' Provider, data source and connection string of an Access database file.
    ''' </summary>
    Public Shared Sub GetDcProperties(ByVal strDbFile As String, ByRef strDcProvider As String, ByRef strDcSource As String, ByRef strDcCnnStr As String)
        Dim strOleDbProvider As String = "Microsoft.Jet.OLEDB.4.0"
        If Not strDbFile.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then
            strOleDbProvider = clsAccdb.FindOleDbProvider()
            If strOleDbProvider.Length = 0 Then strOleDbProvider = "Microsoft.ACE.OLEDB.12.0"
        End If
        strDcProvider = "System.Data.OleDb"
        strDcSource = "MicrosoftAccess"
        strDcCnnStr = "Provider=" & strOleDbProvider & ";Data Source=" & strDbFile
    End Sub

    ''' <summary>
    ''' The connection stored under the key in the Dc XML; an empty one (IsInit False) when the key is missing.
    ''' </summary>
    Public Shared Function GetDc(ByVal strDcXml As String, ByVal strDcKey As String) As BrariTroCls
        Dim ds As New clsDsDc
        ds.DataLoad(strDcXml)
        Dim dr As DataRow = ds.Tables("Item").Rows.Find(strDcKey)
        If dr Is Nothing Then Return New BrariTroCls
        Return New BrariTroCls(CStr(dr("Key")), CStr(dr("DataSource")), CStr(dr("DataProvider")), CStr(dr("ConnectionString")))
    End Function
End Class
