namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CAPPING_OPTION
    /// </summary>
    public enum CAPPING_OPTION
    {
        /// <summary>
        /// The capping option free
        /// </summary>
        CAPPING_OPTION_Free,
        /// <summary>
        /// The capping option G0
        /// </summary>
        CAPPING_OPTION_G0,
        /// <summary>
        /// The capping option G1
        /// </summary>
        CAPPING_OPTION_G1,
        /// <summary>
        /// The capping option G2
        /// </summary>
        CAPPING_OPTION_G2
    }
}
