/*
 * Values are 0 and 1, and PossiblePreservingOptions reports them across COM.
 */
namespace RalriLia
{
	public enum GM_PRESERVING_OPTION
	{
		GM_PRESERVING_ORIGIN_SIDES,
		GM_PRESERVING_TARGET_SIDES
	}
}
