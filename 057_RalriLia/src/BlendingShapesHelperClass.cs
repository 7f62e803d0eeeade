namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class BlendingShapesHelperClass.
    /// </summary>
    /// <seealso cref="RalriLia.IBlendingShapesHelper" />
    /// <seealso cref="RalriLia.BlendingShapesHelper" />
    [ClassInterface((short) 0), Guid("d10d1de3-f029-4b82-9142-6889dfeb3650")]
    [ComImport]
    public class BlendingShapesHelperClass : IBlendingShapesHelper, BlendingShapesHelper
    {
        /// <summary>
        /// Gets the possible continuity.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <returns>BS_CURVES_CONTINUITY.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(4)]
        public virtual extern BS_CURVES_CONTINUITY get_PossibleContinuity([In] BS_WHICH_CURVES pWhich);

        /// <summary>
        /// Gets the discontinuities.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <returns>System.Array.</returns>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern Array get_Discontinuities([In] BS_WHICH_CURVES pWhich);
        
        /// <summary>
        /// Gets the tangency law.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <param name="pLawType">Type of the p law.</param>
        /// <returns>System.Array.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(7)]
        public virtual extern Array get_TangencyLaw([In] BS_WHICH_CURVES pWhich, [In] BS_TANGENCY_LAW_TYPE pLawType);
        
        /// <summary>
        /// Adds the bs control.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <param name="u">The u.</param>
        /// <param name="pVal">The p value.</param>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddBSControl([In] BS_WHICH_CURVES pWhich, [In] double u, [MarshalAs(UnmanagedType.Interface)] out IBSControl pVal);
        
        /// <summary>
        /// Removes the bs control.
        /// </summary>
        /// <param name="pVal">The p value.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        public virtual extern void RemoveBSControl([MarshalAs(UnmanagedType.Interface), In] IBSControl pVal);
        
        /// <summary>
        /// Gets the possible option.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="optdim">The optdim.</param>
        /// <param name="optside">The optside.</param>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetPossibleOption([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, out int optdim, out int optside);
        
        /// <summary>
        /// Gets the left tangent plane normal.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="pNorm">The p norm.</param>
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetLeftTangentPlaneNormal([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, [MarshalAs(UnmanagedType.Interface)] out IVector pNorm);
        
        /// <summary>
        /// Gets the right tangent plane normal.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="pNorm">The p norm.</param>
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetRightTangentPlaneNormal([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, [MarshalAs(UnmanagedType.Interface)] out IVector pNorm);
        
        /// <summary>
        /// Gets a value indicating whether this instance is closed.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <value><c>true</c> if this instance is closed; otherwise, <c>false</c>.</value>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(13)]
        public virtual extern bool get_IsClosed([In] BS_WHICH_CURVES pWhich);
        
        /// <summary>
        /// Gets the all discontinuities.
        /// </summary>
        /// <param name="pWhich">The p which.</param>
        /// <returns>System.Array.</returns>
        [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern Array get_AllDiscontinuities([In] BS_WHICH_CURVES pWhich);
    }
}
