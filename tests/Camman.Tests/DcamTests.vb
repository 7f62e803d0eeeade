Imports System.IO
Imports PluginExeDCAM

''' <summary>
''' 050 PluginExeDCAM: its run dialog opens a part in SOLIDWORKS (the stand-in); the CAM data go into the part's custom
''' properties first, through the Document Manager, whose licence key is a placeholder that it refuses.
''' </summary>
Public Class DcamTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "DcamTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The part name is built from the folder's unique name, so each test opens a different path.
    ''' </summary>
    Private ReadOnly _Part As String = Path.Combine(_Dir, "P-" & Path.GetFileName(_Dir) & ".sldprt")
    Private ReadOnly _Dlg As dlgRun

    Public Sub New()
        Directory.CreateDirectory(_Dir)
        File.WriteAllText(_Part, "part")
        ' Shared settings and resources point at files in the test folder before the dialog is
        ' created.
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExeDCAM.Resources", _Dir, False)
        ' _CmdArgs is empty, and the dialog is shown so Open runs on a live window.
        _Dlg = New dlgRun With {._CmdArgs = New Dictionary(Of String, String)}
        _Dlg.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Dlg.Dispose()
        Directory.Delete(_Dir, True)
    End Sub

    Private Shared Function OpenDocs() As List(Of String)
        Dim lst As New List(Of String)
        ' This walks the application's document list with GetFirstDocument and GetNext until
        ' Nothing, collecting each path.
        Dim doc = CreateObject("SldWorks.Application").GetFirstDocument()
        While doc IsNot Nothing
            lst.Add(doc.GetPathName())
            doc = doc.GetNext()
        End While
        Return lst
    End Function

    <Fact>
    Public Sub OpensThePartWhenThereAreNoPropertiesToWrite()
        ' An empty property dictionary means nothing is written, so the part simply becomes the
        ' active document.
        _Dlg.Open(_Part, New Dictionary(Of String, String))
        Assert.Equal(_Part, CreateObject("SldWorks.Application").ActiveDoc.GetPathName())
    End Sub

    <Fact>
    Public Sub APartOpenAlreadyIsOnlyActivated()
        Dim errs, warns As Integer
        Dim app = CreateObject("SldWorks.Application")
        app.OpenDoc6(_Part, 1, 1, "", errs, warns)
        File.WriteAllText(Path.Combine(_Dir, "P-200.sldprt"), "part")
        ' P-200 is opened last, so it is active when Open is called; Open must switch back to
        ' _Part.
        app.OpenDoc6(Path.Combine(_Dir, "P-200.sldprt"), 1, 1, "", errs, warns)
        _Dlg.Open(_Part, New Dictionary(Of String, String) From {{"dcam_part_number", "4711"}})
        Assert.Equal(_Part, app.ActiveDoc.GetPathName())
    End Sub

    <Fact>
    Public Sub ThePartIsNotOpenedWhenTheDocumentManagerRefuses()
        ' With a property to write, Open throws, and the part must not appear among the open
        ' documents.
        Assert.ThrowsAny(Of Exception)(Sub() _Dlg.Open(_Part, New Dictionary(Of String, String) From {{"dcam_part_number", "4711"}}))
        Assert.DoesNotContain(_Part, OpenDocs())
    End Sub

End Class
