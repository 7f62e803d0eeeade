/*
 * Two render styles; 2D is 0 and so the default.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum ToolRenderStyle
    {
        kToolRenderStyle2D = 0,
        kToolRenderStyle3D = 1
    }
}
