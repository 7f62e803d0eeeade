' Stand-in for the SOLIDWORKS Document Manager (SolidWorks.Interop.swdocumentmgr), the library that reads and writes a
' document's custom properties without SOLIDWORKS. It needs a licence key of its maker: its licence check refuses
' every key, so no document is ever opened through it (the document types are declared only).
Imports System.Runtime.InteropServices

Namespace SolidWorks.Interop.swdocumentmgr

  <Guid("00AB5D8D-2B8F-416B-9761-92FACC8872BE")>
  Public Class SwDMClassFactory
    Public Function GetApplication(LicenseKey As String) As SwDMApplication
      Throw New COMException("SOLIDWORKS Document Manager: the licence key is not valid.")
    End Function
  End Class

  Public Interface SwDMApplication
    Function GetDocument(FullPathName As String, docType As SwDmDocumentType, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As SwDMDocument10
  End Interface

  Public Interface SwDMDocument10
    Function GetCustomPropertyCount() As Integer
    Function GetCustomPropertyNames() As Object
    Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String
    Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
    Sub SetCustomProperty(FieldName As String, FieldValue As String)
    Function Save() As Integer
    Sub CloseDoc()
  End Interface

  Public Enum SwDmDocumentType
    swDmDocumentUnknown = 0
    swDmDocumentPart = 1
  End Enum

  Public Enum SwDmDocumentOpenError
    swDmDocumentOpenErrorNone = 0
  End Enum

  Public Enum SwDmCustomInfoType
    swDmCustomInfoUnknown = 0
    swDmCustomInfoText = 2
  End Enum

End Namespace
