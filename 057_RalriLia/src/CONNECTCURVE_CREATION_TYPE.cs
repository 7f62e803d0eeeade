namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONNECTCURVE_CREATION_TYPE
    /// </summary>
    public enum CONNECTCURVE_CREATION_TYPE
    {
        /// <summary>
        /// The connectcurve create connect only
        /// </summary>
        CONNECTCURVE_CREATE_CONNECT_ONLY,
        /// <summary>
        /// The connectcurve create split original cv
        /// </summary>
        CONNECTCURVE_CREATE_SPLIT_ORIGINAL_CV,
        /// <summary>
        /// The connectcurve create join original cv
        /// </summary>
        CONNECTCURVE_CREATE_JOIN_ORIGINAL_CV
    }
}
