/*
 * Two borderless, topmost forms that stay out of the taskbar. CalculateProcess shows a progress
 * bar: a caller resets it by setting MainBarMax, then advances it one step per call to
 * MainBarStepGo. DlgBusy shows a single fixed message centred over its parent.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using CommonCSharp;

namespace Business.Dialog
{
	public class CalculateProcess : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ProgressBar m_MainBar;
		private System.ComponentModel.Container components = null;

		public CalculateProcess()
		{
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.m_MainBar = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(176, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "正在计算";
			// 
			// m_MainBar
			// 
			this.m_MainBar.Anchor = System.Windows.Forms.AnchorStyles.Left 
				| System.Windows.Forms.AnchorStyles.Right;
			this.m_MainBar.Location = new System.Drawing.Point(8, 28);
			this.m_MainBar.Name = "m_MainBar";
			this.m_MainBar.Size = new System.Drawing.Size(584, 16);
			this.m_MainBar.TabIndex = 2;
			// 
			// CalculateProcess
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(600, 56);
			this.Controls.Add(this.m_MainBar);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "CalculateProcess";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.TopMost = true;
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Setting the maximum also resets the minimum and the current value to zero, so each
		/// assignment starts a new run. There is no getter.
		/// </summary>
		public int MainBarMax
		{
			set
			{
				this.m_MainBar.Maximum=value;
				this.m_MainBar.Minimum=0;
				this.m_MainBar.Value=0;
			}
		}

		/// <summary>
		/// Moves the bar forward by one, then pumps pending window messages so it repaints while
		/// the caller's loop keeps the UI thread busy. ProgressBar throws if Value goes above
		/// Maximum, so a caller must not step more times than MainBarMax.
		/// </summary>
		public void MainBarStepGo()
		{
			m_MainBar.Value+=1;
			Application.DoEvents();
		}
	}
	
	public class DlgBusy : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.ComponentModel.Container components = null;

		public DlgBusy()
		{
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.label1.Location = new System.Drawing.Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(760, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "正在加载，请稍等...";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// DlgBusy
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(760, 16);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "DlgBusy";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "DlgBusy";
			this.TopMost = true;
			this.ResumeLayout(false);

		}
		#endregion
	}
}
