/*
 * Two axis orientations; vertical is 0 and thus the default.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum ToolAxisOrientation
    {
        kToolAxisOrientationVertical = 0,
        kToolAxisOrientationHorizontal = 1
    }
}
