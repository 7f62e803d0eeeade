' Imports calculation orders from XML files into the NCDATA table of a CAM database and prepares
' job folders for them, running once when the form is shown and then closing the form. Run reads
' the configuration, opens the shared connection in _dbCnn, and walks each XML file. Each
' Kalkulation row becomes a header record through Kalkulation, each nested Position becomes its
' own record through Positionen, and PositionenCheck flags records the XML no longer lists. The
' ByRef change flags carry results back to Run, which copies the XML into the order's ERP folder
' when anything changed and then moves the XML to the backup folder. SQL column lists and their
' parameters are built from the same name dictionaries through GetSqlFromDic.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Data.Common

Public Class frmMain

  ''' <summary>
  ''' Selects which SQL fragment GetSqlFromDic builds from a dictionary's keys: a column list, a
  ''' placeholder list, or SET assignments.
  ''' </summary>
  Private Enum enumSqlStrType
    sstSelect = 0
    sstInsert = 1
    sstUpdate = 2
  End Enum

  ''' <summary>
  ''' Set from config; when True and the log holds text, Run's Finally shows the log dialog before
  ''' the form closes.
  ''' </summary>
  Private _LogShow As Boolean = False
  ''' <summary>
  ''' Folder scanned for order XML files and for the CAD files PositionCad moves; an empty value
  ''' after placeholder replacement stops Run.
  ''' </summary>
  Private _DirXml As String = ""
  ''' <summary>
  ''' Each fully processed XML file is moved here; Run creates the folder if it is missing.
  ''' </summary>
  Private _DirBak As String = ""
  Private _CamProviderName As String = ""
  Private _CamCnnStr As String = ""
  ''' <summary>
  ''' MACHINE value written into each new NCDATA row and used to look up the job root folder in the
  ''' MACHINE table.
  ''' </summary>
  Private _CamMachine As String = ""
  Private _CamAuthor As String = ""
  ''' <summary>
  ''' Third part of a header record's FILENAME and its PARTNUMBER, so header names end in _00000
  ''' while position names end in their PosNr.
  ''' </summary>
  Private _CamPartnumber As String = "00000"
  ''' <summary>
  ''' Semicolon-separated folders that CreateSubDirs makes inside a new job folder; an entry with a
  ''' backslash gives nested folders.
  ''' </summary>
  Private _CamJobSubDirs As String = ""
  Private _CamJobSubDirErp As String = ""
  Private _CamJobSubDirCad As String = ""
  ''' <summary>
  ''' Semicolon-separated extensions PositionCad looks for; an empty string turns CAD moving off.
  ''' </summary>
  Private _ErpCadExts As String = ""
  Private _dbPf As DbProviderFactory = Nothing
  ''' <summary>
  ''' Shared by every database method; opened in Run before the file loop and closed in Run's
  ''' Finally.
  ''' </summary>
  Private _dbCnn As DbConnection = Nothing

  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      ' Each run gets its own log file in the temp folder, named from the assembly name and a
      ' timestamp to the second; AutoFlush writes every entry at once so the file is complete even
      ' if the process ends early.
      My.Application.Log.DefaultFileLogWriter.BaseFileName = Path.Combine(Path.GetTempPath, My.Application.Info.AssemblyName & "_" & Now.ToString("yyyyMMddHHmmss"))
      My.Application.Log.DefaultFileLogWriter.AutoFlush = True

      Me.Icon = My.Resources.CamLornetixIface
      Me.Text = GetString(Me.Name & "_Text")

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub
  Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Try
      ' Run works synchronously on the UI thread, so the form is painted first; otherwise it could
      ' stay blank until the import finishes.
      Me.Refresh()

      Run()

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub



  ''' <summary>
  ''' Steps by one and wraps back to Minimum once Maximum is reached, so extra calls never set an
  ''' out-of-range value.
  ''' </summary>
  Private Sub ProgressBar1NextValue()
    With ProgressBar1
      If .Value < .Maximum Then
        .Value += 1
      Else
        .Value = .Minimum
      End If
      .Refresh()
    End With
  End Sub
  Private Sub ProgressBar2NextValue()
    With ProgressBar2
      If .Value < .Maximum Then
        .Value += 1
      Else
        .Value = .Minimum
      End If
      .Refresh()
    End With
  End Sub

  Private Sub StatusText(strText As String)
    ToolStripStatusLabel1.Text = strText
  End Sub
  ''' <summary>
  ''' Performs the whole import in one pass; an early Return or an exception still goes through
  ''' Finally, which closes the connection, may show the log and closes the form.
  ''' </summary>
  Private Sub Run()
    Try
      Cursor = Cursors.WaitCursor

      StatusText(GetString("msg_start"))

      Dim ht As myHashtable = ReadXmlCfgToHashTable()

      ' Each setting falls back to the given default when the config has no such element; the
      ' config values are strings, so CBool and CStr convert them.
      _LogShow = CBool(ht.GetItem("LogShow", False))
      _DirXml = CStr(ht.GetItem("DirXml", "C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Xml"))
      _DirBak = CStr(ht.GetItem("DirBak", "C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Bak"))


      _CamProviderName = CStr(ht.GetItem("CamProviderName", "System.Data.OleDb"))
      ' The provider found here only matters for the default connection string used when CamCnnStr
      ' is absent from the config.
      Dim strProvider As String = BrariTro.clsAccdb.FindOleDbProvider()
      _CamCnnStr = CStr(ht.GetItem("CamCnnStr", "Provider=" & strProvider & ";Data Source=C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Lornetix50.mdb"))
      _CamMachine = CStr(ht.GetItem("CamMachine", "AUFTRAG"))
      _CamAuthor = CStr(ht.GetItem("CamAuthor", "ERP"))

      _CamJobSubDirs = CStr(ht.GetItem("CamJobSubDirs", "_Freigabedaten;" &
                                                        "Dokumente;" &
                                                        "Kunden_CAD_Zeichnungen;" &
                                                        "LORNETIX_CAD;" &
                                                        "LORNETIX_CAD_fuer_CAM;" &
                                                        "LORNETIX_CAM\Drehprogramme;" &
                                                        "LORNETIX_CAM\Fraesprogramme;" &
                                                        "LORNETIX_CAM\Schleifprogramme;" &
                                                        "LORNETIX_CAM\Laserprogramme;" &
                                                        "LORNETIX_CAM\Messprogramme;" &
                                                        "Messprotokolle"))


      _CamJobSubDirErp = CStr(ht.GetItem("CamJobSubDirErp", "Erp"))
      _CamJobSubDirCad = CStr(ht.GetItem("CamJobSubDirCad", "Kunden_CAD_Zeichnungen"))
      _ErpCadExts = CStr(ht.GetItem("ErpCadExts", "step;stl;dxf;jpg"))

      ' Placeholders are resolved before the emptiness checks below, so a value that resolves to
      ' empty also stops the run.
      _DirXml = EvteVik.EvteVik.PathReplacePlaceholder(_DirXml)
      _DirBak = EvteVik.EvteVik.PathReplacePlaceholder(_DirBak)
      _CamCnnStr = EvteVik.EvteVik.PathReplacePlaceholder(_CamCnnStr)

      If _DirXml.Length = 0 Then
        LogWriteEntry(GetString("msg_XmlIsMissing", _DirXml), TraceEventType.Information, GetMethod(), "")
        Return
      End If
      If _DirBak.Length = 0 Then
        LogWriteEntry(GetString("msg_BakIsMissing", _DirBak), TraceEventType.Information, GetMethod(), "")
        Return
      End If

      If Not Directory.Exists(_DirBak) Then
        Directory.CreateDirectory(_DirBak)
      End If


      '-------------------------------------------------- 
      StatusText(GetString("msg_GetFiles", _DirXml))

      ' Only the top folder is scanned, so files in subfolders of _DirXml are not picked up.
      Dim aryXmlFiles() As String = Directory.GetFiles(_DirXml, "*.xml", SearchOption.TopDirectoryOnly)

      With ProgressBar1
        .Minimum = 0
        ' One step per file plus one for the step after the loop, so the bar ends full. Example: 3
        ' files give Maximum 4, and four calls take Value from 0 to 4.
        .Maximum = aryXmlFiles.Length + 1
        .Value = 0
      End With

      With ProgressBar2
        .Minimum = 0
        .Maximum = 1
        .Value = 0
      End With

      System.Data.OleDb.Sqlite.AccessFactory.Register()
      ' GetFactory resolves the provider name among registered factories and throws when none
      ' matches; that lands in the outer Catch and no file is processed, which is why registration
      ' comes first.
      _dbPf = DbProviderFactories.GetFactory(_CamProviderName)
      _dbCnn = _dbPf.CreateConnection
      _dbCnn.ConnectionString = _CamCnnStr
      _dbCnn.Open()

      Dim cmd As DbCommand = Nothing

      Dim bolHasChanges As Boolean = False
      Dim bolHasChanges1 As Boolean = False
      Dim bolHasChanges3 As Boolean = False

      Dim strDirJob As String = ""
      Dim strCamFilename1 As String = ""
      Dim strCamFilename3 As String = ""
      ' Maps NCDATA column (key) to Kalkulation XML column (value) for header records; each key
      ' serves as both column name and parameter name, e.g. ORDERNUMBER with @ORDERNUMBER.
      Dim dic1 As New Dictionary(Of String, String) 'Table NCDATA
      dic1.Add("ORDERNUMBER", "AuftragsNr")
      dic1.Add("ADRESSTEXT", "Kunde")
      dic1.Add("NAME", "Benennung")
      dic1.Add("DRAWINGNUMBER", "ZeichnungsNr")
      dic1.Add("PROJECTNAME", "KalkTyp")
      dic1.Add("PROJECTNUMBER", "KalkNr")
      dic1.Add("TEXT01", "AngebotNr")
      dic1.Add("TEXT02", "ExtBestellNr")
      dic1.Add("TEXT03", "ZeichnungsIndex")
      dic1.Add("TEXT04", "ZeichnungsNrBereinigt")
      dic1.Add("ELECPOSITION", "Projektleiter1")
      dic1.Add("ELECDEPTH", "Projektleiter2")
      dic1.Add("LONG02", "MengeGrobkalk") '2014-10-07 xml <MngIst>
      dic1.Add("LONG03", "MengeFeinkalk") '2014-10-07 xml <MngFeinkalk>


      ' Header fields copied into each position record; LONG02 and LONG03 from dic1 are left out,
      ' so position records never receive the header quantities.
      Dim dic1pos As New Dictionary(Of String, String) 'Table NCDATA fuer positionen
      dic1pos.Add("ORDERNUMBER", "AuftragsNr")
      dic1pos.Add("ADRESSTEXT", "Kunde")
      dic1pos.Add("NAME", "Benennung") '2014-10-20 muss auch bei den Positionen drin stehen
      dic1pos.Add("DRAWINGNUMBER", "ZeichnungsNr")
      dic1pos.Add("PROJECTNAME", "KalkTyp")
      dic1pos.Add("PROJECTNUMBER", "KalkNr")

      dic1pos.Add("TEXT01", "AngebotNr")
      dic1pos.Add("TEXT02", "ExtBestellNr")
      dic1pos.Add("TEXT03", "ZeichnungsIndex")
      dic1pos.Add("TEXT04", "ZeichnungsNrBereinigt")
      dic1pos.Add("ELECPOSITION", "Projektleiter1")
      dic1pos.Add("ELECDEPTH", "Projektleiter2")

      ' Position-specific NCDATA columns filled from each Position XML row; PARTNUMBER takes the
      ' position number, which also ends the record's FILENAME.
      Dim dic3 As New Dictionary(Of String, String) 'Table NCDATA3
      dic3.Add("PARTNUMBER", "PosNr")
      dic3.Add("TEXT06", "Benennung")
      dic3.Add("TEXT05", "ZeichnungsNr")
      dic3.Add("TEXT07", "ZeichnungsIndex") '2014-10-20 auch bei Positionen
      dic3.Add("TEXT08", "ZeichnungsNrBereinigt") '2014-10-20 auch bei Positionen
      dic3.Add("LONG01", "Menge") '2014-09-30

      ' Looks up the job root folder for _CamMachine; no row or a null value gives an empty
      ' string, and the run stops before any XML file is read.
      cmd = _dbCnn.CreateCommand
      cmd.CommandText = "SELECT PEPSDIRECTORY FROM MACHINE WHERE MACHINE=@MACHINE"
      cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@MACHINE", DbType.String, _CamMachine))
      clsDbPf.CommandFix(cmd)
      Dim strDirMachine As String = CStr(clsDbPf.NZ(cmd.ExecuteScalar(), ""))
      If strDirMachine Is Nothing OrElse strDirMachine.Length = 0 Then
        LogWriteEntry(GetString("msg_DirJobIsMissing", _CamMachine), TraceEventType.Information, GetMethod(), "")
        Return
      End If
      strDirMachine = EvteVik.EvteVik.PathReplacePlaceholder(strDirMachine)

      Dim intNrMax As Integer = aryXmlFiles.Count
      Dim intNr As Integer = 0

      For Each strFile As String In aryXmlFiles
        ProgressBar1NextValue()
        intNr += 1
        StatusText(GetString("msg_loop", intNr, intNrMax, strFile))

        ' Errors are caught per file: a failing file is logged and, since FileMove is not reached,
        ' stays in _DirXml for the next run while the remaining files still go through.
        Try

          Dim ds As New DataSet
          ' The nested Kalkulation, Positionen and Position elements become tables linked by the
          ' relations used below with GetChildRows.
          ds.ReadXml(strFile)

          For Each drKalkulation As DataRow In ds.Tables("Kalkulation").Rows
            ' Flags are reset for every Kalkulation row, so the XML copy below is triggered by
            ' changes to this order alone.
            bolHasChanges = False
            bolHasChanges1 = False
            bolHasChanges3 = False
            ' Example: KalkNr 14-00200 and KalkTyp A give the header FILENAME 14-00200_A_00000.
            strCamFilename1 = String.Format("{0}_{1}_{2}", drKalkulation.Item("KalkNr"), drKalkulation.Item("KalkTyp"), _CamPartnumber)

            'from table <Kalkulation>
            '---KalkNr = 14-00200
            '---Benennung = I220
            Kalkulation(strCamFilename1, bolHasChanges, bolHasChanges1, strDirMachine, drKalkulation, dic1)

            ' Collects every FILENAME this order should have, header first; PositionenCheck
            ' compares the database against it.
            Dim lstCamFilenamePos As New List(Of String)
            lstCamFilenamePos.Add(strCamFilename1)

            'from table <Positionen>
            '---PosNr = 20
            '---Benennung = Pl88-i220x14 Ti64+Ti64ELI VS-ST17-4 VAKrO
            '---TS42100-0000F050-1-----+00-00+ MAT AL 2024 T351 L=113mm-----+Q-----+00+ 

            '2014-08-27 filename = kalknr_kaltyp_partnummer
            Dim sdr As DataRow() = drKalkulation.GetChildRows("Kalkulation_Positionen")
            For Each drPositionen1 As DataRow In sdr
              For Each drPosition3 As DataRow In drPositionen1.GetChildRows("Positionen_Position")
                ' Example: KalkNr 14-00200, KalkTyp A and PosNr 20 give 14-00200_A_20, and that
                ' record's job folder has the same name.
                strCamFilename3 = String.Format("{0}_{1}_{2}", drKalkulation.Item("KalkNr"), drKalkulation.Item("KalkTyp"), drPosition3.Item("PosNr"))
                lstCamFilenamePos.Add(strCamFilename3)

                Positionen(strCamFilename3, bolHasChanges, bolHasChanges3, strDirMachine, drKalkulation, drPosition3, dic1pos, dic3)
              Next
            Next

            'wegen <Position><Kennung>Disposition</Kennung></Position>

            Dim KalkNr As String = CStr(drKalkulation.Item("KalkNr"))
            Dim KalkTyp As String = CStr(drKalkulation.Item("KalkTyp"))
            ' Can set bolHasChanges on its own, so an order whose positions only dropped out still
            ' has its XML copied.
            PositionenCheck(KalkNr, KalkTyp, bolHasChanges, lstCamFilenamePos)

            ' When anything changed for this order, the XML is copied, not moved, into the header
            ' job folder's ERP subfolder, e.g. machine root\14-00200_A_00000\Erp\file.xml; a copy
            ' failure is logged without stopping the file.
            If bolHasChanges Then
              Try
                'copy xml auftrag to job dir
                strDirJob = Path.Combine(strDirMachine, strCamFilename1)
                If _CamJobSubDirErp.Length > 0 Then
                  strDirJob = Path.Combine(strDirJob, _CamJobSubDirErp)
                End If
                If Not Directory.Exists(strDirJob) Then
                  Directory.CreateDirectory(strDirJob)
                End If
                strDirJob = Path.Combine(strDirJob, Path.GetFileName(strFile))
                FileCopy(strFile, strDirJob)
              Catch ex As Exception
                LogWriteException(ex, TraceEventType.Error, GetMethod(), "FileCopy: '" & strFile & "'")
              End Try
            End If

          Next
          ' Reached once all Kalkulation rows succeed; FileMove renames the target if the backup
          ' folder already holds a file of that name.
          strDirJob = Path.Combine(_DirBak, Path.GetFileName(strFile))
          FileMove(strFile, strDirJob)
        Catch ex As Exception
          LogWriteException(ex, TraceEventType.Error, GetMethod(), "XML: '" & strFile & "'")
        End Try
      Next strFile

      '-------------------------------------------------- 

      ProgressBar1NextValue()

      StatusText(GetString("msg_ready"))

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    Finally
      If _dbCnn IsNot Nothing Then
        _dbCnn.Close()
      End If
      ' The dialog is shown before the cursor is reset and the form closes, so the user can read
      ' what this run logged.
      If _LogShow AndAlso Log.Length > 0 Then
        Dim fm As New dlgLog
        fm.ShowDialog(Me)
      End If
      Cursor = Cursors.Default
      ' Closing the main form ends the application after this single pass.
      Me.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Inserts or updates the header record whose FILENAME is camFilename and reports through the
  ''' ByRef flags whether anything was written. dirJob is the machine root folder; a new record also
  ''' gets its folder tree there through CreateSubDirs. Errors are logged and rethrown so Run
  ''' abandons the current XML file.
  ''' </summary>
  Private Sub Kalkulation(camFilename As String, ByRef bolHasChanges As Boolean, ByRef bolHasChanges1 As Boolean, dirJob As String, ByRef dr1 As DataRow, ByRef dic1 As Dictionary(Of String, String))
    Try
      Dim cmd As DbCommand = Nothing

      cmd = _dbCnn.CreateCommand
      cmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
      cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
      clsDbPf.CommandFix(cmd)

      ' The row count decides between insert and compare-then-update; NZ turns a null result into
      ' 0.
      If CInt(clsDbPf.NZ(cmd.ExecuteScalar(), 0)) = 0 Then
        cmd = _dbCnn.CreateCommand
        cmd.CommandText = "INSERT INTO NCDATA (FILENAME, PROGRAMNUMBER, MACHINE, DATATYPE, AUTHOR, CREATEDATE, " &
                                              GetSqlFromDic(dic1, enumSqlStrType.sstSelect) & ", " &
                                              "ELECID, NESTMODE, PARTNUMBER" &
                          ") VALUES (@FILENAME, @PROGRAMNUMBER, @MACHINE, @DATATYPE, @AUTHOR, @CREATEDATE, " &
                                     GetSqlFromDic(dic1, enumSqlStrType.sstInsert) & ", " &
                                     "@ELECID, @NESTMODE, @PARTNUMBER" &
                          ")"

        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROGRAMNUMBER", DbType.String, camFilename))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@MACHINE", DbType.String, _CamMachine))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@DATATYPE", DbType.Int32, 0))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@AUTHOR", DbType.String, _CamAuthor))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@CREATEDATE", DbType.DateTime, clsDbPf.GetDateTime(Now)))
        ' Missing or empty XML values become NULL, so these columns never receive empty strings.
        ' Parameters are added by enumerating dic1 again, the same order GetSqlFromDic used for
        ' the column and placeholder lists.
        For Each kvp In dic1
          If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString.Length > 0 Then
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr1.Item(kvp.Value)))
          Else
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
          End If
        Next
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@ELECID", DbType.String, DBNull.Value))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@NESTMODE", DbType.String, DBNull.Value))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PARTNUMBER", DbType.String, _CamPartnumber))
        clsDbPf.CommandFix(cmd)
        cmd.ExecuteNonQuery()
        bolHasChanges = True
        bolHasChanges1 = True

        ' Subfolders are created on first insert only; an existing record does not get missing
        ' folders recreated.
        CreateSubDirs(camFilename, dirJob, _CamJobSubDirs)

      Else
        '---check if some fields needs to be changed
        cmd = _dbCnn.CreateCommand
        cmd.CommandText = "SELECT " &
                                GetSqlFromDic(dic1, enumSqlStrType.sstSelect) &
                          " FROM NCDATA WHERE FILENAME=@FILENAME"
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
        clsDbPf.CommandFix(cmd)
        Dim dtdb As New DataTable
        ' The count above was nonzero, so Rows(0) exists; when several rows share the FILENAME,
        ' the first is compared.
        dtdb.Load(cmd.ExecuteReader)

        For Each kvp In dic1
          ' Values are compared as strings after nulls become empty strings, so a database NULL
          ' and an empty XML value count as equal; columns absent from the XML are skipped.
          ' Example: if Kunde differs, the loop stops at ADRESSTEXT and the whole row is
          ' rewritten.
          If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString <> clsDbPf.NZ(dtdb.Rows(0)(kvp.Key), "").ToString Then
            bolHasChanges = True
            bolHasChanges1 = True
            Exit For
          End If
        Next kvp

        If bolHasChanges1 Then
          cmd = _dbCnn.CreateCommand
          ' Rewrites every dic1 column, not just the changed one; a column absent from the XML is
          ' set to NULL here.
          cmd.CommandText = "UPDATE NCDATA SET " &
                                GetSqlFromDic(dic1, enumSqlStrType.sstUpdate) &
                            " WHERE FILENAME=@FILENAME"
          For Each kvp In dic1
            If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString.Length > 0 Then
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr1.Item(kvp.Value)))
            Else
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
            End If
          Next
          cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
          clsDbPf.CommandFix(cmd)
          cmd.ExecuteNonQuery()
        End If

      End If

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "Filename: '" & camFilename & "'")
      Throw
    End Try
  End Sub
  ''' <summary>
  ''' Same insert-or-update logic as Kalkulation for one position record, which combines header
  ''' fields from dic1 with position fields from dic3. Errors are logged and rethrown so Run
  ''' abandons the current XML file.
  ''' </summary>
  Private Sub Positionen(camFilename As String, ByRef bolHasChanges As Boolean, ByRef bolHasChanges3 As Boolean, dirJob As String, ByRef dr1 As DataRow, ByRef dr3 As DataRow, ByRef dic1 As Dictionary(Of String, String), ByRef dic3 As Dictionary(Of String, String))
    Try
      Dim cmd As DbCommand = Nothing

      cmd = _dbCnn.CreateCommand
      cmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
      cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
      clsDbPf.CommandFix(cmd)

      If CInt(clsDbPf.NZ(cmd.ExecuteScalar(), 0)) = 0 Then
        cmd = _dbCnn.CreateCommand
        ' Unlike the header insert, PARTNUMBER here comes from dic3, i.e. the PosNr, not
        ' _CamPartnumber.
        cmd.CommandText = "INSERT INTO NCDATA (FILENAME, PROGRAMNUMBER, MACHINE, DATATYPE, AUTHOR, CREATEDATE," &
                                              GetSqlFromDic(dic1, enumSqlStrType.sstSelect) & ", " &
                                              GetSqlFromDic(dic3, enumSqlStrType.sstSelect) & ", " &
                                              "ELECID, NESTMODE" &
                          ") VALUES (@FILENAME, @PROGRAMNUMBER, @MACHINE, @DATATYPE, @AUTHOR, @CREATEDATE," &
                                     GetSqlFromDic(dic1, enumSqlStrType.sstInsert) & ", " &
                                     GetSqlFromDic(dic3, enumSqlStrType.sstInsert) & ", " &
                                     "@ELECID, @NESTMODE" &
                          ")"

        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROGRAMNUMBER", DbType.String, camFilename))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@MACHINE", DbType.String, _CamMachine))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@DATATYPE", DbType.Int32, 0))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@AUTHOR", DbType.String, _CamAuthor))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@CREATEDATE", DbType.DateTime, clsDbPf.GetDateTime(Now)))
        For Each kvp In dic1
          If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString.Length > 0 Then
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr1.Item(kvp.Value)))
          Else
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
          End If
        Next
        For Each kvp In dic3
          If dr3.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr3.Item(kvp.Value), "").ToString.Length > 0 Then
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr3.Item(kvp.Value)))
          Else
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
          End If
        Next
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@ELECID", DbType.String, DBNull.Value))
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@NESTMODE", DbType.String, DBNull.Value))
        clsDbPf.CommandFix(cmd)
        cmd.ExecuteNonQuery()
        bolHasChanges = True
        bolHasChanges3 = True

        CreateSubDirs(camFilename, dirJob, _CamJobSubDirs)

      Else
        '---check if some fields needs to be changed
        cmd = _dbCnn.CreateCommand
        cmd.CommandText = "SELECT " &
                                GetSqlFromDic(dic1, enumSqlStrType.sstSelect) & ", " &
                                GetSqlFromDic(dic3, enumSqlStrType.sstSelect) &
                          " FROM NCDATA WHERE FILENAME=@FILENAME"
        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
        clsDbPf.CommandFix(cmd)
        Dim dtdb As New DataTable
        dtdb.Load(cmd.ExecuteReader)

        For Each kvp In dic1
          If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString <> clsDbPf.NZ(dtdb.Rows(0)(kvp.Key), "").ToString Then
            bolHasChanges = True
            bolHasChanges3 = True
            Exit For
          End If
        Next kvp

        ' Position fields are checked when no header field differed, since one difference is
        ' enough to rewrite the row.
        If Not bolHasChanges3 Then
          For Each kvp In dic3
            If dr3.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr3.Item(kvp.Value), "").ToString <> clsDbPf.NZ(dtdb.Rows(0)(kvp.Key), "").ToString Then
              bolHasChanges = True
              bolHasChanges3 = True
              Exit For
            End If
          Next kvp
        End If

        If bolHasChanges3 Then
          cmd = _dbCnn.CreateCommand
          cmd.CommandText = "UPDATE NCDATA SET " &
                                GetSqlFromDic(dic1, enumSqlStrType.sstUpdate) & ", " &
                                GetSqlFromDic(dic3, enumSqlStrType.sstUpdate) &
                            " WHERE FILENAME=@FILENAME"
          For Each kvp In dic1
            If dr1.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr1.Item(kvp.Value), "").ToString.Length > 0 Then
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr1.Item(kvp.Value)))
            Else
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
            End If
          Next
          For Each kvp In dic3
            If dr3.Table.Columns.Contains(kvp.Value) AndAlso clsDbPf.NZ(dr3.Item(kvp.Value), "").ToString.Length > 0 Then
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, dr3.Item(kvp.Value)))
            Else
              cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@" & kvp.Key, DBNull.Value))
            End If
          Next
          cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, camFilename))
          clsDbPf.CommandFix(cmd)
          cmd.ExecuteNonQuery()
        End If

      End If

      ' Runs for each position whether or not the record changed, moving any CAD files that sit
      ' beside the XML into the position's own job folder.
      PositionCad(dirJob, camFilename)

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "Filename: '" & camFilename & "'")
      Throw
    End Try
  End Sub
  ''' <summary>
  ''' Marks in INTEGER05 which NCDATA records of an order still appear in the XML: 0 for listed
  ''' FILENAMEs, 1 for every other record with the same KalkNr and KalkTyp. A row is written when
  ''' its flag differs, and any write sets bolHasChanges. Example: the database holds _00000, _10
  ''' and _20 but the XML lists position 10, so _20 gets 1 and the other two get 0 if not already.
  ''' </summary>
  Private Sub PositionenCheck(strKalkNr As String, strKalkTyp As String, ByRef bolHasChanges As Boolean, ByRef lstCamFilenamePos As List(Of String))
    Try
      Dim cmd As DbCommand = Nothing

      'get all CamFileENames from Auftrag and check with list

      cmd = _dbCnn.CreateCommand
      cmd.CommandText = "SELECT FILENAME, INTEGER05 FROM NCDATA WHERE PROJECTNUMBER=@PROJECTNUMBER AND PROJECTNAME=@PROJECTNAME"
      cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROJECTNUMBER", DbType.String, strKalkNr))
      cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROJECTNAME", DbType.String, strKalkTyp))
      clsDbPf.CommandFix(cmd)
      Dim dt As New DataTable
      dt.Load(cmd.ExecuteReader)

      For Each dr1 As DataRow In dt.Rows
        Dim strFilename As String = CStr(clsDbPf.NZ(dr1("FILENAME"), ""))
        ' A NULL flag reads as -1, which matches neither 0 nor 1, so such a row is written on its
        ' first check.
        Dim intDisposition As Integer = CInt(clsDbPf.NZ(dr1("INTEGER05"), -1))

        ' List.Contains compares case-sensitively, so a FILENAME differing only in case from the
        ' XML-built name counts as absent.
        If lstCamFilenamePos.Contains(strFilename) Then
          '---CamFilename exists  check if disposition is null
          If intDisposition <> 0 Then
            'reset field disposition to false
            cmd = _dbCnn.CreateCommand
            cmd.CommandText = "UPDATE NCDATA SET INTEGER05=@INTEGER05 WHERE FILENAME=@FILENAME"
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@INTEGER05", DbType.Int16, 0))
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, strFilename))
            clsDbPf.CommandFix(cmd)
            cmd.ExecuteNonQuery()
            bolHasChanges = True
          End If

        Else
          '---CamFilename should not exists/is disposition then set to true
          If intDisposition <> 1 Then
            cmd = _dbCnn.CreateCommand
            cmd.CommandText = "UPDATE NCDATA SET INTEGER05=@INTEGER05 WHERE FILENAME=@FILENAME"
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@INTEGER05", DbType.Int16, 1))
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", DbType.String, strFilename))
            clsDbPf.CommandFix(cmd)
            cmd.ExecuteNonQuery()
            bolHasChanges = True
          End If
        End If
      Next

    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "KalkNr: '" & strKalkNr & "' AND KalkTyp: '" & strKalkTyp & "'")
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Moves CAD files that arrived beside the XML into dirJob\camFilename, plus _CamJobSubDirCad
  ''' when set, creating that folder if missing. Example: 14-00200_A_20 with extensions step;stl
  ''' moves 14-00200_A_20.step and 14-00200_A_20.stl from _DirXml. Errors are logged but not
  ''' rethrown, so a failed move does not abort the position.
  ''' </summary>
  Private Sub PositionCad(dirJob As String, camFilename As String)
    Try
      '2015-02-25 kopieren der daten nach cad
      If _ErpCadExts.Length = 0 Then
        Return
      End If

      Dim dirCad As String = Path.Combine(dirJob, camFilename)
      If _CamJobSubDirCad.Length > 0 Then
        dirCad = Path.Combine(dirCad, _CamJobSubDirCad)
      End If
      If Not Directory.Exists(dirCad) Then
        Directory.CreateDirectory(dirCad)
      End If

      For Each strExt As String In _ErpCadExts.Split(CChar(";"))
        ' The pattern has no wildcard, so it matches that exact name; a file that isn't there
        ' yields no results.
        For Each strFileSrc As String In Directory.GetFiles(_DirXml, camFilename & "." & strExt)
          Dim strFileDst As String = Path.Combine(dirCad, Path.GetFileName(strFileSrc))
          FileMove(strFileSrc, strFileDst)
        Next
      Next
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), camFilename)
    End Try
  End Sub

  ''' <summary>
  ''' An existing destination gets an underscore plus a timestamp to the millisecond before its
  ''' extension, e.g. order.xml becomes order_ followed by 17 digits and .xml. A second collision in
  ''' the same millisecond makes File.Move throw.
  ''' </summary>
  Private Sub FileMove(srcFile As String, dstFile As String)
    If File.Exists(dstFile) Then
      dstFile = Path.Combine(Path.GetDirectoryName(dstFile), Path.GetFileNameWithoutExtension(dstFile) & Now.ToString("_yyyyMMddHHmmssfff") & Path.GetExtension(dstFile))
    End If
    File.Move(srcFile, dstFile)
  End Sub

  ''' <summary>
  ''' Uses the same renaming rule as FileMove and passes False for overwrite, so an existing file is
  ''' never replaced.
  ''' </summary>
  Private Sub FileCopy(srcFile As String, dstFile As String)
    If File.Exists(dstFile) Then
      dstFile = Path.Combine(Path.GetDirectoryName(dstFile), Path.GetFileNameWithoutExtension(dstFile) & Now.ToString("_yyyyMMddHHmmssfff") & Path.GetExtension(dstFile))
    End If
    File.Copy(srcFile, dstFile, False)
  End Sub

  Private Function GetSqlFromDic(ByRef dic As Dictionary(Of String, String), sqlStrType As enumSqlStrType) As String
    Dim lst As New List(Of String)
    For Each kvp As KeyValuePair(Of String, String) In dic
      Select Case sqlStrType
        Case enumSqlStrType.sstSelect
          lst.Add(kvp.Key)

        Case enumSqlStrType.sstInsert
          lst.Add(String.Format("@{0}", kvp.Key))

        Case enumSqlStrType.sstUpdate
          lst.Add(String.Format("{0}=@{0}", kvp.Key))

      End Select
    Next
    ' An empty dictionary gives an empty string.
    Return Join(lst.ToArray, ", ")
  End Function

  ''' <summary>
  ''' Creates dir\fileName and each entry of the semicolon list inside it; entries are trimmed and
  ''' empty ones skipped, so a trailing semicolon is harmless. Failures are logged and swallowed, so
  ''' the caller's database insert still counts as done.
  ''' </summary>
  Private Sub CreateSubDirs(fileName As String, dir As String, dirSubs As String)
    Try
      dir = Path.Combine(dir, fileName)
      If Not Directory.Exists(dir) Then
        Directory.CreateDirectory(dir)
      End If

      For Each s In dirSubs.Split(CChar(";"))
        s = s.Trim
        If s.Length > 0 Then
          ' An entry such as LORNETIX_CAM\Drehprogramme is nested, and CreateDirectory also
          ' creates the missing parent folders.
          s = Path.Combine(dir, s)
          If Not Directory.Exists(s) Then
            Directory.CreateDirectory(s)
          End If
        End If
      Next
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "DIR: '" & dir & "\" & fileName & "\" & dirSubs & "'")
    End Try
  End Sub

  ''' <summary>
  ''' Reads a flat XML config into a case-insensitive table of element name to text. Any failure,
  ''' including a missing file, propagates to Run's Catch and ends the run before any file is
  ''' processed.
  ''' </summary>
  Private Function ReadXmlCfgToHashTable() As myHashtable
    Try
      Dim strXmlCfg As String = ""
      ' When the program runs from inside the common documents app folder, the config beside the
      ' executable is used; otherwise the one in that common folder.
      If My.Application.Info.DirectoryPath.StartsWith(EvteVik.EvteVik.ComDocsAppDir(), StringComparison.CurrentCultureIgnoreCase) Then
        strXmlCfg = Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & "_config.xml")
      Else
        strXmlCfg = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), My.Application.Info.AssemblyName & "_config.xml")
      End If

      Dim ht As New myHashtable(StringComparer.OrdinalIgnoreCase)

      Using xtr As New Xml.XmlTextReader(strXmlCfg)
        ' With no resolver, external DTDs and entities referenced by the config are not fetched.
        xtr.XmlResolver = Nothing
        Dim strName As String = ""
        Dim strValue As String = ""

        ' Element remembers the name, Text the value, and EndElement stores the pair. Example: for
        ' a root holding LogShow with text True, closing LogShow stores True; closing the root
        ' finds strName still LogShow, already present, so nothing is added.
        Do While xtr.Read()
          Select Case xtr.NodeType
            Case Xml.XmlNodeType.Element
              strName = xtr.Name
              strValue = ""
            Case Xml.XmlNodeType.Text
              strValue = xtr.Value
            Case Xml.XmlNodeType.EndElement
              ' The first occurrence of a name wins. A self-closing element produces no EndElement
              ' node, so it is never stored and the caller's default applies.
              If Not ht.ContainsKey(strName) Then
                ht.Add(strName, strValue)
              End If
          End Select
        Loop
        Return ht
      End Using

    Catch ex As Exception
      Throw ex
    End Try
  End Function
End Class
