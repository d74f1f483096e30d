// Stand-in for Crownwood.Magic.Controls.TabControl, TabPage and TabPageCollection: a tab strip painted above (or below) panel pages, wrapping tabs into rows when they do not fit.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Crownwood.Magic.Common
{
    // The program only imports this namespace; a type keeps it in the assembly.
    internal static class NamespaceAnchor { }
}

namespace Crownwood.Magic.Controls
{
    public class TabPage : Panel
    {
        string title = "";
        int imageIndex = -1;
        ImageList imageList;
        internal TabControl Owner;

        public TabPage() { Visible = false; }

        /// <summary>The caption on the page's tab.</summary>
        public string Title
        {
            get { return title; }
            set { title = value ?? ""; Owner?.RelayoutTabs(); }
        }

        public int ImageIndex { get { return imageIndex; } set { imageIndex = value; Owner?.RelayoutTabs(); } }
        public ImageList ImageList { get { return imageList; } set { imageList = value; Owner?.RelayoutTabs(); } }

        /// <summary>Whether this is its tab control's selected page; setting true selects it.</summary>
        public bool Selected
        {
            get { return Owner != null && Owner.SelectedTab == this; }
            set { if (value && Owner != null) Owner.SelectedTab = this; }
        }

        internal Image TabImage
        {
            get { return imageList != null && imageIndex >= 0 && imageIndex < imageList.Images.Count ? imageList.Images[imageIndex] : null; }
        }
    }

    public class TabPageCollection : CollectionBase
    {
        readonly TabControl owner;
        internal TabPageCollection(TabControl owner) { this.owner = owner; }

        public TabPage this[int index] { get { return (TabPage)List[index]; } }
        public TabPage Add(TabPage page) { List.Add(page); return page; }
        public void AddRange(TabPage[] pages) { foreach (TabPage p in pages) List.Add(p); }
        public void Remove(TabPage page) { List.Remove(page); }
        public bool Contains(TabPage page) { return List.Contains(page); }
        public int IndexOf(TabPage page) { return List.IndexOf(page); }

        protected override void OnValidate(object value)
        {
            if (!(value is TabPage)) throw new ArgumentException("Only a TabPage can be added.");
        }
        protected override void OnInsertComplete(int index, object value) { owner.PageAdded((TabPage)value); }
        protected override void OnRemoveComplete(int index, object value) { owner.PageRemoved((TabPage)value, index); }
        protected override void OnClear() { owner.PagesClearing(); }
        protected override void OnClearComplete() { owner.RelayoutTabs(); }
    }

    public class TabControl : Control
    {
        public enum HideTabsModes { ShowAlways, HideAlways }

        const int TabPadding = 12, RowHeightPadding = 8;
        readonly TabPageCollection pages;
        readonly List<Rectangle> tabRects = new List<Rectangle>();
        TabPage selected, pendingTab;
        int pendingIndex = -1;
        int stripHeight;
        bool positionTop = true, boldSelectedPage;
        HideTabsModes hideTabsMode = HideTabsModes.ShowAlways;

        public event EventHandler SelectionChanging;
        public event EventHandler SelectionChanged;

        public TabControl()
        {
            pages = new TabPageCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }

        public TabPageCollection TabPages { get { return pages; } }

        // SelectedTab and SelectedIndex may be set before the pages are added (designer order);
        // the page they name is selected when it arrives.

        public bool PositionTop { get { return positionTop; } set { positionTop = value; RelayoutTabs(); } }
        public bool BoldSelectedPage { get { return boldSelectedPage; } set { boldSelectedPage = value; RelayoutTabs(); } }
        public HideTabsModes HideTabsMode { get { return hideTabsMode; } set { hideTabsMode = value; RelayoutTabs(); } }
        /// <summary>Tabs always wrap into further rows when they do not fit, so these two only keep their value.</summary>
        public bool Multiline { get; set; }
        public bool ShowArrows { get; set; }
        /// <summary>
        /// Only keeps its value here. In the Magic library's TabControl, this setting remembers
        /// which control had focus on a page and gives focus back to it when that page is selected
        /// again.
        /// </summary>
        public bool RecordFocus { get; set; }

        public TabPage SelectedTab
        {
            get { return selected; }
            set
            {
                if (value != null && !pages.Contains(value)) { pendingTab = value; return; }
                Select(value);
            }
        }

        public int SelectedIndex
        {
            get { return selected == null ? -1 : pages.IndexOf(selected); }
            set
            {
                if (value >= 0 && value < pages.Count) Select(pages[value]);
                else if (value >= pages.Count) pendingIndex = value;
            }
        }

        void Select(TabPage page)
        {
            if (page == selected) return;
            SelectionChanging?.Invoke(this, EventArgs.Empty);
            TabPage old = selected;
            selected = page;
            if (page != null) { page.Visible = true; page.BringToFront(); }
            if (old != null && pages.Contains(old)) old.Visible = false;
            RelayoutTabs();
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void PageAdded(TabPage page)
        {
            page.Owner = this;
            page.Visible = false;
            Controls.Add(page);
            int index = pages.IndexOf(page);
            if (page == pendingTab || index == pendingIndex)
            {
                pendingTab = null; pendingIndex = -1;
                Select(page);
            }
            else if (selected == null)
                Select(page);
            else
                RelayoutTabs();
        }

        internal void PageRemoved(TabPage page, int index)
        {
            page.Owner = null;
            Controls.Remove(page);
            page.Visible = false;
            if (page == selected)
            {
                selected = null;
                if (pages.Count > 0) Select(pages[Math.Min(index, pages.Count - 1)]);
                else SelectionChanged?.Invoke(this, EventArgs.Empty);
            }
            RelayoutTabs();
        }

        internal void PagesClearing()
        {
            foreach (TabPage page in pages) { page.Owner = null; page.Visible = false; Controls.Remove(page); }
            selected = null;
        }

        internal void RelayoutTabs() { PerformLayout(); Invalidate(); }

        Font TabFont(TabPage page)
        {
            return boldSelectedPage && page == selected ? new Font(Font, FontStyle.Bold) : Font;
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            tabRects.Clear();
            stripHeight = 0;
            if (hideTabsMode != HideTabsModes.HideAlways && pages.Count > 0)
            {
                int rowHeight = Font.Height + RowHeightPadding, x = 0, y = 0;
                foreach (TabPage page in pages)
                {
                    Font font = TabFont(page);
                    int w = TextRenderer.MeasureText(page.Title, font).Width + TabPadding;
                    if (font != Font) font.Dispose();
                    Image img = page.TabImage;
                    if (img != null) w += img.Width + 2;
                    if (x > 0 && x + w > ClientSize.Width) { x = 0; y += rowHeight; }
                    tabRects.Add(new Rectangle(x, y, w, rowHeight));
                    x += w;
                }
                stripHeight = y + rowHeight;
                if (!positionTop)
                    for (int i = 0; i < tabRects.Count; i++)
                        tabRects[i] = new Rectangle(tabRects[i].X, ClientSize.Height - stripHeight + tabRects[i].Y, tabRects[i].Width, tabRects[i].Height);
            }
            Rectangle area = new Rectangle(0, positionTop ? stripHeight : 0, ClientSize.Width, Math.Max(0, ClientSize.Height - stripHeight));
            foreach (TabPage page in pages) page.Bounds = area;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.Clear(BackColor);
            for (int i = 0; i < tabRects.Count && i < pages.Count; i++)
            {
                TabPage page = pages[i];
                Rectangle r = tabRects[i];
                bool isSel = page == selected;
                using (Brush back = new SolidBrush(isSel ? SystemColors.Window : SystemColors.Control))
                    g.FillRectangle(back, r);
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                int x = r.X + TabPadding / 2;
                Image img = page.TabImage;
                if (img != null) { g.DrawImage(img, x, r.Y + (r.Height - img.Height) / 2); x += img.Width + 2; }
                Font font = TabFont(page);
                TextRenderer.DrawText(g, page.Title, font, new Rectangle(x, r.Y, r.Right - x, r.Height), ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                if (font != Font) font.Dispose();
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            for (int i = 0; i < tabRects.Count && i < pages.Count; i++)
                if (tabRects[i].Contains(e.Location)) { Select(pages[i]); return; }
        }

        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); RelayoutTabs(); }
    }
}
