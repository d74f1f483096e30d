/*
 * The material variant of the insert-dialog pages. A single grid fills the filter page and is
 * exposed through MaterialGrid. FilterGrid first runs the base filter, then rebuilds the DataView
 * RowFilter of the grid's DataTable from a keyword matched on GljCode, Name or Spell, with an
 * optional requirement that Price is above zero.
 */
using System;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// MaterialSelect 的摘要说明。
	/// </summary>
	public class MaterialSelect : Business.Dialog.DlgInsertDetail.PageBaseWithFilter
	{
		private BaseGrid m_MaterialGrid;
		public BaseGrid MaterialGrid
		{
			get{return m_MaterialGrid;}
		}

		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public MaterialSelect()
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
			this.m_MaterialGrid = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_MaterialGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// m_MaterialGrid
			// 
			this.m_MaterialGrid.AutoResize = false;
			this.m_MaterialGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
				"gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_MaterialGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_MaterialGrid.ExtendLastCol = true;
			this.m_MaterialGrid.GridCaption = "";
			this.m_MaterialGrid.GridName = "GRIDSTATUS_插入定额_材料";
			this.m_MaterialGrid.Location = new System.Drawing.Point(0, 0);
			this.m_MaterialGrid.Name = "m_MaterialGrid";
			this.m_MaterialGrid.ParentGrid = null;
			this.m_MaterialGrid.PrimaryKeyName = "";
			this.m_MaterialGrid.Rows.DefaultSize = 18;
			this.m_MaterialGrid.ShowCursor = true;
			this.m_MaterialGrid.Size = new System.Drawing.Size(800, 488);
			this.m_MaterialGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
				"lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
				"ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
				"ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
				"th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDa" +
				"rkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White" +
				";}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_MaterialGrid.TabIndex = 0;
			this.m_MaterialGrid.UIElement = null;
			this.m_MaterialGrid.UserData = null;
			this.m_MaterialGrid.UserData2 = null;
			this.m_MaterialGrid.UserData3 = null;
			this.m_MaterialGrid.UserData4 = null;
			// 
			// MaterialSelect
			// 
			this.Controls.Add(this.m_MaterialGrid);
			this.Name = "MaterialSelect";
			this.Size = new System.Drawing.Size(800, 488);
			((System.ComponentModel.ISupportInitialize)(this.m_MaterialGrid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();
		public override void FilterGrid(string keyWord,bool ShowBig0,bool SoSoFind)
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid = m_MaterialGrid;
			if( grid == null)return;
			string filter = "(Price>0) ";

			// The reused builder is reset so earlier keyword text does not carry over.
			m_Filter.Length = 0;
			if (keyWord.Trim().Length > 0)
			{
				//处理一下特殊情况
				string key = keyWord.Trim();
				// After % and ' are stripped, *, [ and ] are each wrapped in brackets so LIKE
				// treats them as plain characters; for example 5*10 becomes 5[*]10.
				key = key.Replace("%","").Replace("'","");
				key = System.Text.RegularExpressions.Regex.Replace(key, @"[\*\[\]]", "[$0]");
				if (SoSoFind)
				{
					// SoSoFind adds leading and trailing wildcards. Otherwise the keyword must
					// equal the whole column value.
					key = "%" + key + "%";
				}

				m_Filter.Append(" ( GljCode LIKE '" + key 
					+ "' OR Name LIKE '" + key 
					+ "' OR Spell LIKE '" + key +"')");
			}//if
			// This cast requires a DataTable as the grid's DataSource.
			System.Data.DataTable tbl = (System.Data.DataTable)grid.DataSource;
			if (ShowBig0)
			{
				if (m_Filter.Length > 0)
				{
					tbl.DefaultView.RowFilter = filter + " AND " + m_Filter.ToString();
				}
				else
				{
					tbl.DefaultView.RowFilter = filter ;
				}
			}
			else
			{
				// Without ShowBig0, rows with any price stay visible, and an empty keyword removes
				// all filtering.
				tbl.DefaultView.RowFilter = m_Filter.ToString();
			}
		}
	}
}
