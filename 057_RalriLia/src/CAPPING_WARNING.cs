namespace RalriLia
{
    using System;

    /// <summary>
    /// Enum CAPPING_WARNING
    /// </summary>
    public enum CAPPING_WARNING
    {
        /// <summary>
        /// The capping need promote
        /// </summary>
        CAPPING_NEED_PROMOTE,
        /// <summary>
        /// The capping position precision
        /// </summary>
        CAPPING_POSITION_PRECISION,
        /// <summary>
        /// The capping tangency precision
        /// </summary>
        CAPPING_TANGENCY_PRECISION,
        /// <summary>
        /// The capping curvature precision
        /// </summary>
        CAPPING_CURVATURE_PRECISION,
        /// <summary>
        /// The capping torsion precision
        /// </summary>
        CAPPING_TORSION_PRECISION,
        /// <summary>
        /// The capping invalid group
        /// </summary>
        CAPPING_INVALID_GROUP,
        /// <summary>
        /// The capping position incompatibility
        /// </summary>
        CAPPING_POSITION_INCOMPATIBILITY,
        /// <summary>
        /// The capping tangency incompatibility
        /// </summary>
        CAPPING_TANGENCY_INCOMPATIBILITY,
        /// <summary>
        /// The capping curvature incompatibility
        /// </summary>
        CAPPING_CURVATURE_INCOMPATIBILITY,
        /// <summary>
        /// The capping silhouette
        /// </summary>
        CAPPING_SILHOUETTE,
        /// <summary>
        /// The capping invalid sphere
        /// </summary>
        CAPPING_INVALID_SPHERE,
        /// <summary>
        /// The capping invalid cylinder
        /// </summary>
        CAPPING_INVALID_CYLINDER,
        /// <summary>
        /// The capping open boundaries
        /// </summary>
        CAPPING_OPEN_BOUNDARIES,
        /// <summary>
        /// The capping impossible trim
        /// </summary>
        CAPPING_IMPOSSIBLE_TRIM,
        /// <summary>
        /// The capping invalid initial surface
        /// </summary>
        CAPPING_INVALID_INITIAL_SURFACE,
        /// <summary>
        /// The capping approxsrf precision G0
        /// </summary>
        CAPPING_APPROXSRF_PRECISION_G0,
        /// <summary>
        /// The capping approxsrf precision G1
        /// </summary>
        CAPPING_APPROXSRF_PRECISION_G1,
        /// <summary>
        /// The capping approxsrf precision G2
        /// </summary>
        CAPPING_APPROXSRF_PRECISION_G2,
        /// <summary>
        /// The capping approxsrf failed
        /// </summary>
        CAPPING_APPROXSRF_FAILED,
        /// <summary>
        /// The capping chained boundaries tol
        /// </summary>
        CAPPING_CHAINED_BOUNDARIES_TOL,
        /// <summary>
        /// The capping numerical failure
        /// </summary>
        CAPPING_NUMERICAL_FAILURE,
        /// <summary>
        /// The capping smoothprogress lower approxtol
        /// </summary>
        CAPPING_SMOOTHPROGRESS_LOWER_APPROXTOL
    }
}
