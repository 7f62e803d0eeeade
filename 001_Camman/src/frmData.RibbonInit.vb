' Builds, in one private function of the partial frmData form, a nested description of ribbon
' tabs: an outer dictionary keyed by tab name, each value a cURT wrapping a dictionary of groups,
' each group a cURTG wrapping an ordered list of cUTP tool entries. The function reads no form
' state and changes none. It fills only local collections and returns the outer dictionary to its
' caller. DefaultableBoolean, from Infragistics.Win, is passed as False to every tool entry.
Imports Infragistics.Win
Imports MelneNor
Imports PluginIface

Partial Public Class frmData
    Inherits Form
    Implements IFrmData

#Region "Private Functions"
    ''' <summary>
    ''' Builds seven tabs one after another in the same pattern: a fresh group dictionary is filled
    ''' group by group, then wrapped in a cURT that is added under the tab key. Each group key
    ''' repeats its tab key, then an underscore and a suffix. For example, RibbonTabLayout_Reset
    ''' belongs under RibbonTabLayout, so group keys stay distinct across tabs as well as within
    ''' one. Every cURT, cURTG and cUTP built here receives False as its flag argument.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

        ' Holds the groups of the tab being built. It is pointed at a new Dictionary before each
        ' tab, so groups added for one tab are never added into the collection already handed to
        ' an earlier cURT.
        Dim currUrtGs As Dictionary(Of String, cURTG)
        ' Reassigned for every group. Overwriting it loses nothing, because each instance has
        ' already been added to currUrtGs by the time the next group is created.
        Dim currUrtG As cURTG
        ' Result map. Dictionary.Add throws ArgumentException on a duplicate key, so adding a tab
        ' key that already exists here fails the whole function at run time instead of replacing
        ' the earlier tab.
        Dim urt As New Dictionary(Of String, cURT)
        '*********************************************************
        'Ribbon Tabs
        '*********************************************************

        '-------------------------------------------------------------------------------------------------
        '	File
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'Dateien: Common
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolClose", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabFile_Common", currUrtG)

        'Dateien: Export
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolExportToZip", DefaultableBoolean.False),
            New cUTP("ToolExportToDb", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabFile_Export", currUrtG)

        'Dateien: Import
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolImportFromZip", DefaultableBoolean.False),
            New cUTP("ToolImportFromDb", DefaultableBoolean.False),
            New cUTP("ToolImportFiles", DefaultableBoolean.False),
            New cUTP("ToolRecyclebin", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabFile_Import", currUrtG)

        'create tab 
        urt.Add("RibbonTabFile", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	Extras
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'Extras: Berichte
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolReport", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabExtras_Report", currUrtG)

        'Extras: Service
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolMultiProgramCallFilenamesUpdateRows", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabExtras_Service", currUrtG)

        'create tab 
        urt.Add("RibbonTabExtras", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	View
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'Control: Views
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolFiles", DefaultableBoolean.False),
            New cUTP("ToolDetailView", DefaultableBoolean.False),
            New cUTP("ToolWebBrowser", DefaultableBoolean.False),
            New cUTP("ToolMemoView", DefaultableBoolean.False),
            New cUTP("ToolDnc", DefaultableBoolean.False),
            New cUTP("ToolCamCadLog", DefaultableBoolean.False)
        })
        'add group in tab
        currUrtGs.Add("RibbonTabView_Ctl", currUrtG)

        'create tab 
        urt.Add("RibbonTabView", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	Layout
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'Common
        currUrtG = New cURTG(False, New List(Of cUTP) From {
                New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                New cUTP("ToolPropertyGrid", DefaultableBoolean.False),
                New cUTP("ToolPropertyColumnsDetail", DefaultableBoolean.False),
                New cUTP("ToolPropertyGridDetail", DefaultableBoolean.False)
            })
        ' List(Of T) keeps insertion order, so the four property tools sit in this group in the
        ' order they are written above.
        currUrtGs.Add("RibbonTabLayout_Common", currUrtG)

        'Reset
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolResetLayout", DefaultableBoolean.False),
            New cUTP("ToolResetLayoutUg", DefaultableBoolean.False),
            New cUTP("ToolResetLayoutUgDetail", DefaultableBoolean.False)
        })
        ' The three reset entries form a separate group. Its key must differ from every other key
        ' in currUrtGs, or Add throws.
        currUrtGs.Add("RibbonTabLayout_Reset", currUrtG)

        'Save
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False),
            New cUTP("ToolSaveLayoutUgDetail", DefaultableBoolean.False)
        })
        ' Save group with two entries, kept apart from the reset group only by being added under
        ' its own key.
        currUrtGs.Add("RibbonTabLayout_Save", currUrtG)

        'Table: Rows/Columns
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("MenuRowColResize", DefaultableBoolean.False)
        })
        ' MenuRowColResize is the only key in this function without the Tool prefix. It is passed
        ' unchanged, like every other key string.
        currUrtGs.Add("RibbonTabLayout_Table", currUrtG)

        'Menu
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolCustomize", DefaultableBoolean.False)
        })
        ' Fifth and last Layout group; the cURT for the Layout tab is created right after it, so
        ' it wraps all five.
        currUrtGs.Add("RibbonTabLayout_Menu", currUrtG)

        'create tab 
        urt.Add("RibbonTabLayout", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	Tools
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'Tool: Base
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolRowAdd", DefaultableBoolean.False),
            New cUTP("ToolRowCopy", DefaultableBoolean.False),
            New cUTP("ToolEdit", DefaultableBoolean.False),
            New cUTP("ToolSave", DefaultableBoolean.False),
            New cUTP("ToolRowRefresh", DefaultableBoolean.False),
            New cUTP("ToolRowsRefresh", DefaultableBoolean.False),
            New cUTP("ToolRowsSelAll", DefaultableBoolean.False),
            New cUTP("ToolProgramCall", DefaultableBoolean.False)
        })
        ' Eight row and editing entries share one group; adding a ninth here only means appending
        ' another cUTP to this list.
        currUrtGs.Add("RibbonTabTool_Edit", currUrtG)

        'Tool: Camtek
        currUrtG = New cURTG(False, New List(Of cUTP) From {
                New cUTP("ToolFigInsert", DefaultableBoolean.False),
                New cUTP("ToolFileImport", DefaultableBoolean.False)
            })
        ' Second of the six groups collected for the Tool tab.
        currUrtGs.Add("RibbonTabTool_Camtek", currUrtG)

        'Tool: Export
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolExportFilesToDirNc", DefaultableBoolean.False),
            New cUTP("ToolExportFilesToDir", DefaultableBoolean.False),
            New cUTP("ToolDeleteFromDb", DefaultableBoolean.False)
        })
        ' ToolDeleteFromDb sits in the export group. Grouping depends only on which list a key is
        ' written into, not on the key text.
        currUrtGs.Add("RibbonTabTool_Export", currUrtG)

        'Tool: Import
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolImportSelFilesToRow", DefaultableBoolean.False),
            New cUTP("ToolImportFilesToDirs", DefaultableBoolean.False)
        })
        ' Two import entries. This group key uses the same RibbonTabTool prefix as the other Tool
        ' groups, keeping it distinct from RibbonTabFile_Import.
        currUrtGs.Add("RibbonTabTool_Import", currUrtG)

        'Tool: Filter
        currUrtG = New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolPreFilter", DefaultableBoolean.False),
            New cUTP("ToolFilterCell", DefaultableBoolean.False),
            New cUTP("ToolFilterCellDlg", DefaultableBoolean.False),
            New cUTP("ToolRowFilterClear", DefaultableBoolean.False),
            New cUTP("ToolRowFilter", DefaultableBoolean.False),
            New cUTP("ToolFilterOverColumns", DefaultableBoolean.False),
            New cUTP("ToolFilter", DefaultableBoolean.False),
            New cUTP("ToolSortOff", DefaultableBoolean.False)
        })
        ' Largest Tool group, with eight filter and sort entries kept in the order written.
        currUrtGs.Add("RibbonTabTool_Filter", currUrtG)

        'Tool: Find
        currUrtG = New cURTG(False, New List(Of cUTP) From {
                New cUTP("ToolFindReplace", DefaultableBoolean.False)
            })
        ' Sixth and last Tool group; the Tool tab is added to urt directly after this.
        currUrtGs.Add("RibbonTabTool_Find", currUrtG)

        'create tab 
        urt.Add("RibbonTabTool", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	Electrode
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'common
        currUrtG = New cURTG(False, New List(Of cUTP) From {
           New cUTP("ToolfrmDataElcPrt", DefaultableBoolean.False),
           New cUTP("ToolfrmDataElcPrtFam", DefaultableBoolean.False),
           New cUTP("ToolfrmDataElcExp", DefaultableBoolean.False),
           New cUTP("ToolfrmDataElcAll", DefaultableBoolean.False)
           })
        ' A single group holds all four electrode entries. The lowercase frmData inside the keys
        ' is kept exactly as written, since keys are passed through as plain strings.
        currUrtGs.Add("RibbonTabElc_Common", currUrtG)

        'create tab 
        urt.Add("RibbonTabElc", New cURT(False, currUrtGs))

        '-------------------------------------------------------------------------------------------------
        '	Nesting
        '-------------------------------------------------------------------------------------------------
        currUrtGs = New Dictionary(Of String, cURTG)

        'common
        currUrtG = New cURTG(False, New List(Of cUTP) From {
                New cUTP("ToolNstAsm", DefaultableBoolean.False),
                New cUTP("ToolNstAsmSel", DefaultableBoolean.False),
                New cUTP("ToolNstOrd", DefaultableBoolean.False),
                New cUTP("ToolNstOrdSel", DefaultableBoolean.False),
                New cUTP("ToolNstPrt", DefaultableBoolean.False),
                New cUTP("ToolNstPrtSel", DefaultableBoolean.False),
                New cUTP("ToolNstRel", DefaultableBoolean.False),
                New cUTP("ToolNstStatus", DefaultableBoolean.False),
                New cUTP("ToolNstOrdUpt", DefaultableBoolean.False),
                New cUTP("ToolNstAsmUpt", DefaultableBoolean.False),
                New cUTP("ToolNstPrgUpt", DefaultableBoolean.False)
                })
        ' Eleven entries in one group make this the longest list in the function; the Nesting tab
        ' has no other group.
        currUrtGs.Add("RibbonTabNst_Common", currUrtG)

        'create tab 
        urt.Add("RibbonTabNst", New cURT(False, currUrtGs))


        ' A new dictionary is built on every call, so each caller gets its own instance: seven tab
        ' entries holding nineteen groups in total.
        Return urt

    End Function
#End Region

End Class
