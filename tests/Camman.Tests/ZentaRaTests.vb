Imports System.IO
Imports System.Resources

''' <summary>ZentaRa (029): the resource editor opens a resource set and writes it back.</summary>
Public Class ZentaRaTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ZentaRaTests_" & Guid.NewGuid.ToString("N"))).FullName

    Public Sub New()
        ' xUnit builds a fresh instance for each test, so every test first points the shared
        ' clsGlobal.Rm at a resource manager over its own temp folder. Tests that run in parallel
        ' would race on this global.
        ZentaRa.clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("ZentaRa.Resources", _Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the temp folder recursively, along with every resx file the test wrote into it.
        Directory.Delete(_Dir, True)
    End Sub

    Private Function WriteResx(ByVal strName As String, ByVal ParamArray entries() As String) As String
        Dim strFile As String = Path.Combine(_Dir, strName)
        Using w As New ResXResourceWriter(strFile)
            ' Entries come as alternating name/value pairs, so ("Hello","Hallo","Bye","Tschüss")
            ' gives i = 0 and 2 and writes two resources. An odd count makes entries(i + 1) go
            ' past the end of the array.
            For i As Integer = 0 To entries.Length - 1 Step 2
                w.AddResource(entries(i), entries(i + 1))
            Next
        End Using
        Return strFile
    End Function

    Private Shared Function ReadResx(ByVal strFile As String) As Dictionary(Of String, String)
        Dim dic As New Dictionary(Of String, String)
        Using r As New ResXResourceReader(strFile)
            For Each de As DictionaryEntry In r
                ' Dictionary.Add throws on a repeated key. CStr requires each value to be a
                ' string, which holds for the files WriteResx writes.
                dic.Add(CStr(de.Key), CStr(de.Value))
            Next
        End Using
        Return dic
    End Function

    <Fact>
    Public Sub ResxOfTwoStringsIsSavedBackWithOneChanged()
        Dim strFile As String = WriteResx("Resources.resx", "Hello", "Hallo", "Bye", "Tschüss")
        Using frm As New ZentaRa.frmRes(strFile, strFile)
            frm.Show()
            ' The two pairs written above must load as exactly two rows of the ResStr table.
            Assert.Equal(2, frm._ds.Tables("ResStr").Rows.Count)
            ' Find works by resource name, so the name is the table's primary key. The Base column
            ' holds the value of the file without a language suffix.
            frm._ds.Tables("ResStr").Rows.Find("Hello")("Base") = "Servus"
            frm.DataSave(False)
        End Using
        Dim dic As Dictionary(Of String, String) = ReadResx(strFile)
        Assert.Equal(2, dic.Count)
        Assert.Equal("Servus", dic("Hello"))
        Assert.Equal("Tschüss", dic("Bye"))
    End Sub

    <Fact>
    Public Sub LanguageFileBesideTheBaseIsAColumnAndKeepsOnlyItsTranslations()
        Dim strFile As String = WriteResx("Resources.resx", "Hello", "Hallo", "Bye", "Tschüss")
        ' The "en" part of the file name becomes the column name. This file translates only Hello.
        Dim strFileEn As String = WriteResx("Resources.en.resx", "Hello", "Hello")
        Using frm As New ZentaRa.frmRes(strFile, strFile)
            frm.Show()
            Dim dt As DataTable = frm._ds.Tables("ResStr")
            Assert.Equal("Hello", dt.Rows.Find("Hello")("en"))
            ' Bye has no entry in the en file, so its cell stays DBNull rather than an empty
            ' string.
            Assert.True(IsDBNull(dt.Rows.Find("Bye")("en")))
            dt.Rows.Find("Hello")("en") = "Hi"
            frm.DataSave(False)
        End Using
        Dim dic As Dictionary(Of String, String) = ReadResx(strFileEn)
        ' After the save the en file still holds one entry, so the untranslated Bye row is not
        ' written into it.
        Assert.Equal(1, dic.Count)
        Assert.Equal("Hi", dic("Hello"))
    End Sub

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal key As String)
        ' Calls the form's private toolbar handler through reflection with a ButtonTool carrying
        ' the given key. The sender is Nothing, so the handler may only read the key from the
        ' event args.
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(New Infragistics.Win.UltraWinToolbars.ButtonTool(key), Nothing)})
    End Sub

    ''' <summary>The folder view exports into a folder of the temp path named after the base folder.</summary>
    Private Shared Function ExportXml(ByVal strBase As String) As String
        ' Path.GetFileName yields no folder name for a path that ends in a separator, so the
        ' separator is trimmed first. For example, "...\abc\" becomes "...\abc", and the file read
        ' is temp\abc\abc.xml.
        Dim strName As String = Path.GetFileName(strBase.TrimEnd(Path.DirectorySeparatorChar))
        Return File.ReadAllText(Path.Combine(Path.GetTempPath(), strName, strName & ".xml"))
    End Function

    <Fact>
    Public Sub ExportOfABaseFolderGivenWithATrailingSeparatorLeavesTheTempFolder()
        ' The trailing separator is added on purpose to test the trimming above.
        Dim strBase As String = Directory.CreateDirectory(Path.Combine(_Dir, Guid.NewGuid.ToString("N"))).FullName & Path.DirectorySeparatorChar
        WriteResx(Path.Combine(strBase, "Resources.resx"), "Hello", "Hallo")
        Using frm As New ZentaRa.frmResView(strBase)
            frm.Show()
            ToolClick(frm, "ToolExport")
        End Using
        ' Exporting must leave the source resx file in the base folder.
        Assert.True(File.Exists(Path.Combine(strBase, "Resources.resx")))
        Assert.Contains("Hallo", ExportXml(strBase))
    End Sub

    <Fact>
    Public Sub ExportAfterASaveHoldsTheStringsOfEveryFile()
        Dim strBase As String = Directory.CreateDirectory(Path.Combine(_Dir, Guid.NewGuid.ToString("N"))).FullName
        WriteResx(Path.Combine(strBase, "App.Resources.resx"), "AppKey", "A")
        WriteResx(Path.Combine(strBase, "Lib.Resources.resx"), "LibKey", "L")
        Using frm As New ZentaRa.frmResView(strBase)
            frm.Show()
            ' The AnswerMessageBox scope covers only the save. It is disposed before the export
            ' click.
            Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.Yes)
                ToolClick(frm, "ToolSave")
            End Using
            ToolClick(frm, "ToolExport")
        End Using
        Dim strXml As String = ExportXml(strBase)
        ' The export must contain keys from both resx files, not just one.
        Assert.Contains("AppKey", strXml)
        Assert.Contains("LibKey", strXml)
    End Sub

    <Fact>
    Public Sub SaveOfAFormResxKeepsItsBaseAndLanguageFilesApart()
        Dim strBase As String = Directory.CreateDirectory(Path.Combine(_Dir, Guid.NewGuid.ToString("N"))).FullName
        ' Form1.resx and Form1.de.resx share a key. The save must write each value back to its own
        ' file, not merge them.
        WriteResx(Path.Combine(strBase, "Form1.resx"), "Title", "Hello")
        WriteResx(Path.Combine(strBase, "Form1.de.resx"), "Title", "Hallo")
        Using frm As New ZentaRa.frmResView(strBase)
            frm.Show()
            Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.Yes)
                ToolClick(frm, "ToolSave")
            End Using
        End Using
        Assert.Equal("Hello", ReadResx(Path.Combine(strBase, "Form1.resx"))("Title"))
        Assert.Equal("Hallo", ReadResx(Path.Combine(strBase, "Form1.de.resx"))("Title"))
    End Sub

End Class
