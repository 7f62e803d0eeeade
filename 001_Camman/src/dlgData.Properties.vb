' This partial form exposes its data sources, database objects, plugin services and cam-file state
' to plugins through IFrmData, mostly by returning fields that are assigned elsewhere in the
' class. Setting InAction clears the controls or refreshes the data, and BlToUg and BlToCtl bind a
' grid or control to the binding list when one exists, falling back to the data view otherwise.
' Cam files are loaded on first access by a MyTask run with a timeout. The OK handler finishes
' grid editing and may refresh the row. When an existing record is edited with no files selected,
' it asks dlgDataCol to compare rows before closing.
Imports MelneNor
Imports MelneNor.Cls
Imports JalleLia
Imports PluginIface
Imports SolmeFen
Imports BrariTro
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Documents.Excel

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "Declarations"
#Region "Dialog"
    Private _IsToolClick As Boolean = False
#End Region
#Region "Grid"
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Set only by the constructor; when True, the OK handler skips the row comparison step.
    ''' </summary>
    Private _Add As Boolean = False
#End Region
#Region "Db"
    ''' <summary>
    ''' DcKey
    ''' </summary>
    Private _DcKey As String = ""

    Private _dbDcCheckCnnTables As Boolean = False
    Private _bolIsEscape As Boolean = False
#End Region
#Region "Ug"
    Private ReadOnly _UgFilenameT As String = "Ug_frmData_Table"
    Private ReadOnly _UgKeyT As String = "Standard_All"
#End Region
#Region "Cam Files"
#End Region
#End Region
#Region "Constructor DlgData"
    ''' <summary>
    ''' bolAdd becomes _Add, and frmData1 is kept as _frmData1, whose active grid row and connection
    ''' key the OK handler compares against this dialog's own.
    ''' </summary>
    Public Sub New(bolAdd As Boolean, ByRef frmData1 As frmData)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _Add = bolAdd
        _frmData1 = frmData1
    End Sub
#End Region
#Region "IfrmData"
#Region "Properties"

    Public ReadOnly Property objDs As JalleLia.DsNcData
        Get
            Return _objDs
        End Get
    End Property
    Public ReadOnly Property objDsDropDown As DataSet
        Get
            Return _objDsDropDown
        End Get
    End Property
    Public ReadOnly Property colUDropDown As Control.ControlCollection
        Get
            Return _colUDropDown
        End Get
    End Property

    Public ReadOnly Property DcKey As String
        Get
            Return _DcKey
        End Get
    End Property
    Public ReadOnly Property dbDc() As BrariTroCls Implements PluginIface.IFrmData.dbDc
        Get
            Return _dbDc
        End Get
    End Property
    Public ReadOnly Property DbPf() As System.Data.Common.DbProviderFactory Implements PluginIface.IFrmData.DbPf
        Get
            Return _pf
        End Get
    End Property
    Public ReadOnly Property DbCnn() As System.Data.Common.DbConnection Implements PluginIface.IFrmData.DbCnn
        Get
            Return _cnn
        End Get
    End Property
    Public ReadOnly Property DV() As DataView Implements PluginIface.IFrmData.DV
        Get
            Return _dv
        End Get
    End Property
    Public ReadOnly Property BL() As MyBindingList
        Get
            Return _bl
        End Get
    End Property
    Public ReadOnly Property FrmHandle() As IntPtr Implements PluginIface.IFrmData.FrmHandle
        Get
            Return Me.Handle
        End Get
    End Property
    ''' <summary>
    ''' This dialog always reports display mode 1.
    ''' </summary>
    Public ReadOnly Property DisplayMode As Integer Implements PluginIface.IFrmData.DisplayMode
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property pluginCtlServices() As PluginIface.IPluginCtlServices Implements PluginIface.IFrmData.pluginCtlServices
        Get
            Return _pluginCtlServices
        End Get
    End Property
    Public ReadOnly Property pluginDllServices() As PluginIface.IPluginDllServices Implements PluginIface.IFrmData.pluginDllServices
        Get
            Return _pluginDllServices
        End Get
    End Property
    Public ReadOnly Property pluginExeServices() As PluginIface.IPluginExeServices Implements PluginIface.IFrmData.pluginExeServices
        Get
            Return _pluginExeServices
        End Get
    End Property
    ''' <summary>
    ''' Any exception from the lookup, for example when _objDs is Nothing, yields Nothing; a missing
    ''' table also yields Nothing because the named indexer of DataTable collections returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property tableMachine() As DataTable Implements PluginIface.IFrmData.tableMachine
        Get
            Try
                Return _objDs.Tables("Machine")
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Private _InAction As Boolean = False
    ''' <summary>
    ''' The setter compares nothing, so assigning the same value again repeats CtrlsClear or
    ''' DataRefresh.
    ''' </summary>
    Public Property InAction As Boolean Implements PluginIface.IFrmData.InAction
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
#End Region
#Region "Functions"

    ''' <summary>
    ''' The grid is rebound only when it has no source or its source differs from _bl; when _bl is
    ''' Nothing the comparison always differs, so _dv is assigned again on each call.
    ''' </summary>
    Public Sub BlToUg(ByRef ug As UltraGrid)
        If (ug.DataSource Is Nothing) OrElse Not (ug.DataSource.Equals(_bl)) Then
            If _bl Is Nothing Then
                ug.DataSource = _dv
            Else
                ug.DataSource = _bl
            End If
        End If
    End Sub
    ''' <summary>
    ''' Binds the control's Text to dataMember on _bl, or on _dv when _bl is Nothing, with
    ''' formatting enabled. Only the first existing binding is checked. For example, a control
    ''' already bound to "Name" and called with "Name" is left alone; called with "Id", all its
    ''' bindings are cleared and replaced.
    ''' </summary>
    Public Sub BlToCtl(ByRef ctl As Control, dataMember As String)
        Const dataPropertyName As String = "Text"
        If _bl Is Nothing Then
            If ctl.DataBindings.Count = 0 Then
                ctl.DataBindings.Add(dataPropertyName, _dv, dataMember, True)
            Else
                If Not (ctl.DataBindings(0).BindingMemberInfo.BindingMember.Equals(dataMember)) Then
                    ctl.DataBindings.Clear()
                    ctl.DataBindings.Add(dataPropertyName, _dv, dataMember, True)
                End If
            End If
        Else
            If ctl.DataBindings.Count = 0 Then
                ctl.DataBindings.Add(dataPropertyName, _bl, dataMember, True)
            Else
                If Not (ctl.DataBindings(0).BindingMemberInfo.BindingMember.Equals(dataMember)) Then
                    ctl.DataBindings.Clear()
                    ctl.DataBindings.Add(dataPropertyName, _bl, dataMember, True)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string while no files control exists.
    ''' </summary>
    Public Function ctlFilesActiveFile() As String Implements PluginIface.IFrmData.ctlFilesActiveFile
        If _CtlFiles Is Nothing Then Return ""
        Return _CtlFiles.ActiveCamFile2
    End Function
    Public Function ctlFilesActiveItem() As String Implements PluginIface.IFrmData.ctlFilesActiveItem
        If _CtlFiles Is Nothing Then Return ""
        Return _CtlFiles.ActiveItem
    End Function
    ''' <summary>
    ''' Without a files control, the list saved by the OK handler is returned, or a new empty list
    ''' when none was saved.
    ''' </summary>
    Public Function ctlFilesSelFiles() As List(Of String) Implements PluginIface.IFrmData.ctlFilesSelFiles
        If _CtlFiles Is Nothing Then
            If _SelFiles IsNot Nothing Then
                Return _SelFiles
            Else
                Return New List(Of String)
            End If
        End If
        Return _CtlFiles.SelFiles
    End Function
    Public Function ctlFilesSelFilesWithZip() As List(Of String) Implements PluginIface.IFrmData.ctlFilesSelFilesWithZip
        If _CtlFiles Is Nothing Then
            Return New List(Of String)
        End If
        Return _CtlFiles.SelFilesWithZip
    End Function
    ''' <summary>
    ''' Passes every argument unchanged to clsUTbsMng.
    ''' </summary>
    Public Sub PluginInit(ByRef dUT As Dictionary(Of String, cUT),
                          ByRef dUB As Dictionary(Of String, cUB),
                          ByRef dURT As Dictionary(Of String, cURT),
                          ByRef objPluginCtlServices As IPluginCtlServices,
                          ByRef objPluginDllServices As IPluginDllServices,
                          ByRef objPluginExeServices As IPluginExeServices,
                          intShow As Integer,
                          lstCtl As List(Of String),
                          lstDll As List(Of String),
                          lstExe As List(Of String)) Implements PluginIface.IFrmData.PluginInit
        clsUTbsMng.PluginInit(dUT, dUB, dURT, objPluginCtlServices, objPluginDllServices, objPluginExeServices, intShow, lstCtl, lstDll, lstExe)
    End Sub
    Public Sub PluginLocalize(ByRef objTbsMng As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager, ByRef objPluginCtlServices As IPluginCtlServices, ByRef objPluginDllServices As IPluginDllServices, ByRef objPluginExeServices As IPluginExeServices) Implements PluginIface.IFrmData.PluginLocalize
        clsUTbsMng.PluginLocalize(objTbsMng, objPluginCtlServices, objPluginDllServices, objPluginExeServices)
    End Sub
    ''' <summary>
    ''' Each call creates a new ClsDataExchange; nothing is cached.
    ''' </summary>
    Public Function ObjDataExchange() As JalleLia.IClsDataExchange Implements PluginIface.IFrmData.ObjDataExchange
        Return New ClsDataExchange
    End Function
#End Region

#Region "Property Set/Get Declarations"
    Public ReadOnly Property objUltraGrid As UltraGrid Implements PluginIface.IFrmData.objUltraGrid
    Get
            Return UltraGrid1
        End Get
    End Property


#Region "Cam"

    Public ReadOnly Property objCamData As JalleLia.CamData Implements PluginIface.IFrmData.objCamData
        Get
            Return _objCamData
        End Get
    End Property

    ''' <summary>
    ''' Loads on first read; can still return Nothing when the load did not assign the files.
    ''' </summary>
    Public ReadOnly Property objCamFiles As JalleLia.CamFiles Implements PluginIface.IFrmData.objCamFiles
        Get
            If _objCamFiles Is Nothing Then GetCamFiles()
            Return _objCamFiles
        End Get
    End Property
    ''' <summary>
    ''' If a task object is still present here, another load is in progress; a critical message is
    ''' shown, and a new task then replaces the old one regardless. The task runs GetCamFilesAction
    ''' under the TaskTimeoutCamFiles limit. The task's error message is then copied onto the loaded
    ''' files.
    ''' </summary>
    Private Sub GetCamFiles()
        If _objCamFiles Is Nothing Then
            If _objTask IsNot Nothing Then
                'Exception
                MsgBox($"GetCamFiles", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
            End If
            _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, Rm.GetString("msg_GetCamFiles", "Dateien laden"))
            Me._objTask.TaskAdd(New Task(Sub() GetCamFilesAction(_objTask)))
            _objTask.Run(Me, TaskTimeoutCamFiles)
            ' _objCamFiles stays Nothing when the load times out or fails before
            ' GetCamFilesAction assigns it.
            If _objCamFiles IsNot Nothing Then _objCamFiles.ErrMsg = _objTask.ErrMsg
            ' Cleared so that the next call does not mistake a finished load for one still
            ' running.
            _objTask = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Runs inside the task. It looks up its own progress arguments by the current task id and sets
    ''' up a text progress display, then builds the file list from _objCamData, Depth and
    ''' FileSearchMode. With no task, args stays Nothing and is passed on as Nothing. The result is
    ''' always True.
    ''' </summary>
    Private Function GetCamFilesAction(ByVal objTask As SolmeFen.MyTask) As Boolean
        Dim intTaskId As Integer = Task.CurrentId
        Dim args As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If objTask IsNot Nothing Then
            args = objTask(intTaskId)
            args.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
            args.ProgressText = $"CamFiles {FileSearchMode.ToString}"
            args.ProgressValue = 0
        End If
        _objCamFiles = New JalleLia.CamFiles(_objCamData, Depth, FileSearchMode, objTask, args)
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Replaced wholesale by the column dialog's result when the user confirms it in the OK
    ''' handler.
    ''' </summary>
    Private _Datas As New Dictionary(Of String, Object)
    Public ReadOnly Property Datas As Dictionary(Of String, Object)
        Get
            Return _Datas
        End Get
    End Property
#End Region

#Region "OK/Cancel Button"
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Wiederholt Enter nach letzter Spalte in Editmode 
            With UltraGrid1
                ' Both states must be set, meaning a cell in the last column is being edited;
                ' Enter then only leaves edit mode and the dialog stays open.
                If ((.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEditMode) = Infragistics.Win.UltraWinGrid.UltraGridState.InEditMode _
                    And (.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.EnteringLastColumn) = Infragistics.Win.UltraWinGrid.UltraGridState.EnteringLastColumn) Then
                    .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                    Exit Sub
                End If
            End With
            ' When StA reports SqlSelectVisibleColumns as true, the current row is refreshed
            ' before the selection is read.
            If StA("SqlSelectVisibleColumns", False) Then DataRowRefresh2()
            If _objCamData IsNot Nothing Then
                ' Saved so that ctlFilesSelFiles can still return the selection once the files
                ' control is gone.
                _SelFiles = ctlFilesSelFiles()
                ' The comparison runs only when an existing record is edited and no files are
                ' selected; adding a record, or editing with selected files, closes with OK
                ' directly.
                If (Not _Add) AndAlso (_SelFiles.Count = 0) Then
                    If StA("SqlSelectVisibleColumns", False) Then DataRowRefresh2()
                    Dim activeRowFromFrmData As UltraGridRow = _frmData1.UltraGrid1.ActiveRow
                    Dim activeRowFromCtrl As UltraGridRow = UltraGrid1.ActiveRow
                    ' Both forms need an active row; if either lacks one, the comparison is
                    ' skipped and the dialog closes with OK.
                    If (activeRowFromFrmData IsNot Nothing) And (activeRowFromCtrl IsNot Nothing) Then
                        Dim dataRowFromFrmData As DataRow = CType(activeRowFromFrmData.ListObject, DataRowView).Row
                        Dim dataRowFromCtrl As DataRow = CType(activeRowFromCtrl.ListObject, DataRowView).Row
                        Dim lst As List(Of String) = UgHeaderVisibleList
                        ' dlgDataCol receives both connection keys, both underlying rows and the
                        ' visible grid headers, so the two records can be compared column by
                        ' column.
                        Dim dlgCol As dlgDataCol = New dlgDataCol(_frmData1.dbDc.DataCnnKey, dbDc.DataCnnKey, dataRowFromFrmData, dataRowFromCtrl, lst)
                        If dlgCol.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            _Datas = dlgCol.Datas
                            ' An empty result, or cancelling the column dialog, returns without
                            ' closing, so the user stays in this dialog.
                            If _Datas.Count = 0 Then
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                End If

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' Without cam data the dialog always closes with Cancel, even after the earlier
                ' row refresh.
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
            Me.Close()
        Catch ex As Exception
            ' Any failure is shown in full, and the dialog stays open because Close is not
            ' reached.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#End Region

End Class
