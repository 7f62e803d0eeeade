Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Modal PropertyGrid editor of a connection setting: dlgDc on the Dc XML of the edited object
''' (its DcXml, DbStd and DbDemo properties). A DcCnn property gets the whole connection
''' (BrariTroCls.DataCnn), a DcKey property the key.
''' </summary>
Public Class LocalizedDcKeyEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = TryCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If svc Is Nothing OrElse context Is Nothing OrElse context.Instance Is Nothing Then Return value
        Dim strValue As String = If(value Is Nothing, "", value.ToString)
        Dim bolCnn As Boolean = context.PropertyDescriptor.Name.IndexOf("Cnn", StringComparison.OrdinalIgnoreCase) > -1
        Using dlg As New dlgDc
            dlg.DcXml = GetStr(context.Instance, "DcXml")
            dlg.DbStd = GetStr(context.Instance, "DbStd")
            dlg.DbDemo = GetStr(context.Instance, "DbDemo")
            dlg.DcKeyDefault = If(bolCnn, New BrariTroCls(strValue).DataCnnKey, strValue)
            If svc.ShowDialog(dlg) <> DialogResult.OK Then Return value
            If bolCnn Then Return BrariTroGlobal.GetDc(dlg.DcXml, dlg.DcKey).DataCnn
            Return dlg.DcKey
        End Using
    End Function

    Private Shared Function GetStr(ByVal obj As Object, ByVal strProperty As String) As String
        Dim pi As Reflection.PropertyInfo = obj.GetType.GetProperty(strProperty)
        If pi Is Nothing Then Return ""
        Return If(pi.GetValue(obj, Nothing), "").ToString
    End Function
End Class
