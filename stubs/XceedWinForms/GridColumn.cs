// Stand-in for the Xceed grid control: a grid column. Written for this project from its callers.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Editors;
using Xceed.Grid.Viewers;

namespace Xceed.Grid
{
    public class Column : GridElement
    {
        private string mTitle;
        private int mWidth = 80;
        private bool mVisible = true;

        public Column() : this("", typeof(object)) { }
        public Column(string fieldName) : this(fieldName, typeof(object)) { }
        public Column(string fieldName, Type dataType)
        {
            FieldName = fieldName;
            DataType = dataType ?? typeof(object);
        }

        public string FieldName { get; set; }
        public Type DataType { get; set; }

        /// <summary>The header text; the field name until set.</summary>
        public string Title
        {
            get { return mTitle ?? FieldName; }
            set { mTitle = value; Changed(); }
        }

        public int Width
        {
            get { return mWidth; }
            set { mWidth = Math.Max(0, value); Changed(); }
        }

        public bool Visible
        {
            get { return mVisible; }
            set { mVisible = value; Changed(); }
        }

        public bool ReadOnly { get; set; }
        /// <summary>Fixed columns stay in place when the grid scrolls sideways.</summary>
        public bool Fixed { get; set; }
        public bool WordWrap { get; set; }
        public bool ClipPartialLine { get; set; } = true;
        private StringTrimming? mTrimming;
        /// <summary>Own setting, else the grid control's.</summary>
        public StringTrimming Trimming
        {
            get { return mTrimming ?? GridControl?.Trimming ?? StringTrimming.EllipsisCharacter; }
            set { mTrimming = value; }
        }
        public string FormatSpecifier { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
        public bool CanBeSorted { get; set; } = true;
        public bool CanBeGrouped { get; set; } = true;
        /// <summary>Compares two cell values when the grid sorts on this column.</summary>
        public IComparer DataComparer { get; set; }
        public CellEditorManager CellEditorManager { get; set; }
        public CellViewerManager CellViewerManager { get; set; }

        /// <summary>A control used as the column's editor; its value property is found by
        /// CellEditorManager.</summary>
        public Control CellEditor
        {
            get { return CellEditorManager?.TemplateControl; }
            set { CellEditorManager = value == null ? null : new CellEditorManager(value, true, true); }
        }

        /// <summary>Position in the grid's column list, -1 before the column is added.</summary>
        public int Index => ParentGrid == null ? -1 : ParentGrid.Columns.IndexOf(this);

        internal DetailGrid ParentGrid { get; set; }
        internal override GridControl GridControl => ParentGrid?.GridControl;
        internal override Color InheritedBackColor => ParentGrid?.BackColor ?? Color.White;
        internal override Color InheritedForeColor => ParentGrid?.ForeColor ?? Color.Black;
        internal override Font InheritedFont => ParentGrid?.Font ?? base.InheritedFont;

        /// <summary>Widest text among the header and data cells of the grid that holds this
        /// column, plus padding.</summary>
        public int GetFittedWidth()
        {
            int width = 20;
            if (ParentGrid == null) return width;
            int index = Index;
            foreach (CellRow row in ParentGrid.AllCellRows())
            {
                if (index >= row.Cells.Count) continue;
                Cell cell = row.Cells[index];
                width = Math.Max(width, cell.GetFittedWidth());
            }
            return width;
        }
    }
}
