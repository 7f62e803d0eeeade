Imports System.Resources

''' <summary>The resource manager over an assembly's own resources (My.Resources.ResourceManager).</summary>
Public Class MelneNorResources
  Inherits MelneNorResourceManager

  Public Sub New(ByVal rm As ResourceManager)
    MyBase.New(rm)
  End Sub

End Class
