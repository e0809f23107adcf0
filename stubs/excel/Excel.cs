// Stand-in for the spreadsheet interop API (not the real one): an application, a workbook with one sheet,
// ranges of its cells; nothing is shown or stored.
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlInsertShiftDirection { xlShiftDown = -4121, xlShiftToRight = -4161 }

    public class Application
    {
        public bool Visible { get; set; }
    }

    public class Workbook
    {
        public List<Worksheet> Worksheets { get; } = new List<Worksheet> { new Worksheet() };
    }

    public class Worksheet
    {
        public Range Cells => new Range();
    }

    public class Range
    {
        public object this[object rowIndex, object columnIndex] => new Range();
        public object Insert(object shift, object copyOrigin) => true;
    }
}
