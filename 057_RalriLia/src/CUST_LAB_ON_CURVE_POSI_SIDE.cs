namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_ON_CURVE_POSI_SIDE
    /// </summary>
    public enum CUST_LAB_ON_CURVE_POSI_SIDE
    {
        /// <summary>
        /// The o n_ curv e_ posi_ lef t
        /// </summary>
        ON_CURVE_POSI_LEFT,
        /// <summary>
        /// The o n_ curv e_ posi_ right
        /// </summary>
        ON_CURVE_POSI_RIGHT
    }
}
