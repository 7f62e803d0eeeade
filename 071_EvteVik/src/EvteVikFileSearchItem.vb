''' <summary>
''' Holds the inputs and results of one folder search. The root path, depth and search pattern are
''' fixed at construction, while the root status can be set later. The Dirs and Files lists are
''' handed out by reference, so callers fill them in place.
''' </summary>
Public Class EvteVikFileSearchItem
    Private _Root As String
    Private _RootStatus As enumRootStatus
    Private _Depth As Integer
    Private _SearchPattern As String
    Private _Dirs As List(Of String)
    Private _Files As List(Of String)

    Public Sub New(ByVal root As String, ByVal depth As Integer, ByVal searchPattern As String)
        _Root = root
        ' Starts as NotExists, so an item whose root was never checked reads as missing until a
        ' caller sets RootStatus.
        _RootStatus = enumRootStatus.NotExists
        _Depth = depth
        _SearchPattern = searchPattern
        _Dirs = New List(Of String)
        _Files = New List(Of String)
    End Sub

    Public ReadOnly Property Root() As String
        Get
            Return _Root
        End Get
    End Property

    Public Property RootStatus() As enumRootStatus
        Get
            Return _RootStatus
        End Get
        Set(ByVal Value As enumRootStatus)
            _RootStatus = Value
        End Set
    End Property

    Public ReadOnly Property Depth() As Integer
        Get
            Return _Depth
        End Get
    End Property

    Public ReadOnly Property SearchPattern() As String
        Get
            Return _SearchPattern
        End Get
    End Property

    Public ReadOnly Property Dirs() As List(Of String)
        Get
            Return _Dirs
        End Get
    End Property

    Public ReadOnly Property Files() As List(Of String)
        Get
            Return _Files
        End Get
    End Property

End Class
