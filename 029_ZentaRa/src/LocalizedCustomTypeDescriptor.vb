Imports System.ComponentModel
Imports GalbeVex
Imports MelneNorResources

Namespace ZentaRa
''' <summary>
''' A type descriptor whose properties show localized names, descriptions and categories.
''' </summary>
Public Class LocalizedCustomTypeDescriptor
    Inherits CustomTypeDescriptor

    Public Sub New(ByVal parent As ICustomTypeDescriptor, ByVal rm As MelneNorResourceManager)
        MyBase.New(parent)
        ' RmE is shared, so every localized descriptor in the program uses the resource manager of
        ' the most recently constructed instance.
        LocalizedGlobal.RmE = rm
    End Sub

    Public Overrides Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' Each base property descriptor is wrapped one for one, keeping count and order, so only
        ' the displayed texts change.
        Return New PropertyDescriptorCollection(MyBase.GetProperties(attributes).Cast(Of PropertyDescriptor).Select(Function(pd) New LocalizedPropertyDescriptor(pd)).ToArray())
    End Function

    Public Overrides Function GetProperties() As PropertyDescriptorCollection
        ' Passing Nothing means no attribute filter: all properties are returned, localized.
        Return GetProperties(Nothing)
    End Function

End Class
End Namespace
