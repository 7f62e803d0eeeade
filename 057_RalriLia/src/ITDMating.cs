/*
 * Declares a dual COM interface for a set of mating constraints addressed by integer index.
 * AddConstraint builds a constraint from a type, an option, a moving and a reference object, two
 * snap types and an offset, and returns an int. Most other methods read or write one field of the
 * constraint chosen by constraintIndex: moving and reference objects, type, offset, alignment or
 * angle. AddAxialConstraint and AddLockConstraint take the index of an existing constraint instead
 * of a moving and reference object.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("11802216-112E-11D5-A9E3-00105A6E42BC"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
    public interface ITDMating
    {
        /// <summary>
        /// The out Array arrives as a SAFEARRAY, and the COM side sets its element type, not this
        /// declaration.
        /// </summary>
        [DispId(1)]
        void GetConstraints(out Array constraintIndex);

        /// <summary>
        /// pOffset goes as IDispatch, unlike SetOffsetVal, which takes an ILength interface, so any
        /// automation object is accepted here.
        /// </summary>
        [DispId(2)]
        int AddConstraint([In] TD_MATING_CONSTRAINT_TYPE mcType, [In] int pOption, [In, MarshalAs(UnmanagedType.Interface)] ISmartId moveObj, [In, MarshalAs(UnmanagedType.Interface)] ISmartId refObj, [In] TD_SNAP_TYPE pt1, [In] TD_SNAP_TYPE pt2, [In, MarshalAs(UnmanagedType.IDispatch)] object pOffset);

        [DispId(3)]
        void GetMovingObj([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ISmartId movObj);

        [DispId(4)]
        void SetMovingObj([In] int constraintIndex, [In, MarshalAs(UnmanagedType.Interface)] ISmartId movObj);

        [DispId(5)]
        void RemoveConstraint([In] int constraintIndex);

        [DispId(6)]
        void GetReferenceObj([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ISmartId refObj);

        [DispId(7)]
        void SetReferenceObj([In] int constraintIndex, [In, MarshalAs(UnmanagedType.Interface)] ISmartId refObj);

        [DispId(8)]
        void GetConstrTyp([In] int constraintIndex, out TD_MATING_CONSTRAINT_TYPE mcType);

        [DispId(9)]
        void SetConstrTyp([In] int constraintIndex, [In] TD_MATING_CONSTRAINT_TYPE mcType);

        [DispId(10)]
        void GetOffsetVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ILength val);

        [DispId(11)]
        void SetOffsetVal([In] int constraintIndex, [In, MarshalAs(UnmanagedType.Interface)] ILength val);

        [DispId(12)]
        void GetAlignment([In] int constraintIndex, out bool alignment);

        [DispId(13)]
        void SetAlignment([In] int constraintIndex, [In] bool alignment);

        /// <summary>
        /// The two vectors and the angle are added to the constraint at concentricConstraintIndex,
        /// and no new index is returned.
        /// </summary>
        [DispId(16)]
        void AddAxialConstraint([In] int concentricConstraintIndex, [MarshalAs(UnmanagedType.Interface), In] IVector moveObj, [MarshalAs(UnmanagedType.Interface), In] IVector refObj, [MarshalAs(UnmanagedType.Interface), In] IAngle Angle);

        /// <summary>
        /// Unlike the other getters, val is passed by ref, so the caller passes an assigned
        /// variable and reads the result back from it.
        /// </summary>
        [DispId(17)]
        void GetAngleVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] ref IAngle val);

        /// <summary>
        /// val has no [In] attribute, but a by-value interface parameter is marshaled in only
        /// anyway.
        /// </summary>
        [DispId(18)]
        void SetAngleVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] IAngle val);

        [DispId(19)]
        void AddLockConstraint([In] int concentricConstraintIndex);

        /// <summary>
        /// Both alignment flags of one axial constraint come back in a single call through two out
        /// parameters.
        /// </summary>
        [DispId(20)]
        void GetAxialDirectionsAlignments([In] int axialConstraintIndex, out bool moveAlign, out bool refAlign);
    }
}
