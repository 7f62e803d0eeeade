namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class CurveOnSurfaceModifierClass.
    /// </summary>
    /// <seealso cref="RalriLia.ICurveOnSurfaceModifier" />
    /// <seealso cref="RalriLia.CurveOnSurfaceModifier" />
    [ClassInterface((short) 0), Guid("4466D14E-D087-4CEB-B51C-DE36D3F19744")]
    [ComImport]
    public class CurveOnSurfaceModifierClass : ICurveOnSurfaceModifier, CurveOnSurfaceModifier
    {
        /// <summary>
        /// Adds the relation.
        /// </summary>
        /// <param name="pCvOnSrf">The p cv on SRF.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern void AddRelation([In] ref Array pCvOnSrf);
        
        /// <summary>
        /// Duplicates the surface.
        /// </summary>
        /// <param name="pCvOnSrf">The p cv on SRF.</param>
        /// <param name="hiddenMode">if set to <c>true</c> [hidden mode].</param>
        /// <returns>System.Array.</returns>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern Array DuplicateSurface([In] ref Array pCvOnSrf, [In] bool hiddenMode);
        
        /// <summary>
        /// Makes the unrelated.
        /// </summary>
        /// <param name="pCvOnSrf">The p cv on SRF.</param>
        /// <returns>System.Array.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        public virtual extern Array MakeUnrelated([In] ref Array pCvOnSrf);
    }
}
