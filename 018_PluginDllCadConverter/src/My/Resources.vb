' This plug-in has no .resx: its icons are the system's application icon.
Namespace My.Resources
    ''' <summary>
    ''' Six icon properties, one general and five whose suffixes match frmMain's Inventor,
    ''' SolidCADCAM, Solidworks, ThinkDesign and DCAM extension keys (Iv, Sd, Sw, Td, Dcam); each
    ''' getter returns the same system icon, so no CAD system gets a look of its own.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' frmMain_Load sets the converter window's icon from this property.
        ''' </summary>
        Friend ReadOnly Property icPlugin As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginIv As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginSd As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginSw As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginTd As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
        Friend ReadOnly Property icPluginDcam As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
    End Module
End Namespace
