// Stand-in for ComponentOne C1Command's commands, links and command holder: C1Command, C1CommandMenu, C1CommandLink, C1CommandLinks, C1CommandHolder, CommandCollection.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public delegate void ClickEventHandler(object sender, ClickEventArgs e);

    public class ClickEventArgs : EventArgs
    {
    }

    /// <summary>How a link shows on a tool bar; Default shows the image when there is one, else the text.</summary>
    [Flags]
    public enum ButtonLookFlags { Default = 0, Text = 1, Image = 2, TextAndImage = Text | Image }

    /// <summary>An action shown by every link to it; a change of state shows at once in each, or at the end of an idle pass.</summary>
    public class C1Command : Component
    {
        string text = "", toolTipText = "";
        Image image;
        bool enabled = true, visible = true, isChecked;

        static C1Command() { OnIdle.Start(); }

        public event ClickEventHandler Click;
        /// <summary>Raised when Text, Image, Enabled, Visible, Checked or ToolTipText change.</summary>
        internal event EventHandler StateChanged;

        public string Name { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object UserData { get; set; }

        public string Text { get { return text; } set { text = value ?? ""; OnStateChanged(); } }
        public string ToolTipText { get { return toolTipText; } set { toolTipText = value ?? ""; OnStateChanged(); } }
        public Image Image { get { return image; } set { image = value; OnStateChanged(); } }
        public bool Enabled { get { return enabled; } set { if (enabled != value) { enabled = value; OnStateChanged(); } } }
        public bool Visible { get { return visible; } set { if (visible != value) { visible = value; OnStateChanged(); } } }
        public bool Checked { get { return isChecked; } set { if (isChecked != value) { isChecked = value; OnStateChanged(); } } }

        void OnStateChanged() { StateChanged?.Invoke(this, EventArgs.Empty); }

        /// <summary>Runs the command's Click handlers if the command is enabled.</summary>
        internal void Invoke()
        {
            if (enabled) Click?.Invoke(this, new ClickEventArgs());
        }
    }

    /// <summary>A command that holds links: a drop-down in a menu or on a tool bar.</summary>
    public class C1CommandMenu : C1Command
    {
        public C1CommandMenu() { CommandLinks = new C1CommandLinks(); }
        public C1CommandLinks CommandLinks { get; }
    }

    /// <summary>One appearance of a command in a menu or on a tool bar.</summary>
    public class C1CommandLink : Component
    {
        C1Command command;
        ButtonLookFlags buttonLook;
        bool delimiter;
        string text;
        MenuMerge mergeType = MenuMerge.Add;
        int mergeOrder;

        /// <summary>Raised when what the link shows or where it merges changes.</summary>
        internal event EventHandler Changed;

        public C1CommandLink() { }
        public C1CommandLink(C1Command command) { this.command = command; }

        public C1Command Command { get { return command; } set { command = value; OnChanged(); } }
        public ButtonLookFlags ButtonLook { get { return buttonLook; } set { buttonLook = value; OnChanged(); } }
        /// <summary>Puts a separator before the link.</summary>
        public bool Delimiter { get { return delimiter; } set { delimiter = value; OnChanged(); } }
        /// <summary>The link's own caption; null shows the command's Text.</summary>
        public string Text { get { return text; } set { text = value; OnChanged(); } }
        public MenuMerge MergeType { get { return mergeType; } set { mergeType = value; OnChanged(); } }
        public int MergeOrder { get { return mergeOrder; } set { mergeOrder = value; OnChanged(); } }
        /// <summary>Kept for the recently-used ordering of menus, which this stand-in does not do.</summary>
        public int SortOrder { get; set; }
        public bool AlwaysRecent { get; set; }

        void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
    }

    /// <summary>The links of a menu or tool bar; a link appears once, so adding it again or removing an absent one does nothing.</summary>
    public class C1CommandLinks : CollectionBase
    {
        internal event EventHandler Changed;

        public C1CommandLink this[int index] { get { return (C1CommandLink)List[index]; } }
        public int Add(C1CommandLink link) { int i = List.IndexOf(link); return i >= 0 ? i : List.Add(link); }
        public void AddRange(C1CommandLink[] links) { foreach (C1CommandLink l in links) Add(l); }
        public void Insert(int index, C1CommandLink link) { if (!List.Contains(link)) List.Insert(index, link); }
        public void Remove(C1CommandLink link) { if (List.Contains(link)) List.Remove(link); }
        public bool Contains(C1CommandLink link) { return List.Contains(link); }

        protected override void OnValidate(object value)
        {
            if (!(value is C1CommandLink)) throw new ArgumentException("Only a C1CommandLink can be added.");
        }
        protected override void OnInsertComplete(int index, object value) { OnChanged(); }
        protected override void OnRemoveComplete(int index, object value) { OnChanged(); }
        protected override void OnSetComplete(int index, object oldValue, object newValue) { OnChanged(); }
        protected override void OnClearComplete() { OnChanged(); }
        void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class CommandCollection : CollectionBase
    {
        public C1Command this[int index] { get { return (C1Command)List[index]; } }
        public int Add(C1Command command) { return List.Add(command); }
        public void AddRange(C1Command[] commands) { foreach (C1Command c in commands) List.Add(c); }
    }

    /// <summary>Keeps a form's commands and attaches context menus to controls.</summary>
    public class C1CommandHolder : Component, ISupportInitialize
    {
        public CommandCollection Commands { get; } = new CommandCollection();
        /// <summary>The form or user control whose commands these are.</summary>
        public Control Owner { get; set; }
        /// <summary>Kept only: a change of state made while the application idles shows at the end of that pass.</summary>
        public bool StateUpdateOnIdle { get; set; }

        /// <summary>Right-clicking the control opens the menu; null removes it.</summary>
        public void SetC1ContextMenu(Control control, C1ContextMenu menu)
        {
            control.ContextMenuStrip = menu?.Strip;
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
