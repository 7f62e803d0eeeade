' Builds and wires the toolbar manager of the files control: a set of tools with their types and
' shortcuts, one popup menu for the tree and list view, and a ribbon of four tabs with grouped
' tools. UltraTbsMngInit fills these collections and takes the ribbon from UltraTbsMngInitRibbon.
' It passes them to the plugin layer and then to MelneNor.UTbsMng.Init, localizes, enables
' customizing and sets a restore point before creating the event wrapper. UltraTbsMngCustomize
' opens the customizer on demand, and the shortcut handler lets shortcut keys through only while
' this control's tree or list view has focus. Failures are shown in a critical message box instead
' of being rethrown.
Option Explicit On
Option Infer Off

Imports MelneNor
Imports JalleLia
Imports System.Collections.Generic

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl

#Region "Classes"
#End Region

#Region "ToolbarsManager Init "
    ''' <summary>
    ''' Sets up UltraToolbarsManager1 in a fixed order: tools, popup menu, ribbon, plugin init,
    ''' manager init, context menus, localization, customizing, restore point, event wrapper.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            ' Keyed by tool key. Dictionary.Add throws on a duplicate key, and the Catch below
            ' then ends the whole setup before anything reaches Init.
            Dim UTbs As New Dictionary(Of String, cUT)
            ' F4 is one of only two shortcuts set here; the other is F5 on ToolFileRefresh.
            ' BeforeShortcutKeyProcessed filters both by focus.
            UTbs.Add("ToolCustomize", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.F4, False, Nothing))
            UTbs.Add("ToolViewMode", New cUT(enumToolType.tPopUp, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolNodeExpandMode", New cUT(enumToolType.tPopUp, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolClipboardCopyPath", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolClipboardCopy", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolClipboardCut", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolClipboardPaste", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            ' F5 reaches this tool only when the shortcut handler below leaves e.Cancel unset.
            UTbs.Add("ToolFileRefresh", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.F5, False, Nothing))
            UTbs.Add("ToolFilesFilter", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))

            UTbs.Add("ToolFilePropDlg", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolZip", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolFileRemove", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolExportFile", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolExplorer", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolSubDirCreate", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolProgramCall", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolProgramCallDir", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolProgramCallFile", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolFigInsert", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolFileImport", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolWebBrowser", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolCamCadLog", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))
            UTbs.Add("ToolLinkUndo", New cUT(enumToolType.tButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing))

            ' Lists all 23 tools added above, each once and in the order given here, which differs
            ' from the order of the dictionary. Each key must match a key already in UTbs.
            Dim UContextMenu As New List(Of cUTP)
            UContextMenu.Add(New cUTP("ToolViewMode", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolNodeExpandMode", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolClipboardCopyPath", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolClipboardCopy", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolClipboardCut", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolClipboardPaste", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolFilesFilter", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolFileRefresh", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolFilePropDlg", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolZip", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolFileRemove", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolExportFile", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolExplorer", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolSubDirCreate", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolProgramCall", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolProgramCallDir", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolProgramCallFile", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolFigInsert", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolFileImport", Infragistics.Win.DefaultableBoolean.Default))
            UContextMenu.Add(New cUTP("ToolWebBrowser", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolCamCadLog", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolLinkUndo", Infragistics.Win.DefaultableBoolean.True))
            UContextMenu.Add(New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True))

            ' Added only after the list is complete. It is the only entry whose fifth argument is
            ' a list; every other tool passes Nothing there.
            UTbs.Add("MenuPopupCalls", New cUT(enumToolType.tMenuPopup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, UContextMenu))

            ' Left empty here, but still passed to PluginInit and Init, so both get a collection
            ' rather than Nothing.
            Dim UBs As New Dictionary(Of String, cUB)

            ' Built before the plugin step so that PluginInit and Init receive the same ribbon
            ' dictionary.
            Dim URibbonTabs As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' If GetParentForm returns Nothing, reading DisplayMode throws a
            ' NullReferenceException, which the Catch turns into a message box.
            Dim FrmData As PluginIface.IFrmData = clsGlobal.GetParentForm(Me)
            _DisplayMode = FrmData.DisplayMode
            Dim pluginCtlServices As PluginCtlServices = FrmData.pluginCtlServices
            Dim pluginDllServices As PluginDllServices = Nothing
            Dim pluginExeServices As PluginExeServices = Nothing
            ' Only display mode 0 passes the DLL and EXE plugin services. In any other mode both
            ' stay Nothing for PluginInit and PluginLocalize alike.
            If _DisplayMode = 0 Then
                pluginDllServices = FrmData.pluginDllServices
                pluginExeServices = FrmData.pluginExeServices
            End If

            ' Gets the same UTbs, UBs and URibbonTabs objects before Init reads them.
            clsUTbsMng.PluginInit(UTbs, UBs, URibbonTabs, pluginCtlServices, pluginDllServices, pluginExeServices, 2, Nothing, Nothing, Nothing)

            Dim aLayoutTabs As New List(Of String)
            ' The parent form's Name is stored in _ParentForm and also forms the first part of the
            ' file name below.
            _ParentForm = clsGlobal.GetParentForm(Me).Name
            ' For a form named frmMain and this control named ctlFiles1, the file is
            ' frmMain_ctlFiles1_UltraToolbarsManager1.xml in ComDocsAppUserDir. Each form and
            ' control pair therefore gets its own file name.
            Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _ParentForm, Name, NameOf(UltraToolbarsManager1)))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, UTbs, UBs, URibbonTabs, FileName, aLayoutTabs)
            With UltraToolbarsManager1
                .SetContextMenuUltra(UltraListView1, "MenuPopupCalls")
                .SetContextMenuUltra(UltraTree1, "MenuPopupCalls")
            End With
            ' The base localization runs first and the plugin localization second, on the same
            ' manager.
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
            clsUTbsMng.PluginLocalize(UltraToolbarsManager1, pluginCtlServices, pluginDllServices, pluginExeServices)
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' Taken after every setting above, including AllowCustomize, so the restore point
            ' includes them.
            UltraToolbarsManager1.CreateRestorePoint()

            ' Created last, so the wrapper gets a manager that is already fully configured.
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Returns four tabs keyed by name. Each tab holds groups whose keys are the tab key plus a
    ''' suffix, and every button tool of UTbs sits in exactly one group.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim URibbonTabs As New Dictionary(Of String, cURT)
        Dim RG As Dictionary(Of String, cURTG)

        ' RG is created anew before each tab, so each cURT is built with a dictionary holding only
        ' that tab's groups.
        RG = New Dictionary(Of String, cURTG)
        RG.Add("RibbonTabFile_Export", New cURTG(False,
                                                 New List(Of cUTP)({New cUTP("ToolExportFile", Infragistics.Win.DefaultableBoolean.False)})))

        ' All constructor flags in this function are False, and so is every cUTP value.
        URibbonTabs.Add("RibbonTabFile", New cURT(False, RG))


        ' A new dictionary for the second tab, which holds four groups; the other three tabs hold
        ' one or two each.
        RG = New Dictionary(Of String, cURTG)
        ' Ten tools, the largest group; the list order is the order of the tools inside the group.
        RG.Add("RibbonTabTool_Edit", New cURTG(False,
                                                 New List(Of cUTP)({New cUTP("ToolFileRefresh", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolFilePropDlg", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolZip", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolFileRemove", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolExplorer", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolLinkUndo", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolProgramCall", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolSubDirCreate", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolProgramCallDir", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolProgramCallFile", Infragistics.Win.DefaultableBoolean.False)
                                                                    })))

        RG.Add("RibbonTabTool_Clipboard", New cURTG(False,
                                                 New List(Of cUTP)({New cUTP("ToolClipboardCopyPath", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolClipboardCopy", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolClipboardCut", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolClipboardPaste", Infragistics.Win.DefaultableBoolean.False)})))

        RG.Add("RibbonTabTool_Lanvono", New cURTG(False,
                                                 New List(Of cUTP)({New cUTP("ToolFigInsert", Infragistics.Win.DefaultableBoolean.False),
                                                                    New cUTP("ToolFileImport", Infragistics.Win.DefaultableBoolean.False)})))
        RG.Add("RibbonTabTool_Filter", New cURTG(False,
                                                 New List(Of cUTP)({New cUTP("ToolFilesFilter", Infragistics.Win.DefaultableBoolean.False)})))


        URibbonTabs.Add("RibbonTabTool", New cURT(False, RG))

        ' A new dictionary so the View groups do not go into the Tool tab's dictionary.
        RG = New Dictionary(Of String, cURTG)
        RG.Add("RibbonTabView_Ctl", New cURTG(False,
                                                   New List(Of cUTP)({New cUTP("ToolWebBrowser", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolCamCadLog", Infragistics.Win.DefaultableBoolean.False)
                                                                      })))
        URibbonTabs.Add("RibbonTabView", New cURT(False, RG))

        ' A new dictionary for the last tab, which gets ToolCustomize and the two view popups.
        RG = New Dictionary(Of String, cURTG)
        RG.Add("RibbonTabLayout_Menu", New cURTG(False,
                                 New List(Of cUTP)({New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        RG.Add("RibbonTabLayout_Service", New cURTG(False,
                                 New List(Of cUTP)({New cUTP("ToolViewMode", Infragistics.Win.DefaultableBoolean.False),
                                                    New cUTP("ToolNodeExpandMode", Infragistics.Win.DefaultableBoolean.False)})))
        URibbonTabs.Add("RibbonTabLayout", New cURT(False, RG))
        ' The caller passes this dictionary to both PluginInit and Init.
        Return URibbonTabs
    End Function

    ''' <summary>
    ''' Opens the toolbar customizer of the manager, which only works once UltraTbsMngInit has run.
    ''' Any exception is shown, not raised.
    ''' </summary>
    Private Sub UltraTbsMngCustomize()
        Try
            UltraToolbarsManager1.Customize()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Cancels a toolbar shortcut such as F4 or F5 unless keyboard focus is inside this control and
    ''' on its tree or list view.
    ''' </summary>
    Private Sub UltraToolbarsManager1_BeforeShortcutKeyProcessed(sender As Object, e As Infragistics.Win.UltraWinToolbars.BeforeShortcutKeyProcessedEventArgs) Handles UltraToolbarsManager1.BeforeShortcutKeyProcessed
        Try
            ' Both names are looked up from ActiveControl; the first must equal this control's
            ' Name for the shortcut to pass.
            Dim iUserControlFocusedName As String = MelneNor.MyForm.FindFocusedUserControlName(ActiveControl)
            Dim iCotrolFocusedName As String = MelneNor.MyForm.FindFocusedControlName(ActiveControl)
            ' Passes, for example, when focus is in UltraTree1 of this control; focus on any other
            ' control, or on a view of another user control, falls to the Else branch.
            If iUserControlFocusedName = Name And (iCotrolFocusedName = "UltraTree1" Or
                                                 iCotrolFocusedName = "UltraListView1") Then
                ' nothing do here
            Else
                ' Cancelling here stops the manager from running the tool bound to the key.
                e.Cancel = True
                Exit Sub
            End If
        Catch ex As Exception
            ' If a lookup throws, e.Cancel is never set, so the shortcut is still processed after
            ' the message box.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


End Class
