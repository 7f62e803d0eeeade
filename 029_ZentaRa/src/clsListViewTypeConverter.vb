' Provides three property-grid helpers, plus a routine that flips the Browsable flag of an
' object's properties at run time. A Boolean converter shows and parses localized On/Off labels. A
' drop-down editor lists the rows of a shared DataTable in a ListView. A converter offers a shared
' list of strings as standard values and completes typed prefixes against it. The editor's dt and
' the converter's values are shared fields, so they must be assigned before a grid first uses
' either class. clsPGAllUsersSettings assigns both in its constructor.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design

Namespace ZentaRa
Public Class LocalizedTypeConverterBoolOnOff
        Inherits  System.ComponentModel.TypeConverter

    Private _True As String = "On"
    Private _False As String = "Off"

    ''' <summary>
    ''' The labels come from clsGlobal.Rm under Boolean.On and Boolean.Off, and they replace the
    ''' field defaults. Any exception is rethrown, so a failed lookup makes construction fail.
    ''' </summary>
    Public Sub New()

        Try
            _True = clsGlobal.Rm.GetString("Boolean.On", "On")
            _False = clsGlobal.Rm.GetString("Boolean.Off", "Off")

        Catch ex As Exception
            Throw
        End Try


    End Sub


    Public Overrides Function CanConvertFrom( _
        context As System.ComponentModel.ITypeDescriptorContext, _
        sourceType As System.Type) As Boolean

        If sourceType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, sourceType)

        End If


    End Function

    Public Overrides Function CanConvertTo( _
        context As System.ComponentModel.ITypeDescriptorContext, _
        destinationType As System.Type) As Boolean

        If destinationType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertTo(context, destinationType)
        End If


    End Function

    Public Overrides Function ConvertFrom( _
        context As System.ComponentModel.ITypeDescriptorContext, _
        culture As System.Globalization.CultureInfo, _
        value As Object) As Object


        ' Matching ignores case because both sides are lowered. For example, with a _True of "On",
        ' the input "ON" gives True, "off" gives False, and "yes" throws an exception naming both
        ' labels.
        If value.GetType Is GetType(String) Then
            If CStr(value).ToLower = _True.ToLower Then
                Return True

            ElseIf CStr(value).ToLower = _False.ToLower Then
                Return False

            Else
                Throw New Exception("Values must be " & _True & " or " & _False & "")

            End If

        Else

            Return MyBase.ConvertFrom(context, culture, value)

        End If

    End Function

    Public Overrides Function ConvertTo( _
        context As System.ComponentModel.ITypeDescriptorContext, _
        culture As System.Globalization.CultureInfo, _
        value As Object, _
        destinationType As System.Type) As Object


        If destinationType Is GetType(String) Then

            ' CBool converts the incoming value first, so a Boolean True becomes the _True label,
            ' such as "On".
            Return IIf(CBool(value), _True, _False)

        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If


    End Function

    Public Overrides Function GetStandardValuesSupported( _
    ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The grid lists these two Booleans as the drop-down choices and shows them through ConvertTo
    ''' as the two localized labels.
    ''' </summary>
    Public Overrides Function GetStandardValues( _
    ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        Dim items() As Boolean = {True, False}
        Return New TypeConverter.StandardValuesCollection(items)
    End Function
End Class


Public Class MyPropertyDescriptor

    ''' <summary>
    ''' Every property of obj that carries its own Browsable attribute gets a flag: names listed in
    ''' names get attrVal, and all others get the opposite. Names match case-sensitively. Example:
    ''' names {"A"} with attrVal False hides A and shows every other such property. A property
    ''' without one keeps its flag: it reads the one shared BrowsableAttribute.Default.
    ''' </summary>
    Public Shared Sub SetAttrBrowsable( _
                    obj As Object, _
                    names() As String, _
                    attrVal As Boolean)

        Try

            For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(obj)
                Dim value As Boolean = attrVal
                If Array.IndexOf(names, pd.Name) = -1 Then value = (Not value)
                Dim attrib As BrowsableAttribute = pd.Attributes(GetType(BrowsableAttribute))
                ' The attribute exposes Browsable read-only, so its field is set through
                ' reflection. If no such field is found, or the attribute is the shared default,
                ' the property keeps its flag.
                Dim fiBrowsable As System.Reflection.FieldInfo = attrib.GetType.GetField("Browsable", System.Reflection.BindingFlags.Static _
                        Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public _
                        Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.IgnoreCase)

                If Not fiBrowsable Is Nothing AndAlso attrib IsNot BrowsableAttribute.Default Then
                    fiBrowsable.SetValue(attrib, value)
                End If

            Next pd

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
''' <summary>
''' Shows the rows of the shared dt in a drop-down ListView and returns the first-column value of
''' the chosen row. Escape cancels the edit and keeps the old value.
''' </summary>
Public Class clsListViewEditor
    Inherits UITypeEditor

    Private _edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService
    ''' <summary>
    ''' Must hold data before the first EditValue call, because the list is built from it only once
    ''' per editor instance.
    ''' </summary>
    Public Shared dt As System.Data.DataTable
    Private WithEvents _ListView As ListView
    ''' <summary>
    ''' Set by PreviewKeyDown during the drop-down and read after DropDownControl returns, so that a
    ''' cancel can be told apart from a choice.
    ''' </summary>
    Private _EscapePressed As Boolean


    Public Overrides Function GetEditStyle( _
        ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle

        ' A drop-down is offered only when the grid supplies an edited instance; without one the
        ' property is not editable through this editor.
        If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then

            Return UITypeEditorEditStyle.DropDown

        Else

            Return UITypeEditorEditStyle.None


        End If


    End Function

    Public Overrides Function EditValue( _
        ByVal context As ITypeDescriptorContext, _
        provider As System.IServiceProvider, _
        value As Object) As Object

        ' If context, instance or provider is missing, the base editor handles the value instead.
        If (Not context Is Nothing) AndAlso (Not context.Instance Is Nothing) AndAlso (Not provider Is Nothing) Then

            ' The ListView is built on the first call and reused afterwards, so later changes to
            ' dt do not reach an editor that already built its list.
            If (_ListView Is Nothing) Then
                ' create ListView
                _ListView = New ListView
                With _ListView
                    .Height = 125
                    .BackColor = Color.GhostWhite
                    .MultiSelect = False
                    .FullRowSelect = True ' comment for row background colouring
                    .View = View.Details
                    .AllowColumnReorder = False

                    ' Populate the Columns
                    .Columns.Clear()
                    Dim col As DataColumn
                    For Each col In dt.Columns
                        .Columns.Add(col.ColumnName, col.Caption)
                    Next


                    ' Populate the Rows
                    Dim row As DataRow
                    For Each row In dt.Rows
                        Dim item As ListViewItem = Nothing
                        For iCtr As Integer = 0 To dt.Columns.Count - 1
                            If iCtr = 0 Then
                                ' The first column's text becomes both the item's Name (its key)
                                ' and its display text. Items.Find later matches on this Name, and
                                ' EditValue returns it.
                                item = .Items.Add(CStr(row(iCtr)), CStr(row(iCtr)), "")
                            Else
                                ' The remaining columns become subitems, in column order.
                                item.SubItems.Add(row(iCtr))
                            End If
                        Next

                    Next

                    ' Fit columns' widths to their content
                    .AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                    ' Sorting is ascending by the item text, which is the first column.
                    .Sorting = SortOrder.Ascending
                    .Sort()
                End With
            End If

            Dim OldValue As Object = value

            ' Nothing becomes an empty string, which makes the loop run zero times, so no item is
            ' preselected.
            If value Is Nothing Then
                value = ""
            End If

            For i As Integer = 0 To value.ToString.Length - 1
                ' Find matches on the item key, not on subitems, and does not search subitems
                ' because of the False argument. Every item whose Name equals the current value is
                ' selected.
                For Each SelItem As ListViewItem In _ListView.Items.Find(value.ToString, False)
                    SelItem.Selected = True
                Next
            Next

            ' acquire service
            _edSvc = CType(provider.GetService( _
            GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

            ' Reset on every call, because the same ListView and handlers are reused across edits.
            _EscapePressed = False

            If _edSvc IsNot Nothing Then
                ' begin drop-down 
                _edSvc.DropDownControl(_ListView)

            End If

            If _EscapePressed Then
                ' A cancelled edit returns the original object untouched, even when it was
                ' Nothing.
                Return OldValue
            End If

            ' With MultiSelect off, at most one item is selected, so the result is that item's
            ' Name, or an empty string when nothing is selected.
            Dim ReturnValue As String = ""

            With _ListView
                For i As Integer = 0 To .SelectedItems.Count - 1
                    ReturnValue += .SelectedItems(i).Name
                Next
            End With

            Return ReturnValue


        Else

            Return MyBase.EditValue(context, provider, value)

        End If


    End Function

    ''' <summary>
    ''' A click on any row closes the drop-down, which ends the blocking DropDownControl call with
    ''' the clicked row selected.
    ''' </summary>
    Private Sub _ListView_Click(sender As Object, e As EventArgs) Handles _ListView.Click
        ' value is clicked and chosen, close dropdown     
        If _edSvc IsNot Nothing Then
            _edSvc.CloseDropDown()
        End If
    End Sub


    Private Sub _ListView_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _ListView.PreviewKeyDown
        ' manipulate ESC

        If e.KeyCode = Keys.Escape Then

            _EscapePressed = True

        ElseIf e.KeyCode = Keys.[Return] Then

            ' Return closes the drop-down just like a click, and the current selection becomes the
            ' result.
            _edSvc.CloseDropDown()


        End If
    End Sub

End Class

''' <summary>
''' Offers the shared values list as the property's drop-down choices and accepts typed text by
''' exact match or by prefix.
''' </summary>
Public Class clsListViewTypeConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Set from outside, for example by clsPGAllUsersSettings, before the grid asks for standard
    ''' values or converts text.
    ''' </summary>
    Public Shared values As List(Of String)


    Public Overloads Overrides Function GetStandardValuesSupported( _
       ByVal context As ITypeDescriptorContext) As Boolean

        Return True
    End Function


    Public Overloads Overrides Function GetStandardValues( _
       ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

        Return New TypeConverter.StandardValuesCollection(values)
    End Function


    Public Overrides Function CanConvertFrom( _
       ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

        If sourceType Is GetType(String) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)
    End Function


    Public Overrides Function ConvertFrom( _
       ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

        If value.[GetType]() Is GetType(String) Then
            Dim thiscounty As String = CStr(value)


            ' Text not found exactly is completed to the first entry that starts with it, using
            ' case-sensitive StartsWith. For example, with values {"de","en"}, "e" gives "en",
            ' while "x" matches nothing and gives an empty string.
            If Not values.Contains(thiscounty) Then

                For Each matchWord As String In values.Where(Function(thisWord) thisWord.StartsWith(thiscounty))

                    Return matchWord
                Next

                Return [String].Empty
            End If

            Return thiscounty
        End If

        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class


End Namespace
