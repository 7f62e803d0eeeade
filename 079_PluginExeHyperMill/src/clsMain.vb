Imports System.Globalization
Imports MelneNorSettings
Imports GalbeVex
Imports EvteVik
Imports MelneNorResources
Imports PluginExeHyperMill.clsGlobal

Public Class clsMain

#Region "Private Declarations"

  ''' <summary>
  ''' Stored as a number in camman.xml. ndsDefault keeps the separators of the language.
  ''' </summary>
  Private Enum enumNumberDecimalSeparator
    ndsDefault = 0
    ndsDot = 1
    ndsComma = 2
  End Enum

#End Region ' Private Declarations

#Region "Main Methods: Main, GetCommandLineArgs, InitCulture,..."

  Shared _Hwnd As IntPtr = IntPtr.Zero
  Shared _Command As String = ""
  Shared _Cmd As String = ""

  <STAThread()>
  Shared Sub Main()

    Try

      ' Opened first because InitCulture and LayoutSave read from it.
      StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)

      ' Set before the resource manager and the dialogs are created, so they use the chosen
      ' language.
      InitCulture()

      clsGlobal.LayoutSave = CBool(StACam.Item("LayoutSave", True))

      StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
      StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)
      ' ResDir is evaluated before ResGrayImg, so the ResSubDir getter has already set the gray
      ' flag when it is passed.
      Rm = New MelneNorResourceManager(My.Application.Info.AssemblyName & ".Resources", ResDir, ResGrayImg)
      LocalizedGlobal.RmE = Rm
      clsAllUserSettings.SettingsDefault(StA)

      'Process Command Line Arguments. 
      _Command = Command()
      ' MelneNor's reader keeps paths with "/" whole; its keys match in any case.
      Dim args As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      ' The value must convert with CLng. Anything else throws into the Catch below, and no dialog
      ' opens.
      If args.ContainsKey("hwnd") Then _Hwnd = CType(CLng(args.Item("hwnd")), IntPtr)
      If args.ContainsKey("cmd") Then _Cmd = CStr(args.Item("cmd"))

      ' Any other cmd, including none, opens the run dialog.
      If _Cmd.ToLower = "settings" Then
        Dim s As New dlgSettings
        s.ShowDialog(New WindowWrapper(_Hwnd))
      Else  ' else.. - if _cmd.tolower = "settings" then
        Dim r As New dlgRun
        r._args = args
        r.ShowDialog(New WindowWrapper(_Hwnd))
      End If  ' If _cmd.tolower = "settings" then

      ' Only the per-user settings are saved here, and only when no exception was thrown.
      StU.Save()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' "/hwnd 1234 /cmd settings" gives hwnd=1234 and cmd=settings. Keys are lower case, the first
  ''' occurrence wins, a switch without a value maps to "", and values cannot contain "/".
  ''' </summary>
  Private Shared Function GetCommandLineArgs() As Dictionary(Of String, String)
    'Returns leer dictionary if no args passed.
    Dim args As New Dictionary(Of String, String)
    Dim parts() As String = _Command.Split(New Char() {"/"c})
    For Each match In parts
      If match.Trim.Length > 0 Then
        Dim varr() As String
        varr = match.Split(New Char() {" "c}, 2)
        If varr.Length = 1 Then
          Dim key As String = varr(0).Trim.ToLower
          If Not args.ContainsKey(key) Then args.Add(key, "")
        ElseIf varr.Length = 2 Then
          Dim key As String = varr(0).Trim.ToLower
          If Not args.ContainsKey(key) Then args.Add(key, varr(1).Trim)
        End If
      End If
    Next
    Return args
  End Function

  Private Shared Sub InitCulture()
    ' GetCultureInfo returns a cached read-only culture. The clone is what makes its NumberFormat
    ' writable.
    Try
      ' Gets the CultureInfo for the requested culture. Throws ArgumentException if the name
      ' is not in a valid format or if the culture corresponding to name is not supported.
      Dim c As CultureInfo = _
         DirectCast( _
            CultureInfo.GetCultureInfo( _
              StACam.Item("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), _
         CultureInfo)

      ' Clone is a shallow copy; that is, an object and its clone have the same primitive value and reference 
      ' type fields as each other, but they have different child objects and referenced objects.
      Dim newCulture As CultureInfo = CType(c.Clone, CultureInfo)

      ' The group separator is set to the other character so the two separators never match. With
      ' ndsDot, 1234.5 in N format shows as "1,234.5".
      Dim ApplicationNumberDecimalSeparator As enumNumberDecimalSeparator = _
        CType(StACam.Item("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), clsMain.enumNumberDecimalSeparator)
      If ApplicationNumberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
        newCulture.NumberFormat.NumberDecimalSeparator = "."
        newCulture.NumberFormat.NumberGroupSeparator = ","
      ElseIf ApplicationNumberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
        newCulture.NumberFormat.NumberDecimalSeparator = ","
        newCulture.NumberFormat.NumberGroupSeparator = "."
      End If

      Threading.Thread.CurrentThread.CurrentCulture = newCulture
      ' CurrentUICulture selects the localized resources, and CurrentCulture formats and parses
      ' numbers.
      Threading.Thread.CurrentThread.CurrentUICulture = newCulture
      Application.CurrentCulture = newCulture

    Catch ex As Exception

      ' On failure the thread keeps its previous culture and Main carries on.
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
    End Try

  End Sub

#End Region ' Main Methods: Main, GetCommandLineArgs, InitCulture,...

#Region "JobList Renamed Methode: In clsmain because of no other place avaible to avoid circular links, JobListRenameDr(ByRef drJL as DataRow) As Boolean"

  ''' <summary>
  ''' Reads the old and new column pairs of a job-list row and writes the derived newJLPof and
  ''' newNcDir back into it.
  ''' </summary>
  Public Shared Function JoblistRenameDr(ByRef drJL As DataRow)
    Dim newJLPof As String
    Dim newNcDir As String
    Dim oldName As String = CStr(drJL.Item("oldName"))
    Dim oldJLPof As String = CStr(drJL.Item("oldJLPof"))
    Dim oldNcDir As String = CStr(drJL.Item("oldNcDir"))
    Dim oldProjectDir As String = CStr(drJL.Item("oldProjectDir"))
    Dim newName As String = CStr(drJL.Item("newName"))
    Dim newProjectDir As String = CStr(drJL.Item("newProjectDir"))
    '
    newJLPof = Replace(oldJLPof, oldProjectDir, newProjectDir, 1, -1, CompareMethod.Text)
    ' Replace with a start position returns only the text from that position on. From
    ' "C:\P\A\A.pof" with new project "C:\P\B" it keeps "A.pof", renames it to "B.pof" and gives
    ' "C:\P\B\B.pof".
    newJLPof = newProjectDir & "\" & Replace(newJLPof, oldName, newName, newProjectDir.Length + 2, -1, CompareMethod.Text)
    '
    newNcDir = Replace(oldNcDir, oldProjectDir, newProjectDir, 1, -1, CompareMethod.Text)
    newNcDir = newProjectDir & "\" & Replace(newNcDir, oldName, newName, newProjectDir.Length + 2, -1, CompareMethod.Text)
    '
    If Not newJLPof.ToLower = drJL.Item("newJLPof").ToString.ToLower Then drJL.Item("newJLPof") = newJLPof
    If Not newNcDir.ToLower = drJL.Item("newNcDir").ToString.ToLower Then drJL.Item("newNcDir") = newNcDir
    '
    ' Falls etwas am selektierten zu verändernden Projekt verändert wurde
    ' dann gibt dir Funktion true zurück und der DBGrid Daten-Source
    ' der dann neu initialisiert werden muss.
    '
    Return Not ( _
        ( _
         drJL.Item("oldName").ToString.ToLower = drJL.Item("newName").ToString.ToLower _
         ) And ( _
         drJL.Item("oldProjectDir").ToString.ToLower = drJL.Item("newProjectDir").ToString.ToLower _
         ) And ( _
         drJL.Item("oldJLPof").ToString.ToLower = drJL.Item("newJLPof").ToString.ToLower _
        ) And ( _
         drJL.Item("oldNcDir").ToString.ToLower = drJL.Item("newNcDir").ToString.ToLower _
         ) _
        )
  End Function

#End Region ' JobList Renamed Methode: In clsmain because of no other place avaible to avoid circular links
End Class
