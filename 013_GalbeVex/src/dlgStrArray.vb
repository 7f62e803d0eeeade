' Lets the user edit a set of strings as rows of a one-column Infragistics grid. The first
' constructor takes one separated string; the second takes a list plus a mode. Load fills a
' DataTable from whichever was given and binds it. OK copies the rows back into EditValues and
' into EditText joined with the separator. In list modes each cell gets an edit button that opens
' a folder browser or, for nested string lists, another instance of this dialog in string mode.
' Callers read EditText or EditValues after ShowDialog returns OK.
Imports System.Windows.Forms
Imports System.Drawing
Imports MelneNorResources

Public Class dlgStrArray

  Private _EditCaption As String = ""
  Private _EditText As String = ""
  Private _EditSeparator As String = ""
  ''' <summary>
  ''' Non means string mode, where _EditText is split and rejoined by _EditSeparator; any other
  ''' value means list mode, where both are Nothing.
  ''' </summary>
  Private _EditMode As EnumDlgStrArray = EnumDlgStrArray.Non
  Private _EditValues As List(Of String) = Nothing

  ''' <summary>
  ''' String mode: a text such as "a;b;c" with separator ";" becomes three rows.
  ''' </summary>
  Public Sub New(ByVal strEditCaption As String, strEditText As String, strEditSeparator As String)

    _EditMode = EnumDlgStrArray.Non
    _EditCaption = strEditCaption
    _EditText = strEditText
    _EditSeparator = strEditSeparator
    _EditValues = New List(Of String)
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' List mode: arrEditValues is copied into a new list, so changes made through EditValues leave
  ''' the caller's array as it was.
  ''' </summary>
  Public Sub New(ByVal strEditCaption As String, arrEditValues As String(), intEditMode As EnumDlgStrArray)

    _EditMode = intEditMode
    _EditCaption = strEditCaption
    _EditText = Nothing
    _EditSeparator = Nothing
    _EditValues = New List(Of String)
    _EditValues.AddRange(arrEditValues)
    InitializeComponent()

  End Sub

  Public ReadOnly Property EditCaption As String
    Get
      Return _EditCaption
    End Get
  End Property

  Public ReadOnly Property EditText As String
    Get
      Return _EditText
    End Get
  End Property

  Public ReadOnly Property EditSeparator As String
    Get
      Return _EditSeparator
    End Get
  End Property
  ''' <summary>
  ''' Returns the live list that OK_Button_Click clears and refills, not a copy.
  ''' </summary>
  Public ReadOnly Property EditValues As List(Of String)
    Get
      Return _EditValues
    End Get
  End Property

  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click

    Try

      ' Commits the cell still being edited so its value is in the DataTable before the rows are
      ' read.
      UltraGrid1.UpdateData()

      Dim myTab As DataTable = CType(UltraGrid1.DataSource, DataTable)
      Dim strNew As String
      _EditValues.Clear()

      strNew = ""
      ' EditText is rebuilt only when a DataTable is bound; EditValues is cleared either way.
      If Not myTab Is Nothing Then
        For Each row As DataRow In myTab.Rows
          _EditValues.Add(row(0).ToString)
          ' The separator goes only between values, e.g. rows "a" and "b" give "a;b" with ";".
          If strNew.Length = 0 Then
            strNew = row(0).ToString
          Else
            strNew += _EditSeparator & row(0).ToString
          End If
        Next
        _EditText = strNew
      End If

      DialogResult = System.Windows.Forms.DialogResult.OK
      Close()

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try

  End Sub

  Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click

    Try

      DialogResult = System.Windows.Forms.DialogResult.Cancel
      Close()

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try

  End Sub

  Private Sub dlgStrArray_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

  End Sub

  Private Sub dlgStrArray_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Try

      ' Runs before the window is shown so it opens next to the mouse.
      CursorPosition(Me)

      Icon = LocalizedGlobal.RmI.GetIcon("Tool" & Name)

      ' The title depends on the mode; the second argument is the text used when the resource has
      ' none.
      If _EditMode = EnumDlgStrArray.Non Then
        Text = LocalizedGlobal.RmI.GetString(Name & "_Str_Text", "Auflistung von Zeichenfolgen (;)")
      Else
        Text = LocalizedGlobal.RmI.GetString(Name & "_Lst_Text", "Liste von Zeichenfolgen")
      End If


      OK_Button.Image = LocalizedGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
      Cancel_Button.Image = LocalizedGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

      Dim myTab As New System.Data.DataTable("EditText")
      myTab.Columns.Add("Value", GetType(System.String)).Caption = _EditCaption
      ' The primary key on the single column keeps the values unique. A duplicate in the input
      ' makes Rows.Add throw, which the Catch below reports. A duplicate typed into the grid is
      ' rejected by the DataTable.
      myTab.PrimaryKey = New DataColumn() {myTab.Columns(0)}


      If Not IsNothing(_EditText) Then
        ' Only the first character of the separator is used; an empty text still yields one empty
        ' row.
        Dim arrText As String() = _EditText.Split(CChar(_EditSeparator))
        For Each strLine As String In arrText
          Dim row As DataRow = myTab.NewRow
          row(0) = strLine
          myTab.Rows.Add(row)
        Next
      Else
        For Each strLine As String In _EditValues
          Dim row As DataRow = myTab.NewRow
          row(0) = strLine
          myTab.Rows.Add(row)
        Next
      End If

      With UltraGrid1
        Dim myLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout = .DisplayLayout
        myLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand 'Spalte
        myLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical 'vertikal

        ' Data errors such as a duplicate key are marked in red on the cell and on the row
        ' selector.
        myLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
        myLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
        myLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red

        myLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
        ' New entries are typed into a fixed add row at the top of the grid.
        myLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
        myLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
        myLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
        myLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        myLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
        myLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        myLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
        myLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        myLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        .DataSource = myTab

        ' Edit buttons appear only in list modes; their clicks are handled in
        ' UltraGrid1_ClickCellButton.
        If _EditMode <> EnumDlgStrArray.Non Then
          .DisplayLayout.Bands(0).Columns(0).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
        End If

      End With

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try

  End Sub


  Private Sub UltraGrid1_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
    Try
      ' Any other mode leaves the cell button without an action.
      If _EditMode = EnumDlgStrArray.Dir Then
        Dim Dlg As New FolderBrowserDialog
        With Dlg
          .Description = _EditCaption
          .SelectedPath = e.Cell.Text
          If .ShowDialog() = DialogResult.OK Then
            e.Cell.Value = .SelectedPath
          End If
        End With
        Dlg.Dispose()
      ElseIf _EditMode = EnumDlgStrArray.Str Then
        ' The nested dialog splits the cell text at ";" and writes the edited items back joined
        ' with ";", so one cell can hold a list of its own.
        Dim Dlg As New dlgStrArray(_EditCaption, e.Cell.Text, ";")
        With Dlg
          If .ShowDialog() = DialogResult.OK Then
            e.Cell.Value = .EditText
          End If
        End With
        Dlg.Dispose()
      End If

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try
  End Sub

  Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
    Try
      ' A click on a row selector commits the pending cell edit first, so selecting or deleting
      ' that row works on the value just entered.
      Dim uie As Infragistics.Win.UIElement = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))
      If TypeOf (uie) Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
        UltraGrid1.UpdateData()
      End If

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try
  End Sub


  ''' <summary>
  ''' Moves the form so the cursor lies a fifth of the form's width and height inside its top-left
  ''' corner, then pulls it into the working area of the screen under the cursor. Example: a cursor
  ''' at (1000, 500) and a 500x300 form give (900, 440) before clamping.
  ''' </summary>
  Private Sub CursorPosition(ByRef frm As Form)

    Try

      Dim myScreen As Screen = Screen.FromPoint(Cursor.Position)
      Dim pnt As Point = Cursor.Position
      pnt.X -= frm.Size.Width / 5
      pnt.Y -= frm.Size.Height / 5
      ' The right and bottom edges are pulled in first, then the left and top, so a form larger
      ' than the working area ends up aligned to its left or top edge.
      If pnt.X + frm.Size.Width > myScreen.WorkingArea.X + myScreen.WorkingArea.Width Then
        pnt.X = myScreen.WorkingArea.X + myScreen.WorkingArea.Width - frm.Size.Width
      End If
      If pnt.X < myScreen.WorkingArea.X Then
        pnt.X = myScreen.WorkingArea.X
      End If
      If pnt.Y + frm.Size.Height > myScreen.WorkingArea.Y + myScreen.WorkingArea.Height Then
        pnt.Y = myScreen.WorkingArea.Y + myScreen.WorkingArea.Height - frm.Size.Height
      End If
      If pnt.Y < myScreen.WorkingArea.Y Then
        pnt.Y = myScreen.WorkingArea.Y
      End If
      ' The location is written only when it changes; the inner checks snap a coordinate outside
      ' the working area back to its left or top edge.
      If pnt.X <> frm.Location.X Or pnt.Y <> frm.Location.Y Then
        If Not (myScreen.WorkingArea.Left <= pnt.X And pnt.X <= myScreen.WorkingArea.Left + myScreen.WorkingArea.Width) Then
          pnt.X = myScreen.WorkingArea.Left
        End If
        If Not (myScreen.WorkingArea.Top <= pnt.Y And pnt.Y <= myScreen.WorkingArea.Top + myScreen.WorkingArea.Height) Then
          pnt.Y = myScreen.WorkingArea.Top
        End If
        frm.Location = pnt
      End If

    Catch Excp As Exception

      MsgBox(Excp.ToString, MsgBoxStyle.Critical)

    End Try

  End Sub


End Class
