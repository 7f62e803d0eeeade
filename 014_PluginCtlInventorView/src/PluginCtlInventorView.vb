' Hosts a COM ActiveX control, chosen by a ProgId from the all-user settings, inside a user
' control and passes it the current file. On load it builds the shared settings and puts a folder
' derived from a COM server's install path on the process PATH. It then creates the ActiveX
' wrapper docked to fill the control, or shows an error label if that fails. Afterwards the
' Filename setter drives the control through late-bound property calls by name, while Plugin sets
' the host, plugin, file, parameter and id from outside.
Imports MelneNor
Imports EvteVik.EvteVik

Partial Public Class PluginCtlInventorView

  Private myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
  Private myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing

  Private _Filename As String
  Private _Parameter As String
  Private _Id As String

  Private _ProgId As String = ""

  'ProgId für das embedded control.
  Dim _type As System.Type

  Private WithEvents _axCtrl As AxControl
  Private _frmName As String = ""
  Private _ComDocsAppUserDir As String = ""

  Public Property PluginHost As PluginIface.PluginCtlIface.IPluginHost
    Get
      Return myHost
    End Get
    Set(value As PluginIface.PluginCtlIface.IPluginHost)
      myHost = value
    End Set
  End Property

  Public Property Plugin As PluginIface.PluginCtlIface.IPlugin
    Get
      Return myPlugin
    End Get
    Set(value As PluginIface.PluginCtlIface.IPlugin)
      myPlugin = value
    End Set
  End Property

  Public Property Filename() As String
    Get
      Return _Filename
    End Get
    Set(ByVal value As String)
      _Filename = value
      ' Clearing before assigning means the control receives a change even when the same existing
      ' path is set twice; a missing file only clears it.
      If FileExists(_Filename) Then
        AxControlProperty("Filename") = ""
        AxControlProperty("Filename") = _Filename
      Else
        AxControlProperty("Filename") = ""
      End If
    End Set
  End Property

  Public Property Parameter() As String
    Get
      Return _Parameter
    End Get
    Set(ByVal value As String)
      _Parameter = value
    End Set
  End Property

  Public Property Id As String
    Get
      Return _Id
    End Get
    Set(value As String)
      _Id = value
    End Set
  End Property

  'Load-Ereignis.
  Private Sub PluginCtlInventorView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      'LoadAxControl kann zweimal aufgerufen werden. Deshalb nur einen Aufruf zulassen.
      If Me.Controls.Count = 1 Then Exit Sub
      'Settings initialisieren.
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile())
      ' Settings must exist before LoadAxControl, which reads the ProgId from them, and PATH is
      ' adjusted before the control is created.
      Call clsGlobal.SettingsDefault(clsGlobal.StA)
      SetEnvironmentVariableInvPath()
      'AxControl laden.
      LoadAxControl()
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "PluginCtlInventorView_Load")
    End Try

  End Sub

  Private Sub LoadAxControl()
    _ProgId = clsGlobal.StA.Item("ProgId", "")
    Try
      'Component erzeugen und Initialisieren.
      _type = System.Type.GetTypeFromProgID(_ProgId, True)
      ' AxHost takes the CLSID as a string, here the GUID of the COM type resolved from the
      ' ProgId.
      _axCtrl = New PluginCtlInventorView.AxControl(_type.GUID.ToString())
      _axCtrl.Enabled = True
      _axCtrl.Name = "axCtrl"
      _axCtrl.TabIndex = 0
      _axCtrl.Dock = DockStyle.Fill
      _axCtrl.Visible = True
      Try
        ' If adding fails, the control is removed and the exception rethrown, so the outer handler
        ' clears _axCtrl and shows the error label.
        Me.Controls.Add(_axCtrl)
      Catch ex As Exception
        Me.Controls.Remove(_axCtrl)
        Throw
      End Try
    Catch ex As Exception
      ' With _axCtrl Nothing, later AxControlMethod and AxControlProperty calls return without
      ' doing anything.
      _axCtrl = Nothing
      ErrorLabelAdd(_ProgId & vbNewLine & ex.Message)
    End Try
  End Sub

  Private Sub ErrorLabelAdd(ByVal msg As String)
    Try
      Dim Label As New Label
      Label.Text = msg
      Label.Visible = True
      Label.AutoSize = False
      Label.TextAlign = ContentAlignment.MiddleCenter
      Label.Dock = DockStyle.Fill
      Me.Controls.Add(Label)
    Catch ex As Exception
    End Try

  End Sub

  'Aufruf einer Methode des COMs.
  Private Sub AxControlMethod(ByVal name As String, ByVal args() As Object)
    Try
      If _axCtrl Is Nothing Then Exit Sub
      ' Late-bound call by member name on the object from GetOcx, using the type resolved at load.
      _type.InvokeMember(name, System.Reflection.BindingFlags.InvokeMethod, Nothing, _axCtrl.GetOcx(), args)
      Exit Sub
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlMethod/" & name)
    End Try
  End Sub

  'Aufruf einer Property der COMs.
  Private Property AxControlProperty(ByVal name As String) As Object
    Get
      Try
        If _axCtrl Is Nothing Then Return Nothing
        ' Returns Nothing both when no control is loaded and when the call fails, so callers
        ' cannot tell these from a real Nothing value.
        Return _type.InvokeMember(name, System.Reflection.BindingFlags.GetProperty, Nothing, _axCtrl.GetOcx(), New Object() {})
      Catch ex As Exception
        MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)
        Return Nothing
      End Try
    End Get
    Set(ByVal value As Object)
      Try
        If _axCtrl Is Nothing Then Exit Property
        Dim args() As Object = {value}
        _type.InvokeMember(name, System.Reflection.BindingFlags.SetProperty, Nothing, _axCtrl.GetOcx(), args)
      Catch ex As Exception
        MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)
      End Try
    End Set
  End Property

  Public Sub New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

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
      clsGlobal.RmI.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Inventor Pfad scannen. Wird kein Eintrag gefunden wird dieser zur Umgebungsvariable Path hinzügefügt.
  ''' </summary>
  Private Sub SetEnvironmentVariableInvPath()
    Try
      'Pfadermittlung.
      Dim InvApprenticeServer As Object = CreateObject("Inventor.ApprenticeServer")
      ' The trailing and repeated backslashes are stripped so the EndsWith and equality checks
      ' below compare normalized paths.
      Dim InvBasePath As String = PathPurge(InvApprenticeServer.InstallPath)
      Dim pos As Integer = InvBasePath.IndexOf("Inventor", StringComparison.CurrentCultureIgnoreCase)
      If pos = -1 Then Throw New Exception(clsGlobal.RmI.GetString("Err_SetEnvironmentVariableInvPath", "Der Inventor-Pfad: '{0}' kann nicht in die Umgebungsvariable PATH eingetragen werden!", InvBasePath))
      ' The prefix runs up to and including the first case-insensitive match of the search word;
      ' any PATH entry starting with it counts as part of the same install.
      Dim invPathIndicator As String = InvBasePath.Substring(0, pos + "Inventor".Length)
      ' A 64-bit process gets Bin appended; a 32-bit process ends in Bin32, so C:\X becomes
      ' C:\X\Bin\Bin32, C:\X\Bin becomes C:\X\Bin\Bin32, and C:\X\Bin32 stays as is.
      If Common.Is64BitApp() Then
        If Not InvBasePath.EndsWith("\Bin", StringComparison.CurrentCultureIgnoreCase) Then
          InvBasePath = IO.Path.Combine(InvBasePath, "Bin")
        End If
      Else
        If Not InvBasePath.EndsWith("\Bin", StringComparison.CurrentCultureIgnoreCase) And
           Not InvBasePath.EndsWith("\Bin32", StringComparison.CurrentCultureIgnoreCase) Then
          InvBasePath = IO.Path.Combine(InvBasePath, "Bin")
        End If
        If Not InvBasePath.EndsWith("\Bin32", StringComparison.CurrentCultureIgnoreCase) Then
          InvBasePath = IO.Path.Combine(InvBasePath, "Bin32")
        End If
      End If

      'PATH-Pfade scannen. Wenn InvBasePath nicht enthalten ist, dann zufügen.
      Dim CurrentPATH As String = Environment.GetEnvironmentVariable("PATH")
      Dim PATHList As List(Of String) = CurrentPATH.Split(IO.Path.PathSeparator).ToList
      Dim foundListEq As New List(Of String)
      Dim foundListExt As New List(Of String)
      ' Entries with the prefix are split into exact matches of the target, compared
      ' case-insensitively, and other folders under the same prefix.
      For Each Item As String In PATHList
        If Item.StartsWith(invPathIndicator, StringComparison.CurrentCultureIgnoreCase) Then
          If Item.ToLower = InvBasePath.ToLower Then
            foundListEq.Add(Item)
          Else
            foundListExt.Add(Item)
          End If
        End If
      Next
      'wenn foundListEq.count=0 und foundListExt.count=0 then foundListEq.add(InvBasePath)
      'Eintrag gefunden, nur kein Treffer, entfernen und zufügen.
      'wenn foundListEq.count=0 und foundListExt.count>0 then remove(foundListExt.item) und foundListEq.add(InvBasePath)
      Dim newPATH As String = ""
      ' Four outcomes: only exact matches leaves PATH alone; no matches appends the target; only
      ' other folders removes them and appends the target; both removes the other folders and
      ' keeps the existing exact entry where it is.
      If foundListEq.Count > 0 And foundListExt.Count = 0 Then Exit Sub
      If foundListEq.Count = 0 And foundListExt.Count = 0 Then
        newPATH = CurrentPATH & IO.Path.PathSeparator & InvBasePath
      ElseIf foundListEq.Count = 0 And foundListExt.Count > 0 Then
        For Each item As String In foundListExt
          ' List.Remove drops the first equal string, and foundListExt holds one element per
          ' occurrence, so repeated entries are all removed.
          PATHList.Remove(item)
        Next
        newPATH = String.Join(IO.Path.PathSeparator, PATHList) & IO.Path.PathSeparator & InvBasePath
      ElseIf foundListEq.Count > 0 And foundListExt.Count > 0 Then
        For Each item As String In foundListExt
          PATHList.Remove(item)
        Next
        newPATH = String.Join(IO.Path.PathSeparator, PATHList)
      End If
      Environment.SetEnvironmentVariable("PATH", newPATH)
    Catch ex As Exception
      ' Any failure, including a COM server that cannot be created, is shown and swallowed, so
      ' Load still goes on to create the ActiveX control.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>Reduziert Mehrfach-Backslashes auf einen einzelnen Backslash.</summary>
  ''' <param name="path">Gibt den zu bereinigenden Pfad an.</param>
  ''' <returns>Gibt den bereinigten Pfad zurück.</returns>
  Private Function PathPurge(ByVal path As String) As String
    Try
      'Ggf. letzten Backslash weg.
      While path.EndsWith("\")
        path = path.Substring(0, path.Length - 1)
      End While
      'Mehrfacheinträge.
      If path.Length > 2 Then
        Dim driveletter As String = path.Substring(0, 2)
        Dim rest As String = path.Substring(2)
        ' Loops because a single Replace pass turns three backslashes into two, not one.
        While rest.IndexOf("\\") > -1
          rest = rest.Replace("\\", "\")
        End While
        Return driveletter & rest
      End If
      Return path
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Class AxControl
    Inherits Windows.Forms.AxHost
    Public Sub New(ByVal strCLSID As String)
      MyBase.New(strCLSID)
    End Sub
  End Class

End Class
