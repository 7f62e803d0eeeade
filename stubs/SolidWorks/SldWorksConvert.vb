' Stand-in for the file import/export calls of SOLIDWORKS (interop types SolidWorks.Interop.sldworks ModelDoc2, PartDoc,
' ImportStepData) that the CAD converter (018) makes on the late-bound application, and for the two SOLIDWORKS-based
' systems it reaches the same way: SolidCAM CAD (ProgIds "SolidCAMCAD2012.Application", "SolidCAMCAD2015.Application") and
' DCAM ("EDMCAD_8.5.Application").
' No CAD runs and nothing is converted: a loaded file is a document, and each export writes a copy of its file under the
' name asked for.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SolidWorks.Interop.sldworks

  Public Interface ModelDoc2
    Function GetTitle() As String
    Function SaveAs2(NewName As String, SaveAsVersion As Integer, SaveAsCopy As Boolean, Silent As Boolean) As Integer
    Sub GraphicsRedraw2()
  End Interface

  Public Interface PartDoc
    Function ExportToDWG2(FilePath As String, ModelName As String, Action As Integer, ExportToSingleFile As Boolean, Alignment As Object,
                          IsXDirFlipped As Boolean, IsYDirFlipped As Boolean, SheetMetalOptions As Integer, Views As Object) As Boolean
  End Interface

  Public Interface ImportStepData
    Property MapConfigurationData As Boolean
  End Interface

End Namespace

Namespace SldWorks

  Partial Public Class SldWorks
    Public Property UserControl As Boolean

    ''' <summary>Loads a foreign file (SAT, IGES, DXF ...) as the active document.</summary>
    Public Function LoadFile2(FileName As String, ArgString As String) As ModelDoc2
      Dim e, w As Integer
      Return OpenDoc6(FileName, swDocumentTypes_e.swDocPART, 0, "", e, w)
    End Function

    Public Function GetImportFileData(FileName As String) As Object
      Return New ImportFileData
    End Function

    Public Function LoadFile4(FileName As String, ArgString As String, ImportData As Object, ByRef Errors As Integer) As ModelDoc2
      Return OpenDoc6(FileName, swDocumentTypes_e.swDocPART, 0, "", Errors, 0)
    End Function

    Public Function GetExportFileData(FileType As Integer) As Object
      Return New ExportPdfData
    End Function

    Public Sub QuitDoc(Name As String)
      _Docs.RemoveAll(Function(d) String.Equals(d.GetTitle, Name, StringComparison.OrdinalIgnoreCase))
      If _ActiveDoc IsNot Nothing AndAlso Not _Docs.Contains(_ActiveDoc) Then _ActiveDoc = Nothing
    End Sub

    Public Sub ExitApp()
      _Docs.Clear()
      _ActiveDoc = Nothing
    End Sub
  End Class

  <ProgId("SolidCAMCAD2012.Application")>
  Public Class SolidCamCad
    Inherits SldWorks
  End Class

  <ProgId("SolidCAMCAD2015.Application")>
  Public Class SolidCamCad2015
    Inherits SldWorks
  End Class

  <ProgId("EDMCAD_8.5.Application")>
  Public Class DcamCad
    Inherits SldWorks
  End Class

  Public Class ImportFileData
    Implements Global.SolidWorks.Interop.sldworks.ImportStepData
    Public Property MapConfigurationData As Boolean Implements Global.SolidWorks.Interop.sldworks.ImportStepData.MapConfigurationData
  End Class

  Public Class ExportPdfData
    Public Property ExportAs3D As Boolean
    Public Property ViewPdfAfterSaving As Boolean
  End Class

  ''' <summary>The document's extension: SaveAs with export data writes the copy like ModelDoc2.SaveAs2.</summary>
  Public Class ModelDocExtension
    Private ReadOnly _Doc As ModelDoc2

    Friend Sub New(doc As ModelDoc2)
      _Doc = doc
    End Sub

    Public Function SaveAs(Name As String, Version As Integer, Options As Integer, ExportData As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
      Errors = _Doc.SaveAs2(Name, Version, True, True)
      Warnings = 0
      Return Errors = 0
    End Function
  End Class

  Partial Public Class ModelDoc2
    Implements Global.SolidWorks.Interop.sldworks.ModelDoc2, Global.SolidWorks.Interop.sldworks.PartDoc

    Public ReadOnly Property Extension As ModelDocExtension
      Get
        Return New ModelDocExtension(Me)
      End Get
    End Property

    Private Function Title() As String Implements Global.SolidWorks.Interop.sldworks.ModelDoc2.GetTitle
      Return GetTitle()
    End Function

    ''' <summary>Writes a copy of the document's file under NewName (0 swGenericSaveError none).</summary>
    Public Function SaveAs2(NewName As String, SaveAsVersion As Integer, SaveAsCopy As Boolean, Silent As Boolean) As Integer Implements Global.SolidWorks.Interop.sldworks.ModelDoc2.SaveAs2
      File.Copy(If(Template, GetPathName), NewName, True)
      Return 0
    End Function

    Public Sub GraphicsRedraw2() Implements Global.SolidWorks.Interop.sldworks.ModelDoc2.GraphicsRedraw2
    End Sub

    ''' <summary>The standard views: index 0 is the current one.</summary>
    Public Function GetModelViewNames() As Object
      Return New String() {"*Current", "*Front", "*Back", "*Left", "*Right", "*Top", "*Bottom", "*Isometric"}
    End Function

    ''' <summary>Writes one view's DXF: a copy of the document's file.</summary>
    Public Function ExportToDWG2(FilePath As String, ModelName As String, Action As Integer, ExportToSingleFile As Boolean, Alignment As Object,
                                 IsXDirFlipped As Boolean, IsYDirFlipped As Boolean, SheetMetalOptions As Integer, Views As Object) As Boolean Implements Global.SolidWorks.Interop.sldworks.PartDoc.ExportToDWG2
      Return SaveAs2(FilePath, 0, True, True) = 0
    End Function
  End Class

End Namespace
