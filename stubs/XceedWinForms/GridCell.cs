// Stand-in for the Xceed grid control: cells. Written for this project from its callers.
// Handlers added to a cell of a grid's DataRowTemplate also hear the matching cell of every data
// row of that grid (the sender is the data row's cell).
using System;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Editors;
using Xceed.Grid.Viewers;

namespace Xceed.Grid
{
    public abstract class Cell : GridElement
    {
        private object mValue;
        private bool? mReadOnly;
        private Image mBackgroundImage;

        internal Cell(CellRow parentRow, Column parentColumn)
        {
            ParentRow = parentRow;
            ParentColumn = parentColumn;
        }

        public CellRow ParentRow { get; }
        public Column ParentColumn { get; }
        public string FieldName => ParentColumn?.FieldName;

        /// <summary>Setting raises ValueChanging (which may cancel or change the value) and then
        /// ValueChanged, when the value differs.</summary>
        public virtual object Value
        {
            get { return GetStoredValue(); }
            set
            {
                object old = GetStoredValue();
                if (Equals(old, value)) return;
                var args = new ValueChangingEventArgs(value);
                RaiseValueChanging(args);
                if (args.Cancel) return;
                SetStoredValue(args.NewValue);
                RaiseValueChanged();
                Changed();
            }
        }

        internal virtual object GetStoredValue() => mValue;
        internal virtual void SetStoredValue(object value) { mValue = value; }

        /// <summary>The value that stands for "no value".</summary>
        public object NullValue { get; set; }

        /// <summary>Own setting, else the column's.</summary>
        public bool ReadOnly
        {
            get { return mReadOnly ?? ParentColumn?.ReadOnly ?? false; }
            set { mReadOnly = value; }
        }

        public HorizontalAlignment HorizontalAlignment { get; set; }
        public Image BackgroundImage
        {
            get { return mBackgroundImage; }
            set { mBackgroundImage = value; Changed(); }
        }
        public ContentAlignment BackgroundImageAlignment { get; set; } = ContentAlignment.MiddleCenter;
        public ImageStyle BackgroundImageStyle { get; set; }

        /// <summary>The cell's own editor; the grid falls back on the template cell, the column,
        /// the grid's mapping and a text editor.</summary>
        public CellEditorManager CellEditorManager { get; set; }
        public CellViewerManager CellViewerManager { get; set; }

        public bool IsBeingEdited => GridControl != null && GridControl.EditingCell == this;
        /// <summary>The cell's area in its grid's client coordinates.</summary>
        public Rectangle GetDisplayRectangle() => GridControl == null ? Rectangle.Empty : GridControl.GetCellBounds(this);
        public bool IsCurrent => GridControl != null && GridControl.CurrentCell == this;

        /// <summary>Opens the cell's editor. Returns False when the cell can't be edited or an
        /// EnteringEdit handler cancels.</summary>
        public bool EnterEdit() => GridControl != null && GridControl.StartEdit(this);

        /// <summary>Closes the editor, keeping the edited value when commit is True.</summary>
        public void LeaveEdit(bool commit)
        {
            if (IsBeingEdited) GridControl.EndCellEdit(commit);
        }

        public event ValueChangingEventHandler ValueChanging;
        public event EventHandler ValueChanged;
        public event EnteringEditEventHandler EnteringEdit;
        public event LeavingEditEventHandler LeavingEdit;
        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;

        /// <summary>The matching cell of the grid's DataRowTemplate, for data cells.</summary>
        internal virtual Cell TemplateCell => null;

        internal void RaiseValueChanging(ValueChangingEventArgs e)
        {
            ValueChanging?.Invoke(this, e);
            TemplateCell?.ValueChanging?.Invoke(this, e);
        }
        internal void RaiseValueChanged()
        {
            ValueChanged?.Invoke(this, EventArgs.Empty);
            TemplateCell?.ValueChanged?.Invoke(this, EventArgs.Empty);
        }
        internal void RaiseEnteringEdit(EnteringEditEventArgs e)
        {
            EnteringEdit?.Invoke(this, e);
            TemplateCell?.EnteringEdit?.Invoke(this, e);
        }
        internal void RaiseLeavingEdit(LeavingEditEventArgs e)
        {
            LeavingEdit?.Invoke(this, e);
            TemplateCell?.LeavingEdit?.Invoke(this, e);
        }
        internal void RaiseMouseEnter()
        {
            MouseEnter?.Invoke(this, EventArgs.Empty);
            TemplateCell?.MouseEnter?.Invoke(this, EventArgs.Empty);
        }
        internal void RaiseMouseLeave()
        {
            MouseLeave?.Invoke(this, EventArgs.Empty);
            TemplateCell?.MouseLeave?.Invoke(this, EventArgs.Empty);
        }

        internal override GridControl GridControl => ParentRow?.GridControl;

        internal override Color InheritedBackColor
        {
            get
            {
                Cell t = TemplateCell;
                if (t != null && !t.OwnBackColor.IsEmpty) return t.OwnBackColor;
                if (ParentRow != null && (!ParentRow.OwnBackColor.IsEmpty || !(ParentRow is DataRow))) return ParentRow.BackColor;
                return ParentColumn?.BackColor ?? Color.White;
            }
        }
        internal override Color InheritedForeColor
        {
            get
            {
                Cell t = TemplateCell;
                if (t != null && !t.OwnForeColor.IsEmpty) return t.OwnForeColor;
                if (ParentRow != null && !ParentRow.OwnForeColor.IsEmpty) return ParentRow.OwnForeColor;
                return ParentColumn?.ForeColor ?? Color.Black;
            }
        }
        internal override Font InheritedFont
        {
            get
            {
                Cell t = TemplateCell;
                if (t?.OwnFont != null) return t.OwnFont;
                if (ParentRow?.OwnFont != null) return ParentRow.OwnFont;
                return ParentColumn?.Font ?? base.InheritedFont;
            }
        }

        internal CellEditorManager ResolveEditor()
        {
            CellEditorManager editor = CellEditorManager ?? TemplateCell?.CellEditorManager ?? ParentColumn?.CellEditorManager;
            if (editor != null) return editor;
            GridControl grid = GridControl;
            Type type = ParentColumn?.DataType ?? typeof(object);
            if (grid != null && grid.CellEditorManagerMapping.TryGetValue(type, out editor)) return editor;
            if (type == typeof(bool)) return null;   // toggled by a click
            return grid?.DefaultTextEditor;
        }

        internal CellViewerManager ResolveViewer()
        {
            CellViewerManager viewer = CellViewerManager ?? TemplateCell?.CellViewerManager ?? ParentColumn?.CellViewerManager;
            if (viewer != null) return viewer;
            Type type = ParentColumn?.DataType ?? typeof(object);
            GridControl grid = GridControl;
            if (grid != null && grid.CellViewerManagerMapping.TryGetValue(type, out viewer)) return viewer;
            return CellViewerManager.DefaultFor(type);
        }

        internal HorizontalAlignment ResolveAlignment(CellViewerManager viewer)
        {
            if (HorizontalAlignment != HorizontalAlignment.Default) return HorizontalAlignment;
            var header = ParentRow as ColumnManagerRow;
            if (header != null && header.HorizontalAlignment != HorizontalAlignment.Default) return header.HorizontalAlignment;
            if (ParentColumn != null && ParentColumn.HorizontalAlignment != HorizontalAlignment.Default) return ParentColumn.HorizontalAlignment;
            return viewer.DefaultAlignment;
        }

        /// <summary>The text the cell shows.</summary>
        internal string GetDisplayText() => ResolveViewer().GetText(this);

        internal int GetFittedWidth() => ResolveViewer().GetFittedWidth(this);
        internal int GetFittedHeight(int width) => ResolveViewer().GetFittedHeight(this, width);
    }

    /// <summary>A cell of a data row (or of a grid's DataRowTemplate).</summary>
    public class DataCell : Cell
    {
        internal DataCell(CellRow parentRow, Column parentColumn) : base(parentRow, parentColumn) { }

        internal override Cell TemplateCell
        {
            get
            {
                var row = ParentRow as DataRow;
                DataRow template = row?.ParentGrid?.DataRowTemplate;
                if (template == null || template == row) return null;
                int index = ParentColumn.Index;
                return index >= 0 && index < template.Cells.Count ? template.Cells[index] : null;
            }
        }

        internal override object GetStoredValue()
        {
            var row = ParentRow as DataRow;
            if (row != null && row.IsBound) return row.ParentGrid.Binding.GetValue(row.DataItem, FieldName);
            return base.GetStoredValue();
        }

        internal override void SetStoredValue(object value)
        {
            var row = ParentRow as DataRow;
            if (row != null && row.IsBound) row.ParentGrid.Binding.SetValue(row.DataItem, FieldName, value);
            else base.SetStoredValue(value);
        }
    }

    /// <summary>A header cell; shows its column's title until given a value.</summary>
    internal class ColumnManagerCell : Cell
    {
        private bool mHasValue;
        internal ColumnManagerCell(CellRow parentRow, Column parentColumn) : base(parentRow, parentColumn) { }

        internal override object GetStoredValue() => mHasValue ? base.GetStoredValue() : ParentColumn?.Title;
        internal override void SetStoredValue(object value)
        {
            mHasValue = true;
            base.SetStoredValue(value);
        }
    }

    /// <summary>A cell of an insertion row.</summary>
    internal class InsertionCell : Cell
    {
        internal InsertionCell(CellRow parentRow, Column parentColumn) : base(parentRow, parentColumn) { }
    }
}
