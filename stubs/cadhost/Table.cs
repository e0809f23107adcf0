// Stand-in for the host API (not the real host): tables, a plain container of rows, columns and cell texts.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Tables keep rows, columns and cell texts in nested lists that SetSize keeps in step. Merges
    /// are only recorded, and cell values are kept as text.
    /// </summary>
    public enum CellAlignment { MiddleCenter = 5 }

    public class CellContent
    {
        public string TextString { get; set; } = "";
        public Color ContentColor { get; set; }
        public double Rotation { get; set; }
        public double TextHeight { get; set; }
    }

    public class CellContentsCollection
    {
        internal readonly List<CellContent> items;
        internal CellContentsCollection(List<CellContent> items) { this.items = items; }
        public int Count => items.Count;
        public CellContent this[int index] => items[index];
        public int Add() { items.Add(new CellContent()); return items.Count - 1; }
    }

    /// <summary>A cell: its contents (the first one holds the text), alignment.</summary>
    public class Cell
    {
        internal List<CellContent> contents = new List<CellContent>();
        public CellAlignment? Alignment { get; set; }
        public CellContentsCollection Contents => new CellContentsCollection(contents);
        public string TextString
        {
            get => contents.Count == 0 ? "" : contents[0].TextString;
            set { if (contents.Count == 0) contents.Add(new CellContent()); contents[0].TextString = value ?? ""; }
        }
        /// <summary>
        /// Values are stored in their string form, whereas the host's cell keeps a value with its
        /// type.
        /// </summary>
        public object Value { get => TextString; set => TextString = Convert.ToString(value); }
    }

    public class Row { internal double height = 1; public double Height { get => height; set => height = value; } }
    public class Column { internal double width = 10; public double Width { get => width; set => width = value; } }

    public class CellRange
    {
        readonly int top, left, bottom, right;
        CellRange(int t, int l, int b, int r) { top = t; left = l; bottom = b; right = r; }
        public static CellRange Create(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn) => new CellRange(topRow, leftColumn, bottomRow, rightColumn);
    }

    public class RowsCollection
    {
        readonly Table t;
        internal RowsCollection(Table t) { this.t = t; }
        public int Count => t.rows.Count;
        public Row this[int index] => t.rows[index];
    }

    public class ColumnsCollection
    {
        readonly Table t;
        internal ColumnsCollection(Table t) { this.t = t; }
        public int Count => t.columns.Count;
        public Column this[int index] => t.columns[index];
    }

    public class CellsCollection
    {
        readonly Table t;
        internal CellsCollection(Table t) { this.t = t; }
        public Cell this[int row, int column] => row >= 0 && row < t.rows.Count && column >= 0 && column < t.columns.Count
            ? t.cells[row][column] : throw new Exception(ErrorStatus.InvalidIndex);
    }

    /// <summary>A table placed by its top left corner (Position); cells keep their texts.</summary>
    public class Table : Entity
    {
        internal List<Row> rows = new List<Row>();
        internal List<Column> columns = new List<Column>();
        internal List<List<Cell>> cells = new List<List<Cell>>();
        internal List<CellRange> merged = new List<CellRange>();
        Point3d position;
        bool titleSuppressed, headerSuppressed;

        public Table() { SetSize(1, 1); }
        public Point3d Position { get => position; set { W(); position = value; } }
        public bool IsTitleSuppressed { get => titleSuppressed; set { W(); titleSuppressed = value; } }
        public bool IsHeaderSuppressed { get => headerSuppressed; set { W(); headerSuppressed = value; } }
        public RowsCollection Rows => new RowsCollection(this);
        public ColumnsCollection Columns => new ColumnsCollection(this);
        public CellsCollection Cells => new CellsCollection(this);
        public int NumRows { get => rows.Count; set => SetSize(value, columns.Count); }
        public int NumColumns { get => columns.Count; set => SetSize(rows.Count, value); }
        public double Width => columns.Sum(c => c.width);
        public double Height => rows.Sum(r => r.height);

        public void SetSize(int rows, int columns)
        {
            W();
            while (this.rows.Count < rows) { this.rows.Add(new Row()); cells.Add(new List<Cell>()); }
            if (this.rows.Count > rows) { this.rows.RemoveRange(rows, this.rows.Count - rows); cells.RemoveRange(rows, cells.Count - rows); }
            while (this.columns.Count < columns) this.columns.Add(new Column());
            if (this.columns.Count > columns) this.columns.RemoveRange(columns, this.columns.Count - columns);
            foreach (var r in cells)
            {
                while (r.Count < columns) r.Add(new Cell());
                if (r.Count > columns) r.RemoveRange(columns, r.Count - columns);
            }
        }
        public void SetColumnWidth(int col, double width) { W(); columns[col].width = width; }
        public void SetTextString(int row, int col, string val) { W(); Cells[row, col].TextString = val; }
        /// <summary>
        /// The range is only stored here; the cells are not joined as they are in the host.
        /// </summary>
        public void MergeCells(CellRange range) { W(); merged.Add(range); }
        public void DeleteColumns(int col, int columns)
        {
            W();
            this.columns.RemoveRange(col, columns);
            foreach (var r in cells) r.RemoveRange(col, columns);
        }
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { position, new Point3d(position.X + Width, position.Y - Height, position.Z) };
        internal override void Transform(Matrix3d m) => position = m.Apply(position);
        internal override string DxfName => "ACAD_TABLE";
    }
}
