// STAND-IN for the FarPoint Spread grid control (not to be had here): only the members that
// GalmeTor.Core's frmMessaggi calls. The grid draws the text of its cells wrapped at the column
// width, and GetPreferredCellSize measures that text.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FarPoint.Win
{
    /// <summary>
    /// This enum is the only thing in the stub that imitates the library's VisualStyles.
    /// </summary>
    public enum VisualStyles { Auto, On, Off }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
}

namespace FarPoint.Win.Spread.CellType
{
    public class TextCellType
    {
        public int MaxLength { get; set; } = 255;
        public bool Multiline { get; set; }
        public bool WordWrap { get; set; }
    }
}

namespace FarPoint.Win.Spread
{
    public enum ScrollBarPolicy { AsNeeded, Always, Never }
    public enum SelectionBlockOptions { None, Cells, Rows, Columns, Sheet }
    public enum CellVerticalAlignment { General, Top, Center, Bottom }
    public enum OperationMode { Normal, ReadOnly, RowMode, SingleSelect, MultiSelect, ExtendedSelect }
    public enum GridLineType { None, Flat }

    public class GridLine
    {
        public GridLine(GridLineType type) { Type = type; }
        public GridLineType Type { get; }
    }

    public class Row { public float Height { get; set; } = 20F; }

    public class Column
    {
        public float Width { get; set; } = 60F;
        public bool Resizable { get; set; } = true;
    }

    public class Cell
    {
        internal Cell(Row row) { Row = row; }
        public Row Row { get; }
        public object Value { get; set; }
        public object CellType { get; set; }
        public CellVerticalAlignment VerticalAlignment { get; set; }
        public FarPoint.Win.VisualStyles VisualStyles { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
    }

    public class Header
    {
        public bool Visible { get; set; } = true;
        public Columns Columns { get; } = new Columns();
    }

    public class Rows
    {
        internal readonly List<Row> Items = new List<Row>();
        public Row Get(int index) => Items[index];
    }

    public class Columns
    {
        internal readonly List<Column> Items = new List<Column>();
        public Column Default { get; } = new Column();
        public Column Get(int index) => Items[index];
    }

    public class Cells
    {
        private readonly SheetView sheet;
        private readonly Dictionary<(int, int), Cell> cells = new Dictionary<(int, int), Cell>();
        internal Cells(SheetView sheet) { this.sheet = sheet; }

        public Cell this[int row, int column] => Get(row, column);
        public Cell Get(int row, int column)
        {
            if (!cells.TryGetValue((row, column), out Cell cell))
                cells[(row, column)] = cell = new Cell(sheet.Rows.Get(row));
            return cell;
        }
    }

    public class SheetView : ISupportInitialize
    {
        public SheetView() { Reset(); }

        internal FpSpread Owner;
        public Cells Cells { get; private set; }
        public Rows Rows { get; private set; }
        public Columns Columns { get; private set; }
        public Header ColumnHeader { get; private set; }
        public Header RowHeader { get; private set; }
        public string SheetName { get; set; }
        public Model.ReferenceStyle ReferenceStyle { get; set; }
        public Color GrayAreaBackColor { get; set; }
        public GridLine HorizontalGridLine { get; set; }
        public GridLine VerticalGridLine { get; set; }
        public OperationMode OperationMode { get; set; }

        public int RowCount
        {
            get => Rows.Items.Count;
            set { while (Rows.Items.Count < value) Rows.Items.Add(new Row()); Rows.Items.RemoveRange(value, Rows.Items.Count - value); }
        }

        public int ColumnCount
        {
            get => Columns.Items.Count;
            set { while (Columns.Items.Count < value) Columns.Items.Add(new Column()); Columns.Items.RemoveRange(value, Columns.Items.Count - value); }
        }

        public void Reset()
        {
            Rows = new Rows();
            Columns = new Columns();
            Cells = new Cells(this);
            ColumnHeader = new Header();
            RowHeader = new Header();
        }

        public void SetValue(int row, int column, object value)
        {
            Cells.Get(row, column).Value = value;
            Owner?.Invalidate();
        }

        /// <summary>Size of the cell's text wrapped at the width of its column.</summary>
        public Size GetPreferredCellSize(int row, int column)
        {
            int width = (int)Columns.Get(column).Width;
            string text = Convert.ToString(Cells.Get(row, column).Value);
            // Text here is always wrapped by word, whatever the cell's CellType, so the WordWrap
            // setting of a TextCellType changes nothing in this stub, while the real control
            // measures through the cell's type.
            Size measured = TextRenderer.MeasureText(text, Owner?.Font ?? Control.DefaultFont, new Size(width, int.MaxValue), TextFormatFlags.WordBreak);
            return new Size(width, measured.Height);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SheetViewCollection
    {
        private readonly FpSpread owner;
        private readonly List<SheetView> items = new List<SheetView>();
        internal SheetViewCollection(FpSpread owner) { this.owner = owner; }

        public SheetView this[int index] => items[index];
        public int Count => items.Count;
        public void AddRange(SheetView[] sheets)
        {
            foreach (SheetView sheet in sheets) { sheet.Owner = owner; items.Add(sheet); }
        }
    }

    public class FpSpread : Control, ISupportInitialize
    {
        public FpSpread() { Sheets = new SheetViewCollection(this); DoubleBuffered = true; }

        public SheetViewCollection Sheets { get; }
        /// <summary>
        /// This is always the first sheet in this stub, while the real control follows its
        /// ActiveSheetIndex.
        /// </summary>
        public SheetView ActiveSheet => Sheets[0];
        public BorderStyle BorderStyle { get; set; }
        public ScrollBarPolicy HorizontalScrollBarPolicy { get; set; }
        public ScrollBarPolicy VerticalScrollBarPolicy { get; set; }
        public bool MoveActiveOnFocus { get; set; }
        public bool RetainSelectionBlock { get; set; }
        public bool ScrollBarMaxAlign { get; set; }
        public bool ScrollBarShowMax { get; set; }
        public SelectionBlockOptions SelectionBlockOptions { get; set; }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Only the active sheet's cell backgrounds and wrapped, top-aligned text are painted
            // here. Headers, grid lines, scroll bars, cell types and vertical alignment set on the
            // control are ignored, while the real control draws and honours them.
            if (Sheets.Count == 0) return;
            SheetView sheet = ActiveSheet;
            int top = 0;
            for (int r = 0; r < sheet.RowCount; r++)
            {
                int left = 0;
                int height = (int)sheet.Rows.Get(r).Height;
                for (int c = 0; c < sheet.ColumnCount; c++)
                {
                    int width = (int)sheet.Columns.Get(c).Width;
                    Cell cell = sheet.Cells.Get(r, c);
                    var bounds = new Rectangle(left, top, width, height);
                    using (var brush = new SolidBrush(cell.BackColor.IsEmpty ? BackColor : cell.BackColor))
                        e.Graphics.FillRectangle(brush, bounds);
                    TextRenderer.DrawText(e.Graphics, Convert.ToString(cell.Value), Font, bounds, ForeColor, TextFormatFlags.WordBreak | TextFormatFlags.Top);
                    left += width;
                }
                top += height;
            }
        }
    }
}
