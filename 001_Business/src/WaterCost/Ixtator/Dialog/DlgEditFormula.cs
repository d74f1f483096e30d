/*
 * Lets the user edit a material unit-price formula string together with the list of pricing items
 * that the module's m_PrjMaterialFormula data access stores. TheMudule must be set first, because
 * it binds the grid and CheckExpression runs its test queries through that module. Formula is set
 * next, and it splits the string into the price box and one item line per text-box row.
 * Double-clicking a grid row inserts the bracketed item name into whichever formula box last had
 * focus. On OK every expression is tried against PriceMaterial, and only if all pass is the joined
 * string kept and the dialog closed with OK.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Business;
using Business.MaterialFormal;

namespace WaterCost.Ixtator.Dialog
{
	/// <summary>
	/// 材料单价计算公式：上面维护计材项目（每个项目是材料单价表的一列），下面写公式。
	/// Formula 的格式为“单价公式,项目=公式,项目=公式…”，公式是材料单价表各列的表达式，
	/// 可写 [项目名] 和 [运杂费]。确定时逐个公式在材料单价表上试算，有误则提示而不关闭。
	/// </summary>
	public class DlgEditFormula : BaseForm
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label labelHint;
		public BaseGrid m_GridItems;
		private System.Windows.Forms.TextBox txtItemName;
		private System.Windows.Forms.TextBox txtItemUnit;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.TextBox txtPrice;
		private System.Windows.Forms.TextBox txtItems;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Double-clicking the grid moves focus to the grid, so the insertion target is remembered
		/// here instead. It starts as txtPrice.
		/// </summary>
		private TextBox lastFormulaBox;
		private PrjModule _theModule = null;
		private string _formula = "";

		public DlgEditFormula()
		{
			InitializeComponent();
			lastFormulaBox = txtPrice;
		}

		public PrjModule TheMudule
		{
			get { return _theModule; }
			set
			{
				_theModule = value;
				// value must not be null. The grid is rebound to the module's item data on every
				// assignment.
				m_GridItems.InitialBaseGrid(null, value.m_PrjMaterialFormula);
				m_GridItems.GridName = "dlg_EditFormula_Items";
				LoadItems();
			}
		}

		public string Formula
		{
			get { return _formula; }
			set
			{
				_formula = value == null ? "" : value;
				// Example: "[原价]*1.1,A=[原价]" puts "[原价]*1.1" in txtPrice and the single line
				// "A=[原价]" in txtItems. An empty string gives an empty price and no lines.
				string[] parts = _formula.Split(',');
				txtPrice.Text = parts[0].Trim();
				string[] lines = new string[parts.Length - 1];
				Array.Copy(parts, 1, lines, 0, lines.Length);
				txtItems.Lines = lines;
			}
		}

		private void LoadItems()
		{
			m_GridItems.UpdateData(true, null, null);
			m_GridItems.Cols[m_GridItems.ColFixed + PrjMaterialFormulaCols.ItemID].AllowEditing = false;
			// The order column is hidden only when the bound table has it, so a narrower table
			// does not index past Cols.
			if (m_GridItems.Cols.Count > m_GridItems.ColFixed + PrjMaterialFormulaCols.SmallOrder)
				m_GridItems.Cols[m_GridItems.ColFixed + PrjMaterialFormulaCols.SmallOrder].Visible = false;
		}

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.labelHint = new System.Windows.Forms.Label();
			this.m_GridItems = new WaterCost.Ixtator.BaseGrid();
			this.txtItemName = new System.Windows.Forms.TextBox();
			this.txtItemUnit = new System.Windows.Forms.TextBox();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.txtPrice = new System.Windows.Forms.TextBox();
			this.txtItems = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(400, 18);
			this.label1.Text = "计材项目（双击项目把它插入公式）：";
			// 
			// m_GridItems
			// 
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.Location = new System.Drawing.Point(8, 28);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.Size = new System.Drawing.Size(336, 150);
			this.m_GridItems.TabIndex = 0;
			this.m_GridItems.DoubleClick += new System.EventHandler(this.m_GridItems_DoubleClick);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(352, 30);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(40, 18);
			this.label2.Text = "名称：";
			// 
			// txtItemName
			// 
			this.txtItemName.Location = new System.Drawing.Point(392, 28);
			this.txtItemName.Name = "txtItemName";
			this.txtItemName.Size = new System.Drawing.Size(96, 21);
			this.txtItemName.TabIndex = 1;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(352, 58);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(40, 18);
			this.label3.Text = "单位：";
			// 
			// txtItemUnit
			// 
			this.txtItemUnit.Location = new System.Drawing.Point(392, 56);
			this.txtItemUnit.Name = "txtItemUnit";
			this.txtItemUnit.Size = new System.Drawing.Size(96, 21);
			this.txtItemUnit.TabIndex = 2;
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(392, 86);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(96, 23);
			this.btnAdd.TabIndex = 3;
			this.btnAdd.Text = "添加项目";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.Location = new System.Drawing.Point(392, 116);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(96, 23);
			this.btnDelete.TabIndex = 4;
			this.btnDelete.Text = "删除项目";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(8, 188);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(400, 18);
			this.label4.Text = "单价公式：";
			// 
			// txtPrice
			// 
			this.txtPrice.Location = new System.Drawing.Point(8, 208);
			this.txtPrice.Name = "txtPrice";
			this.txtPrice.Size = new System.Drawing.Size(480, 21);
			this.txtPrice.TabIndex = 5;
			this.txtPrice.Enter += new System.EventHandler(this.FormulaBox_Enter);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 238);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(400, 18);
			this.label5.Text = "项目公式（每行一个，格式：项目名=公式）：";
			// 
			// txtItems
			// 
			this.txtItems.Location = new System.Drawing.Point(8, 258);
			this.txtItems.Multiline = true;
			this.txtItems.Name = "txtItems";
			this.txtItems.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtItems.Size = new System.Drawing.Size(480, 80);
			this.txtItems.TabIndex = 6;
			this.txtItems.Enter += new System.EventHandler(this.FormulaBox_Enter);
			// 
			// labelHint
			// 
			this.labelHint.Location = new System.Drawing.Point(8, 344);
			this.labelHint.Name = "labelHint";
			this.labelHint.Size = new System.Drawing.Size(480, 32);
			this.labelHint.Text = "公式中可使用 [项目名]、[运杂费] 等材料单价表的列，例如：([原价]+[运杂费])*(1+[采保费率])";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(316, 384);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(412, 384);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 8;
			this.btnCancel.Text = "取消";
			// 
			// DlgEditFormula
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(496, 416);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.label1, this.m_GridItems, this.label2, this.txtItemName, this.label3, this.txtItemUnit,
				this.btnAdd, this.btnDelete, this.label4, this.txtPrice, this.label5, this.txtItems,
				this.labelHint, this.btnOK, this.btnCancel });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgEditFormula";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "材料单价计算公式";
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);
		}

		private void FormulaBox_Enter(object sender, System.EventArgs e)
		{
			lastFormulaBox = (TextBox)sender;
		}

		private void m_GridItems_DoubleClick(object sender, System.EventArgs e)
		{
			int row = m_GridItems.Row;
			// Header rows and a cursor outside the data rows are ignored.
			if (row < m_GridItems.Rows.Fixed || row >= m_GridItems.Rows.Count)
				return;
			object name = m_GridItems[row, m_GridItems.ColFixed + PrjMaterialFormulaCols.ItemName];
			if (name == null || name.ToString().Trim().Length == 0)
				return;
			// Replaces any selected text at the caret, so the name lands where the user was
			// typing.
			lastFormulaBox.SelectedText = "[" + name.ToString().Trim() + "]";
			lastFormulaBox.Focus();
		}

		/// <summary>
		/// 新项目由存储过程加为材料单价表的一列，名称不能为空或与已有的列同名。
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			string name = txtItemName.Text.Trim();
			if (name.Length == 0)
			{
				MessageBox.Show("请输入项目名称。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			try
			{
				PrjDataAccess access = m_GridItems.PrjDataAccess;
				DataRow row = access.m_DataSet.Tables[0].NewRow();
				row[PrjMaterialFormulaCols.ItemName] = name;
				row[PrjMaterialFormulaCols.Unit] = txtItemUnit.Text.Trim();
				access.UpdateData(true, row, DataRowState.Added);
				txtItemName.Text = "";
				txtItemUnit.Text = "";
			}
			catch (Exception exp)
			{
				MessageBox.Show("添加项目失败：" + exp.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			// Reloaded even after a failure, so the grid again shows the stored items.
			LoadItems();
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			int row = m_GridItems.Row;
			if (row < m_GridItems.Rows.Fixed || row >= m_GridItems.Rows.Count)
				return;
			object name = m_GridItems[row, m_GridItems.ColFixed + PrjMaterialFormulaCols.ItemName];
			if (DialogResult.Yes != MessageBox.Show("删除项目“" + name + "”及其在各材料中的数值？", "询问",
				MessageBoxButtons.YesNo, MessageBoxIcon.Question))
				return;
			try
			{
				// The grid row is bound to a DataRowView, and its underlying DataRow is what the
				// data access deletes.
				DataRow dataRow = ((DataRowView)m_GridItems.Rows[row].DataSource).Row;
				m_GridItems.PrjDataAccess.UpdateData(true, dataRow, DataRowState.Deleted);
			}
			catch (Exception exp)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(exp, this);
			}
			LoadItems();
		}

		/// <summary>
		/// 公式按材料单价表求值（与计算材料单价时相同，[运杂费] 换成列 driveSortFee），
		/// 求值失败的公式不接受。
		/// </summary>
		private bool CheckExpression(string expr)
		{
			// The bracketed form is replaced first so it becomes driveSortFee without brackets.
			// Any bare occurrence left after that is replaced too.
			string sqlExpr = expr.Replace("[运杂费]", "driveSortFee").Replace("运杂费", "driveSortFee");
			string message = null;
			if (sqlExpr.Trim().Length == 0)
				message = "公式不能为空。";
			else if (sqlExpr.IndexOf(';') >= 0 || sqlExpr.IndexOf("--") >= 0)
				message = "公式中不能有“;”或“--”。";
			else
			{
				try
				{
					// Only whether the query runs matters. The value is discarded, and the
					// database error text becomes the message that is shown.
					_theModule.ExecuteScalar(CommandType.Text, "SELECT TOP 1 " + sqlExpr + " FROM [DBO].[PriceMaterial]");
				}
				catch (Exception exp)
				{
					message = exp.Message;
				}
			}
			if (message == null)
				return true;
			MessageBox.Show("公式有误：" + expr + "\n" + message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return false;
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Commits any pending grid cell edit before the formulas are read.
			m_GridItems.FinishEditing();
			string formula = txtPrice.Text.Trim();
			foreach (string line in txtItems.Lines)
			{
				string item = line.Trim();
				if (item.Length == 0)
					continue;
				int eq = item.IndexOf('=');
				// eq <= 0 rejects lines with no '=' and also lines whose name before '=' is empty.
				if (eq <= 0)
				{
					MessageBox.Show("项目公式的格式应为“项目名=公式”：" + item, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
				if (!CheckExpression(item.Substring(eq + 1)))
					return;
				formula += "," + item;
			}
			// If item lines exist but the price is empty, the string starts with "," and the empty
			// price fails the check. A dialog with nothing entered saves an empty Formula.
			if (formula.Length > 0 && !CheckExpression(txtPrice.Text.Trim()))
				return;
			// _formula changes only here, so Cancel leaves Formula as it was set.
			_formula = formula;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
