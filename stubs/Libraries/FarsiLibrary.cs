// Stand-in for FarsiLibrary.Win (the FATabStrip tab control): a small working tab strip whose items are looked up by Name.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace FarsiLibrary.Win
{
    /// <summary>One page of a FATabStrip: a panel with a title shown in the strip's header.</summary>
    public class FATabStripItem : Panel
    {
        private string title = string.Empty;

        public FATabStripItem()
        {
            Dock = DockStyle.Fill;
        }

        public string Title
        {
            get { return title; }
            set
            {
                title = value ?? string.Empty;
                if (Parent != null) Parent.Invalidate();
            }
        }

        public bool Selected { get; internal set; }
    }

    public class TabStripItemClosingEventArgs : EventArgs
    {
        public TabStripItemClosingEventArgs(FATabStripItem item) { Item = item; }
        public FATabStripItem Item { get; private set; }
        public bool Cancel { get; set; }
    }

    public class TabStripItemChangedEventArgs : EventArgs
    {
        public TabStripItemChangedEventArgs(FATabStripItem item) { Item = item; }
        public FATabStripItem Item { get; private set; }
    }

    public delegate void TabStripItemClosingHandler(TabStripItemClosingEventArgs e);
    public delegate void TabStripItemChangedHandler(TabStripItemChangedEventArgs e);

    /// <summary>
    /// The items of a strip, in order. The string key is the item's Name at the time of the
    /// lookup, so a Name set after Add still finds it.
    /// </summary>
    public class FATabStripItemCollection : IEnumerable<FATabStripItem>
    {
        private readonly List<FATabStripItem> items = new List<FATabStripItem>();
        private readonly FATabStrip owner;

        internal FATabStripItemCollection(FATabStrip owner) { this.owner = owner; }

        public int Count { get { return items.Count; } }

        public FATabStripItem this[int index] { get { return items[index]; } }

        /// <summary>The first item with this Name, or null.</summary>
        public FATabStripItem this[string key]
        {
            get
            {
                int i = IndexOfKey(key);
                return i < 0 ? null : items[i];
            }
        }

        public int IndexOf(FATabStripItem item) { return items.IndexOf(item); }

        public int IndexOfKey(string key)
        {
            for (int i = 0; i < items.Count; i++)
                if (items[i].Name == key) return i;
            return -1;
        }

        public bool ContainsKey(string key) { return IndexOfKey(key) >= 0; }

        public bool Contains(FATabStripItem item) { return items.Contains(item); }

        public int Add(FATabStripItem item)
        {
            if (item == null) throw new ArgumentNullException("item");
            if (!items.Contains(item))
            {
                items.Add(item);
                owner.ItemAdded(item);
            }
            return items.IndexOf(item);
        }

        public void Remove(FATabStripItem item)
        {
            int i = items.IndexOf(item);
            if (i < 0) return;
            items.RemoveAt(i);
            owner.ItemRemoved(item, i);
        }

        public void RemoveByKey(string key)
        {
            int i = IndexOfKey(key);
            if (i >= 0) Remove(items[i]);
        }

        /// <summary>Walks a copy, so an item may be removed while the items are enumerated.</summary>
        public IEnumerator<FATabStripItem> GetEnumerator()
        {
            return ((IEnumerable<FATabStripItem>)items.ToArray()).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>
    /// A tab strip: a header row with one tab per item and a close mark at its right end; the
    /// selected item fills the rest and the others are hidden.
    /// </summary>
    public class FATabStrip : Control
    {
        private const int HeaderHeight = 24;
        private const int CloseWidth = 20;
        private readonly FATabStripItemCollection items;
        private FATabStripItem selectedItem;

        public event TabStripItemClosingHandler TabStripItemClosing;
        public event TabStripItemChangedHandler TabStripItemSelectionChanged;

        public FATabStrip()
        {
            items = new FATabStripItemCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }

        public FATabStripItemCollection Items { get { return items; } }

        public FATabStripItem SelectedItem
        {
            get { return selectedItem; }
            set
            {
                if (value == selectedItem || (value != null && !items.Contains(value))) return;
                if (selectedItem != null)
                {
                    selectedItem.Selected = false;
                    selectedItem.Visible = false;
                }
                selectedItem = value;
                if (selectedItem != null)
                {
                    selectedItem.Selected = true;
                    selectedItem.Visible = true;
                    selectedItem.BringToFront();
                }
                Invalidate();
                if (TabStripItemSelectionChanged != null) TabStripItemSelectionChanged(new TabStripItemChangedEventArgs(selectedItem));
            }
        }

        public void AddTab(FATabStripItem item) { items.Add(item); }

        public void RemoveTab(FATabStripItem item) { items.Remove(item); }

        public override Rectangle DisplayRectangle
        {
            get { return new Rectangle(0, HeaderHeight, Width, Math.Max(0, Height - HeaderHeight)); }
        }

        internal void ItemAdded(FATabStripItem item)
        {
            item.Visible = false;
            item.Selected = false;
            // An item whose window already exists moves into this strip's window only when that one exists too.
            if (item.IsHandleCreated && !IsHandleCreated)
                CreateHandle();
            Controls.Add(item);
            if (selectedItem == null) SelectedItem = item;
            Invalidate();
        }

        internal void ItemRemoved(FATabStripItem item, int index)
        {
            // The item may already sit in another strip; only a child of this one is taken out.
            if (item.Parent == this) Controls.Remove(item);
            item.Selected = false;
            if (item == selectedItem)
            {
                selectedItem = null;
                SelectedItem = items.Count == 0 ? null : items[Math.Min(index, items.Count - 1)];
            }
            Invalidate();
        }

        private Rectangle TabBounds(Graphics g, int index)
        {
            int x = 0;
            for (int i = 0; ; i++)
            {
                int w = TextRenderer.MeasureText(g, items[i].Title, Font).Width + 16;
                if (i == index) return new Rectangle(x, 0, w, HeaderHeight);
                x += w;
            }
        }

        private Rectangle CloseBounds { get { return new Rectangle(Width - CloseWidth, 0, CloseWidth, HeaderHeight); } }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.FillRectangle(SystemBrushes.Control, 0, 0, Width, HeaderHeight);
            for (int i = 0; i < items.Count; i++)
            {
                Rectangle r = TabBounds(g, i);
                g.FillRectangle(items[i] == selectedItem ? SystemBrushes.Window : SystemBrushes.Control, r);
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                TextRenderer.DrawText(g, items[i].Title, Font, r, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
            if (selectedItem != null)
                TextRenderer.DrawText(g, "x", Font, CloseBounds, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Y >= HeaderHeight) return;
            if (selectedItem != null && CloseBounds.Contains(e.Location))
            {
                FATabStripItem item = selectedItem;
                TabStripItemClosingEventArgs args = new TabStripItemClosingEventArgs(item);
                if (TabStripItemClosing != null) TabStripItemClosing(args);
                if (!args.Cancel) items.Remove(item);
                return;
            }
            using (Graphics g = CreateGraphics())
                for (int i = 0; i < items.Count; i++)
                    if (TabBounds(g, i).Contains(e.Location))
                    {
                        SelectedItem = items[i];
                        return;
                    }
        }
    }
}
