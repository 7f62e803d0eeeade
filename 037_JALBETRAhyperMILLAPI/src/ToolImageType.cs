/*
 * Image formats 1 to 4, with kUnknownToolImageType as 0 and so the default.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum ToolImageType
    {
        kUnknownToolImageType = 0,
        kToolImageTypeBMP = 1,
        kToolImageTypePNG = 2,
        kToolImageTypeGIF = 3,
        kToolImageTypeEMF = 4
    }
}
