' Holds the all-users settings shown in a property grid and copies them to and from a
' MelneNorSettings store. The constructor loads the stored values and fills the shared language
' table and language list, which the ApplicationLanguage property's editor and converter read.
' Property setters raise a change flag that HasChanges reports. LoadSettings and SaveSettings
' clear that flag once they succeed. SettingsDefault is a shared helper that seeds missing store
' entries, and the nested provider wraps the type's descriptor with LocalizedCustomTypeDescriptor
' using clsGlobal.Rm.
Imports GalbeVex
Imports System.Drawing.Design
Imports System.ComponentModel
Imports MelneNorSettings
Imports SettingsIface
Imports System.Security

Namespace ZentaRa
<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsPGAllUsersSettings
    Inherits LocalizedObject
    Implements ISettings
    Implements IDisposable


    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Excluded from serialization, so only the constructor supplies the store that Load and Save
    ''' use.
    ''' </summary>
    <NonSerialized()>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    Private _ApplicationLanguage As String


    Private _TranslatorIeSleepTimeout As Integer


    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)

        _MelneNorSettings = objMelneNorSettings

        Call LoadSettings()

        ' These shared fields must be set here, before a grid opens the ApplicationLanguage editor
        ' or converter.
        clsListViewEditor.dt = clsGlobal.GetDataTableLanguage()
        clsListViewTypeConverter.values = clsGlobal.Rm.GetAvailableLanguages
    End Sub

    <DisplayName("ApplicationLanguage")>
    <Description("ApplicationLanguage")>
    <Category("General")>
    <Editor(GetType(clsListViewEditor), GetType(UITypeEditor)),
        TypeConverter(GetType(clsListViewTypeConverter))>
    Public Property ApplicationLanguage As String
        Get
            Return _ApplicationLanguage
        End Get
        Set(value As String)
            ' The flag is raised only on a real change, so assigning the current value leaves
            ' HasChanges False.
            If _ApplicationLanguage <> value Then
                _ApplicationLanguage = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("TranslatorIeSleepTimeout")>
    <Description("TranslatorIeSleepTimeout")>
    <Category("Translator")>
    Public Property TranslatorIeSleepTimeout As Integer
        Get
            Return _TranslatorIeSleepTimeout
        End Get
        Set(value As Integer)
            If _TranslatorIeSleepTimeout <> value Then
                _TranslatorIeSleepTimeout = value

                _SettingsChanged = True
            End If
        End Set
    End Property

    Friend NotInheritable Class clsTypeDescriptionProvider
        Inherits TypeDescriptionProvider


        Private _baseProvider As TypeDescriptionProvider

        Public Sub New()
            ' Captures the provider registered for this type at construction and delegates to it
            ' for the base descriptor.
            _baseProvider = TypeDescriptor.GetProvider(GetType(clsPGAllUsersSettings))
        End Sub

        Public Overloads Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
            Return (New LocalizedCustomTypeDescriptor(_baseProvider.GetTypeDescriptor(objectType), clsGlobal.Rm))
        End Function

    End Class


    ''' <summary>
    ''' SettingsChanged?
    ''' </summary>
    ''' <returns>boolean: SettingsChanged True or False</returns>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges

        Return _SettingsChanged

    End Function

    Public Sub LoadSettings() Implements ISettings.LoadSettings

        Try

            With _MelneNorSettings

                ' A missing key or a failed conversion throws. The catch then shows a message, and
                ' _SettingsChanged is not reset, so the fields may be only partly loaded.
                _ApplicationLanguage = CType(.Item("ApplicationLanguage"), String)

                _TranslatorIeSleepTimeout = CType(.Item("TranslatorIeSleepTimeout"), Integer)

            End With

            _SettingsChanged = False

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)

        End Try

    End Sub

    ''' <summary>
    ''' Save Settings
    ''' </summary>
    Public Sub SaveSettings() Implements ISettings.SaveSettings

        Try

            With _MelneNorSettings

                .Item("ApplicationLanguage") = _ApplicationLanguage

                .Item("TranslatorIeSleepTimeout") = _TranslatorIeSleepTimeout


            End With

            ' Cleared only when both writes succeed; a failure leaves the flag as it was.
            _SettingsChanged = False

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)

        End Try

    End Sub

    ''' <summary>
    ''' Initializing Default Values
    ''' </summary>
    ''' <param name="objSt">Settings to be Initialized</param>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)

        Try

            Dim strParName As String = ""

            strParName = "TranslatorIeSleepTimeout"
            ' Only an absent key gets the default of 100, so a stored value is never overwritten.
            If Not objSt.ContainsKey(strParName) Then objSt(strParName) = 100


        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try

    End Sub


    'IDisposable
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resources are released here; the method only marks the instance as disposed.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub


#Region " IDisposable Support "

    ''' <summary>
    ''' This code added by Visual Basic to correctly implement the disposable pattern.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
