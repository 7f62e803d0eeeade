Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Filter from/to on one grid column (frmData, dlgData): Value1 is the lower bound, Value2 the upper
''' bound, each Nothing when left empty; CheckBox1 clears all other filters first.
''' </summary>
Public Class dlgFilterRow
  Inherits dlgFields

  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
  Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
  Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox

  Public Property dbDc As BrariTro.BrariTroCls
  Public Property Caption As String = ""
  Public Property DataField As String = ""
  ''' <summary>
  ''' For String, or for Nothing, the bounds stay as text. Any other type is converted in ToValue.
  ''' </summary>
  Public Property DataType As System.Type = GetType(String)
  ''' <summary>
  ''' A value of 0 or less leaves the text boxes' own length limit unchanged.
  ''' </summary>
  Public Property MaxLength As Integer
  ''' <summary>
  ''' On Load, only Value1 is copied into TextBox1.
  ''' </summary>
  Public Property Value1 As Object
  Public Property Value2 As Object

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.TextBox1 = New System.Windows.Forms.TextBox() With {.Name = "TextBox1"}
    Me.TextBox2 = New System.Windows.Forms.TextBox() With {.Name = "TextBox2"}
    Me.CheckBox1 = New System.Windows.Forms.CheckBox() With {.Name = "CheckBox1", .Text = "Andere Filter entfernen", .AutoSize = True}
    AddRow("Von", Me.TextBox1)
    AddRow("Bis", Me.TextBox2)
    AddRow(Nothing, Me.CheckBox1)
    Me.ClientSize = New System.Drawing.Size(420, 130)
    Me.Name = "dlgFilterRow"
  End Sub

  Private Sub dlgFilterRow_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      ' The caption follows the localized title in brackets, for example "... - [Datum]".
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Filter") & " - [" & Caption & "]"
      If MaxLength > 0 Then
        TextBox1.MaxLength = MaxLength
        TextBox2.MaxLength = MaxLength
      End If
      If Value1 IsNot Nothing Then TextBox1.Text = Value1.ToString
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>Each bound is converted to the column's type; a value that does not convert keeps the dialog open.</summary>
  Protected Overrides Function Accept() As Boolean
    Try
      ' Value1 is assigned before TextBox2 is converted. If the upper bound fails, Value1 is
      ' therefore already updated while the dialog stays open.
      Value1 = ToValue(TextBox1.Text)
      Value2 = ToValue(TextBox2.Text)
      Return True
    Catch ex As Exception
      ' Only the message text is shown, for example when "abc" cannot become an Integer.
      MelneNor.MyMsgBox.Show(ex.Message, MsgBoxStyle.Information)
      Return False
    End Try
  End Function

  Private Function ToValue(strText As String) As Object
    ' An empty box leaves that side unbounded. The text is not trimmed, so " " is not empty and
    ' gets converted.
    If strText.Length = 0 Then Return Nothing
    If DataType Is Nothing OrElse DataType Is GetType(String) Then Return strText
    ' Convert.ChangeType parses with the current culture. For example, "3,5" becomes 3.5 as a
    ' Double under a German culture, and text that does not parse throws, which Accept catches.
    Return Convert.ChangeType(strText, DataType)
  End Function

End Class

''' <summary>The pre-filter of frmData's data load: off, the last X days, the last X or the first X rows.</summary>
Public Class dlgPreFilter
  Inherits dlgFields

  Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
  Friend WithEvents NumericXDaysAgo As System.Windows.Forms.NumericUpDown
  Friend WithEvents NumericLastX As System.Windows.Forms.NumericUpDown
  Friend WithEvents NumericFirtsX As System.Windows.Forms.NumericUpDown

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ComboBox1 = New System.Windows.Forms.ComboBox() With {.Name = "ComboBox1", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.NumericXDaysAgo = New System.Windows.Forms.NumericUpDown() With {.Name = "NumericXDaysAgo", .Maximum = 100000}
    Me.NumericLastX = New System.Windows.Forms.NumericUpDown() With {.Name = "NumericLastX", .Maximum = Integer.MaxValue}
    Me.NumericFirtsX = New System.Windows.Forms.NumericUpDown() With {.Name = "NumericFirtsX", .Maximum = Integer.MaxValue}
    Me.ComboBox1.Items.AddRange([Enum].GetNames(GetType(clsPGAllUsersSettings.enumPreFilter)))
    AddRow("PreFilter", Me.ComboBox1)
    AddRow("XDaysAgo", Me.NumericXDaysAgo)
    AddRow("LastX", Me.NumericLastX)
    AddRow("FirtsX", Me.NumericFirtsX)
    Me.ClientSize = New System.Drawing.Size(360, 170)
    Me.Name = "dlgPreFilter"
    Me.Text = "PreFilter"
  End Sub

  Public Property PreFilterMode As clsPGAllUsersSettings.enumPreFilter
    Get
      ' With nothing selected, the parse gets Nothing and throws, so the caller must set
      ' PreFilterMode before reading it.
      Return CType([Enum].Parse(GetType(clsPGAllUsersSettings.enumPreFilter), CStr(ComboBox1.SelectedItem)), clsPGAllUsersSettings.enumPreFilter)
    End Get
    Set(value As clsPGAllUsersSettings.enumPreFilter)
      ComboBox1.SelectedItem = value.ToString
    End Set
  End Property
  Public Property PreFilterXDaysAgo As Integer
    Get
      Return CInt(NumericXDaysAgo.Value)
    End Get
    Set(value As Integer)
      ' Negative values are raised to 0, the control's Minimum. A value above Maximum still
      ' throws, for example setting XDaysAgo to 200000.
      NumericXDaysAgo.Value = Math.Max(0, value)
    End Set
  End Property
  Public Property PreFilterLastX As Integer
    Get
      Return CInt(NumericLastX.Value)
    End Get
    Set(value As Integer)
      NumericLastX.Value = Math.Max(0, value)
    End Set
  End Property
  Public Property PreFilterFirtsX As Integer
    Get
      Return CInt(NumericFirtsX.Value)
    End Get
    Set(value As Integer)
      NumericFirtsX.Value = Math.Max(0, value)
    End Set
  End Property

  Private Sub dlgPreFilter_Load(sender As Object, e As EventArgs) Handles Me.Load
    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Vorfilter")
  End Sub

End Class

''' <summary>
''' Settings of ctlFilterOverColumns: wildcards, the column mode (0 visible strings, 1 visible,
''' 2 strings, 3 all, 4 the listed columns) and the column keys of the list (one a line).
''' </summary>
Public Class dlgFilterOverColumns
  Inherits dlgFields

  Friend WithEvents ComboWildcard As System.Windows.Forms.ComboBox
  Friend WithEvents ComboMode As System.Windows.Forms.ComboBox
  Friend WithEvents TextColumns As System.Windows.Forms.TextBox

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ComboWildcard = New System.Windows.Forms.ComboBox() With {.Name = "ComboWildcard", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.ComboMode = New System.Windows.Forms.ComboBox() With {.Name = "ComboMode", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.TextColumns = New System.Windows.Forms.TextBox() With {.Name = "TextColumns", .Multiline = True, .ScrollBars = System.Windows.Forms.ScrollBars.Vertical, .Height = 120}
    Me.ComboWildcard.Items.AddRange([Enum].GetNames(GetType(clsPGAllUsersSettings.enumFilterRowWildcard)))
    Me.ComboMode.Items.AddRange(New Object() {"0 - Visible String-Columns", "1 - Visible Columns", "2 - String-Columns", "3 - All-Columns", "4 - CustomList"})
    AddRow("Wildcard", Me.ComboWildcard)
    AddRow("Mode", Me.ComboMode)
    AddRow("CustomList", Me.TextColumns)
    Me.ClientSize = New System.Drawing.Size(400, 230)
    Me.Name = "dlgFilterOverColumns"
    Me.Text = "Filter"
  End Sub

  Public Property FilterWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard
    Get
      ' As with PreFilterMode, reading this with no selection throws.
      Return CType([Enum].Parse(GetType(clsPGAllUsersSettings.enumFilterRowWildcard), CStr(ComboWildcard.SelectedItem)), clsPGAllUsersSettings.enumFilterRowWildcard)
    End Get
    Set(value As clsPGAllUsersSettings.enumFilterRowWildcard)
      ComboWildcard.SelectedItem = value.ToString
    End Set
  End Property
  Public Property FilterMode As Integer
    Get
      ' Returns -1 when nothing is selected.
      Return ComboMode.SelectedIndex
    End Get
    Set(value As Integer)
      ' Out-of-range values are clamped: 7 becomes 4 and -2 becomes 0.
      ComboMode.SelectedIndex = Math.Min(Math.Max(value, 0), ComboMode.Items.Count - 1)
    End Set
  End Property
  Public Property FilterColumns As List(Of String)
    Get
      ' Lines are trimmed and blank lines dropped, so " Name ", "", "Id" yields Name and Id.
      Return TextColumns.Lines.Select(Function(s) s.Trim).Where(Function(s) s.Length > 0).ToList
    End Get
    Set(value As List(Of String))
      If value Is Nothing Then TextColumns.Text = "" Else TextColumns.Lines = value.ToArray
    End Set
  End Property

End Class

''' <summary>
''' Modeless editor of ctlFilesFilter's filter groups (Ds: groups, and their entries as child rows).
''' While it is open, ctlFilesFilter adds the selected tree nodes to the active group; OK applies.
''' </summary>
Public Class dlgFilesFilter
  Inherits dlgFields

  Friend WithEvents UltraGrid1 As UltraGrid
  Public pCtlFiles As ctlFiles = Nothing
  Private _Ds As clsDsFilesFilter

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.UltraGrid1 = New UltraGrid() With {.Name = "UltraGrid1", .Height = 260}
    AddRow(Nothing, Me.UltraGrid1)
    Me.ClientSize = New System.Drawing.Size(460, 320)
    Me.Name = "dlgFilesFilter"
    Me.ShowInTaskbar = False
    Me.Text = "Filter"
  End Sub

  Public Property Ds As clsDsFilesFilter
    Get
      Return _Ds
    End Get
    Set(value As clsDsFilesFilter)
      _Ds = value
      ' The whole DataSet is bound. DataMember then names its first table, the groups, as the root
      ' of the grid.
      UltraGrid1.DataSource = value
      If value IsNot Nothing Then UltraGrid1.DataMember = value.Tables(0).TableName
    End Set
  End Property

  Private Sub dlgFilesFilter_Load(sender As Object, e As EventArgs) Handles Me.Load
    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Filter")
  End Sub

End Class
