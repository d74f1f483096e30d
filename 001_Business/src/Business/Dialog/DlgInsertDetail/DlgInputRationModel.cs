using System;
using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// 输入定额参数: asks for the number of an increment ration (e.g. a haul distance). Model is the
	/// number typed, NaN when the dialog was cancelled or the text is not a number.
	/// </summary>
	public class DlgInputRationModel : Form
	{
		public Label labelCaption = new Label();
		public TextBox txtModel = new TextBox();

		public DlgInputRationModel()
		{
			Text = "输入参数";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(320, 100);
			labelCaption.Text = "请输入";
			labelCaption.SetBounds(12, 16, 180, 20);
			txtModel.SetBounds(196, 12, 112, 20);
			Controls.AddRange(new Control[] { labelCaption, txtModel });
			Special.DialogButtons.Add(this, 100);
		}

		public double Model
		{
			get
			{
				double model;
				if (DialogResult != DialogResult.OK || !double.TryParse(txtModel.Text.Trim(), out model))
					return double.NaN;
				return model;
			}
		}
	}
}
