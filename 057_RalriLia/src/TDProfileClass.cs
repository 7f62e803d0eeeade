/*
 * Binds managed code to a native profile object over COM. Creating the class with `new` activates
 * the CLSID in the Guid. Each extern InternalCall member then marshals its call to that object,
 * and a failing HRESULT surfaces as a COMException. Curves enter through SetData or AddEntities,
 * and constraints are added, read, changed and removed by ISmartId handle. Solve, Update and Draw
 * are separate argument-free calls whose order the caller decides. With ClassInterfaceType.None,
 * clients reach the object only through the interfaces it lists.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    /// <summary>
    /// Each DispId below must equal the dispatch ID of the same member in the native type library,
    /// or calls made through IDispatch reach a different method.
    /// </summary>
    [Guid("D344208A-C991-11D3-BDD6-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDProfileClass : ITDProfile, TDProfile, ISmartId, ITDEntity2 {

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// SpecialName makes this a property getter; leaving trick out sends 0, and the result
        /// arrives as an untyped IDispatch object the caller must cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(43)]
        public virtual extern void IsOpenLoop([In] int nLoop, out bool ptype);

        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(44)]
        public virtual extern int get_StartLoopIndex([In] int nLoop);

        /// <summary>
        /// The two entity handles and the constraint kind go in, and the handle of the new
        /// constraint comes out in pIsDim.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(46)]
        public virtual extern void AddConstraint([In] TD_CONSTRAINT_TYPE cType, [In, MarshalAs(UnmanagedType.Interface)] ISmartId ent1, [In, MarshalAs(UnmanagedType.Interface)] ISmartId ent2, [MarshalAs(UnmanagedType.Interface)] out ISmartId pIsDim);

        /// <summary>
        /// Unlike get_SmartId this lacks SpecialName, so it and put_DimConstraint are plain methods
        /// rather than a property; the value is returned and its constraint kind is written to
        /// dcType.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        public virtual extern double get_DimConstraint([In, MarshalAs(UnmanagedType.Interface)] ISmartId iSId, out TD_CONSTRAINT_TYPE dcType);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(52)]
        public virtual extern void put_DimConstraint([In, MarshalAs(UnmanagedType.Interface)] ISmartId iSId, [In] double newVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(53)]
        public virtual extern TD_CONSTRAINT_TYPE get_GeomConstraint([In, MarshalAs(UnmanagedType.Interface)] ISmartId iSId);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(54)]
        public virtual extern void Solve();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(56)]
        public virtual extern void RemoveConstraint([MarshalAs(UnmanagedType.Interface)] ISmartId consId);

        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(57)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        public virtual extern Array get_ConstrainedObj([In, MarshalAs(UnmanagedType.Interface)] ISmartId pConstr);

        /// <summary>
        /// pCurves travels by reference as a SAFEARRAY of dispatch pointers typed ISmartId, but
        /// [In] limits marshaling to the inbound direction, so edits the native side makes to the
        /// array are not copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(58)]
        public virtual extern void SetData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pCurves, [In] bool autoConstraint, [In, MarshalAs(UnmanagedType.Interface)] TDArs pWp);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(60)]
        public virtual extern void Is2dProfile(out bool is2d);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(61)]
        public virtual extern void SubstituteEntity([In, MarshalAs(UnmanagedType.Interface)] ISmartId pEntityToRemove, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pEntityToSubst);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(62)]
        public virtual extern void RemoveEntity([In, MarshalAs(UnmanagedType.Interface)] ISmartId pEntityToRemove);

        /// <summary>
        /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so pEntities may
        /// be any value a VARIANT can hold; MakeReference and UnMakeReference take entities the
        /// same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(63)]
        public virtual extern void AddEntities([In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In] bool isReference);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(64)]
        public virtual extern void MakeReference([In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In] bool addCoincidenceConstraint);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(65)]
        public virtual extern void UnMakeReference([In, MarshalAs(UnmanagedType.Struct)] object pEntities);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(66)]
        public virtual extern void AutoConstrain([In] int autoConstrMask);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(67)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDProfile SetWp([In, MarshalAs(UnmanagedType.Interface)] TDArs workPlane, [In] bool copyFlag);
    }
}
