// Stand-in for the Xceed grid control: cell viewers (namespace Xceed.Grid.Viewers), which paint a
// cell's value. Written for this project from its callers.
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Xceed.Editors;

namespace Xceed.Grid.Viewers
{
    public class QueryViewerFittedHeightEventArgs : EventArgs
    {
        internal QueryViewerFittedHeightEventArgs(Cell cell, int fittedHeight)
        {
            Cell = cell;
            FittedHeight = fittedHeight;
        }
        public Cell Cell { get; }
        public int FittedHeight { get; set; }
    }

    public class QueryViewerFittedWidthEventArgs : EventArgs
    {
        internal QueryViewerFittedWidthEventArgs(Cell cell, int fittedWidth)
        {
            Cell = cell;
            FittedWidth = fittedWidth;
        }
        public Cell Cell { get; }
        public int FittedWidth { get; set; }
    }

    public delegate void QueryViewerFittedHeightEventHandler(object sender, QueryViewerFittedHeightEventArgs e);
    public delegate void QueryViewerFittedWidthEventHandler(object sender, QueryViewerFittedWidthEventArgs e);

    /// <summary>Paints a cell: background (PaintCellBackground may take it over), then the value
    /// as text.</summary>
    public class CellViewerManager
    {
        private static readonly TextViewer sText = new TextViewer();
        private static readonly NumericViewer sNumber = new NumericViewer();
        private static readonly DateViewer sDate = new DateViewer();
        private static readonly CheckBoxViewer sCheck = new CheckBoxViewer();

        public CellViewerManager() { }

        /// <summary>Asked for the height a row needs to show the cell.</summary>
        public event QueryViewerFittedHeightEventHandler QueryFittedHeight;
        /// <summary>Asked for the width a column needs to show the cell.</summary>
        public event QueryViewerFittedWidthEventHandler QueryFittedWidth;

        /// <summary>Set handled to True when the whole background is painted here.</summary>
        protected virtual void PaintCellBackground(Cell cell, GridPaintEventArgs e, ref bool handled) { }

        internal void PaintBackground(Cell cell, GridPaintEventArgs e, ref bool handled) => PaintCellBackground(cell, e, ref handled);

        internal string Format { get; set; }
        internal virtual HorizontalAlignment DefaultAlignment => HorizontalAlignment.Left;

        internal virtual string GetText(Cell cell)
        {
            object value = cell.Value;
            if (value == null || value == DBNull.Value) return "";
            string format = Format ?? cell.ParentColumn?.FormatSpecifier;
            if (!string.IsNullOrEmpty(format) && value is IFormattable formattable)
                return formattable.ToString(format, CultureInfo.CurrentCulture);
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        internal virtual void PaintForeground(Cell cell, GridPaintEventArgs e, Color foreColor)
        {
            Rectangle area = Rectangle.Inflate(e.DisplayRectangle, -2, -1);
            GridPainter.DrawText(e.Graphics, GetText(cell), cell.Font, foreColor, area, cell.ResolveAlignment(this),
                VerticalAlignment.Center, cell.ParentColumn);
        }

        internal int GetFittedWidth(Cell cell)
        {
            int width = GridPainter.MeasureText(GetText(cell), cell.Font, 0).Width + 8;
            var e = new QueryViewerFittedWidthEventArgs(cell, width);
            QueryFittedWidth?.Invoke(this, e);
            return e.FittedWidth;
        }

        internal int GetFittedHeight(Cell cell, int width)
        {
            int height = GridPainter.MeasureText(GetText(cell), cell.Font, Math.Max(1, width - 4)).Height + 6;
            var e = new QueryViewerFittedHeightEventArgs(cell, height);
            QueryFittedHeight?.Invoke(this, e);
            return e.FittedHeight;
        }

        internal static CellViewerManager DefaultFor(Type type)
        {
            Type t = Nullable.GetUnderlyingType(type) ?? type;
            if (t == typeof(bool)) return sCheck;
            if (t == typeof(DateTime)) return sDate;
            if (t.IsPrimitive || t == typeof(decimal)) return sNumber;
            return sText;
        }
    }

    public class TextViewer : CellViewerManager
    {
        private readonly WinTextBox mTemplate;

        public TextViewer() { }
        /// <summary>Shows values through a format string.</summary>
        public TextViewer(string mask) { Format = mask; }
        /// <summary>Shows the text box's side buttons at the right of the cell.</summary>
        public TextViewer(WinTextBox templateControl) { mTemplate = templateControl; }

        internal override void PaintForeground(Cell cell, GridPaintEventArgs e, Color foreColor)
        {
            Rectangle area = e.DisplayRectangle;
            if (mTemplate != null)
            {
                for (int i = mTemplate.SideButtons.Count - 1; i >= 0; i--)
                {
                    Control button = mTemplate.SideButtons[i];
                    int width = Math.Min(button.Width, area.Width);
                    var box = new Rectangle(area.Right - width, area.Top, width, area.Height);
                    ControlPaint.DrawButton(e.Graphics, box, ButtonState.Normal);
                    GridPainter.DrawText(e.Graphics, button.Text, cell.Font, SystemColors.ControlText, box,
                        HorizontalAlignment.Center, VerticalAlignment.Center, null);
                    area.Width -= width;
                }
            }
            GridPainter.DrawText(e.Graphics, GetText(cell), cell.Font, foreColor, Rectangle.Inflate(area, -2, -1),
                cell.ResolveAlignment(this), VerticalAlignment.Center, cell.ParentColumn);
        }
    }

    public class NumericViewer : CellViewerManager
    {
        public NumericViewer() { }
        internal override HorizontalAlignment DefaultAlignment => HorizontalAlignment.Right;
    }

    public class DateViewer : CellViewerManager
    {
        public DateViewer() { }
    }

    /// <summary>Shows a Boolean value as a check box.</summary>
    public class CheckBoxViewer : CellViewerManager
    {
        public CheckBoxViewer() { }

        internal override void PaintForeground(Cell cell, GridPaintEventArgs e, Color foreColor)
        {
            object value = cell.Value;
            if (value == null) return;
            bool isChecked = value is bool b ? b : string.Equals(Convert.ToString(value, CultureInfo.InvariantCulture), "True", StringComparison.OrdinalIgnoreCase);
            Rectangle r = e.DisplayRectangle;
            const int size = 13;
            int x;
            switch (cell.ResolveAlignment(this))
            {
                case HorizontalAlignment.Left: x = r.Left + 3; break;
                case HorizontalAlignment.Right: x = r.Right - size - 3; break;
                default: x = r.Left + (r.Width - size) / 2; break;
            }
            var box = new Rectangle(x, r.Top + (r.Height - size) / 2, size, size);
            ControlPaint.DrawCheckBox(e.Graphics, box, (isChecked ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
        }

        internal override HorizontalAlignment DefaultAlignment => HorizontalAlignment.Center;
    }
}
