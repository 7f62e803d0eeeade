/*
 * Values run from 0 to 2, so reordering changes the numbers exchanged with the COM helpers.
 */
namespace RalriLia
{
	public enum GMBENDTWIST_STATUS
	{
		GMBENDTWIST_STATUS_Free,
		GMBENDTWIST_STATUS_Fixed,
		GMBENDTWIST_STATUS_Rotation
	}
}
