' Shows a docked filter toolbar that hides nodes of a files tree and items of a files list view
' that don't match the filter. Two sources combine: search words from the enabled groups of a
' dataset kept in an XML file, and the semicolon-separated patterns typed into the stretching text
' box. Init must run before any filtering, because it creates the dataset and the group list and
' loads the file; pCtlFiles must also be set. Apply, Clear, Close, Enter, Tab, leaving the control
' and closing the settings dialog with OK all end in FilterApplyToTree, which rebuilds both
' pattern lists and walks the tree and the list. Option Compare Text makes the Like matching and
' the button-name tests case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinListView
Imports MelneNorResources


''' <summary>
''' A ToolStrip that builds its own items in code instead of through the designer.
''' </summary>
Public Class ctlFilesFilter

    Inherits System.Windows.Forms.ToolStrip
#Region "Revision"
    ' up  20.01.22  Filter On/Off
    '
    '
    'inc  01.01.17  tsi_FilterSettings_Click show dlgFilesFilter1
    '             ctlFilesFilter_Leave
    '             FilterApplyToTree_Before
    '             dlgFilesFilter1_Closing
    '
    'new  29.12.16  dlgFilesFilter
#End Region

#Region "Property"
    Public Event FilterApply(ByVal sender As Object, ByVal e As EventArgs)
    Public Event FilterRemove(ByVal sender As Object, ByVal e As EventArgs)

    Private WithEvents tsi_FilterClear As System.Windows.Forms.ToolStripButton
    Private WithEvents tsi_FilterTextBox As ToolStripSpringTextBox
    Private WithEvents tsi_FilterClose As System.Windows.Forms.ToolStripButton
    Private WithEvents tsi_FilterSettings As System.Windows.Forms.ToolStripButton
    Private WithEvents tsi_FilterApply As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Non-null only while the settings dialog is open; its Closing handler sets it back to
    ''' Nothing.
    ''' </summary>
    Private WithEvents dlgFilesFilter1 As dlgFilesFilter
    '
    Private _rm As MelneNorResourceManager = Nothing
    Private _xmlFile As String = String.Empty
    ''' <summary>
    ''' Filter groups in table 0 and their search words in table 1, linked by the dataset's first
    ''' relation. The settings dialog is given this same instance, so its edits apply here without
    ''' copying.
    ''' </summary>
    Private _Ds As clsDsFilesFilter = Nothing
    '
    Public pCtlFiles As ctlFiles = Nothing
    ''' <summary>
    ''' Search words of all enabled groups, with directory tokens expanded, % turned into * and
    ''' duplicates dropped. It stays Nothing until Init, so filtering before Init fails.
    ''' </summary>
    Private _Filter As List(Of String) = Nothing
    ''' <summary>
    ''' Back colour of the Settings button while a group filter is active; Init replaces the Yellow
    ''' default with the system caption colour.
    ''' </summary>
    Private _FilterColor As Color = Color.Yellow
    ''' <summary>
    ''' Only stored here; this class doesn't read it.
    ''' </summary>
    Private _FilterOn As Boolean
    ''' <summary>
    ''' Last applied text box content, used by FilterApplyToTree_Before to skip filtering when
    ''' nothing changed.
    ''' </summary>
    Private _FilterText As String = String.Empty
    Private _FilterText2 As String = String.Empty
    ''' <summary>
    ''' Text box patterns after the split; an empty list means the text adds no condition.
    ''' </summary>
    Private _FilterList2 As New List(Of String)

    Public Property Filter As List(Of String)
        Get
            Return _Filter
        End Get
        Set(value As List(Of String))
            _Filter = value
        End Set
    End Property
    Public Property FilterOn As Boolean
        Get
            Return _FilterOn
        End Get
        Set(value As Boolean)
            _FilterOn = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the text also writes it to the text box and rebuilds _FilterList2. For example
    ''' "abc%;;x" becomes "abc*;;x" and splits into "abc*" and "x", because empty entries are
    ''' removed. Nothing is treated as an empty string.
    ''' </summary>
    Public Property FilterText As String
        Get
            Return _FilterText
        End Get
        Set
            If value Is Nothing Then value = String.Empty
            _FilterText = value
            tsi_FilterTextBox.Text = value
            '
            _FilterText2 = value
            ' * und % gleichwertig
            If _FilterText2.IndexOf("%") > -1 Then
                _FilterText2 = _FilterText2.Replace("%", "*")
            End If
            If _FilterText2.Length = 0 Then
                _FilterList2.Clear()
            Else
                _FilterList2.Clear()
                ' A single pattern without a semicolon is added as it stands.
                If _FilterText2.IndexOf(";") = -1 Then
                    _FilterList2.Add(_FilterText2)
                Else
                    _FilterList2.AddRange(_FilterText2.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
                End If
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' TabStop lets the toolbar take focus, so the Leave event can fire when focus moves away.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        TabStop = True
        Initialize()
    End Sub

#Region "Custom Events"

    ''' <summary>
    ''' Adds the Clear button and the text box on the left, then Close, Settings and Apply on the
    ''' right. Captions and images are left for Init, which needs the resource manager.
    ''' </summary>
    Private Sub Initialize()
        Try
            Name = "FilterOverColumns"

            '-- tsi_FilterClear
            tsi_FilterClear = New System.Windows.Forms.ToolStripButton("Filter Clear", Nothing, Nothing, "tsi_FilterClear")
            tsi_FilterClear.Alignment = System.Windows.Forms.ToolStripItemAlignment.Left
            tsi_FilterClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterClear)

            '-- tsi_FilterTextBox
            tsi_FilterTextBox = New ToolStripSpringTextBox
            tsi_FilterTextBox.Name = "tsi_FilterText"
            tsi_FilterTextBox.AcceptsTab = True
            tsi_FilterTextBox.AcceptsReturn = True
            Items.Add(tsi_FilterTextBox)

            '-- tsi_FilterClose
            tsi_FilterClose = New System.Windows.Forms.ToolStripButton("Filter beenden", Nothing, Nothing, "tsi_FilterClose")
            tsi_FilterClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            tsi_FilterClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterClose)

            '-- tsi_FilterSettings
            tsi_FilterSettings = New System.Windows.Forms.ToolStripButton("Filter Settings", Nothing, Nothing, "tsi_FilterSettings")
            tsi_FilterSettings.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            tsi_FilterSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterSettings)

            '-- tsi_FilterApply
            tsi_FilterApply = New System.Windows.Forms.ToolStripButton("Filter Anwenden", Nothing, Nothing, "tsi_FilterApply")
            tsi_FilterApply.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            tsi_FilterApply.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterApply)

            '-- ctlFilesFilter
            Dock = DockStyle.Top
            ' Stretch lets the strip span the full width, which the spring text box needs to fill
            ' the remaining space.
            Stretch = True
            ' A new image list, filled by Init with one image per button key.
            ImageList = New ImageList

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the dataset must exist before DataLoad fills it. Each button gets its
    ''' caption, tooltip and image by matching its name to a resource key. The text box takes its
    ''' colours from stored settings, with LightYellow and Black as defaults, and takes the
    ''' configured font size only when that size is positive.
    ''' </summary>
    Public Sub Init(ByRef rm As MelneNorResourceManager, ByVal xmlFile As String)
        Try
            _rm = rm
            _xmlFile = xmlFile
            _Ds = New clsDsFilesFilter
            DataLoad()
            _Filter = New List(Of String)

            Dim text As String = ""
            Dim key As String = ""
            '
            For Each item As System.Windows.Forms.ToolStripItem In Items
                If TypeOf item Is System.Windows.Forms.ToolStripButton Then
                    If item.Name = "tsi_FilterClear" Then
                        text = "ToolRowFilterClear_Caption"
                        key = "ToolRowFilterClear"
                    ElseIf item.Name = "tsi_FilterClose" Then
                        text = "ToolFilterOff_Caption"
                        key = "ToolFilterOff"
                    ElseIf item.Name = "tsi_FilterSettings" Then
                        text = "ToolSettings_Caption"
                        key = "ToolSettings"
                    ElseIf item.Name = "tsi_FilterApply" Then
                        text = "ToolFilterOn_Caption"
                        key = "ToolFilterOn"
                    End If
                    item.Text = _rm.GetString(text)
                    item.ToolTipText = _rm.GetString(text)
                    ' The image is registered under the same key that the button then uses as
                    ' ImageKey, so the two must stay equal.
                    ImageList.Images.Add(key, _rm.GetImage(key, Size24))
                    item.ImageKey = key
                ElseIf TypeOf item Is ToolStripSpringTextBox Then
                    With CType(item, ToolStripSpringTextBox)
                        .BackColor = CType(StA("UgFilterRowAppearanceBackColor", Color.LightYellow), Color)
                        .ForeColor = CType(StA("UgFilterRowAppearanceForeColor", Color.Black), Color)
                        _FilterColor = SystemColors.ActiveCaption
                        If FontSize > 0 Then
                            .Font = New Font(.Font.FontFamily, CType(FontSize, System.Single))
                        End If
                    End With
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub tsi_FilterApply_Click(sender As Object, e As EventArgs) Handles tsi_FilterApply.Click

        Try
            FilterApplyToTree()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing only empties the text box; the apply step then reads the empty text, so only the
    ''' group filter stays in effect.
    ''' </summary>
    Private Sub tsi_FilterClear_Click(sender As Object, e As EventArgs) Handles tsi_FilterClear.Click

        Try
            FilterClearToTree()
            FilterApplyToTree()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog modeless and at most once; a second click only brings the open dialog to
    ''' the front.
    ''' </summary>
    Private Sub tsi_FilterSettings_Click(sender As Object, e As EventArgs) Handles tsi_FilterSettings.Click
        Try
            If dlgFilesFilter1 Is Nothing Then
                dlgFilesFilter1 = New dlgFilesFilter
                dlgFilesFilter1.pCtlFiles = pCtlFiles
                dlgFilesFilter1.Ds = _Ds
                '
                dlgFilesFilter1.Show(CType(Parent, System.Windows.Forms.IWin32Window))
            Else
                dlgFilesFilter1.Activate()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only while the text box has focus. Tab applies a changed text and still passes on to the
    ''' base class, so focus moves on. Enter applies it and returns True, so the key goes no
    ''' further.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If tsi_FilterTextBox.Focused Then
            Select Case keyData
                Case Keys.Tab
                    FilterApplyToTree_Before()
                Case Keys.Enter
                    keyData = Keys.Tab
                    FilterApplyToTree_Before()
                    Return True
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Hiding first matters: FilterApplyToTree empties the group list when the control isn't
    ''' visible, so with the text also cleared every node and item becomes visible again.
    ''' </summary>
    Private Sub tsi_FilterClose_Click(sender As Object, e As EventArgs) Handles tsi_FilterClose.Click
        Try
            Visible = False
            FilterClearToTree()
            FilterApplyToTree()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Both lists are rebuilt from scratch on each call, and a hidden toolbar applies no group
    ''' words. The Settings button is coloured while group words are in effect. The tree and the
    ''' list view are each wrapped in BeginUpdate and EndUpdate, with Finally restoring painting
    ''' even if the walk throws. The elapsed time ends up in the parent's caption.
    ''' </summary>
    Public Sub FilterApplyToTree()

        Try
            ' Going through the property also refreshes _FilterText, so a later Leave or Tab with
            ' the same text does nothing.
            FilterText = tsi_FilterTextBox.TextBox.Text
            If Not Me.Visible Then
                _Filter.Clear()
            Else
                _Filter.Clear()
                ' Only groups whose Enabled column is True give search words.
                Dim dr As DataRow() = _Ds.Tables(0).Select("Enabled=True")
                Dim s As String = String.Empty
                '
                For Each row As DataRow In dr
                    For Each rowChild As DataRow In row.GetChildRows(_Ds.Relations(0).RelationName)
                        ' Alle Suchworte der aktiven Gruppe
                        s = rowChild("Value").ToString.Trim
                        ' A word such as "$(DirNc)\*.nc" becomes the CAM files' NC directory
                        ' followed by "\*.nc". Only the first token found is expanded, in the
                        ' order DirJob, DirNc, DirOpt.
                        If s.IndexOf("$(DirJob)") > -1 Then
                            s = pCtlFiles.CamFiles.DirJob + s.Substring("$(DirJob)".Length)
                        ElseIf s.IndexOf("$(DirNc)") > -1 Then
                            s = pCtlFiles.CamFiles.DirNc + s.Substring("$(DirNc)".Length)
                        ElseIf s.IndexOf("$(DirOpt)") > -1 Then
                            s = pCtlFiles.CamFiles.DirOpt + s.Substring("$(DirOpt)".Length)
                        End If
                        ' * und % gleichwertig
                        If s.IndexOf("%") > -1 Then
                            s = s.Replace("%", "*")
                        End If
                        ' Blank words are skipped, and duplicates are compared without regard to
                        ' case.
                        If s.Length > 0 AndAlso Not _Filter.Contains(s, StringComparer.OrdinalIgnoreCase) Then _Filter.Add(s)
                    Next
                Next
            End If
            '
            If _Filter.Count = 0 Then
                tsi_FilterSettings.BackColor = Nothing
            Else
                tsi_FilterSettings.BackColor = _FilterColor
            End If

            '
            Dim sw As New Stopwatch
            sw.Start()

            '
            'traverse all the nodes and set their visibility
            pCtlFiles.UltraTree1.BeginUpdate()
            Try
                TraverseNodes(pCtlFiles.UltraTree1.Nodes)
            Finally
                pCtlFiles.UltraTree1.EndUpdate()
            End Try
            '
            pCtlFiles.UltraListView1.BeginUpdate()
            Try
                LoopItems()
            Finally
                pCtlFiles.UltraListView1.EndUpdate()
            End Try
            '
            sw.Stop()
            ' Elapsed time is shown as a TimeSpan string in the parent's title text.
            Parent.Text = sw.Elapsed.Duration().ToString
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Also clears the tooltip, leaving the text box in its untouched state.
    ''' </summary>
    Private Sub FilterClearToTree()
        Try
            tsi_FilterTextBox.TextBox.Clear()
            tsi_FilterTextBox.ToolTipText = ""
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the toolbar applies the typed text, but only when it differs from the last applied
    ''' text.
    ''' </summary>
    Private Sub ctlFilesFilter_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        Try
            FilterApplyToTree_Before()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FilterApplyToTree_Before()
        Try
            ' This is an exact, case-sensitive comparison with the last applied text.
            If Not tsi_FilterTextBox.TextBox.Text.Equals(_FilterText) Then
                FilterApplyToTree()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' DialogResult is read before the field is cleared. Clearing it lets the next Settings click
    ''' create a new dialog and makes dlgFilesFilterVisible return False. Only OK reapplies; the
    ''' shared dataset keeps any edits either way.
    ''' </summary>
    Private Sub dlgFilesFilter1_Closing(sender As Object, e As CancelEventArgs) Handles dlgFilesFilter1.Closing
        Try
            Dim result As Windows.Forms.DialogResult = dlgFilesFilter1.DialogResult
            dlgFilesFilter1 = Nothing
            If result = Windows.Forms.DialogResult.OK Then
                FilterApplyToTree()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' True while a dialog instance is held, that is, from the Settings click until its Closing
    ''' event.
    ''' </summary>
    Public ReadOnly Property dlgFilesFilterVisible As Boolean
        Get
            If dlgFilesFilter1 Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public Sub dlgFilesFilterClose()
        If Not dlgFilesFilter1 Is Nothing Then
            dlgFilesFilter1.Close()
        End If
    End Sub
    ''' <summary>
    ''' Adds the keys of the selected tree nodes as search words of the group that is active in the
    ''' open dialog. When a child row is active, its parent group row is used. Rows.Find on the key
    ''' pair group ID and node key skips words that already exist, so repeating the call adds
    ''' nothing twice.
    ''' </summary>
    Public Sub dlgFilesFilterItemsAdd()
        '
        ' Add Child Row
        If Not dlgFilesFilter1 Is Nothing AndAlso pCtlFiles.UltraTree1.SelectedNodes.Count <> 0 AndAlso
            dlgFilesFilter1.UltraGrid1.ActiveRow IsNot Nothing AndAlso
            dlgFilesFilter1.UltraGrid1.ActiveRow.IsActiveRow Then
            Dim row As UltraGridRow = Nothing
            If dlgFilesFilter1.UltraGrid1.ActiveRow.Band.Index = 0 Then
                row = dlgFilesFilter1.UltraGrid1.ActiveRow
            Else
                row = dlgFilesFilter1.UltraGrid1.ActiveRow.ParentRow
            End If
            Dim FilterCaption As String = CType(row.ListObject, System.Data.DataRowView).Row("ID").ToString
            For Each node As UltraTreeNode In pCtlFiles.UltraTree1.SelectedNodes
                If dlgFilesFilter1.Ds.Tables(1).Rows.Find({FilterCaption, node.Key}) Is Nothing Then
                    dlgFilesFilter1.Ds.Tables(1).Rows.Add({FilterCaption, node.Key})
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs depth-first, so a parent is tested before its children. A parent hidden by its own test
    ''' is shown again when any child stays visible, so visible nodes are never left under a hidden
    ''' branch.
    ''' </summary>
    Private Sub TraverseNodes(nodes As TreeNodesCollection)

        Dim sNode As String = String.Empty
        Dim sFilter As String = String.Empty
        Dim bVis As Boolean = False
        For Each node As UltraTreeNode In nodes
            sNode = node.Key
            sFilter = String.Empty
            bVis = False
            ' With no group words, the text patterns alone decide, and with no text patterns
            ' either, everything is shown.
            If _Filter.Count = 0 Then
                If _FilterList2.Count = 0 Then
                    bVis = True
                Else
                    For Each sFilter In _FilterList2
                        If ItemStringCompare(sNode, sFilter) Then
                            bVis = True
                            Exit For
                        End If
                    Next
                End If

            Else
                For Each sFilter In _Filter
                    If ItemStringCompare(sNode, sFilter) Then
                        bVis = True
                        Exit For
                    End If
                Next

                ' With both sources present, a node must match a group word and also a text
                ' pattern. For example, with "*.nc" and "part", "C:\job\part1.nc" stays visible
                ' and "C:\job\other.nc" is hidden.
                If bVis AndAlso _FilterList2.Count > 0 Then
                    bVis = False
                    For Each sFilter In _FilterList2
                        If ItemStringCompare(sNode, sFilter) Then
                            bVis = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Visible is written only when it changes, which avoids needless updates to the tree.
            If node.Visible <> bVis Then node.Visible = bVis

            ' show parents
            If node.Visible Then
                ' Walks up to the root and shows every hidden ancestor.
                Dim nodep As UltraTreeNode = node.Parent
                Do Until nodep Is Nothing
                    If Not nodep.Visible Then nodep.Visible = True
                    nodep = nodep.Parent
                Loop
            End If

            'Recursively iterate the child nodes of any node that has children
            If node.Nodes.Count > 0 Then TraverseNodes(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' A pattern containing * uses Like against the whole string, so "*.nc" matches "a.NC" but not
    ''' "a.nc.bak"; the other Like wildcards then apply as well. Without *, the pattern matches
    ''' anywhere as a case-insensitive substring, so "nc" matches "a.NC.bak".
    ''' </summary>
    Private Function ItemStringCompare(ByVal s As String, ByVal f As String) As Boolean

        Dim ret As Boolean = False

        If f.IndexOf("*") > -1 Then
            If s Like f Then ret = True
        ElseIf s.IndexOf(f, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            ret = True
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Uses the same rules as TraverseNodes on the list view items, with no parents to show.
    ''' </summary>
    Private Sub LoopItems()

        Dim sItem As String = String.Empty
        Dim sFilter As String = String.Empty
        Dim bVis As Boolean = False
        For Each listViewItem As UltraListViewItem In pCtlFiles.UltraListView1.Items
            ' Items without a usable "Path" sub-item throw here, and their own Value is matched
            ' instead.
            Try
                sItem = listViewItem.SubItems("Path").Value.ToString
            Catch ex As Exception
                sItem = listViewItem.Value.ToString
            End Try

            bVis = False
            If _Filter.Count = 0 Then
                If _FilterList2.Count = 0 Then
                    bVis = True
                Else
                    For Each sFilter In _FilterList2
                        If ItemStringCompare(sItem, sFilter) Then
                            bVis = True
                            Exit For
                        End If
                    Next
                End If

            Else
                For Each sFilter In _Filter
                    If ItemStringCompare(sItem, sFilter) Then
                        bVis = True
                        Exit For
                    End If
                Next

                If bVis AndAlso _FilterList2.Count > 0 Then
                    bVis = False
                    For Each sFilter In _FilterList2
                        If ItemStringCompare(sItem, sFilter) Then
                            bVis = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If listViewItem.Visible <> bVis Then listViewItem.Visible = bVis

        Next
    End Sub

    ''' <summary>
    ''' Clears before reading so repeated loads don't merge rows. A missing file leaves the dataset
    ''' empty.
    ''' </summary>
    Private Sub DataLoad()

        Try
            _Ds.Clear()
            If IO.File.Exists(_xmlFile) Then
                _Ds.ReadXml(_xmlFile)
            End If
            ' Marks the loaded rows as unchanged.
            _Ds.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Accepts pending edits, then overwrites the XML file with the whole dataset.
    ''' </summary>
    Public Sub DataSave()
        Try
            _Ds.AcceptChanges()
            _Ds.WriteXml(_xmlFile)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A text box that takes the toolbar's leftover width. Example: a 600-pixel strip with four
    ''' 24-pixel buttons, each with a 2-pixel margin, leaves 600 - 4 × 26 = 496, minus the box's own
    ''' margin.
    ''' </summary>
    Friend Class ToolStripSpringTextBox
        Inherits ctlFilterOverColumns.ToolStripSpringTextBox

        ''' <summary>
        ''' Override the GetPreferredSize method so that the control takes up the remaining 
        ''' width of the containing ToolStrip.
        ''' </summary>
        Public Overrides Function GetPreferredSize(ByVal constrainingSize As Size) As Size

            'Use the default size if the text box is on the overflow menu
            'or is on a vertical ToolStrip.
            If IsOnOverflow OrElse Owner.Orientation = Orientation.Vertical Then
                ' On the overflow menu or a vertical strip, stretching makes no sense, so the
                ' default size is used.
                Return DefaultSize
            End If

            'Declare a variable to store the total available width as 
            'it is calculated, starting with the display width of the 
            'owning ToolStrip.
            Dim width As Int32 = Owner.DisplayRectangle.Width

            'Subtract the width of the overflow button if it is displayed. 
            If Owner.OverflowButton.Visible Then
                width = width - Owner.OverflowButton.Width - _
                    Owner.OverflowButton.Margin.Horizontal
            End If

            'Declare a variable to maintain a count of ToolStripSpringTextBox items currently displayed in the owning ToolStrip. 
            Dim springBoxCount As Int32 = 0

            ' Only items shown on the strip itself count against the width.
            For Each item As ToolStripItem In Owner.Items

                'Ignore items on the overflow menu.
                If item.IsOnOverflow Then Continue For

                If TypeOf item Is ToolStripSpringTextBox Then
                    'For ToolStripSpringTextBox items, increment the count and 
                    'subtract the margin width from the total available width.
                    springBoxCount += 1
                    ' Spring boxes give up only their margin, because their width is the value
                    ' being computed.
                    width -= item.Margin.Horizontal
                Else
                    'For all other items, subtract the full width from the total
                    'available width.
                    width = width - item.Width - item.Margin.Horizontal
                End If

            Next

            'If there are multiple ToolStripSpringTextBox items in the owning
            'ToolStrip, divide the total available width between them. 
            If springBoxCount > 1 Then width = CInt(width / springBoxCount)

            'If the available width is less than the default width, use the
            'default width, forcing one or more items onto the overflow menu.
            If width < DefaultSize.Width Then width = DefaultSize.Width

            'Retrieve the preferred size from the base class, but change the
            'width to the calculated width.
            Dim size As Size = MyBase.GetPreferredSize(constrainingSize)
            ' Only the width is replaced; the height comes from the base class.
            size.Width = width
            Return size
        End Function

    End Class

End Class
