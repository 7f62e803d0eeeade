Namespace Global.CammanCmdIface

    ''' <summary>
    ''' The remotable entry of CammanCmd: a host runs the commands of CamCmd.txt through it.
    ''' </summary>
    Public Interface CommanCmdIface
        Sub Execute(args() As String)
    End Interface

End Namespace
