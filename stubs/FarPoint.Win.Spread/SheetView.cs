// Stand-in for the FarPoint.Win.Spread grid, which is not served: the sheet model BeamExport uses,
// written from its calls. A sheet holds rows, columns, cells (value, cell type, colours, lock, tag,
// spans, font, note), a column header and a row header with their own cells, the active cell and a
// row filter; FpSpread shows it. Lowering RowCount or ColumnCount drops what lay beyond.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using FarPoint.Win.Spread.CellType;
using FarPoint.Win.Spread.Model;

namespace FarPoint.Win.Spread
{
    /// <summary>What a change needs on the screen: a repaint, rows or columns set again, or all.</summary>
    internal enum Change { Cells, Rows, Columns, Layout }

    internal class CellInfo
    {
        internal object Value;
        internal BaseCellType CellType;
        internal Color BackColor, ForeColor, NoteIndicatorColor;
        internal bool? Locked;
        internal object Tag;
        internal CellHorizontalAlignment HorizontalAlignment;
        internal CellVerticalAlignment VerticalAlignment;
        internal int RowSpan = 1, ColumnSpan = 1;
        internal Font Font;
        internal IFormatProvider ParseFormatInfo;
        internal string ParseFormatString, Note;
        internal NoteStyle NoteStyle;
    }

    /// <summary>What one row or column holds; one made later starts as a copy of the default.</summary>
    internal class AxisInfo
    {
        internal float? Size;
        internal string Label;
        internal BaseCellType CellType;
        internal CellHorizontalAlignment HorizontalAlignment;
        internal CellVerticalAlignment VerticalAlignment;
        internal bool? Locked;
        internal Color BackColor, ForeColor;
        internal ComplexBorder Border;
        internal bool AllowAutoFilter, AllowAutoSort, Resizable = true, Visible = true;

        internal AxisInfo Copy() => (AxisInfo)MemberwiseClone();
    }

    internal class Axis
    {
        internal int Count;
        internal readonly AxisInfo Default = new AxisInfo();
        internal readonly Dictionary<int, AxisInfo> Items = new Dictionary<int, AxisInfo>();

        internal Axis(int count) { Count = count; }

        internal AxisInfo Find(int i) => Items.TryGetValue(i, out var a) ? a : Default;

        internal AxisInfo Make(int i)
        {
            if (i < 0) return Default;
            if (!Items.TryGetValue(i, out var a)) Items[i] = a = Default.Copy();
            return a;
        }
    }

    /// <summary>One part of a sheet (its data, a header): cells over rows and columns that it may
    /// share with other parts, and a default style.</summary>
    public class SheetArea
    {
        static readonly BaseCellType General = new GeneralCellType();
        static readonly AxisInfo Unset = new AxisInfo();
        internal readonly SheetView Sheet;
        internal readonly Axis RowAxis, ColumnAxis;
        internal readonly Dictionary<(int, int), CellInfo> Infos = new Dictionary<(int, int), CellInfo>();
        /// <summary>The cells that were given a span at some time, so painting need not look at all.</summary>
        internal readonly HashSet<(int, int)> SpanKeys = new HashSet<(int, int)>();
        readonly bool ownColumns;
        bool visible = true;

        /// <summary>A header over the data's columns takes their widths and labels, not their looks.</summary>
        internal SheetArea(SheetView sheet, Axis rows, Axis columns, bool ownColumns)
        {
            Sheet = sheet;
            RowAxis = rows;
            ColumnAxis = columns;
            this.ownColumns = ownColumns;
            Cells = new CellCollection(this);
            Columns = new ColumnCollection(this);
            Rows = new RowCollection(this);
        }

        public CellCollection Cells { get; }
        public ColumnCollection Columns { get; }
        internal RowCollection Rows { get; }
        public CellStyle DefaultStyle { get; } = new CellStyle();

        public int RowCount
        {
            get => RowAxis.Count;
            set { RowAxis.Count = value; Sheet.Trim(); }
        }

        internal int ColumnCount
        {
            get => ColumnAxis.Count;
            set { ColumnAxis.Count = value; Sheet.Trim(); }
        }

        public bool Visible
        {
            get => visible;
            set { visible = value; Sheet.Changed(Change.Layout); }
        }

        internal CellInfo Find(int row, int column) => Infos.TryGetValue((row, column), out var i) ? i : null;

        internal CellInfo Make(int row, int column)
        {
            if (!Infos.TryGetValue((row, column), out var i)) Infos[(row, column)] = i = new CellInfo();
            return i;
        }

        internal void Trim()
        {
            foreach (var key in Infos.Keys.Where(k => k.Item1 >= RowAxis.Count || k.Item2 >= ColumnAxis.Count).ToList()) Infos.Remove(key);
            foreach (var axis in new[] { RowAxis, ColumnAxis })
            {
                foreach (var i in axis.Items.Keys.Where(i => i >= axis.Count).ToList()) axis.Items.Remove(i);
            }
        }

        AxisInfo ColumnStyle(int column) => ownColumns ? ColumnAxis.Find(column) : Unset;

        // What a cell shows: its own setting, else its column's, else the area's default.
        internal BaseCellType TypeAt(int row, int column) =>
            Find(row, column)?.CellType ?? ColumnStyle(column).CellType ?? DefaultStyle.CellType ?? General;

        internal bool LockedAt(int row, int column) => Find(row, column)?.Locked ?? ColumnStyle(column).Locked ?? false;

        internal string TextAt(int row, int column) => TypeAt(row, column).Format(Find(row, column)?.Value);

        internal Color BackColorAt(int row, int column)
        {
            var own = Find(row, column)?.BackColor ?? Color.Empty;
            return own.IsEmpty ? ColumnStyle(column).BackColor : own;
        }

        internal Color ForeColorAt(int row, int column)
        {
            var own = Find(row, column)?.ForeColor ?? Color.Empty;
            return own.IsEmpty ? ColumnStyle(column).ForeColor : own;
        }

        internal CellHorizontalAlignment HorizontalAt(int row, int column)
        {
            var a = Find(row, column)?.HorizontalAlignment ?? CellHorizontalAlignment.General;
            if (a == CellHorizontalAlignment.General) a = ColumnStyle(column).HorizontalAlignment;
            return a == CellHorizontalAlignment.General ? DefaultStyle.HorizontalAlignment : a;
        }

        internal CellVerticalAlignment VerticalAt(int row, int column)
        {
            var a = Find(row, column)?.VerticalAlignment ?? CellVerticalAlignment.General;
            if (a == CellVerticalAlignment.General) a = ColumnStyle(column).VerticalAlignment;
            return a == CellVerticalAlignment.General ? DefaultStyle.VerticalAlignment : a;
        }

        internal Font FontAt(int row, int column) => Find(row, column)?.Font ?? Sheet.Owner?.Font ?? Control.DefaultFont;

        /// <summary>The first cell (row, column, row span, column span) whose span covers the cell,
        /// or null when the cell stands alone.</summary>
        internal Tuple<int, int, int, int> SpanAt(int row, int column)
        {
            foreach (var (r, c) in SpanKeys)
            {
                var i = Find(r, c);
                if (i != null && (i.RowSpan > 1 || i.ColumnSpan > 1) && r <= row && row < r + i.RowSpan && c <= column && column < c + i.ColumnSpan)
                {
                    return Tuple.Create(r, c, i.RowSpan, i.ColumnSpan);
                }
            }
            return null;
        }

        internal Size MeasureText(int row, int column, int width) =>
            TextRenderer.MeasureText(TextAt(row, column), FontAt(row, column), new Size(width, 0), TextFormatFlags.WordBreak);
    }

    public class CellCollection
    {
        readonly SheetArea area;
        internal CellCollection(SheetArea area) { this.area = area; }
        public Cell this[int row, int column] => new Cell(area, row, column);
        public Cell Get(int row, int column) => this[row, column];
    }

    /// <summary>One cell of a sheet part; reads and writes what the part holds.</summary>
    public class Cell
    {
        readonly SheetArea area;
        readonly int row, column;

        internal Cell(SheetArea area, int row, int column)
        {
            this.area = area;
            this.row = row;
            this.column = column;
        }

        CellInfo Info => area.Find(row, column);

        void Set(Action<CellInfo> set)
        {
            set(area.Make(row, column));
            area.Sheet.Changed(Change.Cells);
        }

        public object Value { get => Info?.Value; set => Set(i => i.Value = value); }

        /// <summary>The value as shown; setting it stores the value the cell type reads from it.</summary>
        public string Text { get => area.TextAt(row, column); set => Value = area.TypeAt(row, column).Parse(value); }

        public BaseCellType CellType { get => area.TypeAt(row, column); set => Set(i => i.CellType = value); }
        public bool Locked { get => area.LockedAt(row, column); set => Set(i => i.Locked = value); }
        public Color BackColor { get => Info?.BackColor ?? Color.Empty; set => Set(i => i.BackColor = value); }
        public Color ForeColor { get => Info?.ForeColor ?? Color.Empty; set => Set(i => i.ForeColor = value); }
        public object Tag { get => Info?.Tag; set => Set(i => i.Tag = value); }
        public CellHorizontalAlignment HorizontalAlignment { get => Info?.HorizontalAlignment ?? 0; set => Set(i => i.HorizontalAlignment = value); }
        public CellVerticalAlignment VerticalAlignment { get => Info?.VerticalAlignment ?? 0; set => Set(i => i.VerticalAlignment = value); }
        public int RowSpan { get => Info?.RowSpan ?? 1; set => Set(i => { i.RowSpan = value; area.SpanKeys.Add((row, column)); }); }
        public int ColumnSpan { get => Info?.ColumnSpan ?? 1; set => Set(i => { i.ColumnSpan = value; area.SpanKeys.Add((row, column)); }); }
        public Font Font { get => Info?.Font; set => Set(i => i.Font = value); }
        public IFormatProvider ParseFormatInfo { get => Info?.ParseFormatInfo; set => Set(i => i.ParseFormatInfo = value); }
        public string ParseFormatString { get => Info?.ParseFormatString; set => Set(i => i.ParseFormatString = value); }

        /// <summary>A note, shown as the cell's tool tip.</summary>
        public string Note { get => Info?.Note; set => Set(i => i.Note = value); }
        public NoteStyle NoteStyle { get => Info?.NoteStyle ?? 0; set => Set(i => i.NoteStyle = value); }
        public Color NoteIndicatorColor { get => Info?.NoteIndicatorColor ?? Color.Empty; set => Set(i => i.NoteIndicatorColor = value); }
    }

    public class ColumnCollection
    {
        readonly SheetArea area;
        internal ColumnCollection(SheetArea area) { this.area = area; }
        public Column this[int column] => new Column(area, column, column);
        /// <summary>The columns first..last together: a setting applies to each of them.</summary>
        public Column this[int first, int last] => new Column(area, first, last);
        public Column Get(int column) => this[column];
        /// <summary>The setting of every column that sets none of its own.</summary>
        public Column Default => new Column(area, -1, -1);
    }

    public class Column
    {
        internal const float DefaultWidth = 60;
        readonly SheetArea area;
        readonly int first, last;

        internal Column(SheetArea area, int first, int last)
        {
            this.area = area;
            this.first = first;
            this.last = last;
        }

        AxisInfo Info => first < 0 ? area.ColumnAxis.Default : area.ColumnAxis.Find(first);

        void Set(Action<AxisInfo> set, Change change = Change.Cells)
        {
            for (var i = first; i <= last; i++) set(area.ColumnAxis.Make(i));
            area.Sheet.Changed(change);
        }

        public float Width { get => Info.Size ?? DefaultWidth; set => Set(a => a.Size = value, Change.Columns); }
        /// <summary>The header text of the column where its header cell holds none.</summary>
        public string Label { get => Info.Label; set => Set(a => a.Label = value); }
        public BaseCellType CellType { get => Info.CellType; set => Set(a => a.CellType = value, Change.Columns); }
        public CellHorizontalAlignment HorizontalAlignment { get => Info.HorizontalAlignment; set => Set(a => a.HorizontalAlignment = value); }
        public CellVerticalAlignment VerticalAlignment { get => Info.VerticalAlignment; set => Set(a => a.VerticalAlignment = value); }
        public bool Locked { get => Info.Locked ?? false; set => Set(a => a.Locked = value); }
        public Color BackColor { get => Info.BackColor; set => Set(a => a.BackColor = value); }
        public Color ForeColor { get => Info.ForeColor; set => Set(a => a.ForeColor = value); }
        public ComplexBorder Border { get => Info.Border; set => Set(a => a.Border = value); }
        /// <summary>Lets the user filter the rows by this column's texts (see AutoFilterMode).</summary>
        public bool AllowAutoFilter { get => Info.AllowAutoFilter; set => Set(a => a.AllowAutoFilter = value); }
        public bool AllowAutoSort { get => Info.AllowAutoSort; set => Set(a => a.AllowAutoSort = value); }
        public bool Resizable { get => Info.Resizable; set => Set(a => a.Resizable = value, Change.Columns); }

        /// <summary>The width that shows the widest text of the column, header included.</summary>
        public float GetPreferredWidth()
        {
            var width = 0;
            foreach (var part in new[] { area, area.Sheet.ColumnHeader })
            {
                if (part.ColumnAxis != area.ColumnAxis) continue;
                for (var r = 0; r < part.RowCount; r++) width = Math.Max(width, part.MeasureText(r, first, int.MaxValue).Width);
            }
            return width + 6;
        }
    }

    public class RowCollection
    {
        readonly SheetArea area;
        internal RowCollection(SheetArea area) { this.area = area; }
        public Row this[int row] => new Row(area, row);
        public Row Get(int row) => this[row];
        public Row Default => new Row(area, -1);
    }

    public class Row
    {
        internal const float DefaultHeight = 20;
        readonly SheetArea area;
        readonly int index;

        internal Row(SheetArea area, int index)
        {
            this.area = area;
            this.index = index;
        }

        AxisInfo Info => index < 0 ? area.RowAxis.Default : area.RowAxis.Find(index);

        void Set(Action<AxisInfo> set)
        {
            set(area.RowAxis.Make(index));
            area.Sheet.Changed(Change.Rows, index);
        }

        public bool Visible { get => Info.Visible; set => Set(a => a.Visible = value); }
        public float Height { get => Info.Size ?? DefaultHeight; set => Set(a => a.Size = value); }
        public bool Resizable { get => Info.Resizable; set => Set(a => a.Resizable = value); }
    }

    /// <summary>The rows the user filtered out: a row whose text in a filtered column is not the
    /// text chosen for that column.</summary>
    public class RowFilter
    {
        readonly SheetView sheet;
        internal readonly Dictionary<int, string> Chosen = new Dictionary<int, string>();

        internal RowFilter(SheetView sheet) { this.sheet = sheet; }

        public bool IsRowFilteredOut(int row) => Chosen.Any(f => sheet.Cells[row, f.Key].Text != f.Value);

        /// <summary>Shows only the rows with this text in the column; null shows them all again.</summary>
        internal void Choose(int column, string text)
        {
            if (text == null) Chosen.Remove(column);
            else Chosen[column] = text;
            sheet.Changed(Change.Rows);
        }
    }

    public class SheetView : ISupportInitialize
    {
        internal FpSpread Owner;
        SheetArea data;
        int activeRow, activeColumn;
        OperationMode operationMode;

        public SheetView() { Reset(); }

        /// <summary>Empties the sheet: no rows or columns, one header row, defaults everywhere.</summary>
        public void Reset()
        {
            var rows = new Axis(0);
            var columns = new Axis(0);
            data = new SheetArea(this, rows, columns, true);
            ColumnHeader = new SheetArea(this, new Axis(1), columns, false);
            RowHeader = new SheetArea(this, rows, new Axis(1), true);
            ColumnFooter = new SheetArea(this, new Axis(1), columns, false);
            FilterBar = new SheetArea(this, new Axis(1), columns, false);
            ColumnFooterSheetCornerStyle = new CellStyle();
            FilterBarHeaderStyle = new CellStyle();
            SheetCornerStyle = new CellStyle();
            RowFilter = new RowFilter(this);
            activeRow = activeColumn = 0;
            operationMode = OperationMode.Normal;
            Changed(Change.Layout);
        }

        public string SheetName { get; set; }
        public ReferenceStyle ReferenceStyle { get; set; }
        public SelectionPolicy SelectionPolicy { get; set; }
        public AutoFilterMode AutoFilterMode { get; set; }
        public bool AutoSortEnhancedContextMenu { get; set; }
        public bool AllowNoteEdit { get; set; }

        public OperationMode OperationMode
        {
            get => operationMode;
            set { operationMode = value; Changed(Change.Layout); }
        }

        public int RowCount { get => data.RowCount; set => data.RowCount = value; }
        public int ColumnCount { get => data.ColumnCount; set => data.ColumnCount = value; }
        public CellCollection Cells => data.Cells;
        public ColumnCollection Columns => data.Columns;
        public RowCollection Rows => data.Rows;
        public SheetArea ColumnHeader { get; private set; }
        public SheetArea RowHeader { get; private set; }
        public SheetArea ColumnFooter { get; private set; }
        public SheetArea FilterBar { get; private set; }
        public CellStyle ColumnFooterSheetCornerStyle { get; private set; }
        public CellStyle FilterBarHeaderStyle { get; private set; }
        public CellStyle SheetCornerStyle { get; private set; }
        public RowFilter RowFilter { get; private set; }
        internal SheetArea Data => data;

        public int ActiveRowIndex { get => activeRow; set => SetActiveCell(value, activeColumn); }
        public int ActiveColumnIndex => activeColumn;
        public Cell ActiveCell => Cells[activeRow, activeColumn];

        /// <summary>Makes the cell active, here and on the screen, without raising LeaveCell.</summary>
        public void SetActiveCell(int row, int column)
        {
            activeRow = row;
            activeColumn = column;
            Owner?.ShowActiveCell(this);
        }

        /// <summary>The active cell as the user moved it on the screen.</summary>
        internal void MoveActiveCell(int row, int column)
        {
            activeRow = row;
            activeColumn = column;
        }

        /// <summary>Swaps two blocks of rowCount x columnCount cells, each cell whole (value and
        /// look). The caller passes false for the last argument, which this stand-in does not read.</summary>
        public void SwapRange(int fromRow, int fromColumn, int toRow, int toColumn, int rowCount, int columnCount, bool flag)
        {
            for (var r = 0; r < rowCount; r++)
            {
                for (var c = 0; c < columnCount; c++)
                {
                    var a = (fromRow + r, fromColumn + c);
                    var b = (toRow + r, toColumn + c);
                    data.Infos.TryGetValue(a, out var cellA);
                    data.Infos.TryGetValue(b, out var cellB);
                    data.Infos.Remove(a);
                    data.Infos.Remove(b);
                    if (cellB != null) data.Infos[a] = cellB;
                    if (cellA != null) data.Infos[b] = cellA;
                    data.SpanKeys.Add(a);
                    data.SpanKeys.Add(b);
                }
            }
            Changed(Change.Cells);
        }

        /// <summary>The height that shows every line of the row's texts in their column widths.</summary>
        public float GetPreferredRowHeight(int row)
        {
            var height = Row.DefaultHeight;
            for (var c = 0; c < ColumnCount; c++)
            {
                height = Math.Max(height, data.MeasureText(row, c, (int)Columns[c].Width).Height + 4);
            }
            return height;
        }

        internal void Trim()
        {
            foreach (var part in new[] { data, ColumnHeader, RowHeader, ColumnFooter, FilterBar }) part.Trim();
            foreach (var c in RowFilter.Chosen.Keys.Where(c => c >= ColumnCount).ToList()) RowFilter.Chosen.Remove(c);
            Changed(Change.Layout);
        }

        internal void Changed(Change change, int row = -1) => Owner?.SheetChanged(this, change, row);

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit() { }
    }
}
