/*
 * Values 0 to 2 follow declaration order; none are set explicitly.
 */
namespace RalriLia
{
	public enum GM_MATCHING_CURVE_TYPE
	{
		GM_MATCHING_CURVE_SIMPLE,
		GM_MATCHING_CURVE_SMOOTH,
		GM_MATCHING_CURVE_ALIGNED
	}
}
