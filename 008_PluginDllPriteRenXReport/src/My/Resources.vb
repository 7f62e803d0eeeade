' This plug-in has no .resx: its icons are the system's application icon.
Namespace My.Resources
    ''' <summary>
    ''' All four icons return SystemIcons.Application, so the plain, lock, unlock and replace icons
    ''' cannot be told apart. Giving one its own image needs only a change to the matching getter.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property icPlugin As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginLock As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginUnlock As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginReplace As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
    End Module
End Namespace
