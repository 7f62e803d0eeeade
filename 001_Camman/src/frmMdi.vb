' Main MDI window that loads settings and resources, settles the login user, restores layouts, and
' on close saves state and starts follow-up actions. frmMdi_Load builds the shared settings stores
' in clsGlobal (StA, StL, StU) and the resource managers, then resolves the login user and loads
' the form layout from StU. frmMdi_Shown then runs the initialisation steps one after another.
' frmMdi_FormClosing stops timers and background work, saves settings and layouts, and clears the
' temp folder. frmMdi_Disposed then deletes layout files, launches the updater or maintenance
' tool, or restarts the application. _Cancel, set when the login dialog is cancelled, makes both
' closing handlers return at once.
Option Explicit On

Imports MelneNor.SerializeConfig
Imports MelneNor.GicTools
Imports MelneNor.SerializeLayout
Imports MelneNor.UTbsMng
Imports MelneNor.MyMessageBox
Imports MelneNor.Enumerations
Imports EvteVik.EvteVik
Imports BrariTro.BrariTroCls
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNorSerializable
Imports MelneNor


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMdi
    Inherits System.Windows.Forms.Form

#Region " Class-Level Declarations "
    ''' <summary>
    ''' For Restart Parameter for Update
    ''' </summary>
    ''' <remarks>3111</remarks>
    Public _bolRestart As Boolean = False
    ''' <summary>
    ''' If True, Camman is restarted by CammanUpdate
    ''' </summary>
    Public _bolCammanUpdate As Boolean = False
    ''' <summary>
    ''' Checked only in frmMdi_Disposed, where its value picks the maintenance command or a restart
    ''' that runs after the form is gone.
    ''' </summary>
    Private _ToolKey As String = String.Empty
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Set only when the login dialog is cancelled in frmMdi_Load; FormClosing and Disposed then
    ''' return immediately, so no settings or layouts are written from a form that never finished
    ''' loading.
    ''' </summary>
    Private _Cancel As Boolean = False
    Private _DcKey As String = ""
    Private _dbDc As BrariTro.BrariTroCls = Nothing
    Private _dbDcCheckCnnTables As Boolean = False
    Private _lstKeyfrm As New List(Of String)({"frmData_All", "frmData_Asm", "frmData_Elc", "frmData_Ord", "frmData_Prg", _
                                           "frmData_Prt", "frmData_Sht", "frmNstCfg"})
    ''' <summary>
    ''' True wenn MdiParent schliesst
    ''' </summary>
    Private _bolMdiClosing As Boolean = False
    ''' <summary>
    ''' True wenn Oberfläche des Mdi-Control angezeigt wird
    ''' Default: False
    ''' </summary>
    Private _bolMdiChildShow As Boolean = False
    ''' <summary>
    ''' Stopped in frmMdi_FormClosing together with TimerLockClearUserInterval, so neither timer
    ''' ticks while shutdown saves run.
    ''' </summary>
    Private WithEvents _timerSave As New Timer()
    ''' <summary>
    ''' For MyTask
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing

#End Region 'Class-Level Declarations

    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Disposes the designer components only on an explicit dispose; MyBase.Dispose sits in
            ' Finally so the base form is released even if a component throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._frmMdi_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmMdi_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmMdi_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmMdi_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.UltraTabbedMdiManager1 = New Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager(Me.components)
        Me.TimerLockClearUserInterval = New System.Windows.Forms.Timer(Me.components)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTabbedMdiManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_frmMdi_Toolbars_Dock_Area_Left
        '
        Me._frmMdi_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMdi_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmMdi_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmMdi_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMdi_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmMdi_Toolbars_Dock_Area_Left.Name = "_frmMdi_Toolbars_Dock_Area_Left"
        Me._frmMdi_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 431)
        Me._frmMdi_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmMdi_Toolbars_Dock_Area_Right
        '
        Me._frmMdi_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMdi_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmMdi_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmMdi_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMdi_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(633, 0)
        Me._frmMdi_Toolbars_Dock_Area_Right.Name = "_frmMdi_Toolbars_Dock_Area_Right"
        Me._frmMdi_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 431)
        Me._frmMdi_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMdi_Toolbars_Dock_Area_Top
        '
        Me._frmMdi_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMdi_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmMdi_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmMdi_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMdi_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmMdi_Toolbars_Dock_Area_Top.Name = "_frmMdi_Toolbars_Dock_Area_Top"
        Me._frmMdi_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(633, 0)
        Me._frmMdi_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMdi_Toolbars_Dock_Area_Bottom
        '
        Me._frmMdi_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMdi_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmMdi_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmMdi_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMdi_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 431)
        Me._frmMdi_Toolbars_Dock_Area_Bottom.Name = "_frmMdi_Toolbars_Dock_Area_Bottom"
        Me._frmMdi_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(633, 0)
        Me._frmMdi_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 431)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(633, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'UltraTabbedMdiManager1
        '
        Me.UltraTabbedMdiManager1.MdiParent = Me
        '
        'frmMdi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(633, 453)
        Me.Controls.Add(Me._frmMdi_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmMdi_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmMdi_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._frmMdi_Toolbars_Dock_Area_Top)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmMdi"
        Me.Text = "CAMMAN"
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTabbedMdiManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _frmMdi_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMdi_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMdi_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMdi_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents UltraTabbedMdiManager1 As Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager
    Friend WithEvents TimerLockClearUserInterval As System.Windows.Forms.Timer

    Private Sub frmMdi_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            ' Login was cancelled, so none of the cleanup or relaunch steps apply.
            If _Cancel Then
                Exit Sub
            End If
            ' bolLayoutRemove is set by Ctrl+Alt+F4; FormClosing has already skipped saving user
            ' layouts, and the files found in the user documents folder with the *.xml;*.dat
            ' pattern are deleted here.
            If clsGlobal.bolLayoutRemove Then
                Dim lstFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir(), 0, clsGlobal.FileSearchMode, "*.*", "*.xml;*.dat")
                EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, Nothing)
            End If
            ' Independent of the chain below, so the updater can start in addition to a
            ' maintenance command or a restart.
            If _bolCammanUpdate Then
                Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "CammanUpdate.exe"), "/r")
            End If
            ' The tool keys are tested before _bolRestart, and the ElseIf chain runs at most one
            ' branch, so a tool key takes priority over a plain restart.
            If _ToolKey = "ToolRestoreSettingsAndLayout" Then
                Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "CammanMaintenance.exe"), "/cmd RestoreSettingsAndLayout")
            ElseIf _ToolKey = "ToolSaveSettingsAndLayout" Then
                Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "CammanMaintenance.exe"), "/cmd SaveSettingsAndLayout")
            ElseIf _ToolKey = "ToolLayoutRemove" Then
                Application.Restart()
            ElseIf _bolRestart Then
                Application.Restart()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Sub frmMdi_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If _Cancel Then
                Exit Sub
            End If
            ' Set before any shutdown step so that code reading it can tell the MDI parent is
            ' closing.
            _bolMdiClosing = True
            TimerLockClearUserInterval.Stop()
            _timerSave.Stop()
            ' Cancels the running task's token so its work stops before settings and databases are
            ' saved.
            If _objTask IsNot Nothing Then
                _objTask.Cts.Cancel()
            End If
            If clsCodeMeter.CodeMeterExists() Then
                clsCodeMeter.ReleaseCmStick2()
            End If
            ' StA is always saved, while StL and the toolbar XML are written only when LayoutSave
            ' is on.
            clsGlobal.StA.Save()
            If clsGlobal.LayoutSave Then
                clsGlobal.StL.Save()
            End If
            ' Takes StU and runs before StU.Save below, so layout data placed in StU is persisted
            ' in the same save.
            MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            ' On a layout removal request the user settings and tab and toolbar layouts are not
            ' saved, because Disposed deletes those files anyway.
            If Not clsGlobal.bolLayoutRemove Then
                MdiChildShowsSave()
                clsGlobal.StU.Save()
                UltraTabbedMdiMngSave()
                If clsGlobal.LayoutSave Then
                    ' With Me.Name "frmMdi" this gives "frmMdi_UltraToolbarsManager1.xml" in the
                    ' user documents folder.
                    Dim strFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(strFile, True)
                End If
            End If
            clsPeps.SetPepsCamStatus(False, Nothing)
            DbSaveFormClosing()
            DbCompactFormClosing()
            clsGlobal.Rm.SaveMissingStrResources()
            clsGlobal.DsNcDataMachine = Nothing
            clsGlobal.DsLayCols = Nothing
            ' Failures while clearing the temp folder are swallowed so that clsPeps.PepsKillAll
            ' below still runs.
            Try
                Dim lstFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.TmpDirCam(), -1, clsGlobal.FileSearchMode, "*.*", "*.*")
                EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, Nothing)
                EvteVik.EvteVik.DirectoryDelete(EvteVik.EvteVik.TmpDirCam())
            Catch ex As Exception
            End Try
            clsPeps.PepsKillAll()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMdi_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Shown steps run strictly in order. The first exception skips all later steps and
            ' shows a message.
            Me.Update()
            SetDefaults(True)
            clsLicense.CheckLicenses()
            ' The ribbon visibility defaults to True and must be set before UltraTbsMngInit builds
            ' the toolbars.
            UTbsMng.UTbsMngRibbonVisible = CBool(clsGlobal.StA("UTbsMngRibbonVisible", True))
            UltraTbsMngInit()
            StatusStripInit()
            GetDbDc()
            FormLocalize()
            MdiChildShows()
            Init()
            CammanUpdate()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMdi_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' KeyPreview is True, so Ctrl+Alt+F4 reaches this handler even when a child control
            ' has focus. It closes the form with layout removal requested.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            Dim typDeclaring As Type = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMdi_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Creates the application documents folder first, so settings and layout files can be
            ' written under it.
            Dim strDir As String = EvteVik.EvteVik.ComDocsAppDir()
            If Not System.IO.Directory.Exists(strDir) Then
                System.IO.Directory.CreateDirectory(strDir)
            End If
            ' AndAlso means the user is asked only when the version check on the all-users
            ' settings file returns True.
            If MyVersion.XmlFileChangeInfragisticsVersion2(EvteVik.EvteVik.AllUserSettingsFile(), False) AndAlso MsgBox("Upgrade Infragistics Version?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal) = MsgBoxResult.Yes Then
                MyVersion.XmlFilesChangeInfragisticsVersion2(EvteVik.EvteVik.AllUserSettingsFile())
            End If
            ' StA and StL must exist before ApplyOldSettings and the login logic below, which read
            ' and write StA.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsGlobal.StL = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllSettingsFileLayoutCam())
            clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
            clsGlobal.RmCustomer = New MelneNorResources.MelneNorResourceManager("Customer.Resources", EvteVik.EvteVik.ResDir(), False)
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
            ApplyOldSettings()
            clsGlobal.Pro = New clsProcess()
            Dim icoCustomer As System.Drawing.Icon = Nothing
            ' Uses the customer resource icon if one named "Camman" is found, otherwise the
            ' executable's own icon.
            If clsGlobal.RmCustomer IsNot Nothing Then
                icoCustomer = clsGlobal.RmCustomer.GetIcon("Camman")
            End If
            If icoCustomer Is Nothing Then
                Me.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Application.ExecutablePath)
            Else
                Me.Icon = icoCustomer
            End If
            ' Captured so that StA is saved after login only when the user name actually changed.
            Dim strLoginUserOld As String = CStr(clsGlobal.StA("LoginUser", ""))
            Dim strLoginUserNew As String
            Dim dlg As dlgLogin
            ' System always overwrites LoginUser with the Windows user name. Config and Dialog
            ' fill it in only when it is empty, and Dialog then shows the login dialog.
            Select Case clsGlobal.StA("LoginMode", 0)
                Case clsPGAllUsersSettings.enumLoginMode.System
                    clsGlobal.StA("LoginUser", Nothing) = Environment.UserName
                Case clsPGAllUsersSettings.enumLoginMode.Config
                    If clsGlobal.StA("LoginUser", "").ToString.Length = 0 Then
                        clsGlobal.StA("LoginUser", Nothing) = Environment.UserName
                    End If
                Case clsPGAllUsersSettings.enumLoginMode.Dialog
                    If clsGlobal.StA("LoginUser", "").ToString.Length = 0 Then
                        clsGlobal.StA("LoginUser", Nothing) = Environment.UserName
                    End If
                    dlg = New dlgLogin()
                    Try
                        dlg.TopMost = True
                        ' Cancelling sets _Cancel before Close, so the closing handlers skip
                        ' saving, and Exit Sub leaves the user layout unloaded.
                        If dlg.ShowDialog() = DialogResult.Cancel Then
                            _Cancel = True
                            Me.Close()
                            Exit Sub
                        End If
                    Finally
                        ' Runs on the cancel path as well, so the dialog is always disposed.
                        dlg.Dispose()
                    End Try
            End Select
            strLoginUserNew = CStr(clsGlobal.StA("LoginUser", ""))
            ' Example: old value "" and Config mode fills in the Windows user name, so the names
            ' differ and StA is saved at once.
            If strLoginUserOld <> strLoginUserNew Then
                clsGlobal.StA.Save()
            End If
            EvteVik.EvteVik.Username = String.Empty
            SetLayoutUserDefault()
            ' StU is created only after the login is settled. The form layout is loaded from it
            ' here and saved back to it in frmMdi_FormClosing.
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            MyForm.LayoutLoad(Me, clsGlobal.StU)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
