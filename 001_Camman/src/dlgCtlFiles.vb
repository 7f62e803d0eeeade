Imports JalleLia

''' <summary>
''' Zip the selected files of ctlFiles: the zip file name and the numbered version subfolder below
''' ZipDirJob.
''' </summary>
Public Class dlgZip
  Inherits dlgFields

  Friend WithEvents TextBoxZipFileName As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxZipSubDir As System.Windows.Forms.TextBox
  Friend WithEvents LabelDir As System.Windows.Forms.Label

  Public Property ZipDirJob As String = ""
  Public Property DirTypeJob As EnumCamDirType

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.LabelDir = New System.Windows.Forms.Label() With {.Name = "LabelDir", .AutoSize = True}
    Me.TextBoxZipFileName = New System.Windows.Forms.TextBox() With {.Name = "TextBoxZipFileName"}
    Me.TextBoxZipSubDir = New System.Windows.Forms.TextBox() With {.Name = "TextBoxZipSubDir"}
    AddRow("Dir", Me.LabelDir)
    AddRow("Zip", Me.TextBoxZipFileName)
    AddRow("SubDir", Me.TextBoxZipSubDir)
    Me.ClientSize = New System.Drawing.Size(460, 130)
    Me.Name = "dlgZip"
    Me.Text = "Zip"
  End Sub

  Public Property ZipFileName As String
    Get
      Return TextBoxZipFileName.Text.Trim
    End Get
    Set(value As String)
      TextBoxZipFileName.Text = value
    End Set
  End Property
  Public Property ZipSubDir As String
    Get
      Return TextBoxZipSubDir.Text.Trim
    End Get
    Set(value As String)
      TextBoxZipSubDir.Text = value
    End Set
  End Property

  Private Sub dlgZip_Load(sender As Object, e As EventArgs) Handles Me.Load
    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Zip")
    LabelDir.Text = ZipDirJob
  End Sub

  ''' <summary>The names become a path: empty or invalid names keep the dialog open.</summary>
  Protected Overrides Function Accept() As Boolean
    Return ZipFileName.Length > 0 AndAlso ZipFileName.IndexOfAny(IO.Path.GetInvalidFileNameChars) = -1 AndAlso
           ZipSubDir.IndexOfAny(IO.Path.GetInvalidFileNameChars) = -1
  End Function

End Class

''' <summary>
''' Start a program with a file in a folder of ctlFiles: _Dt holds the programs configured for the
''' folder (Dir, SubDir, DirSubDir, Exe, IsMachine, Tpl, Ext, IsPepsCall). After OK the chosen program
''' is in _Exe/_IsMachine/_IsPepsCall, the subfolder in _SubDir and the file name in _Filename;
''' ComboBox1 copies nothing (0), the folder (1) or the full path (2) to the clipboard.
''' </summary>
Public Class dlgCtlFileDirPcDir
  Inherits dlgFields

  Friend WithEvents ComboBoxExe As System.Windows.Forms.ComboBox
  Friend WithEvents TextBoxFilename As System.Windows.Forms.TextBox
  Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

  Public _Dt As DataTable
  Public _FilenameOrg As String = ""
  Public _DirType As EnumCamDirType
  Public _IsSubDir As Boolean
  Public _SubDir As String = ""
  Public _Filename As String = ""
  Public _Exe As String = ""
  Public _IsMachine As Boolean
  Public _IsPepsCall As Boolean
  Public _IsMultiProgramCallFilename As Boolean

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ComboBoxExe = New System.Windows.Forms.ComboBox() With {.Name = "ComboBoxExe", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.TextBoxFilename = New System.Windows.Forms.TextBox() With {.Name = "TextBoxFilename"}
    Me.ComboBox1 = New System.Windows.Forms.ComboBox() With {.Name = "ComboBox1", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.ComboBox1.Items.AddRange(New Object() {"-", "Clipboard: Dir", "Clipboard: Path"})
    AddRow("Exe", Me.ComboBoxExe)
    AddRow("Filename", Me.TextBoxFilename)
    AddRow("", Me.ComboBox1)
    Me.ClientSize = New System.Drawing.Size(520, 130)
    Me.Name = "dlgCtlFileDirPcDir"
  End Sub

  Private Sub dlgCtlFileDirPcDir_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      For Each dr As DataRow In _Dt.Rows
        ComboBoxExe.Items.Add(String.Format("{0}  [{1}]  {2}", dr("Exe"), clsGlobal.NZ(dr("SubDir"), ""), clsGlobal.NZ(dr("Ext"), "")))
      Next
      ComboBox1.SelectedIndex = 0
      If ComboBoxExe.Items.Count > 0 Then ComboBoxExe.SelectedIndex = 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>The file name proposed is the record's name with the program's extension (Ext "*.nc" gives ".nc").</summary>
  Private Sub ComboBoxExe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxExe.SelectedIndexChanged
    If ComboBoxExe.SelectedIndex < 0 Then Exit Sub
    Dim dr As DataRow = _Dt.Rows(ComboBoxExe.SelectedIndex)
    TextBoxFilename.Text = _FilenameOrg & CStr(clsGlobal.NZ(dr("Ext"), "")).Replace("*", "")
  End Sub

  Protected Overrides Function Accept() As Boolean
    If ComboBoxExe.SelectedIndex < 0 OrElse TextBoxFilename.Text.Trim.Length = 0 Then Return False
    Dim dr As DataRow = _Dt.Rows(ComboBoxExe.SelectedIndex)
    _Exe = CStr(dr("Exe"))
    _IsMachine = CBool(clsGlobal.NZ(dr("IsMachine"), False))
    _IsPepsCall = CBool(clsGlobal.NZ(dr("IsPepsCall"), False))
    ' A folder matched as folder plus subfolder already contains the subfolder.
    _SubDir = If(_IsSubDir, "", CStr(clsGlobal.NZ(dr("SubDir"), "")))
    _Filename = TextBoxFilename.Text.Trim
    Return True
  End Function

End Class

''' <summary>
''' Start a program with a file of ctlFiles: _Dt holds the programs configured for the file's folder
''' and extension; after OK the chosen one is in _Exe/_IsMachine/_IsPepsCall. ComboBox1 as in
''' dlgCtlFileDirPcDir.
''' </summary>
Public Class dlgCtlFileDirPcFile
  Inherits dlgFields

  Friend WithEvents ComboBoxExe As System.Windows.Forms.ComboBox
  Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

  Public _Dt As DataTable
  Public _Exe As String = ""
  Public _IsMachine As Boolean
  Public _IsPepsCall As Boolean

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ComboBoxExe = New System.Windows.Forms.ComboBox() With {.Name = "ComboBoxExe", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.ComboBox1 = New System.Windows.Forms.ComboBox() With {.Name = "ComboBox1", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.ComboBox1.Items.AddRange(New Object() {"-", "Clipboard: Dir", "Clipboard: Path"})
    AddRow("Exe", Me.ComboBoxExe)
    AddRow("", Me.ComboBox1)
    Me.ClientSize = New System.Drawing.Size(520, 100)
    Me.Name = "dlgCtlFileDirPcFile"
  End Sub

  Private Sub dlgCtlFileDirPcFile_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      For Each dr As DataRow In _Dt.Rows
        ComboBoxExe.Items.Add(String.Format("{0}  {1}", dr("Exe"), clsGlobal.NZ(dr("Ext"), "")))
      Next
      ComboBox1.SelectedIndex = 0
      If ComboBoxExe.Items.Count > 0 Then ComboBoxExe.SelectedIndex = 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Protected Overrides Function Accept() As Boolean
    If ComboBoxExe.SelectedIndex < 0 Then Return False
    Dim dr As DataRow = _Dt.Rows(ComboBoxExe.SelectedIndex)
    _Exe = CStr(dr("Exe"))
    _IsMachine = CBool(clsGlobal.NZ(dr("IsMachine"), False))
    _IsPepsCall = CBool(clsGlobal.NZ(dr("IsPepsCall"), False))
    Return True
  End Function

End Class
