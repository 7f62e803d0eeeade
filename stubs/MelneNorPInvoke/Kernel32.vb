' Stand-in for the maker's MelneNorPInvoke library (kernel32 wrappers): managed equivalents.

Public NotInheritable Class Kernel32

  ''' <summary>The id of the calling thread.</summary>
  Public Shared Function GetCurrentThreadId() As Integer
    Return Threading.Thread.CurrentThread.ManagedThreadId
  End Function

End Class
