using System;
using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.Special
{
	/// <summary>
	/// 导入冲突: asked when an imported record's key already exists. Result is 1 skip, 2 replace,
	/// 3 insert under a new code, -1 when the window is closed; Always applies the choice to the
	/// records that follow.
	/// </summary>
	public class ImportErrorAction : Form
	{
		private CheckBox checkAlways = new CheckBox();

		public int Result = -1;

		public bool Always
		{
			get { return checkAlways.Checked; }
		}

		public ImportErrorAction()
		{
			Text = "导入";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterScreen;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(340, 110);
			Label label = new Label();
			label.Text = "要导入的记录与已有的记录重复，如何处理？";
			label.SetBounds(12, 12, 316, 20);
			checkAlways.Text = "以后都这样处理";
			checkAlways.SetBounds(12, 40, 200, 20);
			Controls.AddRange(new Control[] { label, checkAlways });
			string[] captions = { "跳过", "覆盖", "取新编号" };
			for (int i = 0; i < captions.Length; i++)
			{
				Button button = new Button();
				button.Text = captions[i];
				button.Tag = i + 1;
				button.SetBounds(12 + i * 110, 72, 96, 26);
				button.Click += new EventHandler(Choice_Click);
				Controls.Add(button);
			}
		}

		private void Choice_Click(object sender, EventArgs e)
		{
			Result = (int)((Button)sender).Tag;
			DialogResult = DialogResult.OK;
		}
	}
}
