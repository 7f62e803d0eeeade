Imports System.ComponentModel

''' <summary>
''' The all-user settings of the plug-in: for SolidCAM (Sc), SolidCAM CAD (Sd), SOLIDWORKS (Sw) and Inventor (Iv) the
''' ProgId, the program (with its path placeholder), the start delay (Wt, ms), the time-out (To, ms) and Cr.
''' Each property is the store's key of the same name.
''' </summary>
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings

    ''' <summary>
    ''' The settings store behind this object: LoadSettings reads each key from it, passing the
    ''' key's default, and SaveSettings writes every key back before calling Save.
    ''' </summary>
    Private ReadOnly _MelneNorSettings As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Set by the Value setter only when a value really differs, and cleared by LoadSettings and
    ''' SaveSettings, so HasChanges reports edits made since the last load or save.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' These keys are the complete set that LoadSettings, SaveSettings and SettingsDefault iterate,
    ''' so a new setting needs an entry here as well as a property; a property whose key is absent
    ''' here fails on first access, because _Values is filled only from these keys.
    ''' </summary>
    Private Shared ReadOnly _Defaults As New Dictionary(Of String, Object) From {
        {"ScProgId", "SolidCAM.Automation"},
        {"SdProgId", "SolidCAMCAD2015.Application"}, {"SdPrg", "$(SdPath)\SolidCAME.exe"}, {"SdWt", 300}, {"SdTo", 50000}, {"SdCr", True},
        {"SwProgId", "SldWorks.Application"}, {"SwPrg", "$(SwPath)\SldWorks.exe"}, {"SwWt", 300}, {"SwTo", 50000}, {"SwCr", True},
        {"IvProgId", "Inventor.Application"}, {"IvPrg", "$(IvPath)\Inventor.exe"}, {"IvWt", 300}, {"IvTo", 50000}, {"IvCr", True}}

    ''' <summary>
    ''' In-memory working copy keyed like _Defaults; properties read and write here, and the store
    ''' is touched only on load and save.
    ''' </summary>
    Private ReadOnly _Values As New Dictionary(Of String, Object)

    Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        ' Loading in the constructor fills every key before any property getter can run, which the
        ' Value getter depends on.
        LoadSettings()
    End Sub

    Private Property Value(key As String) As Object
        Get
            ' The dictionary indexer throws KeyNotFoundException for a key not loaded from
            ' _Defaults.
            Return _Values(key)
        End Get
        Set(value As Object)
            ' Shared Equals compares the boxed values by type and value, so assigning SdWt = 300
            ' while it holds Integer 300 leaves the change flag false, while a stored String "300"
            ' counts as different.
            If Not Equals(_Values(key), value) Then
                _Values(key) = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <Category("SolidCAM")> Public Property ScProgId As String
        Get
            Return Value("ScProgId")
        End Get
        Set(v As String)
            Value("ScProgId") = v
        End Set
    End Property
    <Category("SolidCAM CAD")> Public Property SdProgId As String
        Get
            Return Value("SdProgId")
        End Get
        Set(v As String)
            Value("SdProgId") = v
        End Set
    End Property
    <Category("SolidCAM CAD")> Public Property SdPrg As String
        Get
            Return Value("SdPrg")
        End Get
        Set(v As String)
            Value("SdPrg") = v
        End Set
    End Property
    <Category("SolidCAM CAD")> Public Property SdWt As Integer
        Get
            ' The Object from Value is converted implicitly on return, so a stored value that
            ' cannot become an Integer throws InvalidCastException here rather than at load time.
            Return Value("SdWt")
        End Get
        Set(v As Integer)
            Value("SdWt") = v
        End Set
    End Property
    <Category("SolidCAM CAD")> Public Property SdTo As Integer
        Get
            Return Value("SdTo")
        End Get
        Set(v As Integer)
            Value("SdTo") = v
        End Set
    End Property
    <Category("SolidCAM CAD")> Public Property SdCr As Boolean
        Get
            Return Value("SdCr")
        End Get
        Set(v As Boolean)
            Value("SdCr") = v
        End Set
    End Property
    <Category("SOLIDWORKS")> Public Property SwProgId As String
        Get
            Return Value("SwProgId")
        End Get
        Set(v As String)
            Value("SwProgId") = v
        End Set
    End Property
    <Category("SOLIDWORKS")> Public Property SwPrg As String
        Get
            Return Value("SwPrg")
        End Get
        Set(v As String)
            Value("SwPrg") = v
        End Set
    End Property
    <Category("SOLIDWORKS")> Public Property SwWt As Integer
        Get
            Return Value("SwWt")
        End Get
        Set(v As Integer)
            Value("SwWt") = v
        End Set
    End Property
    <Category("SOLIDWORKS")> Public Property SwTo As Integer
        Get
            Return Value("SwTo")
        End Get
        Set(v As Integer)
            Value("SwTo") = v
        End Set
    End Property
    <Category("SOLIDWORKS")> Public Property SwCr As Boolean
        Get
            Return Value("SwCr")
        End Get
        Set(v As Boolean)
            Value("SwCr") = v
        End Set
    End Property
    <Category("Inventor")> Public Property IvProgId As String
        Get
            Return Value("IvProgId")
        End Get
        Set(v As String)
            Value("IvProgId") = v
        End Set
    End Property
    <Category("Inventor")> Public Property IvPrg As String
        Get
            Return Value("IvPrg")
        End Get
        Set(v As String)
            Value("IvPrg") = v
        End Set
    End Property
    <Category("Inventor")> Public Property IvWt As Integer
        Get
            Return Value("IvWt")
        End Get
        Set(v As Integer)
            Value("IvWt") = v
        End Set
    End Property
    <Category("Inventor")> Public Property IvTo As Integer
        Get
            Return Value("IvTo")
        End Get
        Set(v As Integer)
            Value("IvTo") = v
        End Set
    End Property
    <Category("Inventor")> Public Property IvCr As Boolean
        Get
            Return Value("IvCr")
        End Get
        Set(v As Boolean)
            Value("IvCr") = v
        End Set
    End Property

    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        For Each k As String In _Defaults.Keys
            ' Each key is assigned individually, so a value the store lacks comes from _Defaults.
            _Values(k) = _MelneNorSettings(k, _Defaults(k))
        Next
        ' Freshly loaded values are not edits, so the flag is reset after the loop.
        _SettingsChanged = False
    End Sub

    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        For Each k As String In _Defaults.Keys
            ' Every key is written, changed or not, and only the single Save call persists them.
            _MelneNorSettings(k) = _Values(k)
        Next
        _MelneNorSettings.Save()
        _SettingsChanged = False
    End Sub

    ''' <summary>
    ''' Adds each key that is missing with its default.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        ' Works on a store without an instance, and existing keys keep their values: a store
        ' holding only SwTo = 60000 gains the other 15 keys with their defaults, while SwTo stays
        ' 60000.
        For Each k As String In _Defaults.Keys
            If Not objSt.ContainsKey(k) Then objSt(k) = _Defaults(k)
        Next
    End Sub

End Class
