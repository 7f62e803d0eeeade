namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_TXT_ORI
    /// </summary>
    public enum CUST_LAB_TXT_ORI
    {
        /// <summary>
        /// The la b_ tx t_ or i_ horiz
        /// </summary>
        LAB_TXT_ORI_HORIZ,
        /// <summary>
        /// The la b_ tx t_ or i_ vert
        /// </summary>
        LAB_TXT_ORI_VERT,
        /// <summary>
        /// The la b_ tx t_ or i_ free
        /// </summary>
        LAB_TXT_ORI_FREE
    }
}
