' Controls which toolbar tools, toolbars and ribbon parts of UltraToolbarsManager1 are visible or
' enabled on the data form, and builds the form's status strip. Visibility follows the form's
' _objNcDataFormType together with mode values read through StA and clsNst.GetNstMode. Hide blocks
' first clear what does not apply, then a per-type Set Mode branch turns on what does. Every
' visibility write checks Exists and compares with the current value, so unknown keys are skipped
' and unchanged tools are not written. Edit tools are enabled from clsGlobal.IsDbReadOnly, and F1
' help is switched off when a toolbar tool owns F1.
Option Compare Text

Imports Camman.Loc.Helper
Imports Camman.Loc.Base
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Camman.Prd
Imports JalleLia
Imports MelneNor
Imports Infragistics.Win.Printing
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Camman.Utils

	
Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

    ''' <summary>
    ''' Runs in two phases: hide blocks clear tools that do not fit the type or mode, then the Set
    ''' Mode chain shows what the type needs. A type not named in that chain gets only the hide
    ''' phase. Example: for Asm with NST mode on, the ELC, DNC and CamCadLog tools end hidden.
    ''' ToolNstAsm, ToolNstAsmSel, ToolNstAsmUpt, ToolNstRel and ToolNstStatus end shown, and the
    ''' other NST tools end hidden.
    ''' </summary>
    Private Sub UltraTbsMngToolsVisible()
        Try
            With Me.UltraToolbarsManager1
                Dim blnCaptionVisible As Boolean

                Dim strToolKey As String = Nothing

                ' TbBarNst and TbBarElc are switched on below only when this is False. Hiding them
                ' does not depend on it.
                blnCaptionVisible = MelneNor.UTbsMng.RibbonVisible(UltraToolbarsManager1)

                '+++ ELC
                Dim blnElcMode As Boolean
                ' StA is called with a key and a second value of the result's type. The ELC flag
                ' decides only the RibbonTabElc ribbon entry, not the ELC tools, which follow the
                ' form type.
                blnElcMode = StA("ElcMode", False)
                ' These four keys are hidden for every type except Elc and are shown only by the
                ' Elc branch.
                Dim objToolsElc As New List(Of String) From {"ToolfrmDataElcAll", "ToolfrmDataElcPrt", "ToolfrmDataElcPrtFam", "ToolfrmDataElcExp"}
                '--- ELC

                '+++ DNC
                Dim blnDncMode As Boolean
                blnDncMode = StA("DncMode", False)
                ' ToolDnc is hidden for every non-All type. For All it is set to blnDncMode.
                Dim objToolsDnc As New List(Of String) From {"ToolDnc"}
                '--- DNC

                '+++ CamCadLog
                Dim objToolsCamCadLog As New List(Of String) From {"ToolCamCadLog"}
                Dim enuPepsCamCadMode As clsPGAllUsersSettings.enumPepsCamCadMode
                ' Only the CamCadLog value of this setting shows ToolCamCadLog, and only for All
                ' data.
                enuPepsCamCadMode = StA("PepsCamCadMode", clsPGAllUsersSettings.enumPepsCamCadMode.CamCadStd)
                '--- CamCadLog

                '+++ NST
                Dim blnNstMode As Boolean
                ' With NST mode off, the block below hides TbBarNst and all eleven NST tools, and
                ' no Set Mode branch touches them again.
                blnNstMode = clsNst.GetNstMode
                ' The full set of NST keys, used to hide them all at once. Each Set Mode branch
                ' splits these same keys into a hide list and a show list.
                Dim objToolsNst As New List(Of String) From {
                    "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                    "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                    "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt",
                    "ToolNstRel", "ToolNstStatus"}
                '--- NST

                Dim hsShow As New HashSet(Of String)
                ' Keys collected here are matched against ribbon tab and group keys. HashSet(Of
                ' String) uses its default case-sensitive comparer, which Option Compare Text does
                ' not change.
                Dim hsHide As New HashSet(Of String)

                '+++ ELC
                If Not _objNcDataFormType = enumCamDataType.Elc Then
                    ' This also runs for All, so an All form never shows the ELC tools or the
                    ' TbBarElc toolbar.
                    If .Toolbars.Exists("TbBarElc") AndAlso .Toolbars("TbBarElc").Visible Then .Toolbars("TbBarElc").Visible = False
                    For Each strToolKey In objToolsElc
                        ' Keys the manager does not define are skipped, and a write happens only
                        ' when the tool is currently visible.
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = False
                        End If
                    Next
                End If
                '--- ELC

                If (Not _objNcDataFormType = enumCamDataType.All) Then
                    ' DNC and CamCadLog tools are hidden for every defined type. Only the
                    ' All branch below sets them, from the mode settings.
                    For Each strToolKey In objToolsDnc
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = False
                        End If
                    Next
                End If

                ' CamCadLog tools follow the same rule as DNC and are cleared here for every type
                ' other than All.
                If (Not _objNcDataFormType = enumCamDataType.All) Then
                    For Each strToolKey In objToolsCamCadLog
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = False
                        End If
                    Next
                End If

                '+++ NST
                If (Not blnNstMode) Or _objNcDataFormType = enumCamDataType.Elc Then
                    ' Elc forms lose the NST toolbar and tools even with NST mode on, since the
                    ' Elc branch below never shows them.
                    If .Toolbars.Exists("TbBarNst") AndAlso .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = False
                    For Each strToolKey In objToolsNst
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = False
                        End If
                    Next
                End If
                '--- NST

                '+++ Set Mode
                If _objNcDataFormType = enumCamDataType.All Then

                    For Each strToolKey In objToolsDnc
                        ' The mode flag is assigned directly, so ToolDnc can appear or disappear
                        ' here depending on blnDncMode.
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible <> blnDncMode Then
                            .Tools(strToolKey).SharedProps.Visible = blnDncMode
                        End If
                    Next

                    For Each strToolKey In objToolsCamCadLog
                        ' The comparison is both the test and the value written: the tool is
                        ' visible exactly when the setting equals CamCadLog.
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible <> (enuPepsCamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadLog) Then
                            .Tools(strToolKey).SharedProps.Visible = enuPepsCamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadLog
                        End If
                    Next

                    '+++ NST
                    If blnNstMode Then
                        ' The toolbar is shown only when the ribbon is not visible. With the
                        ' ribbon visible, the toolbar keeps its current state.
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True

                        Dim objToolsNstVisible As New List(Of String) From {
                            "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                            "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                            "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt", "ToolNstStatus"
                        }
                        ' The tools in this list are set hidden, despite the list's name. For
                        ' All the only NST tool switched on is ToolNstRel.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        ' In every NST branch the hide list and the show list are disjoint and
                        ' together cover all eleven NST keys. Here that is 10 plus 1, for Asm and
                        ' Ord 6 plus 5, for Prg 8 plus 3, for Prt 7 plus 4 and for Sht 9 plus 2.
                        ' The result therefore does not depend on the tools' earlier state.
                        Dim objToolsNstInVisible As New List(Of String) From {"ToolNstRel"}
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If
                    '--- NST

                ElseIf _objNcDataFormType = enumCamDataType.Elc Then
                    ' Elc shows its toolbar and all four ELC tools whatever blnElcMode holds.
                    ' blnCaptionVisible guards only the toolbar.
                    If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarElc") AndAlso Not .Toolbars("TbBarElc").Visible Then .Toolbars("TbBarElc").Visible = True
                    For Each strToolKey In objToolsElc
                        If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = True
                        End If
                    Next

                ElseIf _objNcDataFormType = enumCamDataType.Asm Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True

                        Dim objToolsNstVisible As New List(Of String) From {
                            "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                            "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt"
                        }
                        ' Same pattern as every NST branch: the first list is hidden, the second
                        ' shown. Asm shows the Asm tools, ToolNstRel and ToolNstStatus.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                            "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If
                ElseIf _objNcDataFormType = enumCamDataType.Ord Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True
                        Dim objToolsNstVisible As New List(Of String) From {
                            "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                            "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt"
                        }
                        ' Ord shows the Ord tools, ToolNstRel and ToolNstStatus.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                            "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If
                ElseIf _objNcDataFormType = enumCamDataType.Prg Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True
                        Dim objToolsNstVisible As New List(Of String) From {
                            "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                            "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                            "ToolNstPrt", "ToolNstPrtSel"
                        }
                        ' Prg shows only ToolNstPrgUpt, ToolNstRel and
                        ' ToolNstStatus.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstPrgUpt", "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If

                ElseIf _objNcDataFormType = enumCamDataType.Prt Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True
                        ' Prt keeps ToolNstPrgUpt hidden while Prg shows it. Between them, the two
                        ' branches split the part tools and the program update tool.
                        Dim objToolsNstVisible As New List(Of String) From {
                             "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                             "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                             "ToolNstPrgUpt"
                        }
                        ' Prt shows ToolNstPrt, ToolNstPrtSel, ToolNstRel and
                        ' ToolNstStatus.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstPrt", "ToolNstPrtSel", "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If

                ElseIf _objNcDataFormType = enumCamDataType.Sht Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True
                        Dim objToolsNstVisible As New List(Of String) From {
                             "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                             "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                             "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt"
                        }
                        ' Sht uses these lists. Only ToolNstRel and ToolNstStatus
                        ' are shown.
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If

                ElseIf _objNcDataFormType = enumCamDataType.Sht Then
                    If blnNstMode Then
                        If Not blnCaptionVisible AndAlso .Toolbars.Exists("TbBarNst") AndAlso Not .Toolbars("TbBarNst").Visible Then .Toolbars("TbBarNst").Visible = True
                        Dim objToolsNstVisible As New List(Of String) From {
                            "ToolNstAsm", "ToolNstAsmSel", "ToolNstAsmUpt",
                            "ToolNstOrd", "ToolNstOrdSel", "ToolNstOrdUpt",
                            "ToolNstPrt", "ToolNstPrtSel", "ToolNstPrgUpt"
                        }
                        For Each strToolKey In objToolsNstVisible
                            If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = False
                            End If
                        Next
                        Dim objToolsNstInVisible As New List(Of String) From {
                            "ToolNstRel", "ToolNstStatus"
                        }
                        For Each strToolKey In objToolsNstInVisible
                            If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                                .Tools(strToolKey).SharedProps.Visible = True
                            End If
                        Next
                    End If

                End If
                '--- Set Mode

                '+++ Ribbon
                If blnElcMode Then
                    ' Each ribbon entry is keyed by one name. RibbonTabElc is tested against tab
                    ' keys and group keys alike, so a group with that key is switched as well as a
                    ' tab.
                    hsShow.Add("RibbonTabElc")
                Else
                    hsHide.Add("RibbonTabElc")
                End If

                If blnNstMode Then
                    hsShow.Add("RibbonTabNst")
                Else
                    hsHide.Add("RibbonTabNst")
                End If
                ' When there is no ribbon or it is hidden, this part is skipped and hsShow and
                ' hsHide have no effect.
                If Not .Ribbon Is Nothing AndAlso .Ribbon.Visible Then
                    '+++ Activate RibbonTab
                    For Each rbt As RibbonTab In .Ribbon.Tabs
                        For Each rbg As RibbonGroup In rbt.Groups
                            ' A key lands in at most one of the two sets. Groups whose keys are in
                            ' neither set are left untouched.
                            If hsShow.Contains(rbg.Key) Then
                                If Not rbg.Visible Then rbg.Visible = True
                            ElseIf hsHide.Contains(rbg.Key) Then
                                If rbg.Visible Then rbg.Visible = False
                            End If
                        Next
                        ' The tab itself is handled after its groups, by the same show or hide
                        ' rule.
                        If hsShow.Contains(rbt.Key) Then
                            If Not rbt.Visible Then rbt.Visible = True
                        ElseIf hsHide.Contains(rbt.Key) Then
                            If rbt.Visible Then rbt.Visible = False
                        End If
                    Next
                    '--- Activate RibbonTab
                End If
                '--- Ribbon

                '+++ MultiProgramCall
                Dim blnMultiProgramCall As Boolean
                blnMultiProgramCall = False
                ' Both settings must be non-empty after CStr, and And evaluates both reads.
                ' Example: a non-empty field setting with an empty extensions setting leaves
                ' blnMultiProgramCall False, so the tool is hidden.
                If CStr(StA("MultiProgramCallValuesField", "")).length > 0 And CStr(StA("MultiProgramCallValuesFieldExts", "")).length > 0 Then blnMultiProgramCall = True
                Dim objToolsMultiProgramCall As New List(Of String) From {
                    "ToolMultiProgramCallFilenamesUpdateRows"
                }
                ' The tool is shown only for All data with both settings present. In every
                ' other case it is hidden.
                If _objNcDataFormType = enumCamDataType.All And blnMultiProgramCall Then
                    For Each strToolKey In objToolsMultiProgramCall
                        If .Tools.Exists(strToolKey) AndAlso Not .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = True
                        End If
                    Next
                Else
                    For Each strToolKey In objToolsMultiProgramCall
                        If .Tools.Exists(strToolKey) AndAlso .Tools(strToolKey).SharedProps.Visible Then
                            .Tools(strToolKey).SharedProps.Visible = False
                        End If
                    Next
                End If
                '--- MultiProgramCall

            End With

        Catch exp As Exception
            ' An exception stops the remaining steps, so tools handled before it keep their new
            ' state. The full exception text is shown in a critical message box.
            MsgBox(exp.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the four edit tools together: all are enabled when the database is not
    ''' read-only and all disabled when it is. Unlike the visibility code, Enabled is written on
    ''' every call without comparing first, and keys the manager lacks are skipped.
    ''' </summary>
    Public Sub UltraTbsMngToolsEnabledDc()
        Try
            With Me.UltraToolbarsManager1

                '+++ Edit operation 
                Dim objToolsEdit As String() = {
                    "ToolEdit", "ToolRowAdd", "ToolRowCopy", "ToolDeleteFromDb"
                }
                For Each strToolKey As String In objToolsEdit
                    If .Tools.Exists(strToolKey) Then
                        .Tools(strToolKey).SharedProps.Enabled = Not clsGlobal.IsDbReadOnly
                    End If
                Next
                '--- Edit operation 

            End With

        Catch exp As Exception
            ' Errors are reported as in the visibility routine, and tools already set keep their
            ' new Enabled value.
            MsgBox(exp.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Turns off HelpProvider1's help for the form when a toolbar tool already uses the F1
    ''' shortcut, leaving the key to that tool. If no tool has F1, the help setting is not changed
    ''' here.
    ''' </summary>
    Private Sub UltraTbsMngToolsSetShowHelpF1()
        Try
            Dim blnShortcutExists As Boolean

            ' Any exception in this check or the call below is swallowed without a message, and
            ' the help setting stays as it was.
            blnShortcutExists = UTbsMng.ShortcutExists(UltraToolbarsManager1, Shortcut.F1)

            If blnShortcutExists Then
                HelpProvider1.SetShowHelp(Me, False)
            End If
        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the status strip items in display order, left to right: Status, a hidden progress bar,
    ''' then Select, PreFilter, FilterOverColumns, FilterFast, Filter, Sort and dvrr. Each call
    ''' appends new items, so it must run once per form. A second call would duplicate every name.
    ''' </summary>
    Private Sub StatusStripInit()

        Try
            Dim objTSSLabel As ToolStripStatusLabel
            objTSSLabel = Nothing

            'Status
            objTSSLabel = New ToolStripStatusLabel()
            ' The Name is the key by which this item can be looked up in StatusStrip1.Items.
            objTSSLabel.Name = "Status"
            ' Spring lets Status take whatever width the other items leave, which pushes the
            ' remaining items to the right edge.
            objTSSLabel.Spring = True
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'Progress
            Dim objTSPProgress As New ToolStripProgressBar
            objTSPProgress.Name = "Progress"
            ' The progress bar starts hidden and takes no space until it is made visible.
            objTSPProgress.Visible = False
            With Me.StatusStrip1
                .Items.Add(objTSPProgress)
            End With

            'Select
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "Select"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            ' Each label after Status draws a left border, which separates it from the item before
            ' it.
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'Prefilter
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "PreFilter"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'FilterOverColumns
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "FilterOverColumns"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'FilterFast
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "FilterFast"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'Filter
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "Filter"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'Sort
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "Sort"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

            'dvrr
            objTSSLabel = New ToolStripStatusLabel()
            objTSSLabel.Name = "dvrr"
            objTSSLabel.TextAlign = ContentAlignment.MiddleLeft
            objTSSLabel.Text = ""
            objTSSLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            objTSSLabel.Width = 8
            ' AutoSize is switched off so the width of 8 is kept rather than computed from the
            ' empty text.
            objTSSLabel.AutoSize = False
            With Me.StatusStrip1
                .Items.Add(objTSSLabel)
            End With

        Catch exp As Exception
            ' A failure partway through leaves the items added so far in the strip, reported by
            ' the same critical message box.
            MsgBox(exp.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End Try

    End Sub

End Class
	
