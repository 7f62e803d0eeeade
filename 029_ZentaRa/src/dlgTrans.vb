Imports MelneNor

Namespace ZentaRa
''' <summary>
''' Fills the empty cells of one language column of a string grid with the translations of another
''' column's texts (Google.Translator); the first failure stops it with a message.
''' </summary>
Public Class dlgTrans
    Private ReadOnly _Grid As Infragistics.Win.UltraWinGrid.UltraGrid

    Public Sub New(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid)
        InitializeComponent()
        _Grid = grid
    End Sub

    Private Function GetTable() As DataTable
        Return CType(_Grid.DataSource, DataSet).Tables(_Grid.DataMember)
    End Function

    Private Sub dlgTrans_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = Rm.GetString("dlgTrans_Text", "Übersetzen")
            LabelFrom.Text = Rm.GetString("dlgTrans_LabelFrom_Text", "Von")
            LabelTo.Text = Rm.GetString("dlgTrans_LabelTo_Text", "Nach")
            Cancel_Button.Text = Rm.GetString("dlgTrans_Cancel_Button_Text", "Abbrechen")
            ' The language columns: all but Filename, Key and the "_" reader columns.
            For Each col As DataColumn In GetTable().Columns
                If col.ColumnName <> "Filename" AndAlso col.ColumnName <> "Key" AndAlso Not col.ColumnName.StartsWith("_") Then
                    ComboBoxFrom.Items.Add(col.ColumnName)
                    ComboBoxTo.Items.Add(col.ColumnName)
                End If
            Next
            If ComboBoxFrom.Items.Count > 0 Then ComboBoxFrom.SelectedIndex = 0
            If ComboBoxTo.Items.Count > 1 Then ComboBoxTo.SelectedIndex = 1
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim strFrom As String = ComboBoxFrom.Text
        Dim strTo As String = ComboBoxTo.Text
        If strFrom.Length = 0 OrElse strTo.Length = 0 OrElse strFrom = strTo Then Exit Sub
        _Grid.UpdateData()
        Try
            Me.Cursor = Cursors.WaitCursor
            For Each row As DataRow In GetTable().Select()
                If IsDBNull(row(strFrom)) OrElse row(strFrom).ToString.Length = 0 Then Continue For
                If Not IsDBNull(row(strTo)) AndAlso row(strTo).ToString.Length > 0 Then Continue For
                ' The base language is not named by its column: the service detects it.
                row(strTo) = Google.Translator.TranslateGoogle(row(strFrom).ToString, If(strFrom = "Base", "auto", strFrom), strTo)
            Next
        Catch ex As Exception
            MyMsgBox.Show(Rm.GetString("dlgTrans_Msg_Error", "Übersetzung abgebrochen: {0}", ex.Message), MsgBoxStyle.Exclamation, Nothing)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
