' Shows three fixed contact rows (Besteller, Techn.Ansp., Abliefern an), built from the first row
' of the "ncdata" table in an XML file, and lets the user fill them from an address list. From
' there the user can either open a new Outlook mail addressed to them or save changed values.
' Shown creates _dtOutlook and configures the grid, then DataLoadOutlook fills the rows. Cell
' buttons, copy buttons and row deletion edit those rows in place. OK builds the mail, while Save
' calls UpdateNcData, which writes to the XML file when Add is set and otherwise runs an UPDATE on
' NCDATA. Rows 0, 1 and 2 map to the fields Adresstext, ElecTranslMode and ElecFamily, and to
' entries 1, 2 and 3 of the stored e-mail list, so that row order must be kept.
Option Explicit On

Imports System.Collections.Generic
Imports System.Reflection
Imports System.Reflection.Assembly
Imports System.Runtime.InteropServices
Imports System.Text
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolTip

''' <summary>
''' All handlers below read or write _dtOutlook, which is only created in the Shown handler, so they
''' assume the form has already been shown.
''' </summary>
Public Class dlgOutlook 'visibilty friend macht das Control für Codeübernahme sichtbar und ist somit per ContainerDialog access möglich
    ''' <summary>
    ''' Already has its placeholders replaced by the constructor. LoadDataFromXml reads this file,
    ''' and UpdateNcData in Add mode reads it and writes it back.
    ''' </summary>
    Private ReadOnly _xmlFile As String

    ''' <summary>
    ''' The grid's data source. Row positions 0 to 2 are fixed meanings, and any row at position 3
    ''' or above comes from the grid's add-row.
    ''' </summary>
    Private _dtOutlook As DataTable = Nothing
    ''' <summary>
    ''' Lookup table for the Status drop-down. OK_Button_Click treats Status 1 as To recipients and
    ''' Status 2 as CC recipients.
    ''' </summary>
    Private _dtOutlookStatus As DataTable = Nothing

    ''' <summary>
    ''' Filename of the loaded ncdata row, used as the WHERE key of the UPDATE. While it stays
    ''' empty, UpdateNcData writes nothing.
    ''' </summary>
    Private _strFilename As String = ""
    ''' <summary>
    ''' Entries parsed from the configured e-mail field. Index 1, 2 and 3 hold the addresses of rows
    ''' 0, 1 and 2, and index 0 is only touched when UpdateNcData adds a blank entry to an empty
    ''' list.
    ''' </summary>
    Private _lstEmail As List(Of String)
    ''' <summary>
    ''' Unchanged e-mail field text as loaded. UpdateNcData compares the rebuilt list string against
    ''' it to decide whether that field is written.
    ''' </summary>
    Private _strEmail As String = ""
    ''' <summary>
    ''' Snapshots of the three loaded field values. UpdateNcData puts a field into the write set
    ''' only when the grid value differs from its snapshot.
    ''' </summary>
    Private _strAdresstext As String = ""
    Private _strElecTranslMode As String = ""
    Private _strElecFamily As String = ""
    ''' <summary>
    ''' When True, UpdateNcData saves into an NcDataUpdate table inside the XML file instead of
    ''' updating the database.
    ''' </summary>
    Public Property Add As Boolean = False
    
    ''' <summary>
    ''' Created in Shown and bound to _dtOutlookStatus. It becomes the value list of the Status
    ''' column, so the cell shows StatusDesc while storing Status.
    ''' </summary>
    Private _UddOutlookStatus As UltraDropDown = Nothing
    ''' <summary>
    ''' One tooltip object registered on the grid in Load. MouseEnterElement rewrites its title and
    ''' text before each manual ShowToolTip.
    ''' </summary>
    Private _Utti As UltraToolTipInfo = Nothing
    
#Region "Constructor/Distructor"
    ''' <summary>
    ''' The path is resolved once here, so every later read and write of the XML uses the same
    ''' concrete file.
    ''' </summary>
    Public Sub New(ByVal xmlFile As String)

        ' Dieser Aufruf ist erforderlich für den Designer.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = EvteVik.EvteVik.PathReplacePlaceholder(xmlFile)
    End Sub
#End Region
    
#Region "Buttons (OK Button, Cancel Button)"
    
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            With UltraGrid1
                ' Commits a cell still in edit mode into the DataTable. Without this, the last
                ' typed value would be missing from the Select calls below.
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
            _dtOutlook.AcceptChanges()

            Dim drs() As DataRow
            Dim drsTechn() As DataRow
        
            ' Rows with Status 1 become To recipients and rows with Status 2 become CC recipients.
            ' Rows with an empty address or any other Status are left out.
            drs = _dtOutlook.Select("Status = 1 AND SMTPAddress <> ''")
            drsTechn = _dtOutlook.Select("Status = 2 AND SMTPAddress <> ''")
        
            ' Without at least one Status 1 address, the handler returns before building a mail
            ' and the dialog stays open, even if CC addresses exist.
            If drs.Length = 0 Then
                Exit Sub
            End If
            
            Try
                ' Starts Outlook only when no process of that name is running. DoEvents lets
                ' pending messages run before the COM object is requested.
                If Process.GetProcessesByName("outlook").Count <= 0 Then
                    Process.Start("outlook")
                    Application.DoEvents()
                End If

                ' Late-bound COM automation. CreateItem(0) asks Outlook for a mail item, and the
                ' With block works on that new item.
                Dim oMailApp = CreateObject("Outlook.Application")
                With oMailApp.CreateItem(0)
                
                    Dim hsa As New HashSet(Of String)
                    Dim s As String = Nothing
                    'Bestellermail
                    For Each dr As DataRow In drs
                        s = CStr(MelneNor.Common.NZ(dr("SMTPAddress"), ""))
                        If hsa.Contains(s.ToLower) Then 'mail nur einmal hinzufügen
                        Else
                            hsa.Add(s.ToLower)
                            ' Recipient type 1 is To in the Outlook object model.
                            .Recipients.Add(s).type = 1
                        End If
                    Next
                    'Techn Ansp And Universal Assembly Techn Line Mail
                    For Each dr As DataRow In drsTechn
                        s = CStr(MelneNor.Common.NZ(dr("SMTPAddress"), ""))
                        If hsa.Contains(s.ToLower) Then
                        Else
                            hsa.Add(s.ToLower)
                            ' Recipient type 2 is CC in the Outlook object model.
                            .Recipients.Add(s).type = 2
                        End If
                    Next
                
                    .Subject = ""
                    .Body = ""
                    ' Opens the mail for the user with empty subject and body. Nothing is sent by
                    ' this code.
                    .Display()
                End With
            Catch ex As Exception
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
                ' The rethrow passes any Outlook failure to the outer handler, which shows it and
                ' leaves the dialog open, because the close below is skipped.
                Throw
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
            End Try
            ' Reached only after the mail window was displayed.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the window size every time the form closes. The grid layout is saved only when layout
    ''' saving is on and layout removal is not flagged.
    ''' </summary>
    Private Sub dlgOutlook_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            If (Not clsGlobal.bolLayoutRemove) Then
                If (clsGlobal.LayoutSave) Then
                    Dim ls As String = String.Empty
                    ' Must match the path built in dlgOutlook_Shown, or the saved layout would
                    ' never be loaded again.
                    ls = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{EvteVik.EvteVik.AsmName()}_{Me.Name}_{UltraGrid1.Name}.xml")
                    clsGlobal.UltraGridLayoutSave(UltraGrid1, ls)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgOutlook_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Outlook"
            ' Buttons show only images, so their Text is cleared.
            Me.Icon = clsGlobal.Rm.GetIcon("Image_Outlook")

            Me.OK_Button.Text = ""
            Me.Cancel_Button.Text = ""
            Me.OK_Button.Image = clsGlobal.Rm.GetImage("Button_Outlook", clsGlobal.Size16)
            Me.Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            Me.btn_Settings.Text = ""
            Me.btn_Settings.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)

            Me.btn_Save.Text = ""
            Me.btn_Save.Image = clsGlobal.Rm.GetImage("Button_Save", clsGlobal.Size16)

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)

            ' Zero delays make the tooltip appear at once and stay shown. MouseEnterElement and
            ' MouseLeaveElement control it by hand.
            _Utti = New UltraToolTipInfo()

            With UltraToolTipManager1
                .DisplayStyle = ToolTipDisplayStyle.Standard
                .InitialDelay = 0
                .AutoPopDelay = 0
                .Appearance.FontData.SizeInPoints = 12.0F
                .Appearance.FontData.Name = "Consolas"
                ' Binds _Utti to the grid, so filling _Utti and calling ShowToolTip(UltraGrid1)
                ' displays the data-error text.
                .SetUltraToolTip(UltraGrid1, _Utti)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
    
    Private Sub dlgOutlook_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' The tables are created here rather than in Load. Any failure below is reported in a
            ' message box, and the form stays open with whatever was set up so far.
            _dtOutlook = clsGlobal.GetDataTableOutlook()
            _dtOutlookStatus = clsGlobal.GetDataTableOutlookStatus()

            Dim ls As String = String.Empty
            ls = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{EvteVik.EvteVik.AsmName()}_{Me.Name}_{UltraGrid1.Name}.xml")
            ' The column settings that follow run after the stored layout is loaded, so they
            ' override it for the properties they set.
            clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dtOutlook, ls)
            
            'allgemein Grid initialisieren:
            With UltraGrid1
                ' The fixed add-row lets users add rows beyond the three standard ones.
                ' BeforeRowsDeleted really deletes only those extra rows.
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.False
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select

                .DisplayLayout.Override.DataErrorRowSelectorAppearance.ResetBackColor()
                ' Clears the default error colouring. InitializeRow colours the row selector
                ' itself, based on the error code.
                .DisplayLayout.Override.DataErrorCellAppearance.ResetForeColor()
                'ID
                Dim col As UltraGridColumn = .DisplayLayout.Bands(0).Columns("ID")
                col.CellActivation = Activation.ActivateOnly
                col.Hidden = True
                'Status
                _UddOutlookStatus = New UltraDropDown()
                With _UddOutlookStatus
                    .DataSource = _dtOutlookStatus
                    .ValueMember = "Status"
                    .DisplayMember = "StatusDesc"
                    .DisplayLayout.Bands(0).ColHeadersVisible = False
                    .DisplayLayout.Bands(0).Columns("Status").Hidden = True
                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                    ' Limits the open drop-down list to three visible entries.
                    .MaxDropDownItems = 3
                End With
                col = .DisplayLayout.Bands(0).Columns("Status")
                col.ValueList = _UddOutlookStatus
                col.Style = ColumnStyle.DropDownList
                'Caption
                col = .DisplayLayout.Bands(0).Columns("Caption")
                col.CellActivation = Activation.ActivateOnly
                'Value
                col = .DisplayLayout.Bands(0).Columns("Value")
                col.CellActivation = Activation.AllowEdit
                ' The edit button raises ClickCellButton, which opens the address-list search for
                ' this row.
                col.Style = ColumnStyle.EditButton
                'Department
                col = .DisplayLayout.Bands(0).Columns("Department")
                col.CellActivation = Activation.ActivateOnly
                'Firstname
                col = .DisplayLayout.Bands(0).Columns("Firstname")
                col.CellActivation = Activation.ActivateOnly
                'Lastname
                col = .DisplayLayout.Bands(0).Columns("Lastname")
                col.CellActivation = Activation.ActivateOnly
                'BusinessTelephoneNumber
                col = .DisplayLayout.Bands(0).Columns("BusinessTelephoneNumber")
                col.CellActivation = Activation.ActivateOnly
                'MobileTelephoneNumber
                col = .DisplayLayout.Bands(0).Columns("MobileTelephoneNumber")
                col.CellActivation = Activation.ActivateOnly
                'SMTPAddress
                col = .DisplayLayout.Bands(0).Columns("SMTPAddress")
                col.CellActivation = Activation.ActivateOnly
                ' The cell text cannot be edited, but its edit button still routes to
                ' ClickCellButton, which then searches by address alone.
                col.Style = ColumnStyle.EditButton

                'Org_ cols
                col = .DisplayLayout.Bands(0).Columns("Org_Value")
                col.CellActivation = Activation.ActivateOnly
                col.Hidden = True
                col.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                col = .DisplayLayout.Bands(0).Columns("Org_SMTPAddress")
                col.CellActivation = Activation.ActivateOnly
                col.Hidden = True
                col.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                col = .DisplayLayout.Bands(0).Columns("Org_Rdo_Filter")
                col.CellActivation = Activation.ActivateOnly
                col.Hidden = True
                col.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                col = .DisplayLayout.Bands(0).Columns("Org_Rdo_Count")
                col.CellActivation = Activation.ActivateOnly
                col.Hidden = True
                col.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
            End With
            ' Filling is done last, so InitializeRow fires on a grid whose columns are already
            ' configured.
            DataLoadOutlook()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file on each call. If no "ncdata" table exists, the indexer returns Nothing
    ''' and the caller fails on its first use.
    ''' </summary>
    Private Function LoadDataFromXml() As DataTable
        Dim ds As New DataSet
        ds.ReadXml(_xmlFile)
        ds.AcceptChanges()

        Return ds.Tables("ncdata")
    End Function
    
    ''' <summary>
    ''' Rebuilds _dtOutlook from the XML file. Settings calls it again after a change, and that
    ''' discards unsaved grid edits because the table is cleared first.
    ''' </summary>
    Private Sub DataLoadOutlook()
        Dim dr As DataRow = Nothing
        Dim RdoCount As Integer = 0
        Dim RdoFilter As String = String.Empty

        Try
            ' Grid events and painting are paused while rows are replaced. The Finally block turns
            ' them back on in reverse order, even after an error.
            UltraGrid1.EventManager.AllEventsEnabled = False
            UltraGrid1.BeginUpdate()
            UltraGrid1.SuspendRowSynchronization()

            _dtOutlook.Clear()

            dr = Nothing

            Dim dt As DataTable = LoadDataFromXml()
            ' Runs before the captions are read, so each row's Caption is the localized column
            ' caption.
            clsGlobal.NcDataLocalize(dt)

            If dt.Rows.Count > 0 Then
                ' Only the first XML row is used. Every read indexes Rows(0), and Exit For ends
                ' the loop after one pass.
                For Each dr2 As DataRow In dt.Rows
                    _strFilename = CStr(dt.Rows(0)("Filename"))
                    ' If no e-mail field is configured, or the table lacks it, the list stays
                    ' empty and no addresses are filled in.
                    If clsGlobal.Settings.SmtpEmailToCamFld.Length > 0 AndAlso dt.Columns.Contains(clsGlobal.Settings.SmtpEmailToCamFld) Then
                        _strEmail = CStr(MelneNor.Common.NZ(dt.Rows(0)(clsGlobal.Settings.SmtpEmailToCamFld), ""))
                        _lstEmail = clsGlobal.StringToList(_strEmail)
                    Else
                        _lstEmail = New List(Of String)
                    End If
                    _strAdresstext = CStr(dt.Rows(0)("Adresstext"))
                    _strElecTranslMode = CStr(dt.Rows(0)("ElecTranslMode"))
                    _strElecFamily = CStr(dt.Rows(0)("ElecFamily"))

                    'Besteller:
                    dr = _dtOutlook.NewRow
                    dr("Status") = 1
                    dr("Caption") = dt.Columns("Adresstext").Caption
                    dr("Value") = _strAdresstext
                    dr("Org_Value") = dr("Value")
                    ' Row 0 takes list entry 1, row 1 takes entry 2 and row 2 takes entry 3.
                    ' Example: a list of three entries fills rows 0 and 1, while row 2 gets no
                    ' SMTPAddress.
                    If _lstEmail.Count >= 2 Then
                        dr("SMTPAddress") = _lstEmail(1)
                        dr("Org_SMTPAddress") = dr("SMTPAddress")
                    End If
                    ' Position 0, 1 or 2 is passed along with the row. The result is stored as
                    ' Org_Rdo_Count, and the filter text afterwards as Org_Rdo_Filter, for the
                    ' error check.
                    RdoCount = clsGlobal.GetDataFromAddressList(dr, 0, RdoFilter)
                    dr("Org_Rdo_Filter") = RdoFilter
                    dr("Org_Rdo_Count") = RdoCount
                    _dtOutlook.Rows.Add(dr)

                    'Techn.Ansp.
                    dr = _dtOutlook.NewRow
                    dr("Status") = 2
                    dr("Caption") = dt.Columns("ElecTranslMode").Caption
                    dr("Value") = _strElecTranslMode
                    dr("Org_Value") = dr("Value")
                    If _lstEmail.Count >= 3 Then
                        dr("SMTPAddress") = _lstEmail(2)
                        dr("Org_SMTPAddress") = dr("SMTPAddress")
                    End If
                    RdoCount = clsGlobal.GetDataFromAddressList(dr, 1, RdoFilter)
                    dr("Org_Rdo_Filter") = RdoFilter
                    dr("Org_Rdo_Count") = RdoCount
                    _dtOutlook.Rows.Add(dr)

                    'Abliefern an:
                    dr = _dtOutlook.NewRow
                    dr("Status") = 2
                    dr("Caption") = dt.Columns("ElecFamily").Caption
                    dr("Value") = _strElecFamily
                    dr("Org_Value") = dr("Value")
                    If _lstEmail.Count >= 4 Then
                        dr("SMTPAddress") = _lstEmail(3)
                        dr("Org_SMTPAddress") = dr("SMTPAddress")
                    End If
                    RdoCount = clsGlobal.GetDataFromAddressList(dr, 2, RdoFilter)
                    dr("Org_Rdo_Filter") = RdoFilter
                    dr("Org_Rdo_Count") = RdoCount
                    _dtOutlook.Rows.Add(dr)
                    Exit For
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Finally
            ' Marks all rows as unchanged, then ErrDtOutlookDrs sets row errors, before the grid
            ' is resumed and repainted.
            _dtOutlook.AcceptChanges()
            clsGlobal.ErrDtOutlookDrs(_dtOutlook)

            UltraGrid1.ResumeRowSynchronization()
            UltraGrid1.EndUpdate()
            UltraGrid1.EventManager.AllEventsEnabled = True
            UltraGrid1.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Only a click on a row selector commits pending edits, so row selection and deletion work on
    ''' current values.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim pt As Point = New Point(e.X, e.Y)

            Dim el As UIElement
            el = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(pt)
            If (Not TypeOf el Is RowSelectorUIElement) Then
                Exit Sub
            End If

            With UltraGrid1
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As CellEventArgs) Handles UltraGrid1.ClickCellButton
        Try
            Dim ug As UltraGrid = DirectCast(sender, UltraGrid)
            With ug
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With

            Dim drSource As DataRow = Nothing
            Dim drDestination As DataRow = Nothing

            Dim key As String = e.Cell.Column.Key
            ' The row's position is taken here and later passed to GetDtOutlookDrValue, so the
            ' derived Value depends on which of the fixed rows this is.
            Dim Index As Integer = e.Cell.Row.ListIndex
            
            ' A new add-row is committed first, so its ListObject is backed by a row in _dtOutlook
            ' before fields are written into it.
            If e.Cell.Row.IsAddRow = True Then
                e.Cell.Row.Update()
            End If

            Dim filter As String = ""
            drSource = CType(e.Cell.Row.ListObject, DataRowView).Row
            ' The SMTPAddress button searches by the current address only. The Value button builds
            ' the filter from the whole row with GetFilterStrFromDataRow.
            If key = "SMTPAddress" Then 'hier filtert man nur auf die Mailaddress:
                filter = CStr(MelneNor.Common.NZ(drSource("SMTPAddress"), ""))
            Else
                filter = clsGlobal.GetFilterStrFromDataRow(drSource)
            End If

            Dim d As New dlgRdo(clsGlobal.Settings.OALType)
            d.TextBox1.Text = filter
            ' A result is taken only when the search dialog returns OK with an active data row.
            ' Cancel or no selection leaves the row unchanged.
            If d.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If Not d.UltraGrid1.ActiveRow Is Nothing Then
                    If d.UltraGrid1.ActiveRow.IsDataRow Then
                        drDestination = CType(d.UltraGrid1.ActiveRow.ListObject, DataRowView).Row
                    End If
                End If
            End If

            ' Copies the six contact fields from the chosen entry, then derives Value from them.
            ' Org_Rdo_Count is set to 1, which counts as a single match.
            If Not (drDestination Is Nothing) Then
                drSource("Department") = drDestination("Department")
                drSource("Firstname") = drDestination("Firstname")
                drSource("Lastname") = drDestination("Lastname")
                drSource("BusinessTelephoneNumber") = drDestination("BusinessTelephoneNumber")
                drSource("MobileTelephoneNumber") = drDestination("MobileTelephoneNumber")
                drSource("SMTPAddress") = drDestination("SMTPAddress")
                'Value:
                drSource("Value") = clsGlobal.GetDtOutlookDrValue(drSource, Index)
                drSource("Org_Rdo_Count") = 1
                
                drSource.AcceptChanges() 'setzt die Rowerror zurück
                _dtOutlook.AcceptChanges()
            End If
            ' Disposed only on the normal path. An exception before this line leaves disposal to
            ' the framework.
            d.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
#End Region

#Region "Button Settings Click"

    Private Sub btn_Settings_Click(sender As Object, e As EventArgs) Handles btn_Settings.Click
        Try
            ' A wrong password returns silently, without any message.
            Dim pw As String = clsGlobal.MyInputBoxPassword()
            If pw <> clsGlobal.AdminPassword() Then
                Exit Sub
            End If

            Dim d As New dlgSettings
            If d.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                'Load Settings
                clsGlobal.Settings.LoadSettings()
                DataLoadOutlook()
            End If
            d.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
#End Region

#Region "Button Save Click"
    
    ''' <summary>
    ''' Writes back only the fields whose grid values differ from the snapshots taken when loading.
    ''' Callers must commit grid edits into _dtOutlook first, as btn_Save_Click does.
    ''' </summary>
    Private Sub UpdateNcData()
        Try
            If _strFilename.Length = 0 Then
                Exit Sub
            End If

            'Bestellermail:
            'Techn.Anspmail
            'Abliefern an

            Dim strEmail As String = ""
            Dim strAdresstext As String = ""
            Dim strElecTranslMode As String = ""
            Dim strElecFamily As String = ""
            Dim strMail As String = ""

            Dim Count As Integer = _dtOutlook.Rows.Count
            ' An empty list gets a blank entry 0, so the Add calls below put row addresses at
            ' entries 1, 2 and 3. Example: [] becomes ["", mail0, mail1, mail2].
            If _lstEmail.Count < 1 Then
                _lstEmail.Add("")
            End If
            ' Each block either appends or overwrites its list entry. Entries are filled in order,
            ' so a list of 2 grows to 4 without any gaps.
            If Count >= 1 Then
                strAdresstext = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(0)("Value"), ""))
                strMail = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(0)("SMTPAddress"), ""))
                If _lstEmail.Count < 2 Then
                    _lstEmail.Add(strMail)
                Else
                    _lstEmail(1) = strMail
                End If
            End If
            If Count >= 2 Then
                strElecTranslMode = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(1)("Value"), ""))
                strMail = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(1)("SMTPAddress"), ""))
                If _lstEmail.Count < 3 Then
                    _lstEmail.Add(strMail)
                Else
                    _lstEmail(2) = strMail
                End If
            End If
            If Count >= 3 Then
                strElecFamily = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(2)("Value"), ""))
                strMail = CStr(MelneNor.Common.NZ(_dtOutlook.Rows(2)("SMTPAddress"), ""))
                If _lstEmail.Count < 4 Then
                    _lstEmail.Add(strMail)
                Else
                    _lstEmail(3) = strMail
                End If
            End If
            ' _lstEmail is changed in place, so this result is compared against the loaded
            ' _strEmail text, not against the list.
            strEmail = clsGlobal.StringFromList(_lstEmail)

            Dim lstFldUpdate As New List(Of String)
            Dim lstFld As New List(Of String)
            Dim sb As New StringBuilder

            'Adresstext
            If strAdresstext <> _strAdresstext Then
                lstFldUpdate.Add(String.Format("{0}=@{0}", "Adresstext"))
                lstFld.Add("Adresstext")
                sb.AppendLine("Besteller:")
                sb.AppendLine(strAdresstext)
                sb.AppendLine(_strAdresstext)
            End If
            'ElecTranslMode
            If strElecTranslMode <> _strElecTranslMode Then
                lstFldUpdate.Add(String.Format("{0}=@{0}", "ElecTranslMode"))
                lstFld.Add("ElecTranslMode")
                sb.AppendLine("Techn.Ansp.:")
                sb.AppendLine(strElecTranslMode)
                sb.AppendLine(_strElecTranslMode)
            End If
            'ElecFamily
            If strElecFamily <> _strElecFamily Then
                lstFldUpdate.Add(String.Format("{0}=@{0}", "ElecFamily"))
                lstFld.Add("ElecFamily")
                sb.AppendLine("Abliefern an:")
                sb.AppendLine(strElecFamily)
                sb.AppendLine(_strElecFamily)
            End If
            'SmtpEmailToCamFld
            If strEmail <> _strEmail And clsGlobal.Settings.SmtpEmailToCamFld.Length > 0 Then
                lstFldUpdate.Add(String.Format("{0}=@{0}", clsGlobal.Settings.SmtpEmailToCamFld))
                lstFld.Add(clsGlobal.Settings.SmtpEmailToCamFld)
                sb.AppendLine("Email:")
                sb.AppendLine(strEmail)
                sb.AppendLine(_strEmail)
            End If

            ' With nothing changed, neither the XML file nor the database is touched.
            If lstFldUpdate.Count = 0 Then
                Exit Sub
            End If

            ' XML mode rewrites the whole file and ends with Exit Sub, so the database is never
            ' touched when Add is set.
            If _Add Then 'save to xml
                Dim ds As New DataSet
                ds.ReadXml(_xmlFile)
                ds.AcceptChanges()

                ' Columns are created from the fields changed in this save when the table is new,
                ' and missing ones are added to an existing table.
                If Not ds.Tables.Contains("NcDataUpdate") Then
                    Dim dtNew As DataTable = ds.Tables.Add("NcDataUpdate")
                    For Each s As String In lstFld
                        dtNew.Columns.Add(s)
                    Next
                    dtNew = Nothing
                End If

                Dim dt As DataTable = ds.Tables("NcDataUpdate")
                For Each s As String In lstFld
                    If Not dt.Columns.Contains(s) Then dt.Columns.Add(s)
                Next
                dt.Rows.Clear() 'immer nur eine Row

                dt.Rows.Add()
                dt.AcceptChanges()
            
                For Each dr As DataRow In dt.Rows
                    For Each s As String In lstFld
                        Select Case s
                            Case "Adresstext"
                                ' Empty values are stored as DBNull, and others go through
                                ' SubstringTrim with the same lengths used for the database
                                ' parameters below.
                                dr(s) = IIf(strAdresstext.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strAdresstext, 0, 255))
                            Case "ElecTranslMode"
                                dr(s) = IIf(strElecTranslMode.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecTranslMode, 0, 50))
                            Case "ElecFamily"
                                dr(s) = IIf(strElecFamily.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecFamily, 0, 50))
                            ' A Case with a variable matches by value. If the configured field
                            ' name equals one of the fixed names above, that earlier Case wins.
                            Case clsGlobal.Settings.SmtpEmailToCamFld
                                dr(s) = IIf(strEmail.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strEmail, 0, 255))
                            Case Else 'noop

                        End Select
                    Next
                    Exit For
                Next
                dt.AcceptChanges()
                dt = Nothing

                ds.WriteXml(_xmlFile)
                Exit Sub
            End If

            ' The connection string comes from the DcCnn setting. Connection and parameters are
            ' created through the BrariTro factory, so the provider is set by that library.
            Dim cnnstr As String = CStr(clsGlobal.StACam("DcCnn", ""))
            Dim dcCls As New BrariTro.BrariTroCls(cnnstr)
            dcCls.Init()
            Dim c As System.Data.Common.DbConnection = dcCls.Pf.CreateConnection()
            c.ConnectionString = dcCls.CnnStr

            Dim sql As String
            ' Example: changed Adresstext and ElecFamily give "UPDATE NCDATA SET
            ' Adresstext=@Adresstext, ElecFamily=@ElecFamily WHERE Filename=@Filename".
            sql = "UPDATE NCDATA " &
                    "SET " & String.Join(", ", lstFldUpdate.ToArray) & " " &
                    "WHERE Filename=@Filename"

            Dim cmd As System.Data.Common.DbCommand = Nothing
            Dim t As System.Data.Common.DbTransaction = Nothing

            If c.State = ConnectionState.Closed Then c.Open()

            cmd = c.CreateCommand
            cmd.CommandText = sql

            ' Parameter names are "@" plus the field name, matching the "{0}=@{0}" fragments.
            ' Sizes are 255, 50, 50 and 255, the same lengths used in XML mode.
            For Each s As String In lstFld
                Select Case s
                    Case "Adresstext"
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@" & s, DbType.String, 255, IIf(strAdresstext.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strAdresstext, 0, 255))))
                    Case "ElecTranslMode"
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@" & s, DbType.String, 50, IIf(strElecTranslMode.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecTranslMode, 0, 50))))
                    Case "ElecFamily"
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@" & s, DbType.String, 50, IIf(strElecFamily.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecFamily, 0, 50))))
                    Case clsGlobal.Settings.SmtpEmailToCamFld
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@" & s, DbType.String, 255, IIf(strEmail.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strEmail, 0, 255))))
                    Case Else 'noop
                End Select
            Next

            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd, "@Filename", DbType.String, 250, _strFilename))
            BrariTro.clsDbPf.CommandFix(cmd)

            ' The single UPDATE runs in a transaction. On failure it is rolled back and rethrown,
            ' and Finally always disposes and closes the objects.
            t = c.BeginTransaction

            cmd.Transaction = t
            Try
                cmd.ExecuteNonQuery()
                t.Commit()
            Catch ex As Exception
                t.Rollback()
                Throw
            Finally
                t.Dispose()
                cmd.Dispose()
                If c.State = ConnectionState.Open Then c.Close()
                c.Dispose()
            End Try
        Catch ex As Exception
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Disable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
            ' The rethrow hands the error to btn_Save_Click, which shows it and keeps the dialog
            ' open.
            Throw
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
#Enable Warning BC42105 ' Funktion erreicht nicht das Ende und gibt keinen Wert zurück
        End Try
    End Sub
    
    ''' <summary>
    ''' Commits edits first, so UpdateNcData compares the latest grid values. The dialog closes with
    ''' OK only if saving did not throw.
    ''' </summary>
    Private Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click
        Try
            With UltraGrid1
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
            _dtOutlook.AcceptChanges()
            
            UpdateNcData()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
#End Region
    
#Region "Button Copy1, Copy2, Copy3"

    Private Sub UltraGrid1_BeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            ' The grid's own delete is always cancelled. The code below handles removal itself
            ' after asking for confirmation.
            e.Cancel = True

            Dim ug As UltraGrid = CType(sender, UltraGrid)

            Dim strMsg As String = Nothing
            If ug.Selected.Rows.Count = 1 Then
                strMsg = clsGlobal.Rm.GetString("msg_DataRowDelete", "Wollen Sie {0} Datensatz löschen?", ug.Selected.Rows.Count)
            Else
                strMsg = clsGlobal.Rm.GetString("msg_DataRowsDelete", "Wollen Sie {0} Datensätze löschen?", ug.Selected.Rows.Count)
            End If

            If MelneNor.MyMsgBox.Show(strMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, clsGlobal.Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.No Then
                Exit Sub
            End If
            ' Sorted, copied into an array and then walked in reverse, so the later rows are
            ' removed first. Iterating the array also avoids enumerating the selection while rows
            ' are being deleted.
            ug.Selected.Rows.Sort()

            'Delete nur Drs:
            Dim a((ug.Selected.Rows.Count - 1)) As UltraGridRow
            ug.Selected.Rows.CopyTo(a, 0)
            For Each row As UltraGridRow In a.Reverse
                Dim dr As DataRow = CType(row.ListObject, DataRowView).Row
                ' The three fixed rows are only emptied, which keeps positions 0 to 2 stable.
                ' Status, Caption and the Org_ columns stay as they are.
                If row.ListIndex < 3 Then
                    dr("Value") = DBNull.Value
                    dr("Department") = DBNull.Value
                    dr("Firstname") = DBNull.Value
                    dr("Lastname") = DBNull.Value
                    dr("BusinessTelephoneNumber") = DBNull.Value
                    dr("MobileTelephoneNumber") = DBNull.Value
                    dr("SMTPAddress") = DBNull.Value
                Else
                    ' Extra rows, at position 3 or above, are really removed.
                    dr.Delete()
                End If
            Next
            _dtOutlook.AcceptChanges()
            ug.Refresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Copy1_Click(sender As Object, e As EventArgs) Handles btn_Copy1.Click
        Try
            With UltraGrid1
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
            _dtOutlook.AcceptChanges()

            ' Copies row 0 into row 1. Value is passed through GetValueWithoutEmail, the contact
            ' fields are copied as they are, and Status is not copied.
            If _dtOutlook.Rows.Count < 2 Then Exit Sub
            _dtOutlook.Rows(1)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(0)("Value"))
            _dtOutlook.Rows(1)("Department") = _dtOutlook.Rows(0)("Department")
            _dtOutlook.Rows(1)("Firstname") = _dtOutlook.Rows(0)("Firstname")
            _dtOutlook.Rows(1)("Lastname") = _dtOutlook.Rows(0)("Lastname")
            _dtOutlook.Rows(1)("BusinessTelephoneNumber") = _dtOutlook.Rows(0)("BusinessTelephoneNumber")
            _dtOutlook.Rows(1)("MobileTelephoneNumber") = _dtOutlook.Rows(0)("MobileTelephoneNumber")
            _dtOutlook.Rows(1)("SMTPAddress") = _dtOutlook.Rows(0)("SMTPAddress")
            _dtOutlook.AcceptChanges()
            ' Written straight into the DataTable, so the grid row is reloaded to show the new
            ' values and run InitializeRow again.
            UltraGrid1.DisplayLayout.Rows(1).Refresh(RefreshRow.ReloadData)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Copy2_Click(sender As Object, e As EventArgs) Handles btn_Copy2.Click
        Try
            With UltraGrid1
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
            _dtOutlook.AcceptChanges()

            ' Copies row 0 into row 2, with the same rules as btn_Copy1_Click.
            If _dtOutlook.Rows.Count < 3 Then Exit Sub
            _dtOutlook.Rows(2)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(0)("Value"))
            _dtOutlook.Rows(2)("Department") = _dtOutlook.Rows(0)("Department")
            _dtOutlook.Rows(2)("Firstname") = _dtOutlook.Rows(0)("Firstname")
            _dtOutlook.Rows(2)("Lastname") = _dtOutlook.Rows(0)("Lastname")
            _dtOutlook.Rows(2)("BusinessTelephoneNumber") = _dtOutlook.Rows(0)("BusinessTelephoneNumber")
            _dtOutlook.Rows(2)("MobileTelephoneNumber") = _dtOutlook.Rows(0)("MobileTelephoneNumber")
            _dtOutlook.Rows(2)("SMTPAddress") = _dtOutlook.Rows(0)("SMTPAddress")
            _dtOutlook.AcceptChanges()
            UltraGrid1.DisplayLayout.Rows(2).Refresh(RefreshRow.ReloadData)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Copy3_Click(sender As Object, e As EventArgs) Handles btn_Copy3.Click
        Try
            With UltraGrid1
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With
            _dtOutlook.AcceptChanges()

            ' Copies row 1 into row 2, with the same rules as btn_Copy1_Click.
            If _dtOutlook.Rows.Count < 3 Then Exit Sub
            _dtOutlook.Rows(2)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(1)("Value"))
            _dtOutlook.Rows(2)("Department") = _dtOutlook.Rows(1)("Department")
            _dtOutlook.Rows(2)("Firstname") = _dtOutlook.Rows(1)("Firstname")
            _dtOutlook.Rows(2)("Lastname") = _dtOutlook.Rows(1)("Lastname")
            _dtOutlook.Rows(2)("BusinessTelephoneNumber") = _dtOutlook.Rows(1)("BusinessTelephoneNumber")
            _dtOutlook.Rows(2)("MobileTelephoneNumber") = _dtOutlook.Rows(1)("MobileTelephoneNumber")
            _dtOutlook.Rows(2)("SMTPAddress") = _dtOutlook.Rows(1)("SMTPAddress")
            _dtOutlook.AcceptChanges()
            UltraGrid1.DisplayLayout.Rows(2).Refresh(RefreshRow.ReloadData)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
#End Region

#Region "ErrorProvider"
    'Infragistics Don't Show automatic Tooltip for Error in Cells
    '
    '- Tooltip ein und aus schalten
    '- Text via Variable aktualisieren

    Private Sub UltraGrid1_BeforeDisplayDataErrorTooltip(sender As Object, e As BeforeDisplayDataErrorTooltipEventArgs) Handles UltraGrid1.BeforeDisplayDataErrorTooltip
        Try
            ' Suppresses the grid's built-in error tooltip. MouseEnterElement shows the row error
            ' through _Utti instead.
            e.Cancel = True
        Catch ex As Exception
            'noop
        End Try
    End Sub

    Private Sub UltraGrid1_MouseEnterElement(sender As Object, e As UIElementEventArgs) Handles UltraGrid1.MouseEnterElement
        ' Show the ToolTip for a data-error only if the user mouses-over
        ' a data-error icon in an UltraCombo or an UltraGridCell. 
        Try
            ' Only the data-error icon triggers the tooltip, and only for rows that have a
            ' RowError.
            If TypeOf e.Element Is DataErrorIconUIElement Then
                Dim dr As DataRow = CType(CType(e.Element.GetContext(GetType(UltraGridRow)), UltraGridRow).ListObject, DataRowView).Row
                If dr.HasErrors Then
                    If dr.RowError.IndexOf(Environment.NewLine) = -1 Then
                        _Utti.ToolTipText = dr.RowError
                    Else
                        ' Splits at the first line break only, so any further lines stay in the
                        ' text. Example: "No match" + NewLine + "Check the name" gives title "No
                        ' match" and text "Check the name". A single-line error sets only the
                        ' text.
                        Dim s() As String = dr.RowError.Split(New String() {Environment.NewLine}, 2, StringSplitOptions.None)
                        _Utti.ToolTipTitle = s(0)
                        _Utti.ToolTipText = s(1)
                    End If
                    UltraToolTipManager1.ShowToolTip(UltraGrid1)
                End If
            End If
        Catch ex As Exception
            'noop
        End Try
    End Sub

    Private Sub UltraGrid1_MouseLeaveElement(sender As Object, e As UIElementEventArgs) Handles UltraGrid1.MouseLeaveElement
        'Hide the tooltip
        Try
            If TypeOf e.Element Is DataErrorIconUIElement Then
                UltraToolTipManager1.HideToolTip()
            End If
        Catch ex As Exception
            'noop
        End Try
    End Sub

    ''' <summary>
    ''' Runs when rows are bound and when they are reloaded, so the row error and the selector
    ''' colour are recalculated after each cell button or copy.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        'Fehler:  1= Adresstext, 2=ElecTranslMode, 3 = ElecFamily
        Try
            If e.Row.IsDataRow Then
                Dim dr As DataRow = CType(CType(e.Row.ListObject, DataRowView).Row, DataRow)
                Dim Index As Integer = e.Row.ListIndex
                ' The position is passed so the row is checked against the rules for its fixed
                ' slot.
                clsGlobal.ErrDtOutlookDr(dr, Index)
            End If

            If e.Row.DataErrorInfoResolved.HasErrors Then
                ' The error code is read from the Org_Value column error. Val turns non-numeric
                ' text into 0, which falls through to the default colour. Example: "2" gives
                ' YellowGreen, and "1" or "3" give Tomato.
                Dim intError As Integer = CInt(Val(e.Row.DataErrorInfoResolved.GetColumnError("Org_Value").ToString))
                If intError = 1 Or intError = 3 Then
                    e.Row.RowSelectorAppearance.BackColor = Color.Tomato
                ElseIf intError = 2 Then
                    e.Row.RowSelectorAppearance.BackColor = Color.YellowGreen
                Else
                    e.Row.RowSelectorAppearance.ResetBackColor()
                End If
            Else
                e.Row.RowSelectorAppearance.ResetBackColor()
            End If
        
        Catch ex As Exception
            'noop
        End Try
    End Sub
#End Region
End Class
