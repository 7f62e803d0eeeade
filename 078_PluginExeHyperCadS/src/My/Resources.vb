Namespace My.Resources

  ''' <summary>
  ''' The program's resources: it ships no icon of its own, so its window keeps the default one.
  ''' </summary>
  Friend Module Resources
    Friend ReadOnly Property icPlugin() As System.Drawing.Icon
      Get
        Return Nothing
      End Get
    End Property
  End Module

End Namespace
