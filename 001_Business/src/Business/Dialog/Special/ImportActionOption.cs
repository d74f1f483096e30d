using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.Special
{
	/// <summary>
	/// 导入选项: what an import does with a record whose key already exists. comboAction's index is
	/// the import option: 0 skip, 1 ask each time, 2 insert under a new code, 3 replace.
	/// </summary>
	public class ImportActionOption : Form
	{
		public ComboBox comboAction = new ComboBox();

		public ImportActionOption()
		{
			Text = "导入选项";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(320, 96);
			Label label = new Label();
			label.Text = "遇到重复的记录时：";
			label.SetBounds(12, 16, 120, 20);
			comboAction.DropDownStyle = ComboBoxStyle.DropDownList;
			comboAction.Items.AddRange(new object[] { "跳过", "逐条询问", "取新编号后导入", "覆盖原记录" });
			comboAction.SelectedIndex = 1;
			comboAction.SetBounds(136, 12, 172, 20);
			Controls.AddRange(new Control[] { label, comboAction });
			DialogButtons.Add(this, 96);
		}
	}

	/// <summary>
	/// The OK and Cancel buttons at the foot of a small dialog.
	/// </summary>
	internal class DialogButtons
	{
		public static void Add(Form form, int bottom)
		{
			Button ok = new Button(), cancel = new Button();
			ok.Text = "确定";
			ok.DialogResult = DialogResult.OK;
			cancel.Text = "取消";
			cancel.DialogResult = DialogResult.Cancel;
			int width = form.ClientSize.Width;
			ok.SetBounds(width - 172, bottom - 34, 75, 24);
			cancel.SetBounds(width - 87, bottom - 34, 75, 24);
			form.Controls.Add(ok);
			form.Controls.Add(cancel);
			form.AcceptButton = ok;
			form.CancelButton = cancel;
		}
	}
}
