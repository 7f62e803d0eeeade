Namespace PluginExeMelneTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgXls
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lb_tpl = New System.Windows.Forms.Label()
        Me.cb_Tpl = New System.Windows.Forms.ComboBox()
        Me.cb_AddressMode = New System.Windows.Forms.ComboBox()
        Me.lb_Search = New System.Windows.Forms.Label()
        Me.tb_Search = New System.Windows.Forms.TextBox()
        Me.btn_Search = New System.Windows.Forms.Button()
        Me.cb_Address = New System.Windows.Forms.ComboBox()
        Me.cb_Uid = New System.Windows.Forms.ComboBox()
        Me.lb_Uid = New System.Windows.Forms.Label()
        Me.cb_Printer = New System.Windows.Forms.ComboBox()
        Me.lb_Printer = New System.Windows.Forms.Label()
        Me.tbe_Date = New System.Windows.Forms.DateTimePicker()
        Me.tbe_TelephoneNumber = New System.Windows.Forms.TextBox()
        Me.tbe_City = New System.Windows.Forms.TextBox()
        Me.tbe_PostalCode = New System.Windows.Forms.TextBox()
        Me.tbe_StreetAddress = New System.Windows.Forms.TextBox()
        Me.tbe_Name = New System.Windows.Forms.TextBox()
        Me.tbe_Department = New System.Windows.Forms.TextBox()
        Me.tbe_CompanyName = New System.Windows.Forms.TextBox()
        Me.lbe_Date = New System.Windows.Forms.Label()
        Me.lbe_TelephoneNumber = New System.Windows.Forms.Label()
        Me.lbe_PostalCode = New System.Windows.Forms.Label()
        Me.lbe_StreetAddress = New System.Windows.Forms.Label()
        Me.lbe_Name = New System.Windows.Forms.Label()
        Me.lbe_Department = New System.Windows.Forms.Label()
        Me.lbe_CompanyName = New System.Windows.Forms.Label()
        Me.btn_Settings = New System.Windows.Forms.Button()
        Me.cb_ExcelMode = New System.Windows.Forms.ComboBox()
        Me.lb_ExcelMode = New System.Windows.Forms.Label()
        Me.btn_Xml = New System.Windows.Forms.Button()
        Me.btn_Names = New System.Windows.Forms.Button()
        Me.tbe_Office = New System.Windows.Forms.TextBox()
        Me.lbe_Office = New System.Windows.Forms.Label()
        Me.cb_Garage = New System.Windows.Forms.ComboBox()
        Me.lb_Garage = New System.Windows.Forms.Label()
        Me.tbe_Accounts = New System.Windows.Forms.TextBox()
        Me.lbe_Accounts = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 476)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 37
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'lb_tpl
        '
        Me.lb_tpl.AutoSize = True
        Me.lb_tpl.Location = New System.Drawing.Point(12, 15)
        Me.lb_tpl.Name = "lb_tpl"
        Me.lb_tpl.Size = New System.Drawing.Size(43, 13)
        Me.lb_tpl.TabIndex = 0
        Me.lb_tpl.Text = "Vorlage"
        '
        'cb_Tpl
        '
        Me.cb_Tpl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_Tpl.FormattingEnabled = True
        Me.cb_Tpl.Location = New System.Drawing.Point(108, 12)
        Me.cb_Tpl.Name = "cb_Tpl"
        Me.cb_Tpl.Size = New System.Drawing.Size(315, 21)
        Me.cb_Tpl.TabIndex = 1
        '
        'cb_AddressMode
        '
        Me.cb_AddressMode.FormattingEnabled = True
        Me.cb_AddressMode.Location = New System.Drawing.Point(16, 163)
        Me.cb_AddressMode.Name = "cb_AddressMode"
        Me.cb_AddressMode.Size = New System.Drawing.Size(86, 21)
        Me.cb_AddressMode.TabIndex = 11
        '
        'lb_Search
        '
        Me.lb_Search.AutoSize = True
        Me.lb_Search.Location = New System.Drawing.Point(12, 146)
        Me.lb_Search.Name = "lb_Search"
        Me.lb_Search.Size = New System.Drawing.Size(44, 13)
        Me.lb_Search.TabIndex = 10
        Me.lb_Search.Text = "Suchen"
        '
        'tb_Search
        '
        Me.tb_Search.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tb_Search.Location = New System.Drawing.Point(108, 163)
        Me.tb_Search.Name = "tb_Search"
        Me.tb_Search.Size = New System.Drawing.Size(274, 20)
        Me.tb_Search.TabIndex = 12
        '
        'btn_Search
        '
        Me.btn_Search.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Search.Location = New System.Drawing.Point(391, 163)
        Me.btn_Search.Name = "btn_Search"
        Me.btn_Search.Size = New System.Drawing.Size(32, 20)
        Me.btn_Search.TabIndex = 13
        Me.btn_Search.Text = "..."
        Me.btn_Search.UseVisualStyleBackColor = True
        '
        'cb_Address
        '
        Me.cb_Address.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_Address.FormattingEnabled = True
        Me.cb_Address.Location = New System.Drawing.Point(108, 189)
        Me.cb_Address.Name = "cb_Address"
        Me.cb_Address.Size = New System.Drawing.Size(315, 21)
        Me.cb_Address.TabIndex = 14
        '
        'cb_Uid
        '
        Me.cb_Uid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_Uid.FormattingEnabled = True
        Me.cb_Uid.Location = New System.Drawing.Point(108, 93)
        Me.cb_Uid.Name = "cb_Uid"
        Me.cb_Uid.Size = New System.Drawing.Size(315, 21)
        Me.cb_Uid.TabIndex = 7
        '
        'lb_Uid
        '
        Me.lb_Uid.AutoSize = True
        Me.lb_Uid.Location = New System.Drawing.Point(12, 96)
        Me.lb_Uid.Name = "lb_Uid"
        Me.lb_Uid.Size = New System.Drawing.Size(47, 13)
        Me.lb_Uid.TabIndex = 6
        Me.lb_Uid.Text = "NT User"
        '
        'cb_Printer
        '
        Me.cb_Printer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_Printer.FormattingEnabled = True
        Me.cb_Printer.Location = New System.Drawing.Point(108, 39)
        Me.cb_Printer.Name = "cb_Printer"
        Me.cb_Printer.Size = New System.Drawing.Size(315, 21)
        Me.cb_Printer.TabIndex = 3
        '
        'lb_Printer
        '
        Me.lb_Printer.AutoSize = True
        Me.lb_Printer.Location = New System.Drawing.Point(12, 42)
        Me.lb_Printer.Name = "lb_Printer"
        Me.lb_Printer.Size = New System.Drawing.Size(37, 13)
        Me.lb_Printer.TabIndex = 2
        Me.lb_Printer.Text = "Printer"
        '
        'tbe_Date
        '
        Me.tbe_Date.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_Date.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.tbe_Date.Location = New System.Drawing.Point(108, 440)
        Me.tbe_Date.Name = "tbe_Date"
        Me.tbe_Date.Size = New System.Drawing.Size(315, 20)
        Me.tbe_Date.TabIndex = 33
        '
        'tbe_TelephoneNumber
        '
        Me.tbe_TelephoneNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_TelephoneNumber.Location = New System.Drawing.Point(108, 414)
        Me.tbe_TelephoneNumber.Name = "tbe_TelephoneNumber"
        Me.tbe_TelephoneNumber.Size = New System.Drawing.Size(315, 20)
        Me.tbe_TelephoneNumber.TabIndex = 31
        '
        'tbe_City
        '
        Me.tbe_City.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_City.Location = New System.Drawing.Point(183, 388)
        Me.tbe_City.Name = "tbe_City"
        Me.tbe_City.Size = New System.Drawing.Size(240, 20)
        Me.tbe_City.TabIndex = 29
        '
        'tbe_PostalCode
        '
        Me.tbe_PostalCode.Location = New System.Drawing.Point(108, 388)
        Me.tbe_PostalCode.Name = "tbe_PostalCode"
        Me.tbe_PostalCode.Size = New System.Drawing.Size(69, 20)
        Me.tbe_PostalCode.TabIndex = 28
        '
        'tbe_StreetAddress
        '
        Me.tbe_StreetAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_StreetAddress.Location = New System.Drawing.Point(108, 362)
        Me.tbe_StreetAddress.Name = "tbe_StreetAddress"
        Me.tbe_StreetAddress.Size = New System.Drawing.Size(315, 20)
        Me.tbe_StreetAddress.TabIndex = 26
        '
        'tbe_Name
        '
        Me.tbe_Name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_Name.Location = New System.Drawing.Point(108, 336)
        Me.tbe_Name.Name = "tbe_Name"
        Me.tbe_Name.Size = New System.Drawing.Size(315, 20)
        Me.tbe_Name.TabIndex = 24
        '
        'tbe_Department
        '
        Me.tbe_Department.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_Department.Location = New System.Drawing.Point(108, 257)
        Me.tbe_Department.Name = "tbe_Department"
        Me.tbe_Department.Size = New System.Drawing.Size(315, 20)
        Me.tbe_Department.TabIndex = 18
        '
        'tbe_CompanyName
        '
        Me.tbe_CompanyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_CompanyName.Location = New System.Drawing.Point(108, 231)
        Me.tbe_CompanyName.Name = "tbe_CompanyName"
        Me.tbe_CompanyName.Size = New System.Drawing.Size(315, 20)
        Me.tbe_CompanyName.TabIndex = 16
        '
        'lbe_Date
        '
        Me.lbe_Date.AutoSize = True
        Me.lbe_Date.Location = New System.Drawing.Point(12, 446)
        Me.lbe_Date.Name = "lbe_Date"
        Me.lbe_Date.Size = New System.Drawing.Size(41, 13)
        Me.lbe_Date.TabIndex = 32
        Me.lbe_Date.Text = "Datum:"
        '
        'lbe_TelephoneNumber
        '
        Me.lbe_TelephoneNumber.AutoSize = True
        Me.lbe_TelephoneNumber.Location = New System.Drawing.Point(12, 417)
        Me.lbe_TelephoneNumber.Name = "lbe_TelephoneNumber"
        Me.lbe_TelephoneNumber.Size = New System.Drawing.Size(51, 13)
        Me.lbe_TelephoneNumber.TabIndex = 30
        Me.lbe_TelephoneNumber.Text = "Tel. - Nr.:"
        '
        'lbe_PostalCode
        '
        Me.lbe_PostalCode.AutoSize = True
        Me.lbe_PostalCode.Location = New System.Drawing.Point(12, 391)
        Me.lbe_PostalCode.Name = "lbe_PostalCode"
        Me.lbe_PostalCode.Size = New System.Drawing.Size(55, 13)
        Me.lbe_PostalCode.TabIndex = 27
        Me.lbe_PostalCode.Text = "PLZ / Ort:"
        '
        'lbe_StreetAddress
        '
        Me.lbe_StreetAddress.AutoSize = True
        Me.lbe_StreetAddress.Location = New System.Drawing.Point(12, 365)
        Me.lbe_StreetAddress.Name = "lbe_StreetAddress"
        Me.lbe_StreetAddress.Size = New System.Drawing.Size(41, 13)
        Me.lbe_StreetAddress.TabIndex = 25
        Me.lbe_StreetAddress.Text = "Straße:"
        '
        'lbe_Name
        '
        Me.lbe_Name.AutoSize = True
        Me.lbe_Name.Location = New System.Drawing.Point(12, 339)
        Me.lbe_Name.Name = "lbe_Name"
        Me.lbe_Name.Size = New System.Drawing.Size(88, 13)
        Me.lbe_Name.TabIndex = 23
        Me.lbe_Name.Text = "Ansprechpartner:"
        '
        'lbe_Department
        '
        Me.lbe_Department.AutoSize = True
        Me.lbe_Department.Location = New System.Drawing.Point(12, 260)
        Me.lbe_Department.Name = "lbe_Department"
        Me.lbe_Department.Size = New System.Drawing.Size(54, 13)
        Me.lbe_Department.TabIndex = 17
        Me.lbe_Department.Text = "Abteilung:"
        '
        'lbe_CompanyName
        '
        Me.lbe_CompanyName.AutoSize = True
        Me.lbe_CompanyName.Location = New System.Drawing.Point(12, 234)
        Me.lbe_CompanyName.Name = "lbe_CompanyName"
        Me.lbe_CompanyName.Size = New System.Drawing.Size(35, 13)
        Me.lbe_CompanyName.TabIndex = 15
        Me.lbe_CompanyName.Text = "Firma:"
        '
        'btn_Settings
        '
        Me.btn_Settings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Settings.Location = New System.Drawing.Point(15, 479)
        Me.btn_Settings.Name = "btn_Settings"
        Me.btn_Settings.Size = New System.Drawing.Size(82, 23)
        Me.btn_Settings.TabIndex = 34
        Me.btn_Settings.Text = "Einstellungen"
        '
        'cb_ExcelMode
        '
        Me.cb_ExcelMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_ExcelMode.FormattingEnabled = True
        Me.cb_ExcelMode.Location = New System.Drawing.Point(108, 66)
        Me.cb_ExcelMode.Name = "cb_ExcelMode"
        Me.cb_ExcelMode.Size = New System.Drawing.Size(315, 21)
        Me.cb_ExcelMode.TabIndex = 5
        '
        'lb_ExcelMode
        '
        Me.lb_ExcelMode.AutoSize = True
        Me.lb_ExcelMode.Location = New System.Drawing.Point(12, 69)
        Me.lb_ExcelMode.Name = "lb_ExcelMode"
        Me.lb_ExcelMode.Size = New System.Drawing.Size(60, 13)
        Me.lb_ExcelMode.TabIndex = 4
        Me.lb_ExcelMode.Text = "ExcelMode"
        '
        'btn_Xml
        '
        Me.btn_Xml.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Xml.Location = New System.Drawing.Point(103, 479)
        Me.btn_Xml.Name = "btn_Xml"
        Me.btn_Xml.Size = New System.Drawing.Size(67, 23)
        Me.btn_Xml.TabIndex = 35
        Me.btn_Xml.Text = "Xml"
        '
        'btn_Names
        '
        Me.btn_Names.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Names.Location = New System.Drawing.Point(176, 479)
        Me.btn_Names.Name = "btn_Names"
        Me.btn_Names.Size = New System.Drawing.Size(67, 23)
        Me.btn_Names.TabIndex = 36
        Me.btn_Names.Text = "Names"
        '
        'tbe_Office
        '
        Me.tbe_Office.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_Office.Location = New System.Drawing.Point(108, 283)
        Me.tbe_Office.Name = "tbe_Office"
        Me.tbe_Office.Size = New System.Drawing.Size(315, 20)
        Me.tbe_Office.TabIndex = 20
        '
        'lbe_Office
        '
        Me.lbe_Office.AutoSize = True
        Me.lbe_Office.Location = New System.Drawing.Point(12, 286)
        Me.lbe_Office.Name = "lbe_Office"
        Me.lbe_Office.Size = New System.Drawing.Size(32, 13)
        Me.lbe_Office.TabIndex = 19
        Me.lbe_Office.Text = "Büro:"
        '
        'cb_Garage
        '
        Me.cb_Garage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cb_Garage.FormattingEnabled = True
        Me.cb_Garage.Location = New System.Drawing.Point(108, 120)
        Me.cb_Garage.Name = "cb_Garage"
        Me.cb_Garage.Size = New System.Drawing.Size(315, 21)
        Me.cb_Garage.TabIndex = 9
        '
        'lb_Garage
        '
        Me.lb_Garage.AutoSize = True
        Me.lb_Garage.Location = New System.Drawing.Point(12, 123)
        Me.lb_Garage.Name = "lb_Garage"
        Me.lb_Garage.Size = New System.Drawing.Size(53, 13)
        Me.lb_Garage.TabIndex = 8
        Me.lb_Garage.Text = "Werkstatt"
        '
        'tbe_Accounts
        '
        Me.tbe_Accounts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbe_Accounts.Location = New System.Drawing.Point(108, 310)
        Me.tbe_Accounts.Name = "tbe_Accounts"
        Me.tbe_Accounts.Size = New System.Drawing.Size(315, 20)
        Me.tbe_Accounts.TabIndex = 22
        '
        'lbe_Accounts
        '
        Me.lbe_Accounts.AutoSize = True
        Me.lbe_Accounts.Location = New System.Drawing.Point(12, 313)
        Me.lbe_Accounts.Name = "lbe_Accounts"
        Me.lbe_Accounts.Size = New System.Drawing.Size(67, 13)
        Me.lbe_Accounts.TabIndex = 21
        Me.lbe_Accounts.Text = "Kostenstelle:"
        '
        'dlgXls
        '
        Me.AcceptButton = Me.btn_Search
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 517)
        Me.Controls.Add(Me.tbe_Accounts)
        Me.Controls.Add(Me.lbe_Accounts)
        Me.Controls.Add(Me.cb_Garage)
        Me.Controls.Add(Me.lb_Garage)
        Me.Controls.Add(Me.tbe_Office)
        Me.Controls.Add(Me.lbe_Office)
        Me.Controls.Add(Me.btn_Names)
        Me.Controls.Add(Me.btn_Xml)
        Me.Controls.Add(Me.cb_ExcelMode)
        Me.Controls.Add(Me.lb_ExcelMode)
        Me.Controls.Add(Me.btn_Settings)
        Me.Controls.Add(Me.tbe_Date)
        Me.Controls.Add(Me.tbe_TelephoneNumber)
        Me.Controls.Add(Me.tbe_City)
        Me.Controls.Add(Me.tbe_PostalCode)
        Me.Controls.Add(Me.tbe_StreetAddress)
        Me.Controls.Add(Me.tbe_Name)
        Me.Controls.Add(Me.tbe_Department)
        Me.Controls.Add(Me.tbe_CompanyName)
        Me.Controls.Add(Me.lbe_Date)
        Me.Controls.Add(Me.lbe_TelephoneNumber)
        Me.Controls.Add(Me.lbe_PostalCode)
        Me.Controls.Add(Me.lbe_StreetAddress)
        Me.Controls.Add(Me.lbe_Name)
        Me.Controls.Add(Me.lbe_Department)
        Me.Controls.Add(Me.lbe_CompanyName)
        Me.Controls.Add(Me.cb_Printer)
        Me.Controls.Add(Me.lb_Printer)
        Me.Controls.Add(Me.cb_Uid)
        Me.Controls.Add(Me.lb_Uid)
        Me.Controls.Add(Me.cb_Address)
        Me.Controls.Add(Me.btn_Search)
        Me.Controls.Add(Me.tb_Search)
        Me.Controls.Add(Me.lb_Search)
        Me.Controls.Add(Me.cb_AddressMode)
        Me.Controls.Add(Me.cb_Tpl)
        Me.Controls.Add(Me.lb_tpl)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgXls"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "dlgXls"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lb_tpl As System.Windows.Forms.Label
    Friend WithEvents cb_Tpl As System.Windows.Forms.ComboBox
    Friend WithEvents cb_AddressMode As System.Windows.Forms.ComboBox
    Friend WithEvents lb_Search As System.Windows.Forms.Label
    Friend WithEvents tb_Search As System.Windows.Forms.TextBox
    Friend WithEvents btn_Search As System.Windows.Forms.Button
    Friend WithEvents cb_Address As System.Windows.Forms.ComboBox
    Friend WithEvents cb_Uid As System.Windows.Forms.ComboBox
    Friend WithEvents lb_Uid As System.Windows.Forms.Label
    Friend WithEvents cb_Printer As System.Windows.Forms.ComboBox
    Friend WithEvents lb_Printer As System.Windows.Forms.Label
    Friend WithEvents tbe_Date As System.Windows.Forms.DateTimePicker
    Friend WithEvents tbe_TelephoneNumber As System.Windows.Forms.TextBox
    Friend WithEvents tbe_City As System.Windows.Forms.TextBox
    Friend WithEvents tbe_PostalCode As System.Windows.Forms.TextBox
    Friend WithEvents tbe_StreetAddress As System.Windows.Forms.TextBox
    Friend WithEvents tbe_Name As System.Windows.Forms.TextBox
    Friend WithEvents tbe_Department As System.Windows.Forms.TextBox
    Friend WithEvents tbe_CompanyName As System.Windows.Forms.TextBox
    Friend WithEvents lbe_Date As System.Windows.Forms.Label
    Friend WithEvents lbe_TelephoneNumber As System.Windows.Forms.Label
    Friend WithEvents lbe_PostalCode As System.Windows.Forms.Label
    Friend WithEvents lbe_StreetAddress As System.Windows.Forms.Label
    Friend WithEvents lbe_Name As System.Windows.Forms.Label
    Friend WithEvents lbe_Department As System.Windows.Forms.Label
    Friend WithEvents lbe_CompanyName As System.Windows.Forms.Label
    Friend WithEvents btn_Settings As System.Windows.Forms.Button
    Friend WithEvents cb_ExcelMode As System.Windows.Forms.ComboBox
    Friend WithEvents lb_ExcelMode As System.Windows.Forms.Label
    Friend WithEvents btn_Xml As System.Windows.Forms.Button
    Friend WithEvents btn_Names As System.Windows.Forms.Button
    Friend WithEvents tbe_Office As System.Windows.Forms.TextBox
    Friend WithEvents lbe_Office As System.Windows.Forms.Label
    Friend WithEvents cb_Garage As System.Windows.Forms.ComboBox
    Friend WithEvents lb_Garage As System.Windows.Forms.Label
    Friend WithEvents tbe_Accounts As System.Windows.Forms.TextBox
    Friend WithEvents lbe_Accounts As System.Windows.Forms.Label
End Class
End Namespace
