''' <summary>
''' Widens a combo box's drop-down list before it opens so the longest item text fits, adding the
''' vertical scroll bar width when there are more items than MaxDropDownItems.
''' </summary>
Public Class clsComboBox
    ''' <summary>
    ''' Intended as a DropDown event handler; the width only grows from the current DropDownWidth,
    ''' and every item is read as a String.
    ''' </summary>
    Public Shared Sub AdjustWidthComboBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim senderComboBox = DirectCast(sender, ComboBox)
        Dim width = senderComboBox.DropDownWidth
        Dim g = senderComboBox.CreateGraphics()
        Dim font = senderComboBox.Font
        Dim vertScrollBarWidth = If(senderComboBox.Items.Count > senderComboBox.MaxDropDownItems, System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 0)
        Dim lTexte As New List(Of String)
        For Each sTemp As String In senderComboBox.Items
            lTexte.Add(sTemp)
        Next

        For Each s As String In lTexte
            Dim newWidth = CInt(g.MeasureString(s, font).Width) + vertScrollBarWidth
            If width < newWidth Then
                width = newWidth
            End If
        Next
        g.Dispose()

        senderComboBox.DropDownWidth = width
    End Sub
End Class
