' This plug-in has no .resx: its icon is the system's application icon.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property icPlugin As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
    End Module
End Namespace
