' Runs as a command-line helper: Main loads settings, resources and the thread culture, parses the
' command line into shared fields, then dispatches on the cmd argument to a settings dialog or to
' an open, check-in or convert run through a clsTopSolid7 object. The three run methods follow one
' path: read the NCDATA row for the filename argument, fetch its MACHINE row and derive the NC
' directory in GetDirNc, load the optional property set file, then connect, journal and call
' clsTopSolid7 inside a Try/Finally that always ends journaling and disconnects. Open and check-in
' then write changed object ids back to NCDATA. The shared fields carry state between these steps,
' so Main must fill them before any run method, and each database method opens its own connection
' from the DcCnn setting.
Imports System.Threading

Public Class clsMain
    ''' <summary>
    ''' Stored as a number in the ApplicationNumberDecimalSeparator setting and read back in
    ''' InitCulture; ndsDefault keeps the separators of the chosen language culture.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator
        ndsDefault
        ndsDot
        ndsComma
    End Enum

    ''' <summary>
    ''' Parent window handle from the hwnd argument; stays IntPtr.Zero when the argument is absent
    ''' and is used as the owner of the settings dialog.
    ''' </summary>
    Public Shared _Hwnd As IntPtr = IntPtr.Zero
    Shared _Command As String = "" 'For /SET,/IMP,/CLS,/CMD (CAMMAN;)
    Shared _Cmd As String = ""
    ''' <summary>
    ''' Path of a CamInfo XML file from the xml argument, read by GetDr.
    ''' </summary>
    Public Shared _xml As String = ""
    Public Shared _CamInfo As String = ""
    Public Shared _dsCamInfo As DataSet = Nothing
    Public Shared _Filename As String = ""
    Public Shared _Machine As String = ""
    Public Shared _File As String = ""
    Public Shared _DirNc As String = ""
    ''' <summary>
    ''' These three hold setting values from Sta: the first two are NCDATA column names used both to
    ''' read rows and to build the UPDATE text, the third is a backslash-separated path template
    ''' expanded in GetDirNc.
    ''' </summary>
    Public Shared _CamPrjPdmObjId As String = ""
    Public Shared _CamDocPdmObjId As String = ""
    Public Shared _CamPrjPdmFlds As String = ""

    <STAThread()>
    Public Shared Sub Main()
        Try
            Dim cmdLine As Dictionary(Of String, String)
            ' An .xml settings path is loaded directly; any other path is treated as an INI file,
            ' and its CAMMAN section values are copied into a settings object backed by
            ' camman.xml.
            If EvteVik.EvteVik.AllUserSettingsFileCam.EndsWith(".xml", StringComparison.CurrentCultureIgnoreCase) Then
                clsGlobal.StaCam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
            Else
                Dim sCamManDataXmlDir As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir, "camman.xml")
                clsGlobal.StaCam = New MelneNorSettings.MelneNorSettings(sCamManDataXmlDir)
                ' In the INI branch the language is always set to de and the separator to the
                ' culture default, whatever was stored before.
                clsGlobal.StaCam("ApplicationLanguage") = "de"
                clsGlobal.StaCam("ApplicationNumberDecimalSeparator") = enumNumberDecimalSeparator.ndsDefault
                Dim sCamManDbFileDir As String = MelneNorIniFile.MelneNorIniFile.GetINIValue(EvteVik.EvteVik.AllUserSettingsFileCam, "CAMMAN", "DbNameCurrent")
                ' The database name passed here is the file name without extension, and the Jet
                ' OLE DB data source is the full path from DbNameCurrent; the resulting connection
                ' data is stored as DcCnn and read back by every database method below.
                Dim DcPlan As BrariTro.BrariTroCls = New BrariTro.BrariTroCls(IO.Path.GetFileNameWithoutExtension(sCamManDbFileDir), "MicrosoftAccess", "System.Data.OleDb", $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={sCamManDbFileDir}")
                clsGlobal.StaCam("DcCnn") = DcPlan.DataCnn
                Dim strCountry As String = MelneNorIniFile.MelneNorIniFile.GetINIValue(EvteVik.EvteVik.AllUserSettingsFileCam, "CAMMAN", "Country")
                ' Country codes are padded to three digits, so an INI value of 44 is stored as
                ' 044, the same form as the fallback used in GetDirNc.
                clsGlobal.StaCam("PepsCountry") = strCountry.PadLeft(3, "0"c)
                Dim strUser As String = MelneNorIniFile.MelneNorIniFile.GetINIValue(EvteVik.EvteVik.AllUserSettingsFileCam, "CAMMAN", "UserId")
                clsGlobal.StaCam("LoginUser") = strUser
            End If
            ' Runs after StaCam is filled, because InitCulture reads the language and separator
            ' from it; the resource managers below are created afterwards.
            Call InitCulture()
            clsGlobal.LayoutSave = clsGlobal.StaCam("LayoutSave", True)

            clsGlobal.Sta = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.Stu = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("CAMMAN.Resources", EvteVik.EvteVik.ResDir, False)
            clsGlobal.RmI = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
            clsAllUserSettings.SettingsDefault(clsGlobal.Sta)

            ' Command() returns the arguments after the program name as one string, or an empty
            ' string when there are none.
            _Command = Command()

            'Analyse Command string
            If Not _Command Is Nothing Then
                ' The raw argument string is put on the clipboard only when it is not empty.
                If _Command.Length > 0 Then
                    Clipboard.Clear() : Clipboard.SetText(_Command)
                End If
            End If
            cmdLine = MelneNor.Common.GetCommandLineArgs(_Command)
            ' The handle arrives as text and is converted to Long before becoming an IntPtr; a
            ' non-numeric value throws and ends in the message box of the outer Catch.
            If cmdLine.ContainsKey("hwnd") Then _Hwnd = CType(cmdLine("hwnd"), Long)
            If cmdLine.ContainsKey("cmd") Then _Cmd = cmdLine("cmd")
            If cmdLine.ContainsKey("xml") Then _xml = cmdLine("xml")
            If cmdLine.ContainsKey("file") Then _File = cmdLine("file")
            If cmdLine.ContainsKey("filename") Then _Filename = cmdLine("filename")

            _CamPrjPdmObjId = clsGlobal.Sta("CamPrjPdmObjId")
            _CamDocPdmObjId = clsGlobal.Sta("CamDocPdmObjId")
            _CamPrjPdmFlds = clsGlobal.Sta("CamPrjPdmFlds")

            ' Comparison is case-insensitive; an unknown or missing cmd runs no action but still
            ' saves the user settings.
            If _Cmd.ToLower = "settings" Then
                Dim frmSettings As New dlgSettings
                frmSettings.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
            ElseIf _Cmd.ToLower = "open" Then
                Call TsOpen()
            ElseIf _Cmd.ToLower = "checkin" Then
                Call TsCheckin()
            ElseIf _Cmd.ToLower = "convert" Then
                Call TsConvert()
            End If

            ' Skipped when any step above throws, since the Catch follows directly.
            clsGlobal.Stu.Save()
        Catch ex As Exception
            MsgBox(ex.ToString, vbSystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only DBNull is replaced; Nothing and other values come back unchanged.
    ''' </summary>
    Public Shared Function NZ(Value As Object, DefaultValue As Object) As Object
        If IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the file does not exist; AcceptChanges marks every loaded row as
    ''' unchanged.
    ''' </summary>
    Private Shared Function GetDsCamInfo(xmlCamInfo As String) As DataSet
        Dim dsC As DataSet = Nothing
        'CamInfo Xml
        If IO.File.Exists(xmlCamInfo) Then
            dsC = New DataSet("CamInfo")
            dsC.ReadXml(xmlCamInfo)
            dsC.AcceptChanges()
            Return dsC
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the xml file is missing, has no NCDATA table or that table is empty;
    ''' otherwise the first NCDATA row.
    ''' </summary>
    Public Shared Function GetDr() As DataRow
        Dim ds As DataSet = GetDsCamInfo(_xml) 'result
        If IsNothing(ds) OrElse ds.Tables.Contains("NCDATA") = False OrElse ds.Tables("NCDATA").Rows.Count = 0 Then Return Nothing
        Return ds.Tables("NCDATA").Rows(0)
    End Function

    ''' <summary>
    ''' Errors are shown but not rethrown, so Main carries on with whatever culture was already set.
    ''' </summary>
    Private Shared Sub InitCulture()
        Try
            ' Without an ApplicationLanguage setting the current culture's two-letter name is
            ' used, giving the neutral culture for that language.
            Dim oCult As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo(clsGlobal.StaCam("ApplicationLanguage", System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
            ' GetCultureInfo returns a read-only culture, so it is cloned before its number format
            ' is changed.
            Dim cNew As System.Globalization.CultureInfo = oCult.Clone()
            Dim DecimalSeparator As enumNumberDecimalSeparator = clsGlobal.StaCam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault)
            ' With ndsDot the number 1234.5 formats as 1,234.5; with ndsComma as 1.234,5.
            If DecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
                cNew.NumberFormat.NumberDecimalSeparator = "."
                cNew.NumberFormat.NumberGroupSeparator = ","
            ElseIf DecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
                cNew.NumberFormat.NumberDecimalSeparator = ","
                cNew.NumberFormat.NumberGroupSeparator = "."
            End If
            Thread.CurrentThread.CurrentCulture = cNew
            Thread.CurrentThread.CurrentUICulture = cNew
            ' Setting the defaults as well makes threads created later start with the same
            ' culture.
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = cNew
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = cNew
            Windows.Forms.Application.CurrentCulture = cNew
        Catch ex As Exception
            MsgBox(ex.ToString, vbSystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Sub TsOpen()
        Try
            ' If no NCDATA row matches the filename, Rows(0) throws and the Catch shows the error,
            ' so no connection is made.
            Dim dtNcData As DataTable = SelectNcDataDt()
            _Machine = dtNcData.Rows(0).Item("MACHINE").ToString
            Dim dtMachine As DataTable = Nothing
            Dim sCamPrjPdmFlds As String = _CamPrjPdmFlds
            ' GetDirNc fills dtMachine and rewrites sCamPrjPdmFlds through ByRef parameters; both
            ' are passed on to clsTopSolid7 below.
            _DirNc = GetDirNc(dtNcData, dtMachine, sCamPrjPdmFlds)

            'TopSolid File "CamCadToTopSolid.Client.TopSolidProps.xml"
            Dim sPath As String = clsGlobal.CamCadPropsSetFile
            Dim dsPropSet As New clsDsPropsSet
            ' Without the file the property set stays empty.
            If IO.File.Exists(sPath) Then dsPropSet.ReadXml(sPath)

            Dim sFilename As String = _Filename 'Filename to open
            Dim sCadDataObjId As String = dtNcData.Rows(0).Item(_CamPrjPdmObjId).ToString
            Dim sCamDataObjId As String = sCadDataObjId
            Dim sFilenameVcadmate As String = _Filename 'Filename to save (derived from _Command)
            Dim sCamDocDataObjId As String = dtNcData.Rows(0).Item(_CamDocPdmObjId).ToString
            Dim sCamDocDataObjId2 As String = sCamDocDataObjId
            Dim sNcFile As String = _File
            ' With a file argument of C:\nc\P100.nc the save name becomes P100, the name without
            ' folder and extension.
            If _File.Length > 0 Then sFilenameVcadmate = IO.Path.GetFileNameWithoutExtension(_File)

            ' When an open name is given and differs (ignoring case) from the save name, the
            ' stored document object id belongs to another file and is cleared before the call.
            If sFilename.Length > 0 And sFilename.ToLower <> sFilenameVcadmate.ToLower Then
                sCamDocDataObjId = ""
                sCamDocDataObjId2 = ""
            End If


            'Journaling sollte nur für Checkout passieren.
            Dim topSolid As clsTopSolid7 = New clsTopSolid7
            topSolid.TsConnect()
            topSolid.StartJournaling()
            Try
                ' EndJournaling and TsDisconnect in Finally run even when this call throws; the
                ' exception then still reaches the outer Catch.
                topSolid.TsOpen(sFilename, sCamDataObjId, sFilenameVcadmate, sCamDocDataObjId2, _DirNc, dtNcData.Rows(0), dtMachine.Rows(0), dsPropSet, sCamPrjPdmFlds:=sCamPrjPdmFlds)
            Finally
                topSolid.EndJournaling()
                topSolid.TsDisconnect()
            End Try
            ' sCamDataObjId and sCamDocDataObjId2 are locals equal to the NCDATA values, so they
            ' can only differ afterwards if the call changed them through ByRef parameters; only
            ' such a change is written back.
            If sFilename.Length > 0 And sCamDataObjId.Length > 0 And sCadDataObjId <> sCamDataObjId Then
                UpdateNcDataDtPdmObjIdStr(True, sCamDataObjId)
            End If
            ' The document id is written back only when open and save names match, the new id is
            ' not empty and it differs from the one read before the call.
            If sFilename.Length > 0 And sFilename.ToLower = sFilenameVcadmate.ToLower And sCamDocDataObjId2.Length <> 0 And sCamDocDataObjId <> sCamDocDataObjId2 Then
                UpdateNcDataDtPdmObjIdStr(False, sCamDocDataObjId2)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbSystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as TsOpen, but also passes the NC file path from the file argument
    ''' to the check-in call.
    ''' </summary>
    Private Shared Sub TsCheckin()
        Try
            Dim dtNcData As DataTable = SelectNcDataDt()
            _Machine = dtNcData.Rows(0).Item("MACHINE").ToString
            Dim dtMachine As DataTable = Nothing
            Dim sCamPrjPdmFlds As String = _CamPrjPdmFlds
            _DirNc = GetDirNc(dtNcData, dtMachine, sCamPrjPdmFlds)

            'TopSolid File "CamCadToTopSolid.Client.TopSolidProps.xml"
            Dim sPath As String = clsGlobal.CamCadPropsSetFile
            Dim dsPropSet As New clsDsPropsSet
            If IO.File.Exists(sPath) Then dsPropSet.ReadXml(sPath)

            Dim sFilename As String = _Filename 'Filename to open
            Dim sCadDataObjId As String = dtNcData.Rows(0).Item(_CamPrjPdmObjId).ToString
            Dim sCamDataObjId As String = sCadDataObjId
            Dim sFilenameVcadmate As String = _Filename 'Filename to save (derived from _Command)
            Dim sCamDocDataObjId As String = dtNcData.Rows(0).Item(_CamDocPdmObjId).ToString
            Dim sCamDocDataObjId2 As String = sCamDocDataObjId
            Dim sNcFile As String = _File
            If _File.Length > 0 Then sFilenameVcadmate = IO.Path.GetFileNameWithoutExtension(_File)

            If sFilename.Length > 0 And sFilename.ToLower <> sFilenameVcadmate.ToLower Then
                sCamDocDataObjId = ""
                sCamDocDataObjId2 = ""
            End If

            'Journaling sollte nur für Checkout passieren.
            Dim topSolid As clsTopSolid7 = New clsTopSolid7
            topSolid.TsConnect()
            topSolid.StartJournaling()
            Try
                topSolid.TsCheckin(sFilename, sCamDataObjId, sFilenameVcadmate, sCamDocDataObjId2, sNcFile, _DirNc, dtNcData.Rows(0), dtMachine.Rows(0), dsPropSet, sCamPrjPdmFlds:=sCamPrjPdmFlds)
            Finally
                topSolid.EndJournaling()
                topSolid.TsDisconnect()
            End Try
            If sFilename.Length > 0 And sCamDataObjId.Length > 0 And sCadDataObjId <> sCamDataObjId Then
                UpdateNcDataDtPdmObjIdStr(True, sCamDataObjId)
            End If

            If sFilename.Length > 0 And sFilename.ToLower = sFilenameVcadmate.ToLower And sCamDocDataObjId2.Length <> 0 And sCamDocDataObjId <> sCamDocDataObjId2 Then
                UpdateNcDataDtPdmObjIdStr(False, sCamDocDataObjId2)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbSystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike open and check-in, this run starts with empty object ids and writes nothing back to
    ''' NCDATA afterwards.
    ''' </summary>
    Private Shared Sub TsConvert()
        Try
            Dim dtNcData As DataTable = SelectNcDataDt()
            _Machine = dtNcData.Rows(0).Item("MACHINE").ToString
            Dim dtMachine As DataTable = Nothing
            Dim sCamPrjPdmFlds As String = _CamPrjPdmFlds
            _DirNc = GetDirNc(dtNcData, dtMachine, sCamPrjPdmFlds)

            Dim sPath As String = clsGlobal.CamCadPropsSetFile()
            Dim dsPropSet As New clsDsPropsSet()
            If IO.File.Exists(sPath) Then dsPropSet.ReadXml(sPath)

            ' On machine PC1 with user abc this gives TMP_PC1_abc.
            Dim sNewUser As String = $"TMP_{Environment.MachineName}_{EvteVik.EvteVik.Username}"
            Dim sCadDataObjId As String = ""
            Dim sFilename As String = _Filename 'Filename to open
            Dim sCamDocDataObjId As String = ""
            Dim sNcFile As String = _File
            ' The file argument's base name overrides the filename argument here, while the NCDATA
            ' lookup above still used the filename argument.
            If _File.Length > 0 Then sFilename = IO.Path.GetFileNameWithoutExtension(_File)
            Dim TopSolid As New clsTopSolid7
            TopSolid.TsConnect()
            TopSolid.StartJournaling() 'Journaling sollte nur für Checkout passieren.
            Try
                TopSolid.TsConvert(sNewUser, sCadDataObjId, sFilename, sCamDocDataObjId, sNcFile, _DirNc, dtNcData.Rows(0), dtMachine.Rows(0), dsPropSet, sCamPrjPdmFlds:=sCamPrjPdmFlds)
            Finally
                TopSolid.EndJournaling()
                TopSolid.TsDisconnect()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, vbSystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns every NCDATA row whose FILENAME equals the filename argument; an empty table when
    ''' none match.
    ''' </summary>
    Private Shared Function SelectNcDataDt() As DataTable
        Dim sCnn$ = clsGlobal.StaCam("DcCnn", "")
        Dim DcPdm As BrariTro.BrariTroCls = New BrariTro.BrariTroCls(sCnn)
        DcPdm.Init()
        Dim cnn = DcPdm.Pf.CreateConnection()
        Dim cmd As Data.Common.DbCommand = Nothing
        Try
            cnn.ConnectionString = DcPdm.CnnStr
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            Dim sSql$ = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
            cmd = cnn.CreateCommand() 'Db provider specific command, e.g. OleDbCommand or SqlCommand
            cmd.CommandText = sSql
            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@FILENAME", DbType.String, 225, _Filename))
            BrariTro.clsDbPf.CommandFix(cmd)
            Dim dr = cmd.ExecuteReader()
            Dim dt As New DataTable
            ' Load reads the whole reader into the table before the Finally disposes the command
            ' and connection.
            dt.Load(dr)
            Return dt
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of rows changed; bIsPrj selects the project column, otherwise the
    ''' document column.
    ''' </summary>
    Private Shared Function UpdateNcDataDtPdmObjIdStr(bIsPrj As Boolean, sVal As String) As Integer
        Dim sCnn$ = clsGlobal.StaCam("DcCnn", "")
        Dim DcPdm As BrariTro.BrariTroCls = New BrariTro.BrariTroCls(sCnn)
        DcPdm.Init()
        Dim cnn = DcPdm.Pf.CreateConnection()
        Try
            cnn.ConnectionString = DcPdm.CnnStr
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            Dim sSql$ = Nothing
            If bIsPrj Then
                ' The column and parameter names come from the settings, so a setting of PRJID
                ' gives UPDATE NCDATA SET PRJID=@PRJID WHERE FILENAME=@FILENAME.
                sSql = $"UPDATE NCDATA SET {_CamPrjPdmObjId}=@{_CamPrjPdmObjId} WHERE FILENAME=@FILENAME"
            Else
                sSql = $"UPDATE NCDATA SET {_CamDocPdmObjId}=@{_CamDocPdmObjId} WHERE FILENAME=@FILENAME"
            End If
            Dim cmd As Data.Common.DbCommand = cnn.CreateCommand() 'Db provider specific command, e.g. OleDbCommand or SqlCommand
            cmd.CommandText = sSql
            If bIsPrj Then
                cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, $"@{_CamPrjPdmObjId}", DbType.String, 50, sVal))
            Else
                cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, $"@{_CamDocPdmObjId}", DbType.String, 50, sVal))
            End If
            ' Parameters are added in the order they appear in the SQL; OLE DB binds parameters by
            ' position, so swapping them would pair the values with the wrong placeholders.
            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@FILENAME", DbType.String, 225, _Filename))
            BrariTro.clsDbPf.CommandFix(cmd)
            UpdateNcDataDtPdmObjIdStr = cmd.ExecuteNonQuery()
        Finally
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Depends on _Machine, which GetDirNc sets from the NCDATA row just before calling this.
    ''' </summary>
    Private Shared Function SelectMachineDt() As DataTable
        Dim sCnn$ = clsGlobal.StaCam("DcCnn", "")
        Dim DcPdm As BrariTro.BrariTroCls = New BrariTro.BrariTroCls(sCnn)
        DcPdm.Init()
        Dim cnn = DcPdm.Pf.CreateConnection()
        Try
            cnn.ConnectionString = DcPdm.CnnStr
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            Dim sSql$ = "SELECT * FROM MACHINE WHERE MACHINE=@MACHINE"
            Dim cmd As Data.Common.DbCommand = cnn.CreateCommand() 'Db provider specific command, e.g. OleDbCommand or SqlCommand
            cmd.CommandText = sSql
            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@MACHINE", DbType.String, 100, _Machine))
            BrariTro.clsDbPf.CommandFix(cmd)
            Dim dr = cmd.ExecuteReader()
            Dim dt As New DataTable
            dt.Load(dr)
            Return dt
        Finally
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' dtD must hold at least one row; dtM is an output filled with the MACHINE rows and must also
    ''' hold a row, or Rows(0) throws.
    ''' </summary>
    Private Shared Function GetDirNc(ByRef dtD As DataTable _
        , ByRef dtM As DataTable _
        , ByRef sCamPrjPdmFlds As String _
        ) As String
        Dim sDirNc$ = ""
        _Machine = dtD.Rows(0).Item("MACHINE").ToString
        dtM = SelectMachineDt()
        ' 044 is used when no country setting exists.
        Dim sCtry As String = clsGlobal.StaCam("PepsCountry", "044")
        Dim camData As New JalleLia.CamData(sCtry, dtD.Rows(0), dtM.Rows(0))
        ' The NC directory is preferred; an empty one falls back to the job directory.
        If camData.DirNc.Length > 0 Then
            sDirNc = camData.DirNc
        Else
            sDirNc = camData.DirJob
        End If

        '20231020 neue CamPdm-Plugin-Properties "DirJob" und DirNc sofort beschreiben, nicht erst beim checkin
        If NZ(dtM.Rows(0).Item("PepsDirectory"), "").ToString.Length > 0 Then dtM.Rows(0).Item("PepsDirectory") = camData.DirJob
        ' Like the PepsDirectory line above, each directory column is overwritten with the
        ' computed path only when it already holds a non-empty value; the change stays in the
        ' in-memory row that callers pass on to clsTopSolid7.
        If NZ(dtM.Rows(0).Item("NcDirectory"), "").ToString.Length > 0 Then dtM.Rows(0).Item("NcDirectory") = camData.DirNc
        If NZ(dtM.Rows(0).Item("OptNcDirectory"), "").ToString.Length > 0 Then dtM.Rows(0).Item("OptNcDirectory") = camData.DirOpt
        If NZ(dtM.Rows(0).Item("NcExportDirectory"), "").ToString.Length > 0 Then dtM.Rows(0).Item("NcExportDirectory") = camData.DirNcExport
        If NZ(dtM.Rows(0).Item("ExportDirectory"), "").ToString.Length > 0 Then dtM.Rows(0).Item("ExportDirectory") = camData.DirExport

        ' Each backslash-separated segment is expanded on its own and the path is joined again;
        ' the result reaches the caller through ByRef, and an empty template is left unchanged.
        If sCamPrjPdmFlds.Length > 0 Then
            Dim arr$() = sCamPrjPdmFlds.Split("\"c)
            For i = 0 To arr.Count - 1
                arr(i) = camData.ReplaceParamsDb(arr(i), True)
            Next
            sCamPrjPdmFlds = String.Join("\", arr)
        End If

        Return sDirNc
    End Function


End Class
