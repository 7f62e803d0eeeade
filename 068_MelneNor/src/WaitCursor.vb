''' <summary>
''' Switches the application-wide wait cursor on when created and off when disposed, so a Using
''' block shows it throughout; nesting isn't counted.
''' </summary>
Public Class WaitCursor
    Implements IDisposable

    Public Sub New()
        Me.IsWaitCursor = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.IsWaitCursor = False
    End Sub

    Public Property IsWaitCursor() As Boolean
        Get
            Return Application.UseWaitCursor
        End Get
        Set(ByVal value As Boolean)
            ' Parsed as (UseWaitCursor = value) = False, so it acts only on a change.
            If Application.UseWaitCursor = value = False Then
                Application.UseWaitCursor = value

                Cursor.Current = If(value, Cursors.WaitCursor, Cursors.Default)
                Cursor.Show()
            End If
        End Set
    End Property


End Class
