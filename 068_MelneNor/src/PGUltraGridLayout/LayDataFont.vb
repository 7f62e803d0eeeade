' Gives a property grid access to the font fields of an Infragistics FontData. Every getter and
' setter passes straight through to the object given to the constructor, so nothing is cached
' here. The Name property carries the framework's font-name converter and editor, which present
' the installed families as choices, and it is kept out of designer serialization.
Imports System.ComponentModel
Imports Infragistics.Win

Namespace PGUltraGridLayout
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayDataFont
    Inherits GalbeVex.LocalizedObject

    ''' <summary>
    ''' Held for the object's lifetime and never replaced.
    ''' </summary>
    Private _FontData As FontData

    Public Sub New(ByVal objFontData As FontData)
        _FontData = objFontData
    End Sub

    <GalbeVex.LocalizedDisplayMode("D;T;341"), Browsable(True)> _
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
    ''' Besides True and False, DefaultableBoolean offers Default, which leaves the style unset
    ''' rather than forcing it.
    ''' </summary>
    <GalbeVex.LocalizedDisplayMode("D;T;342"), Browsable(True)> _
    Public Property Bold() As DefaultableBoolean
        Get
            Return _FontData.Bold
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Bold = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;343"), Browsable(True)> _
    Public Property Italic() As DefaultableBoolean
        Get
            Return _FontData.Italic
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Italic = value
        End Set
    End Property

    ''' <summary>
    ''' Stored unchanged, with no range check in this class.
    ''' </summary>
    <GalbeVex.LocalizedDisplayMode("D;T;344"), Browsable(True)> _
    Public Property SizeInPoints() As Single
        Get
            Return _FontData.SizeInPoints
        End Get
        Set(ByVal value As Single)
            _FontData.SizeInPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Strikeout and Underline follow the same three-state pattern as Bold.
    ''' </summary>
    <GalbeVex.LocalizedDisplayMode("D;T;345"), Browsable(True)> _
    Public Property Strikeout() As DefaultableBoolean
        Get
            Return _FontData.Strikeout
        End Get
        Set(ByVal value As DefaultableBoolean)
            _FontData.Strikeout = value
        End Set
    End Property

    <GalbeVex.LocalizedDisplayMode("D;T;346"), Browsable(True)> _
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
