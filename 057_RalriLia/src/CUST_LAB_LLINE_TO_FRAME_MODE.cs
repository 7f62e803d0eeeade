namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_LLINE_TO_FRAME_MODE
    /// </summary>
    public enum CUST_LAB_LLINE_TO_FRAME_MODE
    {
        /// <summary>
        /// The linet o_ fram e_ d x
        /// </summary>
        LLINE_TO_FRAME_DX,
        /// <summary>
        /// The linet o_ fram e_ side
        /// </summary>
        LLINE_TO_FRAME_SIDE,
        /// <summary>
        /// The linet o_ fram e_ any
        /// </summary>
        LLINE_TO_FRAME_ANY,
        /// <summary>
        /// The linet o_ fram e_ cent
        /// </summary>
        LLINE_TO_FRAME_CENT
    }
}
