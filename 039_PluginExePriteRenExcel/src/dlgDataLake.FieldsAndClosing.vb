' Holds the settings of a data lake dialog and handles its OK, Cancel and closing steps. The
' constructor keeps the file name passed in, after the designer builds the controls. OK calls
' DataLakeRun and loads data only when that returns True. On closing, the window size is saved.
' When layout saving is on and layout removal is off, the layouts of two grids and the dock
' manager are also written as XML files in the user's application documents folder.
Imports Newtonsoft.Json

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

    '==========================================================================================

    Private _Filename As String = String.Empty
    Private _DirJob As String = String.Empty
    Private _DirNc As String = String.Empty
    Private _DirOpt As String = String.Empty
    ''' <summary>
    ''' The data lake directory and search pattern fields start empty rather than Nothing.
    ''' </summary>
    Private _DataLakeDir As String = ""
    Private _DataLakeSearchPatternDirs As String = ""
    Private _DataLakeSearchPatternExtensions As String = ""
    Private _DataLakeSearchPatternExclusions As String = ""
    Private _DataLakeUtNodeAppearanceBackColor_00 As Color = Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(132, Byte), Integer))
    Private _DataLakeUtNodeAppearanceBackColor_01 As Color = SystemColors.ControlLight
    Private _DataLakeUtNodeAppearanceBackColor_02 As Color = Color.FromArgb(CType(CType(159, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(212, Byte), Integer))
    Private _DataLakeUtNodeAppearanceBackColor_03 As Color = Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(124, Byte), Integer))
    Private _DataLakeUtNodeAppearanceBackColor2_01 As Color = Color.Tomato
    Private _DataLakeUtNodeAppearanceBackColor2_02 As Color = Color.Orange
    Private _DataLakeColChooserFile As String = String.Empty
    Private _PdfExtractionFile As String = String.Empty
    Private _DataLakeUniqueIDCheck As Integer = 3
    Private _DataLakeInfoFileFormat As Integer = 1
    ''' <summary>
    ''' The Formatting type comes from the Newtonsoft.Json import, and JSON output defaults to
    ''' indented.
    ''' </summary>
    Private _DataLakeJsonFormatting As Formatting = Formatting.Indented
    Private _DataLakeInfoFileContentFormat As Boolean = True
    Private _DataLakeExportFilenameMode As Integer = 2
    Private _strFilename As String = ""
    Private _strEmail As String = ""
    Private _strAdresstext As String = ""
    Private _strElecTranslMode As String = ""
    Private _strElecFamily As String = ""
    '==========================================================================================
    Public Sub New(ByVal strFilename As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Filename = strFilename

    End Sub
    '==========================================================================================
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' DataLoad runs before DataLoadOutlook, and neither runs when DataLakeRun returns
            ' False. This handler never sets DialogResult or closes the form, so the dialog stays
            ' open after OK.
            If DataLakeRun() Then
                DataLoad()
                DataLoadOutlook()
            End If
        Catch ex As Exception
            ' Any exception from the three calls is shown system-modal with its full stack text
            ' instead of being rethrown.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
    '==========================================================================================
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Close raises FormClosing, so layouts are saved on Cancel as well.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    '==========================================================================================
    Private Sub dlgDataLake_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            'Get Size
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            If clsGlobal.bolLayoutRemove = False AndAlso clsGlobal.LayoutSave = True Then
                ' The file name joins assembly name, form name and control name, e.g.
                ' "Asm_dlgDataLake_UltraGrid1.xml".
                Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, Me.UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(FileName)
                FileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, Me.UltraGrid2.Name))
                ' UltraGrid2 is saved through the clsGlobal helper, while UltraGrid1 saves its
                ' DisplayLayout directly.
                clsGlobal.UltraGridLayoutSave(UltraGrid2, FileName)
                ' The literal "UltraDockManager1" takes the place of a Name property in the file
                ' name.
                FileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(FileName)
            End If
        Catch ex As Exception
            ' The close is not cancelled after an error, because e.Cancel is never set.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    '==========================================================================================

End Class
