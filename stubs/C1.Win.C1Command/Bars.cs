// Stand-in for ComponentOne C1Command's bars: C1ToolBar, C1MainMenu (with MDI menu merging), C1ContextMenu and C1CommandDock, on Windows Forms tool strips.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    /// <summary>A link with the links under it when its command is a menu (merged ones for a merged main menu).</summary>
    sealed class LinkNode
    {
        public readonly C1CommandLink Link;
        public List<LinkNode> Children;

        LinkNode(C1CommandLink link, List<LinkNode> children) { Link = link; Children = children; }

        public static List<LinkNode> From(C1CommandLinks links)
        {
            var nodes = new List<LinkNode>();
            foreach (C1CommandLink link in links)
            {
                var menu = link.Command as C1CommandMenu;
                nodes.Add(new LinkNode(link, menu == null ? null : From(menu.CommandLinks)));
            }
            return nodes;
        }

        /// <summary>
        /// Merges an MDI child's menu into the parent's as Windows Forms menus do: by MergeOrder,
        /// MergeItems joins the sub-menus of two MergeItems links of equal order, Replace takes the
        /// place of the link of equal order, Remove leaves the link out, Add inserts it.
        /// </summary>
        public static void Merge(List<LinkNode> target, List<LinkNode> added)
        {
            foreach (LinkNode n in added)
            {
                if (n.Link.Command == null || n.Link.MergeType == MenuMerge.Remove) continue;
                int same = target.FindIndex(t => t.Link.MergeOrder == n.Link.MergeOrder);
                if (same >= 0 && n.Link.MergeType == MenuMerge.MergeItems && target[same].Link.MergeType == MenuMerge.MergeItems
                    && n.Children != null && target[same].Children != null)
                {
                    var merged = new LinkNode(target[same].Link, new List<LinkNode>(target[same].Children));
                    Merge(merged.Children, n.Children);
                    target[same] = merged;
                }
                else if (same >= 0 && n.Link.MergeType == MenuMerge.Replace)
                    target[same] = n;
                else
                {
                    int at = target.FindLastIndex(t => t.Link.MergeOrder <= n.Link.MergeOrder) + 1;
                    target.Insert(at, n);
                }
            }
        }
    }

    /// <summary>Fills a tool strip with items for links and keeps them in step with their commands.</summary>
    sealed class LinkPresenter
    {
        readonly ToolStrip strip;
        readonly bool menuStyle;
        readonly Func<List<LinkNode>> nodes;
        readonly List<Action> unsubscribe = new List<Action>();

        public LinkPresenter(ToolStrip strip, bool menuStyle, Func<List<LinkNode>> nodes)
        {
            this.strip = strip; this.menuStyle = menuStyle; this.nodes = nodes;
        }

        public void Rebuild()
        {
            foreach (Action a in unsubscribe) a();
            unsubscribe.Clear();
            strip.SuspendLayout();
            strip.Items.Clear();
            AddItems(strip.Items, nodes(), menuStyle);
            strip.ResumeLayout();
        }

        void OnStructureChanged(object sender, EventArgs e) { Rebuild(); }

        void AddItems(ToolStripItemCollection items, List<LinkNode> list, bool inMenu)
        {
            foreach (LinkNode node in list)
            {
                C1CommandLink link = node.Link;
                link.Changed += OnStructureChanged;
                unsubscribe.Add(() => link.Changed -= OnStructureChanged);
                C1Command cmd = link.Command;
                if (cmd == null) continue;
                var menu = cmd as C1CommandMenu;
                if (menu != null)
                {
                    menu.CommandLinks.Changed += OnStructureChanged;
                    unsubscribe.Add(() => menu.CommandLinks.Changed -= OnStructureChanged);
                }
                if (link.Delimiter && items.Count > 0) items.Add(new ToolStripSeparator());

                ToolStripItem item;
                if (node.Children != null && node.Children.Count > 0)
                {
                    var dd = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
                    AddItems(dd.DropDownItems, node.Children, true);
                    item = dd;
                }
                else
                {
                    item = inMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
                    item.Click += (s, e) => cmd.Invoke();
                }
                Apply(item, link, inMenu);
                EventHandler update = (s, e) => OnIdle.Show(item, () => Apply(item, link, inMenu));
                cmd.StateChanged += update;
                unsubscribe.Add(() => cmd.StateChanged -= update);
                items.Add(item);
            }
        }

        /// <summary>Shows the command's state on the item; only what differs is set, as each set redraws the item.</summary>
        static void Apply(ToolStripItem item, C1CommandLink link, bool inMenu)
        {
            C1Command cmd = link.Command;
            string text = link.Text ?? cmd.Text;
            if (item.Text != text) item.Text = text;
            if (item.Image != cmd.Image) item.Image = cmd.Image;
            if (item.Enabled != cmd.Enabled) item.Enabled = cmd.Enabled;
            if (item.Available != cmd.Visible) item.Available = cmd.Visible;
            item.AutoToolTip = false;
            string tip = string.IsNullOrEmpty(cmd.ToolTipText) ? text.Replace("&", "") : cmd.ToolTipText;
            if (item.ToolTipText != tip) item.ToolTipText = tip;
            ToolStripItemDisplayStyle style = ToolStripItemDisplayStyle.ImageAndText;
            if (!inMenu)
            {
                ButtonLookFlags look = link.ButtonLook == ButtonLookFlags.Default
                    ? (cmd.Image != null ? ButtonLookFlags.Image : ButtonLookFlags.Text) : link.ButtonLook;
                bool showImage = (look & ButtonLookFlags.Image) != 0 && cmd.Image != null;
                bool showText = (look & ButtonLookFlags.Text) != 0 || !showImage;
                style = showImage && showText ? ToolStripItemDisplayStyle.ImageAndText
                    : showImage ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.Text;
            }
            if (item.DisplayStyle != style) item.DisplayStyle = style;
            if (item is ToolStripMenuItem && ((ToolStripMenuItem)item).Checked != cmd.Checked) ((ToolStripMenuItem)item).Checked = cmd.Checked;
            else if (item is ToolStripButton && ((ToolStripButton)item).Checked != cmd.Checked) ((ToolStripButton)item).Checked = cmd.Checked;
        }
    }

    /// <summary>
    /// Shows a command's changes on its items at once, but those made while the application idles after
    /// the program's own Idle handlers: a command switched off and on again in one pass then shows no
    /// change and redraws nothing.
    /// </summary>
    static class OnIdle
    {
        static readonly Dictionary<ToolStripItem, Action> pending = new Dictionary<ToolStripItem, Action>();
        static bool inPass;

        /// <summary>Called with the first command, before the program's Idle handlers are added.</summary>
        internal static void Start()
        {
            Application.Idle += (s, e) => inPass = true;
            Application.Idle += Run;
        }

        public static void Show(ToolStripItem item, Action apply)
        {
            if (inPass) pending[item] = apply; else apply();
        }

        static void Run(object sender, EventArgs e)
        {
            inPass = false;
            var apply = new List<Action>(pending.Values);
            pending.Clear();
            foreach (Action a in apply) a();
            // Handlers added since go before this one in the next pass.
            Application.Idle -= Run;
            Application.Idle += Run;
        }
    }

    /// <summary>A tool bar with one button per link; a menu link gives a drop-down button.</summary>
    public class C1ToolBar : ToolStrip
    {
        readonly LinkPresenter presenter;

        public C1ToolBar()
        {
            GripStyle = ToolStripGripStyle.Hidden;
            CommandLinks = new C1CommandLinks();
            presenter = new LinkPresenter(this, false, () => LinkNode.From(CommandLinks));
            CommandLinks.Changed += (s, e) => presenter.Rebuild();
        }

        public C1CommandHolder CommandHolder { get; set; }
        public C1CommandLinks CommandLinks { get; }
        /// <summary>Kept only: the bar stays where it is docked.</summary>
        public bool Movable { get; set; }
    }

    /// <summary>
    /// A form's main menu. On an MDI parent it shows the active MDI child's main menu merged into
    /// its own (MergeType, MergeOrder), and the child's own menu is hidden.
    /// </summary>
    public class C1MainMenu : MenuStrip
    {
        readonly LinkPresenter presenter;
        Form hookedForm, mergedForm;
        C1MainMenu mergedChild;

        public C1MainMenu()
        {
            CommandLinks = new C1CommandLinks();
            presenter = new LinkPresenter(this, true, MergedNodes);
            CommandLinks.Changed += (s, e) => presenter.Rebuild();
        }

        public C1CommandHolder CommandHolder { get; set; }
        public C1CommandLinks CommandLinks { get; }

        List<LinkNode> MergedNodes()
        {
            List<LinkNode> nodes = LinkNode.From(CommandLinks);
            if (mergedChild != null) LinkNode.Merge(nodes, LinkNode.From(mergedChild.CommandLinks));
            return nodes;
        }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (hookedForm != null) hookedForm.MdiChildActivate -= OnMdiChildActivate;
            hookedForm = Parent as Form;
            if (hookedForm != null) hookedForm.MdiChildActivate += OnMdiChildActivate;
        }

        void OnMdiChildActivate(object sender, EventArgs e) { MergeFrom(hookedForm.ActiveMdiChild); }

        // A closing child is unmerged at once; Mono does not always raise MdiChildActivate then.
        void OnChildClosed(object sender, FormClosedEventArgs e)
        {
            Form active = hookedForm.ActiveMdiChild;
            MergeFrom(active == sender ? null : active);
        }

        void MergeFrom(Form child)
        {
            if (mergedForm != null) mergedForm.FormClosed -= OnChildClosed;
            mergedChild = null;
            mergedForm = null;
            if (child != null && !child.IsDisposed)
                foreach (Control c in child.Controls)
                    if (c is C1MainMenu) { mergedChild = (C1MainMenu)c; break; }
            if (mergedChild != null)
            {
                mergedChild.Visible = false;
                mergedForm = child;
                mergedForm.FormClosed += OnChildClosed;
            }
            presenter.Rebuild();
        }
    }

    /// <summary>A pop-up menu of links, opened by right-clicking a control it is set on (C1CommandHolder.SetC1ContextMenu).</summary>
    public class C1ContextMenu : C1CommandMenu
    {
        ContextMenuStrip strip;

        internal ContextMenuStrip Strip
        {
            get
            {
                if (strip == null)
                {
                    strip = new ContextMenuStrip();
                    var presenter = new LinkPresenter(strip, true, () => LinkNode.From(CommandLinks));
                    CommandLinks.Changed += (s, e) => presenter.Rebuild();
                    presenter.Rebuild();
                }
                return strip;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && strip != null) strip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The strip at a form's edge that holds tool bars; its height follows the visible ones.</summary>
    public class C1CommandDock : Panel, ISupportInitialize
    {
        public C1CommandDock() { Dock = DockStyle.Top; }

        public int Id { get; set; }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (Dock != DockStyle.Top && Dock != DockStyle.Bottom) return;
            int height = 0;
            foreach (Control c in Controls)
                if (c.Visible) height += c.Height;
            if (Height != height) Height = height;
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            e.Control.VisibleChanged += (s, a) => PerformLayout();
            e.Control.SizeChanged += (s, a) => PerformLayout();
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
