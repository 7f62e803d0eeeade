' Entry point of a helper process driven by command-line arguments. Main first opens the camera
' all-user settings and applies the culture stored there, then opens the all-user and user stores
' and the resource manager. With cmd=settings it shows the settings dialog, owned by the window
' whose handle is passed as hwnd. Otherwise it reads the text file named by file, shortens the
' sixth pipe-separated field wherever it exceeds 50 characters, and writes the result beside the
' original with a suffix. User settings are saved on normal completion, and missing resource
' strings are saved in Finally on every exit.
Imports EvteVik
Imports MelneNorSettings
Imports MelneNor
Imports MelneNorResources
Imports System.IO

Public Class clsMain

    Private Shared _Hwnd As IntPtr = IntPtr.Zero ' Handle des Fensters, welches diesen Process angestossen hat
    Private Shared _Command As String = "" ' Die gesamte Befehlszeile
    Private Shared _Cmd As String = "" ' Der Befehl
    Private Shared _CamInfo As String = "" ' Name der Kamera für PriteRenPnl
    Private Shared _CamXml As String = "" ' Name der Strukturbeschreibung der Connexx PriteRenPnl Benutzer-Settings einer Kamera (zBsp. AutoExportOptions.xsd)
    Private Shared _Filename As String = "" ' Enthält Namen der Struktur eines oder mehrerer XML Elemente (als ls/das erstes der Elemente)  (zBsp. ExportOption)

    '-----------------------------
    Private Shared _dsCamInfo As DataSet = Nothing ' Dataset für strukuriertes Lesen der Settings Dateien einer Kamera (ListLive.xml)

    ''' <summary>
    ''' Eintrittspunkt
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Public Shared Sub Main()

      Try

        ' This store must exist before InitCulture runs, because the language and the number
        ' separators are read from it.
        clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
        InitCulture()
        clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
        clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
        ' Sharing the resource manager with GalbeVex lets LocalizedObject subclasses resolve their
        ' display texts.
        clsGlobal.Rm = New MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
        GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
        clsAllUserSettings.SettingsDefault(clsGlobal.StA)

        '--- Commandline auslesen ---
        _Command = Command()
        Dim dicCmdArgs As Dictionary(Of String, String) = Common.GetCommandLineArgs(_Command) ' Alle Paramter der Commandline in ein Dictionary lesen

        If dicCmdArgs.ContainsKey("hwnd") Then
          ' Handle des aufrufenden Prozesses
          _Hwnd = CType(CLng(dicCmdArgs("hwnd")), IntPtr)
        End If

        If dicCmdArgs.ContainsKey("cmd") Then
          ' List, Settings
          ' --cmd=Settings --hwnd=11111111
          _Cmd = dicCmdArgs("cmd")
        End If

        ' ----------------------------------------

        If _Cmd.ToLower = "settings" Then
          Dim objSettingsForm As New dlgSettings
          objSettingsForm.ShowDialog(New WindowWrapper(_Hwnd))

        Else

          Dim FileName As String = ""
          Dim Suffix As String = "_X"
          If dicCmdArgs.ContainsKey("file") Then
            FileName = dicCmdArgs("file").Replace("""", "")
          Else
            ' Leaving here still runs Finally, but skips saving the user settings.
            Exit Sub
          End If

          If dicCmdArgs.ContainsKey("suffix") Then
            Suffix = dicCmdArgs("suffix").Replace("""", "")
          End If

          ' Example: file C:\d\list.txt with the default suffix _X gives C:\d\list_X.txt.
          Dim xFileName As String = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName) & Suffix & Path.GetExtension(FileName))
          If File.Exists(xFileName) Then
            ' Answering No leaves the existing file untouched and ends without writing anything.
            If MyMsgBox.Show(clsGlobal.Rm.GetString("msg_FileOverwrite", "Datei: '{0}' überschreiben?", xFileName), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal) = MsgBoxResult.Yes Then
              File.Delete(xFileName)
            Else
              Exit Sub
            End If
          End If

          Dim lstLines As New List(Of String)
          ' Encoding.Default reads with the system ANSI code page; the writer below uses
          ' StreamWriter's default UTF-8 encoding.
          Using objReader As New StreamReader(FileName, System.Text.Encoding.Default)
            Do While (objReader.Peek() >= 0)
              lstLines.Add(objReader.ReadLine())
            Loop
          End Using

          ' change length of active if too long (>50)
          For i As Integer = 0 To lstLines.Count - 1
            Dim aCam As String = lstLines(i)

            If aCam.IndexOf("|") > -1 Then
              Dim lstElement As String() = aCam.Split("|"c)

              ' Index 5 is the sixth field. Example: a 55-character value containing 6 hyphens
              ' drops to 49 and is kept whole; 55 characters without hyphens are cut to 50.
              If (lstElement.Length >= 6) AndAlso (lstElement(5).Length > 50) Then
                If lstElement(5).IndexOf("-") > -1 Then lstElement(5) = lstElement(5).Replace("-", "")
                If lstElement(5).Length > 50 Then lstElement(5) = lstElement(5).Substring(0, 50)
                ' Lines without a pipe, or with fewer than six fields, are written back unchanged.
                lstLines(i) = Join(lstElement, "|")
              End If
            End If
          Next

          Using objWriter As New StreamWriter(xFileName)
            For Each Line As String In lstLines
              objWriter.WriteLine(Line)
            Next
          End Using

        End If

        ' Reached only when either branch completes without an early exit.
        clsGlobal.StU.Save()
        Return

      Catch ex As Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
      Finally
        ' Runs on success, on early exit and after errors, whenever the resource manager was
        ' created.
        If clsGlobal.Rm IsNot Nothing Then clsGlobal.Rm.SaveMissingStrResources()
      End Try

    End Sub ' Main

    ''' <summary>
    ''' Gibt das DataSet mit den Settings einer Kamera zurück.
    ''' </summary>
    ''' <param name="xmlCamInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetDsCamInfo(xmlCamInfo As String) As DataSet
      ' Returns Nothing when the file is missing. AcceptChanges marks the loaded rows as
      ' unchanged, so later edits can be told apart.
      If File.Exists(xmlCamInfo) Then
        Dim ds As New DataSet("CamInfo")
        ds.ReadXml(xmlCamInfo)
        ds.AcceptChanges()
        Return ds
      Else
        Return Nothing
      End If
    End Function ' GetDsCamInfo

    ''' <summary>
    ''' Numeric values as stored under ApplicationNumberDecimalSeparator in the camera settings.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator
      ndsDefault = 0
      ndsDot = 1
      ndsComma = 2
    End Enum ' enumNumberDecimalSeparator

    ''' <summary>
    ''' Aktuelle Spracheinstellungen abholen
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub InitCulture()
      Try

        ' Stellt die Sprach ID und das Zahlenformat ein.

        ' Die aktuelle Sprache der Applikation speichern
        Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
        culture = culture.Clone
        ' ndsDefault, or any other value, keeps the culture's own separators.
        Dim xntds As enumNumberDecimalSeparator = CInt(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault))

        If xntds = enumNumberDecimalSeparator.ndsDot Then
          culture.NumberFormat.NumberDecimalSeparator = "."
          culture.NumberFormat.NumberGroupSeparator = ","
        ElseIf xntds = enumNumberDecimalSeparator.ndsComma Then
          culture.NumberFormat.NumberDecimalSeparator = ","
          culture.NumberFormat.NumberGroupSeparator = "."
        End If

        ' Sets the culture on the current thread, as the default for new threads, and for Windows
        ' Forms, so parsing and resources agree everywhere.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture
        System.Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
        System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = culture
        System.Windows.Forms.Application.CurrentCulture = culture

      Catch ex As Exception
        ' On failure the previous culture stays in effect, and Main goes on.
        MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
      End Try
    End Sub

  End Class
