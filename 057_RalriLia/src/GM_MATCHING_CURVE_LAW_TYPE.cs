/*
 * Two values: 0 for parametric and 1 for curvilinear.
 */
namespace RalriLia
{
	public enum GM_MATCHING_CURVE_LAW_TYPE
	{
		GM_MATCHING_CURVE_LAW_PARAMETRIC,
		GM_MATCHING_CURVE_LAW_CURVILINEAR
	}
}
