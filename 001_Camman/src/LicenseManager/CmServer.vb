' Describes a license server by address and optional version. Any address other than localhost is
' marked remote, and the version is checked against a fixed minimum.
Imports Camman.LicenseManager

Namespace LicenseManager


Public Class CmServer

    Private _IpAddress As String
    Private _Version As System.Version
    Private _IsRemote As Boolean

    Public Sub New(ByVal sIpAddress As String)
        Me.New(sIpAddress, Nothing)
    End Sub

    Public Sub New(ByVal sIpAddress As String, ByVal version As System.Version)
        _IpAddress = sIpAddress
        _Version = version
        If sIpAddress <> "localhost" Then
            _IsRemote = True
        Else
            _IsRemote = False
        End If
    End Sub

    Public ReadOnly Property IpAddress As String
        Get
            Return _IpAddress
        End Get
    End Property

    Public ReadOnly Property Version As System.Version
        Get
            Return _Version
        End Get
    End Property

    Public ReadOnly Property IsRemote As Boolean
        Get
            Return _IsRemote
        End Get
    End Property

    ''' <summary>
    ''' An unknown version fails. Otherwise Version compares component by component, so
    ''' 6.10.2000.201 fails while 6.10.2000.202 or 7.0 passes.
    ''' </summary>
    Public ReadOnly Property HasRequiredVersion As Boolean
        Get
            If _Version Is Nothing Then Return False
            Dim oRequiredVersion As New Version("6.10.2000.202")
            If _Version.CompareTo(oRequiredVersion) < 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

End Class

End Namespace
