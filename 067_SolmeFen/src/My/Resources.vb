' SolmeFen has no .resx: its two images are blank placeholders.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property ImageCancel As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property
        Friend ReadOnly Property ImageDropDown As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
