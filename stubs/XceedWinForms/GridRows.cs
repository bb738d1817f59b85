// Stand-in for the Xceed grid control: rows and row selectors. Written for this project from its
// callers. Handlers added to a grid's DataRowTemplate also hear the grid's data rows.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    public abstract class Row : GridElement
    {
        private bool mVisible = true;
        private int mHeight = -1;
        private bool mSelected;

        internal Row() { }

        /// <summary>The grid (master or detail) that holds the row.</summary>
        public DetailGrid ParentGrid { get; internal set; }
        internal RowList OwnerList { get; set; }
        internal override GridControl GridControl => ParentGrid?.GridControl;
        internal override Font InheritedFont => ParentGrid?.Font ?? base.InheritedFont;

        public bool Visible
        {
            get { return mVisible; }
            set { mVisible = value; Changed(); }
        }

        /// <summary>The set height, or one line of text.</summary>
        public int Height
        {
            get { return mHeight >= 0 ? mHeight : DefaultHeight; }
            set { mHeight = value; Changed(); }
        }
        internal bool HeightWasSet => mHeight >= 0;
        internal virtual int DefaultHeight => Font.Height + 6;

        public virtual bool CanBeSelected { get; set; }
        public virtual bool CanBeCurrent { get; set; }

        public bool IsSelected
        {
            get { return GridControl != null ? GridControl.SelectedRows.Contains(this) : mSelected; }
            set
            {
                GridControl grid = GridControl;
                if (grid == null) { mSelected = value; return; }
                if (value && !grid.SelectedRows.Contains(this)) grid.SelectedRows.Add(this);
                else if (!value) grid.SelectedRows.Remove(this);
            }
        }

        public bool IsCurrent => GridControl != null && GridControl.CurrentRow == this;

        /// <summary>Scrolls the grid so the row shows, expanding the detail grids above it.</summary>
        public void BringIntoView() => GridControl?.BringIntoView(this);

        public virtual int GetFittedHeight(AutoHeightMode mode) => Height;

        /// <summary>Takes the row out of its grid; a bound data row also deletes its record.</summary>
        public virtual void Remove() => OwnerList?.Remove(this);

        /// <summary>Paints the row's selector; data rows take theirs from the DataRowTemplate's.</summary>
        public RowSelector RowSelector { get; set; }
        private RowSelector mDefaultSelector;
        internal virtual RowSelector DisplayedRowSelector =>
            RowSelector ?? (mDefaultSelector ?? (mDefaultSelector = RowSelector.Shared.CreateFor(this)));

        /// <summary>The copy a detail grid made from a template shows.</summary>
        internal abstract Row CloneForInstance();

        internal void CopyLookTo(Row target)
        {
            if (!OwnBackColor.IsEmpty) target.BackColor = OwnBackColor;
            if (!OwnForeColor.IsEmpty) target.ForeColor = OwnForeColor;
            if (OwnFont != null) target.Font = OwnFont;
            if (HeightWasSet) target.Height = Height;
            target.Visible = Visible;
            target.Tag = Tag;
        }
    }

    public abstract class CellRow : Row
    {
        internal CellRow() { Cells = new CellList(this); }

        public CellList Cells { get; }
        public bool IsBeingEdited { get; internal set; }

        internal abstract Cell CreateCell(Column column);

        public virtual void BeginEdit() { IsBeingEdited = true; }
        public virtual void EndEdit() { IsBeingEdited = false; Changed(); }

        /// <summary>Raised before the row enters edit; cancelling keeps it out of edit.</summary>
        public event CancelEventHandler BeginningEdit;
        public event CancelEventHandler EndingEdit;
        public event EventHandler EditEnded;

        internal void OnBeginningEdit(CancelEventArgs e) => BeginningEdit?.Invoke(this, e);
        internal void OnEndingEdit(object sender, CancelEventArgs e) => EndingEdit?.Invoke(sender, e);
        internal void OnEditEnded(object sender) => EditEnded?.Invoke(sender, EventArgs.Empty);

        public override int GetFittedHeight(AutoHeightMode mode)
        {
            int height = DefaultHeight;
            foreach (Cell cell in Cells)
            {
                if (!cell.ParentColumn.Visible) continue;
                height = Math.Max(height, cell.GetFittedHeight(cell.ParentColumn.Width));
            }
            return height;
        }

        internal void CopyCellsTo(CellRow target)
        {
            for (int i = 0; i < Cells.Count && i < target.Cells.Count; i++)
            {
                Cell from = Cells[i], to = target.Cells[i];
                if (from is ColumnManagerCell || from is DataCell) to.SetStoredValue(from.GetStoredValue());
                to.HorizontalAlignment = from.HorizontalAlignment;
                if (!from.OwnBackColor.IsEmpty) to.BackColor = from.OwnBackColor;
                if (from.OwnFont != null) to.Font = from.OwnFont;
            }
        }
    }

    public class DataRow : CellRow, ISupportInitialize
    {
        private RowSelector mSelectorFrom;
        private RowSelector mSelector;

        public DataRow()
        {
            CanBeSelected = true;
            CanBeCurrent = true;
            DetailGrids = new DetailGridList(null);
        }

        /// <summary>This row's detail grids, one per template of its grid.</summary>
        public DetailGridList DetailGrids { get; }

        /// <summary>Position in its grid's DataRows.</summary>
        public int Index => ParentGrid == null ? -1 : ParentGrid.DataRows.IndexOf(this);

        /// <summary>None and RowHeight keep Height; other modes fit the row to its text.</summary>
        public AutoHeightMode AutoHeightMode { get; set; }

        internal object DataItem { get; set; }
        internal bool IsBound => DataItem != null && ParentGrid?.Binding != null;
        private DataRow Template => ParentGrid?.DataRowTemplate == this ? null : ParentGrid?.DataRowTemplate;

        internal override Cell CreateCell(Column column) => new DataCell(this, column);

        public override void BeginEdit()
        {
            if (IsBeingEdited) return;
            var e = new CancelEventArgs();
            OnBeginningEdit(e);
            if (e.Cancel) return;
            base.BeginEdit();
            (DataItem as IEditableObject)?.BeginEdit();
        }

        public override void EndEdit() => TryEndEdit();

        /// <summary>Raises EndingEdit; returns False when a handler cancels, leaving the row in
        /// edit.</summary>
        internal bool TryEndEdit()
        {
            if (!IsBeingEdited) return true;
            var e = new CancelEventArgs();
            OnEndingEdit(this, e);
            Template?.OnEndingEdit(this, e);
            if (e.Cancel) return false;
            base.EndEdit();
            if (DataItem is IEditableObject item)
            {
                ParentGrid?.Binding?.Suspend();
                try { item.EndEdit(); }
                finally { ParentGrid?.Binding?.Resume(); }
            }
            OnEditEnded(this);
            Template?.OnEditEnded(this);
            return true;
        }

        public override void Remove()
        {
            if (ParentGrid != null) ParentGrid.DataRows.Remove(this);
        }

        internal override RowSelector DisplayedRowSelector
        {
            get
            {
                if (RowSelector != null) return RowSelector;
                RowSelector template = Template?.RowSelector;
                if (template == null) return base.DisplayedRowSelector;
                if (mSelectorFrom != template)
                {
                    mSelector = template.CreateFor(this);
                    mSelectorFrom = template;
                }
                return mSelector;
            }
        }

        public override int GetFittedHeight(AutoHeightMode mode)
        {
            int height = base.GetFittedHeight(mode);
            foreach (Cell cell in Cells)
            {
                if (cell.ParentColumn.Visible && cell.ResolveEditor() is Editors.TextEditor editor)
                    height = Math.Max(height, editor.QueryHeight(cell, height));
            }
            return height;
        }

        internal int DisplayHeight
        {
            get
            {
                AutoHeightMode mode = AutoHeightMode;
                if (mode == AutoHeightMode.None || mode == AutoHeightMode.RowHeight) mode = Template?.AutoHeightMode ?? mode;
                if (HeightWasSet || mode == AutoHeightMode.None || mode == AutoHeightMode.RowHeight) return Height;
                return GetFittedHeight(mode);
            }
        }

        internal override Row CloneForInstance()
        {
            var copy = new DataRow { AutoHeightMode = AutoHeightMode, RowSelector = RowSelector };
            CopyLookTo(copy);
            return copy;
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    /// <summary>The header row: one cell per column showing its title; a click on a title sorts
    /// the grid on that column.</summary>
    public class ColumnManagerRow : CellRow, ISupportInitialize
    {
        public ColumnManagerRow() { }

        public HorizontalAlignment HorizontalAlignment { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
        public bool AllowCellNavigation { get; set; }

        internal override Color InheritedBackColor => SystemColors.Control;
        internal override Cell CreateCell(Column column) => new ColumnManagerCell(this, column);

        internal override Row CloneForInstance()
        {
            var copy = new ColumnManagerRow { HorizontalAlignment = HorizontalAlignment, VerticalAlignment = VerticalAlignment };
            CopyLookTo(copy);
            return copy;
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    /// <summary>A row showing one line of text across the grid, such as a title.</summary>
    public class TextRow : Row
    {
        public TextRow(string text) { Text = text; }

        public string Text { get; set; }
        public bool ShowTreeLine { get; set; } = true;

        internal override Color InheritedBackColor => SystemColors.Control;

        internal override Row CloneForInstance()
        {
            var copy = new TextRow(Text) { ShowTreeLine = ShowTreeLine };
            CopyLookTo(copy);
            return copy;
        }
    }

    /// <summary>The group-by area; this stand-in does no grouping, so it takes no room.</summary>
    public class GroupByRow : Row
    {
        public GroupByRow() { }
        internal override int DefaultHeight => 0;
        internal override Row CloneForInstance() => new GroupByRow();
    }

    /// <summary>A row whose cells are filled in and then added to the grid as a new data row.</summary>
    public class InsertionRow : CellRow
    {
        public InsertionRow() { CanBeCurrent = true; }

        internal override Color InheritedBackColor => Color.FromArgb(240, 248, 255);
        internal override Cell CreateCell(Column column) => new InsertionCell(this, column);

        /// <summary>Adds the filled-in values as a new data row and empties the cells.</summary>
        public override void EndEdit()
        {
            if (!IsBeingEdited) return;
            base.EndEdit();
            bool any = false;
            foreach (Cell cell in Cells) any |= cell.GetStoredValue() != null;
            if (!any || ParentGrid == null) return;
            DataRow row = ParentGrid.DataRows.AddNew();
            for (int i = 0; i < Cells.Count && i < row.Cells.Count; i++)
            {
                object value = Cells[i].GetStoredValue();
                if (value != null) row.Cells[i].Value = value;
                Cells[i].SetStoredValue(null);
            }
            row.EndEdit();
        }

        internal override Row CloneForInstance()
        {
            var copy = new InsertionRow();
            CopyLookTo(copy);
            return copy;
        }
    }

    /// <summary>The small box at the left of a row. Each data row gets its own copy of the
    /// DataRowTemplate's selector through CreateInstance.</summary>
    public class RowSelector : GridElement
    {
        private readonly RowSelector mTemplate;
        internal static readonly RowSelector Shared = new RowSelector();

        public RowSelector() { }

        protected RowSelector(RowSelector template, Row parentRow)
        {
            mTemplate = template;
            Row = parentRow;
            BackgroundImageAlignment = template.BackgroundImageAlignment;
            BackgroundImage = template.BackgroundImage;
        }

        /// <summary>The row this selector belongs to (Nothing for a template).</summary>
        public Row Row { get; }
        public Image BackgroundImage { get; set; }
        public ContentAlignment BackgroundImageAlignment { get; set; } = ContentAlignment.MiddleCenter;
        /// <summary>The selector's area while it paints (the graphics origin is its corner).</summary>
        public Rectangle ClientRectangle { get; private set; }

        internal override GridControl GridControl => Row?.GridControl;
        internal override Color InheritedBackColor => mTemplate?.BackColor ?? SystemColors.Control;
        internal override Color InheritedForeColor => mTemplate?.ForeColor ?? SystemColors.ControlText;
        internal override Font InheritedFont => mTemplate?.OwnFont ?? Row?.Font ?? base.InheritedFont;

        public VisualStyle GetDisplayVisualStyle(VisualGridElementState state) =>
            new VisualStyle { BackColor = BackColor, ForeColor = ForeColor, Font = Font };

        protected virtual RowSelector CreateInstance(Row parentRow) => new RowSelector(this, parentRow);
        internal RowSelector CreateFor(Row parentRow) => CreateInstance(parentRow);

        protected virtual void PaintBackground(GridPaintEventArgs e)
        {
            using (var brush = new SolidBrush(BackColor)) e.Graphics.FillRectangle(brush, e.DisplayRectangle);
            if (BackgroundImage != null)
                GridPainter.DrawImage(e.Graphics, BackgroundImage, e.DisplayRectangle, BackgroundImageAlignment);
        }

        /// <summary>Marks the current row with a triangle and the insertion row with a star.</summary>
        protected virtual void PaintForeground(GridPaintEventArgs e)
        {
            Rectangle r = e.DisplayRectangle;
            if (Row is InsertionRow)
            {
                TextRenderer.DrawText(e.Graphics, "*", Font, r, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            else if (Row != null && Row.IsCurrent)
            {
                int cy = r.Top + r.Height / 2;
                Point[] arrow = { new Point(r.Left + 4, cy - 4), new Point(r.Left + 8, cy), new Point(r.Left + 4, cy + 4) };
                using (var brush = new SolidBrush(ForeColor)) e.Graphics.FillPolygon(brush, arrow);
            }
        }

        internal void Paint(Graphics graphics, Rectangle bounds)
        {
            ClientRectangle = bounds;
            var e = new GridPaintEventArgs(graphics, bounds);
            PaintBackground(e);
            PaintForeground(e);
        }
    }
}
