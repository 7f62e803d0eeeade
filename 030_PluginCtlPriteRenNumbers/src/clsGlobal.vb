''' <summary>
''' Values known to all classes of the plug-in.
''' </summary>
Partial Public Class clsGlobal
  ''' <summary>Resource manager of the plug-in (captions of the data sets).</summary>
  Public Shared RmI As MelneNorResources.MelneNorResourceManager
End Class
