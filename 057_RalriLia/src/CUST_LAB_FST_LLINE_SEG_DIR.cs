namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_FST_LLINE_SEG_DIR
    /// </summary>
    public enum CUST_LAB_FST_LLINE_SEG_DIR
    {
        /// <summary>
        /// The fs t_ lline e_ se g_ horiz
        /// </summary>
        FST_LLINE_SEG_HORIZ,
        /// <summary>
        /// The fs t_ lline e_ se g_ vert
        /// </summary>
        FST_LLINE_SEG_VERT,
        /// <summary>
        /// The fs t_ lline e_ se g_ free
        /// </summary>
        FST_LLINE_SEG_FREE,
        /// <summary>
        /// The fs t_ lline e_ se g_ ang
        /// </summary>
        FST_LLINE_SEG_ANG
    }
}
