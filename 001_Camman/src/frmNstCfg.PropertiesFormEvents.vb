' Acts as the nesting-configuration form's data host for plugins and child controls. Through
' IFrmData it exposes the dataset, database objects, grid, CAM data and plugin services, and it
' binds a binding list or a DataView to grids and controls. CAM files are loaded lazily: the
' objCamFiles getter runs a one-step task whose worker builds CamFiles on a task thread. Load
' builds the services, timer, dataset and DataView, and restores docking, toolbar and grid layouts
' before Shown loads the data. FormClosing saves those layouts and then releases the controls, the
' dataset and the configuration.
Imports System.Data.Common
Imports System.IO
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface

Partial Public Class frmNstCfg
  Inherits Form
  Implements IFrmData

#Region "Properties"

  Public ReadOnly Property NstCfg As clsNstCfg
    Get
      Return mNstCfg
    End Get
  End Property

  ''' <summary>
  ''' Each dictionary getter hands out the form's own dictionary instance, so a caller that adds or
  ''' removes entries changes the form's state directly.
  ''' </summary>
  Public ReadOnly Property CNstSht As Dictionary(Of String, clsNstSht)
    Get
      Return mCNstSht
    End Get
  End Property

  Public ReadOnly Property CNstOrdPrt As Dictionary(Of String, clsNstPrt)
    Get
      Return mCNstOrdPrt
    End Get
  End Property

  Public ReadOnly Property CNstPrt As Dictionary(Of String, clsNstPrt)
    Get
      Return mCNstPrt
    End Get
  End Property

  Public ReadOnly Property CNstPrg As Dictionary(Of String, clsNstPrg)
    Get
      Return mCNstPrg
    End Get
  End Property

  Public ReadOnly Property ObjDs As clsDsNstCfg
    Get
      Return _objDs
    End Get
  End Property

  ''' <summary>
  ''' These getters return the fields exactly as they stand; before Load and ProviderFactoryInit
  ''' have run, the database fields may still be Nothing.
  ''' </summary>
  Public ReadOnly Property dbDc As BrariTroCls Implements IFrmData.dbDc
    Get
      Return _dbDc
    End Get
  End Property

  Public ReadOnly Property DbPf As DbProviderFactory Implements IFrmData.DbPf
    Get
      Return _pf
    End Get
  End Property

  Public ReadOnly Property DbCnn As DbConnection Implements IFrmData.DbCnn
    Get
      Return _cnn
    End Get
  End Property

  Public ReadOnly Property DV As DataView Implements IFrmData.DV
    Get
      Return _dv
    End Get
  End Property

  Public ReadOnly Property BL As MyBindingList
    Get
      Return _bl
    End Get
  End Property

  ''' <summary>
  ''' The binding list takes priority over the DataView. A reassignment happens only when the grid's
  ''' current source is not _bl, so a grid already bound to _bl is left untouched. With _bl Nothing,
  ''' a grid bound to _dv still fails the Equals(_bl) test, so _dv is assigned again on each call.
  ''' </summary>
  Public Sub BlToUg(ByRef ug As UltraGrid)
    If ug.DataSource Is Nothing OrElse Not ug.DataSource.Equals(_bl) Then
      If _bl Is Nothing Then
        ug.DataSource = _dv
      Else
        ug.DataSource = _bl
      End If
    End If
  End Sub

  ''' <summary>
  ''' Binds the control's Text property with formatting enabled, using _bl when present and _dv
  ''' otherwise. Only the first existing binding is compared: when its member already equals
  ''' dataMember nothing changes, otherwise all bindings are cleared and one new binding is added.
  ''' </summary>
  Public Sub BlToCtl(ByRef ctl As Control, ByVal dataMember As String)
    Dim propName As String = "Text"

    If _bl Is Nothing Then
      If ctl.DataBindings.Count = 0 Then
        ctl.DataBindings.Add(propName, _dv, dataMember, True)
      Else
        If Not ctl.DataBindings(0).BindingMemberInfo.BindingMember.Equals(dataMember) Then
          ctl.DataBindings.Clear()
          ctl.DataBindings.Add(propName, _dv, dataMember, True)
        End If
      End If
    Else
      If ctl.DataBindings.Count = 0 Then
        ctl.DataBindings.Add(propName, _bl, dataMember, True)
      Else
        If Not ctl.DataBindings(0).BindingMemberInfo.BindingMember.Equals(dataMember) Then
          ctl.DataBindings.Clear()
          ctl.DataBindings.Add(propName, _bl, dataMember, True)
        End If
      End If
    End If
  End Sub

  Private WithEvents _DlgNstCfgOrdSelNew As dlgNstCfgOrdSelNew
  Private WithEvents _DlgNstCfgOrdSel As dlgNstCfgOrdSel
  Private WithEvents _DlgNstCfgShtSelNew As dlgNstCfgShtSelNew
  Private WithEvents _DlgNstCfgShtSel As dlgNstCfgShtSel
  Private WithEvents _DlgNstCut As dlgNstCut

  Public ReadOnly Property FrmHandle As IntPtr Implements IFrmData.FrmHandle
    Get
      Return Me.Handle
    End Get
  End Property

  ''' <summary>
  ''' A fixed value; nothing in this form changes it.
  ''' </summary>
  Public ReadOnly Property DisplayMode As Integer Implements IFrmData.DisplayMode
    Get
      Return 1
    End Get
  End Property

  Public ReadOnly Property pluginCtlServices As IPluginCtlServices Implements IFrmData.pluginCtlServices
    Get
      Return _pluginCtlServices
    End Get
  End Property

  Public ReadOnly Property pluginDllServices As IPluginDllServices Implements IFrmData.pluginDllServices
    Get
      Return _pluginDllServices
    End Get
  End Property

  Public ReadOnly Property pluginExeServices As IPluginExeServices Implements IFrmData.pluginExeServices
    Get
      Return _pluginExeServices
    End Get
  End Property

  ''' <summary>
  ''' Any exception yields Nothing, including the case where _objDs has not been created yet because
  ''' Load has not run.
  ''' </summary>
  Public ReadOnly Property tableMachine As DataTable Implements IFrmData.tableMachine
    Get
      Try
        Return _objDs.Tables("Machine")
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Each assignment triggers its side effect even when the value does not change: True clears the
  ''' controls, False reloads the displayed data through DataRefresh.
  ''' </summary>
  Public Property InAction() As Boolean Implements IFrmData.InAction
    Get
      Return _InAction
    End Get
    Set(ByVal value As Boolean)
      _InAction = value
      If _InAction Then
        CtrlsClear()
      Else
        DataRefresh()
      End If
    End Set
  End Property

#End Region '  Properties

#Region "CtlFiles and CamData"
  Public ReadOnly Property objUltraGrid As UltraGrid Implements IFrmData.objUltraGrid
    Get
      Return UltraGrid1
    End Get
  End Property

  Public ReadOnly Property objCamData As CamData Implements IFrmData.objCamData
    Get
      Return _objCamData
    End Get
  End Property

  ''' <summary>
  ''' The first read builds the CamFiles through GetCamFiles; if that build leaves the field
  ''' Nothing, the next read tries again.
  ''' </summary>
  Public ReadOnly Property objCamFiles As CamFiles Implements IFrmData.objCamFiles
    Get
      If _objCamFiles Is Nothing Then
        GetCamFiles()
      End If

      Return _objCamFiles
    End Get
  End Property

  ''' <summary>
  ''' Only one load task is expected at a time; a leftover _objTask produces a critical system-modal
  ''' message, and a new task then replaces it.
  ''' </summary>
  Private Sub GetCamFiles()
    If _objCamFiles Is Nothing Then
      If Not _objTask Is Nothing Then
        MsgBox("GetCamFiles", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "TASK")
      End If

      _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_GetCamFiles", "Dateien laden"))
      _objTask.TaskAdd(New Task(Sub() GetCamFilesAction(_objTask)))
      _objTask.Run(Me, clsGlobal.TaskTimeoutCamFiles)
      ' The field can still be Nothing here if the worker did not finish, so the task's error text
      ' is copied only when an object exists.
      If Not _objCamFiles Is Nothing Then
        _objCamFiles.ErrMsg = _objTask.ErrMsg
      End If
      ' Clearing the task lets the next call pass the leftover-task check without the message.
      _objTask = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Runs as the body of the task queued in GetCamFiles and stores its result in _objCamFiles,
  ''' which GetCamFiles reads after Run. The Boolean return is always True.
  ''' </summary>
  Private Function GetCamFilesAction(ByVal objTask As MyTask) As Boolean
    ' Task.CurrentId has a value only inside a running task, so calling this method directly would
    ' throw at .Value.
    Dim intID As Integer = Task.CurrentId.Value
    Dim e As LorvotroProgressChangedEventArgs = Nothing

    If Not objTask Is Nothing Then
      ' The task's progress arguments are looked up by this task's id; this worker sets them to
      ' text mode, with the search mode as the text and a value of 0.
      e = objTask(intID)
      e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
      e.ProgressText = "CamFiles " & clsGlobal.FileSearchMode.ToString
      e.ProgressValue = 0
    End If

    _objCamFiles = New CamFiles(_objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode, objTask, e)

    Return True
  End Function

  ''' <summary>
  ''' These four members give plugins empty defaults ("" or a new empty list) while the file control
  ''' does not exist, so callers never receive Nothing.
  ''' </summary>
  Public Function ctlFilesActiveFile() As String Implements PluginIface.IFrmData.ctlFilesActiveFile
    If _CtlFiles Is Nothing Then
      Return ""
    Else
      Return _CtlFiles.ActiveCamFile2
    End If
  End Function

  Public Function ctlFilesActiveItem() As String Implements PluginIface.IFrmData.ctlFilesActiveItem
    If _CtlFiles Is Nothing Then
      Return ""
    Else
      Return _CtlFiles.ActiveItem
    End If
  End Function

  Public Function ctlFilesSelFiles() As List(Of String) Implements PluginIface.IFrmData.ctlFilesSelFiles
    If _CtlFiles Is Nothing Then
      Return New List(Of String)
    Else
      Return _CtlFiles.SelFiles
    End If
  End Function

  Public Function ctlFilesSelFilesWithZip() As List(Of String) Implements PluginIface.IFrmData.ctlFilesSelFilesWithZip
    If _CtlFiles Is Nothing Then
      Return New List(Of String)
    Else
      Return _CtlFiles.SelFilesWithZip
    End If
  End Function

#End Region ' CtlFiles and CamData

#Region "Plugin"
  ''' <summary>
  ''' All arguments pass straight to clsUTbsMng. The ByRef dictionaries and service references let
  ''' that call replace the caller's objects.
  ''' </summary>
  Public Sub PluginInit(ByRef dUT As Dictionary(Of String, cUT), _
                        ByRef dUB As Dictionary(Of String, cUB), _
                        ByRef dURT As Dictionary(Of String, cURT), _
                        ByRef objPluginCtlServices As IPluginCtlServices, _
                        ByRef objPluginDllServices As IPluginDllServices, _
                        ByRef objPluginExeServices As IPluginExeServices, _
                        ByVal intShow As Integer, _
                        ByVal lstCtl As List(Of String), _
                        ByVal lstDll As List(Of String), _
                        ByVal lstExe As List(Of String)) Implements PluginIface.IFrmData.PluginInit

    clsUTbsMng.PluginInit(dUT, dUB, dURT, _
                          objPluginCtlServices, objPluginDllServices, objPluginExeServices, _
                          intShow, lstCtl, lstDll, lstExe)

  End Sub

  Public Sub PluginLocalize(ByRef objTbsMng As UltraToolbarsManager, _
                            ByRef objPluginCtlServices As IPluginCtlServices, _
                            ByRef objPluginDllServices As IPluginDllServices, _
                            ByRef objPluginExeServices As IPluginExeServices) Implements PluginIface.IFrmData.PluginLocalize

    clsUTbsMng.PluginLocalize(objTbsMng, objPluginCtlServices, objPluginDllServices, objPluginExeServices)

  End Sub
#End Region ' Plugin

#Region "ModalDialog"
  ''' <summary>
  ''' Returns a new instance on each call, so callers do not share exchange state.
  ''' </summary>
  Public Function ObjDataExchange() As JalleLia.IClsDataExchange Implements IFrmData.ObjDataExchange
    Return New ClsDataExchange
  End Function

#End Region ' ModalDialog

#Region "Form"

  ''' <summary>
  ''' Layouts are saved unless a global removal flag is set and saving is enabled. Any exception is
  ''' shown in a message box and closing is not cancelled. The cleanup calls follow the saves
  ''' because they remove controls and dispose the dataset.
  ''' </summary>
  Private Sub frmNstCfg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      If Not clsGlobal.bolLayoutRemove Then
        If clsGlobal.LayoutSave Then
          ' Save Layout
          ' DockManager
          Dim strFullFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
          UltraDockManager1.SaveAsXML(strFullFilename)

          ' ToolBars
          strFullFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
          UltraToolbarsManager1.SaveAsXml(strFullFilename, True)

          ' Grid
          strFullFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
          UltraGrid1.DisplayLayout.SaveAsXml(strFullFilename)
        End If
      End If

      CtrlsRemove()
      _objDs.Dispose()
      NstCfgDel()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, Nothing)
    End Try
  End Sub

  Private Sub frmNstCfg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      ' ***** Form ***** '
      Me.WindowState = FormWindowState.Maximized
      UltraGrid1.Text = ""
      Me.Icon = clsGlobal.Rm.GetIcon("ToolfrmNstCfg")
      ' ***** Form ***** '

      ' ***** Host earlier ***** '
      _WsId = Environment.MachineName.ToUpper
      _UserId = EvteVik.EvteVik.Username.ToUpper
      ' ***** Host earlier ***** '

      Me._NstCfgShtNewRel = clsGlobal.StA("NstCfgShtNewRel", 0)
      Me._NstOffsetMode = clsGlobal.StA("NstOffsetMode", clsPGAllUsersSettings.enumNstOffsetMode.Offset)

      _pluginCtlServices = New PluginCtlServices
      With _pluginCtlServices
        ' The plugin-info lists are filled with a filter list holding the single value 4; the DLL
        ' services get no such fill call.
        .FillPluginCtlInfos(New List(Of Integer)(New Integer() {4}))
      End With

      _pluginDllServices = New PluginDllServices

      _pluginExeServices = New PluginExeServices
      With _pluginExeServices
        .FillPluginExeInfos(New List(Of Integer)(New Integer() {4}))
      End With

      With TimerUpdate
        .Stop()
        ' The interval defaults to 500 and is kept at 1 or more, since a timer interval must be
        ' positive; a setting of 0 or -20 becomes 1.
        Dim timerUpdateInterval As Integer = clsGlobal.StA("DataTimerUpdateInterval", 500)
        If timerUpdateInterval <= 0 Then
          timerUpdateInterval = 1
        End If
        .Interval = timerUpdateInterval
      End With

      ' ***** DatabaseCtrl ***** '
      ' DbClass and DbConnection
      ProviderFactoryInit()
      _objDataEdit = New clsDataEdit

      ' DataSet
      _objDs = New clsDsNstCfg
      _objDs.Localize()
      ' The DataView starts on NestCfgOrd rows whose Filename is null; BlToUg and BlToCtl fall
      ' back to it when no binding list is set.
      _dv = New DataView(_objDs.Tables("NestCfgOrd"))
      _dv.RowFilter = "Filename Is Null"

      ' ***** DatabaseCtrl ***** '

      ' ***** UltraDockManager ***** '
      UltraDockManagerInit()
      ' ***** UltraDockManager ***** '

      ' ***** UltraToolbarsManager ***** '
      UltraTbsMngInit()
      ' ***** UltraToolbarsManager ***** '

      ' ***** StatusStrip ***** '
      StatusStripInit()
      ' ***** StatusStrip ***** '

      ' ***** UltraGrid ***** '
      If Not UltraGridInit() Then
        ResetLayoutUg2(False)
      End If

      UltraGridColInit()
      ' ***** UltraGrid ***** '

      ' ***** Add Controls ***** '
      FormLocalize()
      ' ***** Add Controls ***** '
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, Nothing)
    End Try
  End Sub

  Private Sub frmNstCfg_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    ' Loads the machines and this workstation's NestCfg row (inserted when missing) with the
    ' adapters that DataUpdate and the selection dialogs need.
    DataLoad()
  End Sub
#End Region

#Region "UltraDockmanager"
  ''' <summary>
  ''' Restores the docking layout saved at closing; when no such file exists, only the drag window
  ''' style is set.
  ''' </summary>
  Private Sub UltraDockManagerInit()
    Try
      UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

      Dim strFullFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
      If File.Exists(strFullFilename) Then
        UltraDockManager1.LoadFromXML(strFullFilename)
      Else
        UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, Nothing)
    End Try
  End Sub
#End Region ' UltraDockmanager

End Class
