/*
 * Wraps a COM history event as a ComImport class whose extern stubs forward each call to the
 * native object. Its members read and replace parameter references, either one at a time by value
 * kind and index or as whole arrays. Others drive the event's state through activate, deactivate,
 * delete, undo and redefine calls, and query flags such as active, deleted, undone or needing an
 * update. Reference arrays come back as SAFEARRAYs of IDispatch, surfaced as untyped System.Array
 * values.
 */
using System;

namespace RalriLia
{
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.Guid("D3442082-C991-11D3-BDD6-00500400405B")]
    public partial class TDHEventClass : ITDHEvent, TDHEvent, global::RalriLia.ISmartId, global::RalriLia.ITDNode, global::RalriLia.ITDFeature
    {
        /// <summary>
        /// Matches the entity classes' Clone at DispId 3 and returns the copy as IObject.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern IObject Clone([global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// Also sits at DispId 5, as in the entity classes. Callers that omit trick pass 0.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispId(5)]
        public virtual extern object get_SmartId([global::System.Runtime.InteropServices.In()] int trick = (int)0);

        /// <summary>
        /// Returns a SAFEARRAY whose elements are IDispatch pointers typed as ITDParRef. The
        /// managed result is an untyped System.Array, so each element must be cast to ITDParRef.
        /// Selection is by the TD_GETREFS_ENUM mask.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = global::System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(global::RalriLia.ITDParRef))]
        [global::System.Runtime.InteropServices.DispId(10)]
        public virtual extern global::System.Array get_ParamRefs([global::System.Runtime.InteropServices.In()] global::RalriLia.TD_GETREFS_ENUM mask);

        /// <summary>
        /// Single-reference getter keyed by a HistEvNType and a 32-bit index. Its write counterpart
        /// is the method apply_ParamRef at DispId 14, not a set_ accessor, so writes are method
        /// calls and not property assignments.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispId(11)]
        public virtual extern global::RalriLia.ITDParRef get_ParamRef([global::System.Runtime.InteropServices.In()] global::RalriLia.HistEvNType val_id, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)] int index);

        /// <summary>
        /// Same SAFEARRAY-of-ITDParRef return as get_ParamRefs, but selected by a HistEvNType
        /// instead of a mask.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.CompilerServices.SpecialName]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = global::System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(global::RalriLia.ITDParRef))]
        [global::System.Runtime.InteropServices.DispId(12)]
        public virtual extern global::System.Array get_ParamNRefs([global::System.Runtime.InteropServices.In()] global::RalriLia.HistEvNType val_id);

        /// <summary>
        /// Takes an ITDEnumRefsNtuple interface pointer. The array getters return ITDParRef arrays,
        /// so the type going in differs from the types that come out.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(13)]
        public virtual extern void apply_ParamNRefs([global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.ITDEnumRefsNtuple newRefs);

        /// <summary>
        /// Takes the same HistEvNType and index keys as get_ParamRef, plus the ITDParRef to apply.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(14)]
        public virtual extern void apply_ParamRef([global::System.Runtime.InteropServices.In()] global::RalriLia.HistEvNType val_id, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I4)] int index, [global::System.Runtime.InteropServices.In()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::RalriLia.ITDParRef pVal);

        /// <summary>
        /// Sits at DispId 17 here, unlike 12 in the entity classes, so late-bound calls to Update
        /// need a per-type dispatch ID.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(17)]
        public virtual extern void Update();

        /// <summary>
        /// Activate, Deactivate and IsActive work as a set. No state is cached on the managed side,
        /// so each IsActive call asks the COM object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(18)]
        public virtual extern void Activate();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(19)]
        public virtual extern void Deactivate();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(20)]
        public virtual extern bool IsActive();

        /// <summary>
        /// Uses DispId 21, not the 24 used by the entity classes.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(21)]
        public virtual extern bool isDeleted();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(22)]
        public virtual extern bool isUndone();

        /// <summary>
        /// A single bool selects between hiding and showing. areDimsVisible at DispId 31 is the
        /// matching query.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(24)]
        public virtual extern void HideUnhideDims([global::System.Runtime.InteropServices.In()] bool onoff);

        /// <summary>
        /// Nothing here pairs startRedefine with endRedefine. Keeping them balanced is up to the
        /// caller, including when an exception is thrown between the two calls.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(25)]
        public virtual extern void startRedefine();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(26)]
        public virtual extern void endRedefine();

        /// <summary>
        /// Delete, SetDeleted and Undo are separate dispatch calls, and isDeleted and isUndone are
        /// the queries that read the result back.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(29)]
        public virtual extern void Delete();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(30)]
        public virtual extern void Undo();

        [global::System.Runtime.InteropServices.DispId(31)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool areDimsVisible();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(32)]
        public virtual extern bool hasDeadParent();

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(33)]
        public virtual extern bool needsUpdate();

        [global::System.Runtime.InteropServices.DispId(36)]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetDeleted();

        /// <summary>
        /// Takes a TD_HOLE_CONVTYPE by value and returns nothing. Unlike every other member of this
        /// class, it carries no DispId attribute.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ConvertHole(global::RalriLia.TD_HOLE_CONVTYPE ptype);
    }
}
