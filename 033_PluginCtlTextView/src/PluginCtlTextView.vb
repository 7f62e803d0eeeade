' Displays a file's text in a read-only style text box. Setting Filename calls LoadData, which
' takes the code page from the shared settings and waits briefly while another process holds the
' file exclusively. It then reads the file with sharing that tolerates writers, turns bare LF line
' endings into CRLF and removes NUL characters. The Load handler creates the shared settings when
' none exist, and LoadData needs them. The host, plugin, Parameter and Id are only held for other
' code to use.
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.IO
Imports GalsaRen.GalsaRen

Public Class PluginCtlTextView
#Region "Private const"
#End Region

#Region "Declares"
  Private myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
  Private myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing
  Property PluginHost As PluginIface.PluginCtlIface.IPluginHost
    Get
      Return myHost
    End Get
    Set(value As PluginIface.PluginCtlIface.IPluginHost)
      myHost = value
    End Set
  End Property
  Property Plugin As PluginIface.PluginCtlIface.IPlugin
    Get
      Return myPlugin
    End Get
    Set(value As PluginIface.PluginCtlIface.IPlugin)
      myPlugin = value
    End Set
  End Property

  Property Filename As String
    Get
      Return _Filename
    End Get
    Set(value As String)
      _Filename = value
      LoadData()
    End Set
  End Property
  Private _Filename As String

  Property Parameter As String
    Get
      Return _Parameter
    End Get
    Set(value As String)
      _Parameter = value
    End Set
  End Property
  Private _Parameter As String

  Property Id As String
    Get
      Return _Id
    End Get
    Set(value As String)
      _Id = value
    End Set
  End Property
  Private _Id As String

  Private _frmName As String = ""
  Private _ComDocsAppUserDir As String = ""
#End Region

#Region "Readonly Property"
#End Region

  ''' <summary>Load the text of the file into the text box</summary>
  Private Sub LoadData()
    Dim Encoding As System.Text.Encoding
    Dim CodePage As Integer

    Try
      ' StA must already exist at this point, otherwise this call throws and the catch shows the
      ' exception text. A code page of 0 keeps the system default encoding.
      CodePage = StA("En", 1252)
      Encoding = System.Text.Encoding.Default
      If CodePage <> 0 Then Encoding = System.Text.Encoding.GetEncoding(CodePage)

      If IO.File.Exists(_Filename) Then
        Dim StrTxt As String = ""

        ' Read Text without lock
        For i = 1 To 3
          If Not FileInUse(_Filename) Then
            Exit For
          Else : Threading.Thread.Sleep(100)
          End If
        Next
        ' FileShare.ReadWrite lets the file be opened while another process has it open for
        ' writing.
        Using Fs As New FileStream(_Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
          Using Sr As New StreamReader(Fs, Encoding)
            StrTxt = Sr.ReadToEnd
          End Using
        End Using
        ' LF is converted only when no CRLF exists anywhere in the text. For example, "a" LF "b"
        ' becomes "a" CRLF "b", while text that already contains one CRLF is left as it is.
        If StrTxt.IndexOf(ControlChars.CrLf) <= -1 Then
          If StrTxt.IndexOf(ControlChars.Lf) > -1 Then StrTxt = StrTxt.Replace(ControlChars.Lf, ControlChars.CrLf)
        End If
        If StrTxt.IndexOf(ControlChars.NullChar) > -1 Then StrTxt = StrTxt.Replace(ControlChars.NullChar, "")
        TextBox1.Text = StrTxt
      Else
        TextBox1.Text = ""
      End If
    Catch ex As Exception
      ' Errors are shown in the text box itself instead of in a dialog.
      TextBox1.Text = ex.ToString
    End Try
  End Sub

  ''' <summary>
  ''' The result is True only when an existing file cannot be opened exclusively. Any exception
  ''' counts as in use, and a missing file gives False.
  ''' </summary>
  Public Shared Function FileInUse(ByVal strFile As String) As Boolean
    Dim Result As Boolean = False

    If IO.File.Exists(strFile) Then
      Try
        FileInUseSub(strFile)
      Catch
        Result = True
      End Try
    End If
    Return Result
  End Function

  Private Shared Sub FileInUseSub(ByVal strFile As String)
    ' The stream is opened and closed straight away, since only whether the exclusive open
    ' succeeds matters.
    Using Fs As New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.None)
    End Using
  End Sub

  Private Sub PluginCtlTextView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      ' The settings are shared at module level, so only the first control to load creates them
      ' and applies the defaults.
      If StA Is Nothing Then
        StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
        SettingsDefault(StA)
      End If
      Dim Ctl = Me.Controls.Count
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)
    Try
      _frmName = strFrmName
      _ComDocsAppUserDir = strComDocsAppUserDir
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub LoadLayout()
  End Sub

  Public Sub SaveLayout()
    Try
      RmI.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
