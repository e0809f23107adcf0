// Stand-in for the spreadsheet interop API (not the real one): an application, a workbook with one sheet,
// ranges of its cells; nothing is shown or stored.
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlInsertShiftDirection { xlShiftDown = -4121, xlShiftToRight = -4161 }

    public class Application
    {
        public bool Visible { get; set; }
        public Workbooks Workbooks { get; } = new Workbooks();
    }

    public class Workbooks
    {
        public Workbook Open(string Filename) => new Workbook();
    }

    public class Workbook
    {
        public Sheets Worksheets { get; } = new Sheets();
    }

    /// <summary>The sheets of a workbook, numbered from 1 as in the host.</summary>
    public class Sheets
    {
        readonly List<Worksheet> sheets = new List<Worksheet> { new Worksheet() };
        public object this[object Index] => sheets[(int)Index - 1];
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
