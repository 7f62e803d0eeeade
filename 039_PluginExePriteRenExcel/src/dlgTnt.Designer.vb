<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgTnt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tb_Special = New System.Windows.Forms.TextBox()
        Me.tb_Description = New System.Windows.Forms.TextBox()
        Me.tb_Shipping_Date = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tb_Delivery_Address_06 = New System.Windows.Forms.TextBox()
        Me.tb_Delivery_Address_07 = New System.Windows.Forms.TextBox()
        Me.tb_Delivery_Address_05 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tb_Delivery_Address_04 = New System.Windows.Forms.TextBox()
        Me.tb_Delivery_Address_03 = New System.Windows.Forms.TextBox()
        Me.tb_Delivery_Address_02 = New System.Windows.Forms.TextBox()
        Me.tb_Delivery_Address_01 = New System.Windows.Forms.TextBox()
        Me.tb_MRN = New System.Windows.Forms.TextBox()
        Me.tb_Customer_Ref = New System.Windows.Forms.TextBox()
        Me.tb_Sender_06 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_05 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_04 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_03 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_02 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_01 = New System.Windows.Forms.TextBox()
        Me.tb_Sender_Account = New System.Windows.Forms.TextBox()
        Me.btn_Search = New System.Windows.Forms.Button()
        Me.tb_Search = New System.Windows.Forms.TextBox()
        Me.cb_Address = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(561, 545)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 2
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
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(12, 548)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Einstellungen"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.tb_Special)
        Me.Panel1.Controls.Add(Me.tb_Description)
        Me.Panel1.Controls.Add(Me.tb_Shipping_Date)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_06)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_07)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_05)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_04)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_03)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_02)
        Me.Panel1.Controls.Add(Me.tb_Delivery_Address_01)
        Me.Panel1.Controls.Add(Me.tb_MRN)
        Me.Panel1.Controls.Add(Me.tb_Customer_Ref)
        Me.Panel1.Controls.Add(Me.tb_Sender_06)
        Me.Panel1.Controls.Add(Me.tb_Sender_05)
        Me.Panel1.Controls.Add(Me.tb_Sender_04)
        Me.Panel1.Controls.Add(Me.tb_Sender_03)
        Me.Panel1.Controls.Add(Me.tb_Sender_02)
        Me.Panel1.Controls.Add(Me.tb_Sender_01)
        Me.Panel1.Controls.Add(Me.tb_Sender_Account)
        Me.Panel1.Controls.Add(Me.btn_Search)
        Me.Panel1.Controls.Add(Me.tb_Search)
        Me.Panel1.Controls.Add(Me.cb_Address)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(698, 524)
        Me.Panel1.TabIndex = 0
        '
        'tb_Special
        '
        Me.tb_Special.Location = New System.Drawing.Point(3, 494)
        Me.tb_Special.Name = "tb_Special"
        Me.tb_Special.Size = New System.Drawing.Size(332, 20)
        Me.tb_Special.TabIndex = 33
        '
        'tb_Description
        '
        Me.tb_Description.Location = New System.Drawing.Point(360, 229)
        Me.tb_Description.Name = "tb_Description"
        Me.tb_Description.Size = New System.Drawing.Size(329, 20)
        Me.tb_Description.TabIndex = 21
        '
        'tb_Shipping_Date
        '
        Me.tb_Shipping_Date.Location = New System.Drawing.Point(592, 203)
        Me.tb_Shipping_Date.Name = "tb_Shipping_Date"
        Me.tb_Shipping_Date.Size = New System.Drawing.Size(97, 20)
        Me.tb_Shipping_Date.TabIndex = 20
        Me.tb_Shipping_Date.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(495, 206)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(91, 13)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Shipping Date:"
        Me.Label11.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(357, 206)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(128, 13)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Description Of Goods"
        Me.Label12.Visible = False
        '
        'tb_Delivery_Address_06
        '
        Me.tb_Delivery_Address_06.Location = New System.Drawing.Point(74, 411)
        Me.tb_Delivery_Address_06.Name = "tb_Delivery_Address_06"
        Me.tb_Delivery_Address_06.Size = New System.Drawing.Size(261, 20)
        Me.tb_Delivery_Address_06.TabIndex = 29
        '
        'tb_Delivery_Address_07
        '
        Me.tb_Delivery_Address_07.Location = New System.Drawing.Point(74, 437)
        Me.tb_Delivery_Address_07.Name = "tb_Delivery_Address_07"
        Me.tb_Delivery_Address_07.Size = New System.Drawing.Size(261, 20)
        Me.tb_Delivery_Address_07.TabIndex = 31
        '
        'tb_Delivery_Address_05
        '
        Me.tb_Delivery_Address_05.Location = New System.Drawing.Point(74, 385)
        Me.tb_Delivery_Address_05.Name = "tb_Delivery_Address_05"
        Me.tb_Delivery_Address_05.Size = New System.Drawing.Size(261, 20)
        Me.tb_Delivery_Address_05.TabIndex = 28
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 440)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 13)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "Tel:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 388)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Conntact:"
        '
        'tb_Delivery_Address_04
        '
        Me.tb_Delivery_Address_04.Location = New System.Drawing.Point(3, 359)
        Me.tb_Delivery_Address_04.Name = "tb_Delivery_Address_04"
        Me.tb_Delivery_Address_04.Size = New System.Drawing.Size(332, 20)
        Me.tb_Delivery_Address_04.TabIndex = 26
        '
        'tb_Delivery_Address_03
        '
        Me.tb_Delivery_Address_03.Location = New System.Drawing.Point(3, 333)
        Me.tb_Delivery_Address_03.Name = "tb_Delivery_Address_03"
        Me.tb_Delivery_Address_03.Size = New System.Drawing.Size(332, 20)
        Me.tb_Delivery_Address_03.TabIndex = 25
        '
        'tb_Delivery_Address_02
        '
        Me.tb_Delivery_Address_02.Location = New System.Drawing.Point(3, 307)
        Me.tb_Delivery_Address_02.Name = "tb_Delivery_Address_02"
        Me.tb_Delivery_Address_02.Size = New System.Drawing.Size(332, 20)
        Me.tb_Delivery_Address_02.TabIndex = 24
        '
        'tb_Delivery_Address_01
        '
        Me.tb_Delivery_Address_01.Location = New System.Drawing.Point(3, 281)
        Me.tb_Delivery_Address_01.Name = "tb_Delivery_Address_01"
        Me.tb_Delivery_Address_01.Size = New System.Drawing.Size(332, 20)
        Me.tb_Delivery_Address_01.TabIndex = 23
        '
        'tb_MRN
        '
        Me.tb_MRN.Location = New System.Drawing.Point(450, 163)
        Me.tb_MRN.Name = "tb_MRN"
        Me.tb_MRN.Size = New System.Drawing.Size(239, 20)
        Me.tb_MRN.TabIndex = 14
        '
        'tb_Customer_Ref
        '
        Me.tb_Customer_Ref.Location = New System.Drawing.Point(450, 137)
        Me.tb_Customer_Ref.Name = "tb_Customer_Ref"
        Me.tb_Customer_Ref.Size = New System.Drawing.Size(239, 20)
        Me.tb_Customer_Ref.TabIndex = 12
        '
        'tb_Sender_06
        '
        Me.tb_Sender_06.Location = New System.Drawing.Point(71, 163)
        Me.tb_Sender_06.Name = "tb_Sender_06"
        Me.tb_Sender_06.Size = New System.Drawing.Size(264, 20)
        Me.tb_Sender_06.TabIndex = 10
        '
        'tb_Sender_05
        '
        Me.tb_Sender_05.Location = New System.Drawing.Point(71, 137)
        Me.tb_Sender_05.Name = "tb_Sender_05"
        Me.tb_Sender_05.Size = New System.Drawing.Size(264, 20)
        Me.tb_Sender_05.TabIndex = 8
        '
        'tb_Sender_04
        '
        Me.tb_Sender_04.Location = New System.Drawing.Point(3, 114)
        Me.tb_Sender_04.Name = "tb_Sender_04"
        Me.tb_Sender_04.Size = New System.Drawing.Size(332, 20)
        Me.tb_Sender_04.TabIndex = 6
        '
        'tb_Sender_03
        '
        Me.tb_Sender_03.Location = New System.Drawing.Point(3, 88)
        Me.tb_Sender_03.Name = "tb_Sender_03"
        Me.tb_Sender_03.Size = New System.Drawing.Size(332, 20)
        Me.tb_Sender_03.TabIndex = 5
        '
        'tb_Sender_02
        '
        Me.tb_Sender_02.Location = New System.Drawing.Point(3, 62)
        Me.tb_Sender_02.Name = "tb_Sender_02"
        Me.tb_Sender_02.Size = New System.Drawing.Size(332, 20)
        Me.tb_Sender_02.TabIndex = 4
        '
        'tb_Sender_01
        '
        Me.tb_Sender_01.Location = New System.Drawing.Point(3, 36)
        Me.tb_Sender_01.Name = "tb_Sender_01"
        Me.tb_Sender_01.Size = New System.Drawing.Size(332, 20)
        Me.tb_Sender_01.TabIndex = 3
        '
        'tb_Sender_Account
        '
        Me.tb_Sender_Account.Location = New System.Drawing.Point(238, 10)
        Me.tb_Sender_Account.Name = "tb_Sender_Account"
        Me.tb_Sender_Account.Size = New System.Drawing.Size(97, 20)
        Me.tb_Sender_Account.TabIndex = 2
        '
        'btn_Search
        '
        Me.btn_Search.Location = New System.Drawing.Point(303, 228)
        Me.btn_Search.Name = "btn_Search"
        Me.btn_Search.Size = New System.Drawing.Size(32, 20)
        Me.btn_Search.TabIndex = 17
        Me.btn_Search.Text = "..."
        Me.btn_Search.UseVisualStyleBackColor = True
        '
        'tb_Search
        '
        Me.tb_Search.Location = New System.Drawing.Point(3, 229)
        Me.tb_Search.Name = "tb_Search"
        Me.tb_Search.Size = New System.Drawing.Size(297, 20)
        Me.tb_Search.TabIndex = 16
        '
        'cb_Address
        '
        Me.cb_Address.FormattingEnabled = True
        Me.cb_Address.Location = New System.Drawing.Point(3, 254)
        Me.cb_Address.Name = "cb_Address"
        Me.cb_Address.Size = New System.Drawing.Size(332, 21)
        Me.cb_Address.TabIndex = 22
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 478)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(169, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Special Delivery Instructions"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 206)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(102, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Delivery Address"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(357, 163)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "MRN:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(357, 137)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Customer Ref:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 166)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Tel:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 140)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Conntact:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(174, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Account:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Sender"
        '
        'dlgTnt
        '
        Me.AcceptButton = Me.btn_Search
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(719, 586)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgTnt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "dlgTnt"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tb_Special As System.Windows.Forms.TextBox
    Friend WithEvents tb_Description As System.Windows.Forms.TextBox
    Friend WithEvents tb_Shipping_Date As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tb_Delivery_Address_06 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Delivery_Address_07 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Delivery_Address_05 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tb_Delivery_Address_04 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Delivery_Address_03 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Delivery_Address_02 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Delivery_Address_01 As System.Windows.Forms.TextBox
    Friend WithEvents tb_MRN As System.Windows.Forms.TextBox
    Friend WithEvents tb_Customer_Ref As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_06 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_05 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_04 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_03 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_02 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_01 As System.Windows.Forms.TextBox
    Friend WithEvents tb_Sender_Account As System.Windows.Forms.TextBox
    Friend WithEvents btn_Search As System.Windows.Forms.Button
    Friend WithEvents tb_Search As System.Windows.Forms.TextBox
    Friend WithEvents cb_Address As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
