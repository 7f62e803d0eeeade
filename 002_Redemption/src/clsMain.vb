' Runs as a one-shot helper process: Main loads one command row from RedemptionCmd.xml in the temp
' folder and dispatches on its Command column to an address-list search, a Redemption mail send or
' a member lookup dialog. Tabular output goes to RedemptionRes.xml, while the status (Return 1 or
' 0, plus Error text) is written back into the command file itself. A caller must therefore write
' the command first, run this process, and then read both files. The two schema builders define
' the column layouts those XML files share.
Imports System
Imports System.Data
Imports System.IO
Imports System.Windows.Forms

Partial Public Class clsMain

    ' 1/ On créer le fichier RedemptionCmd.xml dans Folder %Temp%
    ' 2/ On appel via Invoke le main avec en parametre RedemptionCmd.xml & RedemptionRes.xml
    ' 3/ On regarde si il y a une ligne dans RedemptionCmd
    '   a. GetDataTableAddressListFind()
    '   b. RdoSendMail()
    '   c. GetDataTableAddressMembers()
    ' 4/ On sauvegarde le resultat dans  RedemptionRes.xml 
    ' 5/ Via Invoke on viens lire se fichier pour récupérer le résultat.

    Public Enum enumOALType
        GAL
        PAB
    End Enum

    <STAThread>
    Public Shared Sub Main()

        Try

            Windows.Forms.Application.EnableVisualStyles()


            ' on declare nos parametres
            Dim strFileCmdRedemption As String = IO.Path.Combine(clsGlobal.TmpDir(), "RedemptionCmd.xml")
            Dim strFileResRedemption As String = IO.Path.Combine(clsGlobal.TmpDir(), "RedemptionRes.xml")
            ' Starting from the fixed schema lets ReadXml type OALType, First and Return as
            ' integers; a missing command file leaves the table empty, so nothing is run.
            Dim dt As DataTable = GetDataTableSchemaRedemption()

            If IO.File.Exists(strFileCmdRedemption) Then
                dt.ReadXml(strFileCmdRedemption)
                dt.AcceptChanges()
            End If

            ' Only a file holding exactly one row is acted on; zero rows or several rows leave
            ' both files untouched and report nothing.
            If dt.Rows.Count = 1 Then

                Dim strCmd As String = dt.Rows(0)("Command")

                If strCmd = "GetDataTableAddressListFind" Then

                    Dim strFilter As String = clsGlobal.NZ(dt.Rows(0)("Filter"), "")
                    ' A missing OALType falls back to 0, the first enum member GAL; a missing
                    ' First becomes 0, read as False.
                    Dim eType As enumOALType = clsGlobal.NZ(dt.Rows(0)("OALType"), 0)
                    Dim bFirst As Boolean = clsGlobal.NZ(dt.Rows(0)("First"), 0)

                    Try

                        ' on recupere le result
                        Dim dttemp As DataTable = GetDataTableAddressListFind(strFilter, eType, bFirst)

                        ' on sauvegarde le resulset
                        dttemp.WriteXml(strFileResRedemption)

                        ' on stocke le resultat
                        dt.Rows(0)("Return") = 1

                    Catch ex As Exception

                        dt.Rows(0)("Return") = 0
                        dt.Rows(0)("Error") = ex.Message

                    End Try

                ElseIf strCmd = "RdoSendMail" Then

                    Dim strFrom As String = clsGlobal.NZ(dt.Rows(0)("From"), "")
                    Dim strTo As String = clsGlobal.NZ(dt.Rows(0)("To"), "")
                    Dim strCc As String = clsGlobal.NZ(dt.Rows(0)("Cc"), "")
                    Dim strSubject As String = clsGlobal.NZ(dt.Rows(0)("Subject"), "")
                    Dim strBody As String = clsGlobal.NZ(dt.Rows(0)("Body"), "")

                    Try

                        ' Any exception from logon, item creation or sending lands in the Catch
                        ' below; the returned Boolean is ignored, because success is signalled
                        ' only by the absence of an exception.
                        RdoSendMail(strFrom, strTo, strCc, strSubject, strBody)

                        ' on stocke le resultat
                        dt.Rows(0)("Return") = 1

                    Catch ex As Exception

                        ' on stocke le resultat
                        dt.Rows(0)("Return") = 0
                        dt.Rows(0)("Error") = ex.Message

                    End Try

                ElseIf strCmd = "GetDataTableAddressMembers" Then

                    Dim strIdx As String = clsGlobal.NZ(dt.Rows(0)("Filter"), "")
                    ' The member table is created outside the Try so it can be written even after
                    ' a failure, giving the caller whatever the dialog left in it.
                    Dim dt2 As DataTable = GetDataTableSchemaAddressList()
                    Dim strError As String = String.Empty
                    Try
                        If GetDataTableAddressMembers(dt2, strIdx, strError) Then
                            ' on sauvegarde le resulset
                            dt2.WriteXml(strFileResRedemption)
                            ' on stocke le resultat
                            dt.Rows(0)("Return") = 1
                        Else
                            ' on sauvegarde le resulset
                            dt2.WriteXml(strFileResRedemption)
                            ' on stocke le resultat
                            dt.Rows(0)("Return") = 0
                            dt.Rows(0)("Error") = strError
                        End If
                    Catch ex As Exception
                        ' on stocke le resultat
                        dt2.WriteXml(strFileResRedemption)
                        dt.Rows(0)("Return") = 0
                        dt.Rows(0)("Error") = ex.Message
                    End Try
                Else
                    ' Return keeps the value read from the command file; only Error marks the
                    ' unrecognised command.
                    dt.Rows(0)("Error") = "Unknow Command"
                End If

                dt.AcceptChanges()
                ' The reply overwrites the request in the same file: the same row plus Return and
                ' Error.
                dt.WriteXml(strFileCmdRedemption)

            End If

        Catch ex As Exception
            ' Failures outside the per-command handlers, such as unreadable XML, are shown in a
            ' system-modal box, and nothing is written back.
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try

    End Sub

    Public Shared Function RdoSendMail(strFrom As String, strTo As String, strCc As String, strSubject As String, strBody As String) As Boolean

        ' Both DLL locations are set before the session is created, so the loader can choose, from
        ' the application folder, the one matching the process bitness.
        Redemption.RedemptionLoader.DllLocation64Bit = IO.Path.Combine(clsGlobal.AppDir(), "redemption64.dll")
        Redemption.RedemptionLoader.DllLocation32Bit = IO.Path.Combine(clsGlobal.AppDir(), "redemption.dll")

        Dim oSession As RDOSession = Redemption.RedemptionLoader.new_RDOSession()
        oSession.Logon()
        Try

            ' The message is created in the Outbox, saved, then sent; Logoff in Finally runs
            ' whether sending succeeds or throws, and exceptions still propagate to Main.
            Dim rdoOutbox As RDOFolder = oSession.GetDefaultFolder(rdoDefaultFolders.olFolderOutbox)

            Dim oMailItem As RDOMail = rdoOutbox.Items.Add()
            oMailItem.SenderEmailAddress = strFrom
            ' strTo is added as a single recipient string, while CC is assigned only when
            ' non-empty.
            oMailItem.Recipients.Add(strTo)
            If strCc.Length > 0 Then oMailItem.CC = strCc
            oMailItem.Subject = strSubject

            ' HTML is detected by a case-insensitive "<html" anywhere in the body:
            ' "<HTML><body>Hi</body></HTML>" goes to HTMLBody, while "Hello" goes to Body.
            If strBody.IndexOf("<html", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                oMailItem.Body = strBody
            Else
                oMailItem.HTMLBody = strBody
            End If

            oMailItem.Save()
            oMailItem.Send()

        Finally
            oSession.Logoff()
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Converts a property value into something a DataTable cell can hold: Nothing becomes DBNull,
    ''' an array becomes one string, and anything else becomes its ToString.
    ''' </summary>
    Public Shared Function RdoAddressEntityFieldValue([objVal] As Object) As Object

        If IsNothing([objVal]) Then

            Return DBNull.Value

        ElseIf IsArray([objVal]) Then

            Try

                Dim objVals As Object = [objVal]
                Dim strVal As String = ""

                ' The type of the first element decides the format: bytes map to one character
                ' each through Chr, so 65,66 gives "AB"; other elements are joined with CRLF. An
                ' element that yields an empty string while strVal is still empty adds no
                ' separator.
                If TypeOf (objVals(LBound(objVals))) Is Byte Then
                    For i As Integer = LBound(objVals) To UBound(objVals)
                        If strVal.Length = 0 Then
                            strVal = Chr(objVals(i))
                        Else
                            strVal &= Chr(objVals(i))
                        End If
                    Next
                Else
                    For i As Integer = LBound(objVals) To UBound(objVals)
                        If strVal.Length = 0 Then
                            strVal = objVals(i).ToString()
                        Else
                            strVal &= vbCrLf & objVals(i).ToString()
                        End If
                    Next
                End If

                Return strVal

            Catch ex As Exception

                ' Any failure, such as an empty array or a Nothing element, yields DBNull rather
                ' than a partial string.
                Return DBNull.Value

            End Try

        Else

            Return [objVal].ToString

        End If

    End Function

    Public Shared Function GetDataTableSchemaAddressList() As DataTable

        ' Layout of the member table written to RedemptionRes.xml; every column is a string, so
        ' any value converted to text fits.
        GetDataTableSchemaAddressList = New DataTable("Item")

        With GetDataTableSchemaAddressList

            'c'est que l'ont veut récupérer

            .Columns.Add("Address", GetType(String))
            .Columns.Add("Alias", GetType(String))
            .Columns.Add("AssistantName", GetType(String))
            .Columns.Add("BusinessTelephoneNumber", GetType(String))
            .Columns.Add("City", GetType(String))
            .Columns.Add("Comments", GetType(String))
            .Columns.Add("CompanyName", GetType(String))
            .Columns.Add("Country", GetType(String))
            .Columns.Add("Department", GetType(String))
            .Columns.Add("DisplayType", GetType(String))
            .Columns.Add("EntryID", GetType(String))
            .Columns.Add("FirstName", GetType(String))
            .Columns.Add("JobTitle", GetType(String))
            .Columns.Add("LastName", GetType(String))
            .Columns.Add("MobileTelephoneNumber", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("NTAccountName", GetType(String))
            .Columns.Add("NTAccountSid", GetType(String))
            .Columns.Add("OfficeLocation", GetType(String))
            .Columns.Add("PostalCode", GetType(String))
            .Columns.Add("SMTPAddress", GetType(String))
            .Columns.Add("StateOrProvince", GetType(String))
            .Columns.Add("StreetAddress", GetType(String))
            .Columns.Add("Type", GetType(String))

            .Columns.Add("PR_OFFICE_LOCATION_A", GetType(String))
            .Columns.Add("PR_EMS_AB_DESCRIPTION", GetType(String))
            .Columns.Add("PR_PRIMARY_FAX_NUMBER", GetType(String))

            ' Making EntryID the primary key makes it required and unique, so a row with a missing
            ' or repeated EntryID is rejected when added.
            .PrimaryKey = New DataColumn() {.Columns("EntryID")}

        End With

    End Function

    Public Shared Function GetDataTableSchemaRedemption() As DataTable

        ' One row layout serves every command: the request fields of each command plus Return and
        ' Error for the reply; fields a command does not use stay empty.
        GetDataTableSchemaRedemption = New DataTable("Item")

        With GetDataTableSchemaRedemption
            .Columns.Add("Command", GetType(String))
            .Columns.Add("Filter", GetType(String))
            .Columns.Add("OALType", GetType(Integer))
            .Columns.Add("First", GetType(Integer))

            .Columns.Add("From", GetType(String))
            .Columns.Add("To", GetType(String))
            .Columns.Add("Cc", GetType(String))
            .Columns.Add("Subject", GetType(String))
            .Columns.Add("Body", GetType(String))

            .Columns.Add("Return", GetType(Integer))
            .Columns.Add("Error", GetType(String))

            .PrimaryKey = New DataColumn() {.Columns("Command")}
        End With

    End Function

    Public Shared Function GetDataTableAddressMembers(ByRef dt As DataTable, strIndex As String, ByRef strMsgError As String) As Boolean
        ' The dialog is handed the table and the index through its fields before it is shown; only
        ' an OK result counts as success, and any other result copies its _MsgError out.
        Using frm As New LorvotroFrmTask
            frm._Dt = dt
            frm._Index = strIndex
            If frm.ShowDialog() <> DialogResult.OK Then
                strMsgError = frm._MsgError
                Return False
            Else
                Return True
            End If
        End Using
    End Function

End Class
