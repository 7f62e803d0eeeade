namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONNECTCURVE_WHICH_ENTITY
    /// </summary>
    public enum CONNECTCURVE_WHICH_ENTITY
    {
        /// <summary>
        /// The connectcurv e_ firs t_ entity
        /// </summary>
        CONNECTCURVE_FIRST_ENTITY,
        /// <summary>
        /// The connectcurv e_ secon d_ entity
        /// </summary>
        CONNECTCURVE_SECOND_ENTITY
    }
}
