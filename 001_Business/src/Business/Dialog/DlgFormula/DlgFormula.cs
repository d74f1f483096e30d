/*
 * Formula editor dialog: ShowDialog seeds the text box and the list of allowed names, optionally
 * adds constants loaded from the database, then shows the form modally. List double-clicks and
 * operator buttons all route to InsertString, which edits the formula text. OK accepts the text
 * only if it is empty and empty is allowed, or if every name the formula parser extracts is in
 * m_StringList. The accepted text is then exposed through m_Formula.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace Business.Dialog.DlgFormula
{
	/// <summary>
	/// DlgFormula 的摘要说明。
	/// </summary>
	public class DlgFormula : WaterCost.Ixtator.BaseForm
	{
		private System.Windows.Forms.ListBox lst_mtable;
		private System.Windows.Forms.ListBox lstConst;
		private System.Windows.Forms.TextBox txtFormula;
		private System.Windows.Forms.Button btnadd;
		private System.Windows.Forms.Button btnRk;
		private System.Windows.Forms.Button btnLk;
		private System.Windows.Forms.Button btndiv;
		private System.Windows.Forms.Button btnMult;
		private System.Windows.Forms.Button btnSub;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnok;
		private System.Windows.Forms.Button btncancel;
		/// <summary>
		/// Set from allowEmpty in ShowDialog; decides whether a blank formula passes on OK.
		/// </summary>
		private bool m_CanEmpty;
		/// <summary>
		/// Names a formula may use: the caller's list, never null after ShowDialog, plus any
		/// constants loaded there.
		/// </summary>
		private StringCollection m_StringList;
		/// <summary>
		/// Holds the initial formula until OK succeeds, so m_Formula returns the unchanged input
		/// after Cancel.
		/// </summary>
		private string m_Formual;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public DlgFormula()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			SpecialInial();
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
			this.lst_mtable = new System.Windows.Forms.ListBox();
			this.lstConst = new System.Windows.Forms.ListBox();
			this.txtFormula = new System.Windows.Forms.TextBox();
			this.btnadd = new System.Windows.Forms.Button();
			this.btnRk = new System.Windows.Forms.Button();
			this.btnLk = new System.Windows.Forms.Button();
			this.btndiv = new System.Windows.Forms.Button();
			this.btnMult = new System.Windows.Forms.Button();
			this.btnSub = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.btnok = new System.Windows.Forms.Button();
			this.btncancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lst_mtable
			// 
			this.lst_mtable.ItemHeight = 12;
			this.lst_mtable.Location = new System.Drawing.Point(8, 128);
			this.lst_mtable.Name = "lst_mtable";
			this.lst_mtable.Size = new System.Drawing.Size(256, 148);
			this.lst_mtable.TabIndex = 0;
			// 
			// lstConst
			// 
			this.lstConst.ItemHeight = 12;
			this.lstConst.Location = new System.Drawing.Point(272, 152);
			this.lstConst.Name = "lstConst";
			this.lstConst.Size = new System.Drawing.Size(160, 124);
			this.lstConst.TabIndex = 1;
			// 
			// txtFormula
			// 
			this.txtFormula.Location = new System.Drawing.Point(8, 8);
			this.txtFormula.Multiline = true;
			this.txtFormula.Name = "txtFormula";
			this.txtFormula.Size = new System.Drawing.Size(336, 80);
			this.txtFormula.TabIndex = 2;
			this.txtFormula.Text = "";
			// 
			// btnadd
			// 
			this.btnadd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnadd.Location = new System.Drawing.Point(16, 96);
			this.btnadd.Name = "btnadd";
			this.btnadd.Size = new System.Drawing.Size(24, 24);
			this.btnadd.TabIndex = 3;
			this.btnadd.Text = "+";
			// 
			// btnRk
			// 
			this.btnRk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnRk.Location = new System.Drawing.Point(231, 96);
			this.btnRk.Name = "btnRk";
			this.btnRk.Size = new System.Drawing.Size(24, 24);
			this.btnRk.TabIndex = 4;
			this.btnRk.Text = ")";
			// 
			// btnLk
			// 
			this.btnLk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnLk.Location = new System.Drawing.Point(188, 96);
			this.btnLk.Name = "btnLk";
			this.btnLk.Size = new System.Drawing.Size(24, 24);
			this.btnLk.TabIndex = 5;
			this.btnLk.Text = "(";
			// 
			// btndiv
			// 
			this.btndiv.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btndiv.Location = new System.Drawing.Point(145, 96);
			this.btndiv.Name = "btndiv";
			this.btndiv.Size = new System.Drawing.Size(24, 24);
			this.btndiv.TabIndex = 6;
			this.btndiv.Text = "/";
			// 
			// btnMult
			// 
			this.btnMult.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnMult.Location = new System.Drawing.Point(102, 96);
			this.btnMult.Name = "btnMult";
			this.btnMult.Size = new System.Drawing.Size(24, 24);
			this.btnMult.TabIndex = 7;
			this.btnMult.Text = "*";
			// 
			// btnSub
			// 
			this.btnSub.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSub.Location = new System.Drawing.Point(59, 96);
			this.btnSub.Name = "btnSub";
			this.btnSub.Size = new System.Drawing.Size(24, 24);
			this.btnSub.TabIndex = 8;
			this.btnSub.Text = "-";
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Location = new System.Drawing.Point(312, 120);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(80, 16);
			this.label1.TabIndex = 9;
			this.label1.Text = "常量列表";
			// 
			// btnok
			// 
			this.btnok.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnok.Location = new System.Drawing.Point(360, 24);
			this.btnok.Name = "btnok";
			this.btnok.Size = new System.Drawing.Size(64, 24);
			this.btnok.TabIndex = 10;
			this.btnok.Text = "确定";
			this.btnok.Click += new System.EventHandler(this.btnok_Click);
			// 
			// btncancel
			// 
			this.btncancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btncancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btncancel.Location = new System.Drawing.Point(360, 56);
			this.btncancel.Name = "btncancel";
			this.btncancel.Size = new System.Drawing.Size(64, 24);
			this.btncancel.TabIndex = 11;
			this.btncancel.Text = "取消";
			// 
			// DlgFormula
			// 
			this.AcceptButton = this.btnok;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btncancel;
			this.ClientSize = new System.Drawing.Size(440, 286);
			this.Controls.Add(this.btncancel);
			this.Controls.Add(this.btnok);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnSub);
			this.Controls.Add(this.btnMult);
			this.Controls.Add(this.btndiv);
			this.Controls.Add(this.btnLk);
			this.Controls.Add(this.btnRk);
			this.Controls.Add(this.btnadd);
			this.Controls.Add(this.txtFormula);
			this.Controls.Add(this.lstConst);
			this.Controls.Add(this.lst_mtable);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgFormula";
			this.Text = "公式编辑器";
			this.ResumeLayout(false);

		}
		#endregion

		private void SpecialInial()
		{
			// Every insertion source shares one handler, which tells them apart by sender.
			this.lstConst.DoubleClick += new System.EventHandler(this.InsertString);
			this.lst_mtable.DoubleClick += new System.EventHandler(this.InsertString);
			this.btnadd.Click += new System.EventHandler(this.InsertString);
			this.btndiv.Click += new System.EventHandler(this.InsertString);
			this.btnLk.Click += new System.EventHandler(this.InsertString);
			this.btnMult.Click += new System.EventHandler(this.InsertString);
			this.btnRk.Click += new System.EventHandler(this.InsertString);
			this.btnSub.Click += new System.EventHandler(this.InsertString);
		}

		public DialogResult ShowDialog(StringCollection list, string formula, bool bNeedConst, bool allowEmpty)
		{
			if (formula == null)
				txtFormula.Text = "";
			else
				txtFormula.Text = formula;
			// Storing the starting text here means m_Formula is defined even when the user
			// cancels.
			m_Formual = txtFormula.Text;
			m_CanEmpty = allowEmpty;
			// When list is non-null, this is the caller's own collection, so constants added below
			// also appear in it.
			m_StringList = list;
			if (m_StringList == null)
				m_StringList = new StringCollection();
			lst_mtable.Items.Clear();
			if (m_StringList != null && m_StringList.Count > 0)
			{
				foreach (string item in m_StringList)
					lst_mtable.Items.Add(item);
			}
			// Constants must be added to m_StringList as well as shown, or formulas using them
			// would fail validation on OK.
			if (bNeedConst)
			{
				lstConst.Items.Clear();
				string[] consts = GetConstList(Business.Static.ConstnFormula.ConstFormula);
				int count = consts.Length;
				for (int i = 0; i <= count - 1; i++)
					m_StringList.Add(consts[i]);
				lstConst.Items.AddRange(consts);
			}
			return base.ShowDialog();
		}

		/// <summary>
		/// Runs the constant-list stored procedure for the given Sort and returns one name per row;
		/// with no rows it returns a single empty string rather than an empty array.
		/// </summary>
		private string[] GetConstList(int Sort)
		{
			string connStr = VbLibrary.DataLayer.FoundationConnstr.ConnStr;
			SqlParameter[] parms = new SqlParameter[1];
			parms[0] = new SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, false, 10, 0, "", DataRowVersion.Proposed, Sort);
			DataSet ds = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(connStr, CommandType.StoredProcedure, "[dbo].[PR_GljConst_SelectAll]", parms);
			int count = ds.Tables[0].Rows.Count;
			string[] result = new string[count];
			if (count > 0)
			{
				for (int i = 0; i <= count - 1; i++)
					result[i] = ds.Tables[0].Rows[i][Business.Static.ConsntCols.ColName].ToString();
				return result;
			}
			else
			{
				return new string[] { "" };
			}
		}

		private void btnok_Click(object sender, System.EventArgs e)
		{
			bool valid = true;
			// Whitespace-only text counts as empty, so it passes only when m_CanEmpty is true.
			if (txtFormula.Text.Trim().Length <= 0)
				valid = m_CanEmpty;
			else
				valid = FormulaValidate(txtFormula.Text.Trim(), m_StringList);
			if (valid)
			{
				m_Formual = txtFormula.Text.Trim();
				// Setting DialogResult closes the modal dialog; on failure the dialog stays open
				// after the error message.
				this.DialogResult = DialogResult.OK;
			}
			else
				VbLibrary.Resource.ShowError("FOMULA_VALID_ERROR");
		}

		private void InsertString(object sender, System.EventArgs e)
		{
			txtFormula.Focus();
			// Table names go in at the caret, replacing any selected text.
			if (sender == lst_mtable)
			{
				if (lst_mtable.SelectedIndex >= 0)
					txtFormula.SelectedText = lst_mtable.SelectedItem.ToString();
			}
			else if (sender == lstConst)
			{
				// A constant replaces the whole formula text, not just the selection.
				if (lstConst.SelectedIndex >= 0)
					txtFormula.Text = lstConst.SelectedItem.ToString();
			}
			else
				txtFormula.SelectedText = ((Control)sender).Text.ToString();
		}

		private bool FormulaValidate(string Formula, StringCollection list)
		{
			CustomFormula.FormulaParser parser = new CustomFormula.FormulaParser();
			string[] names = parser.SetFormula(Formula);
			// A formula from which the parser extracts no names is rejected, even if it is not
			// empty.
			if (names == null || names.Length <= 0)
				return false;
			for (int i = 0; i <= names.Length - 1; i++)
			{
				// Matching is exact, so "a+b" passes only if both "a" and "b" are in the list.
				if (!list.Contains(names[i]))
					return false;
			}
			return true;
		}

		public string m_Formula
		{
			get { return m_Formual; }
		}
	}
}
