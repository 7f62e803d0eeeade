Partial Public Class clsProcess
  ''' <summary>How a machine's program call starts its program (MachineExtra02, value list AddinCallMode).</summary>
  Public Enum StartType
    NetShell = 0
    Open = 1
    ShellWait = 2
  End Enum
End Class
