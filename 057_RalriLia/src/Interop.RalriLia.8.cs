/*
 * Gives .NET code a typed handle on a native COM grid entity. Casting a COM object to this
 * interface and calling a member sends the call through the runtime's interop layer to the native
 * implementation, which keeps all the state. Arguments and results are converted as the MarshalAs
 * attributes say. Bulk data such as node, normal, color and attribute arrays travels as
 * IEnumerator objects, which the custom marshaler converts to and from IEnumVARIANT. Members that
 * share a DispId and carry get_ and set_ prefixes form one indexed property, read and written
 * through the same dispatch number.
 */
namespace RalriLia
{
  using System.Runtime.InteropServices;

  /// <summary>
  /// Casting a COM object to this interface queries the native object for this GUID, so a changed
  /// GUID makes the cast throw InvalidCastException.
  /// </summary>
  [System.Runtime.InteropServices.ComImportAttribute()]
  [System.Runtime.InteropServices.GuidAttribute("D3442083-C991-11D3-BDD6-00500400405B")]
  [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
  public interface ITDGrid : ITDGeomEntity
  {
    [System.Runtime.InteropServices.DispIdAttribute(3)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IObject Clone([MarshalAs(UnmanagedType.Interface)] [In] Document pDoc);

    /// <summary>
    /// trick is optional with a default of 0, so callers can omit it; the result arrives as an
    /// IDispatch pointer wrapped in object and must be cast or used late-bound.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(5)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);

    [System.Runtime.InteropServices.DispIdAttribute(12)]
    void Update();

    [System.Runtime.InteropServices.DispIdAttribute(13)]
    void SetMove([MarshalAs(UnmanagedType.Interface)] [In] IMatrix motion);

    [System.Runtime.InteropServices.DispIdAttribute(14)]
    void Draw();

    [System.Runtime.InteropServices.DispIdAttribute(24)]
    bool isDeleted();

    [System.Runtime.InteropServices.DispIdAttribute(54)]
    [return: MarshalAs(UnmanagedType.I4)]
    int get_NumElementVertexes([In] int iElement);

    [System.Runtime.InteropServices.DispIdAttribute(56)]
    [return: MarshalAs(UnmanagedType.I4)]
    int get_NodeIndex([In] int iVrtxInd);

    /// <summary>
    /// The three coordinates come back through out parameters filled by the native call, so the
    /// caller supplies three double variables; PutNodeCoord takes the same index along with the
    /// values to store.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(58)]
    void GetNodeCoord([In] int iNodeCoord, out double pNodeCoordX, out double pNodeCoordY, out double pNodeCoordZ);

    [System.Runtime.InteropServices.DispIdAttribute(59)]
    void PutNodeCoord([In] int iNodeCoord, [In] double dNodeCoordX, [In] double dNodeCoordY, [In] double dNodeCoordZ);

    [System.Runtime.InteropServices.DispIdAttribute(63)]
    [return: MarshalAs(UnmanagedType.I4)]
    int get_NormalIndex([In] int iVrtxInd);

    [System.Runtime.InteropServices.DispIdAttribute(64)]
    void GetNormalCoord([In] int iNormalCoord, out double pNormalCoordX, out double pNormalCoordY, out double pNormalCoordZ);

    [System.Runtime.InteropServices.DispIdAttribute(65)]
    void PutNormalCoord([In] int iNormalCoord, [In] double dNormalCoordX, [In] double dNormalCoordY, [In] double dNormalCoordZ);

    /// <summary>
    /// Shares DispId 71 with set_Attributes, making the two the read and write halves of one
    /// property indexed by eItemType; the returned IEnumVARIANT is wrapped as a managed
    /// IEnumerator, so foreach works on it.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(71)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))]
    System.Collections.IEnumerator get_Attributes([In] TD_GRID_ITEM_TYPE eItemType);

    [System.Runtime.InteropServices.DispIdAttribute(71)]
    void set_Attributes([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vAttrArr);

    [System.Runtime.InteropServices.DispIdAttribute(72)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))]
    System.Collections.IEnumerator get_UniformAttributes([In] TD_GRID_ITEM_TYPE eItemType);

    /// <summary>
    /// Indexed by both eItemType and the attribute name, which travels as a BSTR;
    /// set_UniformAttributeValues uses DispId 73 as the write half.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(73)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))]
    System.Collections.IEnumerator get_UniformAttributeValues([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.BStr)] [In] string bAttrName);

    [System.Runtime.InteropServices.DispIdAttribute(73)]
    void set_UniformAttributeValues([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.BStr)] [In] string bAttrName, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vAttrValues);

    [System.Runtime.InteropServices.DispIdAttribute(74)]
    void AddUniformAttribute([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.BStr)] [In] string bAttrName, [In] ushort vAttrType);

    [System.Runtime.InteropServices.DispIdAttribute(75)]
    void RemoveUniformAttribute([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.BStr)] [In] string bAttrName);

    /// <summary>
    /// DispId 76 pairs this getter with set_ItemAttributes, addressing one item by eItemType and
    /// iItemIndex and passing its attributes as a GridAttributes interface pointer.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(76)]
    [return: MarshalAs(UnmanagedType.Interface)]
    GridAttributes get_ItemAttributes([In] TD_GRID_ITEM_TYPE eItemType, [In] int iItemIndex);

    [System.Runtime.InteropServices.DispIdAttribute(76)]
    void set_ItemAttributes([In] TD_GRID_ITEM_TYPE eItemType, [In] int iItemIndex, [MarshalAs(UnmanagedType.Interface)] [In] GridAttributes vAttr);

    [System.Runtime.InteropServices.DispIdAttribute(77)]
    [return: MarshalAs(UnmanagedType.I4)]
    int get_NumUniformAttributes([In] TD_GRID_ITEM_TYPE eItemType);

    /// <summary>
    /// IEnumVARIANT carries no length, so element, node and normal counts are passed as separate
    /// integers beside their enumerators; iNNorms defaults to 0 and the two normal enumerators are
    /// optional, so a call can stop after dGivenTolerance.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(78)]
    void SetHomogeneousData([In] int iTopoDim, [In] int iNElemVertexes, [In] int iNElems, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vNodeIndArr, [In] int iNNodes, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vNodeArr, [In] double dGivenTolerance, [In, Optional, DefaultParameterValue(0)] int iNNorms, [In, Optional, MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] System.Collections.IEnumerator vNormIndArr, [In, Optional, MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] System.Collections.IEnumerator vNormArr);

    /// <summary>
    /// Takes only node data plus an optional normal enumerator, without the element or node-index
    /// arrays that SetHomogeneousData takes.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(79)]
    void SetPointCloudData([In] int iNNodes, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vNodeArr, [In] double dGivenTolerance, [In, Optional, MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] System.Collections.IEnumerator vNormArr);

    [System.Runtime.InteropServices.DispIdAttribute(81)]
    void SetColors([In] TD_GRID_ITEM_TYPE eItemType, [In] bool bUseNormals, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vRGBValues);

    [System.Runtime.InteropServices.DispIdAttribute(82)]
    void SetThematicDisplay([In] TD_GRID_ITEM_TYPE eItemType, [MarshalAs(UnmanagedType.Interface)] [In] IRgbData pStartColor, [MarshalAs(UnmanagedType.Interface)] [In] IRgbData pEndColor, [In] TD_COLOR_INTERP_MODE eInterpMode, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vFactorValues);

    /// <summary>
    /// The item count iNItems travels beside the vItems enumerator, which, being an IEnumVARIANT,
    /// does not report its own length.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(83)]
    void HighlightPartial([In] TD_HIGHLIGHT_TYPE eLevel, [In] int iNItems, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))] [In] System.Collections.IEnumerator vItems);

    /// <summary>
    /// DispId 84 makes this and set_NodeTolerance one property indexed by iNodeCoord.
    /// </summary>
    [System.Runtime.InteropServices.DispIdAttribute(84)]
    double get_NodeTolerance([In] int iNodeCoord);

    [System.Runtime.InteropServices.DispIdAttribute(84)]
    void set_NodeTolerance([In] int iNodeCoord, [In] double pTolerance);
  }
}
