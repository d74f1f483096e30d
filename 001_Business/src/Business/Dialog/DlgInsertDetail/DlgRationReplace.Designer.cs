using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Business.Dialog.DlgInsertDetail
{
	public class DlgRationReplace : WaterCost.Ixtator.BaseForm
	{
		public  WaterCost.Ixtator.BaseGrid m_GridMain;
		private System.Windows.Forms.Button buttonOK;
		public System.Windows.Forms.CheckBox checkBoxSave;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Button buttonDelete;

        /// <summary>
        /// 构造
        /// </summary>
		public DlgRationReplace()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_GridMain = new WaterCost.Ixtator.BaseGrid();
			this.buttonOK = new System.Windows.Forms.Button();
			this.checkBoxSave = new System.Windows.Forms.CheckBox();
			this.buttonDelete = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridMain
			// 
			this.m_GridMain.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.m_GridMain.AutoResize = false;
			this.m_GridMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
				"1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridMain.ExtendLastCol = true;
			this.m_GridMain.GridCaption = "";
			this.m_GridMain.GridName = "";
			this.m_GridMain.Location = new System.Drawing.Point(0, 0);
			this.m_GridMain.Name = "m_GridMain";
			this.m_GridMain.ParentGrid = null;
			this.m_GridMain.PrimaryKeyName = "";
			this.m_GridMain.Rows.DefaultSize = 18;
			this.m_GridMain.ShowCursor = true;
			this.m_GridMain.Size = new System.Drawing.Size(792, 376);
			this.m_GridMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
				"olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
				"ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
				"tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
				"ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
				"th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDa" +
				"rkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;" +
				"}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridMain.TabIndex = 2;
			this.m_GridMain.UIElement = null;
			this.m_GridMain.UserData = null;
			this.m_GridMain.UserData2 = null;
			this.m_GridMain.UserData3 = null;
			this.m_GridMain.UserData4 = null;
			// 
			// buttonOK
			// 
			this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonOK.Location = new System.Drawing.Point(568, 384);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 1;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// checkBoxSave
			// 
			this.checkBoxSave.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkBoxSave.Location = new System.Drawing.Point(8, 384);
			this.checkBoxSave.Name = "checkBoxSave";
			this.checkBoxSave.Size = new System.Drawing.Size(248, 24);
			this.checkBoxSave.TabIndex = 1;
			this.checkBoxSave.Text = "保存替换方式，下次一相同方式替换";
			// 
			// buttonDelete
			// 
			this.buttonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonDelete.Location = new System.Drawing.Point(680, 384);
			this.buttonDelete.Name = "buttonDelete";
			this.buttonDelete.TabIndex = 0;
			this.buttonDelete.Text = "删除";
			// 
			// DlgRationReplace
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(792, 414);
			this.Controls.Add(this.buttonDelete);
			this.Controls.Add(this.checkBoxSave);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.m_GridMain);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
			this.Name = "DlgRationReplace";
			this.ShowInTaskbar = false;
			this.Text = "替换定额";
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
