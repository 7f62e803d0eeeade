' Supplies the bare service context a UITypeEditor needs when it runs outside a designer.
' GetService hands out an EditorService for IWindowsFormsEditorService and Nothing for any other
' service. The ITypeDescriptorContext members report no container, instance or property and allow
' every change. EditorService shows dialogs modally and ignores drop-down requests.
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports MelneNorSettings

Public Class RuntimeServiceProvider
    Implements IServiceProvider, ITypeDescriptorContext

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        ' Matched by full type name; each request gets a new EditorService.
        If serviceType.ToString = GetType(IWindowsFormsEditorService).ToString Then
            Return New EditorService
        Else
            Return Nothing
        End If
    End Function


    Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
        Get
            Return Nothing
        End Get
    End Property

    Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged

    End Sub

    Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
        ' True tells the caller the change may go ahead.
        Return True
    End Function

    Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
        Get
            Return Nothing
        End Get
    End Property

    Friend Class EditorService
        Implements IWindowsFormsEditorService
        Private Sub IWindowsFormsEditorService_CloseDropDown() Implements System.Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown

        End Sub

        ''' <summary>
        ''' Does nothing, so an editor that needs a drop-down control gets no UI through this
        ''' service.
        ''' </summary>
        Private Sub IWindowsFormsEditorService_DropDownControl(ByVal control As System.Windows.Forms.Control) Implements System.Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl

        End Sub

        Private Function IWindowsFormsEditorService_ShowDialog(ByVal dialog As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements System.Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
            Return dialog.ShowDialog
        End Function

        Public Overloads Function ShowDialog(ByVal dialog As System.Windows.Forms.Form, ByRef st As MelneNorSettings.MelneNorSettings, ByVal bLayoutSave As Boolean) As System.Windows.Forms.DialogResult
            ' Layout is loaded before the modal call and saved after it, whatever result the
            ' dialog returns. If anything throws, Throw passes the exception up with its stack
            ' trace, and LayoutSave is skipped.
            Try
                ' Set before LayoutLoad so the form opens at its Location rather than at a
                ' system-chosen place.
                dialog.StartPosition = FormStartPosition.Manual
                MyForm.LayoutLoad(dialog, st)
                Dim returnVal As DialogResult = IWindowsFormsEditorService_ShowDialog(dialog)
                MyForm.LayoutSave(dialog, st, bLayoutSave)
                Return returnVal
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class


End Class
