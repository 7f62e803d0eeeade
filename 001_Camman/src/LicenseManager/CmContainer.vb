' Represents one license container by a numeric mask and serial, the server it is reached through,
' and its version. Both constructors mark the container as created automatically when no identity
' is given: a Nothing serial string in the first, or mask and serial both zero in the second.
' HasRequiredVersion then judges such containers by the server alone, and all others by the
' container version and the server together.
Imports Camman.LicenseManager

Namespace LicenseManager

Public Class CmContainer

    Private _Mask As UInt16
    Private _Serial As UInt32
    Private _Server As CmServer
    ''' <summary>
    ''' True when the container has no explicit identity; only the constructors set it.
    ''' </summary>
    Private _CreateAutomatically As Boolean
    Private _Version As Version

    Public ReadOnly Property Serial As UInt32
        Get
            Return _Serial
        End Get
    End Property

    Public ReadOnly Property Mask As UInt16
        Get
            Return _Mask
        End Get
    End Property

    Public ReadOnly Property Server As CmServer
        Get
            Return _Server
        End Get
    End Property

    Public ReadOnly Property CreateAutomatically As Boolean
        Get
            Return _CreateAutomatically
        End Get
    End Property

    ''' <summary>
    ''' A container that is not automatic needs a version of at least 3.0 and a server that passes
    ''' its own check. For example, version 2.5 gives False without asking the server, while 3.0
    ''' goes on to the server check.
    ''' </summary>
    Public ReadOnly Property HasRequiredVersion As Boolean
        'reads the version of the codemeter container
        Get
            If _CreateAutomatically = True Then
                Return _Server.HasRequiredVersion
            Else
                If _Version Is Nothing Then
                    Return False
                Else
                    Dim oRequiredVersion As New Version("3.0")
                    If _Version.CompareTo(oRequiredVersion) < 0 Then
                        Return False
                    Else
                        Return _Server.HasRequiredVersion
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property Version As Version
        Get
            Return _Version
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The format has only two placeholders, so the result is the mask and serial joined by a
        ' dash, for example 1-2345678.
        Return String.Format("{0}-{1}", _Mask, _Serial, _Server)
    End Function

    ''' <summary>
    ''' Parses text of the form mask-serial, so "1-2345678" gives mask 1 and serial 2345678. Any
    ''' other shape, or numbers that do not fit UInt16 and UInt32, leaves both at zero instead of
    ''' failing. Nothing does the same: its Split throws and the outer Catch handles it.
    ''' </summary>
    Public Sub New(ByVal serialString As String, ByVal oServer As CmServer, ByVal oVersion As Version)
        _CreateAutomatically = False
        If serialString Is Nothing Then
            _CreateAutomatically = True
        End If

        Try
            Dim S() As String = serialString.Split("-")
            If S.Length = 2 Then
                Try
                    _Mask = UInt16.Parse(S(0))
                    _Serial = UInt32.Parse(S(1))
                Catch ex As Exception
                    _Mask = 0
                    _Serial = 0
                End Try
            Else
                _Mask = 0
                _Serial = 0
            End If
        Catch ex As Exception
            _Mask = 0
            _Serial = 0
        End Try

        _Server = oServer
        _Version = oVersion
    End Sub

    Public Sub New(ByVal oMask As UInt16, ByVal oSerial As UInt32, ByVal oServer As CmServer, ByVal oVersion As Version)
        _Mask = oMask
        _Serial = oSerial
        _Server = oServer
        _Version = oVersion
        _CreateAutomatically = False
        If oMask = 0 AndAlso oSerial = 0 Then
            _CreateAutomatically = True
        End If
    End Sub
End Class

End Namespace
