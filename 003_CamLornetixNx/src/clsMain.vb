' Program entry point: creates the global and user settings stores, then parses the raw command
' line into a dictionary keyed by lowercase parameter name. From that it takes an owner window
' handle and a project number, then shows frmMain modally with the arguments and disposes it. Any
' exception ends in a system-modal critical message box.
Option Explicit On
Option Strict On

Imports CamLornetixNx.clsFrm
Imports CamLornetixNx.clsGlobal
Imports CamLornetixNx.frmMain
Imports System.Windows.Forms
Imports MelneNorSettings.MelneNorSettings
Imports System.Data


Public Class clsMain

  Private Shared _Hwnd As IntPtr = IntPtr.Zero
  Private Shared _Command As String = ""
  Public Shared _ProjectNumber As String = ""

  <STAThread()>
  Public Shared Sub Main()
    Try
      ' Load Global and User Settings
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
      ' Both stores are created before the form is shown, because form layout code reads StU.
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)

      _Command = Command()
      ' Removes every double quote, so a quoted value arrives without its quotes.
      _Command = _Command.Replace(Chr(34), "")

      ' Aufrufparameter
      Dim myArgs As Dictionary(Of String, String) = GetCommandLineArgs()

      If myArgs.ContainsKey("hwnd") = True Then
        ' Parsed as Long; a non-numeric value throws and lands in the Catch below. Without the
        ' parameter the handle stays IntPtr.Zero.
        _Hwnd = CType(CLng(myArgs("hwnd")), IntPtr)
      End If
      If myArgs.ContainsKey("projectnumber") = True Then
        _ProjectNumber = myArgs("projectnumber")
      End If

      ' Formular Init        
      Dim myfrm As New frmMain With {
              .args = myArgs
          }
      myfrm.ShowDialog(New WindowWrapper(_Hwnd))

      myfrm.Dispose()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  Private Shared Function GetDsCamInfo(ByVal xmlCamInfo As String) As DataSet
    Dim myDs As DataSet

    If System.IO.File.Exists(xmlCamInfo) = True Then
      myDs = New DataSet("CamInfo")
      myDs.ReadXml(xmlCamInfo)
      ' Marks the loaded rows as unchanged. A missing file returns Nothing instead of throwing.
      myDs.AcceptChanges()
      Return myDs
    Else
      Return Nothing
    End If

  End Function

  Private Shared Function GetCommandLineArgs() As Dictionary(Of String, String)
    Dim myArgs As New Dictionary(Of String, String)
    Dim myFunc As String()
    Dim myCmds As String() = _Command.Split(CChar("/"))
    For Each strCmd As String In myCmds
      ' Nur wenn auch was drin ist
      If strCmd.Trim.Length > 0 Then
        ' Each piece is split at its first space into name and value, e.g. "/hwnd 1234
        ' /projectnumber P 17 /reset" gives hwnd="1234", projectnumber="P 17", reset="".
        myFunc = strCmd.Split(New Char() {CChar(" ")}, 2)

        If myFunc.Length = 1 Then
          ' RESET Parameter
          Dim strFunc As String = myFunc(0).Trim.ToLower
          ' The first occurrence of a name wins and later duplicates are ignored.
          If myArgs.ContainsKey(strFunc) = False Then
            myArgs.Add(strFunc, "")
          End If

        ElseIf myFunc.Length = 2 Then
          ' Parameter ermitteln
          Dim strFunc As String = myFunc(0).Trim.ToLower
          If myArgs.ContainsKey(strFunc) = False Then
            myArgs.Add(strFunc, myFunc(1).Trim)
          End If
        End If 'myFunc.Length = 1
      End If 'strCmd.Length > 0 
    Next strCmd
    Return myArgs
  End Function

End Class
