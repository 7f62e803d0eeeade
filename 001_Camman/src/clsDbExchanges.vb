' Two export settings objects that a property grid can edit: one for database export and one for
' zip export. Each is bound to a key prefix and a pair of MelneNorSettings stores given to its
' constructor. The constructor stores these and calls LoadSettings, which runs SettingsDefault to
' seed every missing entry in the user store and then reads each entry named prefix, underscore
' and property name into a field. Setters change only the in-memory fields, and nothing reaches
' the store until SaveSettings writes every field back. Load and save both clear the change flag,
' and exceptions are caught and shown in a message box rather than raised to the caller.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports JalleLia
Imports GalbeVex

''' <summary>
''' Settings for database export; if the constructor gets the prefix "Db1", the export mode is kept
''' under "Db1_ExpMode" and every other value follows the same pattern.
''' </summary>
<Serializable(),
DefaultProperty("MySetting")> Public Class clsDataExchangeExpDb
   Inherits LocalizedObject


   ''' <summary>
   ''' Prefix for every store key this instance reads or writes; it is set once in the constructor
   ''' and never changed afterwards.
   ''' </summary>
   Private _Key As String = ""
   ''' <summary>
   ''' Set by a setter that receives a different value; reset by LoadSettings and SaveSettings only
   ''' when they finish without an exception.
   ''' </summary>
   Private _SettingsChanged As Boolean = False
   ''' <summary>
   ''' Both stores are marked NonSerialized, so a deserialized instance holds Nothing here and its
   ''' load and save calls end in the caught exception and message box.
   ''' </summary>
   <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
   ''' <summary>
   ''' User store; each prefixed key in the load, save and seeding methods goes to this store.
   ''' </summary>
   <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

   ' Here the handle for the settings
   Private _DcKey As String
   ''' <summary>
   ''' A zero size is what LoadSettings yields when no size was ever saved.
   ''' </summary>
   Private _DcFrmSize As System.Drawing.Size
   Private _ExpMode As IClsDataExchange.enumExpMode
   Private _ExpRowModeM As IClsDataExchange.enumExpRowModeM
   Private _ExpRowModeD As IClsDataExchange.enumExpRowModeD
   Private _DatStructurMode As enumCamDatStructurMode
   Private _ExpFileOverwrite As Boolean
   Private _ExpErrorIgnore As Boolean
   Private _ExpComment As String
   Private _ExpDirDefaultMode As IClsDataExchange.enumExpDirDefaultMode
   Private _ExpDsNcDataSchema As String

   Private _PrimaryKeyMode As clsPGAllUsersSettings.enumPrimaryKeyMode

   ' Here vis-properties only (possible to use getter/setter, for integrity)
   '    modify to read only or not visible for the property grid in the designer file

   <System.ComponentModel.DisplayName("DcKey"),
   System.ComponentModel.Description("DcKey"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("301"),
  System.ComponentModel.[ReadOnly](False),
  System.ComponentModel.Browsable(True),
   System.ComponentModel.Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))>
   Public Property DcKey() As Object
      Get
         Return Me._DcKey
      End Get
      Set(ByVal value As Object)
         ' The value arrives as Object, so the comparison with the String field is resolved at run
         ' time and CType then converts it; a value that cannot be converted throws out of this
         ' setter, which has no catch.
         If Me._DcKey <> value Then
            Me._DcKey = CType(value, String)
            Me._SettingsChanged = True
         End If

      End Set
   End Property

   ''' <summary>
   ''' This value and the two below come from EvteVik on every read. They are hidden from the
   ''' grid and are never loaded or saved with these settings.
   ''' </summary>
   <System.ComponentModel.DisplayName("DcXml"),
   System.ComponentModel.Description("DcXml"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("302"),
  System.ComponentModel.[ReadOnly](True),
  System.ComponentModel.Browsable(False)>
   Public ReadOnly Property DcXml() As String
      Get
         Return EvteVik.EvteVik.DcXml
      End Get
   End Property

   <System.ComponentModel.DisplayName("DbDemo"),
   System.ComponentModel.Description("DbDemo"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("303"),
  System.ComponentModel.[ReadOnly](True),
  System.ComponentModel.Browsable(False)>
   Public ReadOnly Property DbDemo() As String
      Get
         Return EvteVik.EvteVik.DbDemo
      End Get
   End Property

   <System.ComponentModel.DisplayName("DbStd"),
   System.ComponentModel.Description("DbStd"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("304"),
  System.ComponentModel.[ReadOnly](True),
  System.ComponentModel.Browsable(False)>
   Public ReadOnly Property DbStd() As String
      Get
         Return EvteVik.EvteVik.DbStd
      End Get
   End Property

   ''' <summary>
   ''' Hidden from the grid, so the size is set from code; SaveSettings writes it under the prefix
   ''' plus "_DcFrmSize" like the browsable values.
   ''' </summary>
   <System.ComponentModel.DisplayName("Size"),
   System.ComponentModel.Description("Size"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("305"),
  System.ComponentModel.[ReadOnly](False),
  System.ComponentModel.Browsable(False)>
   Public Property DcFrmSize() As System.Drawing.Size
      Get
         Return Me._DcFrmSize
      End Get
      Set(ByVal value As System.Drawing.Size)
         Me._DcFrmSize = value

      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpMode"),
   System.ComponentModel.Description("ExpMode"), System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("403"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property ExpMode() As IClsDataExchange.enumExpMode
      Get
         Return Me._ExpMode
      End Get
      Set(ByVal value As IClsDataExchange.enumExpMode)
         ' Only a real change sets the flag, so assigning the current value again leaves the
         ' object marked unchanged.
         If Me._ExpMode <> value Then
            Me._ExpMode = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpRowModeM"),
   System.ComponentModel.Description("ExpRowModeM"), System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("404"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property ExpRowModeM() As IClsDataExchange.enumExpRowModeM
      Get
         Return Me._ExpRowModeM
      End Get
      Set(ByVal value As IClsDataExchange.enumExpRowModeM)
         If Me._ExpRowModeM <> value Then
            Me._ExpRowModeM = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpRowModeD"),
   System.ComponentModel.Description("ExpRowModeD"), System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("405"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property ExpRowModeD() As IClsDataExchange.enumExpRowModeD
      Get
         Return Me._ExpRowModeD
      End Get
      Set(ByVal value As IClsDataExchange.enumExpRowModeD)
         If Me._ExpRowModeD <> value Then
            Me._ExpRowModeD = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("DatStructurMode"),
   System.ComponentModel.Description("DatStructurMode"), System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("406"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property DatStructurMode() As enumCamDatStructurMode
      Get
         Return Me._DatStructurMode
      End Get
      Set(ByVal value As enumCamDatStructurMode)
         If Me._DatStructurMode <> value Then
            Me._DatStructurMode = value
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpFileOverwrite"),
   System.ComponentModel.Description("ExpFileOverwrite"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("407"),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
   Public Property ExpFileOverwrite() As Boolean
      Get
         Return Me._ExpFileOverwrite
      End Get
      Set(ByVal value As Boolean)
         If Me._ExpFileOverwrite <> value Then
            Me._ExpFileOverwrite = value
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpErrorIgnore"),
   System.ComponentModel.Description("ExpErrorIgnore"),
    System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("408"),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
   Public Property ExpErrorIgnore() As Boolean
      Get
         Return Me._ExpErrorIgnore
      End Get
      Set(ByVal value As Boolean)
         If Me._ExpErrorIgnore <> value Then
            Me._ExpErrorIgnore = value
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("_ExpComment"),
   System.ComponentModel.Description("_ExpComment"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("409")>
   Public Property ExpComment As String
      Get
         Return Me._ExpComment
      End Get
      Set(ByVal value As String)
         If Me._ExpComment <> value Then
            Me._ExpComment = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpDirDefaultMode"),
   System.ComponentModel.Description("ExpDirDefaultMode"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("410"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property ExpDirDefaultMode() As IClsDataExchange.enumExpDirDefaultMode
      Get
         Return Me._ExpDirDefaultMode
      End Get
      Set(ByVal value As IClsDataExchange.enumExpDirDefaultMode)
         If Me._ExpDirDefaultMode <> value Then
            Me._ExpDirDefaultMode = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' The file-name editor receives an XML filter in the usual description|pattern form; the chosen
   ''' value is kept as a plain path string.
   ''' </summary>
   <System.ComponentModel.DisplayName("ExpDsNcDataSchema"),
   System.ComponentModel.Description("ExpDsNcDataSchema"),
   System.ComponentModel.Category("General"),
   System.ComponentModel.[ReadOnly](False),
  LocalizedDisplayModeAttribute("510"),
   System.ComponentModel.Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedFileNameEditor("XML Files (*.xml)|*.xml", 0, False)>
   Public Property ExpDsNcDataSchema() As String
      Get
         Return Me._ExpDsNcDataSchema
      End Get
      Set(ByVal value As String)
         If Me._ExpDsNcDataSchema <> value Then
            Me._ExpDsNcDataSchema = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Shown in its own grid category; the enum comes from clsPGAllUsersSettings, and the value
   ''' falls back to Standard when the store has no entry.
   ''' </summary>
   <System.ComponentModel.DisplayName("PrimaryKeyMode"),
  System.ComponentModel.Description("PrimaryKeyMode"),
  System.ComponentModel.Category("PrimaryKey"),
  LocalizedDisplayModeAttribute("520"),
System.ComponentModel.[ReadOnly](False),
System.ComponentModel.Browsable(True),
 TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property PrimaryKeyMode() As clsPGAllUsersSettings.enumPrimaryKeyMode
      Get
         Return Me._PrimaryKeyMode
      End Get
      Set(ByVal value As clsPGAllUsersSettings.enumPrimaryKeyMode)
         If Me._PrimaryKeyMode <> value Then
            Me._PrimaryKeyMode = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' The constructor never throws from loading: with a Nothing store, SettingsDefault and
   ''' LoadSettings each fail inside their own catch, show a message, and leave the fields at their
   ''' type defaults.
   ''' </summary>
   Public Sub New(ByVal strKey As String, ByVal objStA As MelneNorSettings.MelneNorSettings, ByVal objStU As MelneNorSettings.MelneNorSettings)
      Me._Key = strKey
      Me._StA = objStA
      Me._StU = objStU
      Me.LoadSettings()
   End Sub

   ''' <summary>
   ''' SettingsDefault runs first so each key exists before it is read, which means a first load
   ''' writes the defaults into the store even if SaveSettings is never called. If one read throws,
   ''' earlier fields keep the values just loaded, later fields keep their old values, and the flag
   ''' is not cleared.
   ''' </summary>
   Public Sub LoadSettings()
      Dim objStU As MelneNorSettings.MelneNorSettings, objStA As MelneNorSettings.MelneNorSettings

      Try
         Me.SettingsDefault()
         objStU = Me._StU

         ' Each read passes the same fallback that SettingsDefault seeds, so the result is the
         ' same whether or not seeding succeeded; keep both lists in step when adding a setting.
         Me._DcKey = CType(objStU.Item(Me._Key & "_DcKey", ""), String)
         Me._ExpMode = CType(objStU.Item(Me._Key & "_ExpMode", IClsDataExchange.enumExpMode.DataCopyFilesCopy), IClsDataExchange.enumExpMode)
         Me._ExpRowModeM = CType(objStU.Item(Me._Key & "_ExpRowModeM", IClsDataExchange.enumExpRowModeM.Add), IClsDataExchange.enumExpRowModeM)
         Me._ExpRowModeD = CType(objStU.Item(Me._Key & "_ExpRowModeD", IClsDataExchange.enumExpRowModeD.AddUpdate), IClsDataExchange.enumExpRowModeD)
         Me._DatStructurMode = CType(objStU.Item(Me._Key & "_DatStructurMode", enumCamDatStructurMode.Nc), enumCamDatStructurMode)
         Me._ExpFileOverwrite = CType(objStU.Item(Me._Key & "_ExpFileOverwrite", False), Boolean)
         Me._ExpErrorIgnore = CType(objStU.Item(Me._Key & "_ExpErrorIgnore", False), Boolean)
         Me._ExpComment = CType(objStU.Item(Me._Key & "_ExpComment", ""), String)

         Me._DcFrmSize = CType(objStU.Item(Me._Key & "_DcFrmSize", New System.Drawing.Size(0, 0)), System.Drawing.Size)
         ' A missing directory mode falls back to DirDefT, matching the seeded value.
         Me._ExpDirDefaultMode = CType(objStU.Item(Me._Key & "_ExpDirDefaultMode", IClsDataExchange.enumExpDirDefaultMode.DirDefT), IClsDataExchange.enumExpDirDefaultMode)
         Me._ExpDsNcDataSchema = CType(objStU.Item(Me._Key & "_ExpDsNcDataSchema", ""), String)
         Me._PrimaryKeyMode = CType(objStU.Item(Me._Key & "_PrimaryKeyMode", clsPGAllUsersSettings.enumPrimaryKeyMode.Standard), clsPGAllUsersSettings.enumPrimaryKeyMode)

         objStU = Nothing
         objStA = Me._StA

         ' Cleared only after every read has succeeded, so freshly loaded values count as
         ' unchanged.
         Me._SettingsChanged = False
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try

   End Sub

   ''' <summary>
   ''' Writes all twelve fields under their prefixed keys whether or not the flag is set, replacing
   ''' what the store held, then clears the flag.
   ''' </summary>
   Public Sub SaveSettings()
      Dim objStU As MelneNorSettings.MelneNorSettings, objStA As MelneNorSettings.MelneNorSettings

      Try
         objStU = Me._StU
         ' The field is a String even though the property is typed Object, so the store always
         ' receives a String or Nothing for this key.
         objStU.Item(Me._Key & "_DcKey") = Me._DcKey

         objStU.Item(Me._Key & "_ExpMode") = Me._ExpMode
         objStU.Item(Me._Key & "_ExpRowModeM") = Me._ExpRowModeM
         objStU.Item(Me._Key & "_ExpRowModeD") = Me._ExpRowModeD
         objStU.Item(Me._Key & "_DatStructurMode") = Me._DatStructurMode
         objStU.Item(Me._Key & "_ExpFileOverwrite") = Me._ExpFileOverwrite
         objStU.Item(Me._Key & "_ExpErrorIgnore") = Me._ExpErrorIgnore
         objStU.Item(Me._Key & "_ExpComment") = Me._ExpComment

         objStU.Item(Me._Key & "_DcFrmSize") = Me._DcFrmSize
         objStU.Item(Me._Key & "_ExpDirDefaultMode") = Me._ExpDirDefaultMode
         objStU.Item(Me._Key & "_ExpDsNcDataSchema") = Me._ExpDsNcDataSchema
         objStU.Item(Me._Key & "_PrimaryKeyMode") = Me._PrimaryKeyMode
         objStA = Me._StA

         Me._SettingsChanged = False
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try

   End Sub

   ''' <summary>
   ''' Writes only absent keys, so stored choices are never overwritten. For example, with prefix
   ''' "Db1" and only "Db1_ExpMode" present, that entry is kept and the other eleven are written
   ''' with their defaults.
   ''' </summary>
   Private Sub SettingsDefault()

      Try
         Dim strKey As String = ""
         strKey = Me._Key & "_DcKey"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = ""
         strKey = Me._Key & "_ExpMode"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = IClsDataExchange.enumExpMode.DataCopyFilesCopy
         strKey = Me._Key & "_ExpRowModeM"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = IClsDataExchange.enumExpRowModeM.Add
         strKey = Me._Key & "_ExpRowModeD"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = IClsDataExchange.enumExpRowModeD.AddUpdate
         strKey = Me._Key & "_DatStructurMode"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = enumCamDatStructurMode.Nc
         strKey = Me._Key & "_ExpFileOverwrite"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = False
         strKey = Me._Key & "_ExpErrorIgnore"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = False
         strKey = Me._Key & "_ExpComment"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = ""

         strKey = Me._Key & "_DcFrmSize"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = New System.Drawing.Size(0, 0)
         strKey = Me._Key & "_ExpDirDefaultMode"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = IClsDataExchange.enumExpDirDefaultMode.DirDefT
         strKey = Me._Key & "_ExpDsNcDataSchema"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = ""
         strKey = Me._Key & "_PrimaryKeyMode"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = clsPGAllUsersSettings.enumPrimaryKeyMode.Standard

     Catch ex As Exception
         ' Shows only the message, not the full text shown by LoadSettings, and returns normally,
         ' so LoadSettings still goes on to its reads with their fallbacks.
         MsgBox(ex.Message, MsgBoxStyle.Critical)
     End Try

   End Sub

End Class

''' <summary>
''' Settings for zip export: a target directory picked from a list of known directories, the zip
''' mode, and the error and comment options, all stored under the key prefix.
''' </summary>
<Serializable(),
DefaultProperty("MySetting")> Public Class clsDataExchangeExpZip
   Inherits LocalizedObject

   ''' <summary>
   ''' The keys "_ExpErrorIgnore" and "_ExpComment" are built the same way as in
   ''' clsDataExchangeExpDb, so both classes given the same prefix and user store read and write the
   ''' same two entries.
   ''' </summary>
   Private _Key As String = ""
   Private _SettingsChanged As Boolean = False
   <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
   <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

   ''' <summary>
   ''' Backing list for the ExpDir editor; the setter can replace this instance, and LoadSettings
   ''' then refills whichever instance the field holds at that time.
   ''' </summary>
   Private _lstDirValues As New Collections.ObjectModel.ObservableCollection(Of String)
   Private _ExpDir As String
   Private _ExpModeZip As IClsDataExchange.enumExpModeZip
   Private _ExpErrorIgnore As Boolean
   Private _ExpComment As String

   <System.ComponentModel.DisplayName("lstDirValues"),
   System.ComponentModel.Description("lstDirValues"),
   System.ComponentModel.Category("List"),
   LocalizedDisplayModeAttribute("401"),
  System.ComponentModel.[ReadOnly](True),
  System.ComponentModel.Browsable(False)>
   Public Property lstDirValues() As ObservableCollection(Of String)
      Get
         Return Me._lstDirValues
      End Get
      Set(ByVal value As ObservableCollection(Of String))
         ' ObservableCollection keeps reference Equals, so assigning another collection with the
         ' same items still replaces the instance and sets the flag, while editing the items of
         ' the current instance does neither.
         If Not Me._lstDirValues.Equals(value) Then
            Me._lstDirValues = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' The first editor argument names the lstDirValues property as a plain string, so renaming that
   ''' property does not update it.
   ''' </summary>
   <System.ComponentModel.DisplayName("ExpDir"),
   System.ComponentModel.Description("ExpDir"),
   System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("402"),
System.ComponentModel.[ReadOnly](False),
System.ComponentModel.Browsable(True),
System.ComponentModel.Editor(GetType(LocalizedListBox), GetType(System.Drawing.Design.UITypeEditor)),
LocalizedListBoxEditorAttribute("lstDirValues", EnumDlgStrArray.Dir)>
   Public Property ExpDir As String
      Get
         Return Me._ExpDir
      End Get
      Set(ByVal value As String)
         If Me._ExpDir <> value Then
            Me._ExpDir = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpModeZip"),
   System.ComponentModel.Description("ExpModeZip"), System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("403"),
   TypeConverter(GetType(LocalizedEnumConverter))>
   Public Property ExpModeZip() As IClsDataExchange.enumExpModeZip
      Get
         Return Me._ExpModeZip
      End Get
      Set(ByVal value As IClsDataExchange.enumExpModeZip)
         If Me._ExpModeZip <> value Then
            Me._ExpModeZip = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("ExpErrorIgnore"),
   System.ComponentModel.Description("ExpErrorIgnore"),
    System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("404"),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
   Public Property ExpErrorIgnore() As Boolean
      Get
         Return Me._ExpErrorIgnore
      End Get
      Set(ByVal value As Boolean)
         If Me._ExpErrorIgnore <> value Then
            Me._ExpErrorIgnore = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   <System.ComponentModel.DisplayName("_ExpComment"),
   System.ComponentModel.Description("_ExpComment"),
    System.ComponentModel.Category("General"),
  LocalizedDisplayModeAttribute("405")>
   Public Property ExpComment As String
      Get
         Return Me._ExpComment
      End Get
      Set(ByVal value As String)
         If Me._ExpComment <> value Then
            Me._ExpComment = value
            Me._SettingsChanged = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Same sequence as the database class: keep the prefix and stores, then load at once, so a new
   ''' instance already reflects the store.
   ''' </summary>
   Public Sub New(ByVal strKey As String, ByVal objStA As MelneNorSettings.MelneNorSettings, ByVal objStU As MelneNorSettings.MelneNorSettings)
      Me._Key = strKey
      Me._StA = objStA
      Me._StU = objStU
      Me.LoadSettings()
   End Sub

   Public Sub LoadSettings()
      Dim objStU As MelneNorSettings.MelneNorSettings, objStA As MelneNorSettings.MelneNorSettings

      Try
         ' The store is seeded first, so the list copied below normally has at least one entry and
         ' ExpDir normally has a value.
         Me.SettingsDefault()
         objStU = Me._StU

         ' The existing collection is cleared and refilled, not replaced, so any reference
         ' already taken from lstDirValues sees the loaded entries. Each stored item is
         ' converted to String.
         ' The stored value is walked as a plain IEnumerable, so any stored sequence of strings
         ' can be loaded. If the key is missing, the fallback is an empty collection. The items
         ' are copied first, since the store may hold this very collection.
         Dim lstStored As New System.Collections.Generic.List(Of Object)
         For Each objLi As Object In CType(objStU.Item(Me._Key & "_lstDirValues", New Collections.ObjectModel.ObservableCollection(Of String)), Collections.IEnumerable)
            lstStored.Add(objLi)
         Next
         Me._lstDirValues.Clear()
         For Each objLi As Object In lstStored
            Me._lstDirValues.Add(CType(objLi, String))
         Next
         Me._ExpDir = CType(objStU.Item(Me._Key & "_ExpDir", ""), String)
         ' A missing zip mode falls back to Copy, the same value that SettingsDefault seeds.
         Me._ExpModeZip = CType(objStU.Item(Me._Key & "_ExpModeZip", IClsDataExchange.enumExpModeZip.Copy), IClsDataExchange.enumExpModeZip)
         Me._ExpErrorIgnore = CType(objStU.Item(Me._Key & "_ExpErrorIgnore", False), Boolean)
         Me._ExpComment = CType(objStU.Item(Me._Key & "_ExpComment", ""), String)

         objStU = Nothing
         objStA = Me._StA

         Me._SettingsChanged = False
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try

   End Sub

   ''' <summary>
   ''' Writes all five entries whether or not the flag is set, then clears it.
   ''' </summary>
   Public Sub SaveSettings()
      Dim objStU As MelneNorSettings.MelneNorSettings, objStA As MelneNorSettings.MelneNorSettings

      Try
         objStU = Me._StU

         ' ExpDir is saved without any check against the list, so a stored ExpDir need not be one
         ' of the listed directories.
         objStU.Item(Me._Key & "_lstDirValues") = Me._lstDirValues
         objStU.Item(Me._Key & "_ExpDir") = Me._ExpDir
         objStU.Item(Me._Key & "_ExpModeZip") = Me._ExpModeZip
         objStU.Item(Me._Key & "_ExpErrorIgnore") = Me._ExpErrorIgnore
         objStU.Item(Me._Key & "_ExpComment") = Me._ExpComment

         objStA = Me._StA

         Me._SettingsChanged = False
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try

   End Sub

   ''' <summary>
   ''' Order matters here: the list entry is fixed first, because the ExpDir default below takes
   ''' element 0 of it. With prefix "Z" and neither "Z_lstDirValues" nor "Z_ExpDir" stored, the list
   ''' becomes one entry holding EvteVik.TmpDir and ExpDir is seeded with that same path. With a
   ''' saved list of D1 and D2 and no ExpDir, ExpDir becomes D1.
   ''' </summary>
   Private Sub SettingsDefault()

      Try
         Dim strKey As String = ""

         strKey = Me._Key & "_lstDirValues"
         ' An empty stored list counts the same as a missing one, so a saved empty list is
         ' replaced by a single entry holding EvteVik.TmpDir. After this block the stored list
         ' always has at least one entry.
         If Me._StU.Item(strKey, New Collections.ObjectModel.ObservableCollection(Of String)).Count = 0 Then
            Me._StU.Item(strKey) = New Collections.ObjectModel.ObservableCollection(Of String)(New String() {EvteVik.EvteVik.TmpDir})
         End If
         strKey = Me._Key & "_ExpDir"
         ' The list is read back with an empty fallback, and index 0 exists because of the block
         ' above. If that seeding had failed, the catch below is reached and the later keys stay
         ' unseeded, though LoadSettings still reads them with fallbacks.
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = Me._StU.Item(Me._Key & "_lstDirValues", New Collections.ObjectModel.ObservableCollection(Of String))(0)
         strKey = Me._Key & "_ExpModeZip"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = IClsDataExchange.enumExpModeZip.Copy
         strKey = Me._Key & "_ExpErrorIgnore"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = False
         strKey = Me._Key & "_ExpComment"
         If Not Me._StU.ContainsKey(strKey) Then Me._StU.Item(strKey) = ""

     Catch ex As Exception
         ' Shows only the message and returns, so LoadSettings continues with its reads and their
         ' fallbacks.
         MsgBox(ex.Message, MsgBoxStyle.Critical)
     End Try

   End Sub

End Class
