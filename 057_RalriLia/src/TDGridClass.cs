/*
 * Exposes a COM grid object to managed code. The class is marked ComImport with a class GUID, so
 * constructing it asks COM to create the native object. Every member is an extern InternalCall
 * stub with no managed body: the runtime forwards each call to that object through the interfaces
 * the class lists. The members cover entity operations shared with the group class, geometry
 * access by integer index, attributes keyed by TD_GRID_ITEM_TYPE, bulk loading of mesh or point
 * data, and coloring or highlighting. Array-like data travels as IEnumerator values through a
 * custom marshaler, and a failed COM call reaches the caller as an exception.
 */
namespace RalriLia
{
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("D3442084-C991-11D3-BDD6-00500400405B")]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public partial class TDGridClass : global::RalriLia.ITDGrid, global::RalriLia.TDGrid, global::RalriLia.ISmartId, global::RalriLia.ITDEntity2
    {

        /// <summary>
        /// Passes the target Document as an interface pointer and gets the copy back typed as
        /// IObject, not TDGridClass. Code that needs grid members on the result must cast it to a
        /// grid interface first.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispId(3)]
        public virtual extern global::RalriLia.IObject Clone([global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.Document pDoc);

        /// <summary>
        /// Getter of a COM property that takes one int argument. The result is marshalled as
        /// IDispatch and returned as a plain object, so callers cast it or use late binding.
        /// Callers that omit trick pass 0.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispId(5)]
        public virtual extern object get_SmartId([global::System.Runtime.InteropServices.In()] int trick = (int)(0));

        /// <summary>
        /// Takes no arguments and returns nothing. The only feedback the COM side can give the
        /// caller is an exception when the call fails.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(12)]
        public virtual extern void Update();

        /// <summary>
        /// Passes the motion as an IMatrix interface pointer. DispId 13 is the same slot the group
        /// class uses for SetMove, so late-bound code can move either kind of entity through one
        /// dispatch ID.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(13)]
        public virtual extern void SetMove([global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.IMatrix motion);

        /// <summary>
        /// Shares DispId 14 with the group class's Draw, so a late-bound caller can draw either
        /// entity through the same ID.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(14)]
        public virtual extern void Draw();

        /// <summary>
        /// Returns the COM result as a managed bool. Here it sits at DispId 24, while the
        /// history-event class puts its isDeleted at 21, so late-bound code cannot reuse one ID
        /// across those types.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(24)]
        public virtual extern bool isDeleted();

        /// <summary>
        /// Property getter that takes an element index and returns a 32-bit signed int (I4). The
        /// managed stub does no range check on iElement; an out-of-range value goes to the COM
        /// object unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)]
        [global::System.Runtime.InteropServices.DispId(54)]
        public virtual extern int get_NumElementVertexes([global::System.Runtime.InteropServices.In()] int iElement);

        /// <summary>
        /// Takes the int iVrtxInd and returns a 32-bit int. The node coordinate and tolerance
        /// members below take their own index, iNodeCoord, and the stub checks neither index.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)]
        [global::System.Runtime.InteropServices.DispId(56)]
        public virtual extern int get_NodeIndex([global::System.Runtime.InteropServices.In()] int iVrtxInd);

        /// <summary>
        /// Returns three doubles through out parameters, which the runtime fills when the call
        /// returns. The caller's variables therefore need no initial value, and if the COM call
        /// fails an exception is thrown instead of the values being set.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(58)]
        public virtual extern void GetNodeCoord([global::System.Runtime.InteropServices.In()] int iNodeCoord, [global::System.Runtime.InteropServices.Out()] out double pNodeCoordX, [global::System.Runtime.InteropServices.Out()] out double pNodeCoordY, [global::System.Runtime.InteropServices.Out()] out double pNodeCoordZ);

        /// <summary>
        /// Write counterpart of GetNodeCoord with the same index. All four arguments are passed by
        /// value, so nothing changes on the caller's side.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(59)]
        public virtual extern void PutNodeCoord([global::System.Runtime.InteropServices.In()] int iNodeCoord, [global::System.Runtime.InteropServices.In()] double dNodeCoordX, [global::System.Runtime.InteropServices.In()] double dNodeCoordY, [global::System.Runtime.InteropServices.In()] double dNodeCoordZ);

        /// <summary>
        /// Same shape as get_NodeIndex but at its own dispatch ID 63. The normal coordinate methods
        /// that follow take a separate index argument, iNormalCoord.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)]
        [global::System.Runtime.InteropServices.DispId(63)]
        public virtual extern int get_NormalIndex([global::System.Runtime.InteropServices.In()] int iVrtxInd);

        /// <summary>
        /// Mirrors GetNodeCoord: three doubles come back through out parameters for the index
        /// iNormalCoord.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(64)]
        public virtual extern void GetNormalCoord([global::System.Runtime.InteropServices.In()] int iNormalCoord, [global::System.Runtime.InteropServices.Out()] out double pNormalCoordX, [global::System.Runtime.InteropServices.Out()] out double pNormalCoordY, [global::System.Runtime.InteropServices.Out()] out double pNormalCoordZ);

        /// <summary>
        /// Mirrors PutNodeCoord, sending three doubles by value for iNormalCoord.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(65)]
        public virtual extern void PutNormalCoord([global::System.Runtime.InteropServices.In()] int iNormalCoord, [global::System.Runtime.InteropServices.In()] double dNormalCoordX, [global::System.Runtime.InteropServices.In()] double dNormalCoordY, [global::System.Runtime.InteropServices.In()] double dNormalCoordZ);

        /// <summary>
        /// Getter half of the property whose setter is set_Attributes, both at DispId 71. The
        /// custom marshaler wraps the COM enumerator the object returns as a managed IEnumerator,
        /// so results are read with MoveNext and Current, not by index.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [global::System.Runtime.InteropServices.DispId(71)]
        public virtual extern global::System.Collections.IEnumerator get_Attributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType);

        /// <summary>
        /// Setter at the same DispId 71. The marshaler exposes the caller's IEnumerator to COM as
        /// an enumerator of VARIANTs, so any enumerable source works; for a List&lt;object&gt;
        /// named list, pass list.GetEnumerator().
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [global::System.Runtime.InteropServices.DispId(71)]
        public virtual extern void set_Attributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vAttrArr);

        /// <summary>
        /// Has no set_ counterpart at DispId 72 in this class. The members that change the set of
        /// uniform attributes are AddUniformAttribute and RemoveUniformAttribute.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [global::System.Runtime.InteropServices.DispId(72)]
        public virtual extern global::System.Collections.IEnumerator get_UniformAttributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType);

        /// <summary>
        /// Keyed by item type and attribute name. The name goes out as a BSTR, and the values come
        /// back as a managed IEnumerator wrapping the COM enumerator.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [global::System.Runtime.InteropServices.DispId(73)]
        public virtual extern global::System.Collections.IEnumerator get_UniformAttributeValues([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bAttrName);

        /// <summary>
        /// Setter for DispId 73. It takes the same item type and name keys as the getter, plus the
        /// new values as an IEnumerator.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [global::System.Runtime.InteropServices.DispId(73)]
        public virtual extern void set_UniformAttributeValues([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bAttrName, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vAttrValues);

        /// <summary>
        /// Sends the name as a BSTR and vAttrType as an unsigned 16-bit value (U2). The method
        /// returns nothing, so a duplicate or rejected name can only be signalled as an exception.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(74)]
        public virtual extern void AddUniformAttribute([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bAttrName, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U2)] ushort vAttrType);

        /// <summary>
        /// Identifies the attribute by item type and name alone. Like the add call it returns
        /// nothing, so an unknown name can reach the caller only as an exception.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(75)]
        public virtual extern void RemoveUniformAttribute([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bAttrName);

        /// <summary>
        /// Getter of an indexed property at DispId 76, keyed by item type and item index. The
        /// result is a GridAttributes interface pointer.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispId(76)]
        public virtual extern global::RalriLia.GridAttributes get_ItemAttributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] int iItemIndex);

        /// <summary>
        /// Setter of DispId 76 that takes the same two keys plus the GridAttributes value, passed
        /// as an interface pointer.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [global::System.Runtime.InteropServices.DispId(76)]
        public virtual extern void set_ItemAttributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] int iItemIndex, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.GridAttributes vAttr);

        /// <summary>
        /// Count getter for a single item type. The return carries no MarshalAs, so the int maps to
        /// a 32-bit COM integer by default.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [global::System.Runtime.InteropServices.DispId(77)]
        public virtual extern int get_NumUniformAttributes([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType);

        /// <summary>
        /// Bulk loader that sends counts (iNElemVertexes, iNElems, iNNodes, iNNorms) as separate
        /// ints next to the IEnumerator data. The managed stub does not compare any count with what
        /// its enumerator yields, so the caller must keep them consistent. dGivenTolerance is a
        /// plain double passed by value. The last three parameters are marked Optional for COM with
        /// a DefaultParameterValue of 0.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(78)]
        public virtual extern void SetHomogeneousData([global::System.Runtime.InteropServices.In()] int iTopoDim, [global::System.Runtime.InteropServices.In()] int iNElemVertexes, [global::System.Runtime.InteropServices.In()] int iNElems, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNodeIndArr, [global::System.Runtime.InteropServices.In()] int iNNodes, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNodeArr, [global::System.Runtime.InteropServices.In()] double dGivenTolerance, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.Optional()] [global::System.Runtime.InteropServices.DefaultParameterValue(0)] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)] int iNNorms, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.Optional()] [global::System.Runtime.InteropServices.DefaultParameterValue(0)] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNormIndArr, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.Optional()] [global::System.Runtime.InteropServices.DefaultParameterValue(0)] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNormArr);

        /// <summary>
        /// Smaller loader that takes one node count, one node enumerator, a tolerance and an
        /// optional normal enumerator. As with SetHomogeneousData, the count is not checked against
        /// the enumerator on the managed side.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(79)]
        public virtual extern void SetPointCloudData([global::System.Runtime.InteropServices.In()] int iNNodes, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNodeArr, [global::System.Runtime.InteropServices.In()] double dGivenTolerance, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.Optional()] [global::System.Runtime.InteropServices.DefaultParameterValue(0)] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vNormArr);

        /// <summary>
        /// Takes an item type, a bool flag and the RGB values as an IEnumerator. The values are not
        /// checked here; the COM object receives them through the enumerator wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(81)]
        public virtual extern void SetColors([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] bool bUseNormals, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vRGBValues);

        /// <summary>
        /// Sends the two end colors as IRgbData interface pointers, the TD_COLOR_INTERP_MODE as its
        /// integer value, and the factor values as an enumerator.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(82)]
        public virtual extern void SetThematicDisplay([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GRID_ITEM_TYPE eItemType, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.IRgbData pStartColor, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.IRgbData pEndColor, [global::System.Runtime.InteropServices.In()] global::RalriLia.TD_COLOR_INTERP_MODE eInterpMode, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vFactorValues);

        /// <summary>
        /// Passes a TD_HIGHLIGHT_TYPE, the count iNItems and the items as an IEnumerator. As with
        /// the loaders, the count travels separately and is not checked against the enumerator.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(83)]
        public virtual extern void HighlightPartial([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_HIGHLIGHT_TYPE eLevel, [global::System.Runtime.InteropServices.In()] int iNItems, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] global::System.Collections.IEnumerator vItems);

        /// <summary>
        /// Getter at DispId 84 that returns an R8 double for the int index iNodeCoord.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.R8)]
        [global::System.Runtime.InteropServices.DispId(84)]
        public virtual extern double get_NodeTolerance([global::System.Runtime.InteropServices.In()] int iNodeCoord);

        /// <summary>
        /// Setter paired with get_NodeTolerance through DispId 84. It takes the same index and the
        /// new double, passed by value.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName()]
        [global::System.Runtime.InteropServices.DispId(84)]
        public virtual extern void set_NodeTolerance([global::System.Runtime.InteropServices.In()] int iNodeCoord, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.R8)] double pTolerance);
    }
}
