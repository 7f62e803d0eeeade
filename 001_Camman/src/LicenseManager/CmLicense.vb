' Holds one product license read from a container. Fixed catalog data comes through the
' constructor, live counts come later through SetLicenseStatus, and an effective expiration is
' built from expiration and borrow times. Both expiration setters lead into SetEffectiveTime,
' which keeps the earliest nonzero time it sees. Once IsExpired reports true, TotalLicenses and
' AvailableLicenses read as zero, while the stored counts stay unchanged.
Imports Camman.LicenseManager

Namespace LicenseManager

Public Class CmLicense

    Private _FirmCode As UInt32
    Private _ProductCode As UInt32
    Private _TotalLicenses As UInt32
    Private _BorrowedLicenses As UInt32
    Private _AvailableLicenses As UInt32
    Private _UsedLicenses As UInt32
    Private _Users As String()
    Private _ProductItemReference As UInt32
    Private _LicenseQuantity As UInt32
    Private _LicenseBorrowType As CmLicenseBorrowType
    Private _EffectiveExpirationTime As CmTimeExtended
    Private _MaxBorrowSeconds As UInt32
    Private _CmContainer As CmContainer
    Private _Text As String
    Private _FeatureMap As UInt32

    Public ReadOnly Property CmContainer As CmContainer
        Get
            Return _CmContainer
        End Get
    End Property

    Public ReadOnly Property FirmCode As UInt32
        Get
            Return _FirmCode
        End Get
    End Property

    Public ReadOnly Property ProductCode As UInt32
        Get
            Return _ProductCode
        End Get
    End Property

    ''' <summary>
    ''' Reports 0 for an expired license, whatever count SetLicenseStatus last stored.
    ''' </summary>
    Public ReadOnly Property TotalLicenses As UInt32
        Get
            If Me.IsExpired Then Return 0
            Return _TotalLicenses
        End Get
    End Property

    Public ReadOnly Property BorrowedLicenses As UInt32
        Get
            Return _BorrowedLicenses
        End Get
    End Property

    Public ReadOnly Property UsedLicenses As UInt32
        Get
            Return _UsedLicenses
        End Get
    End Property

    Public ReadOnly Property AvailableLicenses As UInt32
        Get
            If Me.IsExpired Then Return 0
            Return _AvailableLicenses
        End Get
    End Property

    ''' <summary>
    ''' Joins the user names with a pipe, so {"u1","u2"} gives "u1|u2". The empty array set by the
    ''' constructor gives an empty string.
    ''' </summary>
    Public ReadOnly Property Users As String
        Get
            Dim sUsers As String = ""
            For Each sUser As String In _Users
                If sUsers <> "" Then sUsers = sUsers & "|"
                sUsers = sUsers & sUser
            Next
            Return sUsers
        End Get
    End Property

    Public ReadOnly Property ProductItemReference As UInt32
        Get
            Return _ProductItemReference
        End Get
    End Property

    ''' <summary>
    ''' Mask and Serial are read through the owning container rather than stored here.
    ''' </summary>
    Public ReadOnly Property Mask As UInt16
        Get
            Return _CmContainer.Mask
        End Get
    End Property

    Public ReadOnly Property Serial As UInt32
        Get
            Return _CmContainer.Serial
        End Get
    End Property

    Public ReadOnly Property LicenseQuantity As UInt32
        Get
            Return _LicenseQuantity
        End Get
    End Property

    Public ReadOnly Property LicenseBorrowType As CmLicenseBorrowType
        Get
            Return _LicenseBorrowType
        End Get
    End Property

    Public ReadOnly Property EffectiveExpirationTime As CmTimeExtended
        Get
            Return _EffectiveExpirationTime
        End Get
    End Property

    Public ReadOnly Property MaxBorrowSeconds As UInt32
        Get
            Return _MaxBorrowSeconds
        End Get
    End Property
    Public ReadOnly Property Text As String
        Get
            Return _Text
        End Get
    End Property

    Public ReadOnly Property FeatureMap As UInt32
        Get
            Return _FeatureMap
        End Get
    End Property

    ''' <summary>
    ''' Counts start at zero, the user list is empty and the expiration is Nothing. Until
    ''' SetLicenseStatus and the expiration setters run, the license reports no licenses and never
    ''' counts as expired.
    ''' </summary>
    Public Sub New(ByVal oCmContainer As CmContainer, ByVal iFirmCode As UInt32, ByVal iProductCode As UInt32, ByVal iProductItemReference As UInt32, ByVal iLicenseQuantity As UInt32, ByVal oLicenseBorrowType As CmLicenseBorrowType, ByVal iMaxBorrowSeconds As UInt32, ByVal sText As String, ByVal iBorrowedLicenses As UInt32, ByVal iFeatureMap As UInt32)
        _FirmCode = iFirmCode
        _ProductItemReference = iProductItemReference
        _LicenseQuantity = iLicenseQuantity
        _LicenseBorrowType = oLicenseBorrowType
        _ProductCode = iProductCode
        _MaxBorrowSeconds = iMaxBorrowSeconds
        _CmContainer = oCmContainer
        _Text = sText
        _EffectiveExpirationTime = Nothing
        _TotalLicenses = 0
        _AvailableLicenses = 0
        _BorrowedLicenses = iBorrowedLicenses
        _Users = New String() {}
        _FeatureMap = iFeatureMap
    End Sub

    ''' <summary>
    ''' Replaces all live counts and the user list at once. Values are stored as given, with no
    ''' check that available and used fit within the total.
    ''' </summary>
    Public Sub SetLicenseStatus(ByVal iTotalLicenses As UInt32, ByVal iAvailableLicenses As UInt32, ByVal xUsers As String(), ByVal iUsedLicenses As UInt32)
        _TotalLicenses = iTotalLicenses
        _AvailableLicenses = iAvailableLicenses
        _Users = xUsers
        _UsedLicenses = iUsedLicenses
    End Sub

    ''' <summary>
    ''' Expiration and borrow expiration share one effective time, and the earlier one wins whatever
    ''' the call order.
    ''' </summary>
    Public Sub SetExpirationTime(ByVal oExpirationTime As CodeMeter.CmTime)
        SetEffectiveTime(oExpirationTime)
    End Sub

    Public Sub SetUsagePeriod()
        Throw New Exception("TODO: Read Usage Period.")
    End Sub


    Public Sub SetBorrowExpirationTime(ByVal oBorrowExpirationTime As CodeMeter.CmTime)
        SetEffectiveTime(oBorrowExpirationTime)
    End Sub

    ''' <summary>
    ''' Ignores Nothing and a zero time, so an unset time never shortens the effective one.
    ''' Otherwise it takes the new time when none is held, when the held one is zero, or when the
    ''' new one is earlier. Holding 5000 seconds, a new 3000 replaces it but a new 7000 does not.
    ''' </summary>
    Private Sub SetEffectiveTime(ByVal oCmTime As CodeMeter.CmTime)
        If oCmTime Is Nothing Then Return

        If oCmTime.SecondsSince01_01_2000 = 0 Then Return

        If _EffectiveExpirationTime Is Nothing Then
            _EffectiveExpirationTime = New CmTimeExtended(oCmTime)
        ElseIf _EffectiveExpirationTime.SecondsSince01_01_2000 = 0 Then   ' Old Driver version does not return _iExpirationTime
            _EffectiveExpirationTime = New CmTimeExtended(oCmTime)
        ElseIf _EffectiveExpirationTime.SecondsSince01_01_2000 > oCmTime.SecondsSince01_01_2000 Then
            _EffectiveExpirationTime = New CmTimeExtended(oCmTime)
        End If
    End Sub

    ''' <summary>
    ''' Without an effective time the license never expires. Otherwise the current local time
    ''' becomes a UTC-based CmTimeExtended for the comparison. Only an expiration strictly later
    ''' than now returns False, so the exact second of expiry already counts as expired.
    ''' </summary>
    Public ReadOnly Property IsExpired As Boolean
        Get
            If _EffectiveExpirationTime Is Nothing Then Return False
            If _EffectiveExpirationTime.CompareTo(New CmTimeExtended(DateTime.Now)) > 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
End Class

End Namespace
