namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_LLINE_TO_TEXT
    /// </summary>
    public enum CUST_LAB_LLINE_TO_TEXT
    {
        /// <summary>
        /// The linet o_ tex t_ lead
        /// </summary>
        LLINE_TO_TEXT_LEAD,
        /// <summary>
        /// The linet o_ tex t_ trho o i
        /// </summary>
        LLINE_TO_TEXT_TRHO_ORI
    }
}
