namespace JALBETRA.hyperMILL.API
{
	using System;
	using System.Runtime.InteropServices;
	
	/// <summary>
	/// Entity types available in API.
	/// </summary>
	[System.Runtime.InteropServices.Guid("A6CFC6C3-D89D-4F8A-A68D-D862F114F648")]
	public enum CadEntityType
	{
		/// <summary>
		/// Each member up to kDimDistance is a single bit, so types combine with OR; for example,
		/// kSolid | kCurve gives 0x5. kAll is 0xFFF, the OR of the twelve bits 0x1 through 0x800.
		/// kUnknownEntity is 0xffff and has every one of those bits set, so compare it for equality
		/// before any bit test, or (value &amp; kSolid) != 0 holds for it too.
		/// </summary>
		kSolid = 0x1,
		kSurface = 0x2,
		kCurve = 0x4,
		kPoint = 0x8,
		kFace = 0x10,
		kPolyLine = 0x20,
		/// <summary>
		/// Solid / group tree in general
		/// </summary>
		kGroup = 0x40,
		/// <summary>
		/// Internal Text Object (used for displaying of texts/attributes), no user representation
		/// </summary>
		kText = 0x80,
		/// <summary>
		/// Entity shows "mesh"
		/// </summary>
		kMesh = 0x100,
		/// <summary>
		/// Entity holds graphical attributes but has no geometric representation
		/// </summary>
		kGraphicEntity = 0x200,
		/// <summary>
		/// Angular dimension entity
		/// </summary>
		kDimAngular = 0x400,
		/// <summary>
		/// Distance dimension entity
		/// </summary>
		kDimDistance = 0x800,
		/// <summary>
		/// Combines all entities (flag set)
		/// </summary>
		kAll = 0xFFF,
		/// <summary>
		/// Unknown / unsupported Entity
		/// </summary>
		kUnknownEntity = 0xffff,
	}
	/// <summary>
	/// Flags combine with OR; for example, kCreateImageFlagShowDimensions |
	/// kCreateImageFlagHideHead gives 0x5, which shows dimensions without the holder. A value of 0
	/// sets none of the three.
	/// </summary>
	public enum CreateToolImageFlags
	{
		/// <summary>
		/// Include dimension information in image 
		/// </summary>
		kCreateImageFlagShowDimensions = 0x1,
		/// <summary>
		/// Include free geometry of tool in image
		/// </summary>
		kCreateImageFlagShowFreeToolGeom = 0x2,
		/// <summary>
		/// Do not use "head" (holder) in visualization
		/// </summary>
		kCreateImageFlagHideHead = 0x4,
	}
	/// <summary>
	/// Set of possible filters for entities.
	/// </summary>
	[System.Runtime.InteropServices.Guid("AE51F41D-6786-4B29-8BF4-BB1CED2F8C04")]
	public enum EntityFilterType
	{
		/// <summary>
		/// Only groups.
		/// </summary>
		kGroupFilter = 0x1,
		/// <summary>
		/// Only solids.
		/// </summary>
		kSolidFilter = 0x2,
		/// <summary>
		/// Only features.
		/// </summary>
		kFeatureFilter = 0x4,
		/// <summary>
		/// All filters.
		/// </summary>
		kAllFilters = 0x8,
		/// <summary>
		/// Unknown / unsupported Filter
		/// </summary>
		kUnknownFilter = 0xffff,
	}
	/// <summary>
	/// The two Stop members are 0, so a bit test cannot find them; apply the matching mask instead.
	/// For flags 0x9, 0x9 &amp; kGenerateHMReportOutdatedJobStrategyMask (0x6) is 0, the stop
	/// value, and 0x9 &amp; kGenerateHMReportInvalidJobStrategyMask (0x18) is 0x8, the continue
	/// value; bit 0x1 is the folder override. Because two names share the value 0, Enum.ToString on
	/// 0 may print either one.
	/// </summary>
	public enum GenerateHmReportFlags
	{
		// Overriding the report folder
		/// <summary>
		/// Specify if the target folder in CUT::GenerateHmReport is to be overridden
		/// (Does not work with duplicated job names)
		/// </summary>
		kGenerateHMReportOverrideFolder = 0x1,
		/// <summary>
		/// Stop on outdated job (it's the default for flags 0)
		/// </summary>
		kGenerateHMReportStopOnOutdatedJobs = 0x0,
		/// <summary>
		/// Continue on outdated job
		/// </summary>
		kGenerateHMReportContinueOnOutdatedJobs = 0x2,
		/// <summary>
		/// Ask on outdated job
		/// </summary>
		kGenerateHMReportAskContinueOnOutdatedJobs = 0x4,
		/// <summary>
		/// Bitmask covering all flags for outdated job
		/// </summary>
		kGenerateHMReportOutdatedJobStrategyMask = 0x6,
		/// <summary>
		/// Stop on outdated job or invalid job (it's the default for flags 0)
		/// </summary>
		kGenerateHMReportStopOnInvalidJobs = 0x0,
		/// <summary>
		/// Continue on outdated job or invalid job
		/// </summary>
		kGenerateHMReportContinueOnInvalidJobs = 0x8,
		/// <summary>
		/// Ask on outdated job or invalid job
		/// </summary>
		kGenerateHMReportAskContinueOnInvalidJobs = 0x10,
		/// <summary>
		/// Bitmask covering all flags for outdated job + invalid job
		/// </summary>
		kGenerateHMReportInvalidJobStrategyMask = 0x18,
	}
	/// <summary>
	/// The extern InternalCall methods have no managed body and are dispatched through COM interop
	/// to the registered server. The ComSourceInterfaces string is a null-separated list of event
	/// interface names and ends with a double null.
	/// </summary>
	[System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.Guid("DAF4EA83-909D-411B-941A-4A351DAF6DCE")]
	[System.Runtime.InteropServices.ComSourceInterfaces("JALBETRA.hyperMILL.API._IHMEventManagerEvents\0\0")]
	public class HMEventManagerClass : IHMEventManager, HMEventManager, _IHMEventManagerEvents_Event
	{
		/// <summary>
		/// The event name is passed as a BSTR by reference, so the argument must be a variable, and
		/// it may hold a different string when the call returns. DispId 1 must match the id the
		/// server assigns, or late-bound calls reach a different member.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(1)]
		public virtual extern void RegisterEvent([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string @event);

		/// <summary>
		/// Takes the same by-ref BSTR as RegisterEvent, and DispId 2 must likewise match the
		/// server.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(2)]
		public virtual extern void DeregisterEvent([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string @event);

		public virtual extern event _IHMEventManagerEvents_OnEventEventHandler OnEvent;
	}
	/// <summary>
	/// kHMRemAll is 0x80ff: the low byte 0xff plus kHMUnusedOnly 0x8000. It covers kHMRemTool
	/// through kHMRemStockGenerated (0x1 to 0x40) but not kHMRemJobs 0x1000 or kHMRemJobLists
	/// 0x2000. Those must be OR'd in, giving 0xb0ff. Bit 0x80 is set in kHMRemAll although no
	/// member names it.
	/// </summary>
	[System.Runtime.InteropServices.Guid("C8AF0F96-123C-4182-86C3-71DD3EA2A298")]
	public enum HMRemoveOption
	{
		/// <summary>
		/// Remove unused tool (flag set)
		/// </summary>
		kHMRemTool = 0x1,
		/// <summary>
		/// Remove unused frame (flag set)
		/// </summary>
		kHMRemFrame = 0x2,
		/// <summary>
		/// Remove unused model (flag set)
		/// </summary>
		kHMRemModel = 0x4,
		/// <summary>
		/// Remove unused transformation (flag set)
		/// </summary>
		kHMRemTransformation = 0x8,
		/// <summary>
		/// Remove unused feature (flag set)
		/// </summary>
		kHMRemFeature = 0x10,
		/// <summary>
		/// Remove unused stock  (flag set)
		/// </summary>
		kHMRemStock = 0x20,
		/// <summary>
		/// Remove unused automatically generated stock (flag set)
		/// </summary>
		kHMRemStockGenerated = 0x40,
		/// <summary>
		/// Remove unused jobs (flag set)
		/// </summary>
		kHMRemJobs = 0x1000,
		/// <summary>
		/// Remove unused job lists (flag set)
		/// </summary>
		kHMRemJobLists = 0x2000,
		/// <summary>
		/// Remove only those that are not referenced (flag set)
		/// </summary>
		kHMUnusedOnly = 0x8000,
		/// <summary>
		/// Combines all options (flag set)
		/// </summary>
		kHMRemAll = 0x80ff,
	}
	/// <summary>
	/// root interface of API
	/// </summary>
	[System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.Guid("89ECD2AB-FF32-49BC-A570-FD2D800D0E2E")]
	[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
	public interface IApi
	{
		/// <summary>
		/// returns root COM object (Application)
		/// </summary>
		/// <returns>Application See Also: Application</returns>
		[System.Runtime.InteropServices.DispId(1)]
		Application Application
		{
			// The extern getter is forwarded to the COM object. MarshalAs Interface returns the
			// interface pointer wrapped in a runtime callable wrapper.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
			[System.Runtime.InteropServices.DispId(1)]
			get;
		}

	}
	/// <summary>
	/// Provides basic functions for hyperMILL applications, amongst others access to all open documents
	/// </summary>
	[System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.Guid("98149E36-FE8A-4002-B0B3-5041941FD1EC")]
	[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
	public interface IBaseApplication
	{
		/// <summary>
		/// Get the BaseDocumentManager
		/// </summary>
		/// <returns>IBaseDocumentManager See Also: IBaseDocumentManager</returns>
		[System.Runtime.InteropServices.DispId(1)]
		IBaseDocumentManager BaseDocumentManager
		{
			// Returned as an interface pointer in a runtime callable wrapper.
			// Marshal.ReleaseComObject ends its reference before garbage collection would.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
			[System.Runtime.InteropServices.DispId(1)]
			get;
		}

		/// <summary>
		/// Get the currently active base document
		/// </summary>
		[System.Runtime.InteropServices.DispId(2)]
		IBaseDocument ActiveBaseDocument
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
			[System.Runtime.InteropServices.DispId(2)]
			get;
		}

		/// <summary>
		/// Returns an array that contains all currently open base documents
		/// </summary>
		/// <returns>IBaseDocumentCollection See Also: IBaseDocumentCollection</returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(3)]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
		IBaseDocument[] GetBaseDocuments();

		/// <summary>
		/// Gets the name of the base application.
		/// </summary>
		[System.Runtime.InteropServices.DispId(4)]
		string Name
		{
			// The BSTR result is converted to a managed string by the marshaler.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
			[System.Runtime.InteropServices.DispId(4)]
			get;
		}

		/// <summary>
		/// Gets the base application version.
		/// </summary>
		[System.Runtime.InteropServices.DispId(5)]
		string Version
		{
			// Returned as a plain string, not System.Version, so it must be parsed before any
			// ordered comparison.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
			[System.Runtime.InteropServices.DispId(5)]
			get;
		}

		/// <summary>
		/// Gets the GfxFactory. (this is a COM InterfacePointer)
		/// </summary>
		/// <remarks>
		/// Should only be used with c-style programming language.
		/// 
		/// Don't use this method!
		/// </remarks>
		[System.Runtime.InteropServices.DispId(6)]
		object GeomFactory
		{
			// Marshaled as Struct, meaning a VARIANT, so the managed type is object and the caller
			// has to cast the result.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
			[System.Runtime.InteropServices.DispId(6)]
			get;
		}

		/// <summary>
		/// Calculate the persistent Id for the given geometric entity objects.
		/// </summary>
		/// <remarks>
		/// In addition, the given entities are added to the internal list of the base application, that
		/// means all further changes on these entities are tracked.
		/// </remarks>
		/// <returns>SAFEARRAY(VARIANT) See Also: TBaseApi::Persist</returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(7)]
		void Persist([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEnt, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] ref object[] pGeomEnt, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IBaseDocument pDoc);

		/// <summary>
		/// The reverse of Persist, converts a persistent object into geometric representation.
		/// </summary>
		/// <returns>SAFEARRAY(VARIANT)</returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(8)]
		void GetGeomObjects([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] out object[] ppGeomEnt, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] ref object[] pCadEnt);

		/// <summary>
		/// Quit hyperMILL.
		/// </summary>
		/// <remarks>
		/// Whether the quit process really succeeds depends on the application. hyperMILL displays a
		/// message asking whether the program should in fact really be aborted.
		/// </remarks>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(9)]
		void Quit();

		/// <summary>
		/// Searches for a hyperMILL-Window with the given name and returns its Window Handle.
		/// </summary>
		/// <invariant>
		/// Case sensitive.
		/// </invariant>
		/// <returns>HWND</returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(10)]
		[return: System.Runtime.InteropServices.ComAliasName("JALBETRA.hyperMILL.API.PINT_PTR")]
		long GetWindowHandleByName([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string windowName);

		/// <summary>
		/// Updates visibility filter for internal entity list.
		/// </summary>
		/// <remarks>
		/// Internal entity list contains contains all entities that have been references since beginning of
		/// the program. Entities are added to the list when API object references CAD entities: when
		/// creating Projects, models, change job state etc. (see above mentioned GetHMJobState
		/// examples). When visibility filter is used (e.g. API client runs in headless mode), some of the
		/// entities (either invisible or internal) are filtered out from the new list. 
		/// </remarks>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(11)]
		void UpdateVisibilityFilter([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IBaseDocument pDoc);

	}
	/// <summary>
	/// Contains functionality for merging files into a hyperMILL base document. (In case of NC documents, use IHMFileMerger.)
	/// </summary>
	/// <remarks>
	/// Files, that have been exported once, can't be imported anymore.
	/// </remarks>
	[System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.Guid("6A11F8BC-3A3B-42A8-BCE1-2B276E84093F")]
	[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
	public interface IBaseDocFileMerger
	{
		/// <summary>
		/// This will not be needed anymore in future
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(1)]
		void SetLayerSettings([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sourceLayer, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string targetLayer);

		/// <summary>
		/// This will not be needed anymore in future
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(2)]
		void SetMaterialSettings([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst = 3)] double[] sourceRGB, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst = 3)] double[] tgtRGB);

		/// <summary>
		/// Set entity filter for import operation.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(3)]
		void SetEntityFilter([System.Runtime.InteropServices.In][System.Runtime.InteropServices.ComAliasName("JALBETRA.hyperMILL.API.CadEntityType")] CadEntityType Filter);

		/// <summary>
		/// Merge file into base document.
		/// </summary>
		/// <remarks>
		/// System will try to open a given file and merge it to the implicit document. All entities from
		/// this document will be transformed with given matrix.
		/// 
		/// - STL- and STEP-files (ISO 10303-21) will be handled by internal STL-, respectively STEP
		/// importer.Import will be done either with default parameters or default settings.Imported file
		/// won't be added to contoured/4X/generator file list.
		/// 
		/// - Data from XML-file will be appended to hyperMILL-project.A new project will be created if
		/// hyperMILL project doesn't yet exist.Error message should be shown by application if existing
		/// project does not have project compatible to imported data as  projects already exist.
		/// 
		/// - 4X-files and hyperMILL-artefacts (not xml) will be treated as hyperMILL-NC-Document
		/// (usually *.nc or *.hmc).Current base document must be this type of document, otherwise S_FALSE
		/// will be returned.
		/// 
		/// - Other file types will be tried to be merged by default hyperMILL file merger.S_FALSE will be
		/// returned if import has failed (new S_FALSE-error code creation. Change Detection!).File will be
		/// added to contoured/4X/generator file list and won't add to hyperMILL project
		/// </remarks>
		/// <param name="fileName">IN</param>
		/// <param name="matrix">IN</param>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(4)]
		void Merge([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

		/// <summary>
		/// Reset settings to defaults.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(6)]
		void ResetSettings();

		/// <summary>
		/// Merge file into base document.
		/// </summary>
		/// <remarks>
		/// Filemerger parameters can be set separately. Other then in previous methods, all existing file
		/// merger parameters need to be provided. In case of some for instance xml file formats existing
		/// materials are used as before merging and not set to the material settings in the unmerged file.
		/// </remarks>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(7)]
		void MergeWithParameter([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst = 16)] double[] matrix, [System.Runtime.InteropServices.In] bool withMergeHiddenEntitiesFlag, [System.Runtime.InteropServices.In] bool withMergeMatingsFlag, [System.Runtime.InteropServices.In] bool withMergeSpreadsheetFlag, [System.Runtime.InteropServices.In] bool withMergeAllMaterials, [System.Runtime.InteropServices.In] bool withMergeIgnoreTags, [System.Runtime.InteropServices.In] bool withMergeWorkPlanesFlag, [System.Runtime.InteropServices.In] bool withMergeAllTagsFlag, [System.Runtime.InteropServices.In] bool withMergeSceneFlag);

		/// <summary>
		/// Merge file into base document.
		/// </summary>
		/// <remarks>
		/// Filemerger parameters can be set separately. Other then in previous methods, all existing file
		/// merger parameters need to be provided. In case of some for instance xml file formats existing
		/// materials are used as before merging and not set to the material settings in the unmerged file.
		/// </remarks>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispId(8)]
		void MergeWithParameter2([System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName, [System.Runtime.InteropServices.In][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst = 16)] double[] matrix, [System.Runtime.InteropServices.In] bool withMergeHiddenEntitiesFlag, [System.Runtime.InteropServices.In] bool withMergeMatingsFlag, [System.Runtime.InteropServices.In] bool withMergeSpreadsheetFlag, [System.Runtime.InteropServices.In] bool withMergeAllMaterials, [System.Runtime.InteropServices.In] bool withMergeIgnoreTags, [System.Runtime.InteropServices.In] bool withMergeWorkPlanesFlag, [System.Runtime.InteropServices.In] bool withMergeAllTagsFlag, [System.Runtime.InteropServices.In] bool withMergeSceneFlag, [System.Runtime.InteropServices.In] bool withMergeModelTagsFlag);

	}
}
