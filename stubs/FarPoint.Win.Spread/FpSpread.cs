// Stand-in for the FarPoint.Win.Spread grid, which is not served: the control BeamExport puts on its
// forms, written from its calls. It shows its active sheet (the first one added) on a DataGridView
// in virtual mode: cell texts, check boxes, colours, fonts, alignment, spans, a column header of
// several rows and row header texts. It raises CellClick when the user clicks a cell or a header,
// LeaveCell when the user moves the active cell, ButtonClicked when the user ticks a check box, and
// ColumnWidthChanged when the user drags a column's edge. No combo list or sub-editor opens here,
// so ComboCloseUp and SubEditorOpening are never raised.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using FarPoint.Win.Spread.CellType;

namespace FarPoint.Win.Spread
{
    /// <summary>
    /// These event arguments carry only the column and which header was clicked; Spread's
    /// CellClickEventArgs also carries the row, the mouse button and the click position, which this
    /// stub does not give.
    /// </summary>
    public class CellClickEventArgs : EventArgs
    {
        internal CellClickEventArgs(int column, bool columnHeader, bool rowHeader)
        {
            Column = column;
            ColumnHeader = columnHeader;
            RowHeader = rowHeader;
        }

        public int Column { get; }
        public bool ColumnHeader { get; }
        public bool RowHeader { get; }
    }

    public delegate void LeaveCellEventHandler(object sender, LeaveCellEventArgs e);

    /// <summary>
    /// Only NewRow is given here; Spread's LeaveCellEventArgs also has Row, Column, NewColumn and
    /// Cancel. In this stub LeaveCell is raised after the sheet's active cell has already moved, so
    /// a handler cannot stop the move.
    /// </summary>
    public class LeaveCellEventArgs : EventArgs
    {
        internal LeaveCellEventArgs(int newRow) { NewRow = newRow; }

        /// <summary>The row the user moved the active cell to.</summary>
        public int NewRow { get; }
    }

    /// <summary>
    /// Empty here, whereas Spread's EnterCellEventArgs gives the row and column of the cell
    /// entered.
    /// </summary>
    public class EnterCellEventArgs : EventArgs { }

    /// <summary>
    /// Carries nothing in this stub, whereas Spread's EditorNotifyEventArgs gives the row, the
    /// column and the editing control of the cell.
    /// </summary>
    public class EditorNotifyEventArgs : EventArgs { }

    public class SubEditorOpeningEventArgs : CancelEventArgs { }

    public class ColumnWidthChangeExtents
    {
        internal ColumnWidthChangeExtents(int firstColumn, int lastColumn)
        {
            FirstColumn = firstColumn;
            LastColumn = lastColumn;
        }

        public int FirstColumn { get; }
        public int LastColumn { get; }
    }

    public class ColumnWidthChangedEventArgs : EventArgs
    {
        internal ColumnWidthChangedEventArgs(ColumnWidthChangeExtents[] columnList) { ColumnList = columnList; }
        public ColumnWidthChangeExtents[] ColumnList { get; }
    }

    public class SheetViewCollection
    {
        readonly FpSpread owner;
        readonly List<SheetView> sheets = new List<SheetView>();

        internal SheetViewCollection(FpSpread owner) { this.owner = owner; }

        public int Count => sheets.Count;
        public SheetView this[int index] => sheets[index];

        public void AddRange(SheetView[] views)
        {
            foreach (var view in views)
            {
                view.Owner = owner;
                sheets.Add(view);
            }
            owner.SheetChanged(owner.ActiveSheet, Change.Layout, -1);
        }
    }

    public class FpSpread : Control, ISupportInitialize
    {
        const int HeaderRowHeight = 20;
        readonly SheetGrid grid;
        readonly Dictionary<InputMapMode, InputMap> inputMaps = new Dictionary<InputMapMode, InputMap>();
        bool syncing;

        public FpSpread()
        {
            Sheets = new SheetViewCollection(this);
            grid = new SheetGrid(this)
            {
                Dock = DockStyle.Fill,
                VirtualMode = true,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                AllowUserToOrderColumns = false,
                MultiSelect = false,
                EnableHeadersVisualStyles = false,
                ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            };
            grid.RowTemplate.Height = (int)Row.DefaultHeight;
            grid.CellValueNeeded += OnCellValueNeeded;
            grid.CellValuePushed += OnCellValuePushed;
            grid.CellBeginEdit += OnCellBeginEdit;
            grid.CellFormatting += OnCellFormatting;
            grid.CellPainting += OnCellPainting;
            grid.CellMouseClick += (o, e) => { if (e.RowIndex >= 0 && e.ColumnIndex >= 0) OnCellMouseClick(o, e); };
            grid.ColumnHeaderMouseClick += OnCellMouseClick;
            grid.RowHeaderMouseClick += OnCellMouseClick;
            grid.CurrentCellChanged += OnCurrentCellChanged;
            grid.ColumnWidthChanged += OnColumnWidthChanged;
            grid.CellToolTipTextNeeded += OnCellToolTipTextNeeded;
            Controls.Add(grid);
        }

        public SheetViewCollection Sheets { get; }
        /// <summary>
        /// Always the first sheet added, and it cannot be set; in Spread, ActiveSheet has a setter
        /// and follows ActiveSheetIndex.
        /// </summary>
        public SheetView ActiveSheet => Sheets.Count > 0 ? Sheets[0] : null;

        public event LeaveCellEventHandler LeaveCell;
        public event EventHandler<CellClickEventArgs> CellClick;
        public event EventHandler<EditorNotifyEventArgs> ButtonClicked;
        public event EventHandler<ColumnWidthChangedEventArgs> ColumnWidthChanged;
#pragma warning disable CS0067 // never raised: see the top of the file
        public event EventHandler<EditorNotifyEventArgs> ComboCloseUp;
        public event EventHandler<SubEditorOpeningEventArgs> SubEditorOpening;
#pragma warning restore CS0067

        // Settings that only change looks or features this stand-in does not have: held only.
        public DefaultFocusIndicatorRenderer FocusRenderer { get; set; }
        public SpreadScrollBar HorizontalScrollBar { get; } = new SpreadScrollBar();
        public SpreadScrollBar VerticalScrollBar { get; } = new SpreadScrollBar();
        public ScrollBarPolicy HorizontalScrollBarPolicy { get; set; }
        public ScrollBarPolicy VerticalScrollBarPolicy { get; set; }
        public SpreadSkin Skin { get; set; }
        public VisualStyles VisualStyles { get; set; }
        public TabStrip TabStrip { get; } = new TabStrip();
        public TabStripPlacement TabStripPlacement { get; set; }
        public SplitBoxPolicy ColumnSplitBoxPolicy { get; set; }
        public SplitBoxPolicy RowSplitBoxPolicy { get; set; }
        public bool AllowUndo { get; set; }
        public bool AllowUserToTouchZoom { get; set; }
        public bool AllowUserZoom { get; set; }
        public bool EditModeReplace { get; set; }
        public ClipboardOptions ClipboardOptions { get; set; }
        public ButtonDrawModes ButtonDrawMode { get; set; }

        /// <summary>Whether the active cell is being edited; setting it starts or ends the edit.</summary>
        public bool EditMode
        {
            get => grid.IsCurrentCellInEditMode;
            set
            {
                if (value) grid.BeginEdit(true);
                else grid.EndEdit();
            }
        }

        public void StopCellEditing() => grid.EndEdit();

        public InputMap GetInputMap(InputMapMode mode)
        {
            if (!inputMaps.TryGetValue(mode, out var map)) inputMaps[mode] = map = new InputMap();
            return map;
        }

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit() { }

        // ---- the sheet shown on the grid ----

        internal void SheetChanged(SheetView sheet, Change change, int row)
        {
            if (sheet == null || sheet != ActiveSheet) return;
            switch (change)
            {
                case Change.Cells:
                    grid.Invalidate();
                    return;
                case Change.Rows:
                    Sync(() =>
                    {
                        if (row >= 0) ShowRow(sheet, row);
                        else for (var r = 0; r < grid.RowCount; r++) ShowRow(sheet, r);
                    });
                    return;
                case Change.Columns:
                    Sync(() => ShowColumns(sheet));
                    return;
                default:
                    Sync(() => ShowAll(sheet));
                    return;
            }
        }

        internal void ShowActiveCell(SheetView sheet)
        {
            if (sheet == ActiveSheet) Sync(() => { });
        }

        /// <summary>Sets the grid from the sheet without raising the control's events, then puts
        /// the grid's current cell back on the sheet's active cell.</summary>
        internal void Sync(Action action)
        {
            var was = syncing;
            syncing = true;
            try
            {
                action();
                var s = ActiveSheet;
                if (s == null) return;
                int r = s.ActiveRowIndex, c = s.ActiveColumnIndex;
                // Mono's grid fails to move its current cell while it has no size; making the
                // window (see SheetGrid) puts the active cell on it later.
                if (grid.Width > 0 && grid.Height > 0 && r >= 0 && r < grid.RowCount && c >= 0 && c < grid.ColumnCount && grid.Rows[r].Visible
                    && grid.CurrentCellAddress != new Point(c, r))
                {
                    grid.CurrentCell = grid[c, r];
                }
            }
            finally
            {
                syncing = was;
            }
            grid.Invalidate();
        }

        void ShowAll(SheetView s)
        {
            ShowColumns(s);
            grid.RowCount = grid.ColumnCount == 0 ? 0 : s.RowCount;
            grid.AllowUserToResizeRows = s.Rows.Default.Resizable;
            grid.RowHeadersVisible = s.RowHeader.Visible;
            grid.ColumnHeadersVisible = s.ColumnHeader.Visible;
            grid.ColumnHeadersHeight = HeaderRowHeight * Math.Max(1, s.ColumnHeader.RowCount);
            grid.SelectionMode = s.OperationMode == OperationMode.RowMode ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.CellSelect;
            for (var r = 0; r < grid.RowCount; r++) ShowRow(s, r);
        }

        void ShowColumns(SheetView s)
        {
            while (grid.ColumnCount > s.ColumnCount) grid.Columns.RemoveAt(grid.ColumnCount - 1);
            for (var c = 0; c < s.ColumnCount; c++)
            {
                var check = s.Data.ColumnAxis.Find(c).CellType is CheckBoxCellType;
                if (c < grid.ColumnCount && grid.Columns[c] is DataGridViewCheckBoxColumn != check) grid.Columns.RemoveAt(c);
                if (c >= grid.ColumnCount || grid.Columns[c] is DataGridViewCheckBoxColumn != check)
                {
                    grid.Columns.Insert(c, check ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn());
                }
                var column = grid.Columns[c];
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                column.ReadOnly = check;
                column.MinimumWidth = 2;
                column.Width = Math.Max(2, (int)Math.Round(s.Columns[c].Width));
                column.Resizable = s.Columns[c].Resizable ? DataGridViewTriState.True : DataGridViewTriState.False;
            }
            var rowHeader = s.RowHeader.Columns;
            grid.RowHeadersWidth = Math.Max(4, (int)Math.Round(rowHeader[0].Width));
            grid.RowHeadersWidthSizeMode = rowHeader.Default.Resizable ? DataGridViewRowHeadersWidthSizeMode.EnableResizing : DataGridViewRowHeadersWidthSizeMode.DisableResizing;
        }

        void ShowRow(SheetView s, int r)
        {
            if (r >= grid.RowCount) return;
            var row = grid.Rows[r];
            var visible = s.Rows[r].Visible && !s.RowFilter.IsRowFilteredOut(r);
            if (row.Visible != visible) row.Visible = visible;
            var height = Math.Max(row.MinimumHeight, (int)Math.Round(s.Rows[r].Height));
            if (row.Height != height) row.Height = height;
        }

        // ---- cells on the screen ----

        void OnCellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            var s = ActiveSheet;
            if (s == null || e.RowIndex >= s.RowCount || e.ColumnIndex >= s.ColumnCount) return;
            e.Value = grid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn
                ? (object)(s.Cells[e.RowIndex, e.ColumnIndex].Value is bool b && b)
                : s.Data.TextAt(e.RowIndex, e.ColumnIndex);
        }

        void OnCellValuePushed(object sender, DataGridViewCellValueEventArgs e)
        {
            ActiveSheet.Cells[e.RowIndex, e.ColumnIndex].Text = Convert.ToString(e.Value);
        }

        void OnCellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            e.Cancel = ActiveSheet.Data.LockedAt(e.RowIndex, e.ColumnIndex);
        }

        void OnCellToolTipTextNeeded(object sender, DataGridViewCellToolTipTextNeededEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0) e.ToolTipText = ActiveSheet?.Data.Find(e.RowIndex, e.ColumnIndex)?.Note ?? "";
        }

        void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            var s = ActiveSheet;
            if (s == null || e.RowIndex < 0 || e.ColumnIndex < 0 || e.RowIndex >= s.RowCount) return;
            var d = s.Data;
            int r = e.RowIndex, c = e.ColumnIndex;
            var back = d.BackColorAt(r, c);
            if (!back.IsEmpty) e.CellStyle.BackColor = back;
            var fore = d.ForeColorAt(r, c);
            if (!fore.IsEmpty) e.CellStyle.ForeColor = fore;
            var font = d.Find(r, c)?.Font;
            if (font != null) e.CellStyle.Font = font;
            e.CellStyle.Alignment = Alignment(d.HorizontalAt(r, c), d.VerticalAt(r, c), IsNumber(d.Find(r, c)?.Value));
            if (d.TypeAt(r, c) is TextCellType t && (t.Multiline || t.WordWrap)) e.CellStyle.WrapMode = DataGridViewTriState.True;
        }

        static bool IsNumber(object value) => value is IConvertible && !(value is string) && !(value is bool);

        static DataGridViewContentAlignment Alignment(CellHorizontalAlignment h, CellVerticalAlignment v, bool number)
        {
            var column = h == CellHorizontalAlignment.Center ? 1 : h == CellHorizontalAlignment.Right || h == CellHorizontalAlignment.General && number ? 2 : 0;
            var row = v == CellVerticalAlignment.Bottom ? 2 : 1;
            // MiddleLeft = 16, MiddleCenter = 32, MiddleRight = 64, BottomLeft = 256 ... BottomRight = 1024.
            return (DataGridViewContentAlignment)(1 << (row * 4 + column));
        }

        static TextFormatFlags TextFlags(CellHorizontalAlignment h, CellVerticalAlignment v, bool number)
        {
            var flags = TextFormatFlags.WordBreak;
            flags |= h == CellHorizontalAlignment.Center ? TextFormatFlags.HorizontalCenter : h == CellHorizontalAlignment.Right || h == CellHorizontalAlignment.General && number ? TextFormatFlags.Right : TextFormatFlags.Left;
            flags |= v == CellVerticalAlignment.Bottom ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter;
            return flags;
        }

        /// <summary>Paints the column header rows, the row header texts and the cells that a span
        /// joins; the grid paints every other cell itself.</summary>
        void OnCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            var s = ActiveSheet;
            if (s == null) return;
            if (e.RowIndex < 0 && e.ColumnIndex >= 0 && e.ColumnIndex < s.ColumnCount)
            {
                var header = s.ColumnHeader;
                var rows = Math.Max(1, header.RowCount);
                var height = e.CellBounds.Height / rows;
                for (var r = 0; r < rows; r++)
                {
                    var span = header.SpanAt(r, e.ColumnIndex) ?? Tuple.Create(r, e.ColumnIndex, 1, 1);
                    if (span.Item1 != r) continue;
                    var block = SpanBlock(e.CellBounds, e.ColumnIndex, span, -1);
                    block = new Rectangle(block.X, e.CellBounds.Y + span.Item1 * height, block.Width, span.Item3 * height);
                    var text = header.TextAt(span.Item1, span.Item2);
                    if (text == "" && span.Item1 + span.Item3 == rows && span.Item4 == 1) text = s.Columns[e.ColumnIndex].Label ?? "";
                    PaintBlock(e.Graphics, e.CellBounds, block, header, span.Item1, span.Item2, text, SystemColors.Control, SystemColors.ControlText);
                }
                e.Handled = true;
            }
            else if (e.ColumnIndex < 0 && e.RowIndex >= 0 && e.RowIndex < s.RowCount)
            {
                var text = s.RowHeader.TextAt(e.RowIndex, 0);
                PaintBlock(e.Graphics, e.CellBounds, e.CellBounds, s.RowHeader, e.RowIndex, 0, text == "" ? (e.RowIndex + 1).ToString() : text, SystemColors.Control, SystemColors.ControlText);
                e.Handled = true;
            }
            else if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && e.RowIndex < s.RowCount)
            {
                var span = s.Data.SpanAt(e.RowIndex, e.ColumnIndex);
                if (span == null) return;
                var selected = grid.Rows[span.Item1].Cells[span.Item2].Selected;
                var back = s.Data.BackColorAt(span.Item1, span.Item2);
                var fore = s.Data.ForeColorAt(span.Item1, span.Item2);
                PaintBlock(e.Graphics, e.CellBounds, SpanBlock(e.CellBounds, e.ColumnIndex, span, e.RowIndex), s.Data, span.Item1, span.Item2,
                    s.Data.TextAt(span.Item1, span.Item2),
                    selected ? grid.DefaultCellStyle.SelectionBackColor : back.IsEmpty ? grid.DefaultCellStyle.BackColor : back,
                    selected ? grid.DefaultCellStyle.SelectionForeColor : fore.IsEmpty ? grid.DefaultCellStyle.ForeColor : fore);
                e.Handled = true;
            }
        }

        /// <summary>The screen rectangle of a span (first row, first column, rows, columns) seen from
        /// the cell at bounds; hidden rows and columns take no room. Row -1 leaves rows out.</summary>
        Rectangle SpanBlock(Rectangle bounds, int column, Tuple<int, int, int, int> span, int row)
        {
            int Widths(int from, int to) => Enumerable.Range(from, Math.Max(0, to - from)).Where(i => i < grid.ColumnCount && grid.Columns[i].Visible).Sum(i => grid.Columns[i].Width);
            int Heights(int from, int to) => Enumerable.Range(from, Math.Max(0, to - from)).Where(i => i < grid.RowCount && grid.Rows[i].Visible).Sum(i => grid.Rows[i].Height);
            var x = bounds.X - Widths(span.Item2, column);
            var width = Widths(span.Item2, span.Item2 + span.Item4);
            if (row < 0) return new Rectangle(x, bounds.Y, width, bounds.Height);
            return new Rectangle(x, bounds.Y - Heights(span.Item1, row), width, Heights(span.Item1, span.Item1 + span.Item3));
        }

        void PaintBlock(Graphics g, Rectangle clip, Rectangle block, SheetArea area, int r, int c, string text, Color back, Color fore)
        {
            var state = g.Save();
            g.SetClip(clip);
            using (var brush = new SolidBrush(back)) g.FillRectangle(brush, block);
            var own = area.ForeColorAt(r, c);
            var flags = TextFlags(area.HorizontalAt(r, c), area.VerticalAt(r, c), IsNumber(area.Find(r, c)?.Value));
            TextRenderer.DrawText(g, text, area.FontAt(r, c), Rectangle.Inflate(block, -2, -1), own.IsEmpty ? fore : own, flags);
            using (var pen = new Pen(grid.GridColor))
            {
                g.DrawLine(pen, block.Right - 1, block.Top, block.Right - 1, block.Bottom - 1);
                g.DrawLine(pen, block.Left, block.Bottom - 1, block.Right - 1, block.Bottom - 1);
            }
            g.Restore(state);
        }

        // ---- what the user does ----

        void OnCellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var s = ActiveSheet;
            if (s == null || e.ColumnIndex >= s.ColumnCount || e.RowIndex >= s.RowCount) return;
            if (e.Button == MouseButtons.Right && e.RowIndex < 0 && e.ColumnIndex >= 0 && ShowFilterMenu(s, e.ColumnIndex)) return;
            CellClick?.Invoke(this, new CellClickEventArgs(e.ColumnIndex, e.RowIndex < 0, e.ColumnIndex < 0));
            if (e.Button == MouseButtons.Left && e.RowIndex >= 0 && e.ColumnIndex >= 0
                && s.Data.TypeAt(e.RowIndex, e.ColumnIndex) is CheckBoxCellType && !s.Data.LockedAt(e.RowIndex, e.ColumnIndex))
            {
                var cell = s.Cells[e.RowIndex, e.ColumnIndex];
                cell.Value = !(cell.Value is bool b && b);
                ButtonClicked?.Invoke(this, new EditorNotifyEventArgs());
            }
        }

        /// <summary>Lists the column's texts; choosing one shows only the rows holding it.</summary>
        bool ShowFilterMenu(SheetView s, int column)
        {
            if (s.AutoFilterMode == AutoFilterMode.None || !s.Columns[column].AllowAutoFilter) return false;
            var menu = new ContextMenuStrip();
            menu.Items.Add("(All)", null, (o, a) => s.RowFilter.Choose(column, null));
            foreach (var text in Enumerable.Range(0, s.RowCount).Select(r => s.Cells[r, column].Text).Distinct())
            {
                menu.Items.Add(text, null, (o, a) => s.RowFilter.Choose(column, text));
            }
            menu.Show(Cursor.Position);
            return true;
        }

        void OnCurrentCellChanged(object sender, EventArgs e)
        {
            var s = ActiveSheet;
            var p = grid.CurrentCellAddress;
            if (syncing || s == null || p.X < 0 || p.Y < 0 || (p.Y == s.ActiveRowIndex && p.X == s.ActiveColumnIndex)) return;
            s.MoveActiveCell(p.Y, p.X);
            LeaveCell?.Invoke(this, new LeaveCellEventArgs(p.Y));
        }

        void OnColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            var s = ActiveSheet;
            var c = e.Column.Index;
            if (syncing || s == null || c >= s.ColumnCount || (int)Math.Round(s.Columns[c].Width) == e.Column.Width) return;
            s.Columns[c].Width = e.Column.Width;
            ColumnWidthChanged?.Invoke(this, new ColumnWidthChangedEventArgs(new[] { new ColumnWidthChangeExtents(c, c) }));
        }

        /// <summary>Runs the action a key is put to in the input map (the one for editing while a
        /// cell is edited); false when the key is put to none.</summary>
        internal bool RunInputMap(Keys key)
        {
            var s = ActiveSheet;
            var mode = grid.IsCurrentCellInEditMode ? InputMapMode.WhenAncestorOfFocused : InputMapMode.WhenFocused;
            if (s == null || !inputMaps.TryGetValue(mode, out var map) || !map.Actions.TryGetValue(key, out var action)) return false;
            grid.EndEdit();
            // This stub pastes the whole clipboard text into the active cell only; Spread's paste
            // spreads tab- and line-separated text over a block of cells.
            if (action == SpreadActions.ClipboardPasteValues)
            {
                if (!s.ActiveCell.Locked && Clipboard.ContainsText()) s.ActiveCell.Text = Clipboard.GetText();
                return true;
            }
            // Any other action put to a key in a map does the same thing here, whatever action it
            // names: the active cell moves one row down, and after the last row it moves to row 0
            // of the next column. For example, row 9 of 10 in column 2 of 3 goes to row 0 of
            // column 0. Spread instead runs the named action.
            int r = s.ActiveRowIndex + 1, c = s.ActiveColumnIndex;
            if (r >= s.RowCount)
            {
                r = 0;
                c = (c + 1) % Math.Max(1, s.ColumnCount);
            }
            if (r < grid.RowCount && c < grid.ColumnCount && grid.Rows[r].Visible) grid.CurrentCell = grid[c, r];
            return true;
        }
    }

    /// <summary>The grid inside FpSpread; it hands keys to the control's input maps first.</summary>
    internal class SheetGrid : DataGridView
    {
        readonly FpSpread owner;

        internal SheetGrid(FpSpread owner) { this.owner = owner; }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData) =>
            owner.RunInputMap(keyData) || base.ProcessCmdKey(ref msg, keyData);

        // Making the window moves the grid's current cell to the first cell: that is no move of the
        // user's, so the sheet's active cell is put back and LeaveCell is not raised.
        protected override void OnHandleCreated(EventArgs e) => owner.Sync(() => base.OnHandleCreated(e));

        protected override void OnBindingContextChanged(EventArgs e) => owner.Sync(() => base.OnBindingContextChanged(e));
    }
}
