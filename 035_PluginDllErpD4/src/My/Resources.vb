' This plug-in has no .resx: its icons are the system's application icon.
Namespace My.Resources
    ''' <summary>
    ''' As a module, the four icons are read as My.Resources members without an instance.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' All four properties return the same system icon, so the icon a caller reads does not
        ''' depend on which property it asks for.
        ''' </summary>
        Friend ReadOnly Property icPlugin As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginImport As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginLog As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginStatus As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
    End Module
End Namespace
