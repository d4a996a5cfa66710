/*
 * Reads a spreadsheet cell's text, preferring CellValue and falling back to the cell's inner text.
 */
using DocumentFormat.OpenXml.Spreadsheet;

namespace Cimiratkitolto.Logic
{
    static class Extensions
    {
        public static string GetText(this Cell cell)
        {
            return cell.CellValue != null
                ? cell.CellValue.Text
                : cell.InnerText;
        }
    }
}
