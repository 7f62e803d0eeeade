' This dialog writes one value into a chosen column for every selected row of the parent grid,
' updating table NCDATA and refreshing each grid row. Load fills the column list from the visible
' columns of the grid's first band and restores the last chosen column. Choosing a column copies
' the active row's cell text into TextBox2. OK converts that text to the column's data type and
' runs one parameterized UPDATE per selected row, keyed by its Filename cell. Closing saves the
' dialog size and chosen column. Plugin must be set before Load, because Load and OK both read the
' grid through myPlugin.Parent.
Imports PluginIface.PluginDllIface
Imports Infragistics.Win.UltraWinGrid
Imports MelneNor
Imports MelneNorSettings.MelneNorSettings
Imports BrariTro
Imports System.Data
Imports System.Data.Common

Public Class dlgReplace
    Private myHost As IPluginHost = Nothing
    Public Property PluginHost() As IPluginHost
        Get
            Return (myHost)
        End Get
        Set(ByVal value As IPluginHost)
            myHost = value
        End Set
    End Property
    Private myPlugin As IPlugin = Nothing
    Public Property Plugin() As IPlugin
        Get
            Return (myPlugin)
        End Get
        Set(ByVal value As IPlugin)
            myPlugin = value
        End Set
    End Property
    ''' <summary>
    ''' The new value is converted once and then written to every selected row. If parsing or any
    ''' update throws, the message box shows the error and the dialog stays open. Rows already
    ''' updated keep their new value, since no transaction spans the loop. The Exit Sub on no
    ''' selection still passes through Finally, so the wait cursor is reset.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Me.UseWaitCursor = True
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Dim mUltraGrid As Infragistics.Win.UltraWinGrid.UltraGrid = myPlugin.Parent.objUltraGrid
            Dim mainForm As frmMain = CType(Owner, frmMain)
            mainForm.ProgressBar1.Value = 0
            With Me.ComboBox1
                If .SelectedIndex = -1 Then Exit Sub
                Dim ColumnName As String = CType(.SelectedItem, ComboBoxItem).Text
                Dim NewValueText As String = TextBox2.Text.Trim
                ' ColumnName is the grid column key, not its caption, so it can index both the
                ' band's columns and the row cells.
                Dim mColumnDataType As Type = mUltraGrid.DisplayLayout.Bands(0).Columns(ColumnName).DataType
                Dim NewValue As Object = DBNull.Value
                ' Parsing uses the current culture and only covers Date, Double, Short and
                ' Integer; other types keep the trimmed string. For example, " 42 " in an Integer
                ' column becomes 42. An empty box writes DBNull, which clears the field.
                If NewValueText.Length > 0 Then
                    If mColumnDataType Is GetType(Date) Then
                        NewValue = Date.Parse(NewValueText)
                    ElseIf mColumnDataType Is GetType(Double) Then
                        NewValue = Double.Parse(NewValueText)
                    ElseIf mColumnDataType Is GetType(Short) Then
                        NewValue = Short.Parse(NewValueText)
                    ElseIf mColumnDataType Is GetType(Integer) Then
                        NewValue = Integer.Parse(NewValueText)
                    Else
                        NewValue = NewValueText
                    End If
                End If
                Dim Filename As String = ""
                Dim mFilenames As New List(Of String)
                Dim mDc As BrariTroCls = myPlugin.Parent.dbDc
                ' The connection comes from the database object's factory and is disposed by Using
                ' even if an update throws.
                Using mCnn As IDbConnection = mDc.Pf.CreateConnection
                    mCnn.ConnectionString = mDc.CnnStr
                    If mCnn.State = ConnectionState.Closed Then mCnn.Open()
                    ' Maximum is set to the number of selected rows, and the loop adds one step per
                    ' row. For example, 5 selected rows give 5 steps.
                    mainForm.ProgressBar1.Maximum = mUltraGrid.Selected.Rows.Count
                    For Each mRow As Infragistics.Win.UltraWinGrid.UltraGridRow In mUltraGrid.Selected.Rows
                        mainForm.Progress1BarNextValue()
                        Filename = CType(mRow.Cells("Filename").Value, String)
                        mFilenames.Add(Filename)
                        Dim mCmd As System.Data.IDbCommand = mCnn.CreateCommand
                        With mCmd
                            .Connection = mCnn
                            ' The column key is the SET target and also names its parameter. For
                            ' column Material this gives "UPDATE NCDATA SET Material=@Material
                            ' WHERE Filename=@Filename". A row updates only where its Filename
                            ' matches exactly.
                            .CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE Filename=@Filename", ColumnName)
                            Dim p As System.Data.IDbDataParameter = mCmd.CreateParameter
                            p.ParameterName = String.Format("@{0}", ColumnName)
                            p.Value = NewValue
                            mCmd.Parameters.Add(p)
                            p = mCmd.CreateParameter
                            p.ParameterName = "@Filename"
                            p.Value = Filename
                            mCmd.Parameters.Add(p)
                            ' CommandFix takes a DbCommand, so the interface command is cast
                            ' before the call and before it runs.
                            Dim cmd As DbCommand = CType(mCmd, DbCommand)
                            Call clsDbPf.CommandFix(cmd)
                            cmd.ExecuteNonQuery()
                            ' Each grid row is refreshed right after its own update, so a failure
                            ' partway leaves the earlier rows showing their new values.
                            myPlugin.Parent.DataRowRefresh(Filename)
                        End With
                    Next
                    If mCnn.State = ConnectionState.Open Then mCnn.Close()
                End Using
            End With
            ' OK is returned only after every selected row has been written without an exception.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The selected item's Text, which is the column key, is saved under "&lt;form
    ''' name&gt;.ComboBox1.Text". Load reads the same setting to restore the choice.
    ''' </summary>
    Private Sub dlgReplace_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            With clsGlobal.StU
                If Me.ComboBox1.SelectedItem IsNot Nothing Then
                    .Value(Me.Name & ".ComboBox1.Text") = Me.ComboBox1.SelectedItem.text
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgReplace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = Owner.Text
            Me.Icon = Owner.Icon
            ' The buttons show only the images loaded below.
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            Dim mComboBoxText As String = ""

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)
            ' The saved column key defaults to empty, so a first run selects nothing and Shown
            ' focuses the list.
            mComboBoxText = clsGlobal.StU.Value(Me.Name & ".ComboBox1.Text", "")

            Label1.Text = clsGlobal.RmI.GetString(Me.Name & "_Label1_Text", "Spalte:")
            Label2.Text = clsGlobal.RmI.GetString(Me.Name & "_Label2_Text", "Suche nach:")
            Label3.Text = clsGlobal.RmI.GetString(Me.Name & "_Label3_Text", "Ersetzen mit:")

            Dim mUltraGrid As Infragistics.Win.UltraWinGrid.UltraGrid = myPlugin.Parent.objUltraGrid
            With Me.ComboBox1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .DisplayMember = "Text"
                .ValueMember = "Value"
                .Items.Clear()
                ' Hidden columns are left out, so only columns the user can see can be replaced.
                For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In mUltraGrid.DisplayLayout.Bands(0).Columns
                    If column.Hidden = False Then
                        ' ComboBoxItem takes the key as Text and the caption as Value.
                        .Items.Add(New ComboBoxItem(column.Key, column.Header.Caption))
                    End If
                    .Sorted = True
                Next
                ' The list is sorted, so the saved column is found by matching its key rather than
                ' by its position. Setting SelectedIndex raises SelectedValueChanged, which
                ' prefills TextBox2.
                For x As Integer = 0 To .Items.Count - 1
                    If .Items(x).Text = mComboBoxText Then
                        .SelectedIndex = x
                        Exit For
                    End If
                Next
            End With

            ' With no selected rows there is nothing to update, so OK is disabled.
            If mUltraGrid.Selected.Rows.Count = 0 Then
                Me.OK_Button.Enabled = False
            Else
                Me.OK_Button.Enabled = True
            End If
            ' The search box is fixed to "%" and disabled. The OK handler never reads it, so every
            ' selected row is overwritten whatever it held.
            Me.TextBox1.Text = "%"
            Me.TextBox1.Enabled = False

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Maps both Nothing and DBNull to the given default. For example, NZ(DBNull.Value, "") returns
    ''' "" and NZ(5, 0) returns 5.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNothing(Value) Then
            NZ = DefaultValue
        ElseIf IsDBNull(Value) Then
            NZ = DefaultValue
        Else
            NZ = Value
        End If
    End Function
    ''' <summary>
    ''' Text holds the column key used in SQL and cell lookups. Value holds the header caption,
    ''' which ToString returns for display.
    ''' </summary>
    Private Class ComboBoxItem
        Public Text As String
        Public Value As String
        Public Sub New(ByVal strText As String, ByVal strValue As String)
            Me.Text = strText
            Me.Value = strValue
        End Sub
        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class
    ''' <summary>
    ''' The replacement box starts from the active row's display text for the chosen column. With no
    ''' active row, TextBox2 keeps its current text.
    ''' </summary>
    Private Sub ComboBox1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedValueChanged
        Try
            Dim mComboBox As ComboBox = CType(sender, ComboBox)
            If mComboBox.SelectedIndex = -1 Then Exit Sub
            Dim ColumnName As String = CType(mComboBox.SelectedItem, ComboBoxItem).Text
            Dim mUltraGrid As Infragistics.Win.UltraWinGrid.UltraGrid = myPlugin.Parent.objUltraGrid
            If Not mUltraGrid.ActiveRow Is Nothing Then
                TextBox2.Text = mUltraGrid.ActiveRow.Cells(ColumnName).Text
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Focus goes to the column list when nothing is selected. Otherwise the prefilled value is
    ''' selected, so typing replaces it at once.
    ''' </summary>
    Private Sub dlgReplace_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            If Me.ComboBox1.SelectedIndex = -1 Then
                Me.ComboBox1.Focus()
            Else
                TextBox2.SelectAll()
                TextBox2.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
