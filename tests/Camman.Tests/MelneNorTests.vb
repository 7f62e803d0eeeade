Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNor

Public Class MelneNorTests

    ''' <summary>
    ''' A form that hosts the toolbars manager under test. It stores the key of each tool the
    ''' manager reports as clicked in Clicked, so a test can check that a click on the rendered
    ''' button reached this form's handler.
    ''' </summary>
    Private Class ToolForm
        Inherits Form
        ''' <summary>
        ''' WithEvents is needed so that the Handles clause of Utbm_ToolClick can attach to the
        ''' manager's ToolClick event.
        ''' </summary>
        Public WithEvents Utbm As New UltraToolbarsManager()
        Public Clicked As String

        Public Sub New()
            Name = "MelneNorTestsForm"
            ' Docking within the form renders the toolbars inside this form's control tree, which
            ' is where FindItem searches for them.
            Utbm.DockWithinContainer = Me
        End Sub

        Private Sub Utbm_ToolClick(sender As Object, e As ToolClickEventArgs) Handles Utbm.ToolClick
            Clicked = e.Tool.Key
        End Sub
    End Class

    ''' <summary>
    ''' Each call makes a new folder under the temp path named by a GUID. Two tests that pass the
    ''' same file name therefore never read each other's layout.
    ''' </summary>
    Private Shared Function TempFile(name As String) As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "MelneNorTests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return IO.Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' Builds one cUTP per key, keeping the order in which the keys are given.
    ''' </summary>
    Private Shared Function Tools(ParamArray keys() As String) As List(Of cUTP)
        Return keys.Select(Function(k) New cUTP(k)).ToList()
    End Function

    ''' <summary>
    ''' Registers every key as a tool and places all of them on the single docked toolbar "TbBar"
    ''' and in the ribbon group RibbonTabFile_Common. It then passes everything, with the layout
    ''' file, to UTbsMng.Init. A key ending in "View" becomes a state button and every other key a
    ''' plain button; for example, ToolSave gives a ButtonTool and ToolView a StateButtonTool, as
    ''' the first test checks.
    ''' </summary>
    Private Shared Sub InitTools(f As ToolForm, layFile As String, ParamArray keys() As String)
        Dim dUT As New Dictionary(Of String, cUT)
        For Each k In keys
            dUT.Add(k, New cUT(If(k.EndsWith("View"), enumToolType.StateButtonTool, enumToolType.ButtonTool), ToolDisplayStyle.ImageAndText))
        Next
        Dim dUB As New Dictionary(Of String, cUB) From {{"TbBar", New cUB(DockedPosition.Top, 0, 0, False, False, Tools(keys))}}
        Dim dURT As New Dictionary(Of String, cURT) From {
            {"RibbonTabFile", New cURT(False, New Dictionary(Of String, cURTG) From {{"RibbonTabFile_Common", New cURTG(False, Tools(keys))}})}}
        UTbsMng.Init(f.Utbm, dUT, dUB, dURT, layFile, Nothing)
    End Sub

    ''' <summary>
    ''' Searches the control tree depth first and returns the first item whose Text equals text, or
    ''' Nothing. For each child, the items of a ToolStrip (drop-downs included) are searched before
    ''' the child's own controls.
    ''' </summary>
    Private Shared Function FindItem(parent As Control, text As String) As ToolStripItem
        For Each c As Control In parent.Controls
            Dim ts As ToolStrip = TryCast(c, ToolStrip)
            If ts IsNot Nothing Then
                Dim it As ToolStripItem = FindItem(ts.Items, text)
                If it IsNot Nothing Then Return it
            End If
            ' Recursion into every child, ToolStrips included, reaches strips that sit inside
            ' other containers.
            Dim found As ToolStripItem = FindItem(c, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the displayed Text rather than on a tool key. The tests look tools up by their
    ''' shown text, which for these tools is the key.
    ''' </summary>
    Private Shared Function FindItem(items As ToolStripItemCollection, text As String) As ToolStripItem
        For Each it As ToolStripItem In items
            If it.Text = text Then Return it
            ' Drop-down items are searched through their sub-items recursively, so tools inside
            ' menus are found as well.
            Dim dd As ToolStripDropDownItem = TryCast(it, ToolStripDropDownItem)
            If dd IsNot Nothing Then
                Dim found As ToolStripItem = FindItem(dd.DropDownItems, text)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub UTbsMngInitBuildsTheToolsAndAClickReachesTheForm()
        Using f As New ToolForm
            InitTools(f, TempFile("MelneNorTestsForm_UltraToolbarsManager1.xml"), "ToolSave", "ToolView")
            Assert.IsType(Of ButtonTool)(f.Utbm.Tools("ToolSave"))
            Assert.IsType(Of StateButtonTool)(f.Utbm.Tools("ToolView"))
            Assert.True(f.Utbm.Ribbon.Tabs("RibbonTabFile").Groups("RibbonTabFile_Common").Tools.Exists("ToolView"))

            ' The form is shown and its messages are pumped so that the toolbar items exist in the
            ' control tree before FindItem looks for them.
            f.Show()
            Application.DoEvents()
            ' PerformClick acts like a user's click; the handler then receives ToolClick and
            ' stores the tool's key.
            FindItem(f, "ToolSave").PerformClick()
            Assert.Equal("ToolSave", f.Clicked)
        End Using
    End Sub

    <Fact>
    Public Sub UTbsMngInitKeepsASavedLayoutAndDropsToolsNoLongerRegistered()
        ' Both forms use this one file, so the second Init finds the layout that the first form
        ' saved.
        Dim layFile As String = TempFile("MelneNorTestsForm_UltraToolbarsManager1.xml")
        Using f As New ToolForm
            InitTools(f, layFile, "ToolSave", "ToolView")
            ' The saved layout contains ToolSave and ToolView.
            f.Utbm.SaveAsXml(layFile)
        End Using
        Using f As New ToolForm
            ' The second registration adds ToolNew and leaves out ToolView. ToolView must vanish
            ' even though the saved layout has it, and ToolNew must still reach the ribbon group.
            InitTools(f, layFile, "ToolSave", "ToolNew")
            Assert.True(f.Utbm.Tools.Exists("ToolSave"))
            Assert.True(f.Utbm.Tools.Exists("ToolNew"))
            Assert.False(f.Utbm.Tools.Exists("ToolView"))
            Assert.True(f.Utbm.Ribbon.Tabs("RibbonTabFile").Groups("RibbonTabFile_Common").Tools.Exists("ToolNew"))
        End Using
    End Sub

    ''' <summary>
    ''' Closes the layout name dialog of DefaultLayoutSave with OK, keeping the proposed name, and an error's message box.
    ''' </summary>
    Private Shared Sub AcceptDlgUg(sender As Object, e As EventArgs)
        ' The list copy lets the loop run even if a form closes meanwhile. Setting DialogResult on
        ' a modal form closes it with that result, and the message box form is matched by its type
        ' name.
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf frm Is dlgUg OrElse frm.GetType.Name = "MessageBoxForm" Then frm.DialogResult = DialogResult.OK
        Next
    End Sub

    ''' <summary>
    ''' Runs once with a plain key and once with a key that contains a space and an apostrophe, so
    ''' saving and loading must cope with such a key.
    ''' </summary>
    <Theory>
    <InlineData("Std")>
    <InlineData("Operator's list")>
    Public Sub UGridDefaultLayoutSaveThenLoadRestoresWidthsOrderAndRowColour(ugKey As String)
        Dim st As New MelneNorSettings.MelneNorSettings(TempFile("StU.xml"))
        ' A unique layout name; its file is deleted at the end through GetFileUg.
        Dim fileName As String = "MelneNorTests" & Guid.NewGuid().ToString("N")
        Dim dt As New DataTable("NCDATA")
        dt.Columns.Add("A") : dt.Columns.Add("B") : dt.Columns.Add("C")
        dt.Rows.Add("1", "2", "3")
        Using f As New Form With {.Name = "frmUgTest"}
            Dim ug As New UltraGrid With {.Dock = DockStyle.Fill}
            f.Controls.Add(ug)
            ug.DataSource = dt
            f.Show()
            Dim band As UltraGridBand = ug.DisplayLayout.Bands(0)
            Dim bands As New List(Of String) From {band.Key}
            ' Width 150 for A, column C in first position and red row text are the three layout
            ' values the save must capture.
            band.Columns("A").Width = 150
            band.Columns("C").Header.VisiblePosition = 0
            ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.Red

            ' DefaultLayoutSave shows a name dialog. The timer ticks every 100 ms on the UI thread
            ' inside the dialog's message loop and accepts it through AcceptDlgUg, so the test
            ' does not hang.
            Using tmr As New Timer With {.Interval = 100}
                AddHandler tmr.Tick, AddressOf AcceptDlgUg
                tmr.Start()
                UGrid.DefaultLayoutSave(fileName, st, True, st, ug, ugKey, bands)

                ' All three values are changed after saving, so the assertions can pass only if
                ' the load restores them.
                band.Columns("A").Width = 40
                band.Columns("A").Header.VisiblePosition = 0
                ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.Blue

                Assert.True(UGrid.DefaultLayoutLoad(fileName, st, True, st, ug, ugKey, bands, False))
            End Using
            Assert.Equal(150, band.Columns("A").Width)
            Assert.Equal(0, band.Columns("C").Header.VisiblePosition)
            Assert.Equal(Color.Red.ToArgb, ug.DisplayLayout.Override.RowAppearance.ForeColor.ToArgb)
        End Using
        IO.File.Delete(EvteVik.EvteVik.GetFileUg(fileName))
    End Sub

End Class
