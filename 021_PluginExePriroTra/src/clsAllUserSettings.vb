' Holds the plugin's all-user settings in a shared MelneNorSettings store and exposes them as
' properties for a property grid, where the attributes set each one's caption, category,
' visibility and editor. The constructor keeps the store reference and calls LoadSettings, which
' copies stored values into the private fields. Setters of the three browsable, editable
' properties set a change flag that HasChanges reports. SaveSettings writes those values back,
' saves the store and clears the flag. The shared SettingsDefault adds defaults for the keys
' LoadSettings reads, but only where a key is absent.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports BrariTro.clsAccdb
Imports GalbeVex

<Serializable, DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings, IDisposable
#Region "Private-Members" '=================================================================================
    ''' <summary>
    ''' Set only by the DcCnn, CsvFile and LogDir setters and cleared by LoadSettings and a
    ''' completed SaveSettings, so it means unsaved edits since the last load or save.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Serialization of this object skips the store reference; only the plain setting fields travel
    ''' with it.
    ''' </summary>
    <NonSerialized>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' DcXml, DcCnn, CsvFile and LogDir are filled from the store by LoadSettings; DbDemo, DbStd
    ''' and DcFrmSize change only through their setters.
    ''' </summary>
    Private _DcXml As String
    Private _DbDemo As String
    Private _DbStd As String
    Private _DcFrmSize As Size
    ''' <summary>
    ''' Kept as String although DcCnn is typed Object, so a value assigned through the property is
    ''' converted to String here.
    ''' </summary>
    Private _DcCnn As String
    Private _CsvFile As String
    Private _LogDir As String
#End Region 'Private-Members =======================================================================================

    '--------- Constructor ------------------------------------------------------
    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        ' The reference must be stored before LoadSettings runs, because LoadSettings reads every
        ' value through it.
        _MelneNorSettings = objMelneNorSettings
        Call LoadSettings()
    End Sub

#Region "All-Users-Settings" '========================================================================
    ''' <summary>
    ''' Passes the store's own Path straight through and has no backing field, so it always matches
    ''' the store in use.
    ''' </summary>
    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <Category("General")>
    <LocalizedDisplayMode("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid, and its setter leaves the change flag alone, so changing it never
    ''' makes HasChanges return True.
    ''' </summary>
    <DisplayName("DcXml")>
    <Description("DcXml")>
    <Category("General")>
    <LocalizedDisplayMode("81")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DcXml() As String
        Get
            Return _DcXml
        End Get
        Set(value As String)
            If Not _DcXml = value Then
                _DcXml = value
            End If
        End Set
    End Property

    <DisplayName("DbDemo")>
    <Description("DbDemo")>
    <Category("General")>
    <LocalizedDisplayMode("82")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DbDemo() As String
        Get
            Return _DbDemo
        End Get
        Set(value As String)
            If Not _DbDemo = value Then
                _DbDemo = value
            End If
        End Set
    End Property

    <DisplayName("DbStd")>
    <Description("DbStd")>
    <Category("General")>
    <LocalizedDisplayMode("83")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DbStd() As String
        Get
            Return _DbStd
        End Get
        Set(value As String)
            If Not _DbStd = value Then
                _DbStd = value
            End If
        End Set
    End Property

    <DisplayName("DcFrmSize")>
    <Description("DcFrmSize")>
    <Category("General")>
    <LocalizedDisplayMode("84")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DcFrmSize() As Size
        Get
            Return _DcFrmSize
        End Get
        Set(value As Size)
            ' Size is a structure, so this compares width and height and ignores a value equal to
            ' the current one.
            If _DcFrmSize <> value Then
                _DcFrmSize = value
            End If
        End Set
    End Property

#End Region 'All-Users-Settings ========================================================================


#Region "Camman" '===================================================================================
    ''' <summary>
    ''' Edited through BrariTro.LocalizedDcKeyEditor; the Object type lets the editor hand back its
    ''' result, which is stored as text.
    ''' </summary>
    <DisplayName("DataConnection")>
    <Description("DataConnection")>
    <Category("Camman")>
    <LocalizedDisplayMode("100")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(UITypeEditor))>
    Public Property DcCnn() As Object
        Get
            Return _DcCnn
        End Get
        Set(value As Object)
            ' Setting the text already held, for example "a" over "a", leaves both the field and
            ' the flag unchanged.
            If _DcCnn <> value Then
                _DcCnn = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region 'Camman ====================================================================================

#Region "BIOS-2000" '===================================================================================
    ''' <summary>
    ''' The file dialog's filter lists only *.csv files.
    ''' </summary>
    <DisplayName("CsvFile")>
    <Description("CsvFile")>
    <Category("BIOS-2000")>
    <LocalizedDisplayMode("200")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(GalbeVex.LocalizedFileNameEditor), GetType(UITypeEditor))>
    <GalbeVex.LocalizedFileNameEditorAttribute("CSV Files (*.csv)|*.csv", 0, True)>
    Public Property CsvFile() As String
        Get
            Return _CsvFile
        End Get
        Set(value As String)
            If _CsvFile <> value Then
                _CsvFile = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("LogDir")>
    <Description("LogDir")>
    <Category("BIOS-2000")>
    <LocalizedDisplayMode("201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property LogDir() As String
        Get
            Return _LogDir
        End Get
        Set(value As String)
            If _LogDir <> value Then
                _LogDir = value
                _SettingsChanged = True
            End If
        End Set
    End Property

#End Region 'BIOS-2000 ====================================================================================

#Region "Load/Save/Change" '=================================================================================
    ''' <summary>
    ''' True after any real change to DcCnn, CsvFile or LogDir since construction, the last
    ''' LoadSettings or the last completed SaveSettings.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Assigns the fields directly instead of going through the setters, so loading itself never
    ''' raises the change flag.
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                    _DcXml = CType(_MelneNorSettings("DcXml"), String)
                    _DcCnn = CType(_MelneNorSettings("DcCnn"), String)
                _CsvFile = CType(_MelneNorSettings("CsvFile"), String)
                _LogDir = CType(_MelneNorSettings("LogDir"), String)
            End With
            ' Reached only if all four reads succeed; after an exception, fields read before the
            ' failing key keep their new values and the flag keeps its old state.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes back only the three values that can be edited in the grid.
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                _MelneNorSettings("DcCnn") = _DcCnn

                _MelneNorSettings("CsvFile") = _CsvFile
                _MelneNorSettings("LogDir") = _LogDir

                ' A single Save after all three assignments persists them together.
                .Save()
            End With
            ' Skipped when Save throws, so HasChanges still reports the edits as unsaved.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region 'Load/Save/Change =============================================================================

#Region "IDisposable Support" '=============================================================================
    ''' <summary>
    ''' Set on the first Dispose call and stays True after that.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region 'IDisposable Support ==========================================================================

    'Class Methods ==============================================================================================

    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        ' Each key is filled only when absent, so values already in the store are never
        ' overwritten.
        Try
            Dim strKey = ""

            strKey = "DcXml"
            ' This key is checked and seeded in the shared clsGlobal.StA store, not in objSt.
            If Not clsGlobal.StA.ContainsKey(strKey) Then
                clsGlobal.StA(strKey) = EvteVik.EvteVik.DcXml
            End If
            strKey = "DcCnn"
            If Not objSt.ContainsKey(strKey) Then
                ' Builds pipe-separated text whose last part is an OLE DB connection string, with
                ' the provider found by FindOleDbProvider when defaults are seeded.
                objSt(strKey) = "CMST_BIOS_IMPORT.mdb |MicrosoftAccess|System.Data.OleDb|Provider=" &
                    BrariTro.clsAccdb.FindOleDbProvider & ";Data Source=$(ComDocsAppPath)\PluginExePriroTra\CMST_BIOS_IMPORT.mdb"
            End If

            strKey = "CsvFile"
            If Not objSt.ContainsKey(strKey) Then
                ' Stored with the $(ComDocsAppPath) token kept literally in the text.
                objSt(strKey) = "$(ComDocsAppPath)\PluginExePriroTra\CMST_BIOS_IMPORT.csv"
            End If
            strKey = "LogDir"
            If Not objSt.ContainsKey(strKey) Then
                objSt(strKey) = "$(ComDocsAppPath)\PluginExePriroTra\LOG"
            End If

        Catch ex As Exception
            ' Shows only the message; keys seeded before the error stay in the store.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class 'ClsAllUserSettings ==============================================================================================
