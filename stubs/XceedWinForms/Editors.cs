// Stand-in for the Xceed editor controls (namespace Xceed.Editors): a text box with buttons at
// its side. Written for this project from its callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Editors
{
    public enum EnhancedBorderStyle { None, ThemeControlLoose }

    /// <summary>A button for a WinTextBox's side.</summary>
    public class WinButton : Button
    {
        public WinButton(string text)
        {
            Text = text;
            Width = 20;
            TabStop = false;
        }
    }

    /// <summary>The text area of a WinTextBox.</summary>
    public class TextBoxArea : TextBox
    {
        internal TextBoxArea() { }
    }

    /// <summary>The buttons at a WinTextBox's right; each one's Parent is the WinTextBox.</summary>
    public class SideButtonList : IEnumerable<Control>
    {
        private readonly List<Control> mItems = new List<Control>();
        private readonly WinTextBox mOwner;

        internal SideButtonList(WinTextBox owner) { mOwner = owner; }

        public int Count => mItems.Count;
        public Control this[int index] => mItems[index];

        public int Add(Control button)
        {
            mItems.Add(button);
            mOwner.Controls.Add(button);
            mOwner.PerformLayout();
            return mItems.Count - 1;
        }

        public IEnumerator<Control> GetEnumerator() => mItems.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A text box with optional side buttons; Text is the text area's text.</summary>
    public class WinTextBox : Control
    {
        private readonly EnhancedBorderStyle mBorderStyle;

        public WinTextBox(EnhancedBorderStyle borderStyle)
        {
            mBorderStyle = borderStyle;
            TextBoxArea = new TextBoxArea { BorderStyle = BorderStyle.None };
            TextBoxArea.TextChanged += (s, e) => OnTextChanged(e);
            SideButtons = new SideButtonList(this);
            Controls.Add(TextBoxArea);
            BackColor = SystemColors.Window;
            Size = new Size(100, 20);
        }

        public TextBoxArea TextBoxArea { get; }
        public SideButtonList SideButtons { get; }

        public override string Text
        {
            get { return TextBoxArea?.Text ?? ""; }
            set { if (TextBoxArea != null) TextBoxArea.Text = value; }
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            TextBoxArea.BackColor = BackColor;
        }

        protected override void OnForeColorChanged(EventArgs e)
        {
            base.OnForeColorChanged(e);
            TextBoxArea.ForeColor = ForeColor;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int border = mBorderStyle == EnhancedBorderStyle.None ? 0 : 2;
            int right = ClientSize.Width - border;
            for (int i = SideButtons.Count - 1; i >= 0; i--)
            {
                Control button = SideButtons[i];
                right -= button.Width;
                button.Bounds = new Rectangle(right, border, button.Width, Math.Max(0, ClientSize.Height - 2 * border));
            }
            int height = TextBoxArea.Multiline ? ClientSize.Height - 2 * border : TextBoxArea.PreferredHeight;
            int top = Math.Max(border, (ClientSize.Height - height) / 2);
            TextBoxArea.Bounds = new Rectangle(border + 1, top, Math.Max(0, right - border - 1), Math.Min(height, ClientSize.Height));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (mBorderStyle != EnhancedBorderStyle.None)
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            TextBoxArea.Focus();
        }
    }
}
