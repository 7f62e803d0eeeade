Imports System.IO

Public Class EvteVikTests
    <Fact>
    Public Sub FileSearchFindsTheFilesALikePatternNames()
        ' Each test uses a fresh temp folder named by a GUID, and Finally removes it even when an
        ' assertion fails.
        Dim root As String = Path.Combine(Path.GetTempPath(), "EvteVikTests_" & Guid.NewGuid.ToString("N"))
        Try
            ' c.txt and f.dat.bak match neither pattern, and E.XML shows that matching ignores
            ' case.
            For Each f As String In {"a.xml", "b.dat", "c.txt", "sub/d.xml", "sub/deep/E.XML", "sub/deep/f.dat.bak"}
                Dim strFile As String = Path.Combine(root, f)
                Directory.CreateDirectory(Path.GetDirectoryName(strFile))
                File.WriteAllText(strFile, f)
            Next
            ' Paths become root-relative, slash-separated and sorted, so the asserts hold on
            ' either path separator and in any listing order.
            Dim names = Function(files As List(Of String)) files.Select(Function(x) x.Substring(root.Length + 1).Replace("\", "/")).OrderBy(Function(x) x).ToList

            ' With depth -1 the search reaches sub/deep, and ";" separates the like patterns.
            Dim all As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(root, -1, EvteVik.enumFileSearchMode.Standard, "*.*", "*.xml;*.dat")
            Assert.Equal({"a.xml", "b.dat", "sub/d.xml", "sub/deep/E.XML"}, names(all))

            ' With depth 0 only the top folder is searched, and "|" separates the patterns too.
            Dim top As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(root, 0, EvteVik.enumFileSearchMode.Standard, "*.*", "*.xml|*.dat")
            Assert.Equal({"a.xml", "b.dat"}, names(top))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub DosFileSearchListsTheFilesOfAFolderWithADotInItsName()
        Dim root As String = Path.Combine(Path.GetTempPath(), "EvteVikTests_" & Guid.NewGuid.ToString("N"))
        Try
            Directory.CreateDirectory(Path.Combine(root, "v1.2"))
            File.WriteAllText(Path.Combine(root, "v1.2", "a.txt"), "a")

            ' The Dos mode must still list a.txt inside the folder v1.2, whose name contains a
            ' dot.
            Dim files As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(root, -1, EvteVik.enumFileSearchMode.Dos, "*.*", "*")
            Assert.Equal({"v1.2/a.txt"}, files.Select(Function(x) x.Substring(root.Length + 1).Replace("\", "/")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub
End Class
