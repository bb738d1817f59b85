// Stand-in for the Xceed grid control (namespace Xceed.Grid): enums, event arguments, styles and the
// base element. Written for this project from its callers; only the members the parts use.
using System;
using System.ComponentModel;
using System.Drawing;

namespace Xceed.Grid
{
    /// <summary>Holds the key the program sets at start. No licence check is made.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public enum HorizontalAlignment { Default, Left, Center, Right }
    public enum VerticalAlignment { Default, Top, Center, Near = Top }
    /// <summary>How a row fits its height to its text; None and RowHeight keep the set height.</summary>
    public enum AutoHeightMode { None, RowHeight, WrapText, UseColumnWidth, InRowsWithText, Header }
    public enum GridScrollBars { None, Vertical, Auto }
    public enum UIVirtualizationMode { None }
    public enum ImageStyle { Actual }
    public enum VisualGridElementState { Idle }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class ApplyToDesignerAttribute : Attribute
    {
        public ApplyToDesignerAttribute(bool apply) { }
    }

    public class GridPaintEventArgs : EventArgs
    {
        internal GridPaintEventArgs(Graphics graphics, Rectangle displayRectangle)
        {
            Graphics = graphics;
            DisplayRectangle = displayRectangle;
        }
        public Graphics Graphics { get; }
        /// <summary>The element's own area; the graphics origin is its top left corner.</summary>
        public Rectangle DisplayRectangle { get; }
    }

    public class ValueChangingEventArgs : EventArgs
    {
        internal ValueChangingEventArgs(object newValue) { NewValue = newValue; }
        public object NewValue { get; set; }
        public bool Cancel { get; set; }
    }

    public class EnteringEditEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public class LeavingEditEventArgs : EventArgs
    {
        internal LeavingEditEventArgs(object newValue) { NewValue = newValue; }
        public object NewValue { get; set; }
        public bool Cancel { get; set; }
    }

    public class InitializingDetailGridEventArgs : EventArgs
    {
        internal InitializingDetailGridEventArgs(DetailGrid grid) { Grid = grid; }
        public DetailGrid Grid { get; }
    }

    public delegate void ValueChangingEventHandler(object sender, ValueChangingEventArgs e);
    public delegate void EnteringEditEventHandler(object sender, EnteringEditEventArgs e);
    public delegate void LeavingEditEventHandler(object sender, LeavingEditEventArgs e);

    /// <summary>Colours and font of one kind of element.</summary>
    public class VisualStyle
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Font Font { get; set; }

        internal void ApplyTo(GridElement element)
        {
            if (!BackColor.IsEmpty) element.BackColor = BackColor;
            if (!ForeColor.IsEmpty) element.ForeColor = ForeColor;
            if (Font != null) element.Font = Font;
        }
    }

    /// <summary>Styles that ApplyStyleSheet copies onto the rows of a grid.</summary>
    public class StyleSheet
    {
        /// <summary>Text rows in the grid control's fixed header.</summary>
        public VisualStyle FixedHeader { get; } = new VisualStyle();
        /// <summary>Text rows in a grid's (or detail grid's) header rows.</summary>
        public VisualStyle GridHeader { get; } = new VisualStyle();
        public VisualStyle ColumnManagerRow { get; } = new VisualStyle();
        public VisualStyle InsertionRow { get; } = new VisualStyle();
    }

    /// <summary>Base of rows, columns, selectors and grids: Tag, colours and font. Unset colours and
    /// fonts come from the element this one sits in.</summary>
    public abstract class GridElement
    {
        private Color mBackColor = Color.Empty;
        private Color mForeColor = Color.Empty;
        private Font mFont;

        public object Tag { get; set; }

        public Color BackColor
        {
            get { return mBackColor.IsEmpty ? InheritedBackColor : mBackColor; }
            set { mBackColor = value; Changed(); }
        }

        public Color ForeColor
        {
            get { return mForeColor.IsEmpty ? InheritedForeColor : mForeColor; }
            set { mForeColor = value; Changed(); }
        }

        public Font Font
        {
            get { return mFont ?? InheritedFont; }
            set { mFont = value; Changed(); }
        }

        internal Color OwnBackColor => mBackColor;
        internal Color OwnForeColor => mForeColor;
        internal Font OwnFont => mFont;

        internal virtual Color InheritedBackColor => Color.White;
        internal virtual Color InheritedForeColor => Color.Black;
        internal virtual Font InheritedFont => GridControl?.Font ?? System.Windows.Forms.Control.DefaultFont;

        internal abstract GridControl GridControl { get; }

        /// <summary>Tells the grid control to lay out and repaint.</summary>
        internal void Changed() => GridControl?.LayoutChanged();
    }
}
