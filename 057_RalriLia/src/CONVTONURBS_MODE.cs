namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONVTONURBS_MODE
    /// </summary>
    public enum CONVTONURBS_MODE
    {
        /// <summary>
        /// The convtonurb s_ tolerance
        /// </summary>
        CONVTONURBS_TOLERANCE,
        /// <summary>
        /// The convtonurb s_ parameters
        /// </summary>
        CONVTONURBS_PARAMETERS,
        /// <summary>
        /// The convtonurb s_ advanced
        /// </summary>
        CONVTONURBS_ADVANCED
    }
}
