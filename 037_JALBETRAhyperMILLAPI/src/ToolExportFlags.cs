/*
 * Bit flags for tool export, combined with OR; bits 0x8 and 0x80 are unused, and kExportNoUi |
 * kExportOmitSTLFiles gives 0x101.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum ToolExportFlags
    {
        kExportNoUi = 1,
        kExportAutoCloseUi = 2,
        kExportInitialUiDelay = 4,
        kExportMountingPositions = 0x10,
        kExportCreateComponentSTL = 0x20,
        kExportCreateNCToolSTL = 0x40,
        kExportOmitSTLFiles = 0x100,
        kExportOmitCADFiles = 0x200,
        kExportOmitFormulas = 0x400,
        kExportOmitAdvancedTechnologies = 0x800,
        kExportOmitAdvancedCuttingProfiles = 0x1000
    }
}
