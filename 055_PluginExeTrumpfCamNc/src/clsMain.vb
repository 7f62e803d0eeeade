' Runs as a command-line plugin that either shows a settings dialog or moves one job's NC status
' along a fixed path. The job's current status is read from the Integer01 column of the Extra
' table for the given /Filename. Main loads the settings objects, sets the culture through
' InitCulture and parses the arguments. It stops with a message listing every missing or empty
' required argument. With /Cmd 0 it copies the matching files found by GetNcFiles into /Exp and
' moves an NcCreate job to NcInProduction; /Cmd 13 books the job as SapBooked; any other command
' closes a MANUELL job that is NcInProduction. Each status change is written twice: SetNcStatus
' appends a row to Status on the status connection and SetNcDataInteger01 updates Extra on the
' data connection, each in its own transaction.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports MelneNor
Imports BrariTro
Imports EvteVik
Imports MelneNorResources
Imports SettingsIface



Public Class clsMain
  ''' <summary>
  ''' Window handle taken from /hwnd and used as the owner of the settings dialog; it stays
  ''' IntPtr.Zero when the argument is absent.
  ''' </summary>
  Private Shared _Hwnd As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Raw argument text of the process as returned by Command(), before it is split into name/value
  ''' pairs.
  ''' </summary>
  Private Shared _Command As String = ""
  ''' <summary>
  ''' Value of the "cmd" argument; only the text "settings" (any case) is checked against it, the
  ''' numeric command is read separately into iCmd.
  ''' </summary>
  Private Shared _Cmd As String = ""
  ''' <summary>
  ''' Connection holder for the data database that contains the Extra and Electrode tables, built
  ''' from the StACam setting DcCnn.
  ''' </summary>
  Private Shared _dbDc As BrariTro.BrariTroCls = Nothing
  ''' <summary>
  ''' Connection holder for the database with the Status history table, built from the StA setting
  ''' DcCnnStatus, which can differ from the data database.
  ''' </summary>
  Private Shared _dbDcStatus As BrariTro.BrariTroCls = Nothing
  ''' <summary>
  ''' Starts as "049" but Main overwrites it from the PepsCountry setting, whose own fallback is
  ''' "044".
  ''' </summary>
  Private Shared _Country As String = "049"

  ''' <summary>
  ''' Stored as an integer under ApplicationNumberDecimalSeparator; ndsDefault (0) keeps the
  ''' separators of the chosen language.
  ''' </summary>
  Private Enum enumNumberDecimalSeparator As Integer
    ndsDefault
    ndsDot
    ndsComma
  End Enum

  ''' <summary>
  ''' The ordinals are stored as integers in Extra.Integer01 and Status.Status, and Main compares
  ''' the stored numbers with these members (and /Cmd 13 books a job as SapBooked), so members must
  ''' not be reordered or inserted.
  ''' </summary>
  Public Enum enumSapStatus As Integer
    ''' <summary>
    ''' Numbering starts at 0, so DxfInProcess = 0, NcCreate = 5, NcInProduction = 9, NcClosed = 11
    ''' and SapBooked = 13.
    ''' </summary>
    DxfInProcess
    DxfError
    DxfCreate
    NcInProcess
    NcError
    NcCreate
    WickInProduction
    WickError
    WickClosed
    NcInProduction
    NcInProductionError
    NcClosed
    SapAnnounced
    SapBooked
  End Enum

  ''' <summary>
  ''' Entry point; every step below shares one Try, so any failure ends in a single error message
  ''' instead of a crash.
  ''' </summary>
  Public Shared Sub Main()
    Try
      ' All Settings when used in a other class or form
      Dim iNcStatus As Integer = 0

      ' Assign a instance to all user settings
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)
      ' Runs as soon as StACam exists because it reads the language and separator from it, and
      ' before the rest of Main so everything after it uses the chosen culture.
      InitCulture()
      ' Defaults to True when the LayoutSave key is absent.
      clsGlobal.LayoutSave = CBool(clsGlobal.StACam.Settings("LayoutSave", True))

      ' Assign a instance to all user settings
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)

      ' Assign a instance to user settings
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)

      ' Assign a instance to LanguageResource manager
      clsGlobal.Rm = New MelneNorResourceManager(AsmName & ".Resources", ResDir, False)

      ' Asign LanguageResourceManager to built infrastructure automatic init and localization of icons
      GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm

      ' Default settings for
      ' - allUserSettings
      clsAllUserSettings.SettingsDefault(clsGlobal.StA)

      Dim iFileSearchDepth As Integer = CInt(clsGlobal.StACam.Settings("FileSearchDepth", -1))

      Dim iCmd As Integer = 0
      Dim sSection As String = ""

      ' Command() yields only the arguments, without the program path, which are then split into a
      ' name/value dictionary.
      _Command = Command()
      Dim dicArgs As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      If dicArgs.ContainsKey("hwnd") Then _Hwnd = CLng(dicArgs("hwnd"))
      If dicArgs.ContainsKey("cmd") Then _Cmd = dicArgs("cmd")

      ' Settings mode needs no other argument: it shows the dialog owned by the caller's window,
      ' saves the user settings and returns without opening any database.
      If _Cmd.ToLower = "settings" Then
        Dim dlgSettings As New dlgSettings
        dlgSettings.ShowDialog(New WindowWrapper(_Hwnd))

        clsGlobal.StU.Save()

        Return

      End If

      ' Collects one " - /Name" line per missing or empty argument so the user sees them all at
      ' once; for example, with /Cmd 0 and no /RNR or /Exp the message lists " - /RNR" and " -
      ' /Exp".
      Dim sNeedParams As String = ""
      sSection = "Cmd"
      If Not dicArgs.ContainsKey(sSection) Then
        sNeedParams &= vbCrLf & " - /" & sSection
      Else
        If dicArgs(sSection).Length = 0 Then
          sNeedParams &= vbCrLf & " - /" & sSection
        End If
      End If

      ' Val reads only a leading number, so a non-numeric value such as "abc" gives 0 and selects
      ' the copy branch with its extra required arguments.
      If dicArgs.ContainsKey(sSection) Then iCmd = CInt(Val(dicArgs(sSection)))

      ' RNR bzw. Filename prüfen
      sSection = "Filename"
      If Not dicArgs.ContainsKey(sSection) Then
        sNeedParams &= vbCrLf & " - /" & sSection
      Else
        If dicArgs(sSection).Length = 0 Then
          sNeedParams &= vbCrLf & " - /" & sSection
        End If
      End If

      sSection = "RNR"
      If Not dicArgs.ContainsKey(sSection) Then
        sNeedParams &= vbCrLf & " - /" & sSection
      Else
        If dicArgs(sSection).Length = 0 Then
          sNeedParams &= vbCrLf & " - /" & sSection
        End If
      End If

      sSection = "FTYP"
      If Not dicArgs.ContainsKey(sSection) Then
        sNeedParams &= vbCrLf & " - /" & sSection
      Else
        If dicArgs(sSection).Length = 0 Then
          sNeedParams &= vbCrLf & " - /" & sSection
        End If
      End If

      ' Machine, Dir, Exp and Filter are only needed by the copy branch, so they are checked only
      ' for /Cmd 0.
      If iCmd = 0 Then
        sSection = "Machine"
        If Not dicArgs.ContainsKey(sSection) Then
          sNeedParams &= vbCrLf & " - /" & sSection
        Else
          If dicArgs(sSection).Length = 0 Then
            sNeedParams &= vbCrLf & " - /" & sSection
          End If
        End If

        sSection = "Dir"
        If Not dicArgs.ContainsKey(sSection) Then
          sNeedParams &= vbCrLf & " - /" & sSection
        Else
          If dicArgs(sSection).Length = 0 Then
            sNeedParams &= vbCrLf & " - /" & sSection
          End If
        End If

        sSection = "Exp"
        If Not dicArgs.ContainsKey(sSection) Then
          sNeedParams &= vbCrLf & " - /" & sSection
        Else
          If dicArgs(sSection).Length = 0 Then
            sNeedParams &= vbCrLf & " - /" & sSection
          End If
        End If

        sSection = "Filter"
        If Not dicArgs.ContainsKey(sSection) Then
          sNeedParams &= vbCrLf & " - /" & sSection
        Else
          If dicArgs(sSection).Length = 0 Then
            sNeedParams &= vbCrLf & " - /" & sSection
          End If
        End If

      End If

      ' Returning here happens before any database connection is created.
      If sNeedParams.Length > 0 Then
        sNeedParams = "Folgende Parameter fehlen:" & sNeedParams
        MyMsgBox.Show(sNeedParams, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Information")
        Return
      End If

      _Country = CStr(clsGlobal.StACam.Settings("PepsCountry", "044"))

      ' DXF als Selektion
      Dim sCnn As String = CStr(clsGlobal.StACam.Settings("DcCnn", ""))
      ' Init has to run before Pf and CnnStr are read from the holder.
      _dbDc = New BrariTro.BrariTroCls(sCnn)
      _dbDc.Init()
      Dim dbCnn As System.Data.Common.DbConnection = _dbDc.Pf.CreateConnection
      dbCnn.ConnectionString = _dbDc.CnnStr

      sCnn = CStr(clsGlobal.StA.Settings("DcCnnStatus", ""))
      _dbDcStatus = New BrariTro.BrariTroCls(sCnn)
      _dbDcStatus.Init()
      Dim dbCnnStatus As System.Data.Common.DbConnection = _dbDcStatus.Pf.CreateConnection
      dbCnnStatus.ConnectionString = _dbDcStatus.CnnStr

      ' Both connections are opened only if closed and closed again at the end of Main.
      If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
      If dbCnnStatus.State = ConnectionState.Closed Then dbCnnStatus.Open()

      ' NC mit dem angegebenen Namen suchen
      Dim dbComm As System.Data.Common.DbCommand = Nothing
      Dim dt As DataTable = Nothing
      Dim sSql As String = ""
      ' Integer01 holds the enumSapStatus number of the job identified by its file name.
      sSql = "Select Integer01 From Extra Where Filename=@Filename"

      dbComm = dbCnn.CreateCommand
      dbComm.CommandText = sSql
      dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Filename", DbType.String, dicArgs("Filename")))
      clsDbPf.CommandFix(dbComm)

      ' Abfrage aus statischer Tabelle Extra lesen
      dt = New DataTable
      ' Load reads every matching row, but only the first is used below.
      dt.Load(dbComm.ExecuteReader)

      ' Redord einlesen
      Dim dr As DataRow
      ' Only the first row counts; with no matching row iNcStatus stays 0, which passes neither
      ' the NcCreate nor the NcInProduction check.
      For Each dr In dt.Rows
        iNcStatus = CInt(Val(NZ(dr(0), "0")))
        Exit For
      Next

      ' Copy branch: only MANUELL or AUTO jobs are handled; any other FTYP only gets a message.
      If iCmd = 0 Then
        ' Nc Status kontrollieren (Fertigungstyp!)
        If dicArgs("FTYP").Trim.ToUpper = "MANUELL" Or dicArgs("FTYP").Trim.ToUpper = "AUTO" Then
          ' Only a job whose NC has been created can be sent to the machine.
          If iNcStatus = enumSapStatus.NcCreate Then
            ' Nc an die Maschine übertragen

            Dim retVal As MsgBoxResult = MsgBoxResult.Ok
            ' An AUTO job needs confirmation; Cancel leaves retVal at Cancel so nothing is copied
            ' or changed, while MANUELL skips the prompt with retVal already Ok.
            If dicArgs("FTYP").Trim.ToUpper = "AUTO" And iNcStatus = enumSapStatus.NcCreate Then
              retVal = MyMsgBox.Show("Die Fertigungstyp zur Rückmeldenummer '" & dicArgs("RNR") & " ist 'AUTO'!" & vbCrLf & vbCrLf & "Soll der Fertigungstyp in 'MANUELL' geändert werden?",
                                     MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.SystemModal)
            End If

            If retVal = MsgBoxResult.Ok Then
              ' Dateien vom entsprechenden Verzeichnis an die Maschine übertragen
              ' (entspricht dem manuellen Nesting im 'CAM-NC-Verzeichnis')
              Dim asSubDirs() As String = Directory.GetDirectories(dicArgs("Dir") & "\" & dicArgs("Machine"), "x", IO.SearchOption.TopDirectoryOnly)

              ' Keys are bare file names, values full source paths, taken from the folder
              ' Dir\Machine.
              Dim dicFiles As Dictionary(Of String, String) = GetNcFiles(dicArgs("Dir") & "\" & dicArgs("Machine"), dicArgs("Filename"), dicArgs("Filter"))

              sNeedParams = ""
              ' A file is copied only if neither the source nor the target is in use; blocked
              ' pairs are collected, while files copied before them stay copied.
              For Each [oF] As KeyValuePair(Of String, String) In dicFiles

                If Not FileInUse([oF].Value) And Not FileInUse(dicArgs("Exp") & "\" & [oF].Key) Then
                  FileCopy([oF].Value, dicArgs("Exp") & "\" & [oF].Key)
                Else
                  ' NC-Datei ist gerade geöffnet und kann daher nicht kopiert weden
                  sNeedParams &= vbCrLf & " - " & [oF].Value & " => " & dicArgs("Exp") & "\" & [oF].Key
                End If
              Next
              ' With any blocked file Main returns before the status is written, so the job keeps
              ' NcCreate and the copy can be retried.
              If Len(sNeedParams) > 0 Then
                sNeedParams = "Folgende Dateien konnten nicht kopiert werden:" & sNeedParams
                MyMsgBox.Show(sNeedParams, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Information")
                Return
              End If

              ' Status setzen
              SetNcStatus(dbCnnStatus, dicArgs("RNR"), DateAndTime.Now, enumSapStatus.NcInProduction, "CAMMAN")

              ' NC Status in den Primär/Sekundär-Daten setzen
              SetNcDataInteger01(dbCnn, dicArgs("Filename"), enumSapStatus.NcInProduction)

              ' After the user agreed to the prompt an AUTO job is switched to MANUELL in the
              ' Electrode table.
              If dicArgs("FTYP").Trim.ToUpper = "AUTO" Then
                SetNcDataElecId(dbCnn, dicArgs("Filename"), "MANUELL")
              End If
            End If
          Else
            ' Die NC-Dateien zur Rückmeldenummer 'xxxxxx' (Status=xx)
            ' können nicht an die Maschine yyyy übermittelt werden! Bitte überprüfen Sie den Status!
            ' Eine manuelle Selektion ist zulässig!
            MyMsgBox.Show("Die NC-Dateien zur Rückmeldenummer '" & dicArgs("RNR") & "' (Status = " & iNcStatus.ToString & ") können nicht an die Maschine '" & dicArgs("Machine") & "' übertragen werden!" & vbCrLf &
                          "Bitte überprüfen Sie den Status!",
                          MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
          End If
        Else
          ' Die Fertigungstyp zur Rückmeldenummer 'xxxxxx' ist nicht 'Manuell'!
          ' Eine manuelle Selektion ist zulässig!
          MyMsgBox.Show("Die Fertigungstyp zur Rückmeldenummer '" & dicArgs("RNR") & " ist nicht 'MANUELL'!",
                        MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
        End If

      ElseIf iCmd = 13 Then
        ' Einen rückgemeldeten Status setzen

        ' Status aktuallisieren
        SetNcStatus(dbCnnStatus, dicArgs("RNR"), DateAndTime.Now, enumSapStatus.SapBooked, "CAMMAN")

        ' NC Status in den Primär/Sekundär-Daten setzen
        SetNcDataInteger01(dbCnn, dicArgs("Filename"), enumSapStatus.SapBooked)
      ElseIf dicArgs("FTYP").Trim.ToUpper = "MANUELL" Then
        ' Only a job already sent to the machine (NcInProduction) can be closed (NcClosed).
        If iNcStatus = enumSapStatus.NcInProduction Then
          ' Nc als erledigt markieren
          SetNcStatus(dbCnnStatus, dicArgs("RNR"), DateAndTime.Now, enumSapStatus.NcClosed, "CAMMAN")
          ' NC Status in den Primär/Sekundär-Daten setzen
          SetNcDataInteger01(dbCnn, dicArgs("Filename"), enumSapStatus.NcClosed)
        Else
          ' Die Fertigung zur Rückmeldenummer xxx (Status=yy) kann nicht abgeschlossen werden! Bitte überprüfen Sie den Status!
          MyMsgBox.Show("Die Fertigung zur Rückmeldenummer '" & dicArgs("RNR") & "' (Status = " & iNcStatus.ToString & ") kann nicht abgeschlossen werden!" & vbCrLf &
                                  "Bitte überprüfen Sie den Status!",
                                  MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
        End If
      Else
        ' Die Fertigungstyp zur Rückmeldenummer 'xxxxxx' ist nicht 'Manuell'!
        ' Eine manuelle Selektion ist zulässig!
        MyMsgBox.Show("Die Fertigungstyp zur Rückmeldenummer '" & dicArgs("RNR") & " ist nicht 'MANUELL'!",
                      MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
      End If

      ' Closes both connections opened above once a command has been handled.
      If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
      If dbCnnStatus.State = ConnectionState.Open Then dbCnnStatus.Close()

    Catch ex As Exception
      ' Exceptions rethrown by the Set methods after their rollback also end here, so the user
      ' sees the message and no further step runs.
      MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
    End Try
  End Sub

  ''' <summary>
  ''' Builds one search pattern per filter as Dir\Filename + filter; for example, Filename "4711"
  ''' with filters "*.nc;*.lst" searches "4711*.nc" and then "4711*.lst". The result maps each found
  ''' name to its full path, and an empty filter string gives an empty dictionary.
  ''' </summary>
  Private Shared Function GetNcFiles(sDir As String, sFilename As String, sFilters As String) As Dictionary(Of String, String)
    ' Keys compare without case, so a file matched by two filters is listed once.
    Dim dicReturn As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)

    Dim sDirFile As String = ""
    If Len(sFilters) > 0 Then
      ' Empty entries from doubled or trailing semicolons are skipped.
      For Each sF As String In sFilters.Split(";")
        If sF.Length > 0 Then
          sDirFile = sDir & "\" & sFilename & sF

          ' dir und gefundene dateien holen
          sDirFile = Microsoft.VisualBasic.Dir(sDirFile, vbNormal)

          Do While Not IsNothing(sDirFile)
            ' File gefunden (ohne Alternate Files!)
            If sDirFile = "." Or sDirFile = ".." Or sDirFile.Length = 0 Then
              ' Wir haben ein Directory gefunden und überspringen dieses
            Else
              ' The first path found for a name wins; later matches of the same name are ignored.
              If Not dicReturn.ContainsKey(sDirFile) Then dicReturn.Add(sDirFile, sDir & "\" & sDirFile)
            End If
            sDirFile = Microsoft.VisualBasic.Dir()
          Loop
        End If
      Next
    End If

    Return dicReturn
  End Function

  ''' <summary>
  ''' Appends a new history row rather than updating one, so Status keeps every transition with its
  ''' time and the Kennung, which Main always passes as "CAMMAN". The insert runs in its own
  ''' transaction that is committed at once; on failure it is rolled back and the exception is
  ''' rethrown to Main.
  ''' </summary>
  Private Shared Sub SetNcStatus(ByRef dbCnn As System.Data.Common.DbConnection,
                                 sRNR As String,
                                 dDate As DateTime,
                                 iStatus As enumSapStatus,
                                 sKennung As String)

    Dim dbComm As System.Data.Common.DbCommand = Nothing

    dbComm = dbCnn.CreateCommand
    dbComm.CommandText = "Insert Into Status (RNR, [Date], [Status], Kennung) Values(@RNR, @Date, @Status, @Kennung)"
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@RNR", DbType.String, sRNR))
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Date", DbType.DateTime, clsDbPf.GetDateTime(dDate)))
    ' The enum goes in as its ordinal, e.g. NcInProduction is stored as 9.
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Status", DbType.Int32, iStatus))
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Kennung", DbType.String, sKennung))
    clsDbPf.CommandFix(dbComm)

    ' The transaction is started on the same connection that created the command and is attached
    ' to the command before it runs.
    dbComm.Transaction = dbCnn.BeginTransaction
    Try
      dbComm.ExecuteNonQuery()
      dbComm.Transaction.Commit()
    Catch ex As Exception
      dbComm.Transaction.Rollback()
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Sets the status number on every Extra row with this file name; if no row matches, nothing
  ''' changes and no error is raised. It uses the same commit-or-rollback-and-rethrow pattern as
  ''' SetNcStatus.
  ''' </summary>
  Private Shared Sub SetNcDataInteger01(ByRef dbCnn As System.Data.Common.DbConnection,
                                        sFilename As String,
                                        iStatus As enumSapStatus)

    Dim dbComm As System.Data.Common.DbCommand = Nothing

    dbComm = dbCnn.CreateCommand
    dbComm.CommandText = "UPDATE Extra SET Integer01=@Integer01 Where Filename=@Filename"
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Integer01", DbType.Int32, iStatus))
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Filename", DbType.String, sFilename))
    clsDbPf.CommandFix(dbComm)

    dbComm.Transaction = dbCnn.BeginTransaction
    Try
      dbComm.ExecuteNonQuery()
      dbComm.Transaction.Commit()
    Catch ex As Exception
      dbComm.Transaction.Rollback()
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Overwrites ElecId on every Electrode row with this file name; Main calls it only with
  ''' "MANUELL" after an AUTO job was confirmed and copied.
  ''' </summary>
  Private Shared Sub SetNcDataElecId(ByRef dbCnn As System.Data.Common.DbConnection,
                                     sFilename As String,
                                     sElecId As String)

    Dim dbComm As System.Data.Common.DbCommand = Nothing

    dbComm = dbCnn.CreateCommand
    dbComm.CommandText = "UPDATE Electrode SET ElecId=@ElecId Where Filename=@Filename"
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@ElecId", DbType.String, sElecId))
    dbComm.Parameters.Add(clsDbPf.CreateParameter(dbComm, "@Filename", DbType.String, sFilename))
    clsDbPf.CommandFix(dbComm)

    dbComm.Transaction = dbCnn.BeginTransaction
    Try
      dbComm.ExecuteNonQuery()
      dbComm.Transaction.Commit()
    Catch ex As Exception
      dbComm.Transaction.Rollback()
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Builds one culture from settings and applies it to the current thread, to threads created
  ''' later and to the Windows Forms application.
  ''' </summary>
  Private Shared Sub InitCulture()
    Try
      ' Multinational Support
      Dim applicationCulture As CultureInfo
      ' The ApplicationLanguage setting falls back to the two-letter language of the current
      ' culture. The result is cloned because GetCultureInfo returns a read-only culture whose
      ' number format could not be changed.
      Dim decimalSeparator As enumNumberDecimalSeparator

      'Set accepted language
      applicationCulture = CType(CType(CultureInfo.GetCultureInfo(clsGlobal.StACam.Settings("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), CultureInfo).Clone, CultureInfo)

      'Read number due  deciaml separator 'dot' or 'comma
      decimalSeparator = CType(CType(clsGlobal.StACam.Settings("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), Integer), enumNumberDecimalSeparator)

      ' ndsDot formats 1234.5 as "1,234.5", ndsComma as "1.234,5"; any other value keeps the
      ' language's own separators.
      Select Case decimalSeparator
        Case enumNumberDecimalSeparator.ndsDot
          applicationCulture.NumberFormat.NumberDecimalSeparator = "."
          applicationCulture.NumberFormat.NumberGroupSeparator = ","
        Case enumNumberDecimalSeparator.ndsComma
          applicationCulture.NumberFormat.NumberDecimalSeparator = ","
          applicationCulture.NumberFormat.NumberGroupSeparator = "."
      End Select

      ' The thread values affect code running now, while the Default values cover threads started
      ' later.
      Thread.CurrentThread.CurrentCulture = applicationCulture
      Thread.CurrentThread.CurrentUICulture = applicationCulture

      CultureInfo.DefaultThreadCurrentCulture = applicationCulture
      CultureInfo.DefaultThreadCurrentUICulture = applicationCulture

      Windows.Forms.Application.CurrentCulture = applicationCulture

    Catch ex As Exception
      ' A failure only shows the full exception text; Main then continues with whatever culture
      ' was already active.
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
    End Try
  End Sub
End Class
