namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CUST_LAB_LLINE_TO_FRAME_SIDE
    /// </summary>
    public enum CUST_LAB_LLINE_TO_FRAME_SIDE
    {
        /// <summary>
        /// The linet o_ fram e_ left
        /// </summary>
        LLINE_TO_FRAME_LEFT,
        /// <summary>
        /// The linet o_ fram e_ right
        /// </summary>
        LLINE_TO_FRAME_RIGHT,
        /// <summary>
        /// The linet o_ fram e_ up
        /// </summary>
        LLINE_TO_FRAME_UP,
        /// <summary>
        /// The linet o_ fram e_ down
        /// </summary>
        LLINE_TO_FRAME_DOWN
    }
}
