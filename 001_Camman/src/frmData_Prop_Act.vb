' Exposes the form's data, database objects, grid and plug-in services to plug-ins through
' IFrmData, and binds grids and controls to the form's data. Grids and controls are bound to the
' binding list _bl when one exists, and to the data view _dv otherwise. Setting DataReadOnly first
' ends any pending edit in the grid, the child panes and the plug-in panes, then switches them all
' to the new mode. The form's data type is taken from the form's own name. The file list is built
' on first access by a worker task shown in a dialog.
Option Compare Text
Option Explicit On

Imports JalleLia.CamData

Imports PluginIface
Imports System.Data.Common
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class frmData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

#Region "Prop/Act"
  '* Form/User Properties/Actions

#Region "IFrmData"
  Public ReadOnly Property FrmHandle() As IntPtr Implements IFrmData.FrmHandle
    Get
      ' Reading Handle makes WinForms create the window handle if it does not exist yet, so this
      ' property can force handle creation.
      Return Me.Handle
    End Get
  End Property

  Public ReadOnly Property DisplayMode() As Integer Implements IFrmData.DisplayMode
    Get
      ' This form always reports display mode 0.
      Return 0
    End Get
  End Property


  Public ReadOnly Property pluginCtlServices() As IPluginCtlServices Implements IFrmData.pluginCtlServices
    Get
      Return _pluginCtlServices
    End Get
  End Property


  Public ReadOnly Property pluginDllServices() As IPluginDllServices Implements IFrmData.pluginDllServices
    Get
      Return _pluginDllServices
    End Get
  End Property


  Public ReadOnly Property pluginExeServices() As IPluginExeServices Implements IFrmData.pluginExeServices
    Get
      Return _pluginExeServices
    End Get
  End Property


  Public ReadOnly Property tableMachine() As DataTable Implements IFrmData.tableMachine
    Get
      ' A missing table gives Nothing from the name indexer, and a dataset that is not yet set
      ' throws, which the Catch turns into Nothing. Callers therefore get Nothing in both cases.
      Try
        Return _objDs.Tables("Machine")
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  Public Property InAction() As Boolean Implements IFrmData.InAction
    Get
      Return _InAction
    End Get
    Set(ByVal value As Boolean)
      ' The field is stored before the controls are cleared or refreshed, so code reached from
      ' CtrlsClear or DataRefresh already sees the new state.
      _InAction = value
      If _InAction Then
        CtrlsClear()
      Else
        ' DataRefresh runs before the bindings are read again, so the panes pick up the refreshed
        ' record. This branch uses _pluginCtlServices without a null check, and each pane's
        ' MainInterface must be a Control or the cast throws.
        DataRefresh()
        ' CtrlsClear gave the plug-in panes their caption as Text: bound panes read the record's value again.
        For Each kvp As KeyValuePair(Of String, PluginCtl) In _pluginCtlServices.PluginCtls
          For Each b As Binding In CType(kvp.Value.Instance.MainInterface, Control).DataBindings
            b.ReadValue()
          Next
        Next
      End If
    End Set
  End Property

  Public ReadOnly Property dbDc() As BrariTro.BrariTroCls Implements IFrmData.dbDc
    Get
      Return _dbDc
    End Get
  End Property

  Public ReadOnly Property DbPf() As System.Data.Common.DbProviderFactory Implements IFrmData.DbPf
    Get
      Return _pf
    End Get
  End Property

  Public ReadOnly Property DbCnn() As System.Data.Common.DbConnection Implements IFrmData.DbCnn
    Get
      Return _cnn
    End Get
  End Property

  Public ReadOnly Property DV() As Data.DataView Implements IFrmData.DV
    Get
      Return _dv
    End Get
  End Property

  Public ReadOnly Property BL() As MelneNor.MyBindingList
    Get
      Return _bl
    End Get
  End Property

  ''' <summary>
  ''' When _bl exists, the data source is replaced only if it is not already _bl. When _bl is
  ''' Nothing, the comparison with _bl never matches, so _dv is assigned again on every call.
  ''' </summary>
  Public Sub BlToUg(ByRef ug As UltraGrid)
    If ug.DataSource Is Nothing OrElse Not ug.DataSource.Equals(_bl) Then
      If _bl Is Nothing Then ug.DataSource = _dv Else ug.DataSource = _bl
    End If
  End Sub
  ''' <summary>
  ''' Binds the control's Text property to dataMember, with formatting enabled, on _bl or, when _bl
  ''' is Nothing, on _dv. Only the first binding is checked, and only by member name. If that name
  ''' already equals dataMember, the binding is kept even if it points at the other source.
  ''' Otherwise every binding on the control is cleared and replaced with one new binding.
  ''' </summary>
  Public Overloads Sub BlToCtl(ByRef ctl As Control, ByVal dataMember As String)
    If _bl Is Nothing Then
      If ctl.DataBindings.Count = 0 Then
        ctl.DataBindings.Add("Text", _dv, dataMember, True)
      ElseIf ctl.DataBindings.Item(0).BindingMemberInfo.BindingMember.Equals(dataMember) Then
      Else
        ctl.DataBindings.Clear()
        ctl.DataBindings.Add("Text", _dv, dataMember, True)
      End If
    Else
      If ctl.DataBindings.Count = 0 Then
        ctl.DataBindings.Add("Text", _bl, dataMember, True)
      ElseIf ctl.DataBindings.Item(0).BindingMemberInfo.BindingMember.Equals(dataMember) Then
      Else
        ctl.DataBindings.Clear()
        ctl.DataBindings.Add("Text", _bl, dataMember, True)
      End If
    End If
  End Sub

  Public Function ctlFilesActiveFile() As String Implements IFrmData.ctlFilesActiveFile
    ' When no file control exists, these functions return an empty string or a new empty list, so
    ' callers never get Nothing from this branch.
    If _CtlFiles Is Nothing Then Return "" Else Return _CtlFiles.ActiveCamFile2
  End Function
  Public Function ctlFilesActiveItem() As String Implements IFrmData.ctlFilesActiveItem
    If _CtlFiles Is Nothing Then Return "" Else Return _CtlFiles.ActiveItem
  End Function
  Public Function ctlFilesSelFiles() As List(Of String) Implements IFrmData.ctlFilesSelFiles
    If _CtlFiles Is Nothing Then Return New List(Of String) Else Return _CtlFiles.SelFiles
  End Function
  Public Function ctlFilesSelFilesWithZip() As List(Of String) Implements IFrmData.ctlFilesSelFilesWithZip
    If _CtlFiles Is Nothing Then Return New List(Of String) Else Return _CtlFiles.SelFilesWithZip
  End Function

  Public Sub PluginInit(ByRef dUT As Dictionary(Of String, MelneNor.cUT), ByRef dUB As Dictionary(Of String, MelneNor.cUB), ByRef dURT As Dictionary(Of String, MelneNor.cURT),
                        ByRef objPluginCtlServices As IPluginCtlServices, ByRef objPluginDllServices As IPluginDllServices, ByRef objPluginExeServices As IPluginExeServices, intShow As Integer,
                        ByVal lstCtl As List(Of String), lstDll As List(Of String), lstExe As List(Of String)) Implements IFrmData.PluginInit
    ' The call is passed on unchanged to the toolbar manager class, which does the actual plug-in
    ' setup and localization.
    Call clsUTbsMng.PluginInit(dUT, dUB, dURT, objPluginCtlServices, objPluginDllServices, objPluginExeServices, intShow, lstCtl, lstDll, lstExe)
  End Sub
  Public Sub PluginLocalize(ByRef objTbsMng As UltraToolbarsManager, ByRef objPluginCtlServices As IPluginCtlServices, ByRef objPluginDllServices As IPluginDllServices, ByRef objPluginExeServices As IPluginExeServices) Implements IFrmData.PluginLocalize
    Call clsUTbsMng.PluginLocalize(objTbsMng, objPluginCtlServices, objPluginDllServices, objPluginExeServices)
  End Sub

  Public Function ObjDataExchange() As JalleLia.IClsDataExchange Implements IFrmData.ObjDataExchange
    ' Each call returns a new, separate exchange object, so no state is shared between callers.
    Return New ClsDataExchange
  End Function

#End Region


#Region "Properties"

  Public ReadOnly Property objNcDataFormType() As JalleLia.enumCamDataType
    Get
      Return _objNcDataFormType
    End Get
  End Property
  Private Sub SetNcDataFormType()
    Try
      ' The type comes from the second "_"-separated part of the form name, e.g. "frmData_Prt"
      ' gives Prt. "All" and unmatched names give All. A name without "_" throws,
      ' and the exception is rethrown.
      Dim strTypeName As String = (Me.Name.Split("_"c))(1).ToLower
      If strTypeName = "All".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.All
      ElseIf strTypeName = "Asm".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Asm
      ElseIf strTypeName = "Elc".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Elc
      ElseIf strTypeName = "Ord".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Ord
      ElseIf strTypeName = "Prg".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Prg
      ElseIf strTypeName = "Prt".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Prt
      ElseIf strTypeName = "Sht".ToLower Then
        _objNcDataFormType = JalleLia.enumCamDataType.Sht
      Else
        _objNcDataFormType = JalleLia.enumCamDataType.All
      End If
    Catch ex As Exception
      ' A bare Throw rethrows the original exception with its stack trace intact.
      Throw
    End Try
  End Sub

  ' SPS2
  'Nodes.Bind neu
  Public ReadOnly Property objDs() As JalleLia.DsNcData
    Get
      Return _objDs
    End Get
  End Property

  Public ReadOnly Property objDsDropDown() As System.Data.DataSet
    Get
      Return _objDsDropDown
    End Get
  End Property

  Public ReadOnly Property colUDropDown() As System.Windows.Forms.Control.ControlCollection
    Get
      Return _colUDropDown
    End Get
  End Property

  Public ReadOnly Property DataEditMode() As clsPGAllUsersSettings.enumDataEditMode
    Get
      Return _dataEditMode
    End Get
  End Property

  Public Function SqlSelectVisibleColumns() As Boolean
    ' Only the three single-edit modes read the global setting, which defaults to False. For
    ' example, in any other edit mode the function returns False without reading the setting.
    If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit Or _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRel Or _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRelStored Then
      Return CBool(clsGlobal.StA("SqlSelectVisibleColumns", False))
    Else
      Return False
    End If
  End Function

  Public Sub DataExitEditMode()
    With UltraGrid1
      ' CurrentState is a set of flags, so InEdit is tested with a mask. ExitEditMode is requested
      ' only while a cell is actually being edited.
      If (.CurrentState And UltraGridState.InEdit) = UltraGridState.InEdit Then
        .PerformAction(UltraGridAction.ExitEditMode)
      End If
    End With
  End Sub

  Public Property DataReadOnly() As Boolean Implements IFrmData.DataReadOnly
    Get
      Return _dataReadOnly
    End Get
    Set(ByVal value As Boolean)
      ' Pending edits in the grid, the child panes and the plug-in panes are ended while the old
      ' mode still applies, before AllowUpdate and the child read-only flags change.
      DataExitEditMode()
      If _CtlData IsNot Nothing Then _CtlData.DataExitEditMode()
      If _TbMemo IsNot Nothing Then _TbMemo.DataExitEditMode()
      If _CtlNstAsm IsNot Nothing Then _CtlNstAsm.DataExitEditMode()
      If _CtlNstOrd IsNot Nothing Then _CtlNstOrd.DataExitEditMode()
      If _CtlNstPrt IsNot Nothing Then _CtlNstPrt.DataExitEditMode()
      If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsDataExitEditMode()

      If value Then
        With UltraGrid1.DisplayLayout
          ' AllowUpdate is written only when it differs from the target value. The row-selector
          ' images and the ToolEdit button are then set to match the read-only state.
          If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then
            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
          End If
          .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
          .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
        End With
        With CType(UltraToolbarsManager1.Tools("ToolEdit"), StateButtonTool)
          If .Checked Then .InitializeChecked(False)
        End With
        ' Group-by and other non-data rows are skipped. For a data row, the "Filename" cell must
        ' exist, and FileLockSet is called for that file with False.
        If Not IsNothing(UltraGrid1.ActiveRow) AndAlso UltraGrid1.ActiveRow.IsDataRow Then
          Dim strFilename As String = UltraGrid1.ActiveRow.Cells("Filename").Value.ToString
          _objDataEdit.FileLockSet(strFilename, False)
        End If
      Else
        With UltraGrid1.DisplayLayout
          If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then
            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
          End If
          ' In edit mode, the active row without changes shows RowEditOff instead of RowReadOnly,
          ' while a changed row shows RowEdit in both modes.
          .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
          .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
        End With
        With CType(UltraToolbarsManager1.Tools("ToolEdit"), StateButtonTool)
          If Not .Checked Then .InitializeChecked(True)
        End With
      End If

      ' The child panes are switched after the grid. _dataReadOnly is stored last, so while this
      ' setter runs the getter still returns the old value.
      If _CtlData IsNot Nothing Then _CtlData.DataReadOnly = value
      If _TbMemo IsNot Nothing Then _TbMemo.DataReadOnly = value
      If _CtlNstAsm IsNot Nothing Then _CtlNstAsm.DataReadOnly = value
      If _CtlNstOrd IsNot Nothing Then _CtlNstOrd.DataReadOnly = value
      If _CtlNstPrt IsNot Nothing Then _CtlNstPrt.DataReadOnly = value
      If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsDataReadOnly = value
      _dataReadOnly = value
    End Set
  End Property

  Public ReadOnly Property objUltraGrid() As UltraGrid Implements IFrmData.objUltraGrid
    Get
      Return UltraGrid1
    End Get
  End Property

  Public ReadOnly Property objCamData() As JalleLia.CamData Implements IFrmData.objCamData
    Get
      Return _objCamData
    End Get
  End Property


#Region "Properties(Generated)"
  Public ReadOnly Property objCamFiles() As JalleLia.CamFiles Implements IFrmData.objCamFiles
    Get
      ' The file list is built on the first read and cached in _objCamFiles from then on.
      If _objCamFiles Is Nothing Then GetCamFiles()
      Return _objCamFiles
    End Get
  End Property

  Private Sub GetCamFiles()
    If _objCamFiles Is Nothing Then
      If _objTask IsNot Nothing Then
        ' A message box appears if a task is already held, but the method goes on and replaces
        ' that task with the new one.
        MsgBox("GetCamFiles", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
      End If
      _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtDialog, clsGlobal.Rm.GetString("msg_GetCamFiles", "Dateien laden"))
      ' The lambda reads the _objTask field when the task runs, not when it is created. The field
      ' is cleared only after Run returns.
      _objTask.TaskAdd(New System.Threading.Tasks.Task(Function() GetCamFilesAction(_objTask)))
      _objTask.Run(Me, clsGlobal.TaskTimeoutCamFiles)
      _objTask = Nothing
    End If
  End Sub

  Private Function GetCamFilesAction(ByVal objTask As SolmeFen.MyTask) As Boolean
    ' Task.CurrentId has a value only inside a running task, so this function must run as a task
    ' body. The id selects this task's progress arguments from objTask.
    Dim intTaskId As Integer = System.Threading.Tasks.Task.CurrentId.Value
    Dim objArgs As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
    If objTask IsNot Nothing Then
      objArgs = objTask(intTaskId)
      objArgs.ProgressState = 11
      objArgs.ProgressText = "CamFiles " & clsGlobal.FileSearchMode.ToString
      objArgs.ProgressValue = 0
    End If
    ' The result is written to the shared field from the worker task, and the constructor's error
    ' messages are added to the task's error list. The function always returns True.
    _objCamFiles = New JalleLia.CamFiles(_objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode, objTask, objArgs)
    objTask.ErrMsgAdd(_objCamFiles.ErrMsg)
    Return True
  End Function

  Public ReadOnly Property DsRowFilter() As clsDsRowFilter
    Get
      Return _DsRowFilter
    End Get
  End Property
#End Region 'Properties(Generated)


#End Region 'Properties

#End Region 'Prop/Act

End Class
