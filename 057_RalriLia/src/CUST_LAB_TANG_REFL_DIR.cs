namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_TANG_REFL_DIR
    /// </summary>
    public enum CUST_LAB_TANG_REFL_DIR
    {
        /// <summary>
        /// The la b_ tan g_ refl_ dir_ horiz
        /// </summary>
        LAB_TANG_REFL_DIR_HORIZ,
        /// <summary>
        /// The la b_ tan g_ refl_ dir_ vert
        /// </summary>
        LAB_TANG_REFL_DIR_VERT,
        /// <summary>
        /// The la b_ tan g_ refl_ dir_ left
        /// </summary>
        LAB_TANG_REFL_DIR_LEFT,
        /// <summary>
        /// The la b_ tan g_ refl_ dir_ right
        /// </summary>
        LAB_TANG_REFL_DIR_RIGHT
    }
}
