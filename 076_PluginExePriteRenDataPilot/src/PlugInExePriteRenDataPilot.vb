' Starts the plug-in process and holds the state it shares. Main loads the CAM settings store
' first, because InitCulture and the LayoutSave flag read it. It then fixes the culture, loads the
' all-user and user stores, creates Rm and fills missing defaults into StA. After that it parses
' the command line and shows the settings or run dialog modally over the handle passed in.
' ReplaceParamsDb expands $(Column) placeholders from up to two data rows.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Threading
Imports System.IO.Directory
Imports System.Globalization


Public Class clsGlobal
  Public Shared Rm As MelneNorResources.MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings '所有用户设置
  Public Shared StU As MelneNorSettings.MelneNorSettings '用户设置
  Public Shared StACam As MelneNorSettings.MelneNorSettings '所有用户设置(CAM数据库)
  Public Shared Size16 As New System.Drawing.Size(16, 16)
  Public Shared LayoutSave As Boolean = True


  Public Shared Function DsCmdFile() As String
    DsCmdFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.AsmName() & "_DsCmd.xml")
  End Function
  ''' <summary>
  ''' Replaces each $(ColumnName) in strVal with that column's value, looking in _drD first and then
  ''' in _drM, and stops once no "$(" is left. A column present in both rows takes its value from
  ''' _drD. Example: "$(Machine)\DXF" with _drD("Machine") = "M1" returns "M1\DXF". Placeholders
  ''' that match no column stay in the result.
  ''' </summary>
  Public Shared Function ReplaceParamsDb(strVal As String, bolReplaceInvalidFileNameChars As Boolean, ByRef _drD As DataRow, ByRef _drM As DataRow) As String
    Try
      ' Text without a placeholder is returned as it is, even when both rows are Nothing.
      If strVal.IndexOf("$(", System.StringComparison.CurrentCultureIgnoreCase) = -1 Then
        ReplaceParamsDb = strVal
        Exit Function
      End If

      If _drD IsNot Nothing Then
        For Each column As DataColumn In _drD.Table.Columns
          Dim strParam As String = "$(" & column.ColumnName & ")"
          Dim strDefault As String = ""
          Dim strRep As String = MelneNor.Common.NZ(_drD(column.ColumnName), strDefault).ToString
          If strRep.Length > 0 Then
            ' Only non-empty Date values are reformatted, as day.month.year with dots. The _drM
            ' loop has no such step, so its dates keep the culture's default text.
            If _drD.Table.Columns(column.ColumnName).DataType Is GetType(Date) Then
              strRep = CDate(_drD(column.ColumnName)).ToString("dd.MM.yyyy")
            End If
          End If
          If bolReplaceInvalidFileNameChars Then
            strRep = MelneNor.Text.ReplaceInvalidFileNameChars(strRep)
          End If
          ' With start 1 and count -1, as in VB6 Replace, every occurrence is replaced, and case
          ' is ignored, so $(machine) also matches a column named Machine.
          strVal = MelneNor.Text.Vb6Replace(strVal, strParam, strRep, 1, -1, System.StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", System.StringComparison.CurrentCultureIgnoreCase) = -1 Then
            ReplaceParamsDb = strVal
            Exit Function
          End If
        Next
      End If

      If _drM IsNot Nothing Then
        For Each column As DataColumn In _drM.Table.Columns
          Dim strParam As String = "$(" & column.ColumnName & ")"
          Dim strDefault As String = ""
          Dim strRep As String = MelneNor.Common.NZ(_drM(column.ColumnName), strDefault).ToString
          If bolReplaceInvalidFileNameChars Then
            strRep = MelneNor.Text.ReplaceInvalidFileNameChars(strRep)
          End If
          strVal = MelneNor.Text.Vb6Replace(strVal, strParam, strRep, 1, -1, System.StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", System.StringComparison.CurrentCultureIgnoreCase) = -1 Then
            ReplaceParamsDb = strVal
            Exit Function
          End If
        Next
      End If


      ReplaceParamsDb = strVal
    Catch ex As Exception
      MsgBox(ex.ToString, vbOKOnly + vbCritical)
      ReplaceParamsDb = strVal
    End Try
  End Function
End Class

Public Class clsMain
  Private Enum enumNumberDecimalSeparator
    ndsDefault = 0
    ndsDot = 1
    ndsComma = 2
  End Enum

  Shared _Hwnd As IntPtr = IntPtr.Zero
  Shared _Command As String = ""
  Shared _Cmd As String = ""
  Shared _CamInfo As String = ""
  Shared _Filename As String = ""


  Shared _dsCamInfo As System.Data.DataSet = Nothing
  '========================================================================================================
  '= PlugInExePriteRenDataPilot
  '========================================================================================================
  Public Shared Sub Main()
    Try
      ' The CAM store must exist before InitCulture, which reads the language and separator keys
      ' from it.
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
      InitCulture()
      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

      clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)


      GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
      ' Runs before any dialog opens, so missing Template, DirDxf, Reg and Exe keys already hold
      ' defaults.
      clsAllUserSettings.SettingsDefault(clsGlobal.StA)

      _Command = Microsoft.VisualBasic.Command
      Dim args As System.Collections.Generic.Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      If args.ContainsKey("hwnd") Then
        ' Parsed as a Long and converted to IntPtr; a non-numeric hwnd throws and lands in the
        ' catch below.
        _Hwnd = CLng(args("hwnd"))
      End If
      If args.ContainsKey("cmd") Then
        _Cmd = args("cmd")
      End If
      ' Case-insensitive match on "settings"; any other or missing cmd opens the run dialog, which
      ' receives all parsed arguments.
      If _Cmd.ToLower = "settings" Then
        Dim dlgS As dlgSettings = New dlgSettings()
        dlgS.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))

      Else
        Dim dlgR As dlgRun = New dlgRun
        dlgR._CmdArgs = args
        dlgR.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      End If
      ' Reached only if the dialog returns without throwing.
      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, vbOKOnly + vbCritical + vbSystemModal)
    Finally
      If clsGlobal.Rm IsNot Nothing Then
        clsGlobal.Rm.SaveMissingStrResources()
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Returns Nothing when the file is missing. AcceptChanges keeps the rows read from XML from
  ''' being flagged as added.
  ''' </summary>
  Private Shared Function GetDsCamInfo(xmlCamInfo As String) As System.Data.DataSet
    If File.Exists(xmlCamInfo) = False Then
      Return Nothing
    End If
    Dim dsCamInfo As New System.Data.DataSet("CamInfo")
    dsCamInfo.ReadXml(xmlCamInfo)
    dsCamInfo.AcceptChanges()
    Return dsCamInfo
  End Function
  Private Shared Sub InitCulture()
    Try
      Dim cult As System.Globalization.CultureInfo
      Dim numb As enumNumberDecimalSeparator
      ' The stored language falls back to the current culture's two-letter name, such as "en".
      cult = CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
      ' GetCultureInfo returns a read-only culture, so it is cloned before NumberFormat is edited;
      ' editing the original would throw.
      cult = CType(cult.Clone(), System.Globalization.CultureInfo)
      numb = clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault)
      ' With ndsComma, 1234.5 formats with grouping as "1.234,5"; with ndsDot it is "1,234.5".
      ' ndsDefault keeps the language's own separators.
      If numb = enumNumberDecimalSeparator.ndsDot Then
        cult.NumberFormat.NumberDecimalSeparator = "."
        cult.NumberFormat.NumberGroupSeparator = ","
      ElseIf numb = enumNumberDecimalSeparator.ndsComma Then
        cult.NumberFormat.NumberDecimalSeparator = ","
        cult.NumberFormat.NumberGroupSeparator = "."
      End If

      Thread.CurrentThread.CurrentCulture = cult
      Thread.CurrentThread.CurrentUICulture = cult

      ' Threads created later also start with this culture.
      CultureInfo.DefaultThreadCurrentCulture = cult
      CultureInfo.DefaultThreadCurrentUICulture = cult

      System.Windows.Forms.Application.CurrentCulture = cult

    Catch ex As Exception
      ' Shown but not rethrown, so Main goes on with whatever culture was set before the failure.
      MsgBox(ex.ToString, vbOKOnly + vbCritical + vbSystemModal)
    End Try
  End Sub
End Class
