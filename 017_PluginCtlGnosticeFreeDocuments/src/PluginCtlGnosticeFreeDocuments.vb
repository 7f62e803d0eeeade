' Hosts a document viewer together with a zoom context menu and keeps zoom state in sync between
' the menu controls, the viewer and the user settings file. Assigning Filename drives LoadData,
' which reloads the viewer, applies the current zoom and sends feedback to the host. Init fills
' the zoom-mode list and must run before LoadLayout, which restores the saved mode by matching
' item values. SaveLayout writes the state back. _ZoomMode and _ZoomPercent are the shared state,
' read by Zoom and written by the menu handlers and the layout methods.
Imports MelneNorSettings
Imports EvteVik
Imports PluginIface.PluginCtlIface

Public Class PluginCtlGnosticeFreeDocuments

  Private myHost As IPluginHost = Nothing
  Private myPlugin As IPlugin = Nothing
  Private _Filename As String
  Private _Parameter As String
  Private _Id As String
  ''' <summary>
  ''' Zoom mode codes are the item values 0, 1, 2 and 4; 2 is the fit-width item.
  ''' </summary>
  Private _ZoomMode As Integer = 2 ' default
  Private _ZoomPercent As Integer = 100
  Private _frmName As String = ""
  Private _ComDocsAppUserDir As String = ""

  Public Property PluginHost As IPluginHost
    Get
      Return myHost
    End Get
    Set(ByVal value As IPluginHost)
      myHost = value
    End Set
  End Property

  Public Property Plugin As IPlugin
    Get
      Return myPlugin
    End Get
    Set(ByVal value As IPlugin)
      myPlugin = value
    End Set
  End Property

  Public Property Filename As String
    Get
      Return _Filename
    End Get
    Set(ByVal value As String)
      _Filename = value
      ' Reloads on every assignment, even when the same name is assigned again.
      LoadData()
    End Set
  End Property

  Public Property Parameter As String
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
    Set(ByVal value As String)
      _Id = value
    End Set
  End Property
  Private Property ZoomPercent() As Integer
    Get
      Try
        Return _ZoomPercent
      Catch ex As Exception
        _ZoomPercent = 100
        Return _ZoomPercent
      End Try
    End Get
    Set(ByVal value As Integer)
      Try
        _ZoomPercent = value
        ' Writing the text raises TextChanged, which parses the value back and reapplies the zoom.
        tsZoomPercent.Text = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Private Sub LoadData()
    Try
      ' Closing first means an empty or Nothing filename leaves the viewer blank rather than
      ' showing the previous document.
      DocumentViewer1.CloseDocument()
      If Not String.IsNullOrEmpty(_Filename) Then
        ' Start service by loading the pdf in gnostice reader
        DocumentViewer1.LoadDocument(_Filename, "")

        Dim b As Boolean = DocumentViewer1.IsDocumentLoaded

        Zoom()

        ' Notifies the host with "WebFocus" after each successful load; this needs PluginHost and
        ' Plugin to be set beforehand.
        myHost.Feedback(myPlugin, New PluginEventArgs("WebFocus", myPlugin))
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub PluginCtlGnosticeFreeDocuments_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      Dim intcount As Integer = Me.Controls.Count

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#Region "Layout"

  Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)
    Try
      _frmName = strFrmName
      _ComDocsAppUserDir = strComDocsAppUserDir

      '-----------------------------------
      If (clsGlobal.StA Is Nothing) Then
        ' Try to open setting file, if not exist create one, if fails use default
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
        ' Runs only while StA is Nothing, so the settings file is opened and defaulted once per
        ' process.
        clsGlobal.SettingsDefault(clsGlobal.StA)
      End If

      Gnostice.Documents.Framework.ActivateLicense("YOUR-GNOSTICE-LICENSE-KEY")
      '-----------------------------------

      With tsZoomMode
        ' Clearing the list sets the selection to -1, which the SelectedIndexChanged handler
        ' ignores.
        .ComboBox.Items.Clear()
        .ComboBox.Items.Add(New ComboBoxItem(0, clsGlobal.RmI.GetString("ZoomMode_ActualSize", "ActualSize")))      ' Actual size
        .ComboBox.Items.Add(New ComboBoxItem(1, clsGlobal.RmI.GetString("ZoomMode_FitPage", "FitPage")))            ' Fit page
        .ComboBox.Items.Add(New ComboBoxItem(2, clsGlobal.RmI.GetString("ZoomMode_FitWidth", "FitWidth")))          ' Fit width 
        .ComboBox.Items.Add(New ComboBoxItem(4, clsGlobal.RmI.GetString("ZoomMode_CustomZoomPercent", "CustomZoomPercent")))  ' Custom zoom value
        ' Index 2 holds value 2 (fit width), but index 3 holds value 4, so indexes and mode codes
        ' differ for the custom entry.
        .SelectedIndex = 2 ' default value
      End With

      ZoomPercent = 100 'default user value
      '-----------------------------------
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub LoadLayout()
    Try
      If clsGlobal.StU Is Nothing Then clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

      ' The values are read as stored under keys prefixed with the control's Name, with 100 and 2
      ' as defaults when missing.
      _ZoomPercent = clsGlobal.StU(Name & "_tsZoomPercent_Text", 100)
      _ZoomMode = clsGlobal.StU(Name & "_tsZoomMode_SelectedIndex", 2)

      ' Setting the text fires TextChanged, which reapplies zoom using the freshly loaded
      ' _ZoomMode.
      tsZoomPercent.Text = _ZoomPercent

      ' Matches on ValueMember, not position: a stored 4 selects the custom item at index 3. If
      ' Init has not filled the list, no item matches and only _ZoomMode keeps the stored value.
      For Each i As ComboBoxItem In tsZoomMode.Items
        If i.ValueMember = _ZoomMode Then
          tsZoomMode.SelectedItem = i
          Exit For
        End If
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  Public Sub SaveLayout()
    Try
      ' Zoom state is written only when the host enabled layout saving in Initialize and the user
      ' settings object exists; missing string resources are saved either way.
      If clsGlobal.LayoutSave Then
        If Not clsGlobal.StU Is Nothing Then
          clsGlobal.StU(Name & "_tsZoomPercent_Text", Nothing) = ZoomPercent
          ' Despite the key name, this stores the mode code, which LoadLayout then matches against
          ' item values.
          clsGlobal.StU(Name & "_tsZoomMode_SelectedIndex", Nothing) = _ZoomMode
          clsGlobal.StU.Save()
        End If
      End If

      clsGlobal.RmI.SaveMissingStrResources()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

#End Region

#Region "Context"
  Private Sub Zoom()
    Try
      With DocumentViewer1.Zoom
        .ZoomMode = _ZoomMode
        ' The percentage is applied only in custom mode (4); in the other modes the viewer sizes
        ' the page itself.
        If _ZoomMode = 4 Then .ZoomPercent = _ZoomPercent
      End With
    Catch ex As Exception
      ' ignore can get an error: Specified method is not supported
    End Try
  End Sub

  Private Sub DocumentViewer1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DocumentViewer1.MouseWheel
  End Sub

  Private Sub tsZoomMode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tsZoomMode.KeyDown
    If e.KeyCode = Windows.Forms.Keys.Enter Then
      ' Enter confirms the typed value by closing the context menu.
      ContextMenuStrip1.Close()
    End If
  End Sub
  Private Sub tsZoomPercent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tsZoomPercent.KeyDown
    If e.KeyCode = Windows.Forms.Keys.Enter Then
      ContextMenuStrip1.Close()
    End If
  End Sub

  Private Sub tsZoomMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsZoomMode.SelectedIndexChanged
    Try
      ' Ignores the -1 selection raised while the list is cleared.
      If tsZoomMode.SelectedIndex = -1 Then Return
      _ZoomMode = tsZoomMode.SelectedItem.ValueMember
      Zoom()
      ' The menu stays open for custom mode so the user can type a percentage next.
      If _ZoomMode <> 4 Then ContextMenuStrip1.Close()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub tsZoomPercent_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsZoomPercent.TextChanged
    Try
      ' Blank text is skipped so a half-edited field does not reset the zoom.
      If tsZoomPercent.Text.Trim.Length = 0 Then Return
      ' Val reads the leading number and Abs drops a minus sign: "150%" gives 150, "-80" gives 80
      ' and "abc" gives 0.
      _ZoomPercent = Math.Abs(Val(tsZoomPercent.Text))
      Zoom()
    Catch ex As Exception
    End Try
  End Sub


#End Region

  Private Sub PluginCtlGnosticeFreeDocuments_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
    Try
      ' Releases the open document when the control's window handle is destroyed; errors are
      ' swallowed.
      DocumentViewer1.CloseDocument()
    Catch ex As Exception
    End Try
  End Sub

  Friend Class ComboBoxItem
    ' Use as ComboBox item

    Public Sub New(ByVal intValueMember As Integer, ByVal strDisplayMember As String)
      _ValueMember = intValueMember
      _DisplayMember = strDisplayMember
    End Sub

    Private _ValueMember As Integer
    Public Property ValueMember() As Integer
      Get
        Return _ValueMember
      End Get
      Set(ByVal value As Integer)
        _ValueMember = value
      End Set
    End Property

    Private _DisplayMember As String
    Public Property DisplayMember() As String
      Get
        Return _DisplayMember
      End Get
      Set(ByVal value As String)
        _DisplayMember = value
      End Set
    End Property

    Public Overrides Function ToString() As String
      ' The combo box shows this text, for example "4 - CustomZoomPercent".
      Return _ValueMember.ToString & " - " & _DisplayMember
    End Function
  End Class

End Class
