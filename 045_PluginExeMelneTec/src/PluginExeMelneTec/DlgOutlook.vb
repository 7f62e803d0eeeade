' Lets the user pick the recipients for a new Outlook mail, or save changed contacts, for the
' first record of an "ncdata" table read from an XML file. DataRefresh builds _dt with three fixed
' rows from columns named by the settings: row 0 is the To contact and rows 1 and 2 are Cc
' contacts. Each row is then filled in from an address-list lookup, and the grid is bound to that
' table. The OK handler turns the rows into recipients of a mail that is opened for editing, not
' sent. Save compares each row's Value with the values kept at load time. It writes the changed
' ones either into the XML file or into an NCDATA database row, depending on Add. DataRefresh must
' run, through Load or the settings button, before any other handler touches _dt.
Option Explicit On
Option Infer On

Imports System.Data.Common
Imports MelneNor.Common
Imports BrariTro
Imports EvteVik

Namespace PluginExeMelneTec
Public Class dlgOutlook

    ''' <summary>
    ''' Placeholders are already resolved here. LoadDataFromXml reads this path, and UpdateNcData
    ''' reads it again and overwrites it in Add mode.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Grid-bound contact table. It is replaced by every DataRefresh, so the copy buttons and
    ''' UpdateNcData always see the table currently shown.
    ''' </summary>
    Private _dt As DataTable
    ''' <summary>
    ''' Filename of the first ncdata row. It is the WHERE key for the database update, and while it
    ''' is empty UpdateNcData writes nothing.
    ''' </summary>
    Private _strFilename As String = ""
    ''' <summary>
    ''' These three fields hold the values read from the file for the columns named by CamEmail01 to
    ''' CamEmail03. UpdateNcData uses them as the baseline, so only rows whose Value differs from
    ''' them are saved.
    ''' </summary>
    Private _strCamEmail01 As String = ""
    Private _strCamEmail02 As String = ""
    Private _strCamEmail03 As String = ""
    Private _Add As Boolean = False

    ''' <summary>
    ''' Picks the save target in UpdateNcData. True rewrites the XML file with an NcDataUpdate
    ''' table, and False runs an UPDATE against the database.
    ''' </summary>
    Public Property Add As Boolean
        Get
            Return _Add
        End Get
        Set(ByVal Value As Boolean)
            _Add = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the resolved path. The file is first read when the Load event calls DataRefresh.
    ''' </summary>
    Sub New(xmlFile As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = EvteVik.PathReplacePlaceholder(xmlFile)

    End Sub


    ''' <summary>
    ''' Commits the grid, takes rows with Status 1 as To and Status 2 as Cc, and opens a new mail
    ''' with them. The dialog closes only after the mail window has been shown.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try

            ' EndEdit pushes a cell still being typed into _dt, so the Select calls below see the
            ' latest address and Status.
            DataGridView1.EndEdit()
            _dt.AcceptChanges()

            ' Rows with Status 0 (the blank choice in the combo) or with an empty address are left
            ' out of the mail.
            Dim dataRowsTecn() As DataRow = _dt.Select("Status = 1 AND SMTPAddress <> ''")        'Techn.Ansprechpartner
            Dim dataRowsCc() As DataRow = _dt.Select("Status = 2 AND SMTPAddress <> ''")         'Cc

            ' With no To recipient, no mail is created. The dialog stays open and no message is
            ' shown.
            If dataRowsTecn.Length = 0 Then
                Return
            End If

            Try
                'OutLook Öffnen falls nicht schon offen ist
                If Process.GetProcessesByName("outlook").Count <= 0 Then
                    Process.Start("outlook")
                    Application.DoEvents()
                End If
                ' ol and mail are typed Object, so every member call on them is late-bound and
                ' resolved at run time. This only compiles while Option Strict is off for the
                ' file.
                Dim ol As Object = CreateObject("Outlook.Application")
                ' Item type 0 in the Outlook object model is a mail item.
                Dim mail As Object = ol.CreateItem(0)


                Dim hs As New HashSet(Of String)
                Dim strAddress As String = Nothing
                Dim r As DataRow

                For Each r In dataRowsTecn
                    strAddress = NZ(r("SMTPAddress"), "")
                    If hs.Contains(strAddress.ToLower) = False Then
                        hs.Add(strAddress.ToLower)
                        ' Recipients.Add returns the new recipient. Its type 1 makes it a To
                        ' recipient, while type 2 below makes a Cc recipient.
                        mail.Recipients.Add(strAddress).type = 1         '+An
                    End If
                Next

                For Each r In dataRowsCc
                    strAddress = NZ(r("SMTPAddress"), "")
                    If hs.Contains(strAddress.ToLower) = False Then
                        hs.Add(strAddress.ToLower)
                        mail.Recipients.Add(strAddress).type = 2         '+Cc
                    End If
                Next

                mail.Subject = ""
                mail.Body = ""

                ' Display opens the compose window and leaves sending to the user.
                mail.Display()

            Catch ex As System.Exception
                ' Rethrown to the outer handler, which shows the error. DialogResult is then not
                ' set, so the dialog stays open.
                Throw
            End Try

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            '*******************************************
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Sets DialogResult before Close, so the caller of ShowDialog receives Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the form size, and when LayoutSave is True also each column width. The keys are built
    ''' exactly as the Load handler reads them back.
    ''' </summary>
    Private Sub dlgOutlook_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim f As Form = Me
            MelneNor.MyForm.LayoutSaveSize(f, StU, LayoutSave)
            With StU
                If LayoutSave = True Then
                    For Each col As DataGridViewColumn In DataGridView1.Columns
                        ' For a form named F and a grid named G, the Caption column's width is
                        ' stored under "F.G.Column.Caption.Width".
                        .Value(Name & "." & DataGridView1.Name & ".Column." & col.Name & ".Width") = col.Width
                    Next
                End If
            End With

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' The order matters here: DataRefresh creates the grid columns, so stored widths can only be
    ''' applied after it has run.
    ''' </summary>
    Private Sub dlgOutlook_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try

            Me.Text = "Outlook"
            Me.Icon = Rm.GetIcon("CamExcel")


            ' The buttons show only their images; the captions are cleared.
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = Rm.GetImage("Button_Outlook", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            btn_Settings.Text = ""
            btn_Settings.Image = Rm.GetImage("ToolSettings", Size16)

            btn_Save.Text = ""
            btn_Save.Image = Rm.GetImage("Button_Save", Size16)


            Dim f As Form = Me
            ' Restores the saved size and then places the form relative to the cursor, before the
            ' data is loaded.
            MelneNor.MyForm.LayoutLoadSize(f, StU)
            f = Me
            MelneNor.MyForm.CursorPosition(f)

            DataRefresh()

            '*** Spaltenbreiten wieder herstellen
            Dim width As Integer = -1
            With StU
                For Each col As DataGridViewColumn In DataGridView1.Columns
                    ' -1 is the default for a missing key and leaves the designer width. Any
                    ' stored value from 0 upward is applied.
                    width = CInt(.Value(Me.Name & "." & DataGridView1.Name & ".Column." & col.Name & ".Width", -1))
                    If width > -1 Then
                        col.Width = width
                    End If
                Next
            End With
            '********************************************

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the empty grid table. ID auto-increments from 0 in steps of 1 and is the primary
    ''' key, so the three rows from DataRefresh get IDs 0, 1 and 2.
    ''' </summary>
    Function GetDataTableSchemaOutlook() As DataTable
        '------------------------------------------------
        Dim tblOutlook As New DataTable("T_Outlook")
        Dim myTable As DataTable = tblOutlook
        With myTable
            .Columns.Add("ID", GetType(Integer))
            .Columns.Add("Status", GetType(Integer))
            .Columns.Add("Caption", GetType(String))
            .Columns.Add("Value", GetType(String))
            .Columns.Add("Department", GetType(String))
            .Columns.Add("Firstname", GetType(String))
            .Columns.Add("Lastname", GetType(String))
            .Columns.Add("BusinessTelephoneNumber", GetType(String))
            .Columns.Add("SMTPAddress", GetType(String))

            With .Columns("ID")
                .AutoIncrement = True
                .AutoIncrementSeed = 0
                .AutoIncrementStep = 1
            End With

            ' Rows added without a Status, such as the grid's new row, default to 2 and so become
            ' Cc.
            .Columns("Status").DefaultValue = 2

            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With

        Return tblOutlook
        '-----------------------------------------------------------
    End Function

    Function GetDataTableOutlook() As DataTable
        ' Each call returns a new, empty table built by GetDataTableSchemaOutlook.
        Return GetDataTableSchemaOutlook()
    End Function

    ''' <summary>
    ''' Reads the whole file into a fresh DataSet and returns only its "ncdata" table. That is
    ''' Nothing when the file has no such table, and DataRefresh then throws at Rows.Count into the
    ''' Load handler's message box.
    ''' </summary>
    Private Function LoadDataFromXml() As DataTable
        Dim ncdataDs As New DataSet
        ncdataDs.ReadXml(_xmlFile)
        ncdataDs.AcceptChanges()
        Return ncdataDs.Tables("ncdata")

    End Function

    ''' <summary>
    ''' Rebuilds _dt from the first ncdata row, binds it to the grid and adds every grid column. It
    ''' adds columns unconditionally, so a caller that runs it a second time must clear
    ''' DataGridView1.Columns first.
    ''' </summary>
    Private Sub DataRefresh()

        Dim strSMTPAddressCamEmail01 As String = String.Empty
        Dim strSMTPAddressCamEmail02 As String = String.Empty
        Dim strSMTPAddressCamEmail03 As String = String.Empty

        _dt = GetDataTableOutlook()

        Dim r As DataRow = Nothing

        Dim ncdataDt As DataTable = LoadDataFromXml()

        ' When the file has no ncdata rows, _dt stays empty. OK then returns without a mail, and
        ' Save writes nothing while _strFilename is still empty.
        If ncdataDt.Rows.Count > 0 Then
            Dim r1 As DataRow
            ' Exit For at the end of the body ends the loop after one pass, and every read uses
            ' Rows(0), so only the first record is ever used.
            For Each r1 In ncdataDt.Rows
                _strFilename = CStr(ncdataDt.Rows(0)("Filename"))

                ' Each setting holds a column name. When the name is empty or missing from the
                ' file, the address stays empty and the field keeps its previous value, which
                ' matters when DataRefresh runs again after a settings change.
                If clsGlobal.Settings.CamEmail01.Length > 0 AndAlso ncdataDt.Columns.Contains(clsGlobal.Settings.CamEmail01) = True Then
                    _strCamEmail01 = ncdataDt.Rows(0)(clsGlobal.Settings.CamEmail01).ToString.Trim
                    strSMTPAddressCamEmail01 = GetEmail(_strCamEmail01)
                End If

                If clsGlobal.Settings.CamEmail02.Length > 0 AndAlso ncdataDt.Columns.Contains(clsGlobal.Settings.CamEmail02) = True Then
                    _strCamEmail02 = ncdataDt.Rows(0)(clsGlobal.Settings.CamEmail02).ToString.Trim
                    strSMTPAddressCamEmail02 = GetEmail(_strCamEmail02)
                End If

                If clsGlobal.Settings.CamEmail03.Length > 0 AndAlso ncdataDt.Columns.Contains(clsGlobal.Settings.CamEmail03) = True Then
                    _strCamEmail03 = ncdataDt.Rows(0)(clsGlobal.Settings.CamEmail03).ToString.Trim
                    strSMTPAddressCamEmail03 = GetEmail(_strCamEmail03)
                End If


                ' Row positions are fixed: index 0 is the To contact, and 1 and 2 are Cc.
                ' UpdateNcData, the three copy buttons and UserDeletingRow all rely on rows 0 to 2
                ' matching CamEmail01 to CamEmail03.
                r = _dt.NewRow()        'Techn.Ansprechpartner
                r("Status") = 1
                r("Caption") = "Techn.Ansp."
                r("Value") = _strCamEmail01
                r("SMTPAddress") = strSMTPAddressCamEmail01
                ' Mode 1 makes the lookup write Value with the email address appended, up to 255
                ' characters. Mode 0, used for the Cc rows, writes it without the address, cut to
                ' 50 characters.
                GetDataFromAddressList(r, 1)
                _dt.Rows.Add(r)

                r = _dt.NewRow()        'Muko
                r("Status") = 2
                r("Caption") = "Muko"
                r("Value") = _strCamEmail02
                r("SMTPAddress") = strSMTPAddressCamEmail02
                GetDataFromAddressList(r, 0)
                _dt.Rows.Add(r)

                r = _dt.NewRow()        'Auftragsplaner
                r("Status") = 2
                r("Caption") = "Auftragsplaner"
                r("Value") = _strCamEmail03
                r("SMTPAddress") = strSMTPAddressCamEmail03
                GetDataFromAddressList(r, 0)
                _dt.Rows.Add(r)
                Exit For
            Next
        End If


        ' Marks the loaded rows as unchanged. Save detects changes by comparing with the baseline
        ' fields, not by RowState.
        _dt.AcceptChanges()
        '-----------------------------------------

        '----------------------------------------------------------------------------------
        Dim tblSendTo As DataTable = New DataTable("Status")
        Dim m As DataTable = tblSendTo
        With m
            .Columns.Add("Status", GetType(Integer))
            .Columns.Add("StatusDesc", GetType(System.String))

            .PrimaryKey = New DataColumn() {.Columns(0)}

            .Rows.Add(0, " ")      'InvalideChar
            .Rows.Add(1, "An")      'Techn. Ansprechpartner
            .Rows.Add(2, "Cc")      'Muko / Auftragsplaner
            .AcceptChanges()
        End With
        '----------------------------------------------------------------------------------

        With DataGridView1
            ' Without this, binding would also create columns for ID and every other field. Only
            ' the columns added below are shown, in the order they are added.
            .AutoGenerateColumns = False
            .AllowUserToOrderColumns = False
            .DataSource = _dt

            ' Every column's Name equals its DataPropertyName. The width keys use Name and the
            ' double-click handler uses DataPropertyName, so renaming one side silently breaks
            ' that feature.
            With .Columns
                '---Beschreibung------------------------------------------------------
                Dim col As DataGridViewTextBoxColumn
                col = New DataGridViewTextBoxColumn
                With col
                    .HeaderText = "Beschreibung"
                    .Name = "Caption"
                    .DataPropertyName = "Caption"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle.BackColor = SystemColors.Control
                    ' The grey, read-only columns are filled only by an address-list lookup, a
                    ' copy button or the delete handler.
                    .ReadOnly = True
                End With
                .Add(col)
                '----------------------------------------------------------------------------------

                '---Ansprechspartner------------------------------------------------------------------
                Dim col1 As DataGridViewComboBoxColumn
                col1 = New DataGridViewComboBoxColumn
                With col1
                    .HeaderText = "Senden"
                    .Name = "Status"
                    .DataPropertyName = "Status"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    ' The combo writes the integer Status of the chosen entry back into _dt while
                    ' showing its StatusDesc text.
                    .DataSource = tblSendTo
                    .ValueMember = "Status"
                    .DisplayMember = "StatusDesc"
                    .MaxDropDownItems = 3
                End With
                .Add(col1)
                '------------------------------------------------------------------------------


                '---Value-------------------------------------------------------------------
                Dim col2 As DataGridViewTextBoxColumn
                col2 = New DataGridViewTextBoxColumn
                With col2
                    .HeaderText = "Wert"
                    .Name = "Value"
                    .DataPropertyName = "Value"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    ' Value is editable, and double-clicking it or the Email cell starts an
                    ' address-list search.
                    .ReadOnly = False
                End With
                .Add(col2)

                '---Abt.--------------------------------------------------------------------
                Dim col3 As DataGridViewTextBoxColumn
                col3 = New DataGridViewTextBoxColumn
                With col3
                    .HeaderText = "Abt."
                    .Name = "Department"
                    .DataPropertyName = "Department"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle.BackColor = SystemColors.Control
                    .ReadOnly = True
                End With
                .Add(col3)
                '----------------------------------------------------------------------------------

                '---Vorname-----------------------------------------------------------------
                Dim col4 As DataGridViewTextBoxColumn
                col4 = New DataGridViewTextBoxColumn
                With col4
                    .HeaderText = "Vorname"
                    .Name = "Firstname"
                    .DataPropertyName = "Firstname"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle.BackColor = SystemColors.Control
                    .ReadOnly = True
                End With
                .Add(col4)
                '----------------------------------------------------------------------------------


                '---Nachname-----------------------------------------------------------------
                Dim col5 As DataGridViewTextBoxColumn
                col5 = New DataGridViewTextBoxColumn
                With col5
                    .HeaderText = "Nachname"
                    .Name = "Lastname"
                    .DataPropertyName = "Lastname"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle.BackColor = SystemColors.Control
                    .ReadOnly = True
                End With
                .Add(col5)
                '----------------------------------------------------------------------------------

                '---Tel.--------------------------------------------------------------------
                Dim col6 As DataGridViewTextBoxColumn
                col6 = New DataGridViewTextBoxColumn
                With col6
                    .HeaderText = "Tel."
                    .Name = "BusinessTelephoneNumber"
                    .DataPropertyName = "BusinessTelephoneNumber"
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle.BackColor = SystemColors.Control
                    .ReadOnly = True
                End With
                .Add(col6)
                '----------------------------------------------------------------------------------

                '---Email-----------------------------------------------------------------
                Dim col7 As DataGridViewTextBoxColumn
                col7 = New DataGridViewTextBoxColumn
                With col7
                    .HeaderText = "Email"
                    .Name = "SMTPAddress"
                    .DataPropertyName = "SMTPAddress"
                    ' Email stays editable, so an address can be typed directly and is then used
                    ' as-is by OK.
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
                .Add(col7)
                '------------------------------------------------------------------------------

            End With
        End With
    End Sub

    ''' <summary>
    ''' A click on a row header (ColumnIndex -1) of a real row commits any pending edit.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            'Achtung in Readonly Zellen kann man keinen ctl Click machen !!!
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            If e.ColumnIndex = -1 AndAlso e.RowIndex >= 0 Then
                dgv.EndEdit()
            End If

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a Value or Email cell commits the edit and derives a search string from the
    ''' row. It then opens dlgRdo with that string and copies the chosen contact into the row.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            Dim dr As DataRow = Nothing
            Dim r As DataRow = Nothing

            ' A header double-click has ColumnIndex -1, which gives an empty strCol, so nothing
            ' happens.
            Dim strCol As String = If(e.ColumnIndex >= 0, dgv.Columns(e.ColumnIndex).DataPropertyName, "")
            Dim rowIndex_Commit As Integer = e.RowIndex
            Dim rowIndex_einf As Integer = -1

            If e.RowIndex >= 0 Then

                '*** Edit einschalten, wenn DataGridView im View-Modus ist
                If (strCol = "Value" Or strCol = "SMTPAddress") Then

                    '1) EndEdit muss irgenwann aufgerufen werden, entweder nach der Row Änderung, oder auf Verdacht !!!
                    '2) In einen ReadOnly Value Zelle kann man nicht auf Verdacht EndEdit aufrufen !!!
                    If dgv.CurrentRow.IsNewRow = True Then
                        _dt.AcceptChanges()
                        dgv.EndEdit()
                        rowIndex_einf = e.RowIndex
                    Else
                        dgv.EndEdit()
                        rowIndex_einf = e.RowIndex
                    End If

                    '(AddressList filtern mit Value aktuallisieren und Abtlg. ...)-----------
                    Dim filterstr As String = ""
                    dr = DirectCast(dgv.Rows(rowIndex_einf).DataBoundItem, DataRowView).Row
                    ' On the Email column the raw address is searched. On Value,
                    ' GetFilterStrFromDataRow decides, and it still prefers a non-empty address.
                    If strCol = "SMTPAddress" Then
                        filterstr = NZ(dr("SMTPAddress"), "")
                    Else
                        filterstr = GetFilterStrFromDataRow(dr)
                    End If

                    ' The dialog is disposed by Using only after the selected row's DataRow has
                    ' been taken from it.
                    Using d As New dlgRdo(clsGlobal.Settings.OALType)
                        d.TextBox1.Text = filterstr


                        ' r is set only when the search dialog returns OK with a current row.
                        ' Cancelling leaves r Nothing and the row untouched.
                        If d.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                            If Not d.DataGridView1.CurrentRow Is Nothing Then
                                r = DirectCast(d.DataGridView1.CurrentRow.DataBoundItem, DataRowView).Row
                            End If
                        End If
                    End Using
                    '------------------------------------------------------------------------------
                End If
            End If

            '###############################################################################
            'Fall Nothing wird zurückgeben falls kein DataGridView1.CurrentRow existiert.
            If r Is Nothing = False Then
                dr("Department") = r("Department")
                dr("Firstname") = r("Firstname")
                dr("Lastname") = r("Lastname")
                dr("BusinessTelephoneNumber") = r("BusinessTelephoneNumber")
                dr("SMTPAddress") = r("SMTPAddress")
                dr("Value") = MelneNor.Text.SubstringTrim(String.Format("{0} {1} Tel. {2} Email <{3}>", dr("Department"), dr("Lastname"), dr("BusinessTelephoneNumber"), r("SMTPAddress")), 0, 255)
                _dt.AcceptChanges()
            End If
            '-----------------------------------------


        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    Private Sub btn_Settings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Settings.Click
        Try
            ' Compared with clsGlobal.AdminPassword(). On a mismatch the method returns without
            ' any message.
            Dim s As String = InputBox("Kennwort:")
            If s <> clsGlobal.AdminPassword() Then
                Return
            End If

            Dim d As New dlgSettings
            If d.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                ' After new settings are accepted, they are reloaded and the grid is rebuilt from
                ' the file, so unsaved grid edits are discarded.
                clsGlobal.Settings.LoadSettings()

                'DataRefresh
                _dt = Nothing
                ' DataRefresh adds its columns again, so the old ones must be removed first or
                ' every column would appear twice.
                DataGridView1.Columns.Clear()
                DataRefresh()

            End If
            d.Dispose()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub


    ''' <summary>
    ''' Searches the address list with the row's search string and copies the first hit into the
    ''' row. A search containing "@" keeps SMTPAddress and rewrites Value according to intMode. Any
    ''' other search fills SMTPAddress from the hit and keeps Value.
    ''' </summary>
    Public Sub GetDataFromAddressList(ByRef dr As DataRow, ByVal intMode As Integer)
        '-----------------------------------------------------------------
        Dim s As String = GetFilterStrFromDataRow(dr)
        ' An empty search string means nothing was entered, so no lookup is made and the row is
        ' unchanged.
        If s.Length = 0 Then Return                                    'Suchkriterien ausfüllen.

        ' -1 means the search was by name or department. For example, Value "CAM Muster Tel. 123"
        ' gives the search "CAM Muster" and takes SMTPAddress from the hit.
        Dim locSearchTerm As Integer = s.IndexOf("@")
        Dim t As DataTable = clsGlobal.GetDataTableAddressListFind(s, clsGlobal.Settings.OALType, True)

        ' With no hit the loop body never runs, and the row keeps what it had. The fields are only
        ' overwritten when a match exists.
        For Each r As DataRow In t.Rows
            dr("Department") = r("Department")
            dr("Firstname") = r("Firstname")
            dr("Lastname") = r("Lastname")
            dr("BusinessTelephoneNumber") = r("BusinessTelephoneNumber")
            If locSearchTerm = -1 Then
                dr("SMTPAddress") = r("SMTPAddress")
            Else
                If intMode = 1 Then
                    dr("Value") = MelneNor.Text.SubstringTrim(String.Format("{0} {1} Tel. {2} Email <{3}>", dr("Department"), dr("Lastname"), dr("BusinessTelephoneNumber"), r("SMTPAddress")), 0, 255)
                Else
                    ' Mode 0 leaves the address out of Value and keeps at most 50 characters, for
                    ' example "CAM Muster Tel. 123".
                    dr("Value") = MelneNor.Text.SubstringTrim(String.Format("{0} {1} Tel. {2}", dr("Department"), dr("Lastname"), dr("BusinessTelephoneNumber")), 0, 50)
                End If
            End If
            ' Only the first match is used, even when the search finds several.
            Exit For
        Next
        ' When called from DataRefresh, dr is not yet in _dt. This accepts only the rows already
        ' added, and dr's values stay as written.
        _dt.AcceptChanges()
        '-----------------------------------------------------------------------------------
    End Sub

    Public Function GetFilterStrFromDataRow(ByRef dr As DataRow) As String
        '-----------------------------------------------------------------------------
        Dim strSMTPAddress As String = NZ(dr("SMTPAddress"), "")
        If strSMTPAddress.Length > 0 Then Return strSMTPAddress

        '---Suchkriterien ermitteln----------------------------------------
        Dim s As String = NZ(dr("Value"), "")
        strSMTPAddress = s

        '-----------------------------------------
        '---Email aufbereiten--------------------
        strSMTPAddress = MelneNor.Text.RemoveDblStr(strSMTPAddress, " ")

        Dim lpos1 As Integer = strSMTPAddress.IndexOf("<")
        Dim lpos2 = strSMTPAddress.IndexOf(">")

        ' This needs at least one character between the brackets. "<>" gives lpos1 0 and lpos2 1,
        ' and 0 < 0 fails. A missing ">" gives lpos2 -1 and also fails.
        If lpos1 > -1 AndAlso lpos1 < lpos2 - 1 Then
            strSMTPAddress = strSMTPAddress.Substring(lpos1 + 1, (lpos2) - (lpos1 + 1))
        Else
            strSMTPAddress = ""
        End If

        If strSMTPAddress.Length > 0 Then       'Abbruch							
            Return strSMTPAddress
        End If
        '----------------------------------------

        '---Abt ausblenden und evt. Value weiterverwenden.--------
        strSMTPAddress = s
        ' This step works on the original Value s, not on the collapsed copy. The search for
        ' "Tel." ignores case.
        lpos2 = strSMTPAddress.IndexOf("Tel.", System.StringComparison.CurrentCultureIgnoreCase)
        If lpos2 > -1 Then
            strSMTPAddress = strSMTPAddress.Substring(0, lpos2).Trim
            If strSMTPAddress.Length > 0 Then       'Abbruch							
                Return strSMTPAddress
            End If
        End If

        '----------------------------------------------------------
        If s = "0" Then s = ""
        Return s
        '----------------------------------------------------------
    End Function

    ''' <summary>
    ''' Persists changed Values of rows 0 to 2 under the column names from CamEmail01 to CamEmail03.
    ''' Only Value is written; the address-list fields are not saved. Exceptions are passed to the
    ''' caller.
    ''' </summary>
    Private Sub UpdateNcData()
        Try
            If _strFilename.Length = 0 Then
                Exit Sub
            End If

            Dim strCamEmail01_New As String = ""
            Dim strCamEmail02_New As String = ""
            Dim strCamEmail03_New As String = ""

            Dim icnt As Integer = _dt.Rows.Count
            ' Missing rows keep an empty new value. That counts as a change when the baseline was
            ' not empty, so the column is then cleared.
            If icnt >= 1 Then
                strCamEmail01_New = NZ(_dt.Rows(0)("Value"), "")
                NZ(_dt.Rows(0)("SMTPAddress"), "")
            End If
            If icnt >= 2 Then
                strCamEmail02_New = NZ(_dt.Rows(1)("Value"), "")
                NZ(_dt.Rows(1)("SMTPAddress"), "")
            End If
            If icnt >= 3 Then
                strCamEmail03_New = NZ(_dt.Rows(2)("Value"), "")
                NZ(_dt.Rows(2)("SMTPAddress"), "")
            End If

            Dim strList_sqlSet As New List(Of String)
            Dim strList_ColumnName As New List(Of String)

            Dim strCam01Cam02 As New System.Text.StringBuilder

            ' A slot is written only when its Value differs from the one read at load time. The
            ' comparison is case-sensitive and ordinal.
            If strCamEmail01_New <> _strCamEmail01 Then
                ' For a setting "ColA" this yields "ColA=@ColA". The column name comes from the
                ' settings and is placed into the SQL text, while the value goes in as a
                ' parameter.
                strList_sqlSet.Add(String.Format("{0}=@{0}", clsGlobal.Settings.CamEmail01))
                strList_ColumnName.Add(clsGlobal.Settings.CamEmail01)

                strCam01Cam02.AppendLine("Techn. Anspr.:")
                strCam01Cam02.AppendLine(strCamEmail01_New)
                strCam01Cam02.AppendLine(_strCamEmail01)

            End If

            If strCamEmail02_New <> _strCamEmail02 Then
                strList_sqlSet.Add(String.Format("{0}=@{0}", clsGlobal.Settings.CamEmail02))
                strList_ColumnName.Add(clsGlobal.Settings.CamEmail02)

                strCam01Cam02.AppendLine("Muko:")
                strCam01Cam02.AppendLine(strCamEmail02_New)
                strCam01Cam02.AppendLine(_strCamEmail02)
            End If

            If strCamEmail03_New <> _strCamEmail03 Then
                strList_sqlSet.Add(String.Format("{0}=@{0}", clsGlobal.Settings.CamEmail03))
                strList_ColumnName.Add(clsGlobal.Settings.CamEmail03)

                strCam01Cam02.AppendLine("Auftragsplaner:")
                strCam01Cam02.AppendLine(strCamEmail03_New)
                strCam01Cam02.AppendLine(_strCamEmail03)
            End If

            ' When no slot changed, nothing is written, in either mode.
            If strList_sqlSet.Count = 0 Then Exit Sub			        'Abbruch

            ' Add mode keeps the changes in the XML file and does not touch the database.
            If _Add = True Then
                Dim ncdataDs As New DataSet
                ncdataDs.ReadXml(_xmlFile)
                ncdataDs.AcceptChanges()


                '-------Create ncdata Columns--------------
                If ncdataDs.Tables.Contains("NcDataUpdate") = False Then
                    ncdataDs.Tables.Add("NcDataUpdate")
                End If
                With ncdataDs.Tables("NcDataUpdate")
                    For Each c1 As String In strList_ColumnName
                        If .Columns.Contains(c1) = False Then .Columns.Add(c1)
                    Next
                End With

                Dim ncDt As DataTable = ncdataDs.Tables("NcDataUpdate")
                ncDt.Rows.Clear()
                ' The table is cleared so that it always holds exactly one row, and only that row
                ' receives the changed values.
                ncDt.Rows.Add()                        'Eine Zeile sicherstellen, damit wenigsten ein Update durchgefürht wird.
                ncDt.AcceptChanges()

                For Each r As DataRow In ncDt.Rows
                    For Each c As String In strList_ColumnName
                        Select Case c
                            Case clsGlobal.Settings.CamEmail01
                                ' An empty Value is stored as DBNull, anything else is cut to 255
                                ' characters. If two settings name the same column, the first
                                ' matching Case wins.
                                r(c) = IIf(strCamEmail01_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail01_New, 0, 255))

                            Case clsGlobal.Settings.CamEmail02
                                r(c) = IIf(strCamEmail02_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail02_New, 0, 255))

                            Case clsGlobal.Settings.CamEmail03
                                r(c) = IIf(strCamEmail03_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail03_New, 0, 255))
                        End Select
                    Next
                    Exit For
                Next
                ncDt.AcceptChanges()
                ncDt = Nothing

                '---Wriate to File-----------------------
                ncdataDs.WriteXml(_xmlFile)
                Return
            End If

            '----------------------------
            'Update Cam500 DataTable
            '----------------------------
            Dim dcCnn As String = CType(StACam.Value("DcCnn", ""), String)
            Dim dc As New BrariTro.BrariTroCls(dcCnn)
            dc.Init()

            Dim dbcnx As DbConnection = dc.Pf.CreateConnection()
            dbcnx.ConnectionString = dc.CnnStr

            ' With CamEmail01 "A" and CamEmail03 "C" changed, this gives "UPDATE NCDATA SET A=@A,
            ' C=@C WHERE Filename=@Filename".
            Dim strSql As String = "UPDATE NCDATA SET " & String.Join(", ", strList_sqlSet.ToArray()) & " WHERE Filename=@Filename"

            Dim dbcmd As DbCommand = Nothing
            Dim dbtrns As DbTransaction = Nothing

            If dbcnx.State = ConnectionState.Closed Then dbcnx.Open()

            dbcmd = dbcnx.CreateCommand
            dbcmd.CommandText = strSql

            For Each sColName As String In strList_ColumnName

                Dim s As String = sColName
                Select Case s
                    Case clsGlobal.Settings.CamEmail01
                        dbcmd.Parameters.Add(clsDbPf.CreateParameter(dbcmd, "@" & sColName, DbType.String, 255, IIf(strCamEmail01_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail01_New, 0, 255))))
                    Case clsGlobal.Settings.CamEmail02
                        dbcmd.Parameters.Add(clsDbPf.CreateParameter(dbcmd, "@" & sColName, DbType.String, 255, IIf(strCamEmail02_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail02_New, 0, 255))))
                    Case clsGlobal.Settings.CamEmail03
                        dbcmd.Parameters.Add(clsDbPf.CreateParameter(dbcmd, "@" & sColName, DbType.String, 255, IIf(strCamEmail03_New.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strCamEmail03_New, 0, 255))))
                End Select

            Next

            ' Filename is the single WHERE key, sized 250. Every NCDATA row with that Filename
            ' gets the new values.
            dbcmd.Parameters.Add(clsDbPf.CreateParameter(dbcmd, "@Filename", DbType.String, 250, _strFilename))
            clsDbPf.CommandFix(dbcmd)

            ' The UPDATE runs in its own transaction. A failure rolls it back and is rethrown, and
            ' Finally disposes the transaction, command and connection.
            dbtrns = dbcnx.BeginTransaction()
            dbcmd.Transaction = dbtrns
            Try
                dbcmd.ExecuteNonQuery()
                dbtrns.Commit()
            Catch ex As Exception
                dbtrns.Rollback()
                Throw                                           'non-commit support, just throw the exception.
            Finally
                dbtrns.Dispose()
                dbcmd.Dispose()
                dbcnx.Dispose()
            End Try

        Catch ex As System.Exception
            ' Rethrown so that btn_Save_Click reports the error and keeps the dialog open.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Commits the grid, persists through UpdateNcData and closes with OK. On an exception the
    ''' message is shown and the dialog stays open with its edits.
    ''' </summary>
    Private Sub btn_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        Try

            DataGridView1.EndEdit()
            _dt.AcceptChanges()

            UpdateNcData()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            '*******************************************
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    Private Sub DataGridView1_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        Try
            'Den Eintrag nicht entfernen, nur alle Spalten null setzen.
            If e.Row.Index < 3 Then
                Dim dr As DataRow = DirectCast(e.Row.DataBoundItem, DataRowView).Row
                dr("Value") = DBNull.Value
                dr("Department") = DBNull.Value
                dr("Firstname") = DBNull.Value
                dr("Lastname") = DBNull.Value
                dr("BusinessTelephoneNumber") = DBNull.Value
                dr("SMTPAddress") = DBNull.Value
                ' Cancelling keeps the row in the grid, while the cleared fields stay in _dt.
                e.Cancel = True
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, AsmName)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------------
    Private Sub btn_Copy1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Copy1.Click
        '----------------------------------------------------------------------------------------------------------
        Try
            ' Copies the To contact (row 0) into the first Cc row. Status is not copied, so row 1
            ' keeps its own send type.
            DataGridView1.EndEdit()
            _dt.AcceptChanges()

            ' With fewer than two rows there is no target row, and the button does nothing.
            If _dt.Rows.Count < 2 Then Return

            _dt.Rows(1)("Value") = _dt.Rows(0)("Value")
            _dt.Rows(1)("Department") = _dt.Rows(0)("Department")
            _dt.Rows(1)("Firstname") = _dt.Rows(0)("Firstname")
            _dt.Rows(1)("Lastname") = _dt.Rows(0)("Lastname")
            _dt.Rows(1)("BusinessTelephoneNumber") = _dt.Rows(0)("BusinessTelephoneNumber")
            _dt.Rows(1)("SMTPAddress") = _dt.Rows(0)("SMTPAddress")

            _dt.AcceptChanges()

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, AsmName)
        End Try
    End Sub

    '*************************************************************************************************
    Private Sub btn_Copy2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Copy2.Click
        '-----------------------------------------------------------------------------------------------
        Try
            ' Copies the To contact (row 0) into the second Cc row. Status is not copied.
            DataGridView1.EndEdit()
            _dt.AcceptChanges()

            If _dt.Rows.Count < 3 Then Return

            _dt.Rows(2)("Value") = _dt.Rows(0)("Value")
            _dt.Rows(2)("Department") = _dt.Rows(0)("Department")
            _dt.Rows(2)("Firstname") = _dt.Rows(0)("Firstname")
            _dt.Rows(2)("Lastname") = _dt.Rows(0)("Lastname")
            _dt.Rows(2)("BusinessTelephoneNumber") = _dt.Rows(0)("BusinessTelephoneNumber")
            _dt.Rows(2)("SMTPAddress") = _dt.Rows(0)("SMTPAddress")

            _dt.AcceptChanges()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, AsmName)
        End Try
    End Sub
    '**********************************************************************************************************
    Private Sub btn_Copy3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Copy3.Click
        '-----------------------------------------------------------------------------------------------------------
        Try
            ' Copies the first Cc row into the second. Like the other copy buttons, it commits the
            ' grid first so the copy includes an edit still in progress.
            DataGridView1.EndEdit()
            _dt.AcceptChanges()

            If _dt.Rows.Count < 3 Then Return

            _dt.Rows(2)("Value") = _dt.Rows(1)("Value")
            _dt.Rows(2)("Department") = _dt.Rows(1)("Department")
            _dt.Rows(2)("Firstname") = _dt.Rows(1)("Firstname")
            _dt.Rows(2)("Lastname") = _dt.Rows(1)("Lastname")
            _dt.Rows(2)("BusinessTelephoneNumber") = _dt.Rows(1)("BusinessTelephoneNumber")
            _dt.Rows(2)("SMTPAddress") = _dt.Rows(1)("SMTPAddress")

            _dt.AcceptChanges()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, AsmName)
        End Try
    End Sub

End Class
End Namespace
