namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CAPPING_VIRTUAL_VERTICE_TYPE
    /// </summary>
    public enum CAPPING_VIRTUAL_VERTICE_TYPE
    {
        /// <summary>
        /// The capping virtual vertices type free
        /// </summary>
        CAPPING_VIRTUAL_VERTICES_TYPE_FREE,
        /// <summary>
        /// The capping virtual vertices type fuzzy
        /// </summary>
        CAPPING_VIRTUAL_VERTICES_TYPE_FUZZY,
        /// <summary>
        /// The capping virtual vertices type strong
        /// </summary>
        CAPPING_VIRTUAL_VERTICES_TYPE_STRONG
    }
}
