// Stand-in for the Xceed grid control: text and image drawing helpers. Written for this project.
using System;
using System.Drawing;

namespace Xceed.Grid
{
    /// <summary>
    /// Static drawing helpers. MeasureText measures on one shared 1x1 bitmap and gives at least one
    /// font line of height. DrawText wraps when there is no column, the column allows it, or the
    /// text holds a newline. DrawImage draws the image at its own size.
    /// </summary>
    internal static class GridPainter
    {
        private static readonly Bitmap sMeasureBitmap = new Bitmap(1, 1);
        private static readonly Graphics sMeasure = Graphics.FromImage(sMeasureBitmap);

        /// <summary>Size of the text; with width above 0 the text wraps at that width.</summary>
        internal static Size MeasureText(string text, Font font, int width)
        {
            if (string.IsNullOrEmpty(text)) return new Size(0, font.Height);
            SizeF size = width > 0 ? sMeasure.MeasureString(text, font, width) : sMeasure.MeasureString(text, font);
            return new Size((int)Math.Ceiling(size.Width), Math.Max(font.Height, (int)Math.Ceiling(size.Height)));
        }

        internal static void DrawText(Graphics g, string text, Font font, Color color, Rectangle area,
            HorizontalAlignment horizontal, VerticalAlignment vertical, Column column)
        {
            if (string.IsNullOrEmpty(text) || area.Width <= 0 || area.Height <= 0) return;
            bool wrap = column == null || column.WordWrap || text.IndexOf('\n') >= 0;
            using (var format = new StringFormat())
            using (var brush = new SolidBrush(color))
            {
                format.Alignment = horizontal == HorizontalAlignment.Center ? StringAlignment.Center
                    : horizontal == HorizontalAlignment.Right ? StringAlignment.Far : StringAlignment.Near;
                format.LineAlignment = vertical == VerticalAlignment.Top ? StringAlignment.Near : StringAlignment.Center;
                format.Trimming = column?.Trimming ?? StringTrimming.EllipsisCharacter;
                if (!wrap) format.FormatFlags |= StringFormatFlags.NoWrap;
                if (column == null || column.ClipPartialLine) format.FormatFlags |= StringFormatFlags.LineLimit;
                g.DrawString(text, font, brush, area, format);
            }
        }

        internal static void DrawImage(Graphics g, Image image, Rectangle area, ContentAlignment alignment)
        {
            if (image == null) return;
            int x = area.Left, y = area.Top;
            int a = (int)alignment;
            if ((a & 0x222) != 0) x = area.Left + (area.Width - image.Width) / 2;          // center column
            else if ((a & 0x444) != 0) x = area.Right - image.Width;                       // right column
            if ((a & 0x070) != 0) y = area.Top + (area.Height - image.Height) / 2;         // middle row
            else if ((a & 0x700) != 0) y = area.Bottom - image.Height;                     // bottom row
            g.DrawImage(image, new Rectangle(x, y, image.Width, image.Height));
        }
    }
}
