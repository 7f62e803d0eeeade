' Lets a property grid edit the font settings of an Infragistics FontData, with each property
' reading and writing the wrapped object directly, so edits reach it at once. Name gets the
' framework's font-name converter and editor, which offer the installed font families as a list,
' and is hidden from designer code serialization.
Imports System.ComponentModel
Imports Infragistics.Win

Namespace PGUltraGridLayout
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayAlternateDataFont
    Inherits GalbeVex.LocalizedObject

    ''' <summary>
    ''' LayAlternateAppearance passes its appearance's FontData here; the field is never replaced
    ''' after construction.
    ''' </summary>
    Private _FontData As FontData

    Public Sub New(ByVal objFontData As FontData)
        _FontData = objFontData
    End Sub

    <GalbeVex.LocalizedDisplayMode("T;371"), Browsable(True)> _
    <TypeConverter(GetType(System.Drawing.FontConverter.FontNameConverter))> _
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Editor("System.Drawing.Design.FontNameEditor, System.Drawing.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Name() As String
        Get
            Return _FontData.Name
        End Get
        Set(ByVal value As String)
            _FontData.Name = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultableBoolean has a Default value besides True and False, so a style can be left unset
    ''' instead of being forced on or off.
    ''' </summary>
    <GalbeVex.LocalizedDisplayMode("T;372"), Browsable(True)> _
    Public Property Bold() As DefaultableBoolean
        Get
            Return _FontData.Bold
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Bold = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;373"), Browsable(True)> _
    Public Property Italic() As DefaultableBoolean
        Get
            Return _FontData.Italic
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Italic = value
        End Set
    End Property

    ''' <summary>
    ''' No range check here; the value goes to FontData unchanged.
    ''' </summary>
    <GalbeVex.LocalizedDisplayMode("T;374"), Browsable(True)> _
    Public Property SizeInPoints() As Single
        Get
            Return _FontData.SizeInPoints
        End Get
        Set(ByVal value As Single)
            _FontData.SizeInPoints = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;375"), Browsable(True)> _
    Public Property Strikeout() As DefaultableBoolean
        Get
            Return _FontData.Strikeout
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Strikeout = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("T;376"), Browsable(True)> _
    Public Property Underline() As DefaultableBoolean
        Get
            Return _FontData.Underline
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Underline = value
        End Set
    End Property

End Class
End Namespace
