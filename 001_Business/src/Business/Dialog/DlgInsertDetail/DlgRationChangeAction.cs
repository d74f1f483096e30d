using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog;

namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// 插入定额时选择定额调整方法：左边是该定额编号的调整方案，右边是选中方案的调整方法（勾选，
	/// 有数量的方法再输入数量）。确定后 getwayID 为各方案选中的方法，getSQL 为按所选方法修改
	/// 定额明细换算公式的语句（以 | 分隔，_BBB_ 处由调用者换成定额 ID）。取消时两者为空。
	/// RationCode 须在 TheModule 之前设置。
	/// </summary>
	public class DlgRationChangeAction : BaseForm
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		public BaseGrid m_GridMain;
		public BaseGrid m_GridWay;

		private PrjRationChangeMain accMain = new PrjRationChangeMain();
		private PrjRationChangeWay accWay = new PrjRationChangeWay();
		private string _rationCode = "";
		private int[] _wayID = new int[0];
		private string _sql = "";

		public DlgRationChangeAction()
		{
			InitializeComponent();
		}

		public string RationCode
		{
			get { return _rationCode; }
			set
			{
				_rationCode = value == null ? "" : value;
				this.Text = "定额调整 - " + _rationCode;
			}
		}

		public int[] getwayID
		{
			get { return _wayID; }
		}

		public string getSQL
		{
			get { return _sql; }
		}

		public PrjModule TheModule
		{
			set
			{
				m_GridMain.InitialBaseGrid(null, accMain);
				accMain.TheModule = value;
				m_GridMain.UserData = _rationCode;
				m_GridMain.GridName = "dlg_RationChangeAction_Main";

				m_GridWay.InitialBaseGrid(null, accWay);
				accWay.TheModule = value;
				m_GridWay.UserData = _rationCode;
				m_GridWay.GridName = "dlg_RationChangeAction_Way";
				m_GridWay.ParentGrid = m_GridMain;

				m_GridMain.UpdateData(true, null, null);
				m_GridMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
				m_GridWay.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
				if (m_GridMain.Rows.Count > m_GridMain.Rows.Fixed)
				{
					m_GridMain.Row = m_GridMain.Rows.Fixed;
					accWay.OnParentGrid_SelChange(m_GridMain, m_GridWay);
				}
				else
					m_GridWay.UpdateData(true, null, null);
			}
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.m_GridMain = new WaterCost.Ixtator.BaseGrid();
			this.m_GridWay = new WaterCost.Ixtator.BaseGrid();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridWay)).BeginInit();
			this.pnlBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(260, 18);
			this.label1.Text = "定额调整方案";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(280, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(360, 18);
			this.label2.Text = "定额调整方法（勾选“是否选择”）";
			// 
			// m_GridMain
			// 
			this.m_GridMain.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom
				| System.Windows.Forms.AnchorStyles.Left;
			this.m_GridMain.ExtendLastCol = true;
			this.m_GridMain.Location = new System.Drawing.Point(8, 28);
			this.m_GridMain.Name = "m_GridMain";
			this.m_GridMain.Rows.DefaultSize = 18;
			this.m_GridMain.Size = new System.Drawing.Size(264, 320);
			this.m_GridMain.TabIndex = 0;
			// 
			// m_GridWay
			// 
			this.m_GridWay.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom
				| System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.m_GridWay.ExtendLastCol = true;
			this.m_GridWay.Location = new System.Drawing.Point(280, 28);
			this.m_GridWay.Name = "m_GridWay";
			this.m_GridWay.Rows.DefaultSize = 18;
			this.m_GridWay.Size = new System.Drawing.Size(392, 320);
			this.m_GridWay.TabIndex = 1;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnOK);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(680, 40);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnOK.Location = new System.Drawing.Point(500, 8);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(592, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "取消";
			// 
			// DlgRationChangeAction
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(680, 396);
			this.Controls.Add(this.m_GridWay);
			this.Controls.Add(this.m_GridMain);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.pnlBottom);
			this.MinimizeBox = false;
			this.Name = "DlgRationChangeAction";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "定额调整";
			((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_GridWay)).EndInit();
			this.pnlBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// 选中状态已随编辑存入方法表；这里取各方案选中的方法，有输入数量的用换算后的数量
		/// （accWay.MainChange），否则用方法本身的数量，依次生成修改语句，第一条覆盖换算公式，
		/// 其后的追加。
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			try
			{
				m_GridWay.FinishEditing();
				ArrayList ids = new ArrayList();
				string allWay = m_GridMain.Rows.Count > m_GridMain.Rows.Fixed ? accWay.getAllwayID() : "";
				foreach (string s in allWay.Split('|'))
				{
					int id = CommonCSharp.Function.ToInt(s.Trim(), -1, false);
					if (id != -1 && !ids.Contains(id))
						ids.Add(id);
				}

				string sql = "";
				bool isFirst = true;
				foreach (int id in ids)
				{
					string[] codes = accWay.MainChange[id.ToString() + "_1"] as string[];
					double[] numbers = accWay.MainChange[id.ToString() + "_2"] as double[];
					string[] ops = accWay.MainChange[id.ToString() + "_3"] as string[];
					if (codes == null || numbers == null || ops == null)
					{
						DataTable detail = accWay.GetChangeDetail(id);
						codes = new string[detail.Rows.Count];
						numbers = new double[detail.Rows.Count];
						ops = new string[detail.Rows.Count];
						for (int i = 0; i < detail.Rows.Count; i++)
						{
							codes[i] = detail.Rows[i]["gljcode"].ToString();
							numbers[i] = CommonCSharp.Function.ToDouble(detail.Rows[i]["number"], 0);
							ops[i] = detail.Rows[i]["changecode"].ToString();
						}
					}
					if (codes.Length == 0)
						continue;
					sql += accWay.getUpdateStrHS("_BBB_", id, codes, numbers, ops, isFirst);
					isFirst = false;
				}
				_wayID = (int[])ids.ToArray(typeof(int));
				_sql = sql;
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
			catch (Exception exp)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(exp, this);
			}
		}
	}
}
