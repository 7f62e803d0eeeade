namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class ConnectCurveHelperClass.
    /// </summary>
    /// <seealso cref="RalriLia.IConnectCurveHelper" />
    /// <seealso cref="RalriLia.ConnectCurveHelper" />
    [ClassInterface((short) 0), Guid("61756556-fc3d-411d-951b-918ec8ad376c")]
    [ComImport]
    public class ConnectCurveHelperClass : IConnectCurveHelper, ConnectCurveHelper
    {
        /// <summary>
        /// Gets the type of the possible creation.
        /// </summary>
        /// <param name="pdefaultType">Type of the pdefault.</param>
        /// <param name="pVal">The p value.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void GetPossibleCreationType(out CONNECTCURVE_CREATION_TYPE pdefaultType, out Array pVal);
        
        /// <summary>
        /// Gets the type of the possible weight.
        /// </summary>
        /// <param name="pNumEntity">The p number entity.</param>
        /// <param name="pdefaultType">Type of the pdefault.</param>
        /// <param name="pVal">The p value.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void GetPossibleWeightType([In] CONNECTCURVE_WHICH_ENTITY pNumEntity, out CONNECTCURVE_WEIGHT_TYPE pdefaultType, out Array pVal);
    }
}
