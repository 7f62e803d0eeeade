' Checks CodeMeter licenses for two products by trying firm codes in a configurable priority order
' and reporting whether a license was found, is busy, has expired or is missing. AccessCmStick2
' picks the product code and the shared handle field for the product, then AccessCmStick walks the
' list from GetFirmCodePriorityList, opening an entry for each firm code and checking its feature
' map and time limits. A handle left open by that walk stays in _hcmseCam or _hcmseNst until
' ReleaseCmStick2 releases both, so that call should follow once the license is no longer needed.
' GetFirmCodeType turns the firm code that answered into the enum value reported to callers.
Imports System.Text
Public Class clsCodeMeter
    Public Enum cmAccessResultType
        cmARError = -1
        cmARLicensed = 0
        cmARNoLicenseFree = 1
        cmARNotLicensed = 2
        cmARLicenseExpired = 3 'Lizenz ist abgelaufen
    End Enum

    Public Enum cmFirmCodeType
        cmFCNo = -1
        cmFCStandard = 1 '101425
        cmFCVirtual = 2 '5000062
        cmFCUniversal = 3
    End Enum

    Public Enum cmProductCodeType
        cmPCCam = 0
        cmPCNst = 1
    End Enum

    ''' <summary>
    ''' Firm codes tried by the access loops; GetFirmCodePriorityList chooses among these three and
    ''' GetFirmCodeType compares against them to classify the one that answered.
    ''' </summary>
    Public Shared _FirmCode As UInt32 = 101425
    Public Shared _FirmCodeVirtual As UInt32 = 5000062
    Public Shared _FirmCodeUniversal As UInt32 = 6000287

    Public Shared _ProductCodeCam As UInt32 = 1008
    Public Shared _ProductCodeNst As UInt32 = 1009
    ''' <summary>
    ''' Bit mask that must be fully present in an entry's FeatureMap for the product to count as
    ''' licensed.
    ''' </summary>
    Public Shared _FeatureCode As UInt32 = 536870913
    ''' <summary>
    ''' Handles kept open between calls; AccessCmStick writes them through its ByRef parameter and
    ''' ReleaseCmStick2 closes them.
    ''' </summary>
    Private Shared _hcmseCam As CodeMeter.HCMSysEntry = Nothing
    Private Shared _hcmseNst As CodeMeter.HCMSysEntry = Nothing
    ''' <summary>
    ''' Last priority strings read from the settings, overwritten on every GetFirmCodePriorityList
    ''' call.
    ''' </summary>
    Private Shared _FirmCodePriorityCam As String = ""
    Private Shared _FirmCodePriorityNst As String = ""

    ''' <summary>
    ''' Selects the product code and shared handle for the requested product and delegates to
    ''' AccessCmStick; an unknown product value yields cmARNotLicensed, and any exception yields
    ''' cmARError with the full exception text in cmErrorText.
    ''' </summary>
    Public Shared Function AccessCmStick2(ByVal cmFirmCode As cmFirmCodeType, ByVal cmProductCode As cmProductCodeType, ByRef cmErrorText As String, _
                                         ByVal Product As String, ByRef FirmCodeType As cmFirmCodeType) As cmAccessResultType

        Try
            Dim _FirmCode As UInt32 = 0
            If cmFirmCode = cmFirmCodeType.cmFCStandard Then
                _FirmCode = clsCodeMeter._FirmCode
            ElseIf cmFirmCode = cmFirmCodeType.cmFCVirtual Then
                _FirmCode = clsCodeMeter._FirmCodeVirtual
            End If

            If cmProductCode = cmProductCodeType.cmPCCam Then
                Return AccessCmStick(cmProductCode, clsCodeMeter._ProductCodeCam, _hcmseCam, cmErrorText, Product, FirmCodeType)
            ElseIf cmProductCode = cmProductCodeType.cmPCNst Then
                Return AccessCmStick(cmProductCode, clsCodeMeter._ProductCodeNst, _hcmseNst, cmErrorText, Product, FirmCodeType)
            End If

            Return cmAccessResultType.cmARNotLicensed

        Catch ex As Exception
            cmErrorText = ex.ToString
            Return cmAccessResultType.cmARError
        End Try
    End Function

    ''' <summary>
    ''' Tries each firm code in priority order and stops at the first one giving cmARLicensed;
    ''' otherwise the state from the last firm code tried is returned, and an empty priority list
    ''' returns cmARNotLicensed with FirmCodeType cmFCNo. Only busy and expired cases add a line to
    ''' sbError, and that text becomes cmErrorText at the end.
    ''' </summary>
    Private Shared Function AccessCmStick(ByVal ProductCodeType As cmProductCodeType, ByVal ProductCode As UInt32, ByRef hcmse As CodeMeter.HCMSysEntry, ByRef cmErrorText As String, _
                                          ByVal Product As String, ByRef FirmCodeType As cmFirmCodeType) As cmAccessResultType

        Dim state As cmAccessResultType = cmAccessResultType.cmARNotLicensed
        Dim sbError As New StringBuilder
        Dim errIst As String = ""

        FirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCNo

        Dim FirmCodeList As List(Of UInt32) = GetFirmCodePriorityList(ProductCodeType)
        ' Converted lowest time value; an ExpirationTime above it means the entry has an expiry
        ' set.
        Dim _1StDate As DateTime = TimeZoneInfo.ConvertTimeFromUtc(New Date(1, 1, 1), TimeZoneInfo.Local)
        Dim _2000Date As DateTime = TimeZoneInfo.ConvertTimeFromUtc(New Date(2000, 1, 1), TimeZoneInfo.Local)

        For Each FirmCode As UInt32 In FirmCodeList
            Dim cm As New CodeMeter.Api
            Dim cmAccess As New CodeMeter.CmAccess
            cmAccess.FirmCode = FirmCode
            cmAccess.ProductCode = ProductCode
            cmAccess.Ctrl = CType(66304, CodeMeter.CmAccess.[Option])
            hcmse = cm.CmAccess(2, cmAccess)

            ' When the first access fails, a second access with another Ctrl value is tried; if
            ' that one opens an entry carrying the feature, the license exists but could not be
            ' taken, so cmARNoLicenseFree is reported.
            If hcmse Is Nothing Then
                'Fallback Zugriff
                cmAccess.Ctrl = CType(65792, CodeMeter.CmAccess.[Option])
                hcmse = cm.CmAccess(2, cmAccess)

                If hcmse Is Nothing Then
                    state = cmAccessResultType.cmARNotLicensed
                    If cm.CmGetLastErrorCode2 <> 0 Then
                        cmErrorText = cm.CmGetLastErrorText
                    Else
                        cmErrorText = ""
                    End If
                Else
                    FirmCodeType = GetFirmCodeType(FirmCode)
                    'Lizenz vorhanden - Produkt prüfen
                    Dim boxEntry As CodeMeter.CmBoxEntry2

                    ' An entry opened by the fallback access is only inspected and then released,
                    ' never kept.
                    boxEntry = CType(cm.CmGetInfo(hcmse, CType(51, CodeMeter.CmGetInfoOption)), CodeMeter.CmBoxEntry2)
                    If (boxEntry.FeatureMap And _FeatureCode) = _FeatureCode Then
                        'Release
                        ReleaseCmStick(hcmse)
                        state = cmAccessResultType.cmARNoLicenseFree
                        If cm.CmGetLastErrorCode2 <> 0 Then
                            cmErrorText = clsGlobal.Rm.GetString("Msg_NoLicenseFree", "Keine freie Lizenz vorhanden!") & ", " & cm.CmGetLastErrorText
                        Else
                            cmErrorText = clsGlobal.Rm.GetString("Msg_NoLicenseFree", "Keine freie Lizenz vorhanden!")
                        End If
                        errIst = clsGlobal.Rm.GetString("cmAccessResultType_" & state.ToString, state.ToString)
                        ' Adds one info line per firm code with product, firm code, product code,
                        ' localized state and message.
                        sbError.AppendLine(clsGlobal.Rm.GetString("Msg_AccessCmStickInfo", "Produkt: {0}, FirmCode: {1}, ProductCode: {2}, Status: {3}, Info: {4}", Product, FirmCode, ProductCode, errIst, cmErrorText))
                    Else
                        'Release
                        ReleaseCmStick(hcmse)
                        state = cmAccessResultType.cmARNotLicensed
                        If cm.CmGetLastErrorCode2 <> 0 Then
                            cmErrorText = cm.CmGetLastErrorText
                        Else
                            cmErrorText = ""
                        End If
                    End If
                End If
            Else
                FirmCodeType = GetFirmCodeType(FirmCode)
                'Lizenz vorhanden - Produkt prüfen
                Dim boxEntry As CodeMeter.CmBoxEntry2

                boxEntry = CType(cm.CmGetInfo(hcmse, CType(51, CodeMeter.CmGetInfoOption)), CodeMeter.CmBoxEntry2)
                ' Feature present, so time limits decide; the expiry test runs before the usage
                ' period test, so either a future expiry or a running usage period is enough for
                ' cmARLicensed.
                If (boxEntry.FeatureMap And _FeatureCode) = _FeatureCode Then

                    Dim Today As Date = DateAndTime.Today
                    Dim USec As UInt32

                    Dim ExpirationTime As Date = TimeZoneInfo.ConvertTimeFromUtc(boxEntry.ExpirationTime.GetDateTime, TimeZoneInfo.Local)
                    Dim StartTime As Date = TimeZoneInfo.ConvertTimeFromUtc(boxEntry.UsagePeriodStartTime.GetDateTime, TimeZoneInfo.Local)

                    ' A start time equal to the converted base value is treated as not started, so
                    ' the usage period counts from today.
                    If _2000Date = StartTime Then
                        StartTime = Today
                    End If
                    USec = boxEntry.UsagePeriodLifeTime
                    ' Example: USec = 2592000 seconds gives a StopTime 30 days after StartTime;
                    ' with StartTime set to today, the license stays valid through that 30th day.
                    Dim StopTime As Date = StartTime.AddSeconds(USec)

                    ' Comparing .Date values ignores time of day, so the expiry day itself still
                    ' counts as licensed.
                    If _1StDate < ExpirationTime And Today.Date <= ExpirationTime.Date Then
                        state = cmAccessResultType.cmARLicensed

                    ElseIf 0 < USec And Today.Date <= StopTime.Date Then
                        state = cmAccessResultType.cmARLicensed

                    ElseIf _1StDate < ExpirationTime And Today.Date > ExpirationTime.Date Then
                        ' Example: an expiry three days before today gives Tage = 3 for the
                        ' message.
                        Dim Tage As Integer = DateDiff(DateInterval.Day, ExpirationTime.Date, Today)
                        state = cmAccessResultType.cmARLicenseExpired
                        cmErrorText = clsGlobal.Rm.GetString("Msg_LicenseExpired", "Die Lizenz ist seit {0} Tagen abgelaufen!", Tage)
                        errIst = clsGlobal.Rm.GetString("cmAccessResultType_" & state.ToString, state.ToString)
                        sbError.AppendLine(clsGlobal.Rm.GetString("Msg_AccessCmStickInfo", "Produkt: {0}, FirmCode: {1}, ProductCode: {2}, Status: {3}, Info: {4}", Product, FirmCode, ProductCode, errIst, cmErrorText))

                    ElseIf 0 < USec And Today.Date > StopTime.Date Then
                        Dim Tage As Integer = DateDiff(DateInterval.Day, StopTime.Date, Today)
                        state = cmAccessResultType.cmARLicenseExpired
                        cmErrorText = clsGlobal.Rm.GetString("Msg_LicenseExpired", "Die Lizenz ist seit {0} Tagen abgelaufen!", Tage)
                        errIst = clsGlobal.Rm.GetString("cmAccessResultType_" & state.ToString, state.ToString)
                        sbError.AppendLine(clsGlobal.Rm.GetString("Msg_AccessCmStickInfo", "Produkt: {0}, FirmCode: {1}, ProductCode: {2}, Status: {3}, Info: {4}", Product, FirmCode, ProductCode, errIst, cmErrorText))

                    Else
                        ' Reached when the feature is present but neither an expiry nor a usage
                        ' period is set.
                        state = cmAccessResultType.cmARNotLicensed
                        If cm.CmGetLastErrorCode2 <> 0 Then
                            cmErrorText = cm.CmGetLastErrorText
                        Else
                            cmErrorText = ""
                        End If
                    End If
                Else
                    'Release
                    ReleaseCmStick(hcmse)
                    state = cmAccessResultType.cmARNotLicensed
                    If cm.CmGetLastErrorCode2 <> 0 Then
                        cmErrorText = cm.CmGetLastErrorText
                    Else
                        cmErrorText = ""
                    End If
                End If
            End If

            ' Success drops messages collected from earlier firm codes, so cmErrorText ends empty.
            If state = cmAccessResultType.cmARLicensed Then
                sbError.Clear()
                Exit For
            End If
        Next

        ' Every branch ends with the collected messages, which are empty when licensed or when no
        ' firm code added one; texts set inside the loop are overwritten here.
        If state = cmAccessResultType.cmARLicensed Then
            cmErrorText = sbError.ToString
        ElseIf sbError.Length = 0 Then
            cmErrorText = ""
        Else
            cmErrorText = sbError.ToString
        End If

        Return state
    End Function

    ''' <summary>
    ''' Releases both shared handles; an exception is shown in a critical message box instead of
    ''' being thrown.
    ''' </summary>
    Public Shared Sub ReleaseCmStick2()

        Try
            ReleaseCmStick(_hcmseCam)
            ReleaseCmStick(_hcmseNst)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Setting the caller's variable to Nothing after release makes a second call on the same field
    ''' do nothing.
    ''' </summary>
    Private Shared Sub ReleaseCmStick(ByRef hcmse As CodeMeter.HCMSysEntry)
        Dim cm As New CodeMeter.Api
        If Not hcmse Is Nothing Then
            'Release
            cm.CmRelease(hcmse)
            hcmse = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reports whether a process named codemeter is running on this machine.
    ''' </summary>
    Public Shared Function CodeMeterExists() As Boolean
        Dim localByName As Process() = Process.GetProcessesByName("codemeter")
        If localByName.Length = 0 Then
            Return False
        End If
        Return True
    End Function

	''' <summary>
	''' Returns the type of the first firm code in priority order for which an entry opens without
	''' setting a product code, releasing that handle at once; no match or any exception gives
	''' cmFCNo.
	''' </summary>
	Public Shared Function AccessCmStickFirmCode(ByVal ProductCodeType As cmProductCodeType) As cmFirmCodeType
		Try
			Dim FirmCodeType As cmFirmCodeType = cmFirmCodeType.cmFCNo
			Dim FirmCodeList As List(Of UInt32) = GetFirmCodePriorityList(ProductCodeType)

			Dim cm As New CodeMeter.Api
			Dim cmAccess As CodeMeter.CmAccess = Nothing
			Dim hcmse As CodeMeter.HCMSysEntry = Nothing

			For Each FirmCode As UInt32 In FirmCodeList

				cmAccess = New CodeMeter.CmAccess
				cmAccess.FirmCode = FirmCode
				hcmse = cm.CmAccess(2, cmAccess)

				If Not hcmse Is Nothing Then
					'Release
					cm.CmRelease(hcmse)
					FirmCodeType = GetFirmCodeType(FirmCode)
					Exit For
				End If
			Next

			Return FirmCodeType
		Catch ex As Exception
			Return cmFirmCodeType.cmFCNo
		End Try
	End Function

	''' <summary>
	''' Builds the firm code order from a settings string whose characters 1, 2 and 3 select
	''' standard, virtual and universal; other characters are skipped and repeats add repeated
	''' entries. Example: "31" gives universal then standard, and an empty setting falls back to
	''' "123".
	''' </summary>
	Public Shared Function GetFirmCodePriorityList(ByVal ProductCodeType As cmProductCodeType) As List(Of UInt32)
		Dim cmFCP As String = ""
		If ProductCodeType = cmProductCodeType.cmPCCam Then
			_FirmCodePriorityCam = clsGlobal.StA("CodeMeterFirmCodePriorityCam", "")
			cmFCP = _FirmCodePriorityCam
		ElseIf ProductCodeType = cmProductCodeType.cmPCNst Then
			_FirmCodePriorityNst = clsGlobal.StA("CodeMeterFirmCodePriorityNst", "")
			cmFCP = _FirmCodePriorityNst
		End If

		If cmFCP.Length = 0 Then
			cmFCP = "123"
		End If

		Dim FirmCodeList As New List(Of UInt32)
		For Each c As Char In cmFCP
			If c = "1" Then
				FirmCodeList.Add(clsCodeMeter._FirmCode)
			ElseIf c = "2" Then
				FirmCodeList.Add(clsCodeMeter._FirmCodeVirtual)
			ElseIf c = "3" Then
				FirmCodeList.Add(clsCodeMeter._FirmCodeUniversal)
			End If
		Next

		Return FirmCodeList
	End Function

	''' <summary>
	''' Unknown firm codes give cmFCNo.
	''' </summary>
	Public Shared Function GetFirmCodeType(ByVal FirmCode As UInt32) As cmFirmCodeType
		Dim FirmCodeType As cmFirmCodeType = cmFirmCodeType.cmFCNo
		If FirmCode = clsCodeMeter._FirmCode Then
			FirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCStandard
		ElseIf FirmCode = clsCodeMeter._FirmCodeVirtual Then
			FirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCVirtual
		ElseIf FirmCode = clsCodeMeter._FirmCodeUniversal Then
			FirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCUniversal
		End If
		Return FirmCodeType
	End Function
End Class
