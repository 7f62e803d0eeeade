/*
 * Values run from 0 to 4 in declaration order, and reordering changes what COM receives.
 */
namespace RalriLia
{
	public enum GMBENDTWIST_CONTINUITY
	{
		GMBENDTWIST_CONTINUITY_Position,
		GMBENDTWIST_CONTINUITY_Tangency,
		GMBENDTWIST_CONTINUITY_Curvature,
		GMBENDTWIST_CONTINUITY_G3,
		GMBENDTWIST_CONTINUITY_G4
	}
}
