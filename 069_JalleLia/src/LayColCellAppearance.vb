Imports System.IO.Directory
Imports System.IO.Path
Imports System.IO.File
Imports MelneNorResources.Resources
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Holds one appearance rule read from a DataRow: the Key, Compare and Value strings plus an
''' optional back color and fore color.
''' </summary>
Public Class LayColCellAppearance
    Private _AppearanceKey As String
    Private _Key As String
    Private _Compare As String
    Private _Value As String
    Private _BackColor As Color = Color.Empty
    Private _ForeColor As Color = Color.Empty
    ''' <summary>
    ''' The row must have the columns Key, Compare, Value, BackColor and ForeColor. The colors are
    ''' stored as ARGB integers, and a DBNull in either becomes Color.Empty, which means no color.
    ''' The three text fields take ToString, so a DBNull there becomes an empty string.
    ''' </summary>
    Sub New(ByRef dr2 As DataRow)
        _Key = dr2("Key").ToString
        _Compare = dr2("Compare").ToString
        _Value = dr2("Value").ToString
        If IsDBNull(dr2("BackColor")) = True Then
            _BackColor = Color.Empty
        Else
            _BackColor = Color.FromArgb(CInt(dr2("BackColor")))
        End If
        If IsDBNull(dr2("ForeColor")) = True Then
            _ForeColor = Color.Empty
        Else
            _ForeColor = Color.FromArgb(CInt(dr2("ForeColor")))
        End If
        ' Built once, here. Key "Status", Compare "=" and Value "5" give "Status_=_5". Setting
        ' Key, Compare or Value later does not rebuild it.
        Me._AppearanceKey = $"{_Key}_{_Compare}_{_Value}"
    End Sub

    Public ReadOnly Property AppearanceKey As String
        Get
            Return _AppearanceKey
        End Get
    End Property

    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property
    Public Property Compare As String
        Get
            Return _Compare
        End Get
        Set(value As String)
            _Compare = value
        End Set
    End Property
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(value As String)
            _Value = value
        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return _BackColor
        End Get
        Set(value As Color)
            _BackColor = value
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return _ForeColor
        End Get
        Set(value As Color)
            _ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' A stored integer 0 gives transparent black from FromArgb, and that does not equal
    ''' Color.Empty, so it still counts as a color. Only a DBNull or an explicitly assigned
    ''' Color.Empty counts as none.
    ''' </summary>
    Function HasBackColor() As Boolean
        Return _BackColor <> Color.Empty
    End Function
    Function HasForeColor() As Boolean
        Return _ForeColor <> Color.Empty
    End Function
End Class
