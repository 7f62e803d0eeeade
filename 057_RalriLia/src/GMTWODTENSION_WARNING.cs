/*
 * The explicit values 0, 1, 10 and 11 leave a gap between the two pairs.
 */
namespace RalriLia
{
	public enum GMTWODTENSION_WARNING
	{
		GMTWODTENSION_CCV_OPEN,
		GMTWODTENSION_CCV_NOT_ON_SURFACES_TO_BE_DEFORMED = 1,
		GMTWODTENSION_OPTIMIZATION_FAILURE = 10,
		GMTWODTENSION_MAX_ITERATION_REACHED = 11
	}
}
