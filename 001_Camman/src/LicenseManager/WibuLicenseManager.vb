' Manages CodeMeter licenses for one firm code through the CodeMeter Api: it enumerates servers,
' containers and licenses, borrows a license from a server container into a client container and
' returns it, and exchanges remote-activation buffers and license files. Every public operation
' opens CmAccess2 handles through the GetHandle helpers, passes them to thin wrappers around the
' CmLt calls, and releases each handle once its step is done, so no handle is kept between public
' calls. Borrowing and returning run a fixed exchange: request from the client, transfer on the
' server, update import on the client, receipt from the client, confirmation on the server, then
' cleanup of removed and returned entries. The firm code given to the constructor is shared by all
' requests, and each produced buffer is handed to the Logging object.
Imports CodeMeter
Imports CodeMeter.Api
Namespace LicenseManager
Public Class WibuLicenseManager

#Region "Private"
    ''' <summary>
    ''' Firm code set on every CmLtRequest and on handle lookups that do not take their firm code
    ''' from a license; it also filters box contents and is matched against activation info.
    ''' </summary>
    Private _FirmCode As UInt32
    ''' <summary>
    ''' Single Api instance used for every CodeMeter call; each wrapper reads CmGetLastErrorCode2
    ''' from it right after a failed call, before any other call on it.
    ''' </summary>
    Private _CmApi As Api
    ''' <summary>
    ''' Receives each WibuCmRaC, WibuCmRaU and WibuCmRaR buffer produced while borrowing or
    ''' returning, together with the container involved.
    ''' </summary>
    Private _Logging As Logging = Nothing
#End Region

#Region "Public"
    ''' <summary>
    ''' Stores the firm code, creates the Logging for the given base path and firm code, and creates
    ''' the Api; no CodeMeter access happens until a method is called.
    ''' </summary>
    Public Sub New(ByVal iFirmCode As UInt32, ByVal sBaseLogPath As String)
        _FirmCode = iFirmCode
        _Logging = New Logging(sBaseLogPath, iFirmCode)
        _CmApi = New Api()
    End Sub

    ''' <summary>
    ''' Collects licenses from localhost and, if requested, all remote servers. When oCmContainer is
    ''' Nothing every container is scanned; otherwise only the box with the same mask and serial.
    ''' lProductCode Nothing means no product-code filter. A server whose scan fails contributes no
    ''' licenses rather than an exception, because ListLicensesSingleServer swallows errors.
    ''' </summary>
    Public Function ListAllLicenses(ByVal bIncludeRemoteServers As Boolean, ByVal bIncludeUserInformation As Boolean, ByVal oCmContainer As CmContainer, Optional ByVal lProductCode As List(Of UInt32) = Nothing) As CmLicense()
        Dim lServers As List(Of CmServer) = ListAllServers(bIncludeRemoteServers)

        Dim aLicenses() As CmLicense = New CmLicense() {}

        For Each oServer As CmServer In lServers
            ' Concat plus ToArray builds a new array per server, so the result keeps server order:
            ' licenses of localhost first, then those of each further server.
            aLicenses = aLicenses.Concat(ListLicensesSingleServer(oServer, bIncludeUserInformation, oCmContainer, lProductCode)).ToArray()
        Next

        Return aLicenses
    End Function
    ''' <summary>
    ''' Builds CmServer objects carrying their runtime version. Each name is probed by opening its
    ''' subsystem; a server that cannot be opened makes GetHandleSubsystem throw, which is not
    ''' caught here and aborts the whole list.
    ''' </summary>
    Private Function ListAllServers(ByVal bIncludeRemoteServers As Boolean) As List(Of CmServer)
        Dim aServer As String()
        Dim sServer As String
        Dim lsServer As New List(Of String)
        Dim lServers As New List(Of CmServer)

        ' localhost is added in every case, so even without remote servers the list has one entry
        ' and is probed.
        lsServer.Add("localhost")
        If bIncludeRemoteServers Then
            ' Both option flags are added, so the reply lists local and remote servers; the names
            ' are appended after localhost in the order returned.
            aServer = _CmApi.CmGetServers(CmGetServersOption.eGetServers_IncludeLocal + CmGetServersOption.eGetServers_IncludeRemote)
            For Each sServer In aServer
                lsServer.Add(sServer)
            Next
        End If

        For Each si As String In lsServer
            Dim hcmseSubsystem As HCMSysEntry = GetHandleSubsystem(New CmServer(si))
            Dim v As System.Version = _CmApi.CmGetVersion(hcmseSubsystem)
            ' The subsystem handle is needed only for the version and is released before the next
            ' server is probed.
            _CmApi.CmRelease(hcmseSubsystem)
            lServers.Add(New CmServer(si, v))
        Next

        Return lServers
    End Function


    ''' <summary>
    ''' Moves a borrowable license from a server container into oBorrowClientContainer for
    ''' iBorrowSeconds. The steps must run in this order because each buffer is the input of the
    ''' next. Each step opens its own handle and releases it before the next step; a failing wrapper
    ''' releases the handle it was given and throws, leaving later steps undone.
    ''' </summary>
    Public Sub BorrowLicense(ByVal oBorrowClientContainer As CmContainer, ByVal oServerLicense As CmLicense, ByVal iBorrowSeconds As UInt32)
        'Create WibuCmRaC
        Dim hcmseFirmItem As HCMSysEntry = GetHandleContainer(oBorrowClientContainer)
        ' Push request with the TransferServer flag; on failure CreatePushRequest releases the
        ' handle itself before throwing.
        Dim xWibuCmRaC As Byte() = CreatePushRequest(hcmseFirmItem)
        _Logging.WriteFile("WibuCmRaC", xWibuCmRaC, oBorrowClientContainer)
        _CmApi.CmRelease(hcmseFirmItem)
        ' Expiry is computed in UTC: for iBorrowSeconds = 3600 it is one hour after the current
        ' UTC time, wrapped as CmTimeExtended for the transfer.
        Dim oBorrowExpTime As Date = DateTime.Now.ToUniversalTime()
        Dim oBorrowExpTimeExtended As New CmTimeExtended(oBorrowExpTime.AddSeconds(iBorrowSeconds))

        'Do borrow
        Dim hcmseServerLicense As HCMSysEntry = GetHandleLicense(oServerLicense)
        ' The server license turns the client request plus the expiry into the update buffer for
        ' the client.
        Dim xWibuCmRaU As Byte() = DoBorrow(hcmseServerLicense, xWibuCmRaC, oBorrowExpTimeExtended)
        _Logging.WriteFile("WibuCmRaU", xWibuCmRaU, oBorrowClientContainer)
        _CmApi.CmRelease(hcmseServerLicense)

        'Import WibuCmRaU
        hcmseFirmItem = GetHandleContainer(oBorrowClientContainer)
        ' The update is imported through a container handle, while the receipt below is created
        ' through a firm item handle of the same container.
        ImportUpdate(hcmseFirmItem, xWibuCmRaU)
        _CmApi.CmRelease(hcmseFirmItem)

        'Create WibuCmRaR
        Dim hcmseClientLicense As HCMSysEntry = GetHandleFirmItem(oBorrowClientContainer)
        Dim xWibuCmRaR As Byte() = CreateReceipt(hcmseClientLicense)
        _Logging.WriteFile("WibuCmRaR", xWibuCmRaR, oBorrowClientContainer)
        _CmApi.CmRelease(hcmseClientLicense)

        'Do CmLtConfirmTransfer
        hcmseServerLicense = GetHandleLicense(oServerLicense)
        ' The server confirms the receipt; after this only the cleanup of stale client entries
        ' remains.
        DoConfirmTransfer(hcmseServerLicense, xWibuCmRaR)
        _CmApi.CmRelease(hcmseServerLicense)

        'Delete expired licenses on fsb
        DoDeleteExpiredAndReturnedLicenses(oBorrowClientContainer)
    End Sub
    ''' <summary>
    ''' Gives a borrowed client license back to the server license it came from. The server license
    ''' is located first, because it is found through the transfer info read from the client license
    ''' handle. The remaining steps follow the same request, transfer, import, receipt and confirm
    ''' order as BorrowLicense, with a full-return request and no expiry.
    ''' </summary>
    Public Sub ReturnLicense(ByVal oClientLicense As CmLicense)
        'GetClientLicense
        Dim hcmseClientLicense As HCMSysEntry = GetHandleLicense(oClientLicense)
        ' Throws if no borrow-server license on any reachable server holds a history entry with
        ' the client's transfer ID; in that case the client handle has already been released by
        ' the callee.
        Dim oServerLicense As CmLicense = GetServerLicenseForClientLicense(hcmseClientLicense)

        'Create WibuCmRaC
        Dim xWibuCmRaC As Byte() = CreateReturnRequest(hcmseClientLicense)
        _Logging.WriteFile("WibuCmRaC", xWibuCmRaC, oClientLicense.CmContainer)
        _CmApi.CmRelease(hcmseClientLicense)

        'Do return
        Dim hcmseServerLicense As HCMSysEntry = GetHandleLicense(oServerLicense)
        ' DoReturn uses the AnyLicense flag rather than TransferServer.
        Dim xWibuCmRaU As Byte() = DoReturn(hcmseServerLicense, xWibuCmRaC)
        _Logging.WriteFile("WibuCmRaU", xWibuCmRaU, oClientLicense.CmContainer)
        _CmApi.CmRelease(hcmseServerLicense)

        'Import WibuCmRaU
        Dim hcmseFirmItem As HCMSysEntry = GetHandleContainer(oClientLicense.CmContainer)
        ImportUpdate(hcmseFirmItem, xWibuCmRaU)
        _CmApi.CmRelease(hcmseFirmItem)

        'Create WibuCmRaR
        Dim hcmseClientLicense1 As HCMSysEntry = GetHandleFirmItem(oClientLicense.CmContainer)
        Dim xWibuCmRaR As Byte() = CreateReceipt(hcmseClientLicense1)
        _Logging.WriteFile("WibuCmRaR", xWibuCmRaR, oClientLicense.CmContainer)
        _CmApi.CmRelease(hcmseClientLicense1)

        'Do CmLtConfirmTransfer
        hcmseServerLicense = GetHandleLicense(oServerLicense)
        DoConfirmTransfer(hcmseServerLicense, xWibuCmRaR)
        _CmApi.CmRelease(hcmseServerLicense)

        'Delete expired licenses on fsb
        DoDeleteExpiredAndReturnedLicenses(oClientLicense.CmContainer)
    End Sub

    ''' <summary>
    ''' Always includes remote servers; the same probing rules as ListAllServers apply.
    ''' </summary>
    Public Function ListAllCmServers() As CmServer()
        Return ListAllServers(True).ToArray()
    End Function

    ''' <summary>
    ''' Gathers containers from each server in server order, each server's part sorted by container
    ''' text; see ListCmContainersSingleServer for how sCmContainerId filters.
    ''' </summary>
    Public Function ListAllCmContainers(ByVal sCmContainerId As String, ByVal bIncludeRemoteServers As Boolean, ByVal bShowCreateContainerAutomatically As Boolean) As CmContainer()
        Dim lServers As List(Of CmServer) = ListAllServers(bIncludeRemoteServers)

        Dim lContainers() As CmContainer = New CmContainer() {}

        For Each oServer As CmServer In lServers
            lContainers = lContainers.Concat(ListCmContainersSingleServer(sCmContainerId, oServer, bShowCreateContainerAutomatically)).ToArray()
        Next

        Return lContainers
    End Function
    ''' <summary>
    ''' Lists the boxes on one server, filtered by sCmContainerId. Nothing keeps boxes where a firm
    ''' item for _FirmCode opens, plus others with mask 3 to 126 and major version 2 or higher.
    ''' "0000" keeps boxes with mask below 127. "1000" keeps boxes with mask 3 to 126 and major
    ''' version 3 or higher. Any other value is compared with the firm item's activation ID. An
    ''' unreachable server yields an empty array instead of an exception.
    ''' </summary>
    Public Function ListCmContainersSingleServer(ByVal sCmContainerId As String, ByVal oServer As CmServer, ByVal bShowCreateContainerAutomatically As Boolean) As CmContainer()
        ' Keyed by the container's ToString, so results come back ordered by that text;
        ' SortedList.Add throws on a key already present.
        Dim slContainers As New SortedList(Of String, CmContainer)
        Dim hcmseSubsystem As HCMSysEntry = Nothing
        Try
            ' Errors are swallowed here; a Nothing handle then skips straight to building the
            ' result.
            hcmseSubsystem = GetHandleSubsystem(oServer)
        Catch ex As Exception
        End Try

        If Not hcmseSubsystem Is Nothing Then
            Dim aBoxInfo As CmBoxInfo() = _CmApi.CmGetBoxes(hcmseSubsystem)

            ' The box list is already read, so the subsystem handle is released before any per-box
            ' access.
            _CmApi.CmRelease(hcmseSubsystem)

            For Each oBoxInfo As CmBoxInfo In aBoxInfo
                Dim v As New System.Version(oBoxInfo.MajorVersion, oBoxInfo.MinorVersion)
                Dim oContainer As New CmContainer(oBoxInfo.BoxMask, oBoxInfo.SerialNumber, oServer, v)

                If sCmContainerId Is Nothing Then
                    'Show all Containers
                    Try
                        ' Opening and releasing the handle only tests whether a firm item for
                        ' _FirmCode exists in this box.
                        Dim hcmseFirmItem As HCMSysEntry = GetHandleFirmItem(oContainer)
                        _CmApi.CmRelease(hcmseFirmItem)
                        slContainers.Add(oContainer.ToString(), oContainer)
                    Catch ex As Exception
                        'Not accessible without ProductCode, but maybe its a WibuKey
                        If oBoxInfo.BoxMask < 127 AndAlso oBoxInfo.BoxMask >= 3 AndAlso oBoxInfo.MajorVersion >= 2 Then
                            slContainers.Add(oContainer.ToString(), oContainer)
                        End If
                    End Try
                ElseIf sCmContainerId = "0000" Then
                    'Show all CmDongles
                    If oBoxInfo.BoxMask < 127 Then
                        slContainers.Add(oContainer.ToString(), oContainer)
                    End If
                ElseIf sCmContainerId = "1000" Then
                    'Show all Dongles including WibuKeys
                    If oBoxInfo.BoxMask < 127 AndAlso oBoxInfo.BoxMask >= 3 AndAlso oBoxInfo.MajorVersion >= 3 Then
                        slContainers.Add(oContainer.ToString(), oContainer)
                    End If
                Else
                    Try
                        Dim hcmseFirmItem As HCMSysEntry = GetHandleFirmItem(oContainer)
                        ' The activation item info of the firm item supplies the ID compared with
                        ' sCmContainerId.
                        Dim oFirmItemInfo As CmActLicenseInfo2 = CType(_CmApi.CmGetInfo(hcmseFirmItem, CmGetInfoOption.eCmGetInfo_ActItemInfo), CmActLicenseInfo2)
                        _CmApi.CmRelease(hcmseFirmItem)
                        If Not oFirmItemInfo Is Nothing Then
                            Dim sFirmItemId As String = oFirmItemInfo.CmActId
                            ' A positive TelephoneId is appended after a dash: CmActId "A" with
                            ' TelephoneId 7 gives "A-7"; with 0 the ID is CmActId alone.
                            If oFirmItemInfo.TelephoneId > 0 Then
                                sFirmItemId = String.Format("{0}-{1}", oFirmItemInfo.CmActId, oFirmItemInfo.TelephoneId)
                            End If

                            ' Both the ID and the firm code must match; any exception in this
                            ' branch drops the box without error.
                            If sFirmItemId = sCmContainerId And oFirmItemInfo.FirmCode = _FirmCode Then
                                slContainers.Add(oContainer.ToString(), oContainer)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' When nothing matched and automatic creation is wanted, a placeholder with mask 0 and
            ' no serial or version is offered for this server.
            If bShowCreateContainerAutomatically AndAlso slContainers.Count = 0 Then
                slContainers.Add("Automatic CmContainer" & oServer.ToString(), New CmContainer(0, Nothing, oServer, Nothing))
            End If
        End If

        ' With Count 0 the upper bound is -1, which gives an empty array.
        Dim aContainers(slContainers.Count - 1) As CmContainer
        For i As Integer = 0 To slContainers.Count - 1

            aContainers(i) = slContainers.Values(i)
        Next

        Return aContainers
    End Function

    ''' <summary>
    ''' Produces the remote context request for a container as UTF-8 text. A local container with
    ''' mask below 127 is opened as a container; a remote one, or one with mask 127 or above, needs
    ''' an existing firm item. The request is built with the FirmItem flag, and the handle is
    ''' released before the text is returned.
    ''' </summary>
    Public Function GetRemoteContextBuffer(ByVal oCmContainer As CmContainer) As String
        Dim hcmseFirmItem As HCMSysEntry
        If (Not oCmContainer.Server.IsRemote) AndAlso oCmContainer.Mask < 127 Then
            hcmseFirmItem = GetHandleContainer(oCmContainer)
        Else
            Try
                hcmseFirmItem = GetHandleFirmItem(oCmContainer)
            Catch ex As Exception
                'It is possible to request updates or register a new CmContainer
                'But only if it is a CmDongle and not if the Firm Item does not exist
                If oCmContainer.Mask < 127 Then
                    ' For a mask below 127 the original error is replaced by this message; for
                    ' higher masks the caught exception is thrown again.
                    Throw New Exception("Cannot create WibuCmRaC file from a remote CmDongle, if Firm Item does not exist.")
                Else
                    Throw ex
                End If
            End Try
        End If

        Dim xRequest As Byte() = CreateRequestToFsb(hcmseFirmItem)
        _CmApi.CmRelease(hcmseFirmItem)

        Return System.Text.Encoding.UTF8.GetString(xRequest)
    End Function
    ''' <summary>
    ''' Counterpart of GetRemoteContextBuffer: the text is turned back into UTF-8 bytes and imported
    ''' with the ImportFirmItemUpdate flag through a container handle, released afterwards; a failed
    ''' import releases it inside ImportUpdateFromFsb and throws.
    ''' </summary>
    Public Sub SetRemoteUpdateBuffer(ByVal sUpdate As String, ByVal oCmContainer As CmContainer)
        Dim hcmseFirmItem As HCMSysEntry = GetHandleContainer(oCmContainer)
        ImportUpdateFromFsb(hcmseFirmItem, System.Text.Encoding.UTF8.GetBytes(sUpdate))
        _CmApi.CmRelease(hcmseFirmItem)
    End Sub
    ''' <summary>
    ''' Imports license file content on localhost.
    ''' </summary>
    Public Function RegisterCmContainer(ByVal sLif As String, ByVal bIsFile As Boolean) As CmContainer
        Return RegisterCmContainer(sLif, New CmServer("localhost"), bIsFile)
    End Function
    ''' <summary>
    ''' When bIsFile is True, sLif is a path whose text replaces it; otherwise sLif already holds
    ''' the content. The text goes as UTF-8 bytes to ImportLif, which returns the container that
    ''' received it.
    ''' </summary>
    Public Function RegisterCmContainer(ByVal sLif As String, ByVal oServer As CmServer, ByVal bIsFile As Boolean) As CmContainer
        If bIsFile Then
            sLif = ReadFileToBuffer(sLif)
        End If

        Return ImportLif(System.Text.Encoding.UTF8.GetBytes(sLif), oServer)
    End Function
#End Region

#Region "Class private (wrapped CodeMeter functions)"
    ''' <summary>
    ''' Opens the CodeMeter subsystem of a server. Only the literal name "localhost" is treated as
    ''' local; any other name, including a numeric address, adds the network option and is set as
    ''' server name. Throws when no handle is returned.
    ''' </summary>
    Private Function GetHandleSubsystem(ByVal oServer As CmServer) As HCMSysEntry
        Dim ad As CmAccess2 = New CmAccess2()
        ad.Ctrl = CmAccess.Option.eCmAccess2_OpenSubsystem

        Dim cao As CmAccessOption = 0

        If oServer.IpAddress <> "localhost" Then
            cao = CmAccessOption.eCmAccess_Network
            ad.Servername = oServer.IpAddress
        End If

        Dim hcmse As HCMSysEntry = _CmApi.CmAccess2(cao, ad)

        If hcmse Is Nothing Then
            Throw New Exception("Subsystem Access Failed.")
        End If

        Return hcmse
    End Function
    ''' <summary>
    ''' Opens a container as smart box and product item by mask and serial. A container without
    ''' server uses the NoUserlimit option; a remote one gets the network option, its server name
    ''' and _FirmCode, while a localhost one gets no firm code. Throws with the container text when
    ''' access fails.
    ''' </summary>
    Private Function GetHandleContainer(ByVal oCmContainer As CmContainer) As HCMSysEntry
        Dim ad As CmAccess2 = New CmAccess2()
        ad.BoxMask = oCmContainer.Mask
        ad.SerialNumber = oCmContainer.Serial
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenProductItem
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenSmartBox

        Dim cao As CmAccessOption = 0

        If oCmContainer.Server Is Nothing Then
            cao = CmAccessOption.eCmAccess_NoUserlimit
        Else

            If oCmContainer.Server.IpAddress <> "localhost" Then
                cao = CmAccessOption.eCmAccess_Network
                ad.Servername = oCmContainer.Server.IpAddress
                ad.FirmCode = _FirmCode
            End If
        End If

        Dim hcmse As HCMSysEntry = _CmApi.CmAccess2(cao, ad)

        If hcmse Is Nothing Then
            Throw New Exception(String.Format("CmContainer {0} not found.", oCmContainer.ToString()))
        End If

        Return hcmse
    End Function
    ''' <summary>
    ''' Like GetHandleContainer but always asks for _FirmCode with product code 0, so it succeeds
    ''' only where a firm item for this firm code exists in the container; used to test for that
    ''' item, to create receipts and to read box contents for cleanup.
    ''' </summary>
    Private Function GetHandleFirmItem(ByVal oCmContainer As CmContainer) As HCMSysEntry
        Dim ad As CmAccess2 = New CmAccess2()
        ad.BoxMask = oCmContainer.Mask
        ad.SerialNumber = oCmContainer.Serial
        ad.FirmCode = _FirmCode
        ad.ProductCode = 0
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenProductItem
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenSmartBox

        Dim cao As CmAccessOption = 0

        If oCmContainer.Server Is Nothing Then
            cao = CmAccessOption.eCmAccess_NoUserlimit
        Else

            If oCmContainer.Server.IpAddress <> "localhost" Then
                cao = CmAccessOption.eCmAccess_Network
                ad.Servername = oCmContainer.Server.IpAddress
            End If
        End If

        Dim hcmse As HCMSysEntry = _CmApi.CmAccess2(cao, ad)

        If hcmse Is Nothing Then
            Throw New Exception(String.Format("Firm Code {1} in CmContainer {0} not found.", oCmContainer.ToString(), ad.FirmCode))
        End If

        Return hcmse
    End Function
    ''' <summary>
    ''' Opens one product item by firm code, product code, product item reference, mask and serial.
    ''' The license's container must have a Server, because its IpAddress is read without a check;
    ''' "localhost" opens locally, any other name over the network.
    ''' </summary>
    Private Function GetHandleLicense(ByVal oLicense As CmLicense) As HCMSysEntry
        Dim ad As New CmAccess2()

        ad = New CmAccess2()

        ad.FirmCode = oLicense.FirmCode
        ad.ProductCode = oLicense.ProductCode
        ad.ProductItemReference = oLicense.ProductItemReference
        ad.BoxMask = oLicense.CmContainer.Mask
        ad.SerialNumber = oLicense.CmContainer.Serial
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenProductItem
        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenSmartBox

        Dim cao As CmAccessOption = 0

        If oLicense.CmContainer.Server.IpAddress <> "localhost" Then
            cao = CmAccessOption.eCmAccess_Network
            ad.Servername = oLicense.CmContainer.Server.IpAddress
        End If

        Dim hcmse As HCMSysEntry = _CmApi.CmAccess2(cao, ad)

        If hcmse Is Nothing Then
            Throw New Exception(String.Format("License {0}:{1} not found.", oLicense.FirmCode, oLicense.ProductCode))
        End If

        Return hcmse
    End Function
    ''' <summary>
    ''' Finds the server license a client license was borrowed from. The client's transfer info
    ''' supplies the source box mask and serial, firm code, product code and transfer ID. Candidates
    ''' come from ListAllLicenses over local and remote servers, limited to that box; a candidate
    ''' must be of type BorrowServer with matching codes, and its transfer history must hold an
    ''' entry whose TransferId equals the client's byte for byte. The first such candidate is
    ''' returned.
    ''' </summary>
    Private Function GetServerLicenseForClientLicense(ByVal oHcmseClientLicense As HCMSysEntry) As CmLicense
        Dim bi As CmBoxEntry2 = CType(_CmApi.CmGetInfo(oHcmseClientLicense, CmGetInfoOption.eCmGetInfo_TransferInfo), CmBoxEntry2)

        ' No server is set, since ListLicensesSingleServer filters boxes only by mask and serial.
        Dim oCmContainer As New CmContainer(bi.TransferBoxMask, bi.TransferSerialNumber, Nothing, Nothing)
        Dim aServerLicenses As CmLicense() = ListAllLicenses(True, False, oCmContainer)
        For Each oServerLicense As CmLicense In aServerLicenses
            If oServerLicense.LicenseBorrowType = CmLicenseBorrowType.BorrowServer AndAlso
               bi.FirmCode = oServerLicense.FirmCode AndAlso
               bi.ProductCode = oServerLicense.ProductCode AndAlso
               bi.TransferBoxMask = oServerLicense.Mask AndAlso
               bi.TransferSerialNumber = oServerLicense.Serial Then

                'Check if BorrowInfo exists in Server License
                Dim ad As New CmAccess2()

                ad.Servername = oServerLicense.CmContainer.Server.IpAddress
                ad.BoxMask = oServerLicense.Mask
                ad.SerialNumber = oServerLicense.Serial
                ad.FirmCode = oServerLicense.FirmCode
                ad.ProductCode = oServerLicense.ProductCode
                ad.ProductItemReference = oServerLicense.ProductItemReference
                ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenProductItem
                ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenSmartBox

                ' This access passes the server name but the NoUserlimit option, not the network
                ' option used by GetHandleLicense.
                Dim hcmseServerLicense As HCMSysEntry = _CmApi.CmAccess2(CmAccessOption.eCmAccess_NoUserlimit, ad)
                Dim aBorrowHistory As CmLtHistory() = CType(_CmApi.CmGetInfo(hcmseServerLicense, CmGetInfoOption.eCmGetInfo_LtHistory), CmLtHistory())
                _CmApi.CmRelease(hcmseServerLicense)

                For Each borrowHistory As CmLtHistory In aBorrowHistory
                    ' Transfer IDs are byte arrays, so they are compared element by element.
                    If CompareTransferId(borrowHistory.TransferId, bi.TransferId) Then
                        Return oServerLicense
                    End If
                Next
            End If
        Next

        'Server License with BorrowInfo not found
        _CmApi.CmRelease(oHcmseClientLicense)
        Throw New Exception("Server License not found.")
    End Function

    ''' <summary>
    ''' Creates the borrow request buffer with the TransferServer flag. Like every wrapper below, on
    ''' failure it reads the last error code, releases the handle passed in and throws with the
    ''' error code's name; on success the caller still owns the handle and must release it.
    ''' </summary>
    Private Function CreatePushRequest(ByVal oHcmseClient As HCMSysEntry) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim rs As Byte() = Nothing
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_TransferServer
        Dim bRs As Boolean = _CmApi.CmLtCreateContext(oHcmseClient, flags, rq, Nothing, rs)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseClient)
            Throw New Exception(rc.ToString())
        End If
        Return rs
    End Function
    ''' <summary>
    ''' Same pattern as CreatePushRequest but with the FullReturn flag, asking for the whole
    ''' borrowed license to go back.
    ''' </summary>
    Private Function CreateReturnRequest(ByVal oHcmseClientLicense As HCMSysEntry) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim rs As Byte() = Nothing
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_FullReturn
        Dim bRs As Boolean = _CmApi.CmLtCreateContext(oHcmseClientLicense, flags, rq, Nothing, rs)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseClientLicense)
            Throw New Exception(rc.ToString())
        End If
        Return rs
    End Function
    ''' <summary>
    ''' Creates the remote context for a firm item, using the FirmItem flag.
    ''' </summary>
    Private Function CreateRequestToFsb(ByVal oHcmseFirmItem As HCMSysEntry) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim rs As Byte() = Nothing
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_FirmItem
        Dim bRs As Boolean = _CmApi.CmLtCreateContext(oHcmseFirmItem, flags, rq, Nothing, rs)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseFirmItem)
            Throw New Exception(rc.ToString())
        End If
        Return rs
    End Function
    ''' <summary>
    ''' Creates the receipt buffer after an update was imported, with the TransferServer flag; this
    ''' receipt is what DoConfirmTransfer hands to the server.
    ''' </summary>
    Private Function CreateReceipt(ByVal oHcmseClient As HCMSysEntry) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim outData As Byte() = Nothing
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_TransferServer
        Dim bRs As Boolean = _CmApi.CmLtCreateReceipt(oHcmseClient, flags, rq, outData)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseClient)
            Throw New Exception(rc.ToString())
        End If
        Return outData
    End Function
    ''' <summary>
    ''' Imports an update buffer produced by DoBorrow or DoReturn, with the TransferServer flag.
    ''' </summary>
    Private Sub ImportUpdate(ByVal oHcmseClient As HCMSysEntry, ByVal xUpdate() As Byte)
        Dim rq As New CmLtRequest
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_TransferServer
        Dim bRs As Boolean = _CmApi.CmLtImportUpdate(oHcmseClient, flags, xUpdate)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseClient)
            Throw New Exception(rc.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Imports an update answering a remote context request, with the ImportFirmItemUpdate flag.
    ''' </summary>
    Private Sub ImportUpdateFromFsb(ByVal oHcmseClient As HCMSysEntry, ByVal xUpdate() As Byte)
        Dim rq As New CmLtRequest
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_ImportFirmItemUpdate
        Dim bRs As Boolean = _CmApi.CmLtImportUpdate(oHcmseClient, flags, xUpdate)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseClient)
            Throw New Exception(rc.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Runs the transfer on the server license for a borrow: the request buffer plus the expiration
    ''' time set in CmLtTransfer yield the update buffer for the client.
    ''' </summary>
    Private Function DoBorrow(ByVal oHcmseServerLicense As HCMSysEntry, ByVal xRequest() As Byte, ByVal oBorrowExpTime As CmTime) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim trans As New CmLtTransfer
        trans.BorrowExpirationTime = oBorrowExpTime
        trans.Ctrl = CmLtTransfer.Option.eCmLtTransfer_BorrowSourceInList

        Dim xResponse As Byte() = Nothing
        Dim bRs As Boolean = _CmApi.CmLtDoTransfer(oHcmseServerLicense, CmLtFlags.eCmLtFlag_TransferServer, trans, xRequest, xResponse)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseServerLicense)
            Throw New Exception(rc.ToString())
        End If
        Return xResponse
    End Function
    ''' <summary>
    ''' Runs the transfer for a return; no expiration is set and the AnyLicense flag is used.
    ''' </summary>
    Private Function DoReturn(ByVal oHcmseServerLicense As HCMSysEntry, ByVal xRequest() As Byte) As Byte()
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim trans As New CmLtTransfer
        trans.Ctrl = CmLtTransfer.Option.eCmLtTransfer_BorrowSourceInList

        Dim xResponse As Byte() = Nothing
        Dim bRs As Boolean = _CmApi.CmLtDoTransfer(oHcmseServerLicense, CmLtFlags.eCmLtFlag_AnyLicense, trans, xRequest, xResponse)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseServerLicense)
            Throw New Exception(rc.ToString())
        End If
        Return xResponse
    End Function
    ''' <summary>
    ''' Passes the client's receipt to the server license to finish a borrow or return.
    ''' </summary>
    Private Sub DoConfirmTransfer(ByVal oHcmseServerLicense As HCMSysEntry, ByVal xReceipt() As Byte)
        Dim rq As New CmLtRequest
        rq.FirmCode = _FirmCode

        Dim tr As New CmLtTransfer
        Dim flags As CmLtFlags = CmLtFlags.eCmLtFlag_TransferServer
        Dim bRs As Boolean = _CmApi.CmLtConfirmTransfer(oHcmseServerLicense, flags, xReceipt)
        If Not bRs Then
            Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(oHcmseServerLicense)
            Throw New Exception(rc.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Clears client entries whose transfer was removed or returned. Box contents are read through
    ''' a firm item handle with both cleanup options, that handle is released, and each entry with
    ''' status removed or returned is opened as a client license and passed to CmLtCleanup. A
    ''' failing cleanup releases that license handle and throws, so later entries stay untouched.
    ''' </summary>
    Private Sub DoDeleteExpiredAndReturnedLicenses(ByVal oCmContainer As CmContainer)
        Dim hcmseFirmItem As HCMSysEntry = GetHandleFirmItem(oCmContainer)

        Dim oBoxInfo As CmBoxInfo = CType(_CmApi.CmGetInfo(hcmseFirmItem, CmGetInfoOption.eCmGetInfo_BoxInfo), CmBoxInfo)
        Dim oSystem As CmSystem = CType(_CmApi.CmGetInfo(hcmseFirmItem, CmGetInfoOption.eCmGetInfo_SYSINFO), CmSystem)

        Dim aBEL2 As CmBoxEntry2() = New CmBoxEntry2() {}

        aBEL2 = _CmApi.CmGetBoxContents2(hcmseFirmItem, CmGetBoxContentsOption.eGetBoxContents_ReturnedLicensesCleanup Or CmGetBoxContentsOption.eGetBoxContents_ExpiredLicensesCleanup, _FirmCode, oBoxInfo)
        _CmApi.CmRelease(hcmseFirmItem)

        ' Entries are walked from the last to the first.
        For i As Integer = aBEL2.Count() - 1 To 0 Step -1

            Dim bel2 As CmBoxEntry2 = aBEL2(i)

            If bel2.TransferStatus = CmBoxEntry2.Status.eTransferRemoved OrElse bel2.TransferStatus = CmBoxEntry2.Status.eTransferReturned Then
                ' Only container, firm code, product code, product item reference and feature map
                ' matter here, because GetHandleLicense reads just the codes, the reference, mask,
                ' serial and server.
                Dim oCmLicense As New CmLicense(oCmContainer, _FirmCode, bel2.ProductCode, bel2.ProductItemRef, Nothing, CmLicenseBorrowType.BorrowClient, Nothing, "", Nothing, bel2.FeatureMap)


                'Delete invalid Entry
                'License rights valdity is expired
                Dim hcmseLicense As HCMSysEntry = GetHandleLicense(oCmLicense)

                If Not _CmApi.CmLtCleanup(hcmseLicense, CmLtCleanupOption.eCmLtCleanup_ExpiredAndReturned) Then
                    Dim rc As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
                    _CmApi.CmRelease(hcmseLicense)
                    Throw New Exception(rc.ToString())
                End If

                _CmApi.CmRelease(hcmseLicense)
            End If

        Next i


    End Sub

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Returns True only if both arrays have the same length and equal bytes at every index: {1,2}
    ''' and {1,2} match, {1,2} and {1,2,3} do not. A Nothing argument throws when Length is read.
    ''' </summary>
    Private Function CompareTransferId(ByVal xTransferId1 As Byte(), ByVal xTransferId2 As Byte()) As Boolean
        If xTransferId1.Length <> xTransferId2.Length Then
            Return False
        End If

        For i As Integer = 0 To xTransferId1.Length - 1
            If xTransferId1(i) <> xTransferId2(i) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function ReadFileToBuffer(ByVal sFileName As String) As String
        ' Reads the whole file as text, using the encoding detection of File.ReadAllText.
        Return System.IO.File.ReadAllText(sFileName)
    End Function
    Private Sub WriteFileFromBuffer(ByVal sFileName As String, ByVal sBuffer As String)
        ' Creates the file or replaces its whole content with the text.
        System.IO.File.WriteAllText(sFileName, sBuffer)
    End Sub

    ''' <summary>
    ''' Imports license file content through the subsystem of oServer. The import must report
    ''' exactly one affected container; zero or several raise an exception. The returned container
    ''' has that mask and serial, this server and no version.
    ''' </summary>
    Private Function ImportLif(ByVal xUpdate() As Byte, ByVal oServer As CmServer) As CmContainer
        Dim hcmseSubsystem As HCMSysEntry = GetHandleSubsystem(oServer)

        Dim aData() As CmFas = Nothing
        Dim bIsUpdate As Boolean = _CmApi.CmExecuteRemoteUpdate(hcmseSubsystem, CmExecuteRemoteUpdateOption.eCmExecuteLicenseImport, xUpdate, Nothing, aData)

        If Not bIsUpdate Then
            Dim cmErr As ErrorCodes2 = _CmApi.CmGetLastErrorCode2()
            _CmApi.CmRelease(hcmseSubsystem)
            Throw New Exception(cmErr.ToString())
        End If

        _CmApi.CmRelease(hcmseSubsystem)

        ' Checked only after the subsystem handle has been released.
        If aData.Count() <> 1 Then
            Throw New Exception("Internal error.")
        End If

        Return New CmContainer(aData(0).Mask, aData(0).Serial, oServer, Nothing)
    End Function

#End Region

#Region "ListAllLicenses"

    ''' <summary>
    ''' Lists licenses of one server: opens its subsystem, scans every box, or only the box whose
    ''' mask and serial equal oCmContainer's, and optionally adds current usage. Any exception ends
    ''' the scan and returns the licenses collected up to that point.
    ''' </summary>
    Public Function ListLicensesSingleServer(ByVal oServer As CmServer, ByVal bIncludeUserInformation As Boolean, ByVal oCmContainer As CmContainer, ByVal lProductCode As List(Of UInt32)) As CmLicense()
        Dim lLicenses As New List(Of CmLicense)

        Try
            Dim hcmseSystem As HCMSysEntry = GetHandleSubsystem(oServer)
            Dim aBoxInfo() As CmBoxInfo = _CmApi.CmGetBoxes(hcmseSystem)

            For Each oBoxInfo As CmBoxInfo In aBoxInfo
                If oCmContainer Is Nothing OrElse (oCmContainer.Mask = oBoxInfo.BoxMask AndAlso oCmContainer.Serial = oBoxInfo.SerialNumber) Then
                    ListLicensesSingleContainer(oServer, hcmseSystem, lLicenses, oBoxInfo, lProductCode)
                End If
            Next

            If bIncludeUserInformation Then
                ' Usage is read after all boxes are scanned, so it is applied to every license of
                ' this server at once.
                GetCurrentUsageInformation(lLicenses, hcmseSystem)
            End If

            _CmApi.CmRelease(hcmseSystem)
        Catch ex As Exception
        End Try

        Return lLicenses.ToArray
    End Function
    ''' <summary>
    ''' Adds a CmLicense for each usable product item of one box. Entries with firm or product code
    ''' 0, products outside lProductCode, borrowed entries, items that cannot be opened and items
    ''' that are not the base item are skipped. For each remaining item the handle supplies transfer
    ''' options, transfer info and entry data, from which type, borrow limits, description and
    ''' expiration times are set.
    ''' </summary>
    Private Sub ListLicensesSingleContainer(ByVal oServer As CmServer, ByVal oHcmseSystem As HCMSysEntry,
                                            ByVal lCmLicenses As List(Of CmLicense), ByVal oBoxInfo As CmBoxInfo, ByVal lProductCode As List(Of UInt32))

        Dim aBoxEntries As CmBoxEntry2() = New CmBoxEntry2() {}
        ' Only detailed license entries for _FirmCode in this box are requested.
        aBoxEntries = _CmApi.CmGetBoxContents2(oHcmseSystem, CmGetBoxContentsOption.eGetBoxContents_DetailedLicensesOnly, _FirmCode, oBoxInfo)

        For Each oBoxEntry As CmBoxEntry2 In aBoxEntries
            If oBoxEntry.FirmCode <> 0 AndAlso oBoxEntry.ProductCode <> 0 Then
                If lProductCode Is Nothing OrElse lProductCode.Contains(oBoxEntry.ProductCode) Then

                    'Test if User can access this license, if it is a borrowed license his cannot
                    If oBoxEntry.TransferStatus <> CmBoxEntry2.Status.eTransferBorrowed Then

                        Dim ad As New CmAccess2()
                        ad.Servername = oServer.IpAddress
                        ad.BoxMask = oBoxInfo.BoxMask
                        ad.SerialNumber = oBoxInfo.SerialNumber
                        ad.FirmCode = oBoxEntry.FirmCode
                        ad.ProductCode = oBoxEntry.ProductCode
                        ad.ProductItemReference = oBoxEntry.ProductItemRef
                        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenSmartBox
                        ad.Ctrl = ad.Ctrl Or CmAccess.Option.eCmAccess2_OpenProductItem

                        Dim cao As CmAccessOption = 0
                        If oServer.IpAddress <> "localhost" Then
                            cao = CmAccessOption.eCmAccess_Network
                            ad.Servername = oServer.IpAddress
                        End If

                        ' A Nothing handle means the item cannot be accessed, and the entry is
                        ' dropped without error.
                        Dim hcmse As HCMSysEntry = _CmApi.CmAccess2(cao, ad)

                        If Not hcmse Is Nothing Then
                            Dim transferOptions As CmLtTransferOptions = CType(_CmApi.CmGetInfo(hcmse, CmGetInfoOption.eCmGetInfo_ItemTransferOptions), CmLtTransferOptions)
                            Dim oProdItemInfo As CmBoxEntry2 = CType(_CmApi.CmGetInfo(hcmse, CmGetInfoOption.eCmGetInfo_TransferInfo), CmBoxEntry2)
                            Dim entryData As CmEntryData() = CType(_CmApi.CmGetInfo(hcmse, CmGetInfoOption.eCmGetInfo_EntryDataList), CmEntryData())

                            'If Multiple Net-Licenses exist, only the base item can be used by our LicenseManager for Licenses activities
                            If oProdItemInfo.ProductItemRef <> oProdItemInfo.ModuleRef Then
                                _CmApi.CmRelease(hcmse)
                                Continue For
                            End If

                            ' Standard by default; BorrowServer when the item allows generic
                            ' transfer with a depth above 0, taking MaxBorrowPeriod as limit;
                            ' BorrowClient when the entry carries a non-zero borrow expiration,
                            ' which overrides BorrowServer. Example: depth 1 with expiration 0
                            ' gives BorrowServer, while any non-zero expiration gives
                            ' BorrowClient.
                            Dim eLicenseType As CmLicenseBorrowType = CmLicenseBorrowType.StandardLicense
                            Dim iMaxBorrowDuration As UInt32 = 0

                            If Not transferOptions Is Nothing AndAlso
                               transferOptions.TransferType = CmLtTransferOptions.eTransferType.eTransferType_Generic AndAlso
                               transferOptions.TransferDepth > 0 Then
                                eLicenseType = CmLicenseBorrowType.BorrowServer
                                iMaxBorrowDuration = transferOptions.MaxBorrowPeriod
                            End If

                            If oBoxEntry.TransferBorrowExpirationTime.SecondsSince01_01_2000 <> 0 Then
                                eLicenseType = CmLicenseBorrowType.BorrowClient
                            End If

                            Dim iBorrowedLicenses As UInt32 = 0
                            ' The borrowed count is read from the still open handle, so it has to
                            ' come before the release below.
                            If eLicenseType = CmLicenseBorrowType.BorrowServer Then
                                'Count amount of in use borrow-licenses
                                iBorrowedLicenses = GetAmountOfBorrowedLicenses(hcmse)
                            End If

                            _CmApi.CmRelease(hcmse)

                            Dim sDescription As String = ""
                            ' Entry data is decoded as UTF-16 and cut to DataLen characters; if
                            ' several description entries exist, the last one wins.
                            For Each ce As CmEntryData In entryData
                                If CmConvert.ToGlobalEntryOption(ce.Ctrl) = CmConvert.GlobalEntryOption.eGlobalEntry_Description Then
                                    sDescription = System.Text.Encoding.Unicode.GetString(ce.Data).Substring(0, ce.DataLen)
                                End If
                            Next

                            Dim oCmVersion As New System.Version(oBoxInfo.MajorVersion, oBoxInfo.MinorVersion)
                            ' The container is rebuilt with this server and the box version, so
                            ' later GetHandleLicense calls on this license reach the same server.
                            Dim oLicense As New CmLicense(New CmContainer(oBoxInfo.BoxMask, oBoxInfo.SerialNumber, oServer, oCmVersion),
                                                          oProdItemInfo.FirmCode, oProdItemInfo.ProductCode, oProdItemInfo.ProductItemRef, oProdItemInfo.LicenseQuantity,
                                                          eLicenseType, iMaxBorrowDuration, sDescription, iBorrowedLicenses, oBoxEntry.FeatureMap)

                            oLicense.SetBorrowExpirationTime(oProdItemInfo.TransferBorrowExpirationTime)
                            oLicense.SetExpirationTime(oProdItemInfo.ExpirationTime)

                            lCmLicenses.Add(oLicense)
                        End If
                    End If

                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds usage figures to licenses that match a license cluster by product item reference,
    ''' serial, mask and firm code. Each match gets total, used and free counts and the users of
    ''' matching checkouts, written as "username(address)"; Distinct drops repeats, so two checkouts
    ''' by the same user from the same address give one entry. Licenses without a matching cluster
    ''' keep their previous status.
    ''' </summary>
    Private Sub GetCurrentUsageInformation(ByVal lLicenses As List(Of CmLicense), ByVal oHcmseSystem As HCMSysEntry)

        Dim aInfoClusters As CmNetInfoCluster() = CType(_CmApi.CmGetInfo(oHcmseSystem, CmGetInfoOption.eCmGetInfo_LicenseCluster), CmNetInfoCluster())
        Dim aInfoUsers As CmNetInfoUserExt() = CType(_CmApi.CmGetInfo(oHcmseSystem, CmGetInfoOption.eCmGetInfo_CheckoutsExt), CmNetInfoUserExt())

        For Each oLicense As CmLicense In lLicenses

            For Each oInfoCluster As CmNetInfoCluster In aInfoClusters
                If oLicense.ProductItemReference = oInfoCluster.ProductItemRef AndAlso
                   oLicense.Serial = oInfoCluster.Serial AndAlso
                   oLicense.Mask = oInfoCluster.Mask AndAlso
                   oLicense.FirmCode = oInfoCluster.FirmCode Then

                    Dim lInfoUsers As New List(Of CmNetInfoUserExt)
                    Dim lInfoUsersToString As New List(Of String)
                    For Each oInfoUser As CmNetInfoUserExt In aInfoUsers
                        If oLicense.ProductItemReference = oInfoUser.ProductItemRef AndAlso
                           oLicense.Serial = oInfoUser.Serial AndAlso
                           oLicense.Mask = oInfoUser.Mask AndAlso
                           oLicense.FirmCode = oInfoUser.FirmCode Then

                            lInfoUsersToString.Add(String.Format("{0}({1})", oInfoUser.Credential.Username, oInfoUser.ClientAddress))
                        End If

                    Next

                    Dim iTotalLicenses As UInt32 = oInfoCluster.TotalLicenses
                    Dim iUsedLicense As UInt32 = oInfoCluster.UsedLicenses
                    Dim iAvailableLicenses As UInt32 = oInfoCluster.FreeLicenses
                    Dim key As String = String.Format("{0}-{1}", oLicense.Mask, oLicense.Serial)

                    oLicense.SetLicenseStatus(iTotalLicenses, iAvailableLicenses, lInfoUsersToString.Distinct.ToArray(), iUsedLicense)
                End If

            Next
        Next

    End Sub
    ''' <summary>
    ''' Counts transfer history entries with status ePushTransfer: a history of three entries of
    ''' which two are push transfers gives 2.
    ''' </summary>
    Private Function GetAmountOfBorrowedLicenses(ByVal oHcmseLicense As HCMSysEntry) As UInt32
        Dim aBorrowHistory As CmLtHistory() = CType(_CmApi.CmGetInfo(oHcmseLicense, CmGetInfoOption.eCmGetInfo_LtHistory), CmLtHistory())

        Dim iCount As UInt32 = 0

        For Each bh As CmLtHistory In aBorrowHistory
            If bh.Status = CmLtHistory.HistoryStatus.ePushTransfer Then
                iCount += 1
            End If
        Next

        Return iCount
    End Function

#End Region


End Class

End Namespace
