/*
 * A WinForms page that shows and edits the project property record reached through
 * ItemForm.m_PrjModule.m_PrjProperty. That record holds names, units, dates, coefficients, the
 * material formula, a memo and the calculation unit. DataFromSource2UI copies the record into the
 * controls, and DataFromUI2Source copies the controls back, using fallback values for numbers that
 * don't parse, then writes the record into the first row of its data set. SpecialInitial wires
 * most input controls to one shared changed flag, so leaving an edited control calls the base
 * UpdateData(false) once. Buttons open editors for the formula, the elevation coefficients and
 * ration changes, and the limit-price checkbox runs SQL against the module's tables.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using Business.Function;
using WaterCost.Enum;
using Business.PrjManage;
using System.Data.SqlClient;
using Business.Dialog.DlgInsertDetail;
using Business;
using Business.Dialog;

namespace WaterCost.Ixtator.PageControls
{
	public class PPropertyCtrl : PageControlBase
	{
		internal System.Windows.Forms.Label Label4;
		internal System.Windows.Forms.TextBox TItemPlace;
		internal System.Windows.Forms.TextBox TCheckName;
		internal System.Windows.Forms.TextBox TEditUnit;
		internal System.Windows.Forms.TextBox TCheckUnit;
		internal System.Windows.Forms.TextBox TCheckCode;
		internal System.Windows.Forms.TextBox TEditerCode;
		internal System.Windows.Forms.DateTimePicker DEditTime;
		internal System.Windows.Forms.Panel Panel2;
		internal System.Windows.Forms.Label LRationSort;
		internal System.Windows.Forms.Label Label12;
		internal System.Windows.Forms.TextBox TItemName;
		internal System.Windows.Forms.TextBox TEditerName;
		internal System.Windows.Forms.GroupBox GroupBox4;
		internal System.Windows.Forms.TextBox TWatchUnit;
		internal System.Windows.Forms.TextBox TConstructUnit;
		internal System.Windows.Forms.TextBox TBuildUnit;
		internal System.Windows.Forms.Label Label18;
		internal System.Windows.Forms.Label Label15;
		internal System.Windows.Forms.Label Label16;
		internal System.Windows.Forms.GroupBox GroupBox3;
		internal System.Windows.Forms.TextBox LFormula;
		internal System.Windows.Forms.CheckBox CheckLimit;
		internal System.Windows.Forms.Button BEditFormula;
		internal System.Windows.Forms.Label Label7;
		internal System.Windows.Forms.GroupBox GroupBox1;
		private VbLibrary.VEditBox VManualNum;
		private VbLibrary.VEditBox VMaterialNum;
		private VbLibrary.VEditBox VMachineNum;
		internal System.Windows.Forms.Label Label11;
		internal System.Windows.Forms.Label Label10;
		internal System.Windows.Forms.Label Label9;
		internal System.Windows.Forms.Button Button1;
		internal System.Windows.Forms.Label Label22;
		internal System.Windows.Forms.Label Label21;
		internal System.Windows.Forms.Label Label20;
		internal System.Windows.Forms.Label Label19;
		internal System.Windows.Forms.Label Label17;
		internal System.Windows.Forms.Label Label14;
		internal System.Windows.Forms.Label Label13;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Label Label1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.RichTextBox TMemo;
		private Panel pnlMemo;
		internal Label label6;
		private GroupBox groupBox2;
		internal System.Windows.Forms.Button button2;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.ComboBox comboBoxUnit;
		private VbLibrary.VEditBox VItemPrice;

		/// <summary>
		/// Looks the record up through ItemForm on every access, so it always follows the module's
		/// current property object; ItemForm must be set before any data exchange or handler runs.
		/// </summary>
		private PrjProperty _PrjProperty
		{
			get
			{
				return this.ItemForm.m_PrjModule.m_PrjProperty;
			}
		}

		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
        /// <summary>
        /// When checked, enables vtxtGysNum, the percentage box shown next to the "%" label.
        /// </summary>
        private CheckBox ckbISGYs;
        private VbLibrary.VEditBox vtxtGysNum;
        /// <summary>
        /// Its Click is bound to button2_Click, which opens the elevation-coefficient dialog.
        /// </summary>
        private Button btnSetHightnum;

		/// <summary>
		/// InitializeComponent must run before SpecialInitial, because SpecialInitial subscribes to
		/// events on the controls that InitializeComponent creates.
		/// </summary>
		public PPropertyCtrl()
		{
			// 该调用是 Windows.Forms 设计器所必需的。
			InitializeComponent();

			m_PageName = EnumPageName.Property;
            SpecialInitial();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region 组件设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.Label4 = new System.Windows.Forms.Label();
            this.TItemPlace = new System.Windows.Forms.TextBox();
            this.TCheckName = new System.Windows.Forms.TextBox();
            this.TEditUnit = new System.Windows.Forms.TextBox();
            this.TCheckUnit = new System.Windows.Forms.TextBox();
            this.TCheckCode = new System.Windows.Forms.TextBox();
            this.TEditerCode = new System.Windows.Forms.TextBox();
            this.DEditTime = new System.Windows.Forms.DateTimePicker();
            this.Panel2 = new System.Windows.Forms.Panel();
            this.LRationSort = new System.Windows.Forms.Label();
            this.Label12 = new System.Windows.Forms.Label();
            this.TItemName = new System.Windows.Forms.TextBox();
            this.TEditerName = new System.Windows.Forms.TextBox();
            this.GroupBox4 = new System.Windows.Forms.GroupBox();
            this.TWatchUnit = new System.Windows.Forms.TextBox();
            this.TConstructUnit = new System.Windows.Forms.TextBox();
            this.TBuildUnit = new System.Windows.Forms.TextBox();
            this.Label18 = new System.Windows.Forms.Label();
            this.Label15 = new System.Windows.Forms.Label();
            this.Label16 = new System.Windows.Forms.Label();
            this.GroupBox3 = new System.Windows.Forms.GroupBox();
            this.LFormula = new System.Windows.Forms.TextBox();
            this.CheckLimit = new System.Windows.Forms.CheckBox();
            this.BEditFormula = new System.Windows.Forms.Button();
            this.Label7 = new System.Windows.Forms.Label();
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.btnSetHightnum = new System.Windows.Forms.Button();
            this.VMachineNum = new VbLibrary.VEditBox();
            this.VMaterialNum = new VbLibrary.VEditBox();
            this.VManualNum = new VbLibrary.VEditBox();
            this.Label11 = new System.Windows.Forms.Label();
            this.Label10 = new System.Windows.Forms.Label();
            this.Label9 = new System.Windows.Forms.Label();
            this.Button1 = new System.Windows.Forms.Button();
            this.Label22 = new System.Windows.Forms.Label();
            this.Label21 = new System.Windows.Forms.Label();
            this.Label20 = new System.Windows.Forms.Label();
            this.Label19 = new System.Windows.Forms.Label();
            this.Label17 = new System.Windows.Forms.Label();
            this.Label14 = new System.Windows.Forms.Label();
            this.Label13 = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.Label1 = new System.Windows.Forms.Label();
            this.VItemPrice = new VbLibrary.VEditBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.comboBoxUnit = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.ckbISGYs = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.vtxtGysNum = new VbLibrary.VEditBox();
            this.label6 = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.pnlMemo = new System.Windows.Forms.Panel();
            this.TMemo = new System.Windows.Forms.RichTextBox();
            this.Panel2.SuspendLayout();
            this.GroupBox4.SuspendLayout();
            this.GroupBox3.SuspendLayout();
            this.GroupBox1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.pnlMemo.SuspendLayout();
            this.SuspendLayout();
            // 
            // Label4
            // 
            this.Label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label4.Location = new System.Drawing.Point(0, 0);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(248, 24);
            this.Label4.TabIndex = 49;
            this.Label4.Text = "编制说明:";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // TItemPlace
            // 
            this.TItemPlace.Location = new System.Drawing.Point(88, 137);
            this.TItemPlace.MaxLength = 50;
            this.TItemPlace.Name = "TItemPlace";
            this.TItemPlace.Size = new System.Drawing.Size(480, 21);
            this.TItemPlace.TabIndex = 43;
            this.TItemPlace.Text = "";
            // 
            // TCheckName
            // 
            this.TCheckName.Location = new System.Drawing.Point(88, 89);
            this.TCheckName.MaxLength = 50;
            this.TCheckName.Name = "TCheckName";
            this.TCheckName.Size = new System.Drawing.Size(82, 21);
            this.TCheckName.TabIndex = 37;
            this.TCheckName.Text = "";
            // 
            // TEditUnit
            // 
            this.TEditUnit.Location = new System.Drawing.Point(88, 65);
            this.TEditUnit.MaxLength = 50;
            this.TEditUnit.Name = "TEditUnit";
            this.TEditUnit.Size = new System.Drawing.Size(480, 21);
            this.TEditUnit.TabIndex = 35;
            this.TEditUnit.Text = "";
            // 
            // TCheckUnit
            // 
            this.TCheckUnit.Location = new System.Drawing.Point(88, 113);
            this.TCheckUnit.MaxLength = 50;
            this.TCheckUnit.Name = "TCheckUnit";
            this.TCheckUnit.Size = new System.Drawing.Size(480, 21);
            this.TCheckUnit.TabIndex = 41;
            this.TCheckUnit.Text = "";
            // 
            // TCheckCode
            // 
            this.TCheckCode.Location = new System.Drawing.Point(264, 89);
            this.TCheckCode.MaxLength = 50;
            this.TCheckCode.Name = "TCheckCode";
            this.TCheckCode.Size = new System.Drawing.Size(106, 21);
            this.TCheckCode.TabIndex = 39;
            this.TCheckCode.Text = "";
            // 
            // TEditerCode
            // 
            this.TEditerCode.Location = new System.Drawing.Point(264, 41);
            this.TEditerCode.MaxLength = 50;
            this.TEditerCode.Name = "TEditerCode";
            this.TEditerCode.Size = new System.Drawing.Size(106, 21);
            this.TEditerCode.TabIndex = 31;
            this.TEditerCode.Text = "";
            // 
            // DEditTime
            // 
            this.DEditTime.Location = new System.Drawing.Point(456, 41);
            this.DEditTime.Name = "DEditTime";
            this.DEditTime.Size = new System.Drawing.Size(112, 21);
            this.DEditTime.TabIndex = 33;
            // 
            // Panel2
            // 
            this.Panel2.Controls.Add(this.LRationSort);
            this.Panel2.Controls.Add(this.Label12);
            this.Panel2.Location = new System.Drawing.Point(8, 234);
            this.Panel2.Name = "Panel2";
            this.Panel2.Size = new System.Drawing.Size(581, 26);
            this.Panel2.TabIndex = 46;
            // 
            // LRationSort
            // 
            this.LRationSort.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LRationSort.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.LRationSort.Location = new System.Drawing.Point(91, 8);
            this.LRationSort.Name = "LRationSort";
            this.LRationSort.Size = new System.Drawing.Size(480, 24);
            this.LRationSort.TabIndex = 1;
            this.LRationSort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label12
            // 
            this.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label12.Location = new System.Drawing.Point(18, 7);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(55, 13);
            this.Label12.TabIndex = 0;
            this.Label12.Text = "定额版本:";
            // 
            // TItemName
            // 
            this.TItemName.Location = new System.Drawing.Point(88, 17);
            this.TItemName.MaxLength = 50;
            this.TItemName.Name = "TItemName";
            this.TItemName.Size = new System.Drawing.Size(480, 21);
            this.TItemName.TabIndex = 27;
            this.TItemName.Text = "";
            // 
            // TEditerName
            // 
            this.TEditerName.Location = new System.Drawing.Point(88, 41);
            this.TEditerName.MaxLength = 50;
            this.TEditerName.Name = "TEditerName";
            this.TEditerName.Size = new System.Drawing.Size(82, 21);
            this.TEditerName.TabIndex = 29;
            this.TEditerName.Text = "";
            // 
            // GroupBox4
            // 
            this.GroupBox4.Controls.Add(this.TWatchUnit);
            this.GroupBox4.Controls.Add(this.TConstructUnit);
            this.GroupBox4.Controls.Add(this.TBuildUnit);
            this.GroupBox4.Controls.Add(this.Label18);
            this.GroupBox4.Controls.Add(this.Label15);
            this.GroupBox4.Controls.Add(this.Label16);
            this.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox4.Location = new System.Drawing.Point(592, 160);
            this.GroupBox4.Name = "GroupBox4";
            this.GroupBox4.Size = new System.Drawing.Size(560, 90);
            this.GroupBox4.TabIndex = 45;
            this.GroupBox4.TabStop = false;
            this.GroupBox4.Text = "相关单位";
            this.GroupBox4.Visible = false;
            // 
            // TWatchUnit
            // 
            this.TWatchUnit.Location = new System.Drawing.Point(82, 42);
            this.TWatchUnit.MaxLength = 50;
            this.TWatchUnit.Name = "TWatchUnit";
            this.TWatchUnit.Size = new System.Drawing.Size(480, 21);
            this.TWatchUnit.TabIndex = 5;
            this.TWatchUnit.Text = "";
            // 
            // TConstructUnit
            // 
            this.TConstructUnit.Location = new System.Drawing.Point(662, 38);
            this.TConstructUnit.MaxLength = 50;
            this.TConstructUnit.Name = "TConstructUnit";
            this.TConstructUnit.Size = new System.Drawing.Size(400, 21);
            this.TConstructUnit.TabIndex = 3;
            this.TConstructUnit.Text = "";
            // 
            // TBuildUnit
            // 
            this.TBuildUnit.Location = new System.Drawing.Point(80, 15);
            this.TBuildUnit.MaxLength = 50;
            this.TBuildUnit.Name = "TBuildUnit";
            this.TBuildUnit.Size = new System.Drawing.Size(480, 21);
            this.TBuildUnit.TabIndex = 1;
            this.TBuildUnit.Text = "";
            // 
            // Label18
            // 
            this.Label18.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label18.Location = new System.Drawing.Point(10, 20);
            this.Label18.Name = "Label18";
            this.Label18.Size = new System.Drawing.Size(54, 16);
            this.Label18.TabIndex = 0;
            this.Label18.Text = "建设单位:";
            // 
            // Label15
            // 
            this.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label15.Location = new System.Drawing.Point(12, 48);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(54, 16);
            this.Label15.TabIndex = 4;
            this.Label15.Text = "监理单位:";
            // 
            // Label16
            // 
            this.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label16.Location = new System.Drawing.Point(548, 38);
            this.Label16.Name = "Label16";
            this.Label16.Size = new System.Drawing.Size(24, 16);
            this.Label16.TabIndex = 2;
            this.Label16.Text = "投标单位:";
            this.Label16.Visible = false;
            // 
            // GroupBox3
            // 
            this.GroupBox3.Controls.Add(this.LFormula);
            this.GroupBox3.Controls.Add(this.CheckLimit);
            this.GroupBox3.Controls.Add(this.BEditFormula);
            this.GroupBox3.Controls.Add(this.Label7);
            this.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox3.Location = new System.Drawing.Point(8, 328);
            this.GroupBox3.Name = "GroupBox3";
            this.GroupBox3.Size = new System.Drawing.Size(581, 104);
            this.GroupBox3.TabIndex = 47;
            this.GroupBox3.TabStop = false;
            this.GroupBox3.Text = "材料单价";
            // 
            // LFormula
            // 
            this.LFormula.Location = new System.Drawing.Point(77, 20);
            this.LFormula.Multiline = true;
            this.LFormula.Name = "LFormula";
            this.LFormula.ReadOnly = true;
            this.LFormula.Size = new System.Drawing.Size(411, 54);
            this.LFormula.TabIndex = 1;
            this.LFormula.Text = "";
            // 
            // CheckLimit
            // 
            this.CheckLimit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckLimit.Location = new System.Drawing.Point(77, 78);
            this.CheckLimit.Name = "CheckLimit";
            this.CheckLimit.Size = new System.Drawing.Size(429, 16);
            this.CheckLimit.TabIndex = 3;
            this.CheckLimit.Text = "在分部概算部分列出价差(注意：选中该项后将删除所有取费类别的价差项)";
            this.CheckLimit.CheckedChanged += new System.EventHandler(this.CheckLimit_CheckedChanged);
            // 
            // BEditFormula
            // 
            this.BEditFormula.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BEditFormula.Location = new System.Drawing.Point(501, 28);
            this.BEditFormula.Name = "BEditFormula";
            this.BEditFormula.Size = new System.Drawing.Size(68, 40);
            this.BEditFormula.TabIndex = 2;
            this.BEditFormula.Text = "设置公式";
            this.BEditFormula.Click += new System.EventHandler(this.BEditFormula_Click);
            // 
            // Label7
            // 
            this.Label7.AutoSize = true;
            this.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label7.Location = new System.Drawing.Point(13, 25);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(60, 17);
            this.Label7.TabIndex = 0;
            this.Label7.Text = "计算公式:";
            // 
            // GroupBox1
            // 
            this.GroupBox1.Controls.Add(this.btnSetHightnum);
            this.GroupBox1.Controls.Add(this.VMachineNum);
            this.GroupBox1.Controls.Add(this.VMaterialNum);
            this.GroupBox1.Controls.Add(this.VManualNum);
            this.GroupBox1.Controls.Add(this.Label11);
            this.GroupBox1.Controls.Add(this.Label10);
            this.GroupBox1.Controls.Add(this.Label9);
            this.GroupBox1.Controls.Add(this.Button1);
            this.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.GroupBox1.Location = new System.Drawing.Point(8, 266);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(581, 56);
            this.GroupBox1.TabIndex = 48;
            this.GroupBox1.TabStop = false;
            this.GroupBox1.Text = "高程调整系数";
            // 
            // btnSetHightnum
            // 
            this.btnSetHightnum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetHightnum.Location = new System.Drawing.Point(338, 24);
            this.btnSetHightnum.Name = "btnSetHightnum";
            this.btnSetHightnum.Size = new System.Drawing.Size(66, 24);
            this.btnSetHightnum.TabIndex = 8;
            this.btnSetHightnum.Text = "设置";
            this.btnSetHightnum.Click += new System.EventHandler(this.button2_Click);
            // 
            // VMachineNum
            // 
            this.VMachineNum.Location = new System.Drawing.Point(230, 24);
            this.VMachineNum.Name = "VMachineNum";
            this.VMachineNum.TabIndex = 7;
            this.VMachineNum.Text = "";
            this.VMachineNum.XKey = "";
            this.VMachineNum.XRowIndex = 0;
            // 
            // VMaterialNum
            // 
            this.VMaterialNum.Location = new System.Drawing.Point(468, 24);
            this.VMaterialNum.Name = "VMaterialNum";
            this.VMaterialNum.TabIndex = 6;
            this.VMaterialNum.Text = "";
            this.VMaterialNum.Visible = false;
            this.VMaterialNum.XKey = "";
            this.VMaterialNum.XRowIndex = 0;
            // 
            // VManualNum
            // 
            this.VManualNum.Location = new System.Drawing.Point(68, 22);
            this.VManualNum.Name = "VManualNum";
            this.VManualNum.TabIndex = 5;
            this.VManualNum.Text = "";
            this.VManualNum.XKey = "";
            this.VManualNum.XRowIndex = 0;
            // 
            // Label11
            // 
            this.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label11.Location = new System.Drawing.Point(25, 23);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(35, 16);
            this.Label11.TabIndex = 0;
            this.Label11.Text = "人工:";
            // 
            // Label10
            // 
            this.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label10.Location = new System.Drawing.Point(426, 26);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(33, 16);
            this.Label10.TabIndex = 2;
            this.Label10.Text = "材料:";
            this.Label10.Visible = false;
            // 
            // Label9
            // 
            this.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label9.Location = new System.Drawing.Point(190, 26);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(33, 16);
            this.Label9.TabIndex = 4;
            this.Label9.Text = "机械:";
            // 
            // Button1
            // 
            this.Button1.Enabled = false;
            this.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button1.Location = new System.Drawing.Point(134, 60);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(164, 32);
            this.Button1.TabIndex = 0;
            this.Button1.Text = "按机械分类设置调整系数";
            this.Button1.Visible = false;
            this.Button1.Click += new System.EventHandler(this.Button1_Click);
            // 
            // Label22
            // 
            this.Label22.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label22.Location = new System.Drawing.Point(184, 42);
            this.Label22.Name = "Label22";
            this.Label22.Size = new System.Drawing.Size(70, 13);
            this.Label22.TabIndex = 30;
            this.Label22.Text = "编制人证号:";
            // 
            // Label21
            // 
            this.Label21.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label21.Location = new System.Drawing.Point(184, 89);
            this.Label21.Name = "Label21";
            this.Label21.Size = new System.Drawing.Size(69, 13);
            this.Label21.TabIndex = 38;
            this.Label21.Text = "审核人证号:";
            // 
            // Label20
            // 
            this.Label20.Location = new System.Drawing.Point(8, 66);
            this.Label20.Name = "Label20";
            this.Label20.Size = new System.Drawing.Size(60, 13);
            this.Label20.TabIndex = 34;
            this.Label20.Text = "编制单位:";
            // 
            // Label19
            // 
            this.Label19.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label19.Location = new System.Drawing.Point(392, 42);
            this.Label19.Name = "Label19";
            this.Label19.Size = new System.Drawing.Size(56, 13);
            this.Label19.TabIndex = 32;
            this.Label19.Text = "编制时间:";
            // 
            // Label17
            // 
            this.Label17.Location = new System.Drawing.Point(8, 114);
            this.Label17.Name = "Label17";
            this.Label17.Size = new System.Drawing.Size(60, 13);
            this.Label17.TabIndex = 40;
            this.Label17.Text = "审核单位:";
            // 
            // Label14
            // 
            this.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label14.Location = new System.Drawing.Point(8, 138);
            this.Label14.Name = "Label14";
            this.Label14.Size = new System.Drawing.Size(70, 13);
            this.Label14.TabIndex = 42;
            this.Label14.Text = "工程所在地:";
            // 
            // Label13
            // 
            this.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label13.Location = new System.Drawing.Point(8, 162);
            this.Label13.Name = "Label13";
            this.Label13.Size = new System.Drawing.Size(70, 13);
            this.Label13.TabIndex = 44;
            this.Label13.Text = "工程总造价:";
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(8, 90);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(60, 13);
            this.Label3.TabIndex = 36;
            this.Label3.Text = "审核人:";
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(8, 42);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(60, 13);
            this.Label2.TabIndex = 28;
            this.Label2.Text = "编制人:";
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(8, 18);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(60, 14);
            this.Label1.TabIndex = 26;
            this.Label1.Text = "工程名称:";
            // 
            // VItemPrice
            // 
            this.VItemPrice.Location = new System.Drawing.Point(88, 161);
            this.VItemPrice.Name = "VItemPrice";
            this.VItemPrice.Size = new System.Drawing.Size(96, 21);
            this.VItemPrice.TabIndex = 51;
            this.VItemPrice.Text = "";
            this.VItemPrice.XKey = "";
            this.VItemPrice.XRowIndex = 0;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.comboBoxUnit);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.button2);
            this.panel1.Controls.Add(this.ckbISGYs);
            this.panel1.Controls.Add(this.groupBox2);
            this.panel1.Controls.Add(this.GroupBox4);
            this.panel1.Controls.Add(this.Panel2);
            this.panel1.Controls.Add(this.GroupBox3);
            this.panel1.Controls.Add(this.GroupBox1);
            this.panel1.Controls.Add(this.vtxtGysNum);
            this.panel1.Controls.Add(this.label6);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(592, 504);
            this.panel1.TabIndex = 52;
            // 
            // comboBoxUnit
            // 
            this.comboBoxUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxUnit.Items.AddRange(new object[] {
            "元",
            "万元"});
            this.comboBoxUnit.Location = new System.Drawing.Point(368, 208);
            this.comboBoxUnit.Name = "comboBoxUnit";
            this.comboBoxUnit.Size = new System.Drawing.Size(121, 20);
            this.comboBoxUnit.TabIndex = 56;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(264, 208);
            this.label5.Name = "label5";
            this.label5.TabIndex = 55;
            this.label5.Text = "清单计算单位";
            // 
            // button2
            // 
            this.button2.Enabled = false;
            this.button2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.button2.Location = new System.Drawing.Point(368, 448);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(68, 40);
            this.button2.TabIndex = 54;
            this.button2.Text = "调整定额";
            this.button2.Visible = false;
            this.button2.Click += new System.EventHandler(this.button2_Click_1);
            // 
            // ckbISGYs
            // 
            this.ckbISGYs.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbISGYs.Location = new System.Drawing.Point(16, 204);
            this.ckbISGYs.Name = "ckbISGYs";
            this.ckbISGYs.Size = new System.Drawing.Size(136, 24);
            this.ckbISGYs.TabIndex = 53;
            this.ckbISGYs.Text = "估算单价扩大系数：";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.Label17);
            this.groupBox2.Controls.Add(this.Label2);
            this.groupBox2.Controls.Add(this.Label19);
            this.groupBox2.Controls.Add(this.Label13);
            this.groupBox2.Controls.Add(this.TItemPlace);
            this.groupBox2.Controls.Add(this.TCheckCode);
            this.groupBox2.Controls.Add(this.Label14);
            this.groupBox2.Controls.Add(this.TEditUnit);
            this.groupBox2.Controls.Add(this.TCheckUnit);
            this.groupBox2.Controls.Add(this.Label3);
            this.groupBox2.Controls.Add(this.TEditerCode);
            this.groupBox2.Controls.Add(this.DEditTime);
            this.groupBox2.Controls.Add(this.VItemPrice);
            this.groupBox2.Controls.Add(this.Label1);
            this.groupBox2.Controls.Add(this.TItemName);
            this.groupBox2.Controls.Add(this.TCheckName);
            this.groupBox2.Controls.Add(this.TEditerName);
            this.groupBox2.Controls.Add(this.Label22);
            this.groupBox2.Controls.Add(this.Label21);
            this.groupBox2.Controls.Add(this.Label20);
            this.groupBox2.Location = new System.Drawing.Point(8, 8);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(576, 192);
            this.groupBox2.TabIndex = 52;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "工程特性";
            // 
            // vtxtGysNum
            // 
            this.vtxtGysNum.Location = new System.Drawing.Point(152, 207);
            this.vtxtGysNum.Name = "vtxtGysNum";
            this.vtxtGysNum.Size = new System.Drawing.Size(64, 21);
            this.vtxtGysNum.TabIndex = 5;
            this.vtxtGysNum.Text = "";
            this.vtxtGysNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.vtxtGysNum.XKey = "";
            this.vtxtGysNum.XRowIndex = 0;
            // 
            // label6
            // 
            this.label6.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label6.Font = new System.Drawing.Font("宋体", 12F);
            this.label6.Location = new System.Drawing.Point(224, 209);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(16, 16);
            this.label6.TabIndex = 44;
            this.label6.Text = "%";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.pnlMemo);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(592, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(248, 504);
            this.panel3.TabIndex = 53;
            // 
            // pnlMemo
            // 
            this.pnlMemo.Controls.Add(this.TMemo);
            this.pnlMemo.Controls.Add(this.Label4);
            this.pnlMemo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMemo.Location = new System.Drawing.Point(0, 0);
            this.pnlMemo.Name = "pnlMemo";
            this.pnlMemo.Size = new System.Drawing.Size(248, 504);
            this.pnlMemo.TabIndex = 51;
            // 
            // TMemo
            // 
            this.TMemo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TMemo.Location = new System.Drawing.Point(8, 24);
            this.TMemo.Name = "TMemo";
            this.TMemo.Size = new System.Drawing.Size(232, 432);
            this.TMemo.TabIndex = 50;
            this.TMemo.Text = "";
            // 
            // PPropertyCtrl
            // 
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel1);
            this.Name = "PPropertyCtrl";
            this.Size = new System.Drawing.Size(840, 504);
            this.Panel2.ResumeLayout(false);
            this.GroupBox4.ResumeLayout(false);
            this.GroupBox3.ResumeLayout(false);
            this.GroupBox1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.pnlMemo.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
        /// <summary>
        /// The array mixes TextBox and VEditBox controls, so VEditBox must derive from TextBox.
        /// Each control in the array sets the changed flag on TextChanged and flushes it on Leave.
        /// </summary>
        private void SpecialInitial()
        {
            //修改是要保存的文本框
            TextBox[] textBoxArr = new TextBox[]{  TItemName         ,TEditerName   , TEditerCode,
                                                    TEditUnit        ,TCheckName    , TCheckCode,
                                                    TCheckUnit       ,TItemPlace    , VItemPrice,
                                                    TBuildUnit       ,TConstructUnit, TWatchUnit,
                                                    LFormula         ,VManualNum    ,VMaterialNum,
                                                    VMachineNum      ,this.vtxtGysNum,
                                                };
            foreach (TextBox tb in textBoxArr)
            {
                tb.TextChanged += new EventHandler(TextBox_TextChanged);
                tb.Leave += new EventHandler(this.TextBox_Leave);
            }
            // The date picker is not tied to the changed flag, so every loss of focus triggers an
            // update, whether or not the date changed.
            DEditTime.LostFocus += new EventHandler(this.DEditTime_LostFocus);
            TMemo.TextChanged += new EventHandler(TextBox_TextChanged);
            TMemo.Leave += new EventHandler(this.TextBox_Leave);
            // A new unit selection goes through the same flag as text edits and is saved when the
            // combo loses focus.
            this.comboBoxUnit.SelectedIndexChanged += new EventHandler(TextBox_TextChanged);
            this.comboBoxUnit.Leave += new EventHandler(this.TextBox_Leave);
            this.ckbISGYs.CheckedChanged += new EventHandler(ckbISGYs_CheckedChanged);
            this.Load += new EventHandler(this.PPropertyCtrl_Load);
            // CheckLimit also has a CheckedChanged handler, wired in InitializeComponent. WinForms
            // toggles Checked before raising Click, so CheckLimit_Click sees the new state.
            this.CheckLimit.Click += new EventHandler(this.CheckLimit_Click);
        }
        #region 数据交换
        override protected void DataFromSource2UI()
        {
            this._PrjProperty.UpdateData(false, null, null);
            // Setting Text here raises TextChanged and sets the changed flag, so the next Leave on
            // any watched control triggers an update even if the user typed nothing.
            TItemName.Text              = this._PrjProperty.PrjName;
            TEditerName.Text            = this._PrjProperty.EditerName;
            TEditerCode.Text            = this._PrjProperty.EditerCode;
            DEditTime.Text              = this._PrjProperty.EditTime;
            TEditUnit.Text              = this._PrjProperty.EditUnit;
            TCheckName.Text             = this._PrjProperty.CheckerName;				
            TCheckCode.Text             = this._PrjProperty.CheckerCode;				
            TCheckUnit.Text             = this._PrjProperty.CheckUnit;				
            TItemPlace.Text             = this._PrjProperty.ItemPlace;		
            VItemPrice.Text             = this._PrjProperty.TotalFee.ToString();
            TBuildUnit.Text				= this._PrjProperty.BuildUnit;                  
            TConstructUnit.Text         = this._PrjProperty.ConstructUnit;              					
            TWatchUnit.Text             = this._PrjProperty.WatchUnit;                  					
            LFormula.Text               = this._PrjProperty.MaterialCalFormula;         					
            VManualNum.Text				= this._PrjProperty.ManualNum.ToString();        					
            VMaterialNum.Text			= this._PrjProperty.MaterialNum.ToString();      					
            VMachineNum.Text            = this._PrjProperty.MachineNum.ToString();       					
            TMemo.Text                  = this._PrjProperty.Memo;                       					
            LRationSort.Text            = this._PrjProperty.RationSort;
            this.vtxtGysNum.Text        = this._PrjProperty.GysNum.ToString();
            // Setting Checked raises CheckedChanged only when the value actually changes. For
            // ckbISGYs that handler saves, and when the box ends up unchecked it overwrites the
            // vtxtGysNum value loaded just above with "0".
            bool bLimit           = this._PrjProperty.LimitPrice;
            this.ckbISGYs.Checked = this._PrjProperty.ckbISGys;
            // If the value changes, CheckLimit_CheckedChanged runs, saves, and pushes the state to
            // every data access.
            CheckLimit.Checked    = bLimit;	
            ItemForm.Text               = this._PrjProperty.PrjName;
            // The tolerance match maps 1 to 元 and 10000 to 万元. Any other value leaves the combo
            // showing whatever it showed before.
            if (Math.Abs(this._PrjProperty.CalcluteUnit - 1) < 0.0000001M)
                this.comboBoxUnit.Text = "元";
            if (Math.Abs(this._PrjProperty.CalcluteUnit - 10000) < 0.0000001M)
                this.comboBoxUnit.Text = "万元";
        }

        /// <summary>
        /// Text fields are copied as they are. Each number is parsed with decimal.Parse under the
        /// current culture, and a failure falls back to a default: an empty VManualNum throws a
        /// FormatException, so ManualNum becomes 1. Coefficients default to 1, while TotalFee and
        /// GysNum default to 0.
        /// </summary>
        override protected void DataFromUI2Source()
        {
            try
            {		
                _PrjProperty.PrjName = TItemName.Text;
                _PrjProperty.EditerName = TEditerName.Text;
                _PrjProperty.EditerCode = TEditerCode.Text;
                _PrjProperty.EditTime   = DEditTime.Text;
                _PrjProperty.EditUnit   = TEditUnit.Text;
                _PrjProperty.CheckerName = TCheckName.Text;				
                _PrjProperty.CheckerCode = TCheckCode.Text;				
                _PrjProperty.CheckUnit   = TCheckUnit.Text;				
                _PrjProperty.ItemPlace = TItemPlace.Text;				
                try
                {
                    _PrjProperty.TotalFee = decimal.Parse(VItemPrice.Text);
                }
                catch(Exception)
                {
                    _PrjProperty.TotalFee = 0;
                }				
                _PrjProperty.BuildUnit   = TBuildUnit.Text;                  
                _PrjProperty.ConstructUnit   = TConstructUnit.Text;                    					
                _PrjProperty.WatchUnit   = TWatchUnit.Text;                   					
                _PrjProperty.MaterialCalFormula = LFormula.Text;         					
                try
                {
                    _PrjProperty.ManualNum = decimal.Parse(VManualNum.Text);
                }
                catch (Exception)
                {
                    _PrjProperty.ManualNum = 1;
                }

                try
                {
                    _PrjProperty.MaterialNum = decimal.Parse(VMaterialNum.Text);
                }
                catch (Exception)
                {
                    _PrjProperty.MaterialNum = 1;
                }

                try
                {
                    _PrjProperty.MachineNum = decimal.Parse(VMachineNum.Text);
                }
                catch (Exception)
                {  _PrjProperty.MachineNum = 1; }
               
                 try
                 {
                    _PrjProperty.GysNum = decimal.Parse(this.vtxtGysNum.Text);
                 }
                 catch (Exception)
                 {
                    _PrjProperty.GysNum = 0;
                 }

                _PrjProperty.ckbISGys = this.ckbISGYs.Checked;

                _PrjProperty.Memo = TMemo.Text;                       					
                _PrjProperty.LimitPrice = CheckLimit.Checked;
                // Any combo text other than the two known units leaves CalcluteUnit unchanged.
                if (this.comboBoxUnit.Text.Trim().Equals("元"))
                    _PrjProperty.CalcluteUnit = 1;
                if (this.comboBoxUnit.Text.Trim().Equals("万元"))
                    _PrjProperty.CalcluteUnit = 10000;
                // Writes into Tables[0].Rows[0], so the data set must already hold one table with
                // at least one row. Only SqlException is caught here; any other exception
                // propagates to the caller.
                _PrjProperty.UpdateData(true, this._PrjProperty.m_DataSet.Tables[0].Rows[0], null);
            }
            catch (SqlException e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
        }

		private void SaveToDataRow()
		{			
		}

        #endregion
        /// <summary>
        /// One flag shared by every watched control: TextChanged sets it, and Leave clears it.
        /// </summary>
        private bool changed = false;
        #region 事件处理

        private void  TextBox_TextChanged(object  sender ,EventArgs  e)
        {
            changed = true;
        }

        /// <summary>
        /// Flushes only when something changed since the last flush, then clears the flag so a
        /// later Leave without edits does nothing.
        /// </summary>
        private void TextBox_Leave(object sender, EventArgs e)
        {
            if (changed)   
                UpdateData(false);
            changed  =  false;
        }

        private void DEditTime_LostFocus(object sender, System.EventArgs e)
        {
            UpdateData(false);
        }

        /// <summary>
        /// Saves first, then pushes the new state to each data access. An exception from one access
        /// is swallowed so the remaining accesses are still updated.
        /// </summary>
        private void CheckLimit_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateData(false);
            //刷新各个DataAccess的CheckBox
            foreach (PrjDataAccess access in this._PrjProperty.TheModule.TheDataAccessList)
            {
                try
                {
                    access.DisplayLimitPrice = CheckLimit.Checked;
                }
                catch (Exception)
                {	
                }
            }
        }

        /// <summary>
        /// The button is disabled and hidden in the designer. The handler reuses the shared
        /// TheDialog instance rather than creating a new dialog.
        /// </summary>
        private void Button1_Click(object sender, System.EventArgs e)
        {
            WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail insetDetail = 
                WaterCost.Ixtator.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            insetDetail.Name = "机械";
            insetDetail.TheModule = ItemForm.m_PrjModule;
            insetDetail.ShowDialog();

        }

        /// <summary>
        /// The formula text is replaced only on OK, but the material grid refresh and the final
        /// update run whether or not the dialog was cancelled. The refresh runs only when the grid
        /// exists, and it clears FormulaCaption and sets NeedRefresh so the quantity column caption
        /// is rebuilt. Any exception goes to the shared handler with this control as owner.
        /// </summary>
        private void BEditFormula_Click(object sender, System.EventArgs e)
        {
            try
            {
                WaterCost.Ixtator.Dialog.DlgEditFormula formulaDlg = new WaterCost.Ixtator.Dialog.DlgEditFormula();
                formulaDlg.TheMudule = ItemForm.m_PrjModule; 
                formulaDlg.Formula = LFormula.Text;
                formulaDlg.ShowDialog();
                if (DialogResult.OK == formulaDlg.DialogResult )
                    LFormula.Text = formulaDlg.Formula;
                //刷新材料计算表数量列说明字符串
                if (null != _PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid)
                {
                    Business.PrjMaterialCal.PrjMaterialDetailCols.NeedRefresh = true;
                    _PrjProperty.TheModule.m_PrjMaterialDetail.FormulaCaption = null;
                    this._PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid.UpdateData(true, null, null);
                    _PrjProperty.TheModule.m_PrjMaterialDetail.TheGrid.ColNumChanged(
                        Business.PrjMaterialCal.PrjMaterialDetailCols.ColUnit);
                }	
                UpdateData(false );
            }
            catch (Exception  ex)
            {
                Business.Function.ExceptionFinction.HandleOtherExption(ex, this);
            }		
        }

        /// <summary>
        /// Sets the initial enabled state, because CheckedChanged does not fire when the box simply
        /// starts out unchecked.
        /// </summary>
        private void PPropertyCtrl_Load(object sender, EventArgs e)
        {
            if (!this.ckbISGYs.Checked)
                this.vtxtGysNum.Enabled = false;

        }
        /// <summary>
        /// Unchecking resets the percentage to "0", which DataFromUI2Source then stores as GysNum
        /// 0.
        /// </summary>
        private void ckbISGYs_CheckedChanged(object sender, EventArgs e)
        {
            this.vtxtGysNum.Enabled = this.ckbISGYs.Checked;
            if (!this.ckbISGYs.Checked)
                this.vtxtGysNum.Text = "0";
            UpdateData(false);
        }
        #endregion
        #region 定额换算
        /// <summary>
        /// This handler is bound to btnSetHightnum despite its name. Only on OK are the manual and
        /// machine coefficients copied into the boxes and saved; the material coefficient is left
        /// untouched.
        /// </summary>
        private void  button2_Click(object sender, EventArgs e)
        {
            PropertySetHight ps = new PropertySetHight();
            ps.TheModule = this._PrjProperty.TheModule;
            ps.ShowDialog();
            if (ps.DialogResult == DialogResult.OK)
            {
                this.VManualNum.Text = ps._numManul.ToString();
                this.VMachineNum.Text = ps._nummachine.ToString();
                this.UpdateData(false);
            }
        }
        #endregion 

        /// <summary>
        /// This handler is bound to button2, which is disabled and hidden in the designer. The
        /// dialog receives the module and the item form's command holder.
        /// </summary>
        private void button2_Click_1(object sender, EventArgs e)
        {
            DlgRationChange ps = new DlgRationChange();
            ps.TheModule = this._PrjProperty.TheModule;
            ps.c1CmdHolderItem = this.ItemForm.c1CmdHolderItem;
            ps.ShowDialog();
        }

        /// <summary>
        /// Choosing Yes clears calbase on every ItemFetchFee row whose calbase is '{价差}'. Choosing
        /// No unchecks the box, which raises CheckedChanged again and saves the unchecked state.
        /// When the box becomes unchecked, ProjTable rows with any of the four price codes are
        /// deleted without a confirmation.
        /// </summary>
        private void CheckLimit_Click(object sender, EventArgs e)
        {
            //设置Checkbox的值
            if (this.CheckLimit.Checked)
            {
                if (DialogResult.Yes == MessageBox.Show("是否在分部概算部分列出价差？" +
                        "选择“是”将会删除所有取费类别的价差项。", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information))
                {
                    string sql = "update DBO.ItemFetchFee set calbase='' "
                                + " where calbase='{价差}'";
                    this._PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, sql);
                }
                else
                    this.CheckLimit.Checked = false;
            }
            else
            {
                string sql = "delete from dbo.ProjTable where pricecode ='价差和税金' or "
                    + " pricecode ='价差' or "
                    + " pricecode ='税金' or "
                    + " pricecode ='材料价差' ";
                this._PrjProperty.TheModule.ExecuteNonQuery(CommandType.Text, sql);
            }
        }
     }

		}
