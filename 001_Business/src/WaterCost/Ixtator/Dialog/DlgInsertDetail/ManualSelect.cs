/*
 * The labour counterpart of the machine page. It puts one full-size grid on a filter page and
 * exposes it through GridManual. FilterGrid calls the base version first, then sets a row filter
 * on the bound DataTable's DefaultView from a keyword matched against GljCode, Name and Spell,
 * optionally combined with a Price>0 condition.
 */
using System;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// ManualSelect 的摘要说明。
	/// </summary>
	public class ManualSelect :Business.Dialog.DlgInsertDetail.PageBaseWithFilter
	{
		private BaseGrid m_GridManual;
		public BaseGrid GridManual
		{
			get{ return m_GridManual;}
		}
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ManualSelect()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_GridManual = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridManual
			// 
			this.m_GridManual.AutoResize = false;
			this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
				"gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridManual.ExtendLastCol = true;
			this.m_GridManual.GridCaption = "";
			this.m_GridManual.GridName = "GRIDSTATUS_插入定额_人工";
			this.m_GridManual.Location = new System.Drawing.Point(0, 0);
			this.m_GridManual.Name = "m_GridManual";
			this.m_GridManual.ParentGrid = null;
			this.m_GridManual.PrimaryKeyName = "";
			this.m_GridManual.Rows.DefaultSize = 18;
			this.m_GridManual.ShowCursor = true;
			this.m_GridManual.Size = new System.Drawing.Size(792, 368);
			this.m_GridManual.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
				"lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
				"ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
				"ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
				"th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDa" +
				"rkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White" +
				";}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridManual.TabIndex = 0;
			this.m_GridManual.UIElement = null;
			this.m_GridManual.UserData = null;
			this.m_GridManual.UserData2 = null;
			this.m_GridManual.UserData3 = null;
			this.m_GridManual.UserData4 = null;
			// 
			// ManualSelect
			// 
			this.Controls.Add(this.m_GridManual);
			this.Name = "ManualSelect";
			this.Size = new System.Drawing.Size(792, 368);
			((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();
		public override void FilterGrid(string keyWord,bool ShowBig0,bool SoSoFind)
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid = m_GridManual;
			if( grid == null)return;
			string filter = "(Price>0) ";

			// Cleared each time because the builder lives as long as the page.
			m_Filter.Length = 0;
			if (keyWord.Trim().Length > 0)
			{
				//处理一下特殊情况
				string key = keyWord.Trim();
				// Quote and percent characters are dropped so the keyword cannot end the LIKE
				// literal or add wildcards. *, [ and ] are bracketed to be taken literally, so
				// x[1] becomes x[[]1[]].
				key = key.Replace("%","").Replace("'","");
				key = System.Text.RegularExpressions.Regex.Replace(key, @"[\*\[\]]", "[$0]");
				if (SoSoFind)
				{
					// Turns exact matching into contains matching, so the keyword ab matches any
					// field value that includes ab.
					key = "%" + key + "%";
				}

				m_Filter.Append(" ( GljCode LIKE '" + key 
					+ "' OR Name LIKE '" + key 
					+ "' OR Spell LIKE '" + key +"')");
			}//if
			System.Data.DataTable tbl = (System.Data.DataTable)grid.DataSource;
			if (ShowBig0)
			{
				if (m_Filter.Length > 0)
				{
					// Both conditions must hold: a positive Price and a keyword match in at least
					// one of the three columns.
					tbl.DefaultView.RowFilter = filter + " AND " + m_Filter.ToString();
				}
				else
				{
					tbl.DefaultView.RowFilter = filter ;
				}
			}
			else
			{
				// When positive prices are not required, the keyword filter stands alone; if it is
				// empty, the view is unfiltered.
				tbl.DefaultView.RowFilter = m_Filter.ToString();
			}
		}
	}
}
