using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Business.Static;

namespace Business.Dialog.ManualConst
{
	/// <summary>
	/// 统一选择人工的地区类别和工程类别：地区取自本项目的地区系数表（PriceManualArea），
	/// 工程类别为枢纽工程或引水工程及河道工程。确定后 _isOK 为真，_areaType、_Etype 为所选的代号。
	/// </summary>
	public class ManualSelectType : WaterCost.Ixtator.BaseForm
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox comboArea;
		private System.Windows.Forms.ComboBox comboEType;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private ArrayList areaKeys = new ArrayList();
		private ArrayList eTypeKeys = new ArrayList();

		public bool _isOK = false;
		public object _areaType = 0;
		public object _Etype = 0;

		public ManualSelectType(PrjModule module)
		{
			InitializeComponent();
			ManualAreaDic areaDic = new ManualAreaDic(module, module.m_PrjProperty.RationSortID);
			Fill(comboArea, areaKeys, areaDic.dic);
			Fill(comboEType, eTypeKeys, new EngineeType().dic);
		}

		/// <summary>
		/// 字典中代号为 0 的空项不列出。
		/// </summary>
		private static void Fill(ComboBox combo, ArrayList keys, IDictionary dic)
		{
			foreach (DictionaryEntry entry in dic)
			{
				if (CommonCSharp.Function.ToInt(entry.Key, 0, false) == 0)
					continue;
				keys.Add(entry.Key);
				combo.Items.Add(entry.Value == null ? "" : entry.Value.ToString());
			}
			if (combo.Items.Count > 0)
				combo.SelectedIndex = 0;
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.comboArea = new System.Windows.Forms.ComboBox();
			this.comboEType = new System.Windows.Forms.ComboBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 20);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 18);
			this.label1.Text = "地区类别：";
			// 
			// comboArea
			// 
			this.comboArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboArea.Location = new System.Drawing.Point(96, 16);
			this.comboArea.Name = "comboArea";
			this.comboArea.Size = new System.Drawing.Size(176, 20);
			this.comboArea.TabIndex = 0;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 52);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 18);
			this.label2.Text = "工程类别：";
			// 
			// comboEType
			// 
			this.comboEType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboEType.Location = new System.Drawing.Point(96, 48);
			this.comboEType.Name = "comboEType";
			this.comboEType.Size = new System.Drawing.Size(176, 20);
			this.comboEType.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(64, 88);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(160, 88);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "取消";
			// 
			// ManualSelectType
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(290, 124);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.comboEType);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.comboArea);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ManualSelectType";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "统一选择系数";
			this.ResumeLayout(false);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (comboArea.SelectedIndex < 0 || comboEType.SelectedIndex < 0)
			{
				MessageBox.Show("请选择地区类别和工程类别。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			_areaType = areaKeys[comboArea.SelectedIndex];
			_Etype = eTypeKeys[comboEType.SelectedIndex];
			_isOK = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
