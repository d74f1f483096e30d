using System.Drawing;
using System.Windows.Forms;

namespace Business.Dialog.Special
{
	/// <summary>
	/// 进度窗口: a small window with a bar that long loops step forward.
	/// </summary>
	public class ProgressBar : Form
	{
		private System.Windows.Forms.ProgressBar bar = new System.Windows.Forms.ProgressBar();

		public ProgressBar()
		{
			Text = "正在处理，请稍候……";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterScreen;
			ControlBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(360, 44);
			bar.SetBounds(12, 12, 336, 20);
			Controls.Add(bar);
		}

		public void SetTotal(int total)
		{
			bar.Minimum = 0;
			bar.Maximum = total > 0 ? total : 1;
			bar.Value = 0;
		}

		/// <summary>
		/// Moves the bar on by step (never past the end) and lets the window repaint.
		/// </summary>
		public void IncreasePos(int step)
		{
			bar.Value = System.Math.Min(bar.Maximum, bar.Value + step);
			Application.DoEvents();
		}
	}
}
