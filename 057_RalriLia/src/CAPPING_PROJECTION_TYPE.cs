namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CAPPING_PROJECTION_TYPE
    /// </summary>
    public enum CAPPING_PROJECTION_TYPE
    {
        /// <summary>
        /// The capping projection plane
        /// </summary>
        CAPPING_PROJ_PLANE,
        /// <summary>
        /// The capping projection sphere
        /// </summary>
        CAPPING_PROJ_SPHERE,
        /// <summary>
        /// The capping projection cylinder
        /// </summary>
        CAPPING_PROJ_CYLINDER,
        /// <summary>
        /// The capping projection normal
        /// </summary>
        CAPPING_PROJ_NORMAL
    }
}
