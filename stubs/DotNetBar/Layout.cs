// Stand-in for DevComponents DotNetBar Layout: a panel that lays its items out in rows, each a caption and a control.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.Layout
{
    public class LayoutItemCollection : Collection<LayoutItemBase>
    {
        internal Action Changed;
        public void AddRange(LayoutItemBase[] items) { foreach (var i in items) Items.Add(i); Changed?.Invoke(); }
        protected override void InsertItem(int index, LayoutItemBase item) { base.InsertItem(index, item); Changed?.Invoke(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Changed?.Invoke(); }
        protected override void ClearItems() { base.ClearItems(); Changed?.Invoke(); }
    }

    public abstract class LayoutItemBase : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public int Width { get; set; } = 100;
        public int Height { get; set; } = 28;
        public eLayoutSizeType WidthType { get; set; } = eLayoutSizeType.Absolute;
        public Size MinSize { get; set; }
        public Padding Padding { get; set; } = new Padding(4);
        public Padding TextPadding { get; set; }
        public bool Visible { get; set; } = true;
        public bool TextVisible { get; set; } = true;
        public int TextSize { get; set; }
        public Color TextColor { get; set; }
        public object Tag { get; set; }
        internal Rectangle TextBounds;
    }

    public class LayoutControlItem : LayoutItemBase
    {
        public Control Control { get; set; }
    }

    public class LayoutGroup : LayoutItemBase
    {
        public LayoutItemCollection Items { get; } = new LayoutItemCollection();
    }

    /// <summary>Places each item's control after its caption, left to right, wrapping to a new row when the width is used up.</summary>
    public class LayoutControl : Panel
    {
        public LayoutControl() { RootGroup.Items.Changed = () => { PerformLayout(); Invalidate(); }; SetStyle(ControlStyles.ResizeRedraw, true); }
        public LayoutGroup RootGroup { get; } = new LayoutGroup();
        public bool AutoScaleLayout { get; set; }
        public string LicenseKey { get; set; }
        /// <summary>
        /// Only the root group's own items are placed: a nested LayoutGroup takes one slot like any
        /// other item and its children are never positioned, unlike DotNetBar, which lays out the
        /// items of nested groups.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int avail = ClientSize.Width, x = 0, y = 0, rowHeight = 0;
            foreach (var item in RootGroup.Items.Where(i => i.Visible))
            {
                int w = item.WidthType == eLayoutSizeType.Percent ? avail * item.Width / 100 : item.Width;
                w = Math.Max(w, item.MinSize.Width);
                int h = Math.Max(item.Height, item.MinSize.Height);
                if (x > 0 && x + w > avail) { x = 0; y += rowHeight; rowHeight = 0; }
                var r = new Rectangle(x + item.Padding.Left, y + item.Padding.Top, Math.Max(1, w - item.Padding.Horizontal), Math.Max(1, h - item.Padding.Vertical));
                int textWidth = string.IsNullOrEmpty(item.Text) || !item.TextVisible ? 0 : TextRenderer.MeasureText(item.Text, Font).Width + item.TextPadding.Horizontal + 4;
                item.TextBounds = new Rectangle(r.X, r.Y, textWidth, r.Height);
                var c = (item as LayoutControlItem)?.Control;
                if (c != null) c.Bounds = new Rectangle(r.X + textWidth, r.Y, Math.Max(1, r.Width - textWidth), Math.Min(r.Height, Math.Max(c.Height, r.Height)));
                x += w; rowHeight = Math.Max(rowHeight, h);
            }
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (var item in RootGroup.Items.Where(i => i.Visible && i.TextVisible && !string.IsNullOrEmpty(i.Text)))
                TextRenderer.DrawText(e.Graphics, item.Text, Font, item.TextBounds, item.TextColor.IsEmpty ? ForeColor : item.TextColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }
    }
}
