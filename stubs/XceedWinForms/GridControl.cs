// Stand-in for the Xceed grid control: the WinForms control. It lays out the fixed header rows,
// then the master grid's header rows, data rows (each followed by its expanded detail grids,
// indented) and footer rows; paints them; keeps the current row and cell and the selected rows;
// and edits a cell by showing its editor's control over it. Written for this project from its
// callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;
using Xceed.Grid.Viewers;

namespace Xceed.Grid
{
    public class GridControl : Control, ISupportInitialize
    {
        private const int SelectorWidth = 18;
        private const int ExpanderWidth = 14;
        private const int IndentWidth = 16;

        private sealed class Line
        {
            public Row Row;
            public DetailGrid Grid;
            public int Depth;
            public int Top;
            public int Height;
            public bool Pinned;
        }

        internal readonly DetailGrid Master;
        private readonly SelectedRowList mSelectedRows;
        private readonly VScrollBar mVScroll = new VScrollBar { Visible = false };
        private readonly HScrollBar mHScroll = new HScrollBar { Visible = false };
        private Row mCurrentRow;
        private Cell mCurrentCell;
        private Row mAnchorRow;
        private Cell mHoverCell;
        private CellEditorManager mEditor;
        private Control mEditControl;
        private bool mEnding;
        private int mSuspended;
        private bool mLayoutDirty = true;
        private List<Line> mLines = new List<Line>();
        private int mPinnedHeight;
        private int mContentHeight;
        private int mContentWidth;
        private TextEditor mDefaultTextEditor;

        public GridControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint
                | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.AppWorkspace;
            Master = new DetailGrid { Control = this };
            mSelectedRows = new SelectedRowList(this);
            mVScroll.Scroll += (s, e) => { EndCellEdit(true); Invalidate(); };
            mHScroll.Scroll += (s, e) => { EndCellEdit(true); Invalidate(); };
            Controls.Add(mVScroll);
            Controls.Add(mHScroll);
        }

        // ---- content (the master grid) ----

        public ColumnList Columns => Master.Columns;
        public DataRowList DataRows => Master.DataRows;
        public RowList FixedHeaderRows => Master.FixedHeaderRows;
        public RowList HeaderRows => Master.HeaderRows;
        public RowList FooterRows => Master.FooterRows;
        public DetailGridList DetailGridTemplates => Master.DetailGridTemplates;

        public DataRow DataRowTemplate
        {
            get { return Master.DataRowTemplate; }
            set { Master.DataRowTemplate = value; }
        }

        public string Title
        {
            get { return Master.Title; }
            set { Master.Title = value; }
        }

        public object DataSource
        {
            get { return Master.DataSource; }
            set { Master.DataSource = value; }
        }

        public string DataMember
        {
            get { return Master.DataMember; }
            set { Master.DataMember = value; }
        }

        public void SetDataBinding(object dataSource, string dataMember) => Master.SetDataBinding(dataSource, dataMember);
        public void UpdateDetailGrids() => Master.UpdateDetailGrids();
        public void ApplyStyleSheet(StyleSheet sheet) => Master.ApplyStyleSheet(sheet);

        /// <summary>Editors and viewers by column data type, used for cells that have none.</summary>
        public Dictionary<Type, CellEditorManager> CellEditorManagerMapping { get; } = new Dictionary<Type, CellEditorManager>();
        public Dictionary<Type, CellViewerManager> CellViewerManagerMapping { get; } = new Dictionary<Type, CellViewerManager>();

        public bool ReadOnly { get; set; }
        public bool AllowCellNavigation { get; set; } = true;
        /// <summary>When True a click on an editable cell opens its editor; otherwise the second
        /// click does.</summary>
        public bool SingleClickEdit { get; set; } = true;
        public bool SynchronizeDetailGrids { get; set; } = true;
        public SelectionMode SelectionMode { get; set; } = SelectionMode.MultiExtended;
        public StringTrimming Trimming { get; set; } = StringTrimming.EllipsisCharacter;
        public UIVirtualizationMode UIVirtualizationMode { get; set; }

        private GridScrollBars mScrollBars = GridScrollBars.Auto;
        public GridScrollBars ScrollBars
        {
            get { return mScrollBars; }
            set { mScrollBars = value; LayoutChanged(); }
        }

        /// <summary>Empties the grid: binding, columns, rows, header and footer rows, detail grid
        /// templates and selection; the DataRowTemplate is replaced by a new one.</summary>
        public void Clear()
        {
            EndCellEdit(false);
            Master.ClearAll();
            mSelectedRows.Items.Clear();
            mCurrentRow = null;
            mCurrentCell = null;
            mAnchorRow = null;
            mHoverCell = null;
            mVScroll.Value = 0;
            mHScroll.Value = 0;
            LayoutChanged();
        }

        /// <summary>The data rows of the master grid in display order; with recursive, each row is
        /// followed by the rows of its detail grids.</summary>
        public ReadOnlyDataRowList GetSortedDataRows(bool recursive)
        {
            var rows = new List<DataRow>();
            AddSorted(Master, recursive, rows);
            return new ReadOnlyDataRowList(rows);
        }

        private static void AddSorted(DetailGrid grid, bool recursive, List<DataRow> rows)
        {
            foreach (DataRow row in grid.SortedRows())
            {
                rows.Add(row);
                if (recursive) foreach (DetailGrid detail in row.DetailGrids) AddSorted(detail, true, rows);
            }
        }

        // ---- selection and current row ----

        public RowList SelectedRows => mSelectedRows;
        public event EventHandler SelectedRowsChanged;
        public event EventHandler CurrentRowChanged;

        internal void SelectionChanged()
        {
            Invalidate();
            SelectedRowsChanged?.Invoke(this, EventArgs.Empty);
        }

        public Row CurrentRow
        {
            get { return mCurrentRow; }
            set
            {
                Cell cell = null;
                if (value is CellRow row && row.Cells.Count > 0)
                {
                    int index = mCurrentCell?.ParentColumn.Index ?? -1;
                    cell = index >= 0 && index < row.Cells.Count && row.Cells[index].ParentColumn == mCurrentCell.ParentColumn
                        ? row.Cells[index] : FirstVisibleCell(row);
                }
                SetCurrent(value, cell);
            }
        }

        internal Cell CurrentCell => mCurrentCell;
        internal Cell EditingCell { get; private set; }

        private static Cell FirstVisibleCell(CellRow row)
        {
            foreach (Cell cell in row.Cells) if (cell.ParentColumn.Visible) return cell;
            return null;
        }

        /// <summary>Moves the current row and cell; the row left is ended first, and a row whose
        /// EndingEdit is cancelled keeps the focus.</summary>
        private bool SetCurrent(Row row, Cell cell)
        {
            if (row != mCurrentRow)
            {
                if (EditingCell != null && !EndCellEdit(true)) return false;
                if (mCurrentRow is DataRow old) { if (!old.TryEndEdit()) return false; }
                else if (mCurrentRow is InsertionRow insertion) insertion.EndEdit();
                mCurrentRow = row;
                mCurrentCell = cell;
                Invalidate();
                CurrentRowChanged?.Invoke(this, EventArgs.Empty);
            }
            else if (cell != mCurrentCell)
            {
                mCurrentCell = cell;
                Invalidate();
            }
            return true;
        }

        /// <summary>Called when rows leave the grid: drops them from the selection and moves the
        /// current row off them.</summary>
        internal void RowRemoved(Row row, DetailGrid grid, int index)
        {
            if (EditingCell != null && !IsAttached(EditingCell.ParentRow)) EndCellEdit(false);
            if (mHoverCell != null && !IsAttached(mHoverCell.ParentRow)) mHoverCell = null;
            if (mAnchorRow != null && !IsAttached(mAnchorRow)) mAnchorRow = null;
            var stay = mSelectedRows.Items.FindAll(IsAttached);
            if (stay.Count != mSelectedRows.Count) mSelectedRows.Set(stay);
            if (mCurrentRow != null && !IsAttached(mCurrentRow))
            {
                Row next = null;
                if (grid != null && row == mCurrentRow && index >= 0)
                {
                    if (index < grid.DataRows.Count) next = grid.DataRows[index];
                    else if (grid.DataRows.Count > 0) next = grid.DataRows[grid.DataRows.Count - 1];
                    else foreach (Row footer in grid.FooterRows) if (footer.CanBeCurrent) { next = footer; break; }
                }
                mCurrentRow = null;
                mCurrentCell = null;
                CurrentRow = next;
                if (next == null) CurrentRowChanged?.Invoke(this, EventArgs.Empty);
            }
            LayoutChanged();
        }

        private bool IsAttached(Row row)
        {
            DetailGrid grid = row?.ParentGrid;
            if (grid == null) return false;
            if (row is DataRow data && !grid.DataRows.Items.Contains(data)) return false;
            if (row.OwnerList != null && !row.OwnerList.Contains(row)) return false;
            while (grid != Master)
            {
                DataRow parent = grid.ParentDataRow;
                if (parent == null || !parent.DetailGrids.Items.Contains(grid) || parent.ParentGrid == null
                    || !parent.ParentGrid.DataRows.Items.Contains(parent)) return false;
                grid = parent.ParentGrid;
            }
            return true;
        }

        private void Select(Row row, Keys modifiers)
        {
            if (row == null || !row.CanBeSelected || SelectionMode == SelectionMode.None) return;
            bool control = (modifiers & Keys.Control) != 0, shift = (modifiers & Keys.Shift) != 0;
            if (SelectionMode == SelectionMode.MultiSimple || SelectionMode == SelectionMode.MultiExtended && control)
            {
                if (mSelectedRows.Contains(row)) mSelectedRows.Remove(row);
                else mSelectedRows.Add(row);
            }
            else if (SelectionMode == SelectionMode.MultiExtended && shift && mAnchorRow != null)
            {
                var range = new List<Row>();
                int from = -1, to = -1;
                EnsureLayout();
                for (int i = 0; i < mLines.Count; i++)
                {
                    if (mLines[i].Row == mAnchorRow) from = i;
                    if (mLines[i].Row == row) to = i;
                }
                if (from < 0 || to < 0) range.Add(row);
                else for (int i = Math.Min(from, to); i <= Math.Max(from, to); i++) range.Add(mLines[i].Row);
                mSelectedRows.Set(range);
                return;
            }
            else mSelectedRows.Set(new[] { row });
            mAnchorRow = row;
        }

        // ---- init and layout ----

        public void BeginInit() => SuspendPainting();
        public void EndInit() => ResumePainting();

        internal void SuspendPainting() => mSuspended++;
        internal void ResumePainting()
        {
            if (mSuspended > 0) mSuspended--;
            if (mSuspended == 0) LayoutChanged();
        }

        internal void LayoutChanged()
        {
            mLayoutDirty = true;
            if (mSuspended == 0) Invalidate();
        }

        internal TextEditor DefaultTextEditor => mDefaultTextEditor ?? (mDefaultTextEditor = new TextEditor());

        private void EnsureLayout()
        {
            if (!mLayoutDirty) return;
            mLayoutDirty = false;
            mLines = new List<Line>();
            int y = 0;
            foreach (Row row in Master.FixedHeaderRows) AddLine(row, Master, 0, true, ref y);
            mPinnedHeight = y;
            y = 0;
            AddGrid(Master, 0, ref y);
            mContentHeight = y;
            mContentWidth = 0;
            foreach (Line line in mLines) mContentWidth = Math.Max(mContentWidth, ColumnsLeft(line) + ColumnsWidth(line.Grid));
            UpdateScrollBars();
        }

        private void AddGrid(DetailGrid grid, int depth, ref int y)
        {
            foreach (Row row in grid.HeaderRows) AddLine(row, grid, depth, false, ref y);
            foreach (DataRow row in grid.SortedRows())
            {
                if (!row.Visible) continue;
                AddLine(row, grid, depth, false, ref y);
                foreach (DetailGrid detail in row.DetailGrids)
                    if (!detail.Collapsed) AddGrid(detail, depth + 1, ref y);
            }
            foreach (Row row in grid.FooterRows) AddLine(row, grid, depth, false, ref y);
        }

        private void AddLine(Row row, DetailGrid grid, int depth, bool pinned, ref int y)
        {
            if (!row.Visible) return;
            int height = row is DataRow data ? data.DisplayHeight : row.Height;
            if (height <= 0) return;
            mLines.Add(new Line { Row = row, Grid = grid, Depth = depth, Top = y, Height = height, Pinned = pinned });
            y += height;
        }

        private void UpdateScrollBars()
        {
            bool allowV = mScrollBars != GridScrollBars.None;
            bool allowH = mScrollBars == GridScrollBars.Auto;
            int width = ClientSize.Width, height = ClientSize.Height;
            bool showV = allowV && mPinnedHeight + mContentHeight > height;
            bool showH = allowH && mContentWidth > width - (showV ? mVScroll.Width : 0);
            if (showH && !showV) showV = allowV && mPinnedHeight + mContentHeight > height - mHScroll.Height;
            int viewWidth = width - (showV ? mVScroll.Width : 0);
            int viewHeight = height - mPinnedHeight - (showH ? mHScroll.Height : 0);
            SetBar(mVScroll, showV, mContentHeight, Math.Max(1, viewHeight));
            SetBar(mHScroll, showH, mContentWidth, Math.Max(1, viewWidth));
            mVScroll.Bounds = new Rectangle(width - mVScroll.Width, 0, mVScroll.Width, height - (showH ? mHScroll.Height : 0));
            mHScroll.Bounds = new Rectangle(0, height - mHScroll.Height, viewWidth, mHScroll.Height);
        }

        private static void SetBar(ScrollBar bar, bool show, int content, int view)
        {
            bar.Visible = show;
            if (!show)
            {
                bar.Value = 0;
                return;
            }
            bar.Minimum = 0;
            bar.Maximum = Math.Max(0, content - 1);
            bar.LargeChange = view;
            bar.SmallChange = 20;
            bar.Value = Math.Max(0, Math.Min(bar.Value, content - view));
        }

        private int ViewWidth => ClientSize.Width - (mVScroll.Visible ? mVScroll.Width : 0);
        private int ViewBottom => ClientSize.Height - (mHScroll.Visible ? mHScroll.Height : 0);
        private int LineTop(Line line) => line.Pinned ? line.Top : mPinnedHeight + line.Top - mVScroll.Value;

        private static int ColumnsLeft(Line line) =>
            line.Depth * IndentWidth + SelectorWidth + (line.Grid.DetailGridTemplates.Count > 0 ? ExpanderWidth : 0);

        private static int ColumnsWidth(DetailGrid grid)
        {
            int width = 0;
            foreach (Column column in grid.Columns) if (column.Visible) width += column.Width;
            return width;
        }

        /// <summary>Left edges of the visible columns of a line; fixed columns ignore the
        /// horizontal scroll and come first.</summary>
        private List<KeyValuePair<Column, Rectangle>> ColumnBounds(Line line, int top, out int scrolledLeft)
        {
            int left = ColumnsLeft(line);
            int fixedWidth = 0;
            foreach (Column column in line.Grid.Columns) if (column.Visible && column.Fixed) fixedWidth += column.Width;
            scrolledLeft = left + fixedWidth;
            var result = new List<KeyValuePair<Column, Rectangle>>();
            int fixedX = left, x = left + fixedWidth - mHScroll.Value;
            foreach (Column column in line.Grid.Columns)
            {
                if (!column.Visible) continue;
                if (column.Fixed)
                {
                    result.Add(new KeyValuePair<Column, Rectangle>(column, new Rectangle(fixedX, top, column.Width, line.Height)));
                    fixedX += column.Width;
                }
                else
                {
                    result.Add(new KeyValuePair<Column, Rectangle>(column, new Rectangle(x, top, column.Width, line.Height)));
                    x += column.Width;
                }
            }
            return result;
        }

        /// <summary>The cell's area in client coordinates, or empty when it isn't shown.</summary>
        internal Rectangle GetCellBounds(Cell cell)
        {
            EnsureLayout();
            Line line = mLines.Find(l => l.Row == cell.ParentRow);
            if (line == null) return Rectangle.Empty;
            int scrolledLeft;
            foreach (var pair in ColumnBounds(line, LineTop(line), out scrolledLeft))
                if (pair.Key == cell.ParentColumn) return pair.Value;
            return Rectangle.Empty;
        }

        /// <summary>Expands the detail grids above the row and scrolls it into view.</summary>
        internal void BringIntoView(Row row)
        {
            for (DataRow parent = row.ParentGrid?.ParentDataRow; parent != null; parent = parent.ParentGrid?.ParentDataRow)
                foreach (DetailGrid detail in parent.DetailGrids) if (detail == row.ParentGrid || detail.Collapsed && Contains(detail, row)) detail.Expand();
            EnsureLayout();
            Line line = mLines.Find(l => l.Row == row);
            if (line == null || line.Pinned || !mVScroll.Visible) return;
            int viewHeight = ViewBottom - mPinnedHeight;
            int value = mVScroll.Value;
            if (line.Top < value) value = line.Top;
            else if (line.Top + line.Height > value + viewHeight) value = line.Top + line.Height - viewHeight;
            mVScroll.Value = Math.Max(0, Math.Min(value, Math.Max(0, mContentHeight - viewHeight)));
            Invalidate();
        }

        private static bool Contains(DetailGrid grid, Row row)
        {
            for (DetailGrid g = row.ParentGrid; g != null; g = g.ParentDataRow?.ParentGrid)
                if (g == grid) return true;
            return false;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            mLayoutDirty = true;
            Invalidate();
        }

        // ---- painting ----

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout();
            Graphics g = e.Graphics;
            g.Clear(BackColor);
            Region clip = g.Clip;
            g.SetClip(new Rectangle(0, mPinnedHeight, ViewWidth, Math.Max(0, ViewBottom - mPinnedHeight)));
            foreach (Line line in mLines)
            {
                if (line.Pinned) continue;
                int top = LineTop(line);
                if (top + line.Height < mPinnedHeight || top > ViewBottom) continue;
                PaintLine(g, line, top);
            }
            g.SetClip(new Rectangle(0, 0, ViewWidth, Math.Min(mPinnedHeight, ViewBottom)));
            foreach (Line line in mLines) if (line.Pinned) PaintLine(g, line, line.Top);
            g.Clip = clip;
            base.OnPaint(e);
        }

        private void PaintLine(Graphics g, Line line, int top)
        {
            Row row = line.Row;
            int indent = line.Depth * IndentWidth;
            int right = Math.Max(ColumnsLeft(line) + ColumnsWidth(line.Grid), ViewWidth);
            if (row is TextRow text)
            {
                var area = new Rectangle(indent, top, right - indent, line.Height);
                using (var brush = new SolidBrush(text.BackColor)) g.FillRectangle(brush, area);
                using (var bold = new Font(text.Font, FontStyle.Bold))
                    GridPainter.DrawText(g, text.Text, bold, text.ForeColor, Rectangle.Inflate(area, -4, 0),
                        HorizontalAlignment.Left, VerticalAlignment.Center, null);
                g.DrawLine(SystemPens.ControlDark, area.Left, area.Bottom - 1, area.Right, area.Bottom - 1);
                return;
            }
            var selector = new Rectangle(indent, top, SelectorWidth, line.Height);
            RowSelector rowSelector = row.DisplayedRowSelector;
            if (rowSelector != null) PaintAt(g, selector, local => rowSelector.Paint(g, local));
            ControlPaint.DrawBorder3D(g, selector, Border3DStyle.RaisedInner, Border3DSide.Right | Border3DSide.Bottom);
            if (line.Grid.DetailGridTemplates.Count > 0)
            {
                var expander = new Rectangle(indent + SelectorWidth, top, ExpanderWidth, line.Height);
                g.FillRectangle(SystemBrushes.Window, expander);
                if (row is DataRow data && data.DetailGrids.Count > 0)
                {
                    var box = new Rectangle(expander.Left + 2, expander.Top + (expander.Height - 9) / 2, 9, 9);
                    g.DrawRectangle(SystemPens.ControlDark, box);
                    g.DrawLine(SystemPens.ControlText, box.Left + 2, box.Top + 4, box.Right - 2, box.Top + 4);
                    if (data.DetailGrids.Items.TrueForAll(d => d.Collapsed))
                        g.DrawLine(SystemPens.ControlText, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2);
                }
            }
            var cellRow = row as CellRow;
            if (cellRow == null) return;
            int scrolledLeft;
            List<KeyValuePair<Column, Rectangle>> bounds = ColumnBounds(line, top, out scrolledLeft);
            Region saved = g.Clip;
            foreach (var pair in bounds)
            {
                if (pair.Key.Fixed) continue;
                g.Clip = saved;
                g.IntersectClip(new Rectangle(scrolledLeft, top, Math.Max(0, ViewWidth - scrolledLeft), line.Height));
                PaintCell(g, line.Grid, cellRow, pair.Key, pair.Value);
            }
            g.Clip = saved;
            foreach (var pair in bounds) if (pair.Key.Fixed) PaintCell(g, line.Grid, cellRow, pair.Key, pair.Value);
        }

        /// <summary>Runs paint with the origin at the area's corner and the clip inside it.</summary>
        private static void PaintAt(Graphics g, Rectangle area, Action<Rectangle> paint)
        {
            System.Drawing.Drawing2D.GraphicsState state = g.Save();
            g.IntersectClip(area);
            g.TranslateTransform(area.X, area.Y);
            try { paint(new Rectangle(0, 0, area.Width, area.Height)); }
            finally { g.Restore(state); }
        }

        private void PaintCell(Graphics g, DetailGrid grid, CellRow row, Column column, Rectangle area)
        {
            int index = column.Index;
            if (index < 0 || index >= row.Cells.Count || area.Width <= 0) return;
            Cell cell = row.Cells[index];
            PaintAt(g, area, local =>
            {
                var e = new GridPaintEventArgs(g, local);
                if (row is ColumnManagerRow header)
                {
                    using (var brush = new SolidBrush(cell.BackColor)) g.FillRectangle(brush, local);
                    ControlPaint.DrawBorder3D(g, local, Border3DStyle.RaisedInner, Border3DSide.Right | Border3DSide.Bottom);
                    string title = Convert.ToString(cell.Value);
                    HorizontalAlignment align = cell.HorizontalAlignment != HorizontalAlignment.Default ? cell.HorizontalAlignment
                        : header.HorizontalAlignment != HorizontalAlignment.Default ? header.HorizontalAlignment : HorizontalAlignment.Left;
                    if (grid.SortColumn == column) title += grid.SortDescending ? " \u25BC" : " \u25B2";
                    GridPainter.DrawText(g, title, cell.Font, cell.ForeColor, Rectangle.Inflate(local, -3, -1), align,
                        header.VerticalAlignment == VerticalAlignment.Default ? VerticalAlignment.Center : header.VerticalAlignment, null);
                    return;
                }
                CellViewerManager viewer = cell.ResolveViewer();
                bool handled = false;
                viewer.PaintBackground(cell, e, ref handled);
                bool selected = row.IsSelected;
                if (!handled)
                {
                    Color back = selected ? SystemColors.Highlight : cell.BackColor;
                    using (var brush = new SolidBrush(back)) g.FillRectangle(brush, local);
                }
                if (cell.BackgroundImage != null)
                    GridPainter.DrawImage(g, cell.BackgroundImage, local, cell.BackgroundImageAlignment);
                viewer.PaintForeground(cell, e, selected && !handled ? SystemColors.HighlightText : cell.ForeColor);
                g.DrawLine(SystemPens.ControlLight, local.Right - 1, 0, local.Right - 1, local.Bottom - 1);
                g.DrawLine(SystemPens.ControlLight, 0, local.Bottom - 1, local.Right - 1, local.Bottom - 1);
                if (cell == mCurrentCell && AllowCellNavigation)
                    ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(local, -1, -1));
            });
        }

        // ---- mouse and keys ----

        private sealed class Hit
        {
            public Line Line;
            public Cell Cell;
            public bool Expander;
        }

        private Hit HitTest(Point p)
        {
            EnsureLayout();
            if (p.X >= ViewWidth || p.Y >= ViewBottom) return null;
            Line found = null;
            foreach (Line line in mLines)
            {
                int top = LineTop(line);
                if (!line.Pinned && top < mPinnedHeight - line.Height) continue;
                if (p.Y >= top && p.Y < top + line.Height && (line.Pinned || p.Y >= mPinnedHeight)) { found = line; break; }
            }
            if (found == null) return null;
            var hit = new Hit { Line = found };
            int indent = found.Depth * IndentWidth;
            if (found.Grid.DetailGridTemplates.Count > 0 && p.X >= indent + SelectorWidth && p.X < indent + SelectorWidth + ExpanderWidth)
                hit.Expander = found.Row is DataRow data && data.DetailGrids.Count > 0;
            if (found.Row is CellRow row)
            {
                int scrolledLeft;
                foreach (var pair in ColumnBounds(found, LineTop(found), out scrolledLeft))
                {
                    if (!pair.Key.Fixed && p.X < scrolledLeft) continue;
                    if (pair.Value.Contains(p)) { hit.Cell = row.Cells[pair.Key.Index]; break; }
                }
            }
            return hit;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!Focused) Focus();
            if (EditingCell != null && !EndCellEdit(true)) return;
            Hit hit = HitTest(e.Location);
            if (hit == null) return;
            Row row = hit.Line.Row;
            if (hit.Expander)
            {
                var data = (DataRow)row;
                bool expand = data.DetailGrids.Items.TrueForAll(d => d.Collapsed);
                foreach (DetailGrid detail in data.DetailGrids) detail.Collapsed = !expand;
                return;
            }
            if (row is ColumnManagerRow)
            {
                if (hit.Cell != null && e.Button == MouseButtons.Left && hit.Cell.ParentColumn.CanBeSorted) SortOn(hit.Line.Grid, hit.Cell.ParentColumn);
                return;
            }
            if (!row.CanBeCurrent && !row.CanBeSelected) return;
            bool wasCurrent = hit.Cell != null && hit.Cell == mCurrentCell;
            if (row.CanBeCurrent && !SetCurrent(row, hit.Cell ?? (row is CellRow r ? FirstVisibleCell(r) : null))) return;
            if (e.Button == MouseButtons.Left || !row.IsSelected) Select(row, ModifierKeys);
            if (hit.Cell != null && e.Button == MouseButtons.Left && (ModifierKeys & (Keys.Shift | Keys.Control)) == 0
                && (SingleClickEdit || wasCurrent))
                StartEdit(hit.Cell);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            Hit hit = HitTest(e.Location);
            if (hit?.Cell != null && EditingCell == null && hit.Cell.ResolveEditor() != null) StartEdit(hit.Cell);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SetHoverCell(HitTest(e.Location)?.Cell);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetHoverCell(null);
        }

        private void SetHoverCell(Cell cell)
        {
            if (cell == mHoverCell) return;
            Cell old = mHoverCell;
            mHoverCell = cell;
            old?.RaiseMouseLeave();
            cell?.RaiseMouseEnter();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!mVScroll.Visible) return;
            EndCellEdit(true);
            int max = Math.Max(0, mContentHeight - (ViewBottom - mPinnedHeight));
            mVScroll.Value = Math.Max(0, Math.Min(max, mVScroll.Value - Math.Sign(e.Delta) * 60));
            Invalidate();
        }

        private void SortOn(DetailGrid grid, Column column)
        {
            grid.SortDescending = grid.SortColumn == column && !grid.SortDescending;
            grid.SortColumn = column;
            LayoutChanged();
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right:
                case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End: case Keys.Enter:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            if (mCurrentRow == null && EditingCell == null && Master.DataRows.Count > 0) CurrentRow = Master.SortedRows()[0];
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || EditingCell != null) return;
            switch (e.KeyCode)
            {
                case Keys.Up: MoveCurrent(-1, e.Modifiers); break;
                case Keys.Down: MoveCurrent(1, e.Modifiers); break;
                case Keys.PageUp: MoveCurrent(-10, e.Modifiers); break;
                case Keys.PageDown: MoveCurrent(10, e.Modifiers); break;
                case Keys.Left: MoveCell(-1); break;
                case Keys.Right: MoveCell(1); break;
                case Keys.F2: case Keys.Enter: if (mCurrentCell != null) StartEdit(mCurrentCell); break;
                case Keys.Space: if (mCurrentCell != null && mCurrentCell.ResolveEditor() == null) StartEdit(mCurrentCell); break;
                default: return;
            }
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || EditingCell != null || mCurrentCell == null || char.IsControl(e.KeyChar)) return;
            if (mCurrentCell.ResolveEditor() == null || !StartEdit(mCurrentCell)) return;
            TextBoxBase box = mEditControl is Xceed.Editors.WinTextBox win ? win.TextBoxArea : mEditControl as TextBoxBase;
            if (box == null) return;
            box.Text = e.KeyChar.ToString();
            box.SelectionStart = box.Text.Length;
            e.Handled = true;
        }

        private void MoveCurrent(int step, Keys modifiers)
        {
            EnsureLayout();
            List<Line> lines = mLines.FindAll(l => l.Row.CanBeCurrent);
            if (lines.Count == 0) return;
            int at = lines.FindIndex(l => l.Row == mCurrentRow);
            int to = at < 0 ? 0 : Math.Max(0, Math.Min(lines.Count - 1, at + step));
            Row row = lines[to].Row;
            CurrentRow = row;
            if (mCurrentRow != row) return;
            Select(row, modifiers & Keys.Shift);
            BringIntoView(row);
        }

        private void MoveCell(int step)
        {
            if (!(mCurrentRow is CellRow row) || !AllowCellNavigation) return;
            var cells = new List<Cell>();
            foreach (Cell cell in row.Cells) if (cell.ParentColumn.Visible) cells.Add(cell);
            int at = cells.IndexOf(mCurrentCell);
            int to = Math.Max(0, Math.Min(cells.Count - 1, at + step));
            if (to < cells.Count) SetCurrent(row, cells[to]);
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            if (EditingCell != null) EndCellEdit(true);
            if (mCurrentRow is DataRow data) data.TryEndEdit();
            else if (mCurrentRow is InsertionRow insertion) insertion.EndEdit();
        }

        // ---- editing ----

        /// <summary>Opens the cell's editor (a Boolean cell without one is toggled instead).</summary>
        internal bool StartEdit(Cell cell)
        {
            if (EditingCell == cell) return true;
            if (EditingCell != null && !EndCellEdit(true)) return false;
            var row = cell.ParentRow;
            if (ReadOnly || cell.ReadOnly || !(row is DataRow || row is InsertionRow) || !IsAttached(row)) return false;
            if (!SetCurrent(row, cell)) return false;
            var entering = new EnteringEditEventArgs();
            cell.RaiseEnteringEdit(entering);
            if (entering.Cancel) return false;
            CellEditorManager editor = cell.ResolveEditor();
            row.BeginEdit();
            if (editor == null)
            {
                var leaving = new LeavingEditEventArgs(!(cell.Value is bool b && b));
                cell.RaiseLeavingEdit(leaving);
                if (!leaving.Cancel) cell.Value = leaving.NewValue;
                return false;
            }
            BringIntoView(row);
            Rectangle bounds = GetCellBounds(cell);
            if (bounds.IsEmpty) return false;
            mEditor = editor;
            EditingCell = cell;
            mEditControl = editor.Activate(cell);
            if (mEditControl.Parent != this) Controls.Add(mEditControl);
            mEditControl.Bounds = bounds;
            mEditControl.Visible = true;
            mEditControl.BringToFront();
            Hook(mEditControl, true);
            Control focus = mEditControl is Xceed.Editors.WinTextBox win ? win.TextBoxArea : mEditControl;
            focus.Focus();
            Invalidate();
            return true;
        }

        /// <summary>Closes the editor. On commit the control's value goes through LeavingEdit to
        /// the cell; returns False when that is cancelled or fails, leaving the editor open.</summary>
        internal bool EndCellEdit(bool commit)
        {
            if (EditingCell == null || mEnding) return true;
            mEnding = true;
            try
            {
                Cell cell = EditingCell;
                object newValue = null;
                if (commit)
                {
                    try { newValue = mEditor.ReadValue(mEditControl, cell); }
                    catch (Exception ex) when (ex is FormatException || ex is ArgumentException || ex is InvalidCastException || ex is OverflowException || ex.InnerException is FormatException)
                    {
                        MessageBox.Show(this, ex.InnerException?.Message ?? ex.Message, Text);
                        return false;
                    }
                    var leaving = new LeavingEditEventArgs(newValue);
                    object before = cell.Value;
                    cell.RaiseLeavingEdit(leaving);
                    if (leaving.Cancel) return false;
                    newValue = leaving.NewValue;
                    commit = Equals(before, cell.Value);   // a handler that set the value has the last word
                }
                bool hadFocus = mEditControl.ContainsFocus;
                Hook(mEditControl, false);
                mEditor.Deactivate(mEditControl, cell);
                mEditControl.Visible = false;
                Controls.Remove(mEditControl);
                EditingCell = null;
                mEditor = null;
                mEditControl = null;
                if (hadFocus) Focus();
                if (commit)
                {
                    try { cell.Value = newValue; }
                    catch (Exception ex) when (ex is FormatException || ex is ArgumentException || ex is InvalidCastException || ex is OverflowException)
                    {
                        MessageBox.Show(this, ex.Message, Text);
                    }
                }
                Invalidate();
                return true;
            }
            finally { mEnding = false; }
        }

        private void Hook(Control control, bool on)
        {
            if (on)
            {
                control.KeyDown += EditorKeyDown;
                control.Leave += EditorLeave;
            }
            else
            {
                control.KeyDown -= EditorKeyDown;
                control.Leave -= EditorLeave;
            }
            foreach (Control child in control.Controls)
                if (!(child is ButtonBase)) Hook(child, on);
        }

        private void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                EndCellEdit(false);
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.Enter && !(sender is TextBox box && box.Multiline && box.AcceptsReturn)
                || e.KeyCode == Keys.Tab)
            {
                bool tab = e.KeyCode == Keys.Tab;
                e.Handled = true;
                e.SuppressKeyPress = true;
                if (EndCellEdit(true) && tab) MoveCell((e.Modifiers & Keys.Shift) != 0 ? -1 : 1);
            }
        }

        private void EditorLeave(object sender, EventArgs e)
        {
            if (sender == mEditControl && EditingCell != null) EndCellEdit(true);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            LayoutChanged();
        }
    }
}
