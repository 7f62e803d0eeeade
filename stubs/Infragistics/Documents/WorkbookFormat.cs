// Stand-in for Infragistics.Documents.Excel (not served by any registry), written from the project's calls:
// the workbook formats that the grid's Excel export is asked for.
namespace Infragistics.Documents.Excel
{
    /// <summary>Both are written as an Office Open XML workbook (.xlsx).</summary>
    public enum WorkbookFormat { Excel2007, StrictOpenXml }
}
