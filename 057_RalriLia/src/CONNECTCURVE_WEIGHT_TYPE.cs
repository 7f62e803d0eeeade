namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONNECTCURVE_WEIGHT_TYPE
    /// </summary>
    public enum CONNECTCURVE_WEIGHT_TYPE
    {
        /// <summary>
        /// The connectcurv e_ weigh t_ tangent
        /// </summary>
        CONNECTCURVE_WEIGHT_TANGENT,
        /// <summary>
        /// The connectcurv e_ weigh t_ secon d_ deriv
        /// </summary>
        CONNECTCURVE_WEIGHT_SECOND_DERIV,
        /// <summary>
        /// The connectcurv e_ weigh t_ thir d_ deriv
        /// </summary>
        CONNECTCURVE_WEIGHT_THIRD_DERIV,
        /// <summary>
        /// The connectcurv e_ weigh t_ fourt h_ deriv
        /// </summary>
        CONNECTCURVE_WEIGHT_FOURTH_DERIV
    }
}
