Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

''' <summary>
''' Stores a BrariTroCls in one string as three pipe-separated fields: data source, provider,
''' then the encrypted connection string.
''' </summary>
Public Class LocalizedDcConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(System.String) Then Return True
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If value.GetType Is GetType(System.String) Then
            ' The string needs at least two pipes or s(2) throws; fields after the third are
            ' ignored, so a pipe inside a value shifts the fields.
            Dim s() As String = CType(value, String).Split("|"c)
            Return New BrariTroCls(s(0), s(1), s(2))
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(System.String) Then
            Dim o As BrariTroCls = CType(value, BrariTroCls)
            ' The third field comes from CnnStrEncrypt, not CnnStr.
            Return o.DataSource & "|" & o.DataProvider & "|" & o.CnnStrEncrypt
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class

Public Class LocalizedDcEditor
    Inherits UITypeEditor

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.Modal
    End Function

    ''' <summary>
    ''' Without an editor service the value is returned unchanged. Otherwise a Nothing value, or
    ''' one of another type, is replaced by a new BrariTroCls.
    ''' </summary>
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = _
          TryCast(provider.GetService(GetType(IWindowsFormsEditorService)),  _
          IWindowsFormsEditorService)
        Dim o As BrariTroCls = TryCast(value, BrariTroCls)
        If Not svc Is Nothing Then
            If Not o Is Nothing Then
            Else
                o = New BrariTroCls
            End If
            Dim DataSource As String = ""
            Dim DataProvider As String = ""
            Dim CnnStr As String = ""

            ' Null fields become empty strings before the dialog gets them.
            If Not o.DataSource Is Nothing Then DataSource = o.DataSource
            If Not o.DataProvider Is Nothing Then DataProvider = o.DataProvider
            If Not o.CnnStr Is Nothing Then CnnStr = o.CnnStr

            If BrariTroDlg.GetDataSource(DataSource, DataProvider, CnnStr) Then
                o = New BrariTroCls(DataSource, DataProvider, CnnStr)
            End If
            ' On cancel o is still returned, so a Nothing value comes back as a new empty
            ' BrariTroCls.
            value = o
        End If
        Return value
    End Function
End Class

''' <summary>
''' Collection editor of a list of connections. Mono's collection editor shows a class item's own properties, and
''' BrariTroCls has none to set, so Add asks for the new connection in BrariTroDlg, as LocalizedDcEditor does.
''' </summary>
Public Class LocalizedDcCollectionEditor
    Inherits CollectionEditor

    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    Protected Overrides Function CreateInstance(ByVal itemType As Type) As Object
        Dim DataSource As String = "", DataProvider As String = "", CnnStr As String = ""
        ' On cancel an empty connection is added, as LocalizedDcEditor returns one; Remove takes it out.
        If BrariTroDlg.GetDataSource(DataSource, DataProvider, CnnStr) Then Return New BrariTroCls(DataSource, DataProvider, CnnStr)
        Return New BrariTroCls
    End Function
End Class
