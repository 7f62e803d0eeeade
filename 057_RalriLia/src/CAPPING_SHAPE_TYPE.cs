namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CAPPING_SHAPE_TYPE
    /// </summary>
    public enum CAPPING_SHAPE_TYPE
    {
        /// <summary>
        /// The capping shape automatic
        /// </summary>
        CAPPING_SHAPE_AUTOMATIC,
        /// <summary>
        /// The capping shape plane
        /// </summary>
        CAPPING_SHAPE_PLANE,
        /// <summary>
        /// The capping shape sphere
        /// </summary>
        CAPPING_SHAPE_SPHERE,
        /// <summary>
        /// The capping shape cylinder
        /// </summary>
        CAPPING_SHAPE_CYLINDER,
        /// <summary>
        /// The capping shape tore
        /// </summary>
        CAPPING_SHAPE_TORE,
        /// <summary>
        /// The capping shape existingsurface
        /// </summary>
        CAPPING_SHAPE_EXISTINGSURFACE,
        /// <summary>
        /// The capping shape fitbezier
        /// </summary>
        CAPPING_SHAPE_FITBEZIER
    }
}
