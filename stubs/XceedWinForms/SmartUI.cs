// Stand-in for the Xceed SmartUI task panes (namespace Xceed.SmartUI and its Controls namespaces):
// a pane of collapsible groups holding clickable tasks, sub-groups and check boxes. Written for
// this project from its callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.SmartUI
{
    /// <summary>Holds the key the program sets at start. No licence check is made.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public class SmartItemClickEventArgs : EventArgs
    {
        internal SmartItemClickEventArgs(SmartItem item) { Item = item; }
        public SmartItem Item { get; }
    }

    public delegate void SmartItemClickEventHandler(object sender, SmartItemClickEventArgs e);

    public class SmartItemCollection : IEnumerable<SmartItem>
    {
        private readonly List<SmartItem> mItems = new List<SmartItem>();
        private readonly SmartItem mOwnerItem;
        private readonly SmartControl mOwnerControl;

        internal SmartItemCollection(SmartItem ownerItem, SmartControl ownerControl)
        {
            mOwnerItem = ownerItem;
            mOwnerControl = ownerControl;
        }

        public int Count => mItems.Count;
        public SmartItem this[int index] => mItems[index];
        internal int IndexOf(SmartItem item) => mItems.IndexOf(item);

        public int Add(SmartItem item)
        {
            Insert(mItems.Count, item);
            return mItems.Count - 1;
        }

        public void AddRange(SmartItem[] items)
        {
            foreach (SmartItem item in items) Add(item);
        }

        internal void Insert(int index, SmartItem item)
        {
            item.ParentItems?.Remove(item);
            item.ParentItems = this;
            mItems.Insert(Math.Max(0, Math.Min(index, mItems.Count)), item);
            Changed();
        }

        public void Remove(SmartItem item)
        {
            if (!mItems.Remove(item)) return;
            item.ParentItems = null;
            Changed();
        }

        internal SmartItem OwnerItem => mOwnerItem;
        internal SmartControl Control => mOwnerControl ?? mOwnerItem?.Control;
        internal void Changed() => Control?.ItemsChanged();

        public IEnumerator<SmartItem> GetEnumerator() => new List<SmartItem>(mItems).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>An entry of a task pane: a group, a task or a check box.</summary>
    public abstract class SmartItem
    {
        private string mText;
        private bool mVisible = true;
        private bool mEnabled = true;
        private bool mExpanded = true;
        private Image mImage;

        protected SmartItem(string text)
        {
            mText = text;
            Items = new SmartItemCollection(this, null);
        }

        public string Name { get; set; }
        public object Tag { get; set; }
        public string AccessibleName { get; set; }
        public bool UseMnemonic { get; set; } = true;
        /// <summary>The font used while the mouse is over the item.</summary>
        public Font OverFont { get; set; }
        public SmartItemCollection Items { get; }
        internal SmartItemCollection ParentItems { get; set; }
        internal SmartControl Control => ParentItems?.Control;

        public string Text
        {
            get { return mText; }
            set { mText = value; ParentItems?.Changed(); }
        }

        public bool Visible
        {
            get { return mVisible; }
            set { mVisible = value; ParentItems?.Changed(); }
        }

        public bool Enabled
        {
            get { return mEnabled; }
            set { mEnabled = value; ParentItems?.Changed(); }
        }

        public bool Expanded
        {
            get { return mExpanded; }
            set { mExpanded = value; ParentItems?.Changed(); }
        }

        public Image Image
        {
            get { return mImage; }
            set { mImage = value; ParentItems?.Changed(); }
        }

        /// <summary>Position among the items of its parent; setting it moves the item.</summary>
        public int Index
        {
            get { return ParentItems?.IndexOf(this) ?? -1; }
            set
            {
                SmartItemCollection parent = ParentItems;
                if (parent == null) return;
                parent.Remove(this);
                parent.Insert(value, this);
            }
        }

        public bool Selected => Control != null && Control.SelectedItem == this;

        /// <summary>Makes this the pane's selected item.</summary>
        public void Select() => Control?.SelectItem(this);

        public event SmartItemClickEventHandler Click;
        public event EventHandler SelectedChanged;

        internal void RaiseSelectedChanged() => SelectedChanged?.Invoke(this, EventArgs.Empty);

        internal void PerformClick()
        {
            OnClickCore();
            Click?.Invoke(this, new SmartItemClickEventArgs(this));
        }

        internal virtual void OnClickCore() { }
        internal virtual ItemKind Kind => ItemKind.Task;
        internal bool SpecialLook { get; set; }
        internal bool IsEnabledInTree
        {
            get
            {
                for (SmartItem item = this; item != null; item = item.ParentItems?.OwnerItem)
                    if (!item.Enabled) return false;
                return true;
            }
        }
    }

    internal enum ItemKind { Group, SubGroup, Task, CheckBox }

    /// <summary>Base of the task pane controls: draws the items and handles clicks.</summary>
    public abstract class SmartControl : Control, ISupportInitialize
    {
        private readonly List<KeyValuePair<SmartItem, Rectangle>> mLayout = new List<KeyValuePair<SmartItem, Rectangle>>();
        private SmartItem mHover;

        protected SmartControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            Items = new SmartItemCollection(null, this);
            BackColor = Color.FromArgb(214, 223, 247);
        }

        public SmartItemCollection Items { get; }
        internal SmartItem SelectedItem { get; private set; }
        private int mScroll;

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() => ItemsChanged();

        internal void ItemsChanged() => Invalidate();

        internal void SelectItem(SmartItem item)
        {
            if (SelectedItem == item) return;
            SmartItem old = SelectedItem;
            SelectedItem = item;
            Invalidate();
            old?.RaiseSelectedChanged();
            item?.RaiseSelectedChanged();
        }

        private void DoLayout(Graphics g)
        {
            mLayout.Clear();
            int y = 8 - mScroll;
            foreach (SmartItem item in Items) LayoutItem(item, 8, ref y);
        }

        private void LayoutItem(SmartItem item, int indent, ref int y)
        {
            if (!item.Visible) return;
            int width = ClientSize.Width - indent - 8;
            int height = item.Kind == ItemKind.Group ? 25 : Font.Height + 6;
            mLayout.Add(new KeyValuePair<SmartItem, Rectangle>(item, new Rectangle(indent, y, Math.Max(0, width), height)));
            y += height;
            if (item.Kind == ItemKind.Group && !item.Expanded)
            {
                y += 8;
                return;
            }
            int inner = item.Kind == ItemKind.Group ? indent + 10 : indent + 12;
            foreach (SmartItem child in item.Items) LayoutItem(child, inner, ref y);
            if (item.Kind == ItemKind.Group) y += 12;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            DoLayout(g);
            foreach (var pair in mLayout)
            {
                SmartItem item = pair.Key;
                Rectangle r = pair.Value;
                bool enabled = item.IsEnabledInTree;
                Font font = item == mHover && item.OverFont != null ? item.OverFont : Font;
                Color text = enabled ? Color.FromArgb(33, 93, 198) : SystemColors.GrayText;
                switch (item.Kind)
                {
                    case ItemKind.Group:
                        Color back = item.SpecialLook ? Color.FromArgb(33, 93, 198) : Color.White;
                        using (var brush = new SolidBrush(back)) g.FillRectangle(brush, r);
                        using (var bold = new Font(Font, FontStyle.Bold))
                            TextRenderer.DrawText(g, item.Text, bold, new Rectangle(r.X + 8, r.Y, r.Width - 28, r.Height),
                                item.SpecialLook ? Color.White : text, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                        TextRenderer.DrawText(g, item.Expanded ? "\u02C4" : "\u02C5", Font, new Rectangle(r.Right - 20, r.Y, 20, r.Height),
                            item.SpecialLook ? Color.White : text, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter);
                        break;
                    case ItemKind.SubGroup:
                        using (var bold = new Font(Font, FontStyle.Bold))
                            TextRenderer.DrawText(g, item.Text, bold, r, enabled ? SystemColors.ControlText : SystemColors.GrayText,
                                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                        break;
                    case ItemKind.CheckBox:
                        bool isChecked = (item as Controls.OptionList.CheckBoxNode)?.Checked == true;
                        ControlPaint.DrawCheckBox(g, new Rectangle(r.X, r.Y + (r.Height - 13) / 2, 13, 13),
                            (isChecked ? ButtonState.Checked : ButtonState.Normal) | (enabled ? ButtonState.Flat : ButtonState.Inactive));
                        TextRenderer.DrawText(g, item.Text, font, new Rectangle(r.X + 18, r.Y, r.Width - 18, r.Height), text,
                            TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                        break;
                    default:
                        int x = r.X;
                        if (item.Image != null)
                        {
                            g.DrawImage(item.Image, new Rectangle(x, r.Y + (r.Height - 16) / 2, 16, 16));
                            x += 20;
                        }
                        if (item.Selected) g.FillRectangle(SystemBrushes.ControlLight, new Rectangle(x - 2, r.Y, r.Right - x + 2, r.Height));
                        using (Font shown = item == mHover && enabled && item.OverFont == null ? new Font(font, FontStyle.Underline) : null)
                            TextRenderer.DrawText(g, item.Text, shown ?? font, new Rectangle(x, r.Y, r.Right - x, r.Height), text,
                                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | (item.UseMnemonic ? 0 : TextFormatFlags.NoPrefix));
                        break;
                }
            }
        }

        private SmartItem ItemAt(Point p)
        {
            foreach (var pair in mLayout) if (pair.Value.Contains(p)) return pair.Key;
            return null;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SmartItem item = ItemAt(e.Location);
            if (item != mHover)
            {
                mHover = item;
                Invalidate();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            mHover = null;
            Invalidate();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            SmartItem item = ItemAt(e.Location);
            if (item == null || e.Button != MouseButtons.Left || !item.IsEnabledInTree) return;
            if (item.Kind == ItemKind.Group)
            {
                item.Expanded = !item.Expanded;
                return;
            }
            if (item.Kind == ItemKind.Task) SelectItem(item);
            item.PerformClick();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int total = 0;
            foreach (var pair in mLayout) total = Math.Max(total, pair.Value.Bottom + mScroll);
            mScroll = Math.Max(0, Math.Min(Math.Max(0, total + 8 - ClientSize.Height), mScroll - Math.Sign(e.Delta) * 40));
            Invalidate();
        }
    }
}

namespace Xceed.SmartUI.Controls.ExplorerTaskPane
{
    /// <summary>The task pane: a column of collapsible groups.</summary>
    public class SmartExplorerTaskPane : SmartControl
    {
        public SmartExplorerTaskPane(IContainer container) { container?.Add(this); }
    }

    /// <summary>A collapsible group with a header band; SpecialGroup gives it the strong look.</summary>
    public class Group : SmartItem
    {
        public Group(string text) : base(text) { }

        public bool SpecialGroup
        {
            get { return SpecialLook; }
            set { SpecialLook = value; ParentItems?.Changed(); }
        }

        internal override ItemKind Kind => ItemKind.Group;
    }

    public class Task : SmartItem
    {
        public Task() : this("") { }
        public Task(string text) : base(text) { }
    }
}

namespace Xceed.SmartUI.Controls.OfficeTaskPane
{
    /// <summary>A titled group of tasks inside a pane group.</summary>
    public class Group : SmartItem
    {
        public Group(string text) : base(text) { }
        internal override ItemKind Kind => ItemKind.SubGroup;
    }

    public class Task : SmartItem
    {
        public Task(string text) : base(text) { }
    }
}

namespace Xceed.SmartUI.Controls.OptionList
{
    /// <summary>A check box item; a click toggles Checked.</summary>
    public class CheckBoxNode : SmartItem
    {
        private bool mChecked;

        public CheckBoxNode(string text) : base(text) { }

        public bool Checked
        {
            get { return mChecked; }
            set
            {
                if (mChecked == value) return;
                mChecked = value;
                ParentItems?.Changed();
                CheckedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler CheckedChanged;

        internal override void OnClickCore() => Checked = !Checked;
        internal override ItemKind Kind => ItemKind.CheckBox;
    }
}
