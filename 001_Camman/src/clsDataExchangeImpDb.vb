	' Holds one keyed set of data-import options, shows them in a property grid, and keeps them in
	' the per-user settings store. Every option lives in a private field and in a store entry
	' whose name is the instance key plus an underscore and the option name. The constructor
	' stores the key and the stores and then calls LoadSettings, which first seeds missing entries
	' through SettingsDefault and then copies each entry into its field. SaveSettings writes all
	' fields back. Several setters raise _SettingsChanged on a real change, and Load and Save
	' clear it after a run with no exception.
	Imports System.Windows.Forms
	Imports JalleLia
	Imports EvteVik
	Imports BrariTro
	Imports GalbeVex
	Imports MelneNorSettings
	Imports System.Drawing.Design
	Imports System.ComponentModel
	''' <summary>
	''' The class is marked serializable, but the two settings stores are excluded from
	''' serialization, so a deserialized copy keeps only the option values and has no store to load
	''' from or save to.
	''' </summary>
	<Serializable()>
	<DefaultProperty("MySetting")>
	Public Class clsDataExchangeImpDb
		Inherits LocalizedObject
		''' <summary>
		''' Prefix for every store entry this instance reads or writes; with a key of "Imp", ImpMode
		''' is kept under "Imp_ImpMode". Two instances with the same key share the same entries.
		''' </summary>
		Private _Key As String = ""
		''' <summary>
		''' Raised by the DcKey, ImpMode, ImpRowModeM, ImpRowModeD, ImpComment, ImpDirDefaultMode,
		''' ImpDsNcDataSchema and PrimaryKeyMode setters on a real change, and cleared by a load or
		''' save that finishes without an exception.
		''' </summary>
		Private _SettingsChanged As Boolean = False
		''' <summary>
		''' Only _StU is read or written here; _StA is kept but holds no entries of this class.
		''' </summary>
		<NonSerialized()>
		Private _StA As MelneNorSettings.MelneNorSettings
		<NonSerialized()>
		Private _StU As MelneNorSettings.MelneNorSettings
		'----properties


		''' <summary>
		''' General
		''' </summary>
		Private _DcKey As String
		''' <summary>
		''' Each field below maps to exactly one store entry in LoadSettings, SaveSettings and
		''' SettingsDefault; adding an option means changing all three methods and adding a
		''' property.
		''' </summary>
		Private _DcFrmSize As Size
		Private _ImpMode As JalleLia.IClsDataExchange.enumExpMode
		Private _ImpRowModeM As JalleLia.IClsDataExchange.enumExpRowModeM
		Private _ImpRowModeD As JalleLia.IClsDataExchange.enumExpRowModeD
		Private _DatStructurMode As JalleLia.enumCamDatStructurMode
		Private _ImpFileOverwrite As Boolean
		Private _ImpErrorIgnore As Boolean
		Private _ImpComment As String
		Private _ImpDirDefaultMode As JalleLia.IClsDataExchange.enumExpDirDefaultMode
		Private _ImpDsNcDataSchema As String
		Private _PrimaryKeyMode As clsPGAllUsersSettings.enumPrimaryKeyMode

		''' <summary>
		''' The key and both stores must be assigned before LoadSettings runs, because it builds
		''' every entry name from _Key and reads from _StU. If _StU is Nothing, SettingsDefault and
		''' then LoadSettings each show an error box, and the fields keep their type defaults.
		''' </summary>
		Sub New(ByVal strKey As String, ByVal objStA As MelneNorSettings.MelneNorSettings, ByVal objStU As MelneNorSettings.MelneNorSettings)
			_Key = strKey
			_StA = objStA
			_StU = objStU
			'----reload properties
			LoadSettings()
		End Sub

		''' <summary>
		''' General
		''' </summary>
		<DisplayName("DcKey"),
		Description("DcKey"),
		Category("General"),
		LocalizedDisplayMode("301"),
		[ReadOnly](False),
		Browsable(True),
		Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(UITypeEditor))>
		Public Property DcKey() As Object
			Get
				Return _DcKey
			End Get
			Set(ByVal Value As Object)
				' Comparing before assigning means that setting the value it already holds leaves
				' _SettingsChanged as it was.
				If _DcKey <> Value Then
					_DcKey = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		''' <summary>
		''' DcXml, DbDemo and DbStd are hidden from the grid and stored nowhere. Each read asks
		''' EvteVik again.
		''' </summary>
		<DisplayName("DcXml"),
		Description("DcXml"),
		Category("General"),
		LocalizedDisplayMode("302"),
		[ReadOnly](True),
		Browsable(False)>
		Public ReadOnly Property DcXml() As String
			Get
				Return EvteVik.EvteVik.DcXml()
			End Get
		End Property

		<DisplayName("DbDemo"),
		Description("DcXml"),
		Category("General"),
		LocalizedDisplayMode("303"),
		[ReadOnly](True),
		Browsable(False)>
		Public ReadOnly Property DbDemo() As String
			Get
				Return EvteVik.EvteVik.DbDemo()
			End Get
		End Property

		<DisplayName("DbStd"),
		Description("DcXml"),
		Category("General"),
		LocalizedDisplayMode("304"),
		[ReadOnly](True),
		Browsable(False)>
		Public ReadOnly Property DbStd() As String
			Get
				Return EvteVik.EvteVik.DbStd()
			End Get
		End Property

		''' <summary>
		''' Hidden from the grid but still loaded and saved; a stored Size(0, 0) is the value used
		''' when no size has been kept yet.
		''' </summary>
		<DisplayName("Size"),
		Description("Size"),
		Category("General"),
		LocalizedDisplayMode("305"),
		[ReadOnly](False),
		Browsable(False)>
		Public Property DcFrmSize() As Size
			Get
				Return _DcFrmSize
			End Get
			Set(ByVal Value As Size)
				_DcFrmSize = Value
			End Set
		End Property

		''' <summary>
		''' The enum-typed options use LocalizedEnumConverter, so the grid shows localized names for
		''' the enum values while the field keeps the enum value itself.
		''' </summary>
		<DisplayName("ImpMode"),
		Description("ImpMode"),
		Category("General"),
		LocalizedDisplayMode("403"),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property ImpMode() As JalleLia.IClsDataExchange.enumExpMode
			Get
				Return _ImpMode
			End Get
			Set(ByVal Value As JalleLia.IClsDataExchange.enumExpMode)
				If _ImpMode <> Value Then
					_ImpMode = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		<DisplayName("ImpRowModeM"),
		Description("ImpRowModeM"),
		Category("General"),
		LocalizedDisplayMode("404"),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property ImpRowModeM() As JalleLia.IClsDataExchange.enumExpRowModeM
			Get
				Return _ImpRowModeM
			End Get
			Set(ByVal Value As JalleLia.IClsDataExchange.enumExpRowModeM)
				If _ImpRowModeM <> Value Then
					_ImpRowModeM = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		<DisplayName("ImpRowModeD"),
		Description("ImpRowModeD"),
		Category("General"),
		LocalizedDisplayMode("405"),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property ImpRowModeD() As JalleLia.IClsDataExchange.enumExpRowModeD
			Get
				Return _ImpRowModeD
			End Get
			Set(ByVal Value As JalleLia.IClsDataExchange.enumExpRowModeD)
				If _ImpRowModeD <> Value Then
					_ImpRowModeD = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		<DisplayName("DatStructurMode"),
		Description("DatStructurMode"),
		Category("General"),
		LocalizedDisplayMode("406"),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property DatStructurMode() As JalleLia.enumCamDatStructurMode
			Get
				Return _DatStructurMode
			End Get
			Set(ByVal Value As JalleLia.enumCamDatStructurMode)
				If _DatStructurMode <> Value Then
					_DatStructurMode = Value
				End If
			End Set
		End Property

		<DisplayName("ImpFileOverwrite"),
		Description("ImpFileOverwrite"),
		Category("General"),
		LocalizedDisplayMode("407"),
		TypeConverter(GetType(LocalizedBoolYesNoConverter))>
		Public Property ImpFileOverwrite() As Boolean
			Get
				Return _ImpFileOverwrite
			End Get
			Set(ByVal Value As Boolean)
				If _ImpFileOverwrite <> Value Then
					_ImpFileOverwrite = Value
				End If
			End Set
		End Property

		<DisplayName("ImpErrorIgnore"),
		Description("ImpErrorIgnore"),
		Category("General"),
		LocalizedDisplayMode("408"),
		TypeConverter(GetType(LocalizedBoolYesNoConverter))>
		Public Property ImpErrorIgnore() As Boolean
			Get
				Return _ImpErrorIgnore
			End Get
			Set(ByVal Value As Boolean)
				If _ImpErrorIgnore <> Value Then
					_ImpErrorIgnore = Value
				End If
			End Set
		End Property

		<DisplayName("_ImpComment"),
		Description("_ImpComment"),
		Category("General"),
		LocalizedDisplayMode("409")>
		Public Property ImpComment() As String
			Get
				Return _ImpComment
			End Get
			Set(ByVal Value As String)
				If _ImpComment <> Value Then
					_ImpComment = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		<DisplayName("ImpDirDefaultMode"),
		Description("ImpDirDefaultMode"),
		Category("General"),
		LocalizedDisplayMode("410"),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property ImpDirDefaultMode() As JalleLia.IClsDataExchange.enumExpDirDefaultMode
			Get
				Return _ImpDirDefaultMode
			End Get
			Set(ByVal Value As JalleLia.IClsDataExchange.enumExpDirDefaultMode)
				If _ImpDirDefaultMode <> Value Then
					_ImpDirDefaultMode = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		''' <summary>
		''' Holds a path chosen through the file-name editor, which filters to XML files; it stays
		''' empty until a file is picked.
		''' </summary>
		<DisplayName("ImpDsNcDataSchema "),
		Description("ImpDsNcDataSchema "),
		Category("General"),
		[ReadOnly](False),
		LocalizedDisplayMode("510"),
		Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor)),
		LocalizedFileNameEditorAttribute("XML Files (*.xml)|*.xml", 0, False)>
		Public Property ImpDsNcDataSchema() As String
			Get
				Return _ImpDsNcDataSchema
			End Get
			Set(ByVal Value As String)
				If _ImpDsNcDataSchema <> Value Then
					_ImpDsNcDataSchema = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		''' <summary>
		''' Grouped under its own PrimaryKey category in the grid, apart from the General options;
		''' it defaults to Standard.
		''' </summary>
		<DisplayName("PrimaryKeyMode"),
		Description("PrimaryKeyMode"),
		Category("PrimaryKey"),
		LocalizedDisplayMode("520"),
		[ReadOnly](False),
		Browsable(True),
		TypeConverter(GetType(LocalizedEnumConverter))>
		Public Property PrimaryKeyMode() As clsPGAllUsersSettings.enumPrimaryKeyMode
			Get
				Return _PrimaryKeyMode
			End Get
			Set(ByVal Value As clsPGAllUsersSettings.enumPrimaryKeyMode)
				If _PrimaryKeyMode <> Value Then
					_PrimaryKeyMode = Value
					_SettingsChanged = True
				End If
			End Set
		End Property

		''' <summary>
		''' Seeds and then reads all twelve entries. Fields are set directly rather than through the
		''' properties, so the reads themselves never raise _SettingsChanged.
		''' </summary>
		Public Sub LoadSettings()
			Try
				' Seeding first means each entry exists before it is read, and a missing entry is
				' also written to the store with its default.
				SettingsDefault()

				With _StU
					'----init local settings
					_DcKey = .Item(_Key & "_DcKey", "")
					_ImpMode = .Item(_Key & "_ImpMode", enumExpMode.DataCopyFilesCopy)
					_ImpRowModeM = .Item(_Key & "_ImpRowModeM", enumExpRowModeM.Add)
					_ImpRowModeD = .Item(_Key & "_ImpRowModeD", enumExpRowModeD.AddUpdate)
					_DatStructurMode = .Item(_Key & "_DatStructurMode", enumCamDatStructurMode.DatNc)
					_ImpFileOverwrite = .Item(_Key & "_ImpFileOverwrite", False)
					_ImpErrorIgnore = .Item(_Key & "_ImpErrorIgnore", False)
					_ImpComment = .Item(_Key & "_ImpComment", "")
					_DcFrmSize = .Item(_Key & "_DcFrmSize", New Size(0, 0))
					_ImpDirDefaultMode = .Item(_Key & "_ImpDirDefaultMode", enumExpDirDefaultMode.DirDefF)
					_ImpDsNcDataSchema = .Item(_Key & "_ImpDsNcDataSchema", "")
					_PrimaryKeyMode = .Item(_Key & "_PrimaryKeyMode", clsPGAllUsersSettings.enumPrimaryKeyMode.Standard)


				End With

				With _StA
				End With
				' A completed load counts as unchanged, even if changes were pending before the
				' reload.
				_SettingsChanged = False
			Catch ex As Exception
				' On failure, fields read before the error keep their new values and later fields
				' keep their old ones; the flag is not cleared.
				MsgBox(ex.ToString, MsgBoxStyle.Critical)
			End Try
		End Sub

		''' <summary>
		''' Writes every field, whether or not _SettingsChanged is set, under the same entry names
		''' that LoadSettings reads.
		''' </summary>
		Public Sub SaveSettings()
			Try
				With _StU
					.Item(_Key & "_DcKey", Nothing) = _DcKey
					.Item(_Key & "_ImpMode", Nothing) = _ImpMode
					.Item(_Key & "_ImpRowModeM", Nothing) = _ImpRowModeM
					.Item(_Key & "_ImpRowModeD", Nothing) = _ImpRowModeD
					.Item(_Key & "_DatStructurMode", Nothing) = _DatStructurMode
					.Item(_Key & "_ImpFileOverwrite", Nothing) = _ImpFileOverwrite
					.Item(_Key & "_ImpErrorIgnore", Nothing) = _ImpErrorIgnore
					.Item(_Key & "_ImpComment", Nothing) = _ImpComment
					.Item(_Key & "_DcFrmSize", Nothing) = _DcFrmSize
					.Item(_Key & "_ImpDirDefaultMode", Nothing) = _ImpDirDefaultMode
					.Item(_Key & "_ImpDsNcDataSchema", Nothing) = _ImpDsNcDataSchema
					.Item(_Key & "_PrimaryKeyMode", Nothing) = _PrimaryKeyMode

				End With

				With _StA
				End With
				' Reached only if every write succeeds; an exception skips it, so the flag stays
				' raised after a failed save.
				_SettingsChanged = False
			Catch ex As Exception
				MsgBox(ex.ToString, MsgBoxStyle.Critical)
			End Try
		End Sub

		''' <summary>
		''' Adds an entry only when its name is missing from _StU and never overwrites an existing
		''' value, so stored user choices survive each load.
		''' </summary>
		Private Sub SettingsDefault()
			Try
				Dim strKey As String = ""

				strKey = _Key & "_DcKey"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = ""
				strKey = _Key & "_ImpMode"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = enumExpMode.DataCopyFilesCopy
				strKey = _Key & "_ImpRowModeM"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = enumExpRowModeM.Add
				strKey = _Key & "_ImpRowModeD"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = enumExpRowModeD.AddUpdate
				strKey = _Key & "_DatStructurMode"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = enumCamDatStructurMode.DatNc
				strKey = _Key & "_ImpFileOverwrite"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = False
				strKey = _Key & "_ImpErrorIgnore"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = False
				strKey = _Key & "_ImpComment"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = ""
				strKey = _Key & "_DcFrmSize"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = New Size(0, 0)
				strKey = _Key & "_ImpDirDefaultMode"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = enumExpDirDefaultMode.DirDefF
				strKey = _Key & "_ImpDsNcDataSchema"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = ""
				strKey = _Key & "_PrimaryKeyMode"
				If Not _StU.ContainsKey(strKey) Then _StU.Item(strKey, Nothing) = clsPGAllUsersSettings.enumPrimaryKeyMode.Standard

			Catch ex As Exception
				' A failure here stops seeding the remaining entries, but only the message is
				' shown, and LoadSettings still goes on to read every entry.
				MsgBox(ex.Message, MsgBoxStyle.Critical)
			End Try
		End Sub
	End Class
	'public class
'namespace
