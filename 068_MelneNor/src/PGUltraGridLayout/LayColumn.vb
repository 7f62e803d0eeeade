' Exposes one UltraGridColumn in a property grid. Key and caption are read-only, Hidden and
' LabelPosition write through to the column, and the cell and header appearances are edited
' through LayAppearance wrappers made when the object is built. The Key getter turns coded
' two-letter prefixes into qualified names for display.
Imports System.ComponentModel

Namespace PGUltraGridLayout
''' <summary>
''' Spalte
''' </summary>
''' <remarks></remarks>
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayColumn
    Inherits GalbeVex.LocalizedObject

    Private _Column As Infragistics.Win.UltraWinGrid.UltraGridColumn

    Private _CellAppearance As LayAppearance
    Private _HeaderAppearance As LayAppearance

    ''' <summary>
    ''' objColumn is never reassigned, so passing it ByRef leaves the caller's variable as it was.
    ''' </summary>
    Public Sub New(ByRef objColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn)
        _Column = objColumn
        ' Both wrappers are created once; the setters below replace only the wrapper, not the
        ' column's appearance objects.
        _CellAppearance = New LayAppearance(_Column.CellAppearance)
        _HeaderAppearance = New LayAppearance(_Column.Header.Appearance)
    End Sub

    ''' <summary>
    ''' Key (Name)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;T;351"), Browsable(True)> _
    Public ReadOnly Property Key() As String
        Get
            ' The prefix test is case-insensitive and tried in this order, and only the first two
            ' characters are replaced, so the rest keeps its case. Example: "xaWeight" becomes
            ' "NcDataAsm.Weight", while "Weight" or a one-letter key is returned as it is.
            If _Column.Key.ToUpper.StartsWith("XA") Then
                Return "NcDataAsm." + _Column.Key.Substring(2)
            ElseIf _Column.Key.ToUpper.StartsWith("XP") Then
                Return "NcDataPrt." + _Column.Key.Substring(2)
            ElseIf _Column.Key.ToUpper.StartsWith("XO") Then
                Return "NcDataOrd." + _Column.Key.Substring(2)
            ElseIf _Column.Key.ToUpper.StartsWith("XN") Then
                Return "NcDataPrg." + _Column.Key.Substring(2)
            ElseIf _Column.Key.ToUpper.StartsWith("XS") Then
                Return "NcDataSht." + _Column.Key.Substring(2)
            Else
                Return _Column.Key
            End If
        End Get
    End Property

    ''' <summary>
    ''' Caption
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;T;352"), Browsable(True)> _
    Public ReadOnly Property Caption() As String
        Get
            Return _Column.Header.Caption
        End Get
    End Property

    ''' <summary>
    ''' Zell-Appearance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;T;353"), Browsable(True)> _
    Public Property CellAppearance() As LayAppearance
        Get
            Return _CellAppearance
        End Get
        Set(ByVal value As LayAppearance)
            ' Assigning a new wrapper sets nothing on the column itself.
            _CellAppearance = value
        End Set
    End Property

    ''' <summary>
    ''' Header-Appearance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;T;354"), Browsable(True)> _
    Public Property HeaderAppearance() As LayAppearance
        Get
            Return _HeaderAppearance
        End Get
        Set(ByVal value As LayAppearance)
            _HeaderAppearance = value
        End Set
    End Property

    ''' <summary>
    ''' Versteckt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;T;355"), Browsable(True)> _
    Public Property Hidden() As Boolean
        Get
            ' Reads and writes the column's own Hidden flag; LayColumnsCollectionEditor adds
            ' "[hidden]" to such columns in its list.
            Return _Column.Hidden
        End Get
        Set(ByVal value As Boolean)
            _Column.Hidden = value
        End Set
    End Property

    ''' <summary>
    ''' Label Position
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <GalbeVex.LocalizedDisplayMode("D;356"), Browsable(True)> _
    Public Property LabelPosition() As Infragistics.Win.UltraWinGrid.LabelPosition
        Get
            ' Goes through the column's RowLayoutColumnInfo rather than a property of the column
            ' itself.
            Return _Column.RowLayoutColumnInfo.LabelPosition
        End Get
        Set(ByVal value As Infragistics.Win.UltraWinGrid.LabelPosition)
            _Column.RowLayoutColumnInfo.LabelPosition = value
        End Set
    End Property

End Class
End Namespace
