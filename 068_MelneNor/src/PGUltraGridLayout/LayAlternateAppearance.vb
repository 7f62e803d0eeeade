' Presents an Infragistics Appearance in a property grid. Colours and alignments read and write
' the wrapped appearance directly, while the font is edited through a LayAlternateDataFont built
' once over that appearance's FontData. Changes made in the grid therefore land on the appearance
' object handed to the constructor.
Imports System.ComponentModel

Namespace PGUltraGridLayout
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayAlternateAppearance
    Inherits GalbeVex.LocalizedObject

    Private _Appearance As Infragistics.Win.Appearance
    ''' <summary>
    ''' Created in the constructor; replacing it through DataFont does not reassign the appearance's
    ''' own FontData.
    ''' </summary>
    Private _FontData As LayAlternateDataFont
#Region "Constructor"
    Public Sub New(ByVal objAppearance As Infragistics.Win.Appearance)
        _Appearance = objAppearance
        _FontData = New LayAlternateDataFont(_Appearance.FontData)
    End Sub
#End Region

    <GalbeVex.LocalizedDisplayMode("T;361"), Browsable(True)> _
    Public Property BackColor() As Color
        Get
            Return _Appearance.BackColor
        End Get
        Set(ByVal value As Color)
            _Appearance.BackColor = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;362"), Browsable(True)> _
    Public Property ForeColor() As Color
        Get
            Return _Appearance.ForeColor
        End Get
        Set(ByVal value As Color)
            _Appearance.ForeColor = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;363"), Browsable(True)> _
    Public Property TextHAlign() As Infragistics.Win.HAlign
        Get
            Return _Appearance.TextHAlign
        End Get
        Set(ByVal value As Infragistics.Win.HAlign)
            _Appearance.TextHAlign = value
            ' The image follows the text alignment so both move together; the getter reports only
            ' the text side.
            _Appearance.ImageHAlign = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;364"), Browsable(True)> _
    Public Property TextVAlign() As Infragistics.Win.VAlign
        Get
            Return _Appearance.TextVAlign
        End Get
        Set(ByVal value As Infragistics.Win.VAlign)
            _Appearance.TextVAlign = value
            ' Same coupling as TextHAlign: the image's vertical alignment is set to match the
            ' text.
            _Appearance.ImageVAlign = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;365"), Browsable(True)> _
    Public Property DataFont() As LayAlternateDataFont
        Get
            Return _FontData
        End Get
        Set(ByVal value As LayAlternateDataFont)
            _FontData = value
        End Set
    End Property

End Class
End Namespace
