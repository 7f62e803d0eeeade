Imports Infragistics.Win
Imports System.Drawing

Public Class ColorDataFilter
    Implements Infragistics.Win.IEditorDataFilter
    Public Function Convert(ByVal args As Infragistics.Win.EditorDataFilterConvertArgs) As Object Implements Infragistics.Win.IEditorDataFilter.Convert
        Select Case args.Direction
            Case ConversionDirection.OwnerToEditor
                ' In this case the value needs to be converted from the integer (argb) value
                ' that is stored in the database to the appropriate System.Color
                ' structure expected by the editor.
                args.Handled = True
                If args.Value Is DBNull.Value Then
                    Return Color.Empty
                End If
                Return Color.FromArgb(CInt(args.Value))
            Case ConversionDirection.EditorToOwner
                ' In this case the value returned by the editor is a color value
                ' that needs to be converted to an integer (argb) value when preparing
                ' to save the value into the database. This is because ADO does not
                ' support persisting System.Color structures to the database, so they
                ' are typically converted to their integer (argb) equivalent.
                args.Handled = True
                If CType(args.Value, Color) = Color.Empty Then
                    Return DBNull.Value
                End If
                Return CType(args.Value, Color).ToArgb()
            Case Else
                Return 0
        End Select
    End Function
End Class
