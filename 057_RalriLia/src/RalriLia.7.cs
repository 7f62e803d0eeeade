/*
 * Declares managed wrappers for COM coclasses that a caller creates or receives and then drives
 * only through method calls. Each class is marked ComImport with a Guid that serves as its CLSID,
 * and every member is an extern with a runtime-supplied body, so each call is forwarded to the
 * underlying COM object through the interface it implements. No fields exist on the managed side:
 * boundaries, thickness, drive curves, faces and planes live in the COM object. They move across
 * the boundary as SAFEARRAYs of dispatch pointers, as single interface pointers, or as out
 * parameters. Get and set methods that share a DispId form one dispatch property.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// The TDFeatGenProtClass coclass exposes the following interfaces:
    ///     ITDFeatGenProt
    ///     TDFeatGenProt
    /// </summary>
    [Guid("1031D761-8FB8-461F-9A9C-2CF467739BE3")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatGenProtClass : ITDFeatGenProt, TDFeatGenProt
    {
        /// <summary>
        /// Getter half of the Boundaries property: SpecialName marks it as an accessor, and DispId
        /// 1, shared with set_Boundaries below, joins the two into one dispatch property. The
        /// result arrives as a SAFEARRAY of VT_DISPATCH entries typed as ISmartId, so each element
        /// of the returned Array can be cast to ISmartId.
        /// </summary>
        [DispId(1)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_Boundaries();
        /// <summary>
        /// Passes the array by reference, marked as input. Every element must be an ISmartId object
        /// so that VT_DISPATCH marshaling can take its dispatch pointer. A later get_Boundaries
        /// asks the COM object again, because this class holds no copy.
        /// </summary>
        [DispId(1)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Boundaries([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pProf);

        /// <summary>
        /// Reports the flag through an out parameter instead of a return value; as a COM interop
        /// bool it crosses the boundary as a VARIANT_BOOL.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThin(out bool thin);
        /// <summary>
        /// Thickness elements are declared as ILength, not ISmartId, so a caller casts each element
        /// of the returned array to ILength.
        /// </summary>
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        public virtual extern Array get_Thickness();
        /// <summary>
        /// Setter joined to get_Thickness by DispId 3; the array passed in must hold ILength
        /// objects for the declared VT_DISPATCH marshaling.
        /// </summary>
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pThickness);

        /// <summary>
        /// No SafeArray subtype is declared for ThinSymmetric, so unlike the other array properties
        /// here, this declaration does not tie its element type to ISmartId or ILength.
        /// </summary>
        [DispId(6)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Array get_ThinSymmetric();
        /// <summary>
        /// Setter for ThinSymmetric under the same DispId 6; the element type the COM object
        /// expects is not stated by this declaration.
        /// </summary>
        [DispId(6)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_ThinSymmetric([In] ref Array thinmiddle);

        /// <summary>
        /// DriveCurves getter at DispId 8, returning ISmartId elements in the same way as
        /// Boundaries.
        /// </summary>
        [DispId(8)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_DriveCurves();
        /// <summary>
        /// Writes the drive curves; each element must be an ISmartId.
        /// </summary>
        [DispId(8)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_DriveCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);

        /// <summary>
        /// Start point data is read through a plain method rather than a property: the callee fills
        /// the out array, and no element type is declared for it.
        /// </summary>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetStartPointData(out Array pPts);
        /// <summary>
        /// Counterpart of GetStartPointData under its own DispId 10, taking the array by reference
        /// as input.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetStartPointData([In] ref Array pPts);
    }

    /// <summary>
    /// The TDFeatGenSlotClass coclass exposes the following interfaces:
    ///     ITDFeatGenSlot
    ///     TDFeatGenSlot
    /// </summary>
    [Guid("3821A285-7037-4B96-B20F-B1BC1513EDCC")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatGenSlotClass : ITDFeatGenSlot, TDFeatGenSlot
    {
        /// <summary>
        /// Same members and DispIds as TDFeatGenProtClass but under a different CLSID; Boundaries
        /// is read back as ISmartId elements.
        /// </summary>
        [DispId(1)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_Boundaries();
        /// <summary>
        /// Hands the COM object a new set of boundaries, each entry an ISmartId marshaled as a
        /// dispatch pointer.
        /// </summary>
        [DispId(1)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Boundaries([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pProf);

        /// <summary>
        /// Thin flag, read through an out parameter.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThin(out bool thin);
        /// <summary>
        /// Returns the thickness values as an array of ILength elements.
        /// </summary>
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        public virtual extern Array get_Thickness();
        /// <summary>
        /// Takes ILength elements and shares DispId 3 with the getter above.
        /// </summary>
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pThickness);

        /// <summary>
        /// The element type is undeclared, as in the matching TDFeatGenProtClass member.
        /// </summary>
        [DispId(6)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Array get_ThinSymmetric();
        [DispId(6)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_ThinSymmetric([In] ref Array thinmiddle);

        /// <summary>
        /// Drive curves come back as ISmartId elements at DispId 8.
        /// </summary>
        [DispId(8)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_DriveCurves();
        [DispId(8)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_DriveCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);

        /// <summary>
        /// Filled by the callee; the caller receives whatever array the COM object builds.
        /// </summary>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetStartPointData(out Array pPts);
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetStartPointData([In] ref Array pPts);
    }

    /// <summary>
    /// The TDFeatHoleClass coclass exposes the following interfaces:
    ///     ITDFeatHole
    ///     TDFeatHole
    /// </summary>
    [Guid("1ED48E84-A8FA-11D4-BE22-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatHoleClass : ITDFeatHole, TDFeatHole
    {
        /// <summary>
        /// Sets the type together with optional faces. Both faces default to null, so a caller may
        /// pass only dtyp; a null argument reaches COM as a null interface pointer.
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetHoleType([In] TD_FEATURE_TYPE dtyp, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null);
        /// <summary>
        /// Returns the type and both faces in one call through out parameters, each face as an
        /// ISmartId interface.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetHoleType(out TD_FEATURE_TYPE dtyp, [MarshalAs(UnmanagedType.Interface)] out ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface)] out ISmartId pToFace);
        /// <summary>
        /// Parameterless member of the setter group SetThruAll, SetBlind, SetFromTo, SetThruNext
        /// and SetUpToFace, which use consecutive DispIds 12 to 16.
        /// </summary>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThruAll();
        /// <summary>
        /// Takes a single ILength passed as an interface pointer, not wrapped in an array.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBlind([In, MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        /// <summary>
        /// Both faces are required here, unlike SetHoleType, where they default to null.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetFromTo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThruNext();
        /// <summary>
        /// Takes only the end face as an ISmartId.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetUpToFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        /// <summary>
        /// Reads back the flag that SetNormalTrue sets, through an out parameter.
        /// </summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsNormal(out bool nor);
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetNormalTrue();
    }

    /// <summary>
    /// The TDFeatLinProtClass coclass exposes the following interfaces:
    ///     ITDFeatLinProt
    ///     TDFeatLinProt
    /// </summary>
    [Guid("F0BD5307-12C1-11D5-A9E4-00105A6E42BC")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatLinProtClass : ITDFeatLinProt, TDFeatLinProt
    {
        /// <summary>
        /// Takes no argument; IsThin at DispId 10 reads the flag.
        /// </summary>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThinFalse();
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThin(out bool thin);
        /// <summary>
        /// The height is a single ILength interface pointer.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBlind([In, MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        /// <summary>
        /// Both face arguments are required, and each is passed as an ISmartId interface pointer.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetFromTo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThruNext();
        /// <summary>
        /// The parameter is named pToFac here, while the other classes name it pToFace; callers
        /// passing it by position are unaffected.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetUpToFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFac);
        /// <summary>
        /// The result arrives through an out bool.
        /// </summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsNormal(out bool nor);
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetNormalTrue();
    }

    /// <summary>
    /// The TDFeatLinSlotClass coclass exposes the following interfaces:
    ///     ITDFeatLinSlot
    ///     TDFeatLinSlot
    /// </summary>
    [Guid("F0BD5305-12C1-11D5-A9E4-00105A6E42BC")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatLinSlotClass : ITDFeatLinSlot, TDFeatLinSlot
    {
        /// <summary>
        /// DispIds in this class differ from TDFeatLinProtClass: SetThinFalse is 8 here, not 9.
        /// Because SetThruAll takes 14, SetFromTo through SetNormalTrue each sit one number higher,
        /// so late-bound calls by number must use this class's values.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThinFalse();
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThin(out bool thin);
        /// <summary>
        /// Single ILength height, passed as an interface pointer.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBlind([In, MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        /// <summary>
        /// Parameterless; it occupies DispId 14, which pushes the later setters up by one.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThruAll();
        /// <summary>
        /// Both faces are required, unlike the optional faces of TDFeatHoleClass.SetHoleType.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetFromTo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThruNext();
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetUpToFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        /// <summary>
        /// Out parameter that receives the flag set by SetNormalTrue.
        /// </summary>
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsNormal(out bool nor);
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetNormalTrue();
    }

    /// <summary>
    /// The TDFeatLipProtClass coclass exposes the following interfaces:
    ///     ITDFeatLipProt
    ///     TDFeatLipProt
    /// </summary>
    [Guid("200C79EC-C6B7-435C-8D60-DA1038AF65EC")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatLipProtClass : ITDFeatLipProt, TDFeatLipProt
    {
        /// <summary>
        /// DriveCurves sits at DispId 2 here, not 8 as in TDFeatGenProtClass, so a call by dispatch
        /// number must use 2; elements are ISmartId.
        /// </summary>
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_DriveCurves();
        /// <summary>
        /// Takes the curves as an ISmartId array passed by reference as input.
        /// </summary>
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_DriveCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);
    }

    /// <summary>
    /// The TDFeatLipSlotClass coclass exposes the following interfaces:
    ///     ITDFeatLipSlot
    ///     TDFeatLipSlot
    /// </summary>
    [Guid("7C678248-FDF8-46F6-997D-42EAAC6D5F8D")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatLipSlotClass : ITDFeatLipSlot, TDFeatLipSlot
    {
        /// <summary>
        /// Same DriveCurves declaration and DispId 2 as TDFeatLipProtClass, but under its own
        /// CLSID.
        /// </summary>
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_DriveCurves();
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_DriveCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);
    }

    /// <summary>
    /// The TDFeatMakeSolidClass coclass exposes the following interfaces:
    ///     ITDFeatMakeSolid
    ///     TDFeatMakeSolid
    /// </summary>
    [Guid("C7F3D215-2EE6-4153-B0AE-7A0339B99FD5")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatMakeSolidClass : ITDFeatMakeSolid, TDFeatMakeSolid
    {
        /// <summary>
        /// Returns both outputs in one call: the surfaces as an ISmartId SAFEARRAY, and the flag
        /// through an out bool.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetMakeSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pSurfaces, out bool pSimplFaces);
        /// <summary>
        /// Takes two ISmartId arrays, the original and the new surfaces, plus the flag, which is
        /// passed by value. Both arrays are passed by reference and marked as input.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMakeSolidData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pOrigSrfs, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pNewSrfs, [In] bool pSimplFaces);
    }

    /// <summary>
    /// The TDFeatMirrorClass coclass exposes the following interfaces:
    ///     ITDFeatMirror
    ///     TDFeatMirror
    /// </summary>
    [Guid("1ED48E8C-A8FA-11D4-BE22-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatMirrorClass : ITDFeatMirror, TDFeatMirror
    {
        /// <summary>
        /// Returns both planes through out parameters as IPlane interfaces.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetMirroringPlanes([MarshalAs(UnmanagedType.Interface)] out IPlane pl1, [MarshalAs(UnmanagedType.Interface)] out IPlane pl2);
        /// <summary>
        /// pl2 defaults to null, so a caller may pass one plane; the null then reaches COM as a
        /// null interface pointer.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMirroringPlanes([In, MarshalAs(UnmanagedType.Interface)] IPlane pl1, [In, MarshalAs(UnmanagedType.Interface)] IPlane pl2 = null);
    }
}
