' Provides design-time helpers for property grids. Two type converters show Boolean and enum
' values as texts looked up in LocalizedGlobal.RmE. A file-name editor takes its open-file
' dialog's filter, start index and existence check from an attribute on the edited property. Each
' converter builds a resource key from the type name and the value for display, and turns text
' back into a value through a per-culture reverse table that it fills by running its own ConvertTo
' over the standard values. The editor records the current path and the property's attribute in
' EditValue, and InitializeDialog then applies both to the dialog.
Imports System.Windows.Forms
Imports System.Globalization
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design
Imports MelneNorResources


''' <summary>
''' Shows True and False as resource texts instead of the plain Boolean names, and accepts those
''' same texts when parsing.
''' </summary>
Public Class LocalizedBoolYesNoConverter
  Inherits System.ComponentModel.BooleanConverter
  ''' <summary>
  ''' Reverse tables keyed by culture, each mapping a display text to the Boolean it came from;
  ''' entries are created on first use and never removed.
  ''' </summary>
  Private _lookupTables As New Dictionary(Of CultureInfo, Dictionary(Of String, Object))
  Private Function GetLookupTable(culture As System.Globalization.CultureInfo) As Dictionary(Of String, Object)
    Dim lookupTable As Dictionary(Of String, Object) = Nothing
    If culture Is Nothing Then culture = CultureInfo.CurrentCulture
    ' Filled once per culture: each standard value goes through ConvertToString, which ends in the
    ' ConvertTo override below, so the keys are exactly the texts the grid displays.
    ' Dictionary.Add needs these texts to be distinct, otherwise it throws.
    If (Not _lookupTables.TryGetValue(culture, lookupTable)) Then
      lookupTable = New Dictionary(Of String, Object)()
      For Each value As Object In MyBase.GetStandardValues()
        Dim description As String = Me.ConvertToString(Nothing, culture, value)
        If Not description Is Nothing Then lookupTable.Add(description, value)
      Next value
      _lookupTables.Add(culture, lookupTable)
    End If
    Return lookupTable
  End Function

  Public Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' Text is first matched against the displayed texts for the culture; anything not found, such as
  ''' the plain name "True", falls through to normal BooleanConverter parsing.
  ''' </summary>
  Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
    Dim Ergebnis As Object

    If TypeOf (value) Is String Then
      Dim lookupTable As Dictionary(Of String, Object) = GetLookupTable(culture)
      Dim returnValue As Object = Nothing
      If Not lookupTable.TryGetValue(TryCast(value, String), returnValue) Then
        returnValue = MyBase.ConvertFrom(context, culture, value)
      End If
      Ergebnis = returnValue
    Else
      Ergebnis = MyBase.ConvertFrom(context, culture, value)
    End If

    Return Ergebnis

  End Function

  Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
    Dim Ergebnis As Object
    If (value IsNot Nothing) AndAlso (destinationType = GetType(String)) Then
      Dim valueType As System.Type = value.GetType
      ' The key is the type name, an underscore and the value text, e.g. True gives
      ' "Boolean_True". The same key is passed as the second argument to GetString, and if Nothing
      ' still comes back the raw key is shown.
      Dim valueText As String = String.Format("{0}_{1}", valueType.Name, value.ToString)

      Dim Meldungstext As String = LocalizedGlobal.RmE.GetString(valueText, valueText)

      If Meldungstext Is Nothing Then
        Meldungstext = valueText
      End If

      Ergebnis = Meldungstext
    Else
      ' A Nothing value or a non-string target keeps the standard BooleanConverter behavior.
      Ergebnis = MyBase.ConvertTo(context, culture, value, destinationType)
    End If
    Return Ergebnis
  End Function

End Class

''' <summary>
''' Uses the same reverse-lookup scheme as LocalizedBoolYesNoConverter, applied to the enum type
''' given to the constructor.
''' </summary>
Public Class LocalizedEnumConverter
  Inherits EnumConverter

#Region "Constructors"
  Public Sub New(ByVal type As Type)
    MyBase.New(type)
  End Sub
#End Region

#Region "Public Methods"
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As [Object]) As [Object]

    Dim Ergebnis As Object

    If TypeOf (value) Is String Then
      Dim lookupTable As Dictionary(Of String, Object) = Me.GetLookupTable(culture)
      Dim returnValue As Object = Nothing

      ' Unmatched text goes to EnumConverter, which parses member names, so both localized texts
      ' and enum member names are accepted.
      If (Not lookupTable.TryGetValue(TryCast(value, String), returnValue)) Then
        returnValue = MyBase.ConvertFrom(context, culture, value)
      End If

      Ergebnis = returnValue

    Else

      Ergebnis = MyBase.ConvertFrom(context, culture, value)

    End If

    Return Ergebnis

  End Function

  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As [Object], ByVal destinationType As Type) As [Object]

    Dim Ergebnis As Object

    If (value IsNot Nothing) AndAlso (destinationType = GetType(String)) Then

      Dim valueType As System.Type = value.GetType

      ' For an enum type Shape with a member Circle the key becomes "Shape_Circle".
      Dim valueText As String = String.Format("{0}_{1}", valueType.Name, value.ToString)

      Dim Meldungstext As String = LocalizedGlobal.RmE.GetString(valueText, valueText)

      If Meldungstext Is Nothing Then
        Meldungstext = valueText
      End If

      Ergebnis = Meldungstext

    Else
      Ergebnis = MyBase.ConvertTo(context, culture, value, destinationType)
    End If

    Return Ergebnis


  End Function
#End Region

#Region "Private Methods"
  Private Function GetLookupTable(ByVal culture As CultureInfo) As Dictionary(Of String, Object)
    Dim lookupTable As Dictionary(Of String, Object) = Nothing

    If culture Is Nothing Then
      culture = CultureInfo.CurrentCulture
    End If

    ' The standard values of an enum converter are its members, so the table holds one display
    ' text per member; two members with the same text would make Add throw.
    If Not Me._lookupTables.TryGetValue(culture, lookupTable) Then
      ' build the lookup table dictionary lazily 
      lookupTable = New Dictionary(Of String, Object)()
      For Each value As [Object] In MyBase.GetStandardValues()
        Dim description As String = Me.ConvertToString(Nothing, culture, value)
        If description IsNot Nothing Then
          lookupTable.Add(description, value)
        End If
      Next
      Me._lookupTables.Add(culture, lookupTable)
    End If
    Return lookupTable
  End Function
#End Region

#Region "Private Members"
  Private _lookupTables As New Dictionary(Of CultureInfo, Dictionary(Of String, Object))()
#End Region
End Class

''' <summary>
''' Extends the standard file-name editor with dialog settings read from
''' LocalizedFileNameEditorAttribute on the property being edited.
''' </summary>
Public Class LocalizedFileNameEditor
  Inherits FileNameEditor

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Both fields carry state from EditValue to InitializeDialog, so they hold the values of the
  ''' most recent edit.
  ''' </summary>
  Dim editorAttribute As LocalizedFileNameEditorAttribute

  Dim file As String

  Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
    file = TryCast(value, String)

    ' This must run before the base call, which sets up its dialog through InitializeDialog. If
    ' the property lacks the attribute, this yields Nothing and the dialog keeps its base
    ' settings. context must not be Nothing here.
    Me.editorAttribute = DirectCast(context.PropertyDescriptor.Attributes(GetType(LocalizedFileNameEditorAttribute)), LocalizedFileNameEditorAttribute)

    Return MyBase.EditValue(context, provider, value)

  End Function

  Protected Overrides Sub InitializeDialog(openFileDialog As OpenFileDialog)
    MyBase.InitializeDialog(openFileDialog)

    If Me.editorAttribute IsNot Nothing Then
      ' The filter uses OpenFileDialog's alternating description and pattern format, so only even
      ' indexes are descriptions. Example: "Text files (*.txt)|*.txt" gives the description "Text
      ' files (*.txt)". It splits at its first "(" into "Text files " and "*.txt)", the trimmed
      ' text is localized, and the entry becomes "<localized> (*.txt)". Each description must
      ' contain "(" because filterElement(1) is read.
      Dim filter As String() = Me.editorAttribute.Filter.Split(New Char() {"|"c})
      For i As Integer = 0 To filter.Count() - 1 Step 2
        Dim filterElement As String() = filter(i).Split(New Char() {"("c}, 2)
        Dim filterText As String = Trim(filterElement(0))
        filterText = LocalizedGlobal.RmE.GetString(filterText, filterText)
        filter(i) = String.Format("{0} ({1}", filterText, filterElement(1))
      Next

      openFileDialog.Filter = String.Join("|", filter)
      openFileDialog.FilterIndex = Me.editorAttribute.FilterIndex
      openFileDialog.CheckFileExists = Me.editorAttribute.CheckFileExists
      If (Not String.IsNullOrEmpty(Me.file)) Then
        ' GetFullPath resolves a relative path against the current directory, so the dialog opens
        ' in the folder of the current value.
        openFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Me.file))
      End If

    End If

  End Sub

End Class

''' <summary>
''' Placed on a property that uses LocalizedFileNameEditor. Filter is in OpenFileDialog format, and
''' FilterIndex is handed to the dialog unchanged, so it counts from 1.
''' </summary>
Public NotInheritable Class LocalizedFileNameEditorAttribute
  Inherits Attribute

  Sub New(ByVal strFilter As String, intFilterIndex As Integer, bolCheckFileExists As Boolean)
    _Filter = strFilter
    _FilterIndex = intFilterIndex
    _CheckFileExists = bolCheckFileExists
  End Sub

  Private _Filter As String
  Public ReadOnly Property Filter As String
    Get
      Return Me._Filter
    End Get
  End Property

  Private _FilterIndex As Integer
  Public ReadOnly Property FilterIndex As Integer
    Get
      Return Me._FilterIndex
    End Get
  End Property

  Private _CheckFileExists As Boolean
  ''' <summary>
  ''' Unlike Filter and FilterIndex, this can also be set after construction, e.g. as a named
  ''' argument where the attribute is applied.
  ''' </summary>
  Public Property CheckFileExists As Boolean
    Get
      Return Me._CheckFileExists
    End Get
    Set(value As Boolean)
      Me._CheckFileExists = value
    End Set
  End Property

End Class
