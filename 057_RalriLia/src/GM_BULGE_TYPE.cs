/*
 * Four sizes, valued 0 to 3 in declaration order.
 */
namespace RalriLia
{
	public enum GM_BULGE_TYPE
	{
		GM_BULGE_SMALL,
		GM_BULGE_MEDIUM,
		GM_BULGE_BIG,
		GM_BULGE_VERY_BIG
	}
}
