' Sets up and drives the main MDI window's tabbed child manager and its toolbar, menu and ribbon
' manager, and routes every toolbar click to an action or a child window. The tab and toolbar
' layouts are kept as XML files in the user directory, named from the form's Name and the
' manager's field name; the load and save paths must build the same name. MdiChildShow is the
' single place that creates or activates child windows by name, and the names it assigns are what
' MdiChildShows and MdiChildShowsSave later use to find those windows. MdiChildShows initializes
' the tab manager before it reopens any window. Most methods catch exceptions and show them in a
' critical message box rather than passing them on.
Option Strict On
Option Explicit On
Option Infer Off
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Xml
Imports System.Drawing
Imports Infragistics.Win
Imports SolmeFen
Imports GalsaRen
Imports QuadaVo
Imports PrilaTix
Imports MelneNorSerializable
Imports GalbeVex
Imports MelneNor
Imports BrariTro
Imports EvteVik
Imports PluginIface
Imports PluginMIface
Imports SettingsIface
Imports MelneNorSettings
Imports JalleLia

Partial Public Class frmMdi
  Inherits System.Windows.Forms.Form


#Region "UltraTabbedMdiManager1"

  ''' <summary>
  ''' Chooses between a saved layout and built-in defaults. If Name is "frmMdi", the file is
  ''' "frmMdi_UltraTabbedMdiManager1.xml" under ComDocsAppUserDir, which is the same path
  ''' UltraTabbedMdiMngSave writes to.
  ''' </summary>
  Private Sub UltraTabbedMdiMngInit()

    Try
      Dim LayoutFile As String
      ' The form's runtime Name is part of the file name, so renaming the form leaves earlier
      ' layout files unread.
      LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraTabbedMdiManager1)))

      If IO.File.Exists(LayoutFile) Then
        With Me.UltraTabbedMdiManager1
          ' LoadFromXml supplies the remaining settings from the file, so the defaults in the Else
          ' branch apply only when no file exists yet.
          .LoadFromXml(LayoutFile)
          ' Wenn eine eigene LayoutDatei geladen wurde, dann muss der UltraTbsMng neu initialisiert werden
          ' Das Form wird in einen MDI-Container gesetellt.
          .MdiParent = Me
          ' This is set again after loading, so it takes effect whatever close action the file
          ' holds.
          .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.ActiveTab
        End With
      Else
        With Me.UltraTabbedMdiManager1
          ' Das Form wird in einen MDI-Container gesetellt.
          .MdiParent = Me
          ' Icon im Tab-Header anzeigen
          .TabSettings.DisplayFormIcon = DefaultableBoolean.True
          ' Transparente Farbe für die TabImages (kein Effekt?)
          .ImageTransparentColor = Color.Silver
          ' Nur der aktive Tab wird auf Mausklick geschlossen
          .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.ActiveTab
          .AllowNestedTabGroups = DefaultableBoolean.True
          ' Tabs oben links ausrichten
          .TabGroupSettings.TabOrientation = UltraWinTabs.TabOrientation.TopLeft
        End With
      End If
    Catch ex As Exception
      ' The error is only shown; the manager is left in whatever state it reached before the
      ' exception.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Picks the tab style from the open children. It uses VisualStudio for no children or for a
  ''' single frmData, and Default otherwise. A lone frmMachine gets Default, and so does a frmData
  ''' together with a frmNstCfg, because the count is then 2.
  ''' </summary>
  Private Sub UltraTabbedMdiMngTabStyle()
    Try
      ' With no children there is no form to inspect, so this branch must come before
      ' MdiChildren(0) is read.
      If Me.MdiChildren.Length = 0 Then
        Me.UltraTabbedMdiManager1.TabGroupSettings.TabStyle = UltraWinTabs.TabStyle.VisualStudio
      Else

        If Me.MdiChildren.Length = 1 Then
          If TypeOf Me.MdiChildren(0) Is frmData Then
            Me.UltraTabbedMdiManager1.TabGroupSettings.TabStyle = UltraWinTabs.TabStyle.VisualStudio
          Else
            Me.UltraTabbedMdiManager1.TabGroupSettings.TabStyle = UltraWinTabs.TabStyle.Default
          End If
        Else
          Me.UltraTabbedMdiManager1.TabGroupSettings.TabStyle = UltraWinTabs.TabStyle.Default
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the tab layout only when at least one data window is open and clsGlobal.LayoutSave is
  ''' set. Otherwise an existing file is left untouched.
  ''' </summary>
  Private Sub UltraTabbedMdiMngSave()
    Try
      If (IsAFrmDataOpen() AndAlso clsGlobal.LayoutSave) Then
        Dim LayoutFile As String
        ' Must build the same path as UltraTabbedMdiMngInit, or the saved layout is never read
        ' back.
        LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraTabbedMdiManager1)))
        Me.UltraTabbedMdiManager1.SaveAsXml(LayoutFile)
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "UltraToolbarsManager1"



  ''' <summary>
  ''' Describes every tool, bar and ribbon tab as dictionaries keyed by tool key and hands them to
  ''' UTbsMng.Init together with the toolbar layout file. The keys are plain strings that must match
  ''' the ones in UltraToolbarsManager1_ToolClick and in the popup and bar lists. Dictionary.Add
  ''' throws on a duplicate key, which ends in the catch below with no toolbar set up.
  ''' </summary>
  Private Sub UltraTbsMngInit()
    Try
      ' Dictionary mit allen möglichen Werkzeugen und Ihren Eigenschaften erzeugen
      Dim dicTools As New Dictionary(Of String, cUT)()
      ' StateButtonTool, EditTool, ComboBoxTool, ButtonTool, PopUpMenuTool
      dicTools.Add("ToolDbOpen", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      ' Each tool gets the same settings apart from its key: ButtonTool, image and text, no
      ' shortcut, False, and no children.
      dicTools.Add("ToolSettings", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolMachine", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolAddins", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolPlugins", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolLayCols", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolCtlFileDir", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolCtlFilesLayout", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDsToXml", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDsFromXml", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDsToZip", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDsFromZip", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDsFromZipDemo", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolImportFromDs", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolDbCompact", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolLockClearAll", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolFileSearchCheck", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolRestoreSettingsAndLayout", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolSaveSettingsAndLayout", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolLayoutRemove", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataAll", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataAsm", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataElc", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataOrd", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataPrg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataPrt", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmDataSht", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolfrmNstCfg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      ' This is the only MdiWindowListTool; every other non-popup entry in this dictionary is a
      ' ButtonTool.
      dicTools.Add("ToolWindows", New cUT(enumToolType.MdiWindowListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolClose", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolInfo", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolHelp2", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolHelp", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolLicense", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolCodeMeter", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      ' A popup's child entries refer to the tool keys above by string. A misspelt key is not
      ' caught by the compiler.
      dicTools.Add("MenuPopupFile", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolDbOpen", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)})))
      ' The DefaultableBoolean passed with each child belongs to that entry, so the same tool can
      ' carry a different value in another list.
      dicTools.Add("MenuPopupConfig", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                              New List(Of cUTP)({New cUTP("ToolSettings", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolAddins", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolPlugins", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolMachine", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolLayCols", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolCtlFileDir", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolCtlFilesLayout", Infragistics.Win.DefaultableBoolean.True)})))

      ' ToolWindows is left out of this menu and appears in MenuPopupWindow instead.
      dicTools.Add("MenuPopupView", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolfrmDataAll", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataElc", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolfrmDataPrt", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataAsm", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataOrd", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataSht", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataPrg", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmNstCfg", Infragistics.Win.DefaultableBoolean.True)})))

      ' Window menu holds just the list of open child windows.
      dicTools.Add("MenuPopupWindow", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                              New List(Of cUTP)({New cUTP("ToolWindows", Infragistics.Win.DefaultableBoolean.False)})))


      ' These keys are handled in ToolClick: three of them close the form after setting _ToolKey,
      ' and the rest call data set, database or lock routines.
      dicTools.Add("MenuPopupExtras", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                              New List(Of cUTP)({New cUTP("ToolDsToXml", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolDsFromXml", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolDsToZip", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolDsFromZip", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolDsFromZipDemo", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolImportFromDs", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolDbCompact", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolLockClearAll", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolFileSearchCheck", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolRestoreSettingsAndLayout", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolSaveSettingsAndLayout", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolLayoutRemove", Infragistics.Win.DefaultableBoolean.False)})))

      ' Lists the five tools that the ribbon's Help tab repeats.
      dicTools.Add("MenuPopupHelp", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolInfo", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolHelp2", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolHelp", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolLicense", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolCodeMeter", Infragistics.Win.DefaultableBoolean.True)})))

      ' Dictionary mit StatusBar und Menu Leisen erzeugen
      Dim dicBars As New Dictionary(Of String, cUB)()
      ' ToolfrmNstCfg sits on the menu bar as well as in the View popup. Its visibility is set
      ' through SharedProps in UltraTbsMngToolsVisible, so every placement shows or hides
      ' together.
      dicBars.Add("TbMenuBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, 0, 0, False, True,
                                       New List(Of cUTP)({New cUTP("MenuPopupFile", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("MenuPopupConfig", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("MenuPopupView", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("MenuPopupWindow", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("MenuPopupExtras", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("MenuPopupHelp", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("ToolfrmNstCfg", Infragistics.Win.DefaultableBoolean.True)})))

      'Ribbon
      dicBars.Add("Ribbon.ApplicationMenu.ToolAreaLeft", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, 0, 0, False, True,
                                       New List(Of cUTP)({New cUTP("ToolDbOpen", Infragistics.Win.DefaultableBoolean.False),
                                                          New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.False)})))


      ' Dictionary mit Ribbons und ihren Tabs, Grouups und Leisten erzeugen
      Dim dicRibbons As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()


      ' Eine leere List(of string) für KeepStandardToolBarToolsVisible
      Dim listKeepStandardToolBarToolsVisible As New List(Of String)()

      ' LayoutFile bestimmen
      Dim LayoutFile As String
      ' The toolbar layout file follows the same naming scheme as the tab layout, but uses this
      ' manager's field name.
      LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))

      ' The tool, bar and ribbon descriptions must be complete at this point. Nothing below adds
      ' tools.
      UTbsMng.Init(UltraToolbarsManager1, dicTools,
                    dicBars, dicRibbons, LayoutFile, listKeepStandardToolBarToolsVisible)
      ' Lokalisieren
      UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

      ' Customizing is switched on only after init and localization have run.
      Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

      ' The restore point captures the toolbars as built and localized above; taking it earlier
      ' would miss that state.
      Me.UltraToolbarsManager1.CreateRestorePoint()

      ' The event wrapper is created last, once the manager holds its tools.
      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' The ribbon tabs hold the tools of the menu popups.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
    ' Builds one ribbon tab per menu, each with a single group. For example, "File" becomes tab
    ' "RibbonTabFile" with group "RibbonTabFile_Common" holding ToolDbOpen and ToolClose. The View
    ' tab also carries ToolWindows, which the View popup lacks, and there is no Window tab.
    Dim dicURT As New Dictionary(Of String, cURT)()
    For Each kvp As KeyValuePair(Of String, String()) In New Dictionary(Of String, String()) From {
        {"File", {"ToolDbOpen", "ToolClose"}},
        {"Config", {"ToolSettings", "ToolAddins", "ToolPlugins", "ToolMachine", "ToolLayCols", "ToolCtlFileDir", "ToolCtlFilesLayout"}},
        {"View", {"ToolfrmDataAll", "ToolfrmDataElc", "ToolfrmDataPrt", "ToolfrmDataAsm", "ToolfrmDataOrd", "ToolfrmDataSht", "ToolfrmDataPrg", "ToolfrmNstCfg", "ToolWindows"}},
        {"Extras", {"ToolDsToXml", "ToolDsFromXml", "ToolDsToZip", "ToolDsFromZip", "ToolDsFromZipDemo", "ToolImportFromDs", "ToolDbCompact", "ToolLockClearAll", "ToolFileSearchCheck", "ToolRestoreSettingsAndLayout", "ToolSaveSettingsAndLayout", "ToolLayoutRemove"}},
        {"Help", {"ToolInfo", "ToolHelp2", "ToolHelp", "ToolLicense", "ToolCodeMeter"}}}
      ' Each pass creates a new group dictionary, so every tab owns its own groups.
      Dim dicURTG As New Dictionary(Of String, cURTG)()
      ' Every tool in a group gets DefaultableBoolean.False, unlike the mixed values in the
      ' popups.
      dicURTG.Add("RibbonTab" & kvp.Key & "_Common", New cURTG(False, kvp.Value.Select(Function(k) New cUTP(k, Infragistics.Win.DefaultableBoolean.False)).ToList()))
      dicURT.Add("RibbonTab" & kvp.Key, New cURT(False, dicURTG))
    Next
    Return dicURT
  End Function

  ''' <summary>
  ''' Each tool of the menus reaches its method; the data windows open as MDI children.
  ''' </summary>
  Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    ' Dispatches on e.Tool.Key in the order written. A key matching no branch does nothing.
    Try
      If e.Tool.Key = "ToolDbOpen" Then
        DbOpen()
      ElseIf e.Tool.Key = "ToolClose" Then
        Close()
      ElseIf e.Tool.Key = "ToolSettings" Then
        ' The settings dialog is the property grid on the all-users settings; TimerLock knows it by
        ' its name.
        Dim objSettings As New clsPGAllUsersSettings(StA)
        Dim dlg As New dlgPropertyGrid With {.Name = "dlgSettings"}
        dlg.GalsaRen1.SelectedObject = objSettings
        dlg.ShowDialog(Me)
        ' Disposing the dialog does not affect objSettings, which is still read below.
        dlg.Dispose()
        ' If the dialog ends with no changes, nothing is saved or re-initialized.
        If objSettings.HasChanges Then
          objSettings.SaveSettings()
          ' Init and the visibility refresh run after the save, so a changed mode can show or hide
          ' the nesting and electrode tools.
          Init()
          UltraTbsMngToolsVisible()
        End If
      ElseIf e.Tool.Key = "ToolPlugins" Then
        MdiChildShow("frmPlugins")
      ElseIf e.Tool.Key = "ToolAddins" Then
        MdiChildShow("frmAddins")
      ElseIf e.Tool.Key = "ToolMachine" Then
        MdiChildShow("frmMachine")
      ElseIf e.Tool.Key = "ToolLayCols" Then
        MdiChildShow("frmLayCols")
      ElseIf e.Tool.Key = "ToolCtlFileDir" Then
        MdiChildShow("frmCtlFileDirSettings")
      ElseIf e.Tool.Key = "ToolCtlFilesLayout" Then
        MdiChildShow("frmCtlFilesLayout")
      ElseIf e.Tool.Key.StartsWith("ToolfrmData") Then
        ' "ToolfrmDataPrt" opens "frmData_Prt": frmData takes its data type from the name.
        MdiChildShow("frmData_" & e.Tool.Key.Substring("ToolfrmData".Length))
      ElseIf e.Tool.Key = "ToolfrmNstCfg" Then
        MdiChildShow("frmNstCfg")
      ElseIf e.Tool.Key = "ToolDsToXml" Then
        DsToXmlWithDlg()
      ElseIf e.Tool.Key = "ToolDsFromXml" Then
        DsFromXmlWithDlg()
      ElseIf e.Tool.Key = "ToolDsToZip" Then
        DsToZipWithDlg()
      ElseIf e.Tool.Key = "ToolDsFromZip" Then
        DsFromZipWithDlg()
      ElseIf e.Tool.Key = "ToolDsFromZipDemo" Then
        ' The demo import runs directly, with no file dialog.
        DsFromZipDemo(False)
      ElseIf e.Tool.Key = "ToolImportFromDs" Then
        ImportFromDs()
      ElseIf e.Tool.Key = "ToolDbCompact" Then
        DbCompactWithDlg()
      ElseIf e.Tool.Key = "ToolLockClearAll" Then
        LockClearAll()
      ElseIf e.Tool.Key = "ToolFileSearchCheck" Then
        ToolFileSearchCheck()
      ElseIf e.Tool.Key = "ToolRestoreSettingsAndLayout" OrElse e.Tool.Key = "ToolSaveSettingsAndLayout" Then
        ' frmMdi_Disposed starts CammanMaintenance for these keys.
        _ToolKey = e.Tool.Key
        Close()
      ElseIf e.Tool.Key = "ToolLayoutRemove" Then
        ' The same path as restore and save, plus a global flag that is set before Close.
        _ToolKey = e.Tool.Key
        clsGlobal.bolLayoutRemove = True
        Close()
      ElseIf e.Tool.Key = "ToolInfo" Then
        InfoShow()
      ElseIf e.Tool.Key = "ToolHelp" Then
        HelpShow()
      ElseIf e.Tool.Key = "ToolHelp2" Then
        Help2Show()
      ElseIf e.Tool.Key = "ToolLicense" Then
        LicenseShow()
      ElseIf e.Tool.Key = "ToolCodeMeter" Then
        CodeMeterShow()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Activates the MDI child of this name, or opens it.
  ''' </summary>
  Private Sub MdiChildShow(ByVal strKeyfrm As String)
    ' Looks for an open child by its Name, so each name opened through here has at most one
    ' window. For "frmData_Prt" already open, that window is activated and nothing is created.
    For Each frmOpen As Form In MdiChildren
      If frmOpen.Name = strKeyfrm Then
        frmOpen.Activate()
        Return
      End If
    Next
    Dim frm As Form
    ' Any "frmData_" name gets a frmData. Any name not listed falls to the Else branch and becomes
    ' a frmCtlFilesLayout.
    If strKeyfrm.StartsWith("frmData_") Then
      frm = New frmData
    ElseIf strKeyfrm = "frmNstCfg" Then
      frm = New frmNstCfg
    ElseIf strKeyfrm = "frmMachine" Then
      frm = New frmMachine
    ElseIf strKeyfrm = "frmAddins" Then
      frm = New frmAddins
    ElseIf strKeyfrm = "frmLayCols" Then
      frm = New frmLayCols
    ElseIf strKeyfrm = "frmCtlFileDirSettings" Then
      frm = New frmCtlFileDirSettings
    ElseIf strKeyfrm = "frmPlugins" Then
      frm = New frmPlugins
    Else
      frm = New frmCtlFilesLayout
    End If
    ' The lookup above and MdiChildShowsSave both find the window by this Name.
    frm.Name = strKeyfrm
    frm.MdiParent = Me
    frm.Show()
    ' A data window loads its records once it is open (ToolDbDataLoad reloads those already open).
    If _dbDcCheckCnnTables AndAlso TypeOf frm Is frmData Then CType(frm, frmData).DataLoad()
    ' Runs after Show, so the new child is already counted when the style is chosen.
    UltraTabbedMdiMngTabStyle()
  End Sub

  ''' <summary>
  ''' Reopens the data and nesting windows that were open when CAMMAN closed last.
  ''' </summary>
  Private Sub MdiChildShows()
    ' The tab manager is initialized first, so any saved layout is in place before the first child
    ' opens.
    Try
      UltraTabbedMdiMngInit()
      ' Windows reopen in the order of _lstKeyfrm, each through MdiChildShow, so a window that is
      ' already open is only activated.
      For Each strKeyfrm As String In _lstKeyfrm
        ' Nesting and the electrode window reopen only where the licence and modes show their tools.
        If strKeyfrm = "frmNstCfg" AndAlso Not clsNst.GetNstMode Then Continue For
        If strKeyfrm = "frmData_Elc" AndAlso Not GetElcMode() Then Continue For
        ' The setting key is "<form Name>.<window key>", such as "frmMdi.frmData_Prt". If no value
        ' has been stored, the default False keeps the window closed.
        If CBool(clsGlobal.StU(Name & "." & strKeyfrm, False)) Then MdiChildShow(strKeyfrm)
        ' The window takes its last resizes before the next one opens, as between the user's View clicks: the next window
        ' shrinks it behind itself, and under Mono a resize that arrives after that leaves its grid's window unmapped.
        Application.DoEvents()
      Next
      ' Set only when the loop finishes; an exception jumps past it to the message box.
      _bolMdiChildShow = True
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Notes which of the windows of _lstKeyfrm are open, for MdiChildShows.
  ''' </summary>
  Private Sub MdiChildShowsSave()
    ' Writes True or False for every key, so a window that has since closed overwrites an earlier
    ' True. This method has no handler of its own, so exceptions reach its caller.
    For Each strKeyfrm As String In _lstKeyfrm
      clsGlobal.StU(Name & "." & strKeyfrm) = MdiChildren.Any(Function(frm) frm.Name = strKeyfrm)
    Next
  End Sub

  ''' <summary>
  ''' UltraTabbedMdiMngSave uses this to decide whether to write the tab layout.
  ''' </summary>
  Private Function IsAFrmDataOpen() As Boolean
    Return MdiChildren.Any(Function(frm) TypeOf frm Is frmData)
  End Function

  ''' <summary>
  ''' Nesting follows the licence and NstMode, the electrode window the ElcMode (or the demo database).
  ''' </summary>
  Private Sub UltraTbsMngToolsVisible()
    ' Exists guards each tool so a missing key does not throw. Setting SharedProps applies to the
    ' menu, bar and ribbon instances at once.
    Try
      With UltraToolbarsManager1
        If .Tools.Exists("ToolfrmNstCfg") Then .Tools("ToolfrmNstCfg").SharedProps.Visible = clsNst.GetNstMode
        If .Tools.Exists("ToolfrmDataElc") Then .Tools("ToolfrmDataElc").SharedProps.Visible = GetElcMode()
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Title: CAMMAN, the demo mode without a licence, and the database.
  ''' </summary>
  Private Sub FormText()
    Try
      ' The title builds up in parts. A licensed session without a connection shows only the base
      ' text. An unlicensed one with a connection shows "base - demo text - [connection]".
      Dim strText As String = clsGlobal.Rm.GetString("frmMdi_Text", "CAMMAN")
      If Not clsGlobal.LicenseCam Then strText &= " - " & clsGlobal.Rm.GetString("frmMdi_TextDemo", "DEMOVERSION")
      If _dbDc IsNot Nothing Then strText &= " - [" & _dbDc.CnnStrBrowsable & "]"
      Text = strText
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub StatusStripInit()
    Try
      ' Spring lets the label take the strip's remaining width. Its Name "Status" lets other code
      ' find it by key in StatusStrip1.Items.
      Dim StatusItem As New ToolStripStatusLabel()
      StatusItem.Name = "Status"
      StatusItem.Spring = True
      StatusItem.TextAlign = ContentAlignment.MiddleLeft
      StatusItem.Text = ""
      StatusStrip1.Items.Add(StatusItem)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Texts of the Infragistics controls from the file resources of the language, then the title.
  ''' </summary>
  Private Sub FormLocalize()
    Try
      ' The current UI culture is captured once and used for all five control families.
      Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.CurrentUICulture
      clsGlobal.WinLocalize(ci, ResDir)
      clsGlobal.WinDockManagerLocalize(ci, ResDir)
      clsGlobal.WinGridLocalize(ci, ResDir)
      clsGlobal.WinTabbedMdiLocalize(ci, ResDir)
      clsGlobal.WinToolbarsManagerLocalize(ci, ResDir)
      ' The title and tool visibility are refreshed after the control texts.
      FormText()
      UltraTbsMngToolsVisible()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Chooses the connection (BrariTro.dlgDc), stores it as DcCnn and reloads the windows.
  ''' </summary>
  Private Sub DbOpen()
    ' strDcKey stays empty when the dialog is not confirmed, and the empty check below then
    ' returns before any connection is looked up.
    Try
      Dim strDcKey As String = ""
      Dim dlg As New BrariTro.dlgDc
      With dlg
        .DcKeyDefault = _DcKey
        .DcXml = EvteVik.EvteVik.DcXml
        .DbDemo = EvteVik.EvteVik.DbDemo
        .DbStd = EvteVik.EvteVik.DbStd
        If .ShowDialog(Me) = DialogResult.OK Then strDcKey = .DcKey
        ' The dialog is disposed inside the With block, after DcKey has been read.
        .Dispose()
      End With
      If strDcKey.Length = 0 Then Return
      Dim dc As BrariTro.BrariTroCls = BrariTro.BrariTroGlobal.GetDc(EvteVik.EvteVik.DcXml, strDcKey)
      ' If the connection does not initialize or its table check fails, nothing is stored and the
      ' current connection stays in use.
      If dc.IsInit AndAlso dc.CheckCnnTables(True) Then
        clsGlobal.StA("DcCnn") = dc.DataCnn
        ' The cached machine data set is cleared before GetDbDc and ToolDbDataLoad run against the
        ' new connection.
        clsGlobal.DsNcDataMachine = Nothing
        GetDbDc()
        ToolDbDataLoad()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Imports one demo zip into the database dbDc (_dbDc, which DsFromZip writes to); runs in _objTask.
  ''' </summary>
  Private Function ImportDsZip(ByVal strZipFile As String, ByVal dbDc As BrariTro.BrariTroCls) As Boolean
    ' Returns the result of DsFromZip for this file, called with _objTask and True.
    Return DsFromZip(_objTask, strZipFile, True)
  End Function

#End Region


End Class
