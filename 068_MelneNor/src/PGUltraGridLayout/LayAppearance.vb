' Wraps an Infragistics appearance so that a property grid edits it in place: each getter and
' setter goes straight to the wrapped appearance, so a change shows on the grid with no copy or
' apply step. The font goes through the LayDataFont built over the appearance's FontData when the
' wrapper is created.
Imports System.ComponentModel

Namespace PGUltraGridLayout
''' <summary>
''' The same pass-through as LayAlternateAppearance, over a column's cell or header appearance, with
''' LayDataFont and its own display-name identifiers.
''' </summary>
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayAppearance
    Inherits GalbeVex.LocalizedObject

    Private _Appearance As Infragistics.Win.Appearance
    Private _FontData As LayDataFont
#Region "Constructor"
    Public Sub New(ByVal objAppearance As Infragistics.Win.Appearance)
        _Appearance = objAppearance
        ' The font wrapper is made once, here, over the appearance's FontData. A Nothing
        ' appearance fails at this line.
        _FontData = New LayDataFont(_Appearance.FontData)
    End Sub
#End Region

    <GalbeVex.LocalizedDisplayMode("D;T;331"), Browsable(True)> _
    Public Property BackColor() As Color
        Get
            Return _Appearance.BackColor
        End Get
        Set(ByVal value As Color)
            _Appearance.BackColor = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;332"), Browsable(True)> _
    Public Property ForeColor() As Color
        Get
            Return _Appearance.ForeColor
        End Get
        Set(ByVal value As Color)
            _Appearance.ForeColor = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;333"), Browsable(True)> _
    Public Property TextHAlign() As Infragistics.Win.HAlign
        Get
            Return _Appearance.TextHAlign
        End Get
        Set(ByVal value As Infragistics.Win.HAlign)
            _Appearance.TextHAlign = value
            ' Setting the text alignment also sets the image alignment, so an image stays beside
            ' its text. The getter reads only the text alignment.
            _Appearance.ImageHAlign = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;334"), Browsable(True)> _
    Public Property TextVAlign() As Infragistics.Win.VAlign
        Get
            Return _Appearance.TextVAlign
        End Get
        Set(ByVal value As Infragistics.Win.VAlign)
            _Appearance.TextVAlign = value
            _Appearance.ImageVAlign = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;335"), Browsable(True)> _
    Public Property DataFont() As LayDataFont
        Get
            Return _FontData
        End Get
        Set(ByVal value As LayDataFont)
            ' Only the wrapper field is replaced. _Appearance.FontData is not assigned here.
            _FontData = value
        End Set
    End Property

End Class
End Namespace
