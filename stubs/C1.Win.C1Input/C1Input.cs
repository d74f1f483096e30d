// Stand-in for ComponentOne C1Input's DropDownForm and C1TextBox: a borderless form dropped under its owner control, and a text box with an object Value.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public class C1TextBox : TextBox
    {
        public object Value
        {
            get { return Text; }
            set { Text = value == null ? "" : value.ToString(); }
        }
    }

    public class DropDownForm : Form
    {
        public event EventHandler Open;
        public event EventHandler PostChanges;

        public DropDownForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
        }

        /// <summary>The control the form drops down from; set before Show.</summary>
        public Control OwnerControl { get; set; }

        /// <summary>The control that gets the focus when the form opens.</summary>
        public Control FocusControl { get; set; }

        /// <summary>Showing the form raises Open, places it under OwnerControl and focuses FocusControl.</summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            if (Visible)
            {
                Open?.Invoke(this, EventArgs.Empty);
                if (OwnerControl != null) Location = OwnerControl.PointToScreen(new Point(0, OwnerControl.Height));
                FocusControl?.Focus();
            }
            base.OnVisibleChanged(e);
        }

        /// <summary>Hides the form; with doPost the PostChanges handlers write the edit back first.</summary>
        public void CloseDropDown(bool doPost)
        {
            if (doPost) PostChanges?.Invoke(this, EventArgs.Empty);
            Hide();
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            if (Visible) CloseDropDown(true);
        }
    }
}
