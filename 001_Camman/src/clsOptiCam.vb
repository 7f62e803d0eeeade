' Keeps CAM job data in step with an XML file whose path is the job path without extension plus
' ".xml". OptiCamWrite ensures that DATA/PP/MACHINE, PPVARS and COMMONVARS exist, then writes the
' machine settings and every CamData XML attribute as VARIABLE elements. It also ORs
' CammanModified into the stored status. OptiCamRead only acts when that status is exactly 1: it
' imports the P2C_CAMMAN_ variables into the MACHINE and NCDATA tables and the in-memory rows,
' then sets the status to Synchronized. XmlAttrSet and XmlAttrGet share the same VARIABLE lookup
' by name attribute, and XmlAttrSet raises a shared flag so a file is saved only when something
' differs.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports MelneNor.Text
Imports JalleLia
Imports BrariTro.clsDbPf
Public Class clsOptiCam
    ''' <summary>
    ''' The values behave as bit flags: 1 Or 2 = 3, so Synchronized means both flag bits are set.
    ''' The write side ORs in 2, turning a stored 0 into 2, 1 into 3 and 3 into 3.
    ''' </summary>
    Public Enum enumOptiCamMode
        Empty = 0
        OptiCamModified = 1
        CammanModified = 2
        Synchronized = 3
    End Enum

    ''' <summary>
    ''' CAMMAN => OptiCam
    ''' </summary>
    ''' <param name="objCamData">Daten</param>
    ''' <remarks></remarks>
    Public Shared Sub OptiCamWrite(ByRef objCamData As CamData)
        Dim pgP2C_ALLOW_MACHINE_CHANGE As clsPGAllUsersSettings.enumOptiCamTriStateBoolean  'Parameters to configure how OptiCam2CNC exports the MDF files.
        Dim pgP2C_USE_DOC_FOLDER As clsPGAllUsersSettings.enumOptiCamTriStateBoolean        'Parameters to configure how OptiCam2CNC exports the MDF files.
        Dim strJobID As String                                                          'Dateiname
        Dim xmlDoc As XmlDocument                                                       'OptiCam Xml Data
        Dim bolChange As Boolean                                                        'needs to be saved
        Dim xmlNodeDATA As XmlNode                                                      'DATA
        Dim xmlNodePP As XmlNode                                                        'PP
        Dim xmlNodePPVARS As XmlNode                                                    'PPVARS
        Dim xmlNodeCOMMONVARS As XmlNode                                                'COMMONVARS
        Dim enuOptiCamMode As enumOptiCamMode

        ' Any exception below, including a failed load of a malformed file, ends in the message
        ' box and nothing is saved.
        Try
            'Parameterize
            If Not clsGlobal.StA("OptiCamMode", False) Then Exit Sub
            ' A MachineExtra02 value of -1 skips the export before any file is touched.
            If objCamData.GetVal("MachineExtra02", 0) = -1 Then Exit Sub
            ' Both tri-state settings default to BooleanNull, and then the attribute writes
            ' further down are skipped for them.
            pgP2C_ALLOW_MACHINE_CHANGE = clsGlobal.StA("OptiCam_P2C_ALLOW_MACHINE_CHANGE", clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanNull)
            pgP2C_USE_DOC_FOLDER = clsGlobal.StA("OptiCam_P2C_USE_DOC_FOLDER", clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanNull)

            strJobID = objCamData.GetFile("FullFileJobWithoutExtension")
            ' An empty job path leaves no file to target, so nothing is written.
            If strJobID.Length = 0 Then Exit Sub

            'Load or Create
            strJobID += ".xml"
            xmlDoc = New XmlDocument
            xmlDoc.PreserveWhitespace = False
            ' Loading an existing file keeps any variables already present; otherwise the document
            ' starts empty and every container below is created.
            If File.Exists(strJobID) Then
                xmlDoc.Load(strJobID)
            End If
            bolChange = False
            ' Each missing container node is created and marks a change, so a new file always gets
            ' saved even if later values add nothing.
            xmlNodeDATA = xmlDoc.SelectSingleNode("DATA")
            If xmlNodeDATA Is Nothing Then
                bolChange = True
                xmlNodeDATA = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "DATA", Nothing)
                xmlNodeDATA = xmlDoc.AppendChild(xmlNodeDATA)
            End If
            xmlNodePP = xmlNodeDATA.SelectSingleNode("PP")
            If xmlNodePP Is Nothing Then
                bolChange = True
                xmlNodePP = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "PP", Nothing)
                xmlNodePP = xmlNodeDATA.AppendChild(xmlNodePP)
            End If
            Dim xmlNodeMACHINE As XmlNode = xmlNodePP.SelectSingleNode("MACHINE")
            If xmlNodeMACHINE Is Nothing Then
                bolChange = True
                xmlNodeMACHINE = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "MACHINE", Nothing)
                xmlNodeMACHINE = xmlNodePP.AppendChild(xmlNodeMACHINE)
            End If
            xmlNodePPVARS = xmlNodePP.SelectSingleNode("PPVARS")
            If xmlNodePPVARS Is Nothing Then
                bolChange = True
                xmlNodePPVARS = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "PPVARS", Nothing)
                xmlNodePPVARS = xmlNodePP.AppendChild(xmlNodePPVARS)
            End If
            xmlNodeCOMMONVARS = xmlNodePP.SelectSingleNode("COMMONVARS")
            If xmlNodeCOMMONVARS Is Nothing Then
                bolChange = True
                xmlNodeCOMMONVARS = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "COMMONVARS", Nothing)
                xmlNodeCOMMONVARS = xmlNodePP.AppendChild(xmlNodeCOMMONVARS)
            End If

            'PP, MACHINE
            XmlAttrSet(xmlDoc, xmlNodeMACHINE, "group", "string", "", bolChange)
            ' XmlAttrSet only raises bolChange when the VARIABLE is missing or its type or value
            ' text differs, so repeating an export with the same data leaves bolChange False.
            XmlAttrSet(xmlDoc, xmlNodeMACHINE, "name", "string", objCamData.GetValStr("Machine"), bolChange)
            XmlAttrSet(xmlDoc, xmlNodeMACHINE, "path", "string", objCamData.DirNc, bolChange)

            'PP, MACHINE
            If pgP2C_ALLOW_MACHINE_CHANGE = clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanFalse Then
                ' Only an explicit True or False setting is written; with BooleanNull any existing
                ' attribute keeps its value, and an absent one stays absent.
                XmlAttrSet(xmlDoc, xmlNodeMACHINE, "P2C_ALLOW_MACHINE_CHANGE", "boolean", "FALSE", bolChange)
            ElseIf pgP2C_ALLOW_MACHINE_CHANGE = clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanTrue Then
                XmlAttrSet(xmlDoc, xmlNodeMACHINE, "P2C_ALLOW_MACHINE_CHANGE", "boolean", "TRUE", bolChange)
            End If
            If pgP2C_USE_DOC_FOLDER = clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanFalse Then
                XmlAttrSet(xmlDoc, xmlNodeMACHINE, "P2C_USE_DOC_FOLDER", "boolean", "FALSE", bolChange)
            ElseIf pgP2C_USE_DOC_FOLDER = clsPGAllUsersSettings.enumOptiCamTriStateBoolean.BooleanTrue Then
                XmlAttrSet(xmlDoc, xmlNodeMACHINE, "P2C_USE_DOC_FOLDER", "boolean", "TRUE", bolChange)
            End If

            'PP, COMMONVARS
            enuOptiCamMode = CInt(Val(XmlAttrGet(xmlNodeCOMMONVARS, "P2C_CAMMAN_OPTICAM_STATUS"))) Or enumOptiCamMode.CammanModified
            ' The stored status goes through Val, so a missing variable reads as 0, and
            ' CammanModified is then ORed in. For example "" gives 2, "1" gives 3 and "3" stays 3.
            ' A status of 1 left by the other side therefore becomes 3, which OptiCamRead will no
            ' longer import.
            XmlAttrSet(xmlDoc, xmlNodeCOMMONVARS, "P2C_CAMMAN_OPTICAM_STATUS", "integer", CStr(CInt(enuOptiCamMode)), bolChange)
            ' Each CamData attribute becomes or updates a VARIABLE. When two entries share a name,
            ' the later one overwrites the value set by the earlier one.
            For Each I As CamDataNode In objCamData.GetDicXmlAttrs.Values
                XmlAttrSet(xmlDoc, xmlNodeCOMMONVARS, I.AttrName, I.AttrType, I.AttrValue, bolChange)
            Next

            'Save
            If bolChange Then
                ' Saving only on change leaves the file untouched on disk when every variable
                ' already matched.
                xmlDoc.Save(strJobID)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure that the first VARIABLE child of xmlNode whose name attribute equals strAttrName
    ''' has the given type and value. bolChange is only ever set to True here, never reset, so
    ''' callers accumulate it across many calls.
    ''' </summary>
    Private Shared Sub XmlAttrSet(ByRef xmlDoc As XmlDocument, _
                                  ByVal xmlNode As XmlNode, _
                                  ByVal strAttrName As String, _
                                  ByVal strAttrType As String, _
                                  ByVal strAttrValue As String, _
                                  ByRef bolChange As Boolean)
        Try
            Dim strPath As String               'Xml-Path
            Dim xmlNodeXpath As XmlNode         'Suchergebnis
            Dim xmlAttrName As XmlAttribute
            Dim xmlAttrType As XmlAttribute
            Dim xmlAttrValue As XmlAttribute

            ' SelectSingleNode returns only the first match, so if a name occurs twice only the
            ' first element is read or updated.
            strPath = "VARIABLE[@name = '{0}']"

            'Node suchen
            xmlNodeXpath = xmlNode.SelectSingleNode(String.Format(strPath, strAttrName))
            If xmlNodeXpath Is Nothing Then
                'Node existiert nicht
                bolChange = True
                'Attribute anlegen
                xmlAttrName = xmlDoc.CreateAttribute("name")
                xmlAttrName.Value = strAttrName

                xmlAttrType = xmlDoc.CreateAttribute("type")
                xmlAttrType.Value = strAttrType

                xmlAttrValue = xmlDoc.CreateAttribute("value")
                xmlAttrValue.Value = strAttrValue
                'Node anlegen
                xmlNodeXpath = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "VARIABLE", Nothing)
                xmlNodeXpath.Attributes.Append(xmlAttrName)
                xmlNodeXpath.Attributes.Append(xmlAttrType)
                xmlNodeXpath.Attributes.Append(xmlAttrValue)
                xmlNodeXpath = xmlNode.AppendChild(xmlNodeXpath)
                ' The empty text child stops the element being serialised as a self-closing tag.
                xmlNodeXpath.AppendChild(xmlDoc.CreateTextNode(""))
            Else
                'Node existiert
                xmlAttrName = xmlNodeXpath.Attributes.GetNamedItem(strAttrName)
                xmlAttrType = xmlNodeXpath.Attributes.GetNamedItem("type")
                xmlAttrValue = xmlNodeXpath.Attributes.GetNamedItem("value")

                ' Comparisons are ordinal string equality, so "TRUE" against "true" or "1.0"
                ' against "1" counts as a difference and rewrites the attribute.
                If xmlAttrType Is Nothing Then
                    bolChange = True
                    'Attribute existiert nicht
                    xmlAttrType = xmlDoc.CreateAttribute("type")
                    xmlAttrType.Value = strAttrType
                    xmlNodeXpath.Attributes.SetNamedItem(xmlAttrType)
                ElseIf xmlAttrType.Value <> strAttrType Then
                    bolChange = True
                    'Attribute weicht ab
                    xmlAttrType.Value = strAttrType
                End If
                If xmlAttrValue Is Nothing Then
                    bolChange = True
                    'Attribute existiert nicht
                    xmlAttrValue = xmlDoc.CreateAttribute("value")
                    xmlAttrValue.Value = strAttrValue
                    xmlNodeXpath.Attributes.SetNamedItem(xmlAttrValue)
                ElseIf xmlAttrValue.Value <> strAttrValue Then
                    bolChange = True
                    'Attribute weicht ab
                    xmlAttrValue.Value = strAttrValue
                End If
            End If
        Catch ex As Exception

            ' The rethrow sends the error to the caller's Catch, which shows the message box.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the value attribute of the first VARIABLE with the given name, or an empty string
    ''' when either the element or its value attribute is missing. Callers turn that empty string
    ''' into 0 with Val.
    ''' </summary>
    Private Shared Function XmlAttrGet(ByVal xmlNode As XmlNode, ByVal strAttrName As String) As String
        Try
            Dim strReturn As String = ""    'Return-Value
            Dim strPath As String           'Xml-Path
            Dim xmlNodeXpath As XmlNode     'Suchergebnis
            Dim xmlAttrName As XmlAttribute
            Dim xmlAttrType As XmlAttribute
            Dim xmlAttrValue As XmlAttribute
            strPath = "VARIABLE[@name = '{0}']"
            'Node suchen
            xmlNodeXpath = xmlNode.SelectSingleNode(String.Format(strPath, strAttrName))
            If Not xmlNodeXpath Is Nothing Then
                'Node existiert
                xmlAttrName = xmlNodeXpath.Attributes.GetNamedItem(strAttrName)
                xmlAttrType = xmlNodeXpath.Attributes.GetNamedItem("type")
                xmlAttrValue = xmlNodeXpath.Attributes.GetNamedItem("value")
                If Not xmlAttrValue Is Nothing Then
                    strReturn = xmlAttrValue.Value.ToString
                End If
            End If
            XmlAttrGet = strReturn
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A result of 0 covers both "nothing changed" and every early exit or error, so callers cannot
    ''' tell these apart. Exit Function also yields 0 because the function result is never assigned
    ''' before it.
    ''' </summary>
    Public Shared Function OptiCamRead(ByRef objCamData As CamData, ByVal dbCnn As DbConnection) As Integer
        '0: keine Updaes
        '1: Machine aktualisiert
        '2: CamData aktualisiert
        '3: tlMachine, tlCamData aktualisiert
        Dim bolChange As Boolean
        Dim xmlDoc As XmlDocument
        Dim xmlNodeDATA As XmlNode
        Dim xmlNodePP As XmlNode
        Dim xmlNodeCOMMONVARS As XmlNode
        Dim ddcM As DbCommand
        Dim ddcD As DbCommand
        Dim lisM As List(Of String)
        Dim lisD As List(Of String)
        Dim attrName As XmlAttribute
        Dim attrType As XmlAttribute
        Dim attrValue As XmlAttribute
        Dim nodelist As XmlNodeList
        Dim intRet As Integer = 0
        Dim bolUpdateFailed As Boolean = False
        Dim strJobID As String
        Try
            ' These guards end the call before any file or database access.
            If Not clsGlobal.StA("OptiCamMode", False) Then Return 0
            If objCamData Is Nothing Then Return 0
            If dbCnn Is Nothing Then Return 0
            If objCamData.GetVal("MachineExtra02", 0) = -1 Then Exit Function

            strJobID = objCamData.GetFile("FullFileJobWithoutExtension")
            If strJobID.Length = 0 Then Exit Function

            strJobID += ".xml"                                  'JobID für Load or Create
            xmlDoc = New XmlDocument
            xmlDoc.PreserveWhitespace = False
            ' A file that fails to load ends the call with 0, before any database access.
            If File.Exists(strJobID) Then
                Try
                    xmlDoc.Load(strJobID)
                Catch ex As Exception
                    Return 0
                End Try
            End If
            bolChange = False
            xmlNodeDATA = xmlDoc.SelectSingleNode("DATA")
            ' Unlike the write side, missing containers are not created here; without them there
            ' is nothing to import.
            If xmlNodeDATA Is Nothing Then Return 0
            xmlNodePP = xmlNodeDATA.SelectSingleNode("PP")
            If xmlNodePP Is Nothing Then Return 0
            xmlNodeCOMMONVARS = xmlNodePP.SelectSingleNode("COMMONVARS")
            If xmlNodeCOMMONVARS Is Nothing Then Return 0

            'Check Status
            If Val(XmlAttrGet(xmlNodeCOMMONVARS, "P2C_CAMMAN_OPTICAM_STATUS")) <> 1 Then Return 0

            ' One command is built for MACHINE, using drM columns, and one for NCDATA, using drD
            ' columns. The lists collect "COLUMN=@COLUMN" fragments that later form each SET
            ' clause.
            ddcM = dbCnn.CreateCommand
            ddcD = dbCnn.CreateCommand
            lisM = New List(Of String)
            lisD = New List(Of String)

            'Datenübernahme
            nodelist = xmlNodeCOMMONVARS.ChildNodes
            For Each node As Xml.XmlNode In nodelist
                'Werte übernehmen
                attrName = node.Attributes.GetNamedItem("name")
                attrType = node.Attributes.GetNamedItem("type")
                attrValue = node.Attributes.GetNamedItem("value")
                If Not attrName Is Nothing AndAlso Not attrValue Is Nothing Then
                    ' A name qualifies when it starts with P2C_CAMMAN_ but not with the MACHINE,
                    ' FILENAME or PROGRAMNUMBER variants. The status variable also passes this
                    ' filter, but it is only used if a column named OPTICAM_STATUS exists.
                    Dim strNameCaps = attrName.Value.ToString.ToUpper
                    If strNameCaps.StartsWith("P2C_CAMMAN_", StringComparison.CurrentCultureIgnoreCase) _
                      AndAlso Not strNameCaps.StartsWith("P2C_CAMMAN_MACHINE", StringComparison.CurrentCultureIgnoreCase) _
                      AndAlso Not strNameCaps.StartsWith("P2C_CAMMAN_FILENAME", StringComparison.CurrentCultureIgnoreCase) _
                      AndAlso Not strNameCaps.StartsWith("P2C_CAMMAN_PROGRAMNUMBER", StringComparison.CurrentCultureIgnoreCase) Then

                        ' What remains after the prefix is the column name looked up next; for
                        ' example P2C_CAMMAN_FEED gives FEED.
                        strNameCaps = Vb6Replace(strNameCaps, "P2C_CAMMAN_", "", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                        Dim strValue = attrValue.Value.ToString
                        Dim p As DbParameter = Nothing
                        Dim dc As DataColumn = Nothing
                        ' drM is checked first, so a column name present in both tables only ever
                        ' updates MACHINE.
                        If objCamData.drM.Table.Columns.Contains(strNameCaps) Then
                            'tlMachine
                            dc = objCamData.drM.Table.Columns(strNameCaps)
                            Dim oldValue = objCamData.drM(strNameCaps)

                            If dc.DataType Is GetType(String) Then
                                ' Text arriving with bare LF line breaks is stored with CR LF.
                                If strValue.IndexOf(vbLf) > -1 Then strValue = strValue.Replace(vbLf, vbCrLf)
                            End If
                            p = ddcM.CreateParameter
                            p.ParameterName = "@" & strNameCaps
                            p.DbType = BrariTro.clsDbPf.GetDbType(dc.DataType.Name)
                            ' The parameter starts as DBNull and is only replaced when a parse
                            ' succeeds, so a value that fails to parse is written as NULL.
                            p.Value = System.DBNull.Value

                            Dim ov2 As Object = Nothing
                            ' An empty value always becomes NULL, whatever the column type.
                            If strValue.Length = 0 Then
                                p.Value = System.DBNull.Value
                            ElseIf dc.DataType Is GetType(Byte) Then
                                If Byte.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Int16) Then
                                If Int16.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Int32) Then
                                If Int32.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Double) Then
                                ' Commas become dots before an invariant-culture parse, so "1,5"
                                ' and "1.5" both give 1.5. A value such as "1,234.5" becomes
                                ' "1.234.5", fails to parse and ends up as NULL.
                                strValue = strValue.Replace(",", ".")
                                If Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(DateTime) Then
                                ' Dates are parsed with English culture rules, independent of the
                                ' machine's locale.
                                If Date.TryParse(strValue, New CultureInfo("en"), DateTimeStyles.None, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(String) Then
                                ' Values are cut to MaxLength only when the limit is between 0 and
                                ' 255. For example, a limit of 10 and a 14-character value keeps
                                ' the first 10 characters; a limit of -1 leaves the value whole.
                                If dc.MaxLength >= 0 AndAlso dc.MaxLength <= 255 AndAlso dc.MaxLength < strValue.Length Then
                                    ov2 = strValue.Substring(0, dc.MaxLength)
                                Else
                                    ov2 = strValue
                                End If
                                p.Value = ov2
                            Else
                                ' Column types not listed above receive the raw string.
                                ov2 = strValue
                                p.Value = ov2
                            End If

                            ' Only values that differ from the in-memory row are sent. A DBNull
                            ' row value equals a DBNull parameter, so an empty variable on a NULL
                            ' column is skipped.
                            If Not oldValue.Equals(p.Value) Then
                                ' When a name appears twice with differing values, the first one
                                ' is kept and later ones are dropped.
                                If Not lisM.Contains(strNameCaps & "=" & p.ParameterName) Then
                                    ddcM.Parameters.Add(p)
                                    lisM.Add(strNameCaps & "=" & p.ParameterName)
                                End If
                            End If
                        ElseIf objCamData.drD.Table.Columns.Contains(strNameCaps) Then
                            'tlCamData
                            dc = objCamData.drD.Table.Columns(strNameCaps)
                            Dim oldValue = objCamData.drD(strNameCaps)

                            If dc.DataType Is GetType(String) Then
                                If strValue.IndexOf(vbLf) > -1 Then strValue = strValue.Replace(vbLf, vbCrLf)
                            End If
                            ' This branch repeats the MACHINE conversion rules for the drD row.
                            p = ddcD.CreateParameter
                            p.ParameterName = "@" & strNameCaps
                            p.DbType = BrariTro.clsDbPf.GetDbType(dc.DataType.Name)
                            p.Value = System.DBNull.Value

                            Dim ov2 As Object = Nothing
                            If strValue.Length = 0 Then
                                p.Value = System.DBNull.Value
                            ElseIf dc.DataType Is GetType(Byte) Then
                                If Byte.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Int16) Then
                                If Int16.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Int32) Then
                                If Int32.TryParse(strValue, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(Double) Then
                                strValue = strValue.Replace(",", ".")
                                If Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(DateTime) Then
                                If Date.TryParse(strValue, New CultureInfo("en"), DateTimeStyles.None, ov2) Then p.Value = ov2
                            ElseIf dc.DataType Is GetType(String) Then
                                If dc.MaxLength >= 0 AndAlso dc.MaxLength <= 255 AndAlso dc.MaxLength < strValue.Length Then
                                    ov2 = strValue.Substring(0, dc.MaxLength)
                                Else
                                    ov2 = strValue
                                End If
                                p.Value = ov2
                            Else
                                ov2 = strValue
                                p.Value = ov2
                            End If

                            If Not oldValue.Equals(p.Value) Then
                                If Not lisD.Contains(strNameCaps & "=" & p.ParameterName) Then
                                    ddcD.Parameters.Add(p)
                                    lisD.Add(strNameCaps & "=" & p.ParameterName)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            intRet = 0
            ' The database is touched only when at least one value differs; otherwise the return
            ' value stays 0 and only the status is updated.
            If ddcM.Parameters.Count > 0 Or ddcD.Parameters.Count > 0 Then
                ' The connection is opened only if it is closed, but it is closed afterwards
                ' whenever it is open, even if the caller passed it in open.
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                If ddcM.Parameters.Count > 0 Then
                    ' The key comes from the MACHINE value on the NCDATA row and is added after
                    ' lisM is filled, so it appears only in the WHERE clause.
                    ddcM.Parameters.Add(BrariTro.clsDbPf.CreateParameter(ddcM, "@MACHINE", objCamData.drD("MACHINE")))
                    ' Example result: "UPDATE MACHINE SET FEED=@FEED, SPEED=@SPEED WHERE
                    ' MACHINE=@MACHINE".
                    ddcM.CommandText = "UPDATE MACHINE SET " + String.Join(", ", lisM.ToArray) + " WHERE MACHINE=@MACHINE"
                    BrariTro.clsDbPf.CommandFix(ddcM)
                    ' Each table runs in its own transaction, so MACHINE can commit while NCDATA
                    ' rolls back; the return bits show which ones succeeded.
                    ddcM.Transaction = dbCnn.BeginTransaction
                    Try
                        ddcM.ExecuteNonQuery()
                        ddcM.Transaction.Commit()
                        'objCamData.tlMachine anpassen
                        For Each p As DbParameter In ddcM.Parameters
                            ' The column name is recovered from the parameter name, and the key
                            ' parameter is skipped so the row's own key column is not overwritten.
                            Dim strColumn = p.ParameterName.Replace("@", "").Replace(":", "").Replace("?", "")
                            If strColumn <> "MACHINE" Then objCamData.drM(strColumn) = p.Value
                        Next
                        ' AcceptChanges stops the copied values from showing as pending edits,
                        ' since they are already stored.
                        objCamData.drM.AcceptChanges()
                        intRet = 1
                    Catch ex As Exception
                        ' After a rollback, bolUpdateFailed keeps the status from moving to
                        ' Synchronized, so it stays at 1 and a later read imports again.
                        ddcM.Transaction.Rollback()
                        bolUpdateFailed = True
                    End Try
                End If
                If ddcD.Parameters.Count > 0 Then
                    ' NCDATA rows are matched on the CamData file name, which, like the machine
                    ' key, is kept out of the SET list.
                    ddcD.Parameters.Add(BrariTro.clsDbPf.CreateParameter(ddcD, "@FILENAME", objCamData.Filename))
                    ddcD.CommandText = "UPDATE NCDATA SET " + String.Join(", ", lisD.ToArray) + " WHERE FILENAME=@FILENAME"
                    BrariTro.clsDbPf.CommandFix(ddcD)
                    ddcD.Transaction = dbCnn.BeginTransaction
                    Try
                        ddcD.ExecuteNonQuery()
                        ddcD.Transaction.Commit()
                        'objCamData.tlCamData anpassen
                        For Each p As DbParameter In ddcD.Parameters
                            Dim strColumn = p.ParameterName.Replace("@", "").Replace(":", "").Replace("?", "")
                            If strColumn <> "FILENAME" Then objCamData.drD(strColumn) = p.Value
                        Next
                        objCamData.drD.AcceptChanges()
                        ' ORing keeps bit 1 from the MACHINE update, so 1 becomes 3 when both
                        ' tables are updated.
                        intRet = intRet Or 2
                    Catch ex As Exception
                        ddcD.Transaction.Rollback()
                        bolUpdateFailed = True
                    End Try
                End If
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End If


            'Status Cammann to OpticAm
            If Not bolUpdateFailed Then XmlAttrSet(xmlDoc, xmlNodeCOMMONVARS, "P2C_CAMMAN_OPTICAM_STATUS", "integer", CStr(CInt(enumOptiCamMode.Synchronized)), bolChange)
            ' The status is set to 3 whenever no update failed, even when nothing differed;
            ' bolChange is only raised if the stored text actually changes from "1" to "3".
            If bolChange Then
                xmlDoc.Save(strJobID)
            End If
            OptiCamRead = intRet    'Rückgabe des Rewturns
        Catch ex As Exception
            ' An unexpected error shows the message box and returns 0, even when one of the
            ' transactions above has already committed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            OptiCamRead = 0

        End Try
    End Function
End Class
