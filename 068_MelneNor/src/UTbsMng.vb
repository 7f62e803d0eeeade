' Builds and maintains an Infragistics UltraToolbarsManager from dictionaries of registered tools
' (dUT), toolbars (dUB) and ribbon tabs with their groups (dURT), and reconciles them with a
' layout XML file saved earlier. Init is the central path. It strips MdiMergeable nodes from the
' file and loads it, flags each registered item already present through its UExist field, and
' drops unregistered tools and tabs. It then creates only what is still missing, so a saved
' customization survives while newly registered items appear. The shared flag UTbsMngRibbonVisible
' decides throughout whether the ribbon or a classic main menu bar is shown. The remaining members
' localize captions and images, generate VB source for the dictionaries, and run the ribbon
' customization dialog, using MD5 hashes of the binary layout to detect changes.
#Region " Imports "

Imports System.Text

Imports EvteVik.Io

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.SupportDialogs.RibbonCustomizationProvider

#End Region ' Imports


''' <summary>
''' All members are Shared, so the class keeps no per-manager state; the two shared Boolean fields
''' apply to every manager initialised after they are set.
''' </summary>
Public Class UTbsMng

    ''' <summary>
    ''' Copied to UseLargeImagesOnMenu and UseLargeImagesOnToolbar only when no layout file exists
    ''' yet; a loaded layout keeps whatever it stored.
    ''' </summary>
    Private Shared UTbsUseLargeImagesOn As Boolean = True

#Region " Initialize "

    ''' <summary>
    ''' Read by Init at many points to choose between ribbon mode and main-menu-bar mode. Because it
    ''' is Shared, it must be set before Init runs, and it affects every manager initialised
    ''' afterwards.
    ''' </summary>
    Public Shared UTbsMngRibbonVisible As Boolean = True

    ''' <summary>
    ''' Initializes the Ultra Toolbars Manager
    ''' </summary>
    ''' <param name="UTbsMng"></param>
    ''' <param name="dUT"></param>
    ''' <param name="dUB"></param>
    Public Shared Sub Init(ByRef UTbsMng As UltraToolbarsManager, _
                           ByRef dUT As Dictionary(Of String, cUT), _
                           ByRef dUB As Dictionary(Of String, cUB), _
                           ByRef dURT As Dictionary(Of String, cURT), _
                           ByVal layFile As String, ByRef lQAT As List(Of String))

        ' Receives, through the ByRef argument of XmlDocumentNodeRemoveMdiMergeable, whether the
        ' layout file contains a Ribbon node. It stays False when there is no file or the file
        ' cannot be read, and later decides whether the default QAT tools are added.
        Dim bolToLargeConvert As Boolean = False

        ' *** XML File exists / will not exists on first time
        Dim bolXmlFileExists As Boolean = IO.File.Exists(layFile)
        ' Set only after LoadFromXml succeeds; every reconciliation step below and both
        ' main-menu-bar fixes at the end depend on it.
        Dim bolXmlFileLoaded As Boolean = False
        ' Ribbon visibility as stored in the loaded layout. It is compared with
        ' UTbsMngRibbonVisible at the end to switch the main menu bar on or off when the mode
        ' changed.
        Dim bolRibbonViz As Boolean = False
        Dim bolRibbonVisible As Boolean
        Dim bolXmlRibbonExists As Boolean
        ' First run without a layout: image size and full runtime customization are configured
        ' here, and no UExist flag is set by Init, so the creation loops below build every
        ' registered item.
        If Not bolXmlFileExists Then
            With UTbsMng
                .UseLargeImagesOnMenu = UTbsUseLargeImagesOn
                .UseLargeImagesOnToolbar = UTbsUseLargeImagesOn
                .RuntimeCustomizationOptions = RuntimeCustomizationOptions.All
                .ShowQuickCustomizeButton = True
            End With
        Else
            '*** If File exists load replacing new elements
            bolXmlRibbonExists = XmlDocumentNodeRemoveMdiMergeable(layFile, bolToLargeConvert)
            Try
                ' A failed load shows the exception and leaves bolXmlFileLoaded False. The
                ' reconciliation block is then skipped, and the items are built from the
                ' dictionaries alone.
                UTbsMng.LoadFromXml(layFile)
                bolXmlFileLoaded = True

                ' Read inside the Try right after loading, so it stays False when loading fails.
                bolRibbonViz = UTbsMng.Ribbon.Visible
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try

            If bolXmlFileLoaded Then
                ' Counts the ribbon tabs that came from the layout, in ribbon mode only. A count
                ' of zero means the layout brought no tabs, and the loop below then hides every
                ' toolbar it visits.
                Dim iMdiChildTabsAdded As Integer = 0
                If UTbsMngRibbonVisible Then
                    If Not UTbsMng.Ribbon Is Nothing Then
                        iMdiChildTabsAdded = UTbsMng.Ribbon.Tabs.Count
                    End If
                End If

                '*** Convert toolbars mainmenu bar to ribbon
                If bolXmlRibbonExists Then
                    ' Runs only when MdiMergeable nodes were stripped from the file, which is the
                    ' flag returned above. In ribbon mode a main menu bar is demoted; otherwise it
                    ' stays the main menu bar.
                    For Each UTb As UltraToolbar In UTbsMng.Toolbars
                        If UTb.IsMainMenuBar Then
                            If UTbsMngRibbonVisible Then
                                UTb.IsMainMenuBar = False
                            Else
                                UTb.IsMainMenuBar = True
                            End If
                        End If
                        If UTbsMngRibbonVisible Then
                            If iMdiChildTabsAdded = 0 Then
                                UTb.Visible = False
                            End If
                        End If
                    Next
                End If

                ' *** Remove LateAdded <Tools>
                ' *** Set Exist = True For Earlier Added <Tools>, if (UExist = True) then we would not re-add them
                For i As Integer = UTbsMng.Tools.Count - 1 To 0 Step -1
                    ' Iterating from the last index down keeps the remaining indices valid while
                    ' tools are removed. A layout tool whose key is in dUT is flagged so it is not
                    ' created again; any other layout tool, for example a key ToolX with no dUT
                    ' entry, is dropped.
                    Dim uTool As ToolBase = UTbsMng.Tools(i)
                    If dUT.ContainsKey(uTool.Key) Then
                        dUT(uTool.Key).UExist = True
                    Else
                        UTbsMng.Tools.Remove(uTool)
                    End If
                Next

                ' *** Remove LateAdded <Toolbars>, except Ribbon toolbars
                ' *** Set Exist = True For Earlier Added <Toolbars>, if (UExist = True) then we would not re-add them
                For i As Integer = UTbsMng.Toolbars.Count - 1 To 0 Step -1
                    ' Toolbars are only flagged, never removed. Keys starting with Ribbon are
                    ' neither flagged nor touched; they are handled by the Ribbon-prefix branches
                    ' further down.
                    Dim uToolbar As UltraToolbar = UTbsMng.Toolbars(i)
                    If uToolbar.Key.StartsWith("Ribbon") Then
                        ' No actions
                    Else
                        If dUB.ContainsKey(uToolbar.Key) Then
                            dUB(uToolbar.Key).UExist = True
                        Else
                            ' Ribbon.UltraToolbarsManager does not allow Toolbars removing
                        End If
                    End If
                Next

                ' *** AppendSection to Ribbon coming dURT structure
                If Not dURT Is Nothing Then
                    ' Runs only when both dURT and a ribbon exist. A layout tab whose key is
                    ' registered is flagged and loses every group not listed in its URTGs, and its
                    ' listed groups are flagged. An unregistered tab is first marked as a stock
                    ' item and then removed. When dURT is Nothing, the loaded tabs stay unchanged.
                    If Not UTbsMng.Ribbon Is Nothing Then
                        For i As Integer = UTbsMng.Ribbon.Tabs.Count - 1 To 0 Step -1
                            Dim uRT As Infragistics.Win.UltraWinToolbars.RibbonTab = _
                                UTbsMng.Ribbon.Tabs(i)
                            If dURT.ContainsKey(uRT.Key) Then
                                Dim ucURT As cURT = dURT(uRT.Key)
                                ucURT.UExist = True
                                For j As Integer = uRT.Groups.Count - 1 To 0 Step -1
                                    Dim uRTG As Infragistics.Win.UltraWinToolbars.RibbonGroup = _
                                        uRT.Groups(j)
                                    If ucURT.URTGs.ContainsKey(uRTG.Key) Then
                                        ucURT.URTGs(uRTG.Key).UExist = True
                                    Else
                                        uRT.Groups.Remove(uRTG)
                                    End If
                                Next
                            Else
                                ' *** RibbonTab is not reMovable is Infragistics.Win.UltraWinToolbars.Ribbon loaded applicationMenu is active
                                If Not uRT.IsStockItem Then
                                    uRT.IsStockItem = True
                                End If
                                UTbsMng.Ribbon.Tabs.Remove(uRT)
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' *** End IF Don't exists XML-File


        With UTbsMng
            ' These sizes and the style block below are applied on every run, after any layout has
            ' been loaded, so they override the values stored in the file.
            .ImageSizeSmall = New Size(16, 16)
            .ImageSizeLarge = New Size(24, 24)

            ' Office2007UICompatibility = True Is not correctly implemented in Projects
            If layFile.IndexOf("LorvotroCtl", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                .Office2007UICompatibility = False
                .MdiMergeable = False
                .Ribbon.FileMenuStyle = Infragistics.Win.UltraWinToolbars.FileMenuStyle.None
                .Ribbon.QuickAccessToolbar.Visible = False

                If Not bolXmlFileExists Then
                    .Ribbon.DisplayMode = RibbonDisplayMode.MinimizedToTabs
                End If
            ElseIf layFile.IndexOf("PluginCtl", StringComparison.CurrentCultureIgnoreCase) > -1 AndAlso _
                    layFile.IndexOf("_dlg", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                ' A PluginCtl path takes this branch only when it does not also contain _dlg; such
                ' dialog layouts fall through to the later tests.
                .Office2007UICompatibility = False
                .MdiMergeable = False
                .Ribbon.FileMenuStyle = Infragistics.Win.UltraWinToolbars.FileMenuStyle.None
                .Ribbon.QuickAccessToolbar.Visible = False

                If Not bolXmlFileExists Then
                    .Ribbon.DisplayMode = RibbonDisplayMode.MinimizedToTabs
                End If
            ElseIf layFile.IndexOf("\ctl", StringComparison.CurrentCultureIgnoreCase) > -1 Or _
                    layFile.IndexOf("_Ctl", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ' The whole path is searched, so a directory whose name starts with ctl, matched
                ' by \ctl, also selects this branch.
                .Office2007UICompatibility = False
                .MdiMergeable = False
                .Ribbon.FileMenuStyle = Infragistics.Win.UltraWinToolbars.FileMenuStyle.None
                .Ribbon.QuickAccessToolbar.Visible = False

                If Not bolXmlFileExists Then
                    .Ribbon.DisplayMode = RibbonDisplayMode.MinimizedToTabs
                End If
            ElseIf layFile.IndexOf("frmMdi", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ' For frmMdi, frmMain and the final default branch, the manager is MDI-mergeable
                ' only in ribbon mode.
                .Office2007UICompatibility = False
                If UTbsMngRibbonVisible Then
                    .MdiMergeable = True
                Else
                    .MdiMergeable = False
                End If

            ElseIf layFile.IndexOf("frmData", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                .Office2007UICompatibility = False
                ' frmData layouts are mergeable in both ribbon and classic mode.
                .MdiMergeable = True
            ElseIf layFile.IndexOf("frmMain", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                .Office2007UICompatibility = False
                If UTbsMngRibbonVisible Then
                    .MdiMergeable = True
                Else
                    .MdiMergeable = False
                End If
            Else
                ' Default branch: besides the ribbon-dependent merging, a new layout starts with
                ' the ribbon minimized to tabs.
                .Office2007UICompatibility = False
                If UTbsMngRibbonVisible Then
                    .MdiMergeable = True
                Else
                    .MdiMergeable = False
                End If
                If Not bolXmlFileExists Then
                    .Ribbon.DisplayMode = RibbonDisplayMode.MinimizedToTabs
                End If
            End If

            ' The scheme is chosen by its numeric enum value and is set through the
            ' Office2013ColorTable type, not through this manager instance.
            Office2013ColorTable.ColorScheme = CType(3, Infragistics.Win.Office2013ColorScheme)
            .Style = ToolbarStyle.Office2013
            .ShowShortcutsInToolTips = True
        End With
        ' Goes through the RibbonVisible property, so for a manager with an MDI parent manager, it
        ' is the parent's ribbon that is shown or hidden.
        RibbonVisible(UTbsMng) = UTbsMngRibbonVisible

        ' *** Create Tools (Add Tools)
        For Each Ut As KeyValuePair(Of String, cUT) In dUT
            ' Only tools left unflagged by the reconciliation are created, with the Infragistics
            ' class chosen by UToolType. Each created tool is marked PopularCommand.
            If Not Ut.Value.UExist Then
                Dim uTool As Infragistics.Win.UltraWinToolbars.ToolBase = Nothing
                Select Case Ut.Value.UToolType
                    Case enumToolType.ButtonTool
                        uTool = New Infragistics.Win.UltraWinToolbars.ButtonTool(Ut.Key)
                    Case enumToolType.StateButtonTool
                        uTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool(Ut.Key)
                    Case enumToolType.PopupMenuTool
                        uTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(Ut.Key)
                    Case enumToolType.MdiWindowListTool
                        uTool = New Infragistics.Win.UltraWinToolbars.MdiWindowListTool(Ut.Key)
                    Case enumToolType.TextBoxTool
                        uTool = New Infragistics.Win.UltraWinToolbars.TextBoxTool(Ut.Key)
                    Case enumToolType.ComboBoxTool
                        uTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool(Ut.Key)
                    Case enumToolType.ListTool
                        uTool = New Infragistics.Win.UltraWinToolbars.ListTool(Ut.Key)
                End Select

                ' Display style and shortcut come from the registration only for newly created
                ' tools; tools restored from the layout keep their saved values.
                With uTool
                    .SharedProps.DisplayStyle = Ut.Value.UDisplayStyle
                    .SharedProps.Shortcut = Ut.Value.UShortcut
                    .SharedProps.PopularCommand = True
                End With
                UTbsMng.Tools.Add(uTool)
            End If
        Next

        ' *** Add PopupMenuTool - Tools
        For Each Ut As KeyValuePair(Of String, cUT) In dUT
            ' Second pass, run after every registered tool exists in Tools, so both the popup and
            ' its child keys can be resolved by key.
            If (Ut.Value.UToolType = enumToolType.PopupMenuTool) AndAlso _
               Not Ut.Value.UTools Is Nothing Then
                Dim uPopupMenuTool As Infragistics.Win.UltraWinToolbars.PopupMenuTool = _
                    UTbsMng.Tools(Ut.Key)
                For Each uTool As cUTP In Ut.Value.UTools
                    ' A child is added when either the child tool or the popup was not in the
                    ' loaded layout. When both came from the layout, the saved popup contents are
                    ' left as they are. The Exists check keeps a key from being added to the same
                    ' popup twice.
                    If Not (dUT(uTool.UKey).UExist = True) Or Not (Ut.Value.UExist = True) Then
                        If Not uPopupMenuTool.Tools.Exists(uTool.UKey) Then
                            uPopupMenuTool.Tools.AddTool(uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                        End If
                    End If
                Next
            End If
        Next

        ' Read back after the setter above, so it reports the parent manager's ribbon when there
        ' is one.
        bolRibbonVisible = RibbonVisible(UTbsMng)

        ' *** Add Toolbars (Now only MenuBar would be added)
        For Each Ub As KeyValuePair(Of String, cUB) In dUB
            ' Select Case True runs the first Case whose expression is True. Ribbon-prefixed keys
            ' hit the empty Case and never create an UltraToolbar.
            Select Case True
                Case Ub.Key.StartsWith("Ribbon")
                Case Else
                    ' *** Any other registered MenuBar (than UltraToolbarsManager1_Toolbars_Dock_Area_Top)
                    If Not Ub.Value.UExist Then
                        ' A new toolbar takes its docked position, column and row from the
                        ' registration. In ribbon mode every such toolbar is hidden, and a main
                        ' menu bar is also demoted. Outside ribbon mode, only toolbars without
                        ' registered tools are hidden.
                        Dim uToolbar As UltraToolbar = UTbsMng.Toolbars.AddToolbar(Ub.Key)
                        With uToolbar
                            .DockedPosition = Ub.Value.UDockedPosition
                            .DockedColumn = Ub.Value.UDockedColumn
                            .DockedRow = Ub.Value.UDockedRow
                            If Ub.Value.UIsMainMenuBar Then
                                If bolRibbonVisible Then
                                    .IsMainMenuBar = False
                                    .Visible = False
                                Else
                                    .IsMainMenuBar = Ub.Value.UIsMainMenuBar
                                    .Visible = True
                                End If
                            ElseIf bolRibbonVisible Then
                                .Visible = False
                            ElseIf Ub.Value.UTools Is Nothing OrElse Ub.Value.UTools.Count = 0 Then
                                ' *** If no <Tools> added to Toolbar then Toolbar.Visible = False
                                .Visible = False
                            Else
                                .Visible = True
                            End If
                        End With
                        uToolbar = Nothing
                    End If
            End Select

            ' *** Add RibbonAreaLeft, ... - Tools
            If Not Ub.Value.UTools Is Nothing Then
                ' Tools listed for the three application-menu areas are added only in ribbon mode.
                ' They follow the popup rule: a tool is added when it or the list entry is new,
                ' and it is never added twice.
                If Ub.Key.StartsWith("Ribbon.ApplicationMenu.ToolAreaLeft") Then
                    If UTbsMngRibbonVisible Then
                        With UTbsMng.Ribbon.ApplicationMenu.ToolAreaLeft
                            For Each uTool As cUTP In Ub.Value.UTools
                                If Not (dUT(uTool.UKey).UExist = True) Or Not (Ub.Value.UExist = True) Then
                                    If Not .Tools.Exists(uTool.UKey) Then
                                        .Tools.AddTool(uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                                    End If
                                End If
                            Next
                        End With
                    End If
                ElseIf Ub.Key.StartsWith("Ribbon.ApplicationMenu.ToolAreaRight") Then
                    If UTbsMngRibbonVisible Then
                        With UTbsMng.Ribbon.ApplicationMenu.ToolAreaRight
                            For Each uTool As cUTP In Ub.Value.UTools
                                If Not (dUT(uTool.UKey).UExist = True) Or Not (Ub.Value.UExist = True) Then
                                    If Not .Tools.Exists(uTool.UKey) Then
                                        .Tools.AddTool(uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                                    End If
                                End If
                            Next
                        End With
                    End If
                ElseIf Ub.Key.StartsWith("Ribbon.ApplicationMenu.FooterToolbar") Then
                    If UTbsMngRibbonVisible Then
                        With UTbsMng.Ribbon.ApplicationMenu.FooterToolbar
                            For Each uTool As cUTP In Ub.Value.UTools
                                If Not (dUT(uTool.UKey).UExist = True) Or Not (Ub.Value.UExist = True) Then
                                    If Not .Tools.Exists(uTool.UKey) Then
                                        .Tools.AddTool(uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                                    End If
                                End If
                            Next
                        End With
                    End If
                Else
                    ' Every other key, including a Ribbon-prefixed key outside the three areas, is
                    ' looked up as an existing toolbar, so it must have been loaded or created
                    ' above.
                    With UTbsMng.Toolbars(Ub.Key)
                        For Each uTool As cUTP In Ub.Value.UTools
                            If Not (dUT(uTool.UKey).UExist = True) Or Not (Ub.Value.UExist = True) Then
                                If Not .Tools.Exists(uTool.UKey) Then
                                    .Tools.AddTool(uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                                End If
                            End If
                        Next
                    End With
                End If
            End If
        Next

        ' *** RibbonTabGroups ***
        If UTbsMngRibbonVisible Then
            ' *** Modify MergerOrder of dURT (broken by GroupByBox)
            RibbonMergeOrder(dURT)

            ' Each registered tab and group is fetched or created, but the MergerOrder from
            ' RibbonMergeOrder only reaches newly created ones. A group absent from the layout
            ' receives every registered tool. A saved group only gains tools that were themselves
            ' absent from the layout, and those are made visible.
            If Not dURT Is Nothing Then
                For Each Urt As KeyValuePair(Of String, cURT) In dURT
                    Dim uRTab As Infragistics.Win.UltraWinToolbars.RibbonTab = _
                        GetRibbonTab(UTbsMng.Ribbon, Urt.Key, Urt.Value.MergerOrder)

                    For Each URtg As KeyValuePair(Of String, cURTG) In Urt.Value.URTGs
                        Dim uRGroup As Infragistics.Win.UltraWinToolbars.RibbonGroup = _
                            GetRibbonTabGroup(uRTab, URtg.Key, URtg.Value.MergerOrder)
                        If URtg.Value.UExist = False Then
                            For Each uTool As cUTP In URtg.Value.UTools
                                GetRibbonTabGroupTool(uRGroup, uTool.UKey).CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                            Next
                        Else
                            For Each uTool As cUTP In URtg.Value.UTools
                                ' Post dynamic added
                                If dUT.ContainsKey(uTool.UKey) Then
                                    If Not dUT(uTool.UKey).UExist Then
                                        Dim uTool2 As ToolBase = GetRibbonTabGroupTool(uRGroup, uTool.UKey)
                                        uTool2.CustomizedIsFirstInGroup = uTool.UIsFirstInGroup
                                        uTool2.SharedProps.Visible = True
                                    End If
                                End If
                            Next
                        End If
                    Next
                Next
            End If

            ' *** Add Tools to QAT - If XML file didn't exit
            ' *** Add Tools to QAT - If XML file alternate because no Match with window layout
            If (Not bolXmlFileExists Or Not bolToLargeConvert) AndAlso Not lQAT Is Nothing AndAlso lQAT.Count > 0 Then
                ' QAT defaults are added only if lQAT has entries, and only when there was no
                ' layout file or the file had no Ribbon node or could not be read.
                For Each qTKey As String In lQAT
                    UTbsMng.Ribbon.QuickAccessToolbar.Tools.AddTool(qTKey)
                Next
            End If

            With UTbsMng
                ' RefreshMerge applies the new items to the MDI merge. A restore point is created
                ' only if none exists yet, so an earlier one is kept.
                .RefreshMerge()
                If Not .HasRestorePoint Then
                    .CreateRestorePoint()
                End If
                .RuntimeCustomizationOptions = RuntimeCustomizationOptions.All
                .ShowQuickCustomizeButton = True
            End With
        Else
            ' Classic mode after a layout saved in ribbon mode. The first registered non-ribbon
            ' toolbar that is flagged as main menu bar and exists in the layout is made the main
            ' menu bar and shown, and the loop stops there.
            If bolXmlFileExists Then
                If bolXmlFileLoaded Then
                    If bolRibbonViz Then
                        For Each uToolbarKVP As KeyValuePair(Of String, cUB) In dUB
                            If Not uToolbarKVP.Key.StartsWith("Ribbon") Then
                                If UTbsMng.Toolbars.IndexOf(uToolbarKVP.Key) > -1 Then
                                    Dim uToolbar As UltraToolbar = UTbsMng.Toolbars.Item(uToolbarKVP.Key)
                                    If uToolbarKVP.Value.UIsMainMenuBar Then
                                        uToolbar.IsMainMenuBar = uToolbarKVP.Value.UIsMainMenuBar
                                        uToolbar.Visible = True
                                        Exit For
                                    End If
                                    uToolbar = Nothing
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' *** If XMLfile exists and UTbsMng.Visible changed from False (or empty) to True
        If UTbsMngRibbonVisible Then
            ' Reverse case: ribbon mode now, but the loaded layout had the ribbon hidden. The
            ' first matching main menu bar is demoted and hidden, so it does not appear next to
            ' the ribbon.
            If bolXmlFileLoaded AndAlso Not bolRibbonViz Then
                For Each uToolbarKVP As KeyValuePair(Of String, cUB) In dUB
                    If Not uToolbarKVP.Key.StartsWith("Ribbon") Then
                        If UTbsMng.Toolbars.IndexOf(uToolbarKVP.Key) > -1 Then
                            Dim uToolbar As UltraToolbar = UTbsMng.Toolbars.Item(uToolbarKVP.Key)
                            If uToolbarKVP.Value.UIsMainMenuBar Then
                                uToolbar.IsMainMenuBar = False
                                uToolbar.Visible = False
                                Exit For
                            End If
                            uToolbar = Nothing
                        End If
                    End If
                Next
            End If
        End If

    End Sub

#Region " RibbonMergeOrder "

    ''' <summary>
    ''' Modify MergerOrder of dURT (broken by GroupByBox)
    ''' </summary>
    ''' <param name="dURT"></param>
    ''' <remarks></remarks>
    Private Shared Sub RibbonMergeOrder(ByRef dURT As Dictionary(Of String, cURT))
        ' A tab's position in this list becomes its MergerOrder; for example, File gives 0 and
        ' Help gives 9.
        Dim lstRibbonTab As New List(Of String)(New String() {"File", "Config", "Tool", _
                                                              "Elc", "Nst", "View", "Layout", _
                                                              "Extras", "Plugins", "Help"})
        ' Same scheme for groups: the part of a group key after its first underscore is looked up
        ' here; for example, Edit gives 2.
        Dim lstRibbonTabGroup As New List(Of String) _
                                                 (New String() {"License", _
                                                                "All", _
                                                                "Edit", _
                                                                "Electrode", _
                                                                 "Nest", _
                                                                 "Common", _
                                                                 "Camtek", _
                                                                 "Export", _
                                                                 "Import", _
                                                                 "Settings", _
                                                                 "Plugins", _
                                                                 "Report", _
                                                                 "Solid", _
                                                                 "Table", _
                                                                 "Menu", _
                                                                 "Save", _
                                                                 "Reset", _
                                                                 "Service", _
                                                                 "Clipboard", _
                                                                 "Filter", _
                                                                 "Find", _
                                                                 "Replace", _
                                                                 "Ctl", _
                                                                 "PluginCtl", _
                                                                 "PluginDll", _
                                                                 "PluginExe"})
        Dim iRibbonTab As Integer = -1
        Dim iRibbonTabGroup As Integer = -1
        Dim iRibbonTab_ As Integer = -1

        Dim sRibbonTab As String = String.Empty
        Dim sRibbonTabGroup As String = String.Empty

        If Not dURT Is Nothing Then
            For Each Urt As KeyValuePair(Of String, cURT) In dURT
                ' Every occurrence of RibbonTab is removed before the lookup, so RibbonTabView
                ' becomes View and gets MergerOrder 5. The list lookup is case-sensitive, and
                ' names not in the list keep their current MergerOrder.
                sRibbonTab = Urt.Key.Replace("RibbonTab", "").Trim()
                iRibbonTab = lstRibbonTab.IndexOf(sRibbonTab)
                If iRibbonTab > -1 Then
                    Urt.Value.MergerOrder = iRibbonTab
                End If

                For Each URtg As KeyValuePair(Of String, cURTG) In Urt.Value.URTGs
                    ' A key such as RibbonGroup_Edit is cut after its first underscore to Edit and
                    ' gets 2. A key without an underscore is compared whole, and A_B_Save becomes
                    ' B_Save, which is not listed.
                    sRibbonTabGroup = URtg.Key.Trim()
                    iRibbonTab_ = sRibbonTabGroup.IndexOf("_")
                    If iRibbonTab_ > -1 Then
                        sRibbonTabGroup = sRibbonTabGroup.Substring(iRibbonTab_ + 1).Trim()
                    End If
                    iRibbonTabGroup = lstRibbonTabGroup.IndexOf(sRibbonTabGroup)
                    If iRibbonTabGroup > -1 Then
                        URtg.Value.MergerOrder = iRibbonTabGroup
                    End If
                Next
            Next
        End If
    End Sub

#End Region

#End Region

#Region " RibbonVisible Property "

    ''' <summary>
    ''' Parameterised shared property. Both getter and setter work on the MDI parent manager's
    ''' ribbon when MdiParentManager is set, and on the manager's own ribbon otherwise.
    ''' </summary>
    Public Shared Property RibbonVisible(ByVal UTbsMng As UltraToolbarsManager) As Boolean
        ' *** Gets or sets the RibbonVisible property
        ' ***   Visible  - Parent (MDI-Parent-Form) Ribbon
        ' ***   Hidden   - Child (MDI-Child-Form) Ribbon
        Get
            Dim bolRibbonVisible As Boolean = UTbsMng.Ribbon.Visible
            If Not UTbsMng.MdiParentManager Is Nothing Then
                bolRibbonVisible = UTbsMng.MdiParentManager.Ribbon.Visible
            End If
            Return bolRibbonVisible
        End Get

        Set(ByVal value As Boolean)
            If Not UTbsMng.MdiParentManager Is Nothing Then
                ' The setter writes only when the value differs, leaving the ribbon untouched
                ' otherwise.
                If Not (UTbsMng.MdiParentManager.Ribbon.Visible = value) Then
                    UTbsMng.MdiParentManager.Ribbon.Visible = value
                End If
            Else
                If Not (UTbsMng.Ribbon.Visible = value) Then
                    UTbsMng.Ribbon.Visible = value
                End If
            End If
        End Set
    End Property

#End Region

#Region " Ribbon Tab Key and Selected Tab Key "

    ''' <summary>
    ''' Sets the selected Ribbon Tab
    ''' </summary>
    Public Shared Sub SetRibbonSelectedTab(ByRef UTbsMng As UltraToolbarsManager, _
                                           ByVal TabKey As String)
        ' Resolves to the parent manager as RibbonVisible does. The first tab whose lower-cased
        ' key contains the lower-cased TabKey is selected; for example, view matches
        ' RibbonTabView. The loop stops at that first match even when that tab is hidden, so a
        ' later visible match is not tried. An empty TabKey matches the first tab.
        Dim utbmDlg As UltraToolbarsManager = UTbsMng
        If Not UTbsMng.MdiParentManager Is Nothing Then
            utbmDlg = UTbsMng.MdiParentManager
        End If
        If utbmDlg.Ribbon.Visible Then
            For Each uRT As Infragistics.Win.UltraWinToolbars.RibbonTab In utbmDlg.Ribbon.Tabs
                If uRT.Key.ToLower().IndexOf(TabKey.ToLower()) > -1 Then
                    If uRT.Visible Then
                        uRT.BringIntoView()
                        utbmDlg.Ribbon.SelectedTab = uRT
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    '''   Returns the ActiveMdiChild SelectedRibbonTab Key
    '''   This can be used when the layout changes
    ''' </summary>
    ''' <returns>Ribbon Selected Tab Key</returns>
    ''' <remarks>
    '''   Usage on frmMdi_Activated call
    '''   Call changing create of destroy MDIChild and frmMdi_Activated
    '''   Return the current selected Ribbontab name
    ''' </remarks>
    Public Shared Function GetRibbonSelectedTab(ByRef UTbsMng As UltraToolbarsManager) As String
        ' Resolves to the parent manager when there is one. Returns an empty string when that
        ' ribbon is hidden or no tab is selected.
        Dim utbmDlg As UltraToolbarsManager = UTbsMng
        If Not UTbsMng.MdiParentManager Is Nothing Then
            utbmDlg = UTbsMng.MdiParentManager
        End If
        If utbmDlg.Ribbon.Visible Then
            If Not utbmDlg.Ribbon.SelectedTab Is Nothing Then
                Return utbmDlg.Ribbon.SelectedTab.Key
            End If
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Get-or-create by key. MergeOrder is written only for a newly added tab and only when
    ''' iMergerOrder is not -1, so an existing tab keeps its saved order.
    ''' </summary>
    Public Shared Function GetRibbonTab(ByRef uR As Ribbon, ByVal uRTKey As String, _
                                        ByVal iMergerOrder As Integer) As RibbonTab
        If (uR.Tabs.Exists(uRTKey)) Then
            Return uR.Tabs(uRTKey)
        Else
            Dim uRT1 As RibbonTab = uR.Tabs.Add(uRTKey)
            If iMergerOrder > -1 Then
                uRT1.MergeOrder = iMergerOrder
            End If
            Return uRT1
        End If
    End Function

    ''' <summary>
    ''' Same get-or-create rule for groups: an existing group keeps its order, and a new one gets
    ''' iMergerOrder unless it is -1.
    ''' </summary>
    Public Shared Function GetRibbonTabGroup(ByRef uRT As RibbonTab, ByVal uRTGKey As String, _
                                              ByVal iMergerOrder As Integer) As RibbonGroup
        If (uRT.Groups.Exists(uRTGKey)) Then
            Return uRT.Groups(uRTGKey)
        Else
            Dim uRTG1 As RibbonGroup = uRT.Groups.Add(uRTGKey)
            If iMergerOrder > -1 Then
                uRTG1.MergeOrder = iMergerOrder
            End If
            Return uRTG1
        End If
    End Function

    ''' <summary>
    ''' Returns the group's tool for the key if present, otherwise the tool instance added to the
    ''' group by AddTool.
    ''' </summary>
    Public Shared Function GetRibbonTabGroupTool(ByRef uRTG As RibbonGroup, ByVal uTKey As String) As Infragistics.Win.UltraWinToolbars.ToolBase
        If (uRTG.Tools.Exists(uTKey)) Then
            Return uRTG.Tools(uTKey)
        Else
            Return uRTG.Tools.AddTool(uTKey)
        End If
    End Function

#End Region

#Region " Code "

    ''' <summary>
    ''' Call Code in clsUTbsMng.Code(ref UltraToolbarsManager UTbsMng)
    ''' Sets System.Windows.Forms.Clipboard.SetText(string VBcode)
    ''' </summary>
    ''' <param name="UTbsMng">Pass Instance of frm.UTbsMng</param>
    Public Shared Sub Code(ByRef UTbsMng As UltraToolbarsManager)
        ' Builds VB source that recreates the current tools and toolbars as dUT and dUB
        ' registrations and copies it to the clipboard. Plain tools come first, popup menus follow
        ' in a second pass with their child lists, and toolbars come last.
        Dim st As New StringBuilder

        st.AppendLine("Dim dUT As New Dictionary(Of String, cUT)")


        ' The shortcut is written with its enum type (Shortcut.None for none), so the generated
        ' argument compiles.
        st.AppendLine("'** ToolBase")
        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In UTbsMng.Tools

            ' Each recognised tool type emits the same cUT line with its own enumToolType. Any
            ' other type emits enumToolType.XXX, and popups are skipped here and written in the
            ' next pass.
            If TypeOf uTool Is Infragistics.Win.UltraWinToolbars.ButtonTool Then
                st.AppendLine("dUT.Add(""" & uTool.Key & _
                                 """, New cUT(enumToolType.ButtonTool, " & _
                                 "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                 uTool.SharedProps.DisplayStyle.ToString & _
                                 ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                 ", False, Nothing))")
            ElseIf TypeOf uTool Is Infragistics.Win.UltraWinToolbars.StateButtonTool Then
                st.AppendLine("dUT.Add(""" & uTool.Key & _
                                 """, New cUT(enumToolType.StateButtonTool, " & _
                                 "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                 uTool.SharedProps.DisplayStyle.ToString & _
                                 ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                 ", False, Nothing))")
            ElseIf TypeOf uTool Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then
                ' NoActions
            ElseIf TypeOf uTool Is Infragistics.Win.UltraWinToolbars.MdiWindowListTool Then
                st.AppendLine("dUT.Add(""" & uTool.Key & _
                                 """, New cUT(enumToolType.MdiWindowListTool, " & _
                                 "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                 uTool.SharedProps.DisplayStyle.ToString & _
                                 ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                 ", False, Nothing))")
            ElseIf TypeOf uTool Is Infragistics.Win.UltraWinToolbars.TextBoxTool Then
                st.AppendLine("dUT.Add(""" & uTool.Key & _
                                 """, New cUT(enumToolType.TextBoxTool, " & _
                                 "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                 uTool.SharedProps.DisplayStyle.ToString & _
                                 ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                 ", False, Nothing))")
            Else
                st.AppendLine("dUT.Add(""" & uTool.Key & _
                                               """, New cUT(enumToolType.XXX, " & _
                                               "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                               uTool.SharedProps.DisplayStyle.ToString & _
                                               ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                               ", False, Nothing))")
            End If
        Next
        st.AppendLine()
        st.AppendLine()
        st.AppendLine("'** PopupMenuTool")
        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In UTbsMng.Tools
            If TypeOf uTool Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then

                Dim uPT As Infragistics.Win.UltraWinToolbars.PopupMenuTool = CType(uTool, Infragistics.Win.UltraWinToolbars.PopupMenuTool)

                ' A popup without children gets Nothing as its list. Otherwise each child gets one
                ' cUTP line with its CustomizedIsFirstInGroup and a line continuation, and every
                ' child but the last also gets a comma. For children A and B, the lines are New
                ' cUTP("A", ...), _ then New cUTP("B", ...) _ then })).
                If uPT.Tools.Count = 0 Then
                    st.AppendLine("dUT.Add(""" & uTool.Key & _
                                               """, New cUT(enumToolType.PopupMenuTool, " & _
                                               "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                               uTool.SharedProps.DisplayStyle.ToString & _
                                               ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                               ", False, Nothing))")
                Else
                    st.AppendLine("dUT.Add(""" & uTool.Key & _
                                               """, New cUT(enumToolType.PopupMenuTool, " & _
                                               "Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & _
                                               uTool.SharedProps.DisplayStyle.ToString & _
                                               ", Shortcut." & uTool.SharedProps.Shortcut.ToString & _
                                               ", False, _")
                    st.AppendLine("New List(Of cUTP)(New cUTP() { _")
                    For i As Integer = 0 To uPT.Tools.Count - 1
                        If i < uPT.Tools.Count - 1 Then
                            st.AppendLine("New cUTP(""" & uPT.Tools(i).Key & """, Infragistics.Win.DefaultableBoolean." & uPT.Tools(i).CustomizedIsFirstInGroup.ToString & "), _")
                        Else
                            st.AppendLine("New cUTP(""" & uPT.Tools(i).Key & """, Infragistics.Win.DefaultableBoolean." & uPT.Tools(i).CustomizedIsFirstInGroup.ToString & ") _")
                        End If
                    Next
                    st.AppendLine("})))")
                End If

                uPT = Nothing
                st.AppendLine()
            End If
        Next

        ' ****************************************
        st.AppendLine()
        st.AppendLine("'*** Toolbar")
        st.AppendLine("Dim dUB As New Dictionary(Of String, cUB)")
        For Each uToolbars As Infragistics.Win.UltraWinToolbars.UltraToolbar In UTbsMng.Toolbars
            ' Toolbars follow the same scheme, writing docked position, column and row. The two
            ' False arguments are fixed text, not read from the toolbar.
            If uToolbars.Tools.Count = 0 Then
                st.AppendLine("dUB.Add(""" & uToolbars.Key & _
                              """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & _
                              uToolbars.DockedPosition.ToString & _
                              ", " & uToolbars.DockedColumn & _
                              ", " & uToolbars.DockedRow & _
                              ", False, False, " & _
                              "Nothing))")
            Else
                st.AppendLine("dUB.Add(""" & uToolbars.Key & _
                           """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & _
                           uToolbars.DockedPosition.ToString & _
                           ", " & uToolbars.DockedColumn & _
                           ", " & uToolbars.DockedRow & _
                           ", False, False, _")
                st.AppendLine("New List(Of cUTP)(New cUTP() { _")

                For i As Integer = 0 To uToolbars.Tools.Count - 1
                    If i < uToolbars.Tools.Count - 1 Then
                        st.AppendLine("New cUTP(""" & uToolbars.Tools(i).Key & """, Infragistics.Win.DefaultableBoolean." & uToolbars.Tools(i).CustomizedIsFirstInGroup.ToString & "), _")
                    Else
                        st.AppendLine("New cUTP(""" & uToolbars.Tools(i).Key & """, Infragistics.Win.DefaultableBoolean." & uToolbars.Tools(i).CustomizedIsFirstInGroup.ToString & ") _")
                    End If
                Next
                st.AppendLine("})))")
            End If

            st.AppendLine()
        Next

        st.AppendLine()
        st.AppendLine()

        ' These closing lines refer to Me and UltraToolbarsManager1, so the output is meant for
        ' pasting into a form's code.
        st.AppendLine("Dim layFile As String = EvteVik.EvteVik.PathCombine(clsGlobal.ComDocsAppUserDir, String.Format(""{0}_{1}.xml"", Me.Name, ""UltraToolbarsManager1""))")
        st.AppendLine("clsUTbsMng.Init(Me.UltraToolbarsManager1, dUT, dUB, layFile)")

        ' Clipboard.SetText needs an STA thread, as a WinForms UI thread is.
        Clipboard.SetText(st.ToString)
    End Sub

#End Region

#Region " Localize "

    ''' <summary>
    ''' Localize UTbsMng.Style.Toolbar.Toolar_Text 
    ''' Localize UTbsMng.Tools    SharedProps.Caption
    ''' Localize UTbsMng.Tools    SharedProps.ToolTipText
    ''' Localize UTbsMng.Tools    SharedProps.Appearances
    ''' Localize UTbsMng.Tools    SharedProps.AppearancesSmall
    ''' Localize UTbsMng.Ribbon.Tab.RibbonTabGroups Caption
    ''' </summary>
    ''' <param name="UTbsMng"></param>
    ''' <param name="Rm">Pass oRm=frmMain.Rm</param>
    Public Shared Sub Localize(ByRef UTbsMng As UltraToolbarsManager, ByRef Rm As MelneNorResources.MelneNorResourceManager, ByVal AppImgKey As String)
        ' One Try covers the whole method, so the first exception shows a message and skips all
        ' remaining localization.
        Try

            ' The application image key is used only when one is given. With the Office2013 style,
            ' the menu button gets a blank 16x16 bitmap and no caption or file menu; otherwise it
            ' gets the resource image at clsGlobal.Size24.
            If Not String.IsNullOrEmpty(AppImgKey) Then
                If UTbsMng.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2013 Then
                    UTbsMng.Ribbon.ApplicationMenuButtonImage = New Bitmap(16, 16)
                    UTbsMng.Ribbon.FileMenuButtonCaptionVisible = False
                    UTbsMng.Ribbon.FileMenuStyle = FileMenuStyle.None
                Else
                    UTbsMng.Ribbon.ApplicationMenuButtonImage = Rm.GetImage(AppImgKey, clsGlobal.Size24)
                End If
            End If

            '** UltraToolbar.Text
            For Each tToolbar As Infragistics.Win.UltraWinToolbars.UltraToolbar In UTbsMng.Toolbars
                ' Each toolbar's text is read from the resource key <Key>_Text, with the toolbar
                ' key passed as the second argument.
                tToolbar.Text = Rm.GetString(tToolbar.Key & "_Text", tToolbar.Key)
            Next

            ' Pairs of regex pattern and replacement, applied to a key in list order, give the
            ' second argument for caption lookups. Each pattern is anchored with ^, so only a
            ' leading prefix can be removed.
            Dim lstPatternReplacement As New List(Of String())


            ' *** First affected remove Tool Prefix
            ' *** VGA Ads PCA Add Plugin   PluginCtl, PluginDll, PluginExe_ PluginFile -> File_ -> File => PFile
            '                              PluginExe_BrdCalc
            lstPatternReplacement.Add(New String() {"^Tool", ""})
            ' *** Second affected remove MenuPopup Prefix
            ' *** MenuPopupRibbonTab_ElcAds        -> RibbonTab_ElcAds
            lstPatternReplacement.Add(New String() {"^MenuPopup", ""})
            ' *** Third affected PluginCtl         -> Ctl
            lstPatternReplacement.Add(New String() {"^PluginCtl", ""})
            ' *** Third affected PluginDll         -> Dll
            lstPatternReplacement.Add(New String() {"^PluginDll", ""})
            ' *** Forth affected PluginExe_BrdCalc -> BrdCalc
            lstPatternReplacement.Add(New String() {"^PluginExe_", ""})


            '** Tools
            Dim bmpSmall As Image = Nothing
            Dim bmpLarge As Image = Nothing
            Dim strKey As String = String.Empty

            For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In UTbsMng.Tools
                ' *** VGA Ads PCA Add Plugin   PluginCtl, PluginDll, PluginExe_ PluginFile -> File_ -> File => PFile
                ' *** MenuPopupRibbonTab_ElcAds        -> RibbonTab_ElcAds
                ' *** PluginDll         -> Dll
                ' *** PluginExe_BrdCalc -> BrdCalc


                strKey = Text.StrRegexReplaceList(uTool.Key, lstPatternReplacement)

                ' Plugin tools, whose keys start with PluginCtl, PluginDll or PluginExe, are
                ' skipped and keep their current caption and images.
                If Not uTool.Key.StartsWith("PluginCtl") AndAlso Not uTool.Key.StartsWith("PluginDll") AndAlso Not uTool.Key.StartsWith("PluginExe") Then
                    ' *** New NullExceptionFree Rm.GetString
                    uTool.SharedProps.Caption = Rm.GetString(uTool.Key & "_Caption", strKey)
                    ' The tooltip always mirrors the localized caption.
                    uTool.SharedProps.ToolTipText = uTool.SharedProps.Caption

                    ' *** New NullExceptionFree Rm.GetImage
                    bmpSmall = Rm.GetImage(uTool.Key, clsGlobal.Size16)
                    bmpLarge = Rm.GetImage(uTool.Key, clsGlobal.Size24)

                    ' Both images are set only when the small image is found; in that case, the
                    ' large image is assigned even if it is Nothing.
                    If Not IsNothing(bmpSmall) Then
                        uTool.SharedProps.AppearancesSmall.Appearance.Image = bmpSmall
                        uTool.SharedProps.AppearancesLarge.Appearance.Image = bmpLarge
                    End If
                    ' State buttons also look up <Key>Pressed images for their pressed state, with
                    ' the same small-image condition.
                    If TypeOf uTool Is Infragistics.Win.UltraWinToolbars.StateButtonTool Then
                        bmpSmall = Rm.GetImage(uTool.Key & "Pressed", clsGlobal.Size16)
                        bmpLarge = Rm.GetImage(uTool.Key & "Pressed", clsGlobal.Size24)
                        If Not IsNothing(bmpSmall) Then
                            uTool.SharedProps.AppearancesSmall.PressedAppearance.Image = bmpSmall
                            uTool.SharedProps.AppearancesLarge.PressedAppearance.Image = bmpLarge
                        End If
                    End If
                End If
            Next

            ' *** Ribbon
            For Each uRT As Infragistics.Win.UltraWinToolbars.RibbonTab In UTbsMng.Ribbon.Tabs
                '** RibbonTab.Caption
                ' *** VGA Ads PCA Add Plugin   PluginCtl, PluginDll, PluginExe_ PluginFile -> File_ -> File => PFile
                ' *** MenuPopupRibbonTab_ElcAds        -> RibbonTab_ElcAds
                ' *** PluginDll         -> Dll
                ' *** PluginExe_BrdCalc -> BrdCalc
                strKey = Text.StrRegexReplaceList(uRT.Key, lstPatternReplacement)
                ' *** New NullExceptionFree Rm.GetString
                uRT.Caption = Rm.GetString(uRT.Key & "_Caption", strKey)

                '** RibbonTabGroup.Caption
                For Each uRg As Infragistics.Win.UltraWinToolbars.RibbonGroup In uRT.Groups

                    ' *** VGA Ads PCA Add Plugin   PluginCtl, PluginDll, PluginExe_ PluginFile -> File_ -> File => PFile
                    ' *** MenuPopupRibbonTab_ElcAds        -> RibbonTab_ElcAds
                    ' *** PluginDll         -> Dll
                    ' *** PluginExe_BrdCalc -> BrdCalc
                    strKey = Text.StrRegexReplaceList(uRg.Key, lstPatternReplacement)
                    ' *** New NullExceptionFree Rm.GetString
                    uRg.Caption = Rm.GetString(uRg.Key & "_Caption", strKey)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub


#End Region

#Region " StateButtonPopupMenuDropDown "

    ' *** PopupMenuTools within PopupMenuTools
    Public Shared Sub StateButtonPopupMenuDropDown(ByVal objTbToolBase As Infragistics.Win.UltraWinToolbars.ToolBase)
        ' Showing PopupMenu Bottom-Up (Closing from Top-Down)
        ' PopupMenu in PopupMenu in PopupMenu

        Dim lAllTb As New List(Of Infragistics.Win.UltraWinToolbars.PopupMenuTool)
        ' *** Only showing here highest and all Level below the last PopupMenuTool in the hierarchy
        Do
            ' Walks up the Owner chain while each owner is a PopupMenuTool, inserting at index 0,
            ' so the list ends up outermost first; a tool in popup B inside popup A yields A, B.
            If objTbToolBase.Owner Is Nothing Then Exit Do
            If TypeOf objTbToolBase.Owner Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then
                lAllTb.Insert(0, objTbToolBase.Owner)
                objTbToolBase = objTbToolBase.Owner
            Else
                Exit Do
            End If
        Loop

        ' *** TBC only show menu if click -> mnuTableTblcalc -> Main
        For Each uTool As Infragistics.Win.UltraWinToolbars.PopupMenuTool In lAllTb
            ' The popups are opened outermost first. One owned by the manager is shown with
            ' ShowPopup, at the Tag of the same-key tool of the active MDI child manager when that
            ' Tag is a Point, so an active child manager is needed on this path. One owned by a
            ' ribbon group drops down only when the ribbon is in Normal display mode.
            If uTool.OwnerIsToolbarsManager Then
                If TypeOf uTool.ToolbarsManager.ActiveMdiChildManager.Tools(uTool.Key).Tag Is Point Then
                    uTool.ToolbarsManager.ShowPopup(uTool.Key, uTool.ToolbarsManager.ActiveMdiChildManager.Tools(uTool.Key).Tag)
                Else
                    uTool.ToolbarsManager.ShowPopup(uTool.Key)
                End If
            ElseIf uTool.OwnerIsRibbonGroup Then
                If CType(uTool.Owner, RibbonGroup).Ribbon.DisplayMode = RibbonDisplayMode.Normal Then
                    uTool.DropDown()
                End If
            End If
        Next

    End Sub

#End Region

#Region " GetRowColResize "
    Public Shared Function GetRowColResize(ByRef UTbsMng As UltraToolbarsManager, ByRef oRm As MelneNorResources.MelneNorResourceManager) As Integer
        ' Builds a bit mask from four state buttons whose key suffix equals their bit: 01 gives 1,
        ' 02 gives 2, 04 gives 4 and 08 gives 8, so 01 and 04 checked give 5. All four keys must
        ' exist as StateButtonTools, or the DirectCast or the Checked read fails.
        Dim iSelectedBefore As Integer = 0
        If DirectCast(UTbsMng.Tools.Item("ToolRowColResize01"), StateButtonTool).Checked Then
            iSelectedBefore = iSelectedBefore Or 1
        Else
            If iSelectedBefore = (iSelectedBefore Or 1) Then
                iSelectedBefore = iSelectedBefore Xor 1
            End If
        End If
        If DirectCast(UTbsMng.Tools.Item("ToolRowColResize02"), StateButtonTool).Checked Then
            iSelectedBefore = iSelectedBefore Or 2
        Else
            If iSelectedBefore = (iSelectedBefore Or 2) Then
                iSelectedBefore = iSelectedBefore Xor 2
            End If
        End If
        If DirectCast(UTbsMng.Tools.Item("ToolRowColResize04"), StateButtonTool).Checked Then
            iSelectedBefore = iSelectedBefore Or 4
        Else
            If iSelectedBefore = (iSelectedBefore Or 4) Then
                iSelectedBefore = iSelectedBefore Xor 4
            End If
        End If
        If DirectCast(UTbsMng.Tools.Item("ToolRowColResize08"), StateButtonTool).Checked Then
            iSelectedBefore = iSelectedBefore Or 8
        Else
            If iSelectedBefore = (iSelectedBefore Or 8) Then
                iSelectedBefore = iSelectedBefore Xor 8
            End If
        End If

        ' The menu image is the MenuRowColResize base image plus one image per set bit, in bit
        ' order; mask 5 gives the base, 01 and 04. MergeImages is called separately for the small
        ' and the large appearance.
        Dim arImage As New List(Of Image)()
        arImage.Add(oRm.GetImage("MenuRowColResize"))
        If (iSelectedBefore And 1) = 1 Then
            arImage.Add(oRm.GetImage("ToolRowColResize01"))
        End If
        If (iSelectedBefore And 2) = 2 Then
            arImage.Add(oRm.GetImage("ToolRowColResize02"))
        End If
        If (iSelectedBefore And 4) = 4 Then
            arImage.Add(oRm.GetImage("ToolRowColResize04"))
        End If
        If (iSelectedBefore And 8) = 8 Then
            arImage.Add(oRm.GetImage("ToolRowColResize08"))
        End If
        UTbsMng.Tools.Item("MenuRowColResize").SharedProps.AppearancesSmall.Appearance.Image = MyImage.MergeImages(arImage)
        UTbsMng.Tools.Item("MenuRowColResize").SharedProps.AppearancesLarge.Appearance.Image = MyImage.MergeImages(arImage)

        Return iSelectedBefore
    End Function

#End Region

#Region " XmlDocumentNodeRemove "

    ''' <summary>
    ''' The ByRef flag is written only after the file loads, so it keeps the caller's value when
    ''' loading fails. Returns True only when at least one MdiMergeable element was removed and the
    ''' file was saved back. Returns False when there is none, in which case the file is not
    ''' rewritten, or on any error, which is shown in a message box.
    ''' </summary>
    Private Shared Function XmlDocumentNodeRemoveMdiMergeable(ByVal xmlFile As String, ByRef bolRibbonExists As Boolean) As Boolean

        Try
            '*** Xml format  
            '*** The '//' path value in SelectSingleNode(["Path/Name"]) 
            '***   forces to look for the node independently of where it is located in the document
            '*** SelectSingleNode("//MdiMergeable")    -> without Ribbon
            '***                  ("//Ribbon")         -> if exist
            Dim xn As New Xml.XmlDocument
            xn.Load(xmlFile)

            If xn.SelectSingleNode("//Ribbon") Is Nothing Then
                bolRibbonExists = False
            Else
                bolRibbonExists = True
            End If

            Dim xnl As Xml.XmlNodeList = xn.SelectNodes("//MdiMergeable")
            If xnl.Count = 0 Then
                Return False
            End If

            For Each xn1 As Xml.XmlNode In xnl
                xn1.ParentNode.RemoveChild(xn1)
            Next

            xn.Save(xmlFile)
            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        Return False
    End Function

#End Region

#Region " Tools not Visible "

    ''' <summary>
    ''' GetToolsNotVisible, and Clear Visibility for ToolCustomization
    ''' </summary>
    ''' <param name="utbm"></param>
    ''' <returns></returns>
    Public Shared Function GetToolsNotVisible(ByRef utbm As UltraToolbarsManager) As List(Of String)
        ' Records the keys of hidden tools, then makes every tool visible, customized-visible and
        ' a popular command, so the customization dialog offers all of them. Pass the returned
        ' list to SetToolsNotVisible afterwards to hide the recorded tools again;
        ' CustomizedVisible and PopularCommand are not reverted.
        Dim lstToolsNotVisible As New List(Of String)
        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In utbm.Tools
            If Not uTool.SharedProps.Visible Then
                lstToolsNotVisible.Add(uTool.Key)
                uTool.SharedProps.Visible = True
            End If
            uTool.CustomizedVisible = Infragistics.Win.DefaultableBoolean.True
            uTool.SharedProps.PopularCommand = True
        Next uTool
        Return lstToolsNotVisible
    End Function

    ''' <summary>
    ''' SetToolsNotVisible for previous RibbonCustomizationDlg
    ''' </summary>
    ''' <param name="utbm"></param>
    ''' <param name="lstToolsNotVisible"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetToolsNotVisible(ByRef utbm As UltraToolbarsManager, ByRef lstToolsNotVisible As List(Of String))
        ' Each recorded key must still exist in Tools, because the lookup is by key.
        For Each uKey As String In lstToolsNotVisible
            utbm.Tools(uKey).SharedProps.Visible = False
        Next
    End Sub

#End Region

#Region " SetIsHiddenByMdiMerge "

    ''' <summary>
    ''' SetIsHiddenByMdiMerge -> false to allow ShowRibbonCustomizationDialog remove empty ribbon-groups
    ''' </summary>
    ''' <param name="UTbsMng"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetIsHiddenByMdiMerge(ByRef UTbsMng As UltraToolbarsManager)
        ' Walks every tool in every ribbon group and uses reflection to set IsHiddenByMdiMerge to
        ' False wherever it reads True. Tools without a property of that name that has a setter
        ' are skipped, because the getter returns Nothing for them.
        For Each uRT As Infragistics.Win.UltraWinToolbars.RibbonTab In UTbsMng.Ribbon.Tabs
            For Each uRG As Infragistics.Win.UltraWinToolbars.RibbonGroup In uRT.Groups
                For Each uT As Infragistics.Win.UltraWinToolbars.ToolBase In uRG.Tools
                    Dim val As Object = GetPropertyValueByName(uT, "IsHiddenByMdiMerge")
                    If Not val Is Nothing Then
                        If val = True Then
                            SetPropertyValueByName(uT, "IsHiddenByMdiMerge", False)
                        End If
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets a property by name if it exists and is writable
    ''' </summary>  
    ''' <param name="obj">Object to be checked for the property</param>
    ''' <param name="name">Property name</param>
    ''' <param name="value">Value to be set if property exists</param>
    ''' <returns>True if the property exists</returns>
    Private Shared Function SetPropertyValueByName(ByVal obj As Object, _
                                                   ByVal name As String, ByVal value As Object) As Boolean

        ' Searches public and non-public instance properties, and returns False without change
        ' when the property is missing or has no setter.
        Dim t As Type = obj.GetType()
        Dim p As Reflection.PropertyInfo = t.GetProperty(name, _
               Reflection.BindingFlags.Public Or _
               Reflection.BindingFlags.Instance Or _
               Reflection.BindingFlags.NonPublic)

        If p Is Nothing OrElse Not p.CanWrite Then
            Return False
        End If

        p.SetValue(obj, value, Nothing)

        Return True
    End Function

    Private Shared Function GetPropertyValueByName(ByVal obj As Object, _
                                                   ByVal name As String) As Object
        Dim Value As Object = Nothing
        ' Returns Nothing both for a missing property and for one without a setter, so a Nothing
        ' result does not tell these apart from a property whose value is Nothing.
        Dim t As Type = obj.GetType()
        Dim p As Reflection.PropertyInfo = t.GetProperty(name, _
               Reflection.BindingFlags.Public Or _
               Reflection.BindingFlags.Instance Or _
               Reflection.BindingFlags.NonPublic)

        If p Is Nothing OrElse Not p.CanWrite Then
            Return Value
        End If

        Value = p.GetValue(obj)
        Return Value
    End Function

#End Region

#Region " ShowRibbonCustomizationDialog "

    Public Shared Sub ShowDialogRibbonCustomizationDialogCommon(ByVal layFile As String)
        ' Modal: waits until dlgRibbon closes, then disposes it.
        Dim frm As New dlgRibbon
        frm._LayFile = layFile
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Public Shared Sub ShowRibbonCustomizationDialogCommon(ByVal layFile As String)
        ' Modeless: returns at once while the form stays open; it is not disposed here.
        Dim frm As New dlgRibbon
        frm._LayFile = layFile
        frm.Show()
    End Sub

#Region " ShowRibbonCustomizationDialog "

    ''' <summary>
    ''' ShowRibbonCustomizationDialogMain
    ''' </summary>
    ''' <param name="utbm1">Pass Instance of frmMain.UltraToolbarsManager1</param>
    ''' <returns>
    ''' True  - an MDI child manager was active and has been merged back
    ''' False - no MDI child manager was active
    ''' </returns>
    ''' <remarks>
    ''' Usage on frmMain.UltraToolbarsManager1.ToolClick when e.Tool.Key = ToolRibbonCustomization
    ''' After change layout could negative affects current MDI-Childforms get corrupted
    ''' RibbonCustomizationProvider for used for FullCustomization after the call
    ''' The Method checks with a hash of the layout whether the
    '''   RibbonCustomizationDialog changed anything
    ''' </remarks>
    Public Shared Function ShowRibbonCustomizationDialogMain(ByRef utbm1 As UltraToolbarsManager) As Boolean
        ' The result stays False unless an active MDI child manager is detached and reattached
        ' below.
        ShowRibbonCustomizationDialogMain = False

        Dim prov As New UltraRibbonCustomizationProvider
        prov.AllowRibbonCustomization = True
        prov.AllowQATCustomization = False
        ' 0x7FFF sets the fifteen low bits, so by the table below every listed option except
        ' 0x8000 is enabled.
        prov.StockItemModificationOptions = CType(&H7FFF, StockItemModificationOption)
        ' -32768(0x8000) = Invisible
        '  16384(0x4000) = RenameCommand
        '   8192(0x2000) = ChangeShortcut
        '   4096(0x1000) = DropDownListItemVisibility
        '   2048(0x0800) = GalleryColCount
        '   1024(0x0400) = GalleryImageSize
        '    512(0x0200) = IsFirstInGroup
        '    256(0x0100) = Moving
        '    128(0x0080) = IsStockItem
        '     64(0x0040) = InstanceProps (If this setting is on, individual property changes will 
        '                   also pass IsStockItem option restrictions)
        '     32(0x0020) = KeyTipFormat (Specifies the KeyTipFormat of the ribbon tab.)
        '     16(0x0010) = ShortcutTip (This option corresponds to the ShortcutTip property 
        '                   ofinternalized Ribbon items. You can internalize the items 
        '                   from ribbon customization dialog.)
        '      8(0x0008) = Visibility
        '      4(0x0004) = TabIsFirstInRibbon
        '      2(0x0002) = TabMovingAndDeletion
        '      1(0x0001) = QuickAcessToolbarLocation

        ' *** Check Root UltraToolbarsManager 
        '   Revert
        '   Revert MDI-Child-Form Customisation
        Dim utbm2 As UltraToolbarsManager = utbm1.ActiveMdiChildManager
        ' The active child manager is detached before the dialog, so the dialog works on the
        ' parent's own items, and it is reattached afterwards.
        If Not utbm2 Is Nothing Then
            utbm1.InternalSetActiveMdiChildManager(Nothing, False)
        End If

        ' Hidden tools are made visible for the dialog and hidden again by SetToolsNotVisible
        ' after it.
        Dim lstToolsNotVisible As List(Of String) = GetToolsNotVisible(utbm1)

        ' *** Create new restorepoint after changing layout
        utbm1.CreateRestorePoint()
        ' *** Generate Old-Hash - Old-Hashs depends mainly in Loacaliztation 
        ' ***    Marks: Dialog cancleing because LALXML exists
        ' ***    Marks: Dialog cancleing save because QAT changes wasn't regristered as such
        utbm1.Ribbon.RibbonCustomizationProvider = prov
        ' The layout is hashed before and after the dialog, and a difference triggers RefreshMerge
        ' below. If hashing fails, both values are empty strings, which compare equal and so count
        ' as no change.
        Dim strMD5HashBefore As String = GetMD5HashFromUtbm(utbm1)
        utbm1.Ribbon.ShowRibbonCustomizationDialog(CType(1, RibbonCustomizationType))
        Dim strMD5HashAfter As String = GetMD5HashFromUtbm(utbm1)

        ' The provider is removed again, so it only applies to this dialog call.
        utbm1.Ribbon.RibbonCustomizationProvider = Nothing

        ' *** ShowDialog can add temporary tabs with Child-Stuff and foreced leaving
        ' *** Set Tools.Visible To False when add tools comes back with True
        SetToolsNotVisible(utbm1, lstToolsNotVisible)

        If Not utbm2 Is Nothing Then
            ShowRibbonCustomizationDialogMain = True ' *** rewrite
            ' Reattaching the child and refreshing its merge rebuilds the merged ribbon after the
            ' customization.
            utbm1.InternalSetActiveMdiChildManager(utbm2, False)
            utbm2.RefreshMerge()
        End If

        ' ** RefreshMerge after RibbonCustomizationDialog
        If Not strMD5HashBefore = strMD5HashAfter Then
            utbm1.RefreshMerge()
        End If
    End Function

    ''' <summary>
    ''' ShowRibbonCustomizationDialogChild
    ''' </summary>
    ''' <param name="utbm1"></param>
    ''' <returns>
    ''' True  - RibbonCustomizationDialog Modiffied Child-MD5Hash
    ''' False - RibbonCustomizationDialog Cancled or DidNotContentChanged 
    ''' </returns>
    ''' <remarks>
    ''' When e.Tool.Key = "ToolRibbonCustomization" then Customization Dialog is resetted to Main-Parent
    ''' So we needto override//reset back to Child
    ''' Debuging
    '''    Save Tabbar Layout     - in Child:=Parent.ActiveChild.UltraToolbarsManager1.Ribbon
    '''    Re Set Tabbar Layout   - in Parent.UltraToolbarsManager1.Ribbon
    ''' </remarks>
    Public Shared Function ShowRibbonCustomizationDialogChild(ByRef utbm1 As UltraToolbarsManager) As Boolean
        ' Precondition: utbm1 must have an active MDI child manager, since every step below uses
        ' it without a Nothing check.
        ShowRibbonCustomizationDialogChild = False

        Dim prov As New UltraRibbonCustomizationProvider
        prov.AllowRibbonCustomization = True
        prov.AllowQATCustomization = False
        prov.StockItemModificationOptions = CType(&H7FFF, StockItemModificationOption)
        ' -32768(0x8000) = Invisible
        '  16384(0x4000) = RenameCommand
        '   8192(0x2000) = ChangeShortcut
        '   4096(0x1000) = DropDownListItemVisibility
        '   2048(0x0800) = GalleryColCount
        '   1024(0x0400) = GalleryImageSize
        '    512(0x0200) = IsFirstInGroup
        '    256(0x0100) = Moving
        '    128(0x0080) = IsStockItem
        '     64(0x0040) = InstanceProps (If this setting is on, individual property changes will 
        '                   also pass IsStockItem option restrictions)
        '     32(0x0020) = KeyTipFormat (Specifies the KeyTipFormat of the ribbon tab.)
        '     16(0x0010) = ShortcutTip (This option corresponds to the ShortcutTip property 
        '                   ofinternalized Ribbon items. You can internalize the items 
        '                   from ribbon customization dialog.)
        '      8(0x0008) = Visibility
        '      4(0x0004) = TabIsFirstInRibbon
        '      2(0x0002) = TabMovingAndDeletion
        '      1(0x0001) = QuickAcessToolbarLocation

        Dim utbm2 As UltraToolbarsManager = utbm1.ActiveMdiChildManager

        ' Same sequence as the parent version, but applied to the child manager: its hidden tools
        ' are recorded and restored, and its restore point, provider, hashes and dialog are used.
        Dim lstToolsNotVisible As List(Of String) = GetToolsNotVisible(utbm2)

        ' *** RibbonCutomizationDialog for (PopularCommand False) get Tools added to RibbonGroup
        utbm2.CreateRestorePoint()

        ' Any Changes causing Added, Moved or Removed Tab are mutually convert from MDI-Parent(ottabClick) to Child(office-Icon) and from Child(ToolHereClick) to Parent(Office-Icon)
        ' User should with the right-mousebutton Hide MainTabs
        utbm2.Ribbon.RibbonCustomizationProvider = prov
        Dim strMD5HashBefore As String = GetMD5HashFromUtbm(utbm2)
        utbm2.Ribbon.ShowRibbonCustomizationDialog(CType(1, RibbonCustomizationType))
        Dim strMD5HashAfter As String = GetMD5HashFromUtbm(utbm2)
        utbm2.Ribbon.RibbonCustomizationProvider = Nothing

        ' *** ShowDialog can add temporary tabs with Child-Stuff and foreced leaving
        ' *** Set Tools.Visible To False when add tools comes back with True
        SetToolsNotVisible(utbm2, lstToolsNotVisible)

        ' Only when the child layout changed: the parent's tabs keyed _mdichild are removed before
        ' the child merge is refreshed.
        If Not strMD5HashBefore = strMD5HashAfter Then
            ShowRibbonCustomizationDialogChild = True
            ' *** Remove Child-Stuff
            RibbonChildRemove(utbm1)
            utbm2.RefreshMerge()
        End If
    End Function


    Public Shared Function GetMD5HashFromUtbm(ByRef utbm As UltraToolbarsManager) As String

        ' *** Hash of the binary layout, used to detect layout changes
        Using hashAlgorithm As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()

            Try
                ' *** MD5 is 128 bit - maximum
                Dim strBuffer As New StringBuilder(256)

                ' SaveAsBinary writes the full layout into memory. The stream is rewound because
                ' ComputeHash reads from the current position and would otherwise hash nothing.
                Using ms As New IO.MemoryStream
                    ' *** allowAppStyling as Boolean = True
                    utbm.SaveAsBinary(ms, True)
                    'set the position at the begninig of the stream
                    ms.Position = 0

                    Dim bytBuffer As Byte()
                    Dim bytIt As Integer = 0
                    ' The result is 0x followed by two uppercase hex digits per hash byte, 34
                    ' characters for the 16-byte MD5; a byte value of 10 gives 0A.
                    strBuffer.Append("0x")

                    bytBuffer = hashAlgorithm.ComputeHash(ms)

                    For bytIt = 0 To bytBuffer.Length - 1
                        strBuffer = strBuffer.Append(String.Format("{0:X2}", bytBuffer(bytIt)))
                    Next
                End Using

                Return strBuffer.ToString()

            Catch ex As Exception
                ' Any failure yields an empty string instead of an exception.
                Return String.Empty
            End Try

        End Using

    End Function

    ''' <summary>
    ''' Remove teporary added from ChildForm ribbontabgroups and ribbontabs
    ''' because of child RibbonCustomizationDialog
    ''' </summary>
    ''' <param name="utbm"></param>
    ''' <remarks></remarks>
    Private Shared Sub RibbonChildRemove(ByRef utbm As UltraToolbarsManager)
        ' *** backword to keep index 
        For i As Integer = utbm.Ribbon.Tabs.Count - 1 To 0 Step -1
            ' Only tabs whose key starts with _mdichild are cleared: first their tools, then their
            ' groups, then the tab itself. Each loop runs backwards, so removing by index does not
            ' skip items.
            If utbm.Ribbon.Tabs(i).Key.StartsWith("_mdichild") Then
                For j As Integer = utbm.Ribbon.Tabs(i).Groups.Count - 1 To 0 Step -1
                    For k As Integer = utbm.Ribbon.Tabs(i).Groups(j).Tools.Count - 1 To 0 Step -1
                        utbm.Ribbon.Tabs(i).Groups(j).Tools.RemoveAt(k)
                    Next
                    utbm.Ribbon.Tabs(i).Groups.RemoveAt(j)
                Next
                utbm.Ribbon.Tabs.RemoveAt(i)
            End If
        Next
    End Sub

#End Region

#End Region

    Public Shared Function ShortcutExists(ByRef UTbsMng As UltraToolbarsManager, ByVal uTShortcut As Shortcut) As Boolean
        Try
            ' Matches either the default or the customized shortcut of any tool and stops at the
            ' first match; any exception returns False.
            Dim sShortcutFound As Boolean = False
            For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In UTbsMng.Tools
                If uTool.SharedProps.Shortcut.Equals(uTShortcut) Or uTool.SharedProps.CustomizedShortcut.Equals(uTShortcut) Then
                    sShortcutFound = True
                    Exit For
                End If
            Next

            Return sShortcutFound

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
