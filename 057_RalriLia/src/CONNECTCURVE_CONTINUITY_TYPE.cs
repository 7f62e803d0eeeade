namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CONNECTCURVE_CONTINUITY_TYPE
    /// </summary>
    public enum CONNECTCURVE_CONTINUITY_TYPE
    {
        /// <summary>
        /// The connectcurve cont position
        /// </summary>
        CONNECTCURVE_CONT_POSITION,
        /// <summary>
        /// The connectcurve cont tangency
        /// </summary>
        CONNECTCURVE_CONT_TANGENCY,
        /// <summary>
        /// The connectcurve cont curvature
        /// </summary>
        CONNECTCURVE_CONT_CURVATURE,
        /// <summary>
        /// The connectcurve cont torsion
        /// </summary>
        CONNECTCURVE_CONT_TORSION,
        /// <summary>
        /// The connectcurve cont smooth curvature
        /// </summary>
        CONNECTCURVE_CONT_SMOOTH_CURVATURE,
        /// <summary>
        /// The connectcurve cont curvature plot curvature
        /// </summary>
        CONNECTCURVE_CONT_CURVATURE_PLOT_CURVATURE
    }
}
