namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONNECTCURVE_DEFAULT_TYPE
    /// </summary>
    public enum CONNECTCURVE_DEFAULT_TYPE
    {
        /// <summary>
        /// The connectcurve defaul t_ singlearc
        /// </summary>
        CONNECTCURVE_DEFAULT_SINGLEARC,
        /// <summary>
        /// The connectcurve defaul t_ mindegree
        /// </summary>
        CONNECTCURVE_DEFAULT_MINDEGREE
    }
}
