' Event handlers and helpers for the data lake dialog's two grids, its tree and its dock manager.
' UltraGrid1 colours each row from two integer status codes. GetExportFilename builds the name an
' exported file gets from its archive row and the export mode. DataLoadOutlook rebuilds the shared
' _dtOutlook table from the first row of _dtD, overlays values stored in Memo05 and runs an
' address-list lookup per row. UltraGrid2's handlers then show each row's RowError as a tooltip
' and let the user pick an address-list entry into a row.
Imports System.Net.Mail
Imports System.Web
Imports System.IO

Imports MelneNor
Imports MelneNor.Win32Api
Imports JalleLia.CamWrapper
Imports MelneNor.Common
Imports EvteVik.EvteVik

Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Runtime.CompilerServices


Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form


#Region "UltraGrid1 Events"
    ''' <summary>
    ''' Runs as each row is initialised and picks named appearances from DisplayLayout.Appearances
    ''' for the pair (Status 0..3, UniqueIDStatus 0..2). The Status cell gets Status_n and the
    ''' UniqueIDStatus cell gets UniqueIDStatus_m. The two filename cells get Status_n alone when m
    ''' is 0, and otherwise the combined key, e.g. Status 2 with UniqueIDStatus 1 gives FullFile the
    ''' appearance "Status_2_UniqueIDStatus_1". Every key used here must be defined in the layout.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try

            Dim ultGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            ' Cell values are converted implicitly to Integer, so a DBNull value throws and the
            ' empty catch leaves the row's appearance as it was.
            Dim intStatus As Integer = e.Row.Cells("Status").Value
            Dim intUniqueIDStatus As Integer = e.Row.Cells("UniqueIDStatus").Value

            Dim strMessage As String = String.Empty
            Dim StrFileAppearence As String = String.Empty
            Dim strTreeNodeAppearence As String = String.Empty

            If (intStatus = 0) And (intUniqueIDStatus = 0) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_0")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_0")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_0")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_0")
            ElseIf (intStatus = 0) And (intUniqueIDStatus = 1) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_0")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_1")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_0_UniqueIDStatus_1")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_0_UniqueIDStatus_1")
            ElseIf (intStatus = 0) And (intUniqueIDStatus = 2) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_0")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_2")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_0_UniqueIDStatus_2")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_0_UniqueIDStatus_2")

            ElseIf (intStatus = 1) And (intUniqueIDStatus = 0) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_1")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_0")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_1")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_1")
            ElseIf (intStatus = 1) And (intUniqueIDStatus = 1) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_1")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_1")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_1_UniqueIDStatus_1")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_1_UniqueIDStatus_1")
            ElseIf (intStatus = 1) And (intUniqueIDStatus = 2) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_1")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_2")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_1_UniqueIDStatus_2")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_1_UniqueIDStatus_2")

            ElseIf (intStatus = 2) And (intUniqueIDStatus = 0) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_2")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_0")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_2")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_2")
            ElseIf (intStatus = 2) And (intUniqueIDStatus = 1) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_2")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_1")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_2_UniqueIDStatus_1")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_2_UniqueIDStatus_1")
            ElseIf (intStatus = 2) And (intUniqueIDStatus = 2) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_2")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_2")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_2_UniqueIDStatus_2")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_2_UniqueIDStatus_2")

            ElseIf (intStatus = 3) And (intUniqueIDStatus = 0) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_3")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_0")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_3")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_3")
            ElseIf (intStatus = 3) And (intUniqueIDStatus = 1) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_3")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_1")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_3_UniqueIDStatus_1")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_3_UniqueIDStatus_1")
            ElseIf (intStatus = 3) And (intUniqueIDStatus = 2) Then
                e.Row.Cells("Status").Appearance = ultGrid.DisplayLayout.Appearances("Status_3")
                e.Row.Cells("UniqueIDStatus").Appearance = ultGrid.DisplayLayout.Appearances("UniqueIDStatus_2")
                e.Row.Cells("FullFile").Appearance = ultGrid.DisplayLayout.Appearances("Status_3_UniqueIDStatus_2")
                e.Row.Cells("FileInfoName").Appearance = ultGrid.DisplayLayout.Appearances("Status_3_UniqueIDStatus_2")

            Else
                ' Any pair outside the handled ranges resets all four cells, so a row whose codes
                ' change to an unhandled value does not keep its earlier colouring.
                e.Row.Cells("Status").Appearance.Reset()
                e.Row.Cells("UniqueIDStatus").Appearance.Reset()
                e.Row.Cells("FullFile").Appearance.Reset()
                e.Row.Cells("FileInfoName").Appearance.Reset()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns only the file name, without directory, under which fi is exported for archive row
    ''' drN. Mode 0 or any unhandled mode keeps fi.Name unchanged. Mode 1 prefixes the archive
    ''' Filename. Mode 2 prefixes the archive Filename and the path below DirBase, flattened with
    ''' underscores.
    ''' </summary>
    Private Function GetExportFilename(ByRef drN As DataRow, ByRef fi As FileInfo) As String

        Dim strArchFilename As String = drN("Filename").ToString
        Dim strDirBase As String = drN("DirBase").ToString
        Dim strDirFile As String = fi.Name

        If _DataLakeExportFilenameMode = 1 Then
            strDirFile = strArchFilename & "_" & fi.Name
        ElseIf _DataLakeExportFilenameMode = 2 Then
            ' Substring skips DirBase and the separator after it, so fi must lie below DirBase.
            ' Example: Filename "A", DirBase "C:\x", file "C:\x\sub\f.txt" gives "A_sub_f.txt".
            strDirFile = strArchFilename & "_" & fi.FullName.Substring(strDirBase.Length + 1).Replace("\", "_").Replace(Path.DirectorySeparatorChar, "_"c)
        End If

        ' Only prefixed names are length-checked; mode 0 returns the plain name without this
        ' limit.
        If _DataLakeExportFilenameMode > 0 Then

            ' The whole path is kept within 255 characters, and the extra 1 allows for the
            ' separator between _DataLakeDir and the name. Example: a 40-character _DataLakeDir
            ' leaves 255 - 41 = 214 characters for the name.
            Dim DirLenMax As Integer = 255
            Dim DataLakeDirLen As Integer = _DataLakeDir.Length + 1
            Dim FilenameLenMax As Integer = DirLenMax - DataLakeDirLen

            If strDirFile.Length > FilenameLenMax Then
                ' Room left for the prefix after reserving "_" plus the full file name. With 214
                ' allowed and a 20-character fi.Name, the prefix may keep 193 characters.
                Dim intLenFile As Integer = FilenameLenMax - fi.Name.Length - 1

                ' Kürzen
                If _DataLakeExportFilenameMode = 1 Then
                    ' The prefix is rebuilt without the file name, because the full name is
                    ' appended again after cutting. Mode 2 uses only the directory part below
                    ' DirBase here.
                    strDirFile = strArchFilename
                ElseIf _DataLakeExportFilenameMode = 2 Then
                    strDirFile = strArchFilename & "_" & fi.DirectoryName.Substring(strDirBase.Length + 1).Replace("\", "_").Replace(Path.DirectorySeparatorChar, "_"c)
                End If

                ' Cutting to intLenFile and appending "_" and the name makes the result exactly
                ' FilenameLenMax long, e.g. 193 + 1 + 20 = 214.
                If intLenFile > 0 Then
                    ' Letzte Zeichen aufschneiden
                    strDirFile = strDirFile.Substring(0, intLenFile)
                    ' und Filename anhängen
                    strDirFile = strDirFile & "_" & fi.Name
                Else
                    ' When the file name alone leaves no room for a prefix, the prefix is dropped
                    ' and fi.Name is used as it is.
                    strDirFile = fi.Name
                End If

            End If
        End If

        Return strDirFile

    End Function

#End Region

#Region "UltraTree1 Events"

    ''' <summary>
    ''' Only nodes whose Tag evaluates to 4 can change their check state; every other check is
    ''' cancelled. Val yields 0 for non-numeric text, so such tags block checking. A node with no
    ''' Tag throws in ToString, the exception is ignored and the check goes through.
    ''' </summary>
    Private Sub UltraTree1_BeforeCheck(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.BeforeCheckEventArgs) Handles UltraTree1.BeforeCheck
        Try
            If Val(e.TreeNode.Tag.ToString) <> 4 Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "UltraDockManager"
    ''' <summary>
    ''' Restores the dock layout from a per-user XML file when one exists, otherwise applies default
    ''' settings. BeginUpdate is paired with EndUpdate in Finally, so the manager is resumed even
    ''' when loading the XML fails; failures are shown in a message box.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        ' Dockings

        Try
            UDockMng.SuspendSTAThreadWarning(UltraDockManager1)
            UltraDockManager1.BeginUpdate()
            ' The file name combines assembly name, form name and control name, e.g.
            ' "<assembly>_dlgDataLake_UltraDockManager1.xml" in the user's application documents
            ' folder.
            Dim fnXML As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, NameOf(UltraDockManager1)))
            If IO.File.Exists(fnXML) Then
                Me.UltraDockManager1.LoadFromXML(fnXML)
                ' These settings are applied after LoadFromXML, so they override whatever the
                ' saved layout held.
                With UltraDockManager1
                    .ShowCloseButton = True
                    .ShowDisabledButtons = True
                    .DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
                End With
            Else
                ' First-run defaults when no saved layout exists: outline-only dragging and
                ' horizontal dock area layout.
                With UltraDockManager1
                    .DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
                    .ShowCloseButton = True
                    .ShowDisabledButtons = True
                    .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.OutlinePaneOnly
                    .LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.Horizontal
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try

    End Sub
#End Region

#Region "UltraGrid2"
    Private Sub DataLoadOutlook()
        Try

            ' Events and drawing are suspended while the table is rebuilt, so the grid does not
            ' react row by row; the Finally block undoes this in reverse order.
            UltraGrid2.EventManager.AllEventsEnabled = False
            UltraGrid2.BeginUpdate()
            UltraGrid2.SuspendRowSynchronization()

            ' Clear followed by AcceptChanges leaves the table empty with no pending deletions.
            _dtOutlook.Clear()
            _dtOutlook.AcceptChanges()
            ' Toggling AutoIncrement with these seeds makes new rows number from 0 again. The
            ' Rows.Find calls below look rows up by keys 0, 1 and 2, matching the IDs the first
            ' three added rows receive.
            With _dtOutlook.Columns("ID")
                .AutoIncrement = False
                .AutoIncrementSeed = -1
                .AutoIncrementStep = -1
                .AutoIncrement = True
                .AutoIncrementSeed = 0
                .AutoIncrementStep = 1
            End With

            Dim drOutlook As DataRow = Nothing
            Dim intMatchCount As Integer = 0
            Dim strRdoFilter As String = String.Empty

            ' Without rows in _dtD the table stays empty and only the Finally block runs.
            If (Not _dtD Is Nothing) AndAlso (_dtD.Rows.Count > 0) Then

                ' The body runs once because of the Exit For at its end, and every value is read
                ' from the first row of _dtD.
                For Each dr As DataRow In _dtD.Rows
                    _strFilename = _dtD.Rows(0).Item("Filename")
                    ' Addresses are only read when the setting names a column that exists in _dtD.
                    ' Otherwise the list is empty and none of the SMTPAddress assignments below
                    ' run.
                    If clsGlobal.Settings.SmtpEmailToCamFld.Length > 0 AndAlso _dtD.Columns.Contains(clsGlobal.Settings.SmtpEmailToCamFld) Then
                        _strEmail = NZ(_dtD.Rows(0).Item(clsGlobal.Settings.SmtpEmailToCamFld), "")
                        _lstEmail = clsGlobal.StringToList(_strEmail)
                    Else
                        _lstEmail = New List(Of String)
                    End If
                    _strAdresstext = _dtD.Rows(0).Item("Adresstext").ToString
                    _strElecTranslMode = _dtD.Rows(0).Item("ElecTranslMode").ToString
                    _strElecFamily = _dtD.Rows(0).Item("ElecFamily").ToString
                    ' Adresstext
                    drOutlook = _dtOutlook.Rows.Find(0)
                    ' Key 0 holds the address text with default Status 1 and the caption of _dtD's
                    ' column; an existing row only has its error text cleared.
                    If drOutlook Is Nothing Then
                        drOutlook = _dtOutlook.NewRow()
                        drOutlook.Item("Status") = 1
                        drOutlook.Item("Caption") = _dtD.Columns("Adresstext").Caption
                        _dtOutlook.Rows.Add(drOutlook)
                    Else
                        drOutlook.RowError = Nothing
                    End If
                    drOutlook.Item("Value") = _strAdresstext
                    drOutlook.Item("Org_Value") = drOutlook.Item("Value")
                    ' List element 1 goes to the address text row, element 2 to ElecTranslMode and
                    ' element 3 to ElecFamily; element 0 is not used. Example: a list [a, b, c, d]
                    ' gives the three rows b, c and d.
                    If _lstEmail.Count >= 2 Then
                        drOutlook.Item("SMTPAddress") = _lstEmail(1)
                        drOutlook.Item("Org_SMTPAddress") = drOutlook.Item("SMTPAddress")
                    End If
                    ' ElecTranslMode
                    drOutlook = _dtOutlook.Rows.Find(1)
                    ' Key 1 holds ElecTranslMode with default Status 2; key 2 below holds
                    ' ElecFamily with default Status 0.
                    If drOutlook Is Nothing Then
                        drOutlook = _dtOutlook.NewRow()
                        drOutlook.Item("Status") = 2
                        drOutlook.Item("Caption") = _dtD.Columns("ElecTranslMode").Caption
                        _dtOutlook.Rows.Add(drOutlook)
                    Else
                        drOutlook.RowError = Nothing
                    End If
                    drOutlook.Item("Value") = _strElecTranslMode
                    drOutlook.Item("Org_Value") = drOutlook.Item("Value")
                    If _lstEmail.Count >= 3 Then
                        drOutlook.Item("SMTPAddress") = _lstEmail(2)
                        drOutlook.Item("Org_SMTPAddress") = drOutlook.Item("SMTPAddress")
                    End If
                    ' ElecFamily
                    drOutlook = _dtOutlook.Rows.Find(2)
                    If drOutlook Is Nothing Then
                        drOutlook = _dtOutlook.NewRow()
                        drOutlook.Item("Status") = 0
                        drOutlook.Item("Caption") = _dtD.Columns("ElecFamily").Caption
                        _dtOutlook.Rows.Add(drOutlook)
                    Else
                        drOutlook.RowError = Nothing
                    End If
                    drOutlook.Item("Value") = _strElecFamily
                    drOutlook.Item("Org_Value") = drOutlook.Item("Value")
                    If _lstEmail.Count >= 4 Then
                        drOutlook.Item("SMTPAddress") = _lstEmail(3)
                        drOutlook.Item("Org_SMTPAddress") = drOutlook.Item("SMTPAddress")
                    End If
                    ' Wenn in Memo05 Adresstext, ElecTranslMode, ElecFamily vorhanden, mit Werten belegen
                    Dim strMemo05 As String = _dtD.Rows(0).Item("Memo05").ToString

                    ' A non-empty Memo05 is parsed into a dataset, and its T_Outlook rows override
                    ' Status and SMTPAddress by position.
                    If strMemo05.Length > 0 Then
                        Dim ds As clsDsDataLake = DsDataLakeFromMemo05(strMemo05)
                        If Not DsIsEmpty(ds) AndAlso ds.Tables.Contains("T_Outlook") Then
                            Dim dt As DataTable = ds.Tables("T_Outlook")
                            Dim drD As DataRow = Nothing

                            ' Row ii of T_Outlook maps to key ii. Rows past index 2 are created
                            ' without a caption, and Value is never taken from Memo05.
                            For ii As Integer = 0 To dt.Rows.Count - 1
                                drD = dt.Rows(ii)
                                drOutlook = _dtOutlook.Rows.Find(ii)
                                If drOutlook Is Nothing Then
                                    drOutlook = _dtOutlook.NewRow()
                                    If ii = 0 Then
                                        drOutlook.Item("Caption") = _dtD.Columns("Adresstext").Caption
                                    ElseIf ii = 1 Then
                                        drOutlook.Item("Caption") = _dtD.Columns("ElecTranslMode").Caption
                                    ElseIf ii = 2 Then
                                        drOutlook.Item("Caption") = _dtD.Columns("ElecFamily").Caption
                                    End If
                                    _dtOutlook.Rows.Add(drOutlook)
                                Else
                                    drOutlook.RowError = Nothing
                                End If
                                drOutlook.Item("Status") = drD.Item("Status")
                                drOutlook.Item("SMTPAddress") = drD.Item("SMTPAddress")
                                drOutlook.Item("Org_SMTPAddress") = drOutlook.Item("SMTPAddress")
                            Next
                        End If
                    End If
                    ' Accepting here makes the loaded values the row originals before the address
                    ' lookup runs.
                    _dtOutlook.AcceptChanges()

                    ' For each row, the address-list lookup's match count and the filter text left
                    ' in strRdoFilter are stored in the Org_Rdo columns.
                    For ii As Integer = 0 To _dtOutlook.Rows.Count - 1
                        drOutlook = _dtOutlook.Rows(ii)
                        intMatchCount = clsGlobal.GetDataFromAddressList(drOutlook, ii, strRdoFilter)
                        drOutlook.Item("Org_Rdo_Filter") = strRdoFilter
                        drOutlook.Item("Org_Rdo_Count") = intMatchCount
                    Next
                    Exit For
                Next

            End If

        Catch ex As Exception
            ' Any error is shown modally; the Finally block still restores the grid.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
        Finally
            ' Accepting changes and calling ErrDtOutlookDrs happen even after an error, before the
            ' grid is resumed and redrawn.
            _dtOutlook.AcceptChanges()
            clsGlobal.ErrDtOutlookDrs(_dtOutlook)
            UltraGrid2.ResumeRowSynchronization()
            UltraGrid2.EndUpdate()
            UltraGrid2.EventManager.AllEventsEnabled = True
            UltraGrid2.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' The built-in data error tooltip is cancelled, so only the custom tooltip from
    ''' MouseEnterElement appears.
    ''' </summary>
    Private Sub UltraGrid2_BeforeDisplayDataErrorTooltip(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeDisplayDataErrorTooltipEventArgs) Handles UltraGrid2.BeforeDisplayDataErrorTooltip
        Try
            e.Cancel = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On hovering a data error icon, the grid row is resolved to its DataRow and its RowError is
    ''' shown. Text with a line break is split once: the first line becomes the title and the rest
    ''' the body, e.g. "Not found" + CRLF + "No entry" gives title "Not found" and text "No entry".
    ''' </summary>
    Private Sub UltraGrid2_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles UltraGrid2.MouseEnterElement
        Try
            If TypeOf e.Element Is DataErrorIconUIElement Then
                Dim dr As DataRow = CType(DirectCast(e.Element.GetContext(GetType(UltraGridRow)), UltraGridRow).ListObject, DataRowView).Row
                If dr.HasErrors Then
                    If dr.RowError.IndexOf(vbCrLf) = -1 Then
                        _Utti.ToolTipTitle = String.Empty
                        _Utti.ToolTipText = dr.RowError
                    Else
                        Dim spString() As String
                        spString = dr.RowError.Split(New String() {Environment.NewLine}, 2, StringSplitOptions.None)
                        _Utti.ToolTipTitle = spString(0)
                        _Utti.ToolTipText = spString(1)
                    End If
                    UltraToolTipManager1.ShowToolTip(UltraGrid1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides the tooltip when the pointer leaves a data error icon.
    ''' </summary>
    Private Sub UltraGrid2_MouseLeaveElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles UltraGrid2.MouseLeaveElement
        Try
            If TypeOf e.Element Is DataErrorIconUIElement Then
                UltraToolTipManager1.HideToolTip()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens the address-list dialog for a row and copies the chosen entry's contact fields into
    ''' that row.
    ''' </summary>
    Private Sub UltraGrid2_ClickCellButton(ByVal sender As Object, ByVal e As CellEventArgs) Handles UltraGrid2.ClickCellButton
        Try
            Dim ug As UltraGrid = DirectCast(sender, UltraGrid)
            ' Leaving edit mode and UpdateData push any pending cell edit into the DataRow before
            ' its values are read.
            ug.PerformAction(UltraGridAction.ExitEditMode)
            ug.UpdateData()

            Dim drO As DataRow = Nothing
            Dim drA As DataRow = Nothing

            Dim strColumnKey As String = e.Cell.Column.Key
            Dim intRow As Integer = e.Cell.Row.ListIndex
            ' An add-row is committed first, so its ListObject is backed by a real DataRow.
            If e.Cell.Row.IsAddRow Then e.Cell.Row.Update()
            Dim strFilterStr As String = ""

            drO = CType(e.Cell.Row.ListObject, DataRowView).Row
            ' The SMTPAddress button searches by the row's current address; any other button uses
            ' a filter built from the whole row.
            If strColumnKey = "SMTPAddress" Then
                strFilterStr = NZ(drO.Item("SMTPAddress"), "")
            Else
                strFilterStr = clsGlobal.GetFilterStrFromDataRow(drO)
            End If

            Dim dlgR As New dlgRdo(clsGlobal.Settings.OALType)
            dlgR.TextBox1.Text = strFilterStr


            If dlgR.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Only an active data row counts as a choice. Cancelling or selecting nothing
                ' leaves drA as Nothing and the row unchanged.
                If dlgR.UltraGrid1.ActiveRow IsNot Nothing AndAlso dlgR.UltraGrid1.ActiveRow.IsDataRow Then
                    drA = (CType(dlgR.UltraGrid1.ActiveRow.ListObject, DataRowView).Row)
                End If
            End If

            If drA IsNot Nothing Then
                ' The contact fields are copied and Value is recomputed from the row and its list
                ' index. Org_Rdo_Count becomes 1 for the single chosen match, and AcceptChanges
                ' records the result as original values.
                drO.Item("Department") = drA.Item("Department")
                drO.Item("Firstname") = drA.Item("Firstname")
                drO.Item("Lastname") = drA.Item("Lastname")
                drO.Item("BusinessTelephoneNumber") = drA.Item("BusinessTelephoneNumber")
                drO.Item("MobileTelephoneNumber") = drA.Item("MobileTelephoneNumber")
                drO.Item("SMTPAddress") = drA.Item("SMTPAddress")
                drO.Item("Value") = clsGlobal.GetDtOutlookDrValue(drO, intRow)
                drO.Item("Org_Rdo_Count") = 1
                drO.AcceptChanges()
                _dtOutlook.AcceptChanges()
            End If
            dlgR.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
        End Try
    End Sub
#End Region

End Class
