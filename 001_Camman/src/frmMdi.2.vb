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
  ''' Loads the per-user tabbed MDI layout if one exists, otherwise applies built-in defaults. In
  ''' both cases this form becomes the MDI container.
  ''' </summary>
  Private Sub UltraTabbedMdiMngInit()

    Try
      Dim LayoutFile As String
      ' The file name must match the one built in UltraTabbedMdiMngSave. With a form Name of
      ' "frmMdi" it is "frmMdi_UltraTabbedMdiManager1.xml" in ComDocsAppUserDir. NameOf ties it to
      ' the field name, so renaming the field or the form makes existing layouts unreachable.
      LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraTabbedMdiManager1)))

      If IO.File.Exists(LayoutFile) Then
        With Me.UltraTabbedMdiManager1
          ' MdiParent and TabCloseAction are assigned after LoadFromXml, so these values hold
          ' whatever the saved layout file contains.
          .LoadFromXml(LayoutFile)
          ' Wenn eine eigene LayoutDatei geladen wurde, dann muss der UltraTbsMng neu initialisiert werden
          ' Das Form wird in einen MDI-Container gesetellt.
          .MdiParent = Me
          .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.ActiveTab
        End With
      Else
        ' These defaults apply only when no layout file exists. A loaded layout keeps its own
        ' icon, nesting and orientation settings.
        With Me.UltraTabbedMdiManager1
          ' Das Form wird in einen MDI-Container gesetellt.
          .MdiParent = Me
          ' Icon im Tab-Header anzeigen
          .TabSettings.DisplayFormIcon = DefaultableBoolean.True
          ' Transparente Farbe für die TabImages (kein Effekt?)
          .ImageTransparentColor = Color.Silver
          ' Nur der aktive Tab wird auf Mausklick geschlossen
          .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.ActiveTab
          ' Lets the user split tabs into nested groups.
          .AllowNestedTabGroups = DefaultableBoolean.True
          ' Tabs oben links ausrichten
          .TabGroupSettings.TabOrientation = UltraWinTabs.TabOrientation.TopLeft
        End With
      End If
    Catch ex As Exception
      ' Errors are only shown, not rethrown. The form keeps opening with whatever settings were
      ' applied before the failure.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Uses the VisualStudio tab style when there are no children, or exactly one child and that
  ''' child is a frmData. Every other case uses Default: for example two frmData children, or one
  ''' child of another type.
  ''' </summary>
  Private Sub UltraTabbedMdiMngTabStyle()
    Try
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
  ''' Saves the tabbed MDI layout to the same per-user file that UltraTabbedMdiMngInit reads.
  ''' </summary>
  Private Sub UltraTabbedMdiMngSave()
    Try
      ' The layout is written only while a frmData is open and clsGlobal.LayoutSave is set.
      ' Otherwise the old file stays as it was and is loaded again on the next start.
      If (IsAFrmDataOpen() AndAlso clsGlobal.LayoutSave) Then
        Dim LayoutFile As String
        LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraTabbedMdiManager1)))
        ' Overwrites the file that UltraTabbedMdiMngInit loads on the next start.
        Me.UltraTabbedMdiManager1.SaveAsXml(LayoutFile)
      End If

    Catch ex As Exception
      ' A failed save is reported but does not stop the caller.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "UltraToolbarsManager1"



  ''' <summary>
  ''' Builds the menu bar, the popups and the ribbon from the dictionaries, loads the per-user
  ''' layout, localizes the tools and enables customizing. Popups and bars refer to tools by their
  ''' dictionary key, so renaming a key means renaming every cUTP that uses it. A duplicate key
  ''' makes Dictionary.Add throw, which skips the rest of the setup.
  ''' </summary>
  Private Sub UltraTbsMngInit()
    Try
      ' Dictionary mit allen möglichen Werkzeugen und Ihren Eigenschaften erzeugen
      Dim dicTools As New Dictionary(Of String, cUT)()
      ' StateButtonTool, EditTool, ComboBoxTool, ButtonTool, PopUpMenuTool
      dicTools.Add("ToolDbOpen", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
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
      ' This is the only entry that is not a button or popup. It lists the open MDI children.
      dicTools.Add("ToolWindows", New cUT(enumToolType.MdiWindowListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolClose", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolInfo", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolHelp2", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolHelp", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolLicense", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("ToolCodeMeter", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      dicTools.Add("MenuPopupFile", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolDbOpen", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)})))
      dicTools.Add("MenuPopupConfig", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                              New List(Of cUTP)({New cUTP("ToolSettings", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolAddins", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolPlugins", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolMachine", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolLayCols", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolCtlFileDir", Infragistics.Win.DefaultableBoolean.True),
                                                                 New cUTP("ToolCtlFilesLayout", Infragistics.Win.DefaultableBoolean.True)})))

      dicTools.Add("MenuPopupView", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolfrmDataAll", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataElc", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolfrmDataPrt", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataAsm", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataOrd", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataSht", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmDataPrg", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolfrmNstCfg", Infragistics.Win.DefaultableBoolean.True)})))

      dicTools.Add("MenuPopupWindow", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                              New List(Of cUTP)({New cUTP("ToolWindows", Infragistics.Win.DefaultableBoolean.False)})))


      ' Holds the dataset export/import, database maintenance and layout save/restore/remove
      ' tools.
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

      dicTools.Add("MenuPopupHelp", New cUT(enumToolType.PopUpMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False,
                                            New List(Of cUTP)({New cUTP("ToolInfo", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolHelp2", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolHelp", Infragistics.Win.DefaultableBoolean.False),
                                                               New cUTP("ToolLicense", Infragistics.Win.DefaultableBoolean.True),
                                                               New cUTP("ToolCodeMeter", Infragistics.Win.DefaultableBoolean.True)})))

      ' Dictionary mit StatusBar und Menu Leisen erzeugen
      Dim dicBars As New Dictionary(Of String, cUB)()
      ' ToolfrmNstCfg sits directly on the menu bar and also in MenuPopupView.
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
      ' With a form Name of "frmMdi" this gives "frmMdi_UltraToolbarsManager1.xml". It is a
      ' different file from the tabbed MDI layout.
      LayoutFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))

      ' The toolbars keep their own layout file, separate from the tabbed MDI layout. The list of
      ' standard tools to keep visible is always empty here.
      UTbsMng.Init(UltraToolbarsManager1, dicTools,
                    dicBars, dicRibbons, LayoutFile, listKeepStandardToolBarToolsVisible)
      ' Lokalisieren
      UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

      ' Customizing is enabled only after Init and Localize, so the user starts from the localized
      ' tool set.
      Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

      ' The restore point is taken last, so it holds the built, localized and customizable
      ' toolbars rather than an intermediate state.
      Me.UltraToolbarsManager1.CreateRestorePoint()

      ' Created only after the manager is fully set up. The field keeps the instance for the
      ' lifetime of the form.
      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

    Catch ex As Exception
      ' A failure here leaves _UTbsMngEvent unset and may leave customizing and the restore point
      ' unset, while the form still opens.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub


#End Region


End Class
