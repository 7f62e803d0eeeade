' Per-user settings object that mirrors a fixed set of keys in a MelneNorSettings store and
' exposes them as localized, categorized properties for a property grid. The constructor keeps the
' store and calls LoadSettings, which copies each key into its private field and clears the change
' flag. Every setter raises that flag only when the new value differs from the old one; HasChanges
' reports it, and SaveSettings writes every property back under the same key, calls Save on the
' store and clears the flag. The shared SettingsDefault adds any missing key to a store with a
' default value, and it covers the same keys that LoadSettings reads. Errors in loading, saving or
' defaulting are shown in a message box and are not rethrown.
Imports GalbeVex
Imports System.ComponentModel

''' <summary>
''' Settings propre a chaque utilisateur
''' </summary>
''' <remarks></remarks>
<Serializable(), DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable
    ''' <summary>
    ''' Dirty flag shared by all setters. It is set when any property receives a value different
    ''' from its current one. It is cleared only at the end of a LoadSettings or SaveSettings that
    ''' completes without error.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Left out when the object is serialized, so a deserialized copy holds only the field values.
    ''' That copy has no store behind it, which leaves the path property, LoadSettings and
    ''' SaveSettings nothing to work on.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Boolean backing fields start as False until LoadSettings fills them. LoadSettings assigns
    ''' these fields directly, not through the properties, so loading never marks the object as
    ''' changed.
    ''' </summary>
    Private _TsOpenPrjCreate As Boolean
    Private _TsOpenPrjUserPropertiesSet As Boolean
    Private _TsOpenDocCreate As Boolean
    Private _TsOpenDocUserPropertiesSet As Boolean
    Private _TsCheckinPrjUserPropertiesSet As Boolean
    Private _TsCheckinDocUserPropertiesSet As Boolean
    ''' <summary>
    ''' Holds every export extension as one semicolon-separated string, not as an array. For
    ''' example, the default set in SettingsDefault is four extensions in a single value.
    ''' </summary>
    Private _TsCheckinExportExts As String = ""
    Private _TsCheckinHidden As Boolean
    Private _TsConvertPrjUserPropertiesSet As Boolean
    Private _TsConvertDocUserPropertiesSet As Boolean
    ''' <summary>
    ''' These string fields start as Nothing until loaded. In Visual Basic, the string &lt;&gt;
    ''' operator treats Nothing and "" as equal, so assigning "" to an unloaded field does not set
    ''' the dirty flag.
    ''' </summary>
    Private _CamPrjPdmObjId As String
    Private _CamDocPdmObjId As String
    Private _CamPrjPdmFlds As String
    Private _TsTplCreatePrjWithTpl As Boolean
    Private _TsTplCreateDocWithTpl As Boolean
    Private _TsTplCreatePrjAddRefLibByBlankTpl As Boolean
    ''' <summary>
    ''' Loading happens inside the constructor, so a new instance already reflects the store and
    ''' HasChanges is False. If the store is Nothing, LoadSettings catches the resulting exception,
    ''' shows it, and the fields keep their initial values.
    ''' </summary>
    Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings() ' charge les donnes ds l'objet 
    End Sub
    ''' <summary>
    ''' Passes the store's Path straight through. It has no backing field and takes no part in
    ''' loading, saving or change tracking.
    ''' </summary>
    <LocalizedDisplayModeAttribute("101"), DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath"), Category("General"), [ReadOnly](False), Browsable(True)> Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            ' Throws if the object has no store, for example after deserialization, because the
            ' store field is not serialized.
            Return _MelneNorSettings.Path
        End Get
    End Property


    ''' <summary>
    ''' creer un projet
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("101"), DisplayName("TsOpenPrjCreate"), Description("TsOpenPrjCreate"), Category("TsOpen"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsOpenPrjCreate() As Boolean
        Get
            Return _TsOpenPrjCreate
        End Get
        Set(ByVal value As Boolean)
            ' The setter compares before assigning, so writing back an unchanged value, as a
            ' property grid may do, does not mark the object dirty. Reverting does not clear the
            ' flag: False then True then False still leaves HasChanges True.
            If _TsOpenPrjCreate <> value Then
                _TsOpenPrjCreate = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' renseigne les criteres du projet
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("102"), DisplayName("TsOpenPrjUserPropertiesSet"), Description("TsOpenPrjUserPropertiesSet"), Category("TsOpen"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsOpenPrjUserPropertiesSet() As Boolean
        Get
            Return _TsOpenPrjUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsOpenPrjUserPropertiesSet <> value Then
                _TsOpenPrjUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Cree un document
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("103"), DisplayName("TsOpenDocCreate"), Description("TsOpenDocCreate"), Category("TsOpen"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsOpenDocCreate() As Boolean
        Get
            Return _TsOpenDocCreate
        End Get
        Set(ByVal value As Boolean)
            If _TsOpenDocCreate <> value Then
                _TsOpenDocCreate = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' renseigne les criteres du document
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("104"), DisplayName("TsOpenDocUserPropertiesSet"), Description("TsOpenDocUserPropertiesSet"), Category("TsOpen"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsOpenDocUserPropertiesSet() As Boolean
        Get
            Return _TsOpenDocUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsOpenDocUserPropertiesSet <> value Then
                _TsOpenDocUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' renseigne les criteres du project
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("201"), DisplayName("TsCheckinPrjUserPropertiesSet"), Description("TsCheckinPrjUserPropertiesSet"), Category("TsCheckin"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsCheckinPrjUserPropertiesSet() As Boolean
        Get
            Return _TsCheckinPrjUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsCheckinPrjUserPropertiesSet <> value Then
                _TsCheckinPrjUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' renseigne les criteres du project
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("202"), DisplayName("TsCheckinDocUserPropertiesSet"), Description("TsCheckinDocUserPropertiesSet"), Category("TsCheckin"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsCheckinDocUserPropertiesSet() As Boolean
        Get
            Return _TsCheckinDocUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsCheckinDocUserPropertiesSet <> value Then
                _TsCheckinDocUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' extensions a exporter
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("203"), DisplayName("TsCheckinExportExts"), Description("TsCheckinExportExts"), Category("TsCheckin"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property TsCheckinExportExts() As String
        Get
            Return _TsCheckinExportExts
        End Get
        Set(ByVal value As String)
            ' Any textual difference, including a change only in the order of the same extensions,
            ' counts as a change. A Nothing value and "" compare as equal here.
            If _TsCheckinExportExts <> value Then
                _TsCheckinExportExts = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Exporte en caché ou non
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("204"), DisplayName("TsCheckinHidden"), Description("TsCheckinHidden"), Category("TsCheckin"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsCheckinHidden() As Boolean
        Get
            Return _TsCheckinHidden
        End Get
        Set(ByVal value As Boolean)
            If _TsCheckinHidden <> value Then
                _TsCheckinHidden = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' renseigne les criteres du project
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("301"), DisplayName("TsConvertPrjUserPropertiesSet"), Description("TsConvertPrjUserPropertiesSet"), Category("TsConvert"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsConvertPrjUserPropertiesSet() As Boolean
        Get
            Return _TsConvertPrjUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsConvertPrjUserPropertiesSet <> value Then
                _TsConvertPrjUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' renseigne les criteres du project
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("302"), DisplayName("TsConvertDocUserPropertiesSet"), Description("TsConvertDocUserPropertiesSet"), Category("TsConvert"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsConvertDocUserPropertiesSet() As Boolean
        Get
            Return _TsConvertDocUserPropertiesSet
        End Get
        Set(ByVal value As Boolean)
            If _TsConvertDocUserPropertiesSet <> value Then
                _TsConvertDocUserPropertiesSet = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' obj id CAM PRJ
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("401"), DisplayName("CamPrjPdmObjId"), Description("CamPrjPdmObjId"), Category("CAMMAN"), [ReadOnly](False), Browsable(True)> Public Property CamPrjPdmObjId() As String
        Get
            Return _CamPrjPdmObjId
        End Get
        Set(ByVal value As String)
            ' The same compare-then-flag rule applies to the string fields. Replacing Nothing with
            ' "" is not counted as a change.
            If _CamPrjPdmObjId <> value Then
                _CamPrjPdmObjId = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' obj id CAM DOC
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("402"), DisplayName("CamDocPdmObjId"), Description("CamDocPdmObjId"), Category("CAMMAN"), [ReadOnly](False), Browsable(True)> Public Property CamDocPdmObjId() As String
        Get
            Return _CamDocPdmObjId
        End Get
        Set(ByVal value As String)
            If _CamDocPdmObjId <> value Then
                _CamDocPdmObjId = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Flds CAM PRJ
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("403"), DisplayName("CamPrjPdmFlds"), Description("CamPrjPdmFlds"), Category("CAMMAN"), [ReadOnly](False), Browsable(True)> Public Property CamPrjPdmFlds() As String
        Get
            Return _CamPrjPdmFlds
        End Get
        Set(ByVal value As String)
            If _CamPrjPdmFlds <> value Then
                _CamPrjPdmFlds = value
                _SettingsChanged = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' créer un projet avec modèle ?
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("501"), DisplayName("TsTplCreatePrjWithTpl"), Description("TsTplCreatePrjWithTpl"), Category("TsTpl"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsTplCreatePrjWithTpl() As Boolean
        Get
            Return _TsTplCreatePrjWithTpl
        End Get
        Set(ByVal value As Boolean)
            If _TsTplCreatePrjWithTpl <> value Then
                _TsTplCreatePrjWithTpl = value
                _SettingsChanged = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' créer un document avec modèle ?
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("502"), DisplayName("TsTplCreateDocWithTpl"), Description("TsTplCreateDocWithTpl"), Category("TsTpl"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsTplCreateDocWithTpl() As Boolean
        Get
            Return _TsTplCreateDocWithTpl
        End Get
        Set(ByVal value As Boolean)
            If _TsTplCreateDocWithTpl <> value Then
                _TsTplCreateDocWithTpl = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ajoute le chemin des références par bibliothèque par modèle vierge (pièce) ou non
    ''' </summary>
    ''' <remarks></remarks>
    <LocalizedDisplayModeAttribute("503"), DisplayName("TsTplCreatePrjAddRefLibByBlankTpl"), Description("TsTplCreatePrjAddRefLibByBlankTpl"), Category("TsTpl"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property TsTplCreatePrjAddRefLibByBlankTpl() As Boolean
        Get
            Return _TsTplCreatePrjAddRefLibByBlankTpl
        End Get
        Set(ByVal value As Boolean)
            If _TsTplCreatePrjAddRefLibByBlankTpl <> value Then
                _TsTplCreatePrjAddRefLibByBlankTpl = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Si les settings ont changé
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        ' Reports whether any property has been set to a different value since the last load or
        ' save that completed. A load or save that fails leaves the previous flag in place.
        Return _SettingsChanged
    End Function
    ''' <summary>
    ''' charge la config
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        ' Each store value is converted implicitly to its field's type. If a value cannot be
        ' converted, the exception stops the remaining assignments. The fields assigned before
        ' that point keep their new values, the flag reset is skipped, and the error is shown.
        Try
            With _MelneNorSettings
                ' The key strings must match those in SaveSettings and SettingsDefault exactly. If
                ' a key is renamed in one place only, the value no longer round-trips.
                _TsOpenPrjCreate = .Item("TsOpenPrjCreate")
                _TsOpenPrjUserPropertiesSet = .Item("TsOpenPrjUserPropertiesSet")
                _TsOpenDocCreate = .Item("TsOpenDocCreate")
                _TsOpenDocUserPropertiesSet = .Item("TsOpenDocUserPropertiesSet")



                _TsCheckinPrjUserPropertiesSet = .Item("TsCheckinPrjUserPropertiesSet")
                _TsCheckinDocUserPropertiesSet = .Item("TsCheckinDocUserPropertiesSet")
                _TsCheckinExportExts = .Item("TsCheckinExportExts")
                _TsCheckinHidden = .Item("TsCheckinHidden")

                _TsConvertPrjUserPropertiesSet = .Item("TsConvertPrjUserPropertiesSet")
                _TsConvertDocUserPropertiesSet = .Item("TsConvertDocUserPropertiesSet")

                _CamPrjPdmObjId = .Item("CamPrjPdmObjId")
                _CamDocPdmObjId = .Item("CamDocPdmObjId")
                _CamPrjPdmFlds = .Item("CamPrjPdmFlds")

                _TsTplCreatePrjWithTpl = .Item("TsTplCreatePrjWithTpl")
                _TsTplCreateDocWithTpl = .Item("TsTplCreateDocWithTpl")
                _TsTplCreatePrjAddRefLibByBlankTpl = .Item("TsTplCreatePrjAddRefLibByBlankTpl")

            End With
            ' Reached only after every key has been read. This is why a partial load does not
            ' report the object as unchanged.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' sauvegarde
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        ' Writes through the public getters, using the same keys that LoadSettings reads. This
        ' means every setting is written each time, not just the changed ones.
        Try
            With _MelneNorSettings
                ' Each property is assigned to the store first, and nothing is persisted until
                ' Save is called at the end of the block.
                .Item("TsOpenPrjCreate") = Me.TsOpenPrjCreate
                .Item("TsOpenPrjUserPropertiesSet") = Me.TsOpenPrjUserPropertiesSet
                .Item("TsOpenDocCreate") = Me.TsOpenDocCreate
                .Item("TsOpenDocUserPropertiesSet") = Me.TsOpenDocUserPropertiesSet


                .Item("TsCheckinPrjUserPropertiesSet") = Me.TsCheckinPrjUserPropertiesSet
                .Item("TsCheckinDocUserPropertiesSet") = Me.TsCheckinDocUserPropertiesSet
                .Item("TsCheckinExportExts") = Me.TsCheckinExportExts
                .Item("TsCheckinHidden") = Me.TsCheckinHidden

                .Item("TsConvertPrjUserPropertiesSet") = Me.TsConvertPrjUserPropertiesSet
                .Item("TsConvertDocUserPropertiesSet") = Me.TsConvertDocUserPropertiesSet

                .Item("CamPrjPdmObjId") = Me.CamPrjPdmObjId
                .Item("CamDocPdmObjId") = Me.CamDocPdmObjId
                .Item("CamPrjPdmFlds") = Me.CamPrjPdmFlds


                .Item("TsTplCreatePrjWithTpl") = Me.TsTplCreatePrjWithTpl
                .Item("TsTplCreateDocWithTpl") = Me.TsTplCreateDocWithTpl
                .Item("TsTplCreatePrjAddRefLibByBlankTpl") = Me.TsTplCreatePrjAddRefLibByBlankTpl

                ' Persists the whole store in one call, after all sixteen keys have been assigned.
                .Save() 'sauvegarde
            End With
            ' Cleared only when Save did not throw. After a failed save, HasChanges stays True, so
            ' a caller that checks it can still see that the changes are unsaved.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Only records that disposal happened. It releases nothing and keeps the store reference. The
    ''' disposedValue check makes repeated calls have no further effect.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
         
          
        End If
        disposedValue = True
    End Sub
    ''' <summary>
    ''' Runs the shared disposal path with disposing set to True, then tells the garbage collector
    ''' not to run a finalizer for this instance.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Read and written only by Dispose(Boolean). No other member checks it, so a disposed instance
    ''' can still be loaded and saved.
    ''' </summary>
    Private disposedValue As Boolean
    ''' <summary>
    ''' settings par défaut
    ''' </summary>
    ''' <param name="objSt"></param>
    ''' <remarks></remarks>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        ' Adds only the keys the store does not already contain, so existing user values are never
        ' overwritten and a second run changes nothing. It does not call Save, so persisting the
        ' added defaults is up to the caller. Most flags default to True, while TsCheckinHidden
        ' defaults to False.
        Try
            ' The same variable serves as the key for both the ContainsKey check and the
            ' assignment. This keeps each test paired with the key it fills.
            Dim str As String = ""

            str = "TsOpenPrjCreate"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsOpenPrjUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsOpenDocCreate"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsOpenDocUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If



            str = "TsCheckinPrjUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsCheckinDocUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsCheckinExportExts"
            If Not objSt.ContainsKey(str) Then
                ' The default is one string holding four semicolon-separated extensions. This
                ' matches how TsCheckinExportExts stores its value.
                objSt.Item(str) = ".jpg;.TopPkgViw;.stl;.pdf"
            End If

            str = "TsCheckinHidden"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = False
            End If

            str = "TsConvertPrjUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsConvertDocUserPropertiesSet"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If


            str = "CamPrjPdmObjId"
            If Not objSt.ContainsKey(str) Then
                ' Stored as a literal string value. LoadSettings copies it unchanged into the
                ' matching field.
                objSt.Item(str) = "Text04"
            End If

            str = "CamDocPdmObjId"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = "Text05"
            End If


            str = "CamPrjPdmFlds"
            If Not objSt.ContainsKey(str) Then
                ' Adds the key with an empty value, so the store holds an entry for every setting
                ' that LoadSettings reads.
                objSt.Item(str) = ""
            End If

            str = "TsTplCreatePrjWithTpl"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsTplCreateDocWithTpl"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

            str = "TsTplCreatePrjAddRefLibByBlankTpl"
            If Not objSt.ContainsKey(str) Then
                objSt.Item(str) = True
            End If

        Catch ex As Exception
            ' Only the message is shown here, while LoadSettings and SaveSettings show the full
            ' exception text. An exception skips every key after the one that failed.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
