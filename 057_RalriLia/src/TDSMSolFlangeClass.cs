/*
 * Queries and sets flags on a native flange object over COM; each Is method writes its answer to
 * an out bool, and each matching Set method takes no argument, so no value is passed when it is
 * called.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("AD3CB102-9DD7-11D5-9A5A-000102538866"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDSMSolFlangeClass : ITDSMSolFlange, TDSMSolFlange {

        /// <summary>
        /// DispIds skip numbers between pairs (5, 8, 12, 14), so each ID must match the type
        /// library rather than be renumbered in sequence.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void IsDepthSymm(out bool depth_sym);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetDepthSymm();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void IsBendRadiusDer(out bool derrive_rad);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void SetBendradiusDer();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void IsAllowanceDer(out bool allowance_der);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void SetAllowanceDer();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void IsThresholdRadiusDer(out bool derrive_thresholdrad);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetThresholdRadiusDer();

        /// <summary>
        /// IsThickSymm reuses the parameter name depth_sym from IsDepthSymm; the value read here
        /// comes from DispId 15, not 3.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void IsThickSymm(out bool depth_sym);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern void SetThickSymm();
    }
}
