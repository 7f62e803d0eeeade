' Stand-in for Autodesk Inventor, the CAD host program that the CAD converter (018) reaches by CreateObject/GetObject
' ("Inventor.Application"; Mono's CreateObject finds it by its ProgId beside the program). No CAD runs and nothing is
' converted: an opened document is its file, and SaveAs writes a copy of it under the name asked for.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Inventor.Application")>
Public Class Application
  Public Property Visible As Boolean
  Public ReadOnly Property Ready As Boolean = True
  Public ReadOnly Property Documents As New Documents

  Public Sub Quit()
  End Sub
End Class

Public Class Documents
  Public Function Open(FullDocumentName As String) As Document
    If Not File.Exists(FullDocumentName) Then Throw New FileNotFoundException(FullDocumentName)
    Return New Document(FullDocumentName)
  End Function
End Class

Public Class Document
  Private ReadOnly _FullFileName As String

  Friend Sub New(strFullFileName As String)
    _FullFileName = strFullFileName
  End Sub

  Public Sub SaveAs(FileName As String, SaveCopyAs As Boolean)
    File.Copy(_FullFileName, FileName, True)
  End Sub

  Public Sub Close(Optional SkipSave As Boolean = False)
  End Sub
End Class
