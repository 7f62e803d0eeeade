Imports SolmeFen

Imports System.Data.Common


Imports BrariTro
Imports BrariTro.clsDbPf
Imports JalleLia

Imports MelneNor.modGeneral
Imports MelneNor.MyMsgBox
Imports MelneNor.MyMsg

Imports GalbeVex
Imports System.Collections.Specialized

Partial Public Class dlgDataExchangeImpDs
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' this = Source source, clsGlobal.Dc = Destination database
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function DataLoadDsDst(ByVal objMyTask As MyTask) As Boolean
    ' strSel holds the SELECT for the table being loaded and strSqlNestPrg the matching COUNT(*)
    ' statement. Both are reassigned before each DataLoadDsDstDt call, which always receives them
    ' as a pair together with the target table of the data set.
    Dim strSel As String
    Dim dcSrc As BrariTroCls
    ' dbcSrc starts as Nothing so that the Finally block can tell whether a connection was ever
    ' created. The method returns early before CreateConnection when there is no source definition
    ' or no version.
    Dim dbcSrc As DbConnection = Nothing
    ' dcCmdSrc is given a new command from the provider factory before every direct query below. A
    ' command is never reused for a second statement.
    Dim dcCmdSrc As DbCommand
    ' strSn holds the schema version string of the source. Every Select Case below matches it
    ' exactly as text, so "4.1" and "4.1.0" would be different versions.
    Dim strSn As String

    ' objRowSrc walks the Machine rows that are already in _objDsDst. The blank-to-null step and
    ' the placeholder rewrites edit these rows in place.
    Dim objRowSrc As DataRow
    Dim objColDst As DataColumn
    ' strDncCall, strPnCall, strFePath and strFnPath are working copies of a single cell each. The
    ' cell is read, rewritten step by step and then written back into the same row.
    Dim strDncCall As String
    Dim strPnCall As String
    Dim strFePath As String
    Dim strFnPath As String
    ' dicPrgCall receives the parts into which clsPeps.GetPrgCallDic splits a call. Only its "prg"
    ' entry is read here.
    Dim dicPrgCall As StringDictionary
    Dim strSqlNestPrg As String
    ' strFilenamePrg is the filename of the NC program being processed. It is bound to @Prg in
    ' both per-program queries and written to every NestPrg and NestPrgPrt row built for that
    ' program.
    Dim strFilenamePrg As String
    ' lngPrgCount is worked out once per NC program from its nest comment. It is then copied
    ' unchanged into each NestPrg and NestPrgPrt row of that program.
    Dim lngPrgCount As Long
    ' strFilenameSht is reset to "" for each program, so a program without a related sheet record
    ' stores "" and not the sheet of the program before it.
    Dim strFilenameSht As String
    ' strFilenamePrt remembers the part of the previous joined row. The program loop compares
    ' against it to decide when a new NestPrg row starts.
    Dim strFilenamePrt As String
    Dim strFilenameOrder As String

    ' objRowDstPrg and objRowDstPrgPrt hold rows created from the NestPrg and NestPrgPrt tables of
    ' _objDsDst. Each is filled completely before Rows.Add attaches it.
    Dim objRowDstPrg As DataRow
    ' objRowDstOrd is reused as the loop variable for every table in the casing pass, not only for
    ' order rows.
    Dim objRowDstOrd As DataRow
    Dim objRowDstPrgPrt As DataRow
    Dim intTaskOffset As Integer
    ' udtCb is read from the stored settings only after all loads are done. Its value selects the
    ' lower-case pass, the upper-case pass, or neither.
    Dim udtCb As CharacterCasing

    ' Once the first table has been loaded, every failure path clears _objDsDst and returns False.
    ' The earlier returns leave it as the fresh, empty DsNcData. In every case the Finally block
    ' closes the source connection if it is open.
    Try
      ' Step 1: Determine the task id.
      intTaskOffset = Task.CurrentId
      If Not objMyTask Is Nothing Then
        With objMyTask(intTaskOffset)
        End With
      End If

      ' Initialize
      MyText(clsGlobal.Rm.GetString(Name & "_Text", "Datenbank importieren Quelldatenbank: {1} ({2}) => Zieldatenbank: {0}", _
                                       _dbDc.DataCnnKey, "?", "?"))

      ' A new DsNcData replaces any data set from an earlier run, so rows from a previous import
      ' cannot mix with this one. _objDsDst is a class field, so the filled data set stays
      ' available after this call.
      _objDsDst = New DsNcData
      ' The source connection definition is looked up from the XML and key held in _objImpDs. A
      ' Nothing result ends the import before any database access.
      dcSrc = BrariTroGlobal.GetDc(_objImpDs.DcXml, _objImpDs.DcKey)
      ' Without a source connection definition nothing can be read, so the import ends with False.
      If dcSrc Is Nothing Then Return False
      ' Init runs before GetDbVersion, Pf or CnnStr of the definition are used.
      dcSrc.Init()

      ' Get source database version
      strSn = ""
      ' The returned version decides every query below. The Select Case blocks know "1.0", "2.1",
      ' the 3.x and 4.x series and "5.0".
      strSn = dcSrc.GetDbVersion()
      ' An empty version string means the source schema is not recognised. The import stops before
      ' any connection is opened.
      If strSn.Length = 0 Then
        ' The message names the rejected source key and is system-modal. The user sees it even
        ' while the import dialog is in front.
        MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DataExchangeImpDs_DbUnsupported", "Die Datenbank '{0}' wird nicht unterstützt!", _
                                             dcSrc.DataCnnKey _
                                            ), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
        Return False
      End If

      ' Connect
      dbcSrc = dcSrc.Pf.CreateConnection
      ' Pf is the provider factory of the source definition. The connection, every command and
      ' every parameter below are created from it, so they all belong to one provider. CnnStr
      ' supplies the connection string.
      dbcSrc.ConnectionString = dcSrc.CnnStr
      ' The connection is opened only if it is closed, and stays open for every query below until
      ' the nest data has been read.
      If dbcSrc.State = ConnectionState.Closed Then dbcSrc.Open()
      ' The title is refreshed with the real source key and version, which replace the "?" shown
      ' above. {0} is the target key, {1} the source key and {2} the version.
      MyText(clsGlobal.Rm.GetString(Name & "_Text", "Datenbank importieren Quelldatenbank: {1} ({2}) => Zieldatenbank: {0}", _
                                     _dbDc.DataCnnKey, dcSrc.DataCnnKey, strSn))

      ' Step 3: Load database table data from the source database
      ' to the destination data set
      ' Direkt get machines to destination DSDst
      dcCmdSrc = dcSrc.Pf.CreateCommand()

      ' Presets
      ' Old names Maschinen> Machine 
      strSqlNestPrg = "SELECT COUNT(*) FROM Machine"
      ' This default query reads the current Machine schema column for column. The version queries
      ' below alias their old columns to these same names. Note that the 1.0, 2.1 and 3.x queries
      ' supply only machineextra01 and machineextra02, both as the constant 0.
      strSel = "SELECT Machine, DirectoryType, PepsCall, PepsDirectory, PepsFileExtension," & _
               " PepsBakFileExtension, PepsRefFileExtension, PepsRefBakFileExtension," & _
               " NcDirectory, NcFileExtension, SetFileExtension, DatFileExtension," & _
               " NestFileExtension, OptNcDirectory, OptNcFileExtension," & _
               " DncCall, TemplateFile, NCExportDirectory, NCExportFileExtensions, ExportDirectory," & _
               " Machineextra01, Machineextra02, Machineextra03, Machineextra04" & _
               " FROM Machine"

      ' The version string is compared exactly. 4.x and any version not listed keep the default
      ' query against the current Machine table.
      Select Case strSn
        ' Version 1.0 has no DirectoryType, so every imported machine gets DirectoryType 0 from
        ' this query.
        Case "1.0"
          ' The count statement targets the same old table as the select below, so both describe
          ' the same rows.
          strSqlNestPrg = "SELECT COUNT(*) FROM Maschinen"
          ' Version 1.0 stores machines in the "Maschinen" table with German column names. Columns
          ' it does not have are filled with constants, e.g. 'dat' for DatFileExtension.
          strSel = "SELECT [Maschine] as Machine, 0 as DirectoryType, [Programmaufruf-Vorspann] as PepsCall," & _
                   " [PEPS-Progammverzeichnis] as PepsDirectory," & _
                   " [Dateierweiterung für PEPS-Programme] as PepsFileExtension," & _
                   " [2) Kopiere für Referenzeintrag Datei] as PepsBakFileExtension," & _
                   " [1) Kopiere für Referenzeintrag Datei] as PepsRefFileExtension," & _
                   " [3) Kopiere für Referenzeintrag Datei] as PepsRefBakFileExtension," & _
                   " [Maschinen-Progammverzeichnis] as NcDirectory," & _
                   " [Dateierweiterung für Maschinen-Programme] as NcFileExtension," & _
                   " [Dateierweiterung für PEPS-Einrichteblatt] as SetFileExtension," & _
                   " 'dat' as DatFileExtension," & _
                   " [3) Kopiere bei Auswahl Datei] as NestFileExtension," & _
                   " [2) Kopiere bei Auswahl Datei] as OptNcFileExtension, 0 as machineextra01, 0 as machineextra02" & _
                   " FROM Maschinen"
        ' Version 2.1 reads exactly the same columns as 1.0. Only the table name differs.
        Case "2.1"
          ' The table name contains a hyphen, so it must stay in square brackets in both
          ' statements or the SQL would not parse.
          strSqlNestPrg = "SELECT COUNT(*) FROM [NC-Maschinen]"
          ' The alias names match the 1.0 query one for one. The placeholder rewrite below
          ' therefore treats 1.0 and 2.1 rows the same way.
          strSel = "SELECT [Maschine] as Machine, 0 as DirectoryType, [Programmaufruf-Vorspann] as PepsCall," & _
                   " [PEPS-Progammverzeichnis] as PepsDirectory," & _
                   " [Dateierweiterung für PEPS-Programme] as PepsFileExtension," & _
                   " [2) Kopiere für Referenzeintrag Datei] as PepsBakFileExtension," & _
                   " [1) Kopiere für Referenzeintrag Datei] as PepsRefFileExtension," & _
                   " [3) Kopiere für Referenzeintrag Datei] as PepsRefBakFileExtension," & _
                   " [Maschinen-Progammverzeichnis] as NcDirectory," & _
                   " [Dateierweiterung für Maschinen-Programme] as NcFileExtension," & _
                   " [Dateierweiterung für PEPS-Einrichteblatt] as SetFileExtension," & _
                   " 'dat' as DatFileExtension," & _
                   " [3) Kopiere bei Auswahl Datei] as NestFileExtension," & _
                   " [2) Kopiere bei Auswahl Datei] as OptNcFileExtension, 0 as machineextra01, 0 as machineextra02" & _
                   " FROM [NC-Maschinen]"
        ' In versions 3.x the MachineExtra fields carry the template file (MachineExtra1),
        ' optional NC directory (MachineExtra2) and NC export directory (MachineExtra3).
        Case "3.0", "3.5.0", "3.5.1", "3.5.2", "3.5.3"
          ' From 3.0 the machines are in NC_Machine. This same table is also used by the NcData
          ' queries of 3.x to work out DataType.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_Machine"
          ' RefCopy2 goes to PepsBakFileExtension and RefCopy1 to PepsRefFileExtension. This is
          ' the same crossed mapping the older queries use for their "2)" and "1)" columns, so all
          ' three schemas fill the target columns alike.
          strSel = "SELECT Machine, 0 as DirectoryType, PepsCall, PepsDirectory, PepsFileExtension," & _
                   " RefCopy2 as PepsBakFileExtension, RefCopy1 as PepsRefFileExtension," & _
                   " RefCopy3 as PepsRefBakFileExtension," & _
                   " NcDirectory, NcFileExtension, SetFileExtension, 'dat' as DatFileExtension," & _
                   " SelectCopy3 as NestFileExtension, MachineExtra2 as OptNcDirectory, SelectCopy2 as OptNcFileExtension," & _
                   " DncCall, MachineExtra1 as TemplateFile," & _
                   " MachineExtra3 as NCExportDirectory, 0 as machineextra01, 0 as machineextra02" & _
                   " FROM NC_Machine"
        ' The empty branch leaves both statements at the defaults set above. "5.0" is not listed
        ' here and also ends up with the defaults.
        Case "4.0", "4.1", "4.1.1", "4.2", "4.3"
      End Select

      ' A failed load clears the whole data set, including tables already loaded, so nothing
      ' partial can be saved.
      If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("Machine"), strSqlNestPrg, strSel) Then
        ' DataSet.Clear removes the rows of all tables but keeps their definitions. The tables can
        ' therefore still be found by name afterwards.
        _objDsDst.Clear()
        Return False
      End If

      ' Nullstring to null for string columns
      For Each objRowSrc In _objDsDst.Tables("Machine").Rows
        ' Every string column of the row is checked, not only the ones the rewrites below read.
        ' DataType is the column's declared type, not the type of the stored value.
        For Each objColDst In _objDsDst.Tables("Machine").Columns
          ' AndAlso short-circuits, so Trim runs only for non-null cells of string columns. Only
          ' the test trims: "   " becomes DBNull, while "a " is kept as "a ".
          If objColDst.DataType Is GetType(String) AndAlso _
             Not IsDBNull(objRowSrc.Item(objColDst.ColumnName)) AndAlso _
             objRowSrc.Item(objColDst.ColumnName).ToString.Trim.Length = 0 Then
            ' Blank cells are nulled before the rewrites on purpose. The IsDBNull tests below then
            ' skip blank calls and directories, and a blank extension counts as missing. For
            ' example, NcFileExtension "nc" with SetFileExtension " " gives "nc", not "nc; ".
            objRowSrc.Item(objColDst.ColumnName) = DBNull.Value
          End If
        Next
        ' These version lists must match the ones used to choose the Machine query above. Each
        ' version gets the rewrites that fit the placeholder syntax its query returned.
        Select Case strSn
          ' This list repeats every version with its own Machine query except 4.x. Those rows come
          ' in with the old % placeholders, so they need the full rewrite.
          Case "1.0", "2.1", "3.0", "3.5.0", "3.5.1", "3.5.2", "3.5.3"
            ' MachineDirectories
            If Not IsDBNull(objRowSrc.Item("PepsCall")) Then
              ' The IsDBNull test just above guarantees that a real value is assigned to the
              ' String here.
              strPnCall = objRowSrc.Item("PepsCall")
              ' 2010.12.10 (0.0): Ersetzung der Drive-, Path-, File-, Extension Angaben wegen der Endlaufwerte
              strPnCall = Replace(strPnCall, "%Drive", "$(DriveJob)", , , CompareMethod.Text)
              ' Worked example: "%Drive%Path%Filename.%Extension" becomes
              ' "$(DriveJob)$(DirJobBase)$(Filename).$(ExtJob)" after these four lines. No "%File"
              ' is left for the next step to catch.
              strPnCall = Replace(strPnCall, "%Path", "$(DirJobBase)", , , CompareMethod.Text)
              ' Start and Count of Replace are left empty, so every occurrence is replaced,
              ' starting from the first character.
              strPnCall = Replace(strPnCall, "%Filename", "$(Filename)", , , CompareMethod.Text)
              strPnCall = Replace(strPnCall, "%Extension", "$(ExtJob)", , , CompareMethod.Text)
              ' "%File" must be replaced after "%Filename", because "%File" is a prefix of it.
              ' Done the other way round, "%Filename" would become "$(FullFileJob)name". Matching
              ' ignores case (CompareMethod.Text), so "%FILENAME" is rewritten too.
              strPnCall = Replace(strPnCall, "%File", "$(FullFileJob)", , , CompareMethod.Text)
              ' After this line, only % text not covered by these six placeholders is left in the
              ' call, and it passes through unchanged.
              strPnCall = Replace(strPnCall, "%Machine", "$(Machine)", , , CompareMethod.Text)
              ' 2010.12.07 (0.0): Abtrennung Switch wegen der Doppelnennung 
              dicPrgCall = clsPeps.GetPrgCallDic(strPnCall)
              ' Hinzufügen programm parameter und add multi files parameter
              If dicPrgCall.ContainsKey("prg") Then strPnCall = dicPrgCall.Item("prg")
              ' The country switch and file argument are added only to calls that
              ' clsPeps.IsPepsCall recognises. Other calls keep just the placeholder rewrite.
              If clsPeps.IsPepsCall(strPnCall) Then
                ' Any occurrence of "-c" anywhere in the call counts as an existing country
                ' switch, so nothing is appended then.
                If strPnCall.IndexOf("-c", StringComparison.InvariantCulture) = -1 Then _
                  strPnCall &= " -c $(Country)"
                ' $(FullFileJob) is appended only when the call names neither the file name nor
                ' the full file placeholder. A call that already passes the file therefore does
                ' not get it twice.
                If strPnCall.IndexOf("$(Filename)", StringComparison.InvariantCulture) = -1 And strPnCall.IndexOf("$(FullFileJob)", StringComparison.InvariantCulture) = -1 Then _
                  strPnCall &= " $(FullFileJob)"
              End If
              ' The rewritten call, including any appended country switch or file argument,
              ' replaces the loaded value in the same row. The AcceptChanges after the loop then
              ' makes it the row's original value.
              objRowSrc.Item("PepsCall") = strPnCall
            End If
            ' 2010.12.10 (0.0): Ersetzung der Drive-, Path-, File-, Extension Angaben wegen der Endlaufwerte
            If Not IsDBNull(objRowSrc.Item("DncCall")) Then
              ' DncCall uses the same placeholder table as PepsCall. Unlike PepsCall, it is not
              ' split by GetPrgCallDic and gets no country switch or file argument appended.
              strDncCall = objRowSrc.Item("DncCall")
              strDncCall = Replace(strDncCall, "%Drive", "$(DriveJob)", , , CompareMethod.Text)
              strDncCall = Replace(strDncCall, "%Path", "$(DirJobBase)", , , CompareMethod.Text)
              ' As with PepsCall, "%Filename" is handled before "%Extension" and "%File", so the
              ' longer name is matched first.
              strDncCall = Replace(strDncCall, "%Filename", "$(Filename)", , , CompareMethod.Text)
              strDncCall = Replace(strDncCall, "%Extension", "$(ExtJob)", , , CompareMethod.Text)
              ' "%File" must follow "%Filename" here for the same reason as in the PepsCall block.
              ' Otherwise "%Filename" would end up as "$(FullFileJob)name".
              strDncCall = Replace(strDncCall, "%File", "$(FullFileJob)", , , CompareMethod.Text)
              strDncCall = Replace(strDncCall, "%Machine", "$(Machine)", , , CompareMethod.Text)
              ' "%Switch" is rewritten only in DncCall. PepsCall has no such replacement.
              strDncCall = Replace(strDncCall, "%Switch", "$(Parameter)", , , CompareMethod.Text)
              ' The result is written back only when the loaded DncCall was not null, so null
              ' calls stay null.
              objRowSrc.Item("DncCall") = strDncCall
            End If

            ' In the directory columns only "%FChrFile" is rewritten. Other placeholders there,
            ' such as "%Path", stay as loaded.
            If Not IsDBNull(objRowSrc.Item("PepsDirectory")) Then
              strFePath = objRowSrc.Item("PepsDirectory")
              ' Both directory columns get the same first-character placeholder rewrite, ignoring
              ' case.
              strFePath = Replace(strFePath, "%FChrFile", "$(Left(1)))", , , CompareMethod.Text)
              ' The rewritten directory is stored back into PepsDirectory of the same row.
              objRowSrc.Item("PepsDirectory") = strFePath
            End If

            If Not IsDBNull(objRowSrc.Item("NcDirectory")) Then
              strFnPath = objRowSrc.Item("NcDirectory")
              strFnPath = Replace(strFnPath, "%FChrFile", "$(Left(1)))", , , CompareMethod.Text)
              ' NcDirectory gets the same single rewrite and write-back as PepsDirectory.
              objRowSrc.Item("NcDirectory") = strFnPath
            End If

            ' NCExportFileExtensions is built from the two extensions, separated by ";". For
            ' example, "nc" and "set" give "nc;set". With only one present, that one is used
            ' alone. With neither, the column stays as loaded.
            If Not IsDBNull(objRowSrc.Item("NcFileExtension")) And Not IsDBNull(objRowSrc.Item("SetFileExtension")) Then
              ' The & operator joins both cell values as text. Because blank values were nulled
              ' above, neither part is blank here.
              objRowSrc.Item("NCExportFileExtensions") = objRowSrc.Item("NcFileExtension") & ";" & _
                                                         objRowSrc.Item("SetFileExtension")
            ElseIf Not IsDBNull(objRowSrc.Item("NcFileExtension")) Then
              objRowSrc.Item("NCExportFileExtensions") = objRowSrc.Item("NcFileExtension")
            ElseIf Not IsDBNull(objRowSrc.Item("SetFileExtension")) Then
              objRowSrc.Item("NCExportFileExtensions") = objRowSrc.Item("SetFileExtension")
            End If

          ' Only "4.0" gets a rewrite besides the older versions. Rows from 4.1 and later keep
          ' their calls as loaded. For 4.0, the directories and NCExportFileExtensions are not
          ' touched either.
          Case "4.0"

            ' A null PepsCall is left as it is. There is nothing to rename.
            If Not IsDBNull(objRowSrc.Item("PepsCall")) Then
              ' Version 4.0 calls already use the $(...) syntax, so the % table above is not
              ' applied to them.
              strPnCall = objRowSrc.Item("PepsCall")
              ' Version 4.0 calls already use the current syntax except for $(FileNameCur), which
              ' is renamed to $(Filename).
              strPnCall = Replace(strPnCall, "$(FileNameCur)", "$(Filename)", , , CompareMethod.Text)
              ' Only the one renamed placeholder changes in the stored PepsCall.
              objRowSrc.Item("PepsCall") = strPnCall
            End If

            ' DncCall gets the same single rename as PepsCall, with case ignored.
            If Not IsDBNull(objRowSrc.Item("DncCall")) Then
              strDncCall = objRowSrc.Item("DncCall")
              strDncCall = Replace(strDncCall, "$(FileNameCur)", "$(Filename)", , , CompareMethod.Text)
              objRowSrc.Item("DncCall") = strDncCall
            End If
        End Select
      Next
      ' The edited machine rows are accepted here. At the end every row is marked Added anyway.
      _objDsDst.Tables("Machine").AcceptChanges()

      ' These defaults match the current NcData schema. Every version with its own case below
      ' replaces both statements.
      strSqlNestPrg = "SELECT COUNT(*) FROM NCDATA"
      ' Compared with the 4.0 and 4.1 queries, this default also reads NestStatus, NestShtType,
      ' NestShtCount, NestPrgCount and NestPrgProCount.
      strSel = "SELECT Filename, Adresstext, DataArchive, Author, DataComment, CreateDate," & _
                 " DncDate, DrawingDate, DrawingNumber, LastEditDate," & _
                 " Machine, MachineSet, MachineSetMax, Material, MaterialFormat," & _
                 " MaterialThickness, Name, OrderNumber, PartNumber, Programmer," & _
                 " ProgramNumber, ProjectName, ProjectNumber, Quantity, Released, Validuntil," & _
                 " Version, DataType, ElecRefFilename," & _
                 " ElecPosition, ElecDepth, ElecId, ElecNegOffset, ElecMeasuredata," & _
                 " ElecDimension, ElecHoldername, ElecProgram, ElecFamily, ElecMaterial," & _
                 " ElecShape, ElecType, ElecQuality, ElecPriorityPart, ElecPriority, ElecVirtualname," & _
                 " ElecStartplane, ElecEndplane, ElecStartEndHeight, ElecTranslMode, ElecFurtherPos," & _
                 " Text01, Text02, Text03, Text04, Text05, Text06, Text07, Text08, Text09, Text10," & _
                 " Long01, Long02, Long03, Long04, Long05," & _
                 " Double01, Double02, Double03, Double04, Double05," & _
                 " Date01, Date02, Date03, Date04, Date05," & _
                 " Integer01, Integer02, Integer03, Integer04, Integer05," & _
                 " Memo01, Memo02, Memo03, Memo04, Memo05," & _
                 " NestMode, NestRotation, NestOffset, NestPartdistance, NestComment," & _
                 " NestStatus, NestShtType, NestShtCount, NestPrgCount, NestPrgProCount" & _
                 " FROM NCDATA"

      ' 2010.12.10 (0.0): Select Befehl um eine weitere Variable 'lastuse' erweitert (DncDate)
      Select Case strSn
        ' Version 1.0 keeps its programs in [NC-Datenbank]. Only a subset of the NcData columns is
        ' read from it.
        Case "1.0"
          strSqlNestPrg = "SELECT COUNT(*) FROM [NC-Datenbank]"
          ' DataArchive and DataType are set to 0 for every 1.0 program. Version is not qualified,
          ' but it can only come from t1, the single table of the query.
          strSel = "SELECT t1.Dateiname as filename, 0 as DataArchive, t1.Autor as author, t1.Kommentar as DataComment," & _
                   " t1.[Erstellt am] as createdate, t1.Nutzungsdatum as dncdate," & _
                   " t1.Fertigungsplannummer as drawingnumber, t1.[Letzter Aufruf] as lasteditdate," & _
                   " t1.Maschine as Machine," & _
                   " t1.Werkstoff as Material, t1.Bezeichnung as Name," & _
                   " t1.Auftragsnummer as Ordernumber, t1.Teilenummer as Partnumber," & _
                   " t1.Bearbeiter as programmer, t1.Programmnummer as programnumber," & _
                   " t1.Freigegeben as Released, t1.[Gültigkeitsdatum] as validuntil," & _
                   " Version, 0 as DataType" & _
                   " FROM [NC-Datenbank] AS t1"
        ' Version 2.1 uses the same table as 1.0 but reads more columns from it.
        Case "2.1"
          strSqlNestPrg = "SELECT COUNT(*) FROM [NC-Datenbank]"
          ' Compared with 1.0, this query adds Adresstext, ARCHIV as DataArchive, Aufspannung as
          ' Machineset, the project name and number, and ZUSATZ1 and ZUSATZ2 as Text01 and Text02.
          strSel = "SELECT t1.Dateiname as filename, t1.Adresstext as adresstext, t1.ARCHIV as DataArchive," & _
                   " t1.Autor as author, t1.Kommentar as DataComment," & _
                   " t1.[Erstellt am] as createdate, t1.Nutzungsdatum as dncdate," & _
                   " t1.Fertigungsplannummer as drawingnumber, t1.[Letzter Aufruf] as lasteditdate," & _
                   " t1.Maschine as Machine, t1.Aufspannung as Machineset," & _
                   " t1.Werkstoff as Material, t1.Bezeichnung as Name," & _
                   " t1.Auftragsnummer as Ordernumber, t1.Teilenummer as Partnumber," & _
                   " t1.Bearbeiter as programmer, t1.Programmnummer as programnumber," & _
                   " t1.[Projekt-Bez] as projectname, t1.[Projekt-Nr] as projectnumber," & _
                   " t1.Freigegeben as Released, t1.[Gültigkeitsdatum] as validuntil," & _
                   " Version, 0 as DataType, t1.ZUSATZ1 as Text01, t1.ZUSATZ2 as Text02" & _
                   " FROM [NC-Datenbank] AS t1"
        ' Machineset and MachinesetMax become NULL when blank or "0". DataType is 5 when exactly
        ' one NC_Machine row with Machinetype 'e' has the program's machine, otherwise 0.
        Case "3.0"
          ' From 3.0 the programs are in NC_DATA. Count and select use the same table.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_DATA"
          ' IIf, Trim and the subquery run in the source database's SQL, not in VB. Worked
          ' example: a machine that appears twice in NC_Machine as type 'e' gives a count of 2, so
          ' DataType is 0 rather than 5. A Machineset of " 0 " becomes NULL.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, comment as DataComment," & _
                   " createdate, dncdate, createtime as drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " t1.Machine as Machine, IIf(Trim(t1.Machineset)='' or Trim(t1.Machineset)='0',Null,t1.Machineset) as Machineset, IIf(Trim(t1.MachinesetMax)='' or Trim(t1.MachinesetMax)='0',Null,t1.MachinesetMax) as MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, IIf((Select Count(*) From NC_Machine as t2 where t2.machine=t1.machine and t2.Machinetype='e')=1, 5, 0) as DataType," & _
                   " extra1 as Text01, extra2 as Text02 , extra3 as Text03," & _
                   " extra4 as Text04, extra5 as Text05" & _
                   " FROM NC_DATA AS t1"

        ' Version 3.5.0 keeps electrode data in extra1 to extra20. extra17 to extra19 are
        ' converted to Double only when numeric; anything else becomes NULL instead of failing the
        ' query.
        Case "3.5.0"
          ' Version 3.5.0 reads the same base columns from NC_DATA as 3.0.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_DATA"
          ' The same source column means something different here. In 3.0, extra1 to extra5 became
          ' Text01 to Text05. In 3.5.0, extra1 becomes ElecPosition, and no Text column is read at
          ' all.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, comment as DataComment," & _
                   " createdate, dncdate, createtime as drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " t1.Machine as Machine, IIf(Trim(t1.Machineset)='' or Trim(t1.Machineset)='0',Null,t1.Machineset) as Machineset, IIf(Trim(t1.MachinesetMax)='' or Trim(t1.MachinesetMax)='0',Null,t1.MachinesetMax) as MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, IIf((Select Count(*) From NC_Machine as t2 where t2.machine=t1.machine and t2.Machinetype='e')=1, 5, 0) as DataType," & _
                   " extra1 as ElecPosition, extra2 as ElecDepth, extra3 as ElecId," & _
                   " extra4 as ElecNegOffset, extra5 as ElecMeasuredata, extra6 as ElecDimension," & _
                   " extra7 as ElecHoldername, extra8 as ElecProgram, extra9 as ElecFamily," & _
                   " extra10 as ElecMaterial, extra11 as ElecShape, extra12 as ElecType," & _
                   " extra13 as ElecQuality, extra14 as ElecPriorityPart, extra15 as ElecPriority," & _
                   " extra16 as ElecVirtualname, IIf(IsNumeric(t1.extra17),CDbl(t1.extra17),Null) as ElecStartplane, IIf(IsNumeric(t1.extra18),CDbl(t1.extra18),Null) as ElecEndplane," & _
                   " IIf(IsNumeric(t1.extra19),CDbl(t1.extra19),Null) as ElecStartEndHeight, extra20 as ElecTranslMode" & _
                   " FROM NC_DATA AS t1"

        ' 3.5.1 adds extra21 as ElecRefFilename, extra30 as ElecFurtherPos and extra22 to extra29
        ' as Text01 to Text08.
        Case "3.5.1"
          ' The count is unchanged from 3.5.0. Only the select list grows.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_DATA"
          ' Apart from the added columns, this query is the same as the 3.5.0 one, including the
          ' IsNumeric guards on extra17 to extra19.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, comment as DataComment," & _
                   " createdate, dncdate, createtime as drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " t1.Machine as Machine, IIf(Trim(t1.Machineset)='' or Trim(t1.Machineset)='0',Null,t1.Machineset) as Machineset, IIf(Trim(t1.MachinesetMax)='' or Trim(t1.MachinesetMax)='0',Null,t1.MachinesetMax) as MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, IIf((Select Count(*) From NC_Machine as t2 where t2.machine=t1.machine and t2.Machinetype='e')=1, 5, 0) as DataType," & _
                   " extra21 as ElecRefFilename, extra1 as ElecPosition, extra2 as ElecDepth, extra3 as ElecId," & _
                   " extra4 as ElecNegOffset, extra5 as ElecMeasuredata, extra6 as ElecDimension," & _
                   " extra7 as ElecHoldername, extra8 as ElecProgram, extra9 as ElecFamily," & _
                   " extra10 as ElecMaterial, extra11 as ElecShape, extra12 as ElecType," & _
                   " extra13 as ElecQuality, extra14 as ElecPriorityPart, extra15 as ElecPriority," & _
                   " extra16 as ElecVirtualname, IIf(IsNumeric(t1.extra17),CDbl(t1.extra17),Null) as ElecStartplane, IIf(IsNumeric(t1.extra18),CDbl(t1.extra18),Null) as ElecEndplane," & _
                   " IIf(IsNumeric(t1.extra19),CDbl(t1.extra19),Null) as ElecStartEndHeight, extra20 as ElecTranslMode," & _
                   " extra30 as ElecFurtherPos, extra22 as Text01, extra23 as Text02 , extra24 as Text03," & _
                   " extra25 as Text04, extra26 as Text05, extra27 as Text06, extra28 as Text07, extra29 as Text08" & _
                   " FROM NC_DATA AS t1"

        ' From 3.5.2 on, programs not bound to an 'e' machine keep their own Type as DataType
        ' instead of 0.
        Case "3.5.2"
          ' Version 3.5.2 keeps the 3.5.1 column mapping. Only the DataType fallback changes.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_DATA"
          ' Worked example: a program with Type 2 on a machine that is not type 'e' gets DataType
          ' 2 here, where 3.5.1 would give 0.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, comment as DataComment," & _
                   " createdate, dncdate, createtime as drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " t1.Machine as Machine, IIf(Trim(t1.Machineset)='' or Trim(t1.Machineset)='0',Null,t1.Machineset) as Machineset, IIf(Trim(t1.MachinesetMax)='' or Trim(t1.MachinesetMax)='0',Null,t1.MachinesetMax) as MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, IIf((Select Count(*) From NC_Machine as t2 where t2.machine=t1.machine and t2.Machinetype='e')=1, 5, t1.Type) as DataType," & _
                   " extra21 as ElecRefFilename, extra1 as ElecPosition, extra2 as ElecDepth, extra3 as ElecId," & _
                   " extra4 as ElecNegOffset, extra5 as ElecMeasuredata, extra6 as ElecDimension," & _
                   " extra7 as ElecHoldername, extra8 as ElecProgram, extra9 as ElecFamily," & _
                   " extra10 as ElecMaterial, extra11 as ElecShape, extra12 as ElecType," & _
                   " extra13 as ElecQuality, extra14 as ElecPriorityPart, extra15 as ElecPriority," & _
                   " extra16 as ElecVirtualname, IIf(IsNumeric(t1.extra17),CDbl(t1.extra17),Null) as ElecStartplane, IIf(IsNumeric(t1.extra18),CDbl(t1.extra18),Null) as ElecEndplane," & _
                   " IIf(IsNumeric(t1.extra19),CDbl(t1.extra19),Null) as ElecStartEndHeight, extra20 as ElecTranslMode," & _
                   " extra30 as ElecFurtherPos, extra22 as Text01, extra23 as Text02 , extra24 as Text03," & _
                   " extra25 as Text04, extra26 as Text05, extra27 as Text06, extra28 as Text07, extra29 as Text08" & _
                   " FROM NC_DATA AS t1"

        ' Version 3.5.3 is the first to read nest values for each program, still from NC_DATA.
        Case "3.5.3"
          ' Compared with 3.5.2, this query adds Nestmode, and Rotation, Offset and Partdistance
          ' as NestRotation, NestOffset and NestPartdistance.
          strSqlNestPrg = "SELECT COUNT(*) FROM NC_DATA"
          ' In 3.5.3, extra30 feeds both ElecFurtherPos and NestComment.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, comment as DataComment," & _
                   " createdate, dncdate, createtime as drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " t1.Machine as Machine, IIf(Trim(t1.Machineset)='' or Trim(t1.Machineset)='0',Null,t1.Machineset) as Machineset, IIf(Trim(t1.MachinesetMax)='' or Trim(t1.MachinesetMax)='0',Null,t1.MachinesetMax) as MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, IIf((Select Count(*) From NC_Machine as t2 where t2.machine=t1.machine and t2.Machinetype='e')=1, 5, t1.Type) as DataType," & _
                   " extra21 as ElecRefFilename, extra1 as ElecPosition, extra2 as ElecDepth, extra3 as ElecId," & _
                   " extra4 as ElecNegOffset, extra5 as ElecMeasuredata, extra6 as ElecDimension," & _
                   " extra7 as ElecHoldername, extra8 as ElecProgram, extra9 as ElecFamily," & _
                   " extra10 as ElecMaterial, extra11 as ElecShape, extra12 as ElecType," & _
                   " extra13 as ElecQuality, extra14 as ElecPriorityPart, extra15 as ElecPriority," & _
                   " extra16 as ElecVirtualname, IIf(IsNumeric(t1.extra17),CDbl(t1.extra17),Null) as ElecStartplane, IIf(IsNumeric(t1.extra18),CDbl(t1.extra18),Null) as ElecEndplane," & _
                   " IIf(IsNumeric(t1.extra19),CDbl(t1.extra19),Null) as ElecStartEndHeight, extra20 as ElecTranslMode," & _
                   " extra30 as ElecFurtherPos, extra22 as Text01, extra23 as Text02 , extra24 as Text03," & _
                   " extra25 as Text04, extra26 as Text05, extra27 as Text06, extra28 as Text07, extra29 as Text08," & _
                   " Nestmode, Rotation as NestRotation, Offset as NestOffset, Partdistance as NestPartdistance, extra30 as NestComment" & _
                   " FROM NC_DATA AS t1"

        ' Version 4.0 still names the type column "Type"; from 4.1 on it is "DataType".
        Case "4.0"
          ' From 4.0 the table is NCDATA, the same name the default query uses.
          strSqlNestPrg = "SELECT COUNT(*) FROM NCDATA"
          ' Most columns already have their current names. Comment, Archive and Type are aliased
          ' to DataComment, DataArchive and DataType.
          strSel = "SELECT filename, adresstext, Archive as DataArchive," & _
                   " author, Comment as DataComment," & _
                   " createdate, dncdate, drawingdate," & _
                   " drawingnumber, lasteditdate," & _
                   " Machine, Machineset, MachinesetMax," & _
                   " Material, materialformat, Materialthickness, Name," & _
                   " Ordernumber, Partnumber, programmer, programnumber," & _
                   " projectname, projectnumber, Quantity, Released, validuntil," & _
                   " Version, Type as DataType," & _
                   " ElecRefFilename," & _
                   " ElecPosition, ElecDepth, ElecId, ElecNegOffset, ElecMeasuredata," & _
                   " ElecDimension, ElecHoldername, ElecProgram, ElecFamily, ElecMaterial," & _
                   " ElecShape, ElecType, ElecQuality, ElecPriorityPart, ElecPriority, ElecVirtualname," & _
                   " ElecStartplane, ElecEndplane, ElecStartEndHeight, ElecTranslMode, ElecFurtherPos," & _
                   " Text01, Text02 , Text03," & _
                   " Text04, Text05, Text06, Text07, Text08, Text09, Text10," & _
                   " Long01, Long02, Long03, Long04, Long05," & _
                   " Double01, Double02, Double03, Double04, Double05," & _
                   " Date01, Date02, Date03, Date04, Date05," & _
                   " Integer01, Integer02, Integer03, Integer04, Integer05," & _
                   " Memo01, Memo02, Memo03, Memo04, Memo05," & _
                   " Nestmode, NestRotation, NestOffset, NestPartdistance, NestComment" & _
                   " FROM NCDATA"
        ' Versions 4.1 and 4.1.1 share one query, because their NCDATA columns are identical.
        Case "4.1", "4.1.1"
          strSqlNestPrg = "SELECT COUNT(*) FROM NCDATA"
          ' All names already match the current schema. The only difference from the default is
          ' that the five newest nest columns are not read.
          strSel = "SELECT Filename, Adresstext, DataArchive," & _
                   " Author, DataComment, CreateDate, DncDate, DrawingDate," & _
                   " DrawingNumber, LastEditDate," & _
                   " Machine, MachineSet, MachineSetMax," & _
                   " Material, MaterialFormat, MaterialThickness," & _
                   " Name, OrderNumber, PartNumber, Programmer," & _
                   " ProgramNumber, ProjectName, ProjectNumber, Quantity," & _
                   " Released, Validuntil," & _
                   " Version, DataType, ElecRefFilename," & _
                   " ElecPosition, ElecDepth, ElecId, ElecNegOffset, ElecMeasuredata," & _
                   " ElecDimension, ElecHoldername, ElecProgram, ElecFamily, ElecMaterial," & _
                   " ElecShape, ElecType, ElecQuality, ElecPriorityPart, ElecPriority, ElecVirtualname," & _
                   " ElecStartplane, ElecEndplane, ElecStartEndHeight, ElecTranslMode, ElecFurtherPos," & _
                   " Text01, Text02, Text03," & _
                   " Text04, Text05, Text06, Text07, Text08, Text09, Text10," & _
                   " Long01, Long02, Long03, Long04, Long05," & _
                   " Double01, Double02, Double03, Double04, Double05," & _
                   " Date01, Date02, Date03, Date04, Date05," & _
                   " Integer01, Integer02, Integer03, Integer04, Integer05," & _
                   " Memo01, Memo02, Memo03, Memo04, Memo05," & _
                   " NestMode, NestRotation, NestOffset, NestPartdistance, NestComment" & _
                   " FROM NCDATA"
        ' 4.2, 4.3 and any version not listed use the default NCDATA query, which also reads
        ' NestStatus, NestShtType and the nest counts.
        Case "4.2", "4.3"
      End Select

      ' NcData is read over the connection that is still open. On failure, the Machine rows that
      ' were already accepted are removed as well.
      If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NcData"), strSqlNestPrg, strSel) Then
        _objDsDst.Clear()
        Return False
      End If

      ' Nesting tables are filled only for 4.0 and later. For 1.0 up to 3.5.3 they stay empty.
      Select Case strSn
        ' The 3.5.3 branch does the same as an unlisted version. Its nest values stay in the
        ' NcData columns, but no nest table is filled.
        Case "3.5.3"

        ' For 4.0, orders and program-part links are built from Data, Relation and NestOrderPart
        ' rather than read from finished tables. Only NESTORD, NestPrg, NestPrgPrt and NestMode
        ' get rows. NestAsm, NestCut and Serialnumber stay empty.
        Case "4.0"
          ' The count statement uses the same join as the select, so both cover the same rows.
          strSqlNestPrg = "SELECT COUNT(*) FROM Data AS t2" & _
                             " INNER JOIN NestOrderPart AS t1" & _
                             " ON t2.Filename = t1.PartFilename"
          ' The order's material comes from the part's Data row. The assembly is "_", meaning
          ' none, and the program and waste counts start at 0.
          strSel = "SELECT t1.Filename as OrdFilename," & _
                          " t1.PartFilename as OrdPrtFilename," & _
                          " '_' AS OrdAsmFilename," & _
                          " 0 AS OrdDataType," & _
                          " t2.Material as OrdPrtMaterial," & _
                          " t1.Priority as OrdPrtPriority," & _
                          " t1.PartCount as OrdPrtCount," & _
                          " t1.ProductionCount as OrdPrtPrgCount," & _
                          " 0 AS OrdPrtProCount," & _
                          " 0 AS OrdPrtWaste" & _
                          " FROM Data AS t2" & _
                          " INNER JOIN NestOrderPart AS t1" & _
                          " ON t2.Filename = t1.PartFilename"
          ' The DataSet's table lookup by name falls back to a case-insensitive match. Unless
          ' another table differs only in case, "NESTORD" reaches the same table that 4.2 fills as
          ' "NestOrd".
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NESTORD"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Get comment and talks from data comment
          Dim strSqlCnc As String = "SELECT Filename, NestComment" & _
                  " FROM NcData WHERE Type=3"
          ' Each direct query gets its own command, bound to the open source connection and passed
          ' through clsDbPf.CommandFix before it runs.
          dcCmdSrc = dcSrc.Pf.CreateCommand()
          dcCmdSrc.CommandText = strSqlCnc
          dcCmdSrc.Connection = dbcSrc
          clsDbPf.CommandFix(dcCmdSrc)
          ' All program rows are loaded into memory before the loop starts. The per-program
          ' queries inside the loop then run on the same connection.
          Dim dtNcCnc As New DataTable("t1")
          dtNcCnc.Load(dcCmdSrc.ExecuteReader)
          ' Each row is one record with Type 3, its filename in column 0 and its nest comment in
          ' column 1.
          For Each dr As DataRow In dtNcCnc.Rows
            ' Process all cnc programms
            strFilenamePrg = dr.Item(0).ToString
            ' The count derived from the program's nest comment is used for PrgCount, PrgPrtCount
            ' and PrgPrtSum alike. Waste always starts at 0.
            lngPrgCount = GetPrgCount(dr.Item(1).ToString)

            ' Get sheet
            strFilenameSht = ""
            ' Relation links a program (Filename1) to other records (Filename2). Type=4 picks the
            ' sheet among the records linked to this program.
            Dim strSqlSht As String = "SELECT Filename FROM Data" & _
                            " INNER JOIN Relation ON Data.Filename = Relation.Filename2" & _
                            " WHERE Type=4 AND Relation.Filename1=@Prg"
            dcCmdSrc = dcSrc.Pf.CreateCommand()
            dcCmdSrc.CommandText = strSqlSht
            ' The program filename is bound as a parameter, not pasted into the SQL text, so
            ' quotes in a filename do not change the statement.
            Dim dprm As DbParameter = dcSrc.Pf.CreateParameter()
            dprm.ParameterName = "Prg"
            dprm.Value = strFilenamePrg
            dcCmdSrc.Parameters.Add(dprm)
            dcCmdSrc.Connection = dbcSrc
            clsDbPf.CommandFix(dcCmdSrc)
            ' A separate DataTable is used for each query, so the sheet rows never mix with the
            ' program rows of the outer loop.
            Dim dtNcSht As New DataTable("t2")
            dtNcSht.Load(dcCmdSrc.ExecuteReader)
            ' If several sheets relate to the program, the last row read wins. With none, the
            ' sheet filename stays "".
            For Each dr2 As DataRow In dtNcSht.Rows
              strFilenameSht = dr2.Item(0).ToString
            Next

            ' Get parts of the cnc program with order
            Dim strSqlPrt As String = "SELECT rel_prg_prt.Filename1 AS Prg," & _
                           " rel_prg_prt.Filename2 AS Prt," & _
                           " rel_prg_ord.Filename1 AS Ord" & _
                           " FROM Data AS prt" & _
                           " INNER JOIN ((((NcData AS prg" & _
                             " INNER JOIN Relation AS rel_prg_prt" & _
                             " ON prg.Filename = rel_prg_prt.Filename1)" & _
                            " INNER JOIN Relation AS rel_prg_ord" & _
                             " ON prg.Filename = rel_prg_ord.Filename2)" & _
                             " INNER JOIN NCData AS ord" & _
                             " ON rel_prg_ord.Filename1 = ord.Filename)" & _
                             " INNER JOIN NestOrderPart" & _
                             " ON ord.Filename = NestOrderPart.Filename)" & _
                             " ON (prt.Filename = rel_prg_prt.Filename2)" & _
                             " AND (prt.Filename = NestOrderPart.PartFilename)" & _
                        " WHERE (((prg.Type)=3) AND ((prt.Type)=0) AND ((ord.Type)=1))" & _
                        " AND rel_prg_prt.Filename1 = @Prg"
            ' The join returns one row per program, part and order: the part is related to the
            ' program, the order is related to the program, and the order's NestOrderPart row
            ' lists that part. Types 3, 0 and 1 restrict the aliases prg, prt and ord.
            dcCmdSrc = dcSrc.Pf.CreateCommand()
            dcCmdSrc.CommandText = strSqlPrt
            Dim dprm2 As DbParameter = dcSrc.Pf.CreateParameter()
            dprm2.ParameterName = "Prg"
            dprm2.Value = strFilenamePrg
            dcCmdSrc.Parameters.Add(dprm2)
            dcCmdSrc.Connection = dbcSrc
            clsDbPf.CommandFix(dcCmdSrc)
            Dim dtNcPrg As New DataTable("t3")
            ' Columns 0 to 2 of dtNcPrg are the Prg, Prt and Ord aliases of the join.
            dtNcPrg.Load(dcCmdSrc.ExecuteReader)

            ' Loop all parts
            strFilenamePrt = ""
            ' Worked example: the rows (P1,O1), (P1,O2) and (P2,O1) give NestPrg rows for P1 and
            ' P2, and three NestPrgPrt rows. A program with no joined rows adds nothing.
            For Each dr2 As DataRow In dtNcPrg.Rows
              ' Column 2 is the order's filename. It goes only into the NestPrgPrt row.
              strFilenameOrder = dr2.Item(2).ToString
              ' A NestPrg row is added each time the part filename differs, ignoring case, from
              ' the one on the previous row. A NestPrgPrt row is added for every row, one per
              ' order of that part. strFilenamePrt is reset to "" per program, so a program's
              ' first related part always produces a NestPrg row.
              If StrComp(strFilenamePrt, dr2.Item(1).ToString, CompareMethod.Text) <> 0 Then
                ' The part spelling of the first row in a run is kept. Later rows of the same part
                ' reuse it.
                strFilenamePrt = dr2.Item(1).ToString
                objRowDstPrg = _objDsDst.Tables("NestPrg").NewRow
                objRowDstPrg.Item("PrgFilename") = strFilenamePrg
                objRowDstPrg.Item("PrgPrtFilename") = strFilenamePrt
                ' When no sheet was found, "" is stored rather than DBNull.
                objRowDstPrg.Item("PrgShtFilename") = strFilenameSht
                objRowDstPrg.Item("PrgCount") = lngPrgCount
                objRowDstPrg.Item("PrgPrtCount") = lngPrgCount
                objRowDstPrg.Item("PrgPrtSum") = lngPrgCount
                objRowDstPrg.Item("PrgPrtWaste") = 0
                ' Rows.Add leaves the row in the Added state until the AcceptChanges after the
                ' loop.
                _objDsDst.Tables("NestPrg").Rows.Add(objRowDstPrg)
              End If

              objRowDstPrgPrt = _objDsDst.Tables("NestPrgPrt").NewRow
              objRowDstPrgPrt.Item("PrgFilename") = strFilenamePrg
              objRowDstPrgPrt.Item("PrgOrdFilename") = strFilenameOrder
              ' This is the spelling taken from the first row of the current part run. It can
              ' differ from this row's own Prt value only in letter case.
              objRowDstPrgPrt.Item("PrgPrtFilename") = strFilenamePrt
              ' "_" stands for no assembly, matching OrdAsmFilename of the imported orders.
              objRowDstPrgPrt.Item("PrgAsmFilename") = "_"
              ' Every NestPrgPrt row of the program gets the full program count, not a share. With
              ' a count of 5 and two orders, both rows hold 5.
              objRowDstPrgPrt.Item("PrgPrtSum") = lngPrgCount
              objRowDstPrgPrt.Item("PrgPrtWaste") = 0
              _objDsDst.Tables("NestPrgPrt").Rows.Add(objRowDstPrgPrt)
            Next
          Next
          ' The built rows are accepted at once. This keeps them consistent with the rows
          ' DataLoadDsDstDt loads into the other tables.
          _objDsDst.Tables("NestPrg").AcceptChanges()
          _objDsDst.Tables("NestPrgPrt").AcceptChanges()

          ' Rows whose NestMode is NULL are left out by both the count and the select, so the pair
          ' stays consistent.
          strSqlNestPrg = "SELECT COUNT(*) FROM NestMode" & _
                          " WHERE NOT(NestMode IS NULL)"
          strSel = "SELECT NestMode FROM NestMode" & _
                   " WHERE NOT(NestMode IS NULL)"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestMode"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

        ' Versions 4.1 and 4.1.1 repeat the 4.0 derivation, using the DataType column, and also
        ' copy the Serialnumber table.
        Case "4.1", "4.1.1"
          strSqlNestPrg = "SELECT COUNT(*) FROM NestOrderPart"

          ' 4.1 takes the part material from the joined Data row. 4.1.1 stores it in NestOrderPart
          ' itself.
          If strSn = "4.1" Then
            ' The inner join drops NestOrderPart rows whose PartFilename has no matching Data row.
            strSel = "SELECT t.Filename as OrdFilename," & _
                          " t.PartFilename as OrdPrtFilename," & _
                          " '_' AS OrdAsmFilename," & _
                          " 0 AS OrdDataType," & _
                          " t1.Material as OrdPrtMaterial," & _
                          " t.Priority as OrdPrtPriority," & _
                          " t.PartCount as OrdPrtCount," & _
                          " t.ProductionCount as OrdPrtPrgCount," & _
                          " 0 AS OrdPrtProCount," & _
                          " 0 AS OrdPrtWaste" & _
                          " FROM NestOrderPart as t" & _
                          " INNER JOIN Data AS t1" & _
                          " ON t.PartFilename = t1.Filename"
          Else
            ' Version 4.1.1 reads every NestOrderPart row without a join, taking Material from
            ' NestOrderPart itself.
            strSel = "SELECT t.Filename as OrdFilename," & _
                          " t.PartFilename as OrdPrtFilename," & _
                          " '_' AS OrdAsmFilename," & _
                          " 0 AS OrdDataType," & _
                          " t.Material as OrdPrtMaterial," & _
                          " t.Priority as OrdPrtPriority," & _
                          " t.PartCount as OrdPrtCount," & _
                          " t.ProductionCount as OrdPrtPrgCount," & _
                          " 0 AS OrdPrtProCount," & _
                          " 0 AS OrdPrtWaste" & _
                          " FROM NestOrderPart as t"
          End If

          ' The order rows are loaded before the program loop, the same order of steps as for 4.0.
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NESTORD"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Get comment and talks from data comment
          Dim strSqlCnc As String = "SELECT Filename, NestComment" & _
                  " FROM NcData WHERE DataType=3"
          ' The program loop matches the 4.0 one. The differences are DataType in place of Type,
          ' and the order alias ord now joins Data instead of NCData.
          dcCmdSrc = dcSrc.Pf.CreateCommand()
          dcCmdSrc.CommandText = strSqlCnc
          dcCmdSrc.Connection = dbcSrc
          clsDbPf.CommandFix(dcCmdSrc)
          Dim dtNcCnc As New DataTable("t1")
          dtNcCnc.Load(dcCmdSrc.ExecuteReader)
          For Each dr As DataRow In dtNcCnc.Rows
            ' Process all cnc programms
            strFilenamePrg = dr.Item(0).ToString
            ' The nest comment is passed as text. A DBNull comment arrives as "" through ToString.
            lngPrgCount = GetPrgCount(dr.Item(1).ToString)

            ' Get sheet
            strFilenameSht = ""
            ' Type 4 in a DataType column picks the sheet, the same rule as the 4.0 sheet query.
            Dim strSqlSht As String = "SELECT Filename FROM Data" & _
                            " INNER JOIN Relation ON Data.Filename = Relation.Filename2" & _
                            " WHERE DataType=4 AND Relation.Filename1=@Prg"
            dcCmdSrc = dcSrc.Pf.CreateCommand()
            dcCmdSrc.CommandText = strSqlSht
            Dim dprm As DbParameter = dcSrc.Pf.CreateParameter()
            dprm.ParameterName = "Prg"
            dprm.Value = strFilenamePrg
            dcCmdSrc.Parameters.Add(dprm)
            dcCmdSrc.Connection = dbcSrc
            clsDbPf.CommandFix(dcCmdSrc)
            Dim dtNcSht As New DataTable("t2")
            dtNcSht.Load(dcCmdSrc.ExecuteReader)
            ' As in the 4.0 branch, the last sheet row read is kept.
            For Each dr2 As DataRow In dtNcSht.Rows
              strFilenameSht = dr2.Item(0).ToString
            Next

            ' Get parts of the cnc program with order
            Dim strSqlPrt As String = "SELECT rel_prg_prt.Filename1 AS Prg," & _
                           " rel_prg_prt.Filename2 AS Prt," & _
                           " rel_prg_ord.Filename1 AS Ord" & _
                           " FROM Data AS prt" & _
                           " INNER JOIN ((((NcData AS prg" & _
                             " INNER JOIN Relation AS rel_prg_prt" & _
                             " ON prg.Filename = rel_prg_prt.Filename1)" & _
                            " INNER JOIN Relation AS rel_prg_ord" & _
                             " ON prg.Filename = rel_prg_ord.Filename2)" & _
                             " INNER JOIN Data AS ord" & _
                             " ON rel_prg_ord.Filename1 = ord.Filename)" & _
                             " INNER JOIN NestOrderPart" & _
                             " ON ord.Filename = NestOrderPart.Filename)" & _
                             " ON (prt.Filename = rel_prg_prt.Filename2)" & _
                             " AND (prt.Filename = NestOrderPart.PartFilename)" & _
                        " WHERE (((prg.DataType)=3) AND ((prt.DataType)=0) AND ((ord.DataType)=1))" & _
                        " AND rel_prg_prt.Filename1 = @Prg"
            dcCmdSrc = dcSrc.Pf.CreateCommand()
            dcCmdSrc.CommandText = strSqlPrt
            Dim dprm2 As DbParameter = dcSrc.Pf.CreateParameter()
            dprm2.ParameterName = "Prg"
            dprm2.Value = strFilenamePrg
            dcCmdSrc.Parameters.Add(dprm2)
            dcCmdSrc.Connection = dbcSrc
            clsDbPf.CommandFix(dcCmdSrc)
            Dim dtNcPrg As New DataTable("t3")
            ' These are the joined program, part and order rows of the current program, read with
            ' DataType filters.
            dtNcPrg.Load(dcCmdSrc.ExecuteReader)

            ' Loop all parts
            strFilenamePrt = ""
            For Each dr2 As DataRow In dtNcPrg.Rows
              strFilenameOrder = dr2.Item(2).ToString

              ' StrComp with CompareMethod.Text treats "ABC" and "abc" as the same part, so no
              ' second NestPrg row is started for them.
              If StrComp(strFilenamePrt, dr2.Item(1).ToString, CompareMethod.Text) <> 0 Then
                strFilenamePrt = dr2.Item(1).ToString
                objRowDstPrg = _objDsDst.Tables("NestPrg").NewRow
                objRowDstPrg.Item("PrgFilename") = strFilenamePrg
                objRowDstPrg.Item("PrgPrtFilename") = strFilenamePrt
                objRowDstPrg.Item("PrgShtFilename") = strFilenameSht
                objRowDstPrg.Item("PrgCount") = lngPrgCount
                objRowDstPrg.Item("PrgPrtCount") = lngPrgCount
                objRowDstPrg.Item("PrgPrtSum") = lngPrgCount
                objRowDstPrg.Item("PrgPrtWaste") = 0
                _objDsDst.Tables("NestPrg").Rows.Add(objRowDstPrg)
              End If

              objRowDstPrgPrt = _objDsDst.Tables("NestPrgPrt").NewRow
              objRowDstPrgPrt.Item("PrgFilename") = strFilenamePrg
              objRowDstPrgPrt.Item("PrgOrdFilename") = strFilenameOrder
              objRowDstPrgPrt.Item("PrgPrtFilename") = strFilenamePrt
              objRowDstPrgPrt.Item("PrgAsmFilename") = "_"
              objRowDstPrgPrt.Item("PrgPrtSum") = lngPrgCount
              objRowDstPrgPrt.Item("PrgPrtWaste") = 0
              ' A NestPrgPrt row is added for every joined row, as in the 4.0 branch.
              _objDsDst.Tables("NestPrgPrt").Rows.Add(objRowDstPrgPrt)
            Next
          Next
          ' Accepting at once leaves the built rows Unchanged, the same state as the rows loaded
          ' into the other tables.
          _objDsDst.Tables("NestPrg").AcceptChanges()
          _objDsDst.Tables("NestPrgPrt").AcceptChanges()

          strSqlNestPrg = "SELECT COUNT(*) FROM NestMode" & _
                          " WHERE NOT(NestMode IS NULL)"
          strSel = "SELECT NestMode FROM NestMode" & _
                   " WHERE NOT(NestMode IS NULL)"
          ' NestMode is copied with the NULL filter, as for 4.0.
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestMode"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Serialnumber is copied as stored. The 4.0 branch has no such load.
          strSqlNestPrg = "SELECT COUNT(*) FROM Serialnumber"
          strSel = "SELECT Serialnumber FROM Serialnumber"
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("Serialnumber"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

        ' Version 4.2 already has the current nest tables but no waste columns, so OrdPrtWaste and
        ' PrgPrtWaste are read as 0.
        Case "4.2"
          ' Assembly
          strSqlNestPrg = "SELECT COUNT(*) FROM NestAsm"
          ' From 4.2 the nest tables already exist in the source, so each one is copied directly
          ' and nothing is derived.
          strSel = "SELECT AsmFilename, AsmPrtFilename, AsmPrtCount, AsmPrtMaterial" & _
                   " FROM NestAsm"
          ' Each table load that fails ends the whole import with an empty data set.
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestAsm"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Cut
          strSqlNestPrg = "SELECT COUNT(*) FROM NestCut"
          ' NestCut keeps its machine and material columns, which the casing pass changes later.
          strSel = "SELECT CutMachine, CutMaterial, CutMaterialThickness, CutOffset, CutPartdistance" & _
                   " FROM NestCut"
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestCut"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestOrd: find all orders
          strSqlNestPrg = "SELECT COUNT(*) FROM NestOrd"
          ' Orders are read as stored. Unlike 4.0 and 4.1, OrdAsmFilename keeps its source value
          ' instead of the constant "_".
          strSel = "SELECT OrdFilename, OrdPrtFilename, OrdAsmFilename," & _
                       " OrdDataType, OrdPrtMaterial," & _
                       " OrdPrtPriority, OrdPrtCount, OrdPrtPrgCount," & _
                       " OrdPrtProCount, 0 as OrdPrtWaste" & _
                       " FROM NestOrd"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestOrd"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestPrg: find all NCData NC programs (type=3)
          ' For every NC program find the nested part and side
          strSqlNestPrg = "SELECT COUNT(*) FROM NestPrg"
          ' NestPrg is read from the source table, so the per-program derivation used for 4.0 and
          ' 4.1 is not needed here.
          strSel = "SELECT PrgFilename, PrgPrtFilename," & _
                     " PrgShtFilename, PrgCount, PrgPrtCount," & _
                     " PrgPrtSum, 0 as PrgPrtWaste" & _
                     " FROM NestPrg"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestPrg"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestPrgPrt
          strSqlNestPrg = "SELECT COUNT(*) FROM NestPrgPrt"
          ' NestPrgPrt is copied with its own PrgAsmFilename values. The waste column is fixed to
          ' 0.
          strSel = "SELECT PrgFilename, PrgOrdFilename, PrgPrtFilename," & _
                     " PrgAsmFilename, PrgPrtSum, 0 as PrgPrtWaste" & _
                     " FROM NestPrgPrt"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestPrgPrt"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestMode is loaded with the same NULL filter as in the older branches.
          strSqlNestPrg = "SELECT COUNT(*) FROM NestMode" & _
                          " WHERE NOT(NestMode IS NULL)"
          strSel = "SELECT NestMode FROM NestMode" & _
                   " WHERE NOT(NestMode IS NULL)"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestMode"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Serialnumber is copied as stored, as for 4.1.
          strSqlNestPrg = "SELECT COUNT(*) FROM Serialnumber"
          strSel = "SELECT Serialnumber FROM Serialnumber"
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("Serialnumber"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

        ' 4.3 and 5.0 read the waste columns directly. "5.0" is handled only here, so its Machine
        ' and NcData rows come from the default queries.
        Case "4.3", "5.0"
          ' Assembly
          strSqlNestPrg = "SELECT COUNT(*) FROM NestAsm"
          ' The same table sequence as 4.2 follows: NestAsm, NestCut, NestOrd, NestPrg,
          ' NestPrgPrt, NestMode and Serialnumber. Each failure clears the data set and returns
          ' False.
          strSel = "SELECT AsmFilename, AsmPrtFilename, AsmPrtCount, AsmPrtMaterial" & _
                   " FROM NestAsm"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestAsm"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' Cut
          strSqlNestPrg = "SELECT COUNT(*) FROM NestCut"
          strSel = "SELECT CutMachine, CutMaterial, CutMaterialThickness, CutOffset, CutPartdistance" & _
                   " FROM NestCut"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestCut"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestOrd: find all orders
          strSqlNestPrg = "SELECT COUNT(*) FROM NestOrd"
          ' OrdPrtWaste is read from the source instead of being set to 0.
          strSel = "SELECT OrdFilename, OrdPrtFilename, OrdAsmFilename," & _
                    " OrdDataType, OrdPrtMaterial," & _
                    " OrdPrtPriority, OrdPrtCount, OrdPrtPrgCount," & _
                    " OrdPrtProCount, OrdPrtWaste" & _
                    " FROM NestOrd"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestOrd"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          ' NestPrg: find all NCData NC programs (type=3)
          ' For every NC program find the nested part and side
          strSqlNestPrg = "SELECT COUNT(*) FROM NestPrg"
          ' PrgPrtWaste is read from the source in this branch.
          strSel = "SELECT PrgFilename, PrgPrtFilename," & _
                    " PrgShtFilename, PrgCount, PrgPrtCount," & _
                    " PrgPrtSum, PrgPrtWaste" & _
                    " FROM NestPrg"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestPrg"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          strSqlNestPrg = "SELECT COUNT(*) FROM NestPrgPrt"
          ' The NestPrgPrt waste column also comes from the source here.
          strSel = "SELECT PrgFilename, PrgOrdFilename, PrgPrtFilename," & _
                     " PrgAsmFilename, PrgPrtSum, PrgPrtWaste" & _
                     " FROM NestPrgPrt"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestPrgPrt"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          strSqlNestPrg = "SELECT COUNT(*) FROM NestMode" & _
                          " WHERE NOT(NestMode IS NULL)"
          strSel = "SELECT NestMode FROM NestMode" & _
                   " WHERE NOT(NestMode IS NULL)"

          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("NestMode"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

          strSqlNestPrg = "SELECT COUNT(*) FROM Serialnumber"
          strSel = "SELECT Serialnumber FROM Serialnumber"

          ' Serialnumber is the last table read from the source in this branch.
          If Not DataLoadDsDstDt(objMyTask, dcSrc.Pf, dbcSrc, _objDsDst.Tables("Serialnumber"), strSqlNestPrg, strSel) Then
            _objDsDst.Clear()
            Return False
          End If

      End Select
      ' NcData is accepted only after the nest loads, so a failed nest load clears it together
      ' with the rest.
      _objDsDst.Tables("NcData").AcceptChanges()

      ' All source reads are done at this point. The casing and state changes below work only on
      ' the in-memory data set.
      If dbcSrc.State = ConnectionState.Open Then dbcSrc.Close()
      ' Accepting here marks every loaded or rewritten row Unchanged, so the changes made by the
      ' casing pass are the only pending ones.
      _objDsDst.AcceptChanges()

      ' The stored key casing setting decides whether keys are forced to lower case, upper case or
      ' left as read.
      udtCb = clsGlobal.StA("PrimaryKeyCharacterCasing", Nothing)
      '...Lowercase filename
      If udtCb = CharacterCasing.Lower Then
        ' Only key-like columns are cased: machine names, filenames, program numbers and
        ' materials. Other text keeps its case. ToLower uses the current culture's rules. Worked
        ' example: "Laser1" becomes "laser1", and "laser1" is left as it is.
        For Each objRowDstOrd In _objDsDst.Tables("Machine").Rows
          ' The row is written only when the cased value differs, so rows that already comply are
          ' not touched. A DBNull key gives "" from ToString, and "" equals its own lower case, so
          ' null keys are never overwritten.
          If objRowDstOrd.Item("Machine").ToString <> objRowDstOrd.Item("Machine").ToString.ToLower Then _
            objRowDstOrd.Item("Machine") = objRowDstOrd.Item("Machine").ToString.ToLower
        Next
        ' Machine is also cased in NcData, so program rows still match the cased keys in the
        ' Machine table.
        For Each objRowDstOrd In _objDsDst.Tables("NcData").Rows
          If objRowDstOrd.Item("Filename").ToString <> objRowDstOrd.Item("Filename").ToString.ToLower Then _
            objRowDstOrd.Item("Filename") = objRowDstOrd.Item("Filename").ToString.ToLower
          If objRowDstOrd.Item("Programnumber").ToString <> objRowDstOrd.Item("Programnumber").ToString.ToLower Then _
            objRowDstOrd.Item("Programnumber") = objRowDstOrd.Item("Programnumber").ToString.ToLower
          If objRowDstOrd.Item("Material").ToString <> objRowDstOrd.Item("Material").ToString.ToLower Then _
            objRowDstOrd.Item("Material") = objRowDstOrd.Item("Material").ToString.ToLower
          If objRowDstOrd.Item("Machine").ToString <> objRowDstOrd.Item("Machine").ToString.ToLower Then _
            objRowDstOrd.Item("Machine") = objRowDstOrd.Item("Machine").ToString.ToLower
        Next
        ' Tables that stayed empty for the version, such as NestAsm for 4.0, have no rows to
        ' visit, and the loop does nothing.
        For Each objRowDstOrd In _objDsDst.Tables("NestAsm").Rows
          If objRowDstOrd.Item("AsmFilename").ToString <> objRowDstOrd.Item("AsmFilename").ToString.ToLower Then _
            objRowDstOrd.Item("AsmFilename") = objRowDstOrd.Item("AsmFilename").ToString.ToLower
          If objRowDstOrd.Item("AsmPrtFilename").ToString <> objRowDstOrd.Item("AsmPrtFilename").ToString.ToLower Then _
            objRowDstOrd.Item("AsmPrtFilename") = objRowDstOrd.Item("AsmPrtFilename").ToString.ToLower
          If objRowDstOrd.Item("AsmPrtMaterial").ToString <> objRowDstOrd.Item("AsmPrtMaterial").ToString.ToLower Then _
            objRowDstOrd.Item("AsmPrtMaterial") = objRowDstOrd.Item("AsmPrtMaterial").ToString.ToLower
        Next
        ' NestCut machine and material values are cased like the Machine and Material values of
        ' NcData, so equal values stay equal.
        For Each objRowDstOrd In _objDsDst.Tables("NestCut").Rows
          If objRowDstOrd.Item("CutMachine").ToString <> objRowDstOrd.Item("CutMachine").ToString.ToLower Then _
            objRowDstOrd.Item("CutMachine") = objRowDstOrd.Item("CutMachine").ToString.ToLower
          If objRowDstOrd.Item("CutMaterial").ToString <> objRowDstOrd.Item("CutMaterial").ToString.ToLower Then _
            objRowDstOrd.Item("CutMaterial") = objRowDstOrd.Item("CutMaterial").ToString.ToLower
        Next
        ' OrdAsmFilename is included. The constant "_" has no letter case and stays as it is.
        For Each objRowDstOrd In _objDsDst.Tables("NestOrd").Rows
          If objRowDstOrd.Item("OrdFilename").ToString <> objRowDstOrd.Item("OrdFilename").ToString.ToLower Then _
            objRowDstOrd.Item("OrdFilename") = objRowDstOrd.Item("OrdFilename").ToString.ToLower
          If objRowDstOrd.Item("OrdPrtFilename").ToString <> objRowDstOrd.Item("OrdPrtFilename").ToString.ToLower Then _
            objRowDstOrd.Item("OrdPrtFilename") = objRowDstOrd.Item("OrdPrtFilename").ToString.ToLower
          If objRowDstOrd.Item("OrdAsmFilename").ToString <> objRowDstOrd.Item("OrdAsmFilename").ToString.ToLower Then _
            objRowDstOrd.Item("OrdAsmFilename") = objRowDstOrd.Item("OrdAsmFilename").ToString.ToLower
          If objRowDstOrd.Item("OrdPrtMaterial").ToString <> objRowDstOrd.Item("OrdPrtMaterial").ToString.ToLower Then _
            objRowDstOrd.Item("OrdPrtMaterial") = objRowDstOrd.Item("OrdPrtMaterial").ToString.ToLower
        Next
        ' An empty sheet filename is "" both before and after casing, so it is never written.
        For Each objRowDstOrd In _objDsDst.Tables("NestPrg").Rows
          If objRowDstOrd.Item("PrgFilename").ToString <> objRowDstOrd.Item("PrgFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgFilename") = objRowDstOrd.Item("PrgFilename").ToString.ToLower
          If objRowDstOrd.Item("PrgPrtFilename").ToString <> objRowDstOrd.Item("PrgPrtFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgPrtFilename") = objRowDstOrd.Item("PrgPrtFilename").ToString.ToLower
          If objRowDstOrd.Item("PrgShtFilename").ToString <> objRowDstOrd.Item("PrgShtFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgShtFilename") = objRowDstOrd.Item("PrgShtFilename").ToString.ToLower
        Next
        ' All four filename columns are cased, so a "Part1" stored in both NestPrg and NestPrgPrt
        ' becomes "part1" in both and the links stay equal.
        For Each objRowDstOrd In _objDsDst.Tables("NestPrgPrt").Rows
          If objRowDstOrd.Item("PrgFilename").ToString <> objRowDstOrd.Item("PrgFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgFilename") = objRowDstOrd.Item("PrgFilename").ToString.ToLower
          If objRowDstOrd.Item("PrgOrdFilename").ToString <> objRowDstOrd.Item("PrgOrdFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgOrdFilename") = objRowDstOrd.Item("PrgOrdFilename").ToString.ToLower
          If objRowDstOrd.Item("PrgPrtFilename").ToString <> objRowDstOrd.Item("PrgPrtFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgPrtFilename") = objRowDstOrd.Item("PrgPrtFilename").ToString.ToLower
          If objRowDstOrd.Item("PrgAsmFilename").ToString <> objRowDstOrd.Item("PrgAsmFilename").ToString.ToLower Then _
            objRowDstOrd.Item("PrgAsmFilename") = objRowDstOrd.Item("PrgAsmFilename").ToString.ToLower
        Next
        '...Uppercase filename
      ElseIf udtCb = CharacterCasing.Upper Then
        ' This pass mirrors the lower-case pass over the same columns. Any other setting,
        ' including CharacterCasing.Normal, leaves the keys as read.
        For Each objRowDstOrd In _objDsDst.Tables("Machine").Rows
          If objRowDstOrd.Item("Machine").ToString <> objRowDstOrd.Item("Machine").ToString.ToUpper Then _
            objRowDstOrd.Item("Machine") = objRowDstOrd.Item("Machine").ToString.ToUpper
        Next
        ' NcData gets the same four columns as in the lower-case pass: Filename, Programnumber,
        ' Material and Machine.
        For Each objRowDstOrd In _objDsDst.Tables("NcData").Rows
          If objRowDstOrd.Item("Filename").ToString <> objRowDstOrd.Item("Filename").ToString.ToUpper Then _
            objRowDstOrd.Item("Filename") = objRowDstOrd.Item("Filename").ToString.ToUpper
          If objRowDstOrd.Item("Programnumber").ToString <> objRowDstOrd.Item("Programnumber").ToString.ToUpper Then _
            objRowDstOrd.Item("Programnumber") = objRowDstOrd.Item("Programnumber").ToString.ToUpper
          If objRowDstOrd.Item("Material").ToString <> objRowDstOrd.Item("Material").ToString.ToUpper Then _
            objRowDstOrd.Item("Material") = objRowDstOrd.Item("Material").ToString.ToUpper
          If objRowDstOrd.Item("Machine").ToString <> objRowDstOrd.Item("Machine").ToString.ToUpper Then _
            objRowDstOrd.Item("Machine") = objRowDstOrd.Item("Machine").ToString.ToUpper
        Next
        For Each objRowDstOrd In _objDsDst.Tables("NestAsm").Rows
          If objRowDstOrd.Item("AsmFilename").ToString <> objRowDstOrd.Item("AsmFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("AsmFilename") = objRowDstOrd.Item("AsmFilename").ToString.ToUpper
          If objRowDstOrd.Item("AsmPrtFilename").ToString <> objRowDstOrd.Item("AsmPrtFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("AsmPrtFilename") = objRowDstOrd.Item("AsmPrtFilename").ToString.ToUpper
          If objRowDstOrd.Item("AsmPrtMaterial").ToString <> objRowDstOrd.Item("AsmPrtMaterial").ToString.ToUpper Then _
            objRowDstOrd.Item("AsmPrtMaterial") = objRowDstOrd.Item("AsmPrtMaterial").ToString.ToUpper
        Next
        For Each objRowDstOrd In _objDsDst.Tables("NestCut").Rows
          If objRowDstOrd.Item("CutMachine").ToString <> objRowDstOrd.Item("CutMachine").ToString.ToUpper Then _
            objRowDstOrd.Item("CutMachine") = objRowDstOrd.Item("CutMachine").ToString.ToUpper
          If objRowDstOrd.Item("CutMaterial").ToString <> objRowDstOrd.Item("CutMaterial").ToString.ToUpper Then _
            objRowDstOrd.Item("CutMaterial") = objRowDstOrd.Item("CutMaterial").ToString.ToUpper
        Next
        For Each objRowDstOrd In _objDsDst.Tables("NestOrd").Rows
          If objRowDstOrd.Item("OrdFilename").ToString <> objRowDstOrd.Item("OrdFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("OrdFilename") = objRowDstOrd.Item("OrdFilename").ToString.ToUpper
          If objRowDstOrd.Item("OrdPrtFilename").ToString <> objRowDstOrd.Item("OrdPrtFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("OrdPrtFilename") = objRowDstOrd.Item("OrdPrtFilename").ToString.ToUpper
          If objRowDstOrd.Item("OrdAsmFilename").ToString <> objRowDstOrd.Item("OrdAsmFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("OrdAsmFilename") = objRowDstOrd.Item("OrdAsmFilename").ToString.ToUpper
          If objRowDstOrd.Item("OrdPrtMaterial").ToString <> objRowDstOrd.Item("OrdPrtMaterial").ToString.ToUpper Then _
            objRowDstOrd.Item("OrdPrtMaterial") = objRowDstOrd.Item("OrdPrtMaterial").ToString.ToUpper
        Next
        For Each objRowDstOrd In _objDsDst.Tables("NestPrg").Rows
          If objRowDstOrd.Item("PrgFilename").ToString <> objRowDstOrd.Item("PrgFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgFilename") = objRowDstOrd.Item("PrgFilename").ToString.ToUpper
          ' This block If does the same as the single-line form used for the other columns.
          If objRowDstOrd.Item("PrgPrtFilename").ToString <> objRowDstOrd.Item("PrgPrtFilename").ToString.ToUpper Then
            objRowDstOrd.Item("PrgPrtFilename") = objRowDstOrd.Item("PrgPrtFilename").ToString.ToUpper
          End If
          If objRowDstOrd.Item("PrgShtFilename").ToString <> objRowDstOrd.Item("PrgShtFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgShtFilename") = objRowDstOrd.Item("PrgShtFilename").ToString.ToUpper
        Next
        ' NestPrgPrt is cased last, like in the lower-case pass, with all four filename columns.
        For Each objRowDstOrd In _objDsDst.Tables("NestPrgPrt").Rows
          If objRowDstOrd.Item("PrgFilename").ToString <> objRowDstOrd.Item("PrgFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgFilename") = objRowDstOrd.Item("PrgFilename").ToString.ToUpper
          If objRowDstOrd.Item("PrgOrdFilename").ToString <> objRowDstOrd.Item("PrgOrdFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgOrdFilename") = objRowDstOrd.Item("PrgOrdFilename").ToString.ToUpper
          If objRowDstOrd.Item("PrgPrtFilename").ToString <> objRowDstOrd.Item("PrgPrtFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgPrtFilename") = objRowDstOrd.Item("PrgPrtFilename").ToString.ToUpper
          If objRowDstOrd.Item("PrgAsmFilename").ToString <> objRowDstOrd.Item("PrgAsmFilename").ToString.ToUpper Then _
            objRowDstOrd.Item("PrgAsmFilename") = objRowDstOrd.Item("PrgAsmFilename").ToString.ToUpper
        Next
      End If

      ' It receives the whole data set after casing, so it works on the final key values.
      ClsDataExchange.DataSetSetDbNullAndDateTimeAndDatatype(_objDsDst)
      ' The casing step and DataSetSetDbNullAndDateTimeAndDatatype leave rows Modified. They must
      ' be accepted again here, or the SetAdded calls below would fail.
      _objDsDst.AcceptChanges()


      '...All modified
      For Each dt As DataTable In _objDsDst.Tables
        ' Worked example: a data set with 3 Machine rows and 10 NcData rows ends with 13 rows
        ' marked Added. Empty tables, such as the nest tables for 1.0, add nothing.
        For Each dr As DataRow In dt.Rows
          ' SetAdded is only allowed on rows in the Unchanged state, which is why AcceptChanges
          ' runs just before. Marking every row in every table as Added makes a later update
          ' insert all of them into the target database instead of skipping them as unchanged.
          dr.SetAdded()
        Next
      Next

      ' Successfull end
      Return True
    Catch
      ' The exception is passed on unchanged to the caller.
      Throw
    Finally
      ' Finally runs after Return True, after Return False and after the rethrow alike. The
      ' Nothing check covers the returns before the connection existed. The State check skips a
      ' connection that the successful path has already closed.
      If dbcSrc IsNot Nothing AndAlso dbcSrc.State = ConnectionState.Open Then dbcSrc.Close()
    End Try
  End Function

End Class
