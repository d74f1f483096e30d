/*
 * A filter page that holds one grid docked to fill it and exposes that grid read-only through
 * MachineGrid. FilterGrid runs the base filter, then rebuilds the DataView row filter on the
 * grid's bound DataTable. It matches a keyword against the code, name and spell columns and can
 * limit the rows to those with a positive Price.
 */
using System;
using C1.Win.C1FlexGrid;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// MachineSelect 的摘要说明。
	/// </summary>
	public class MachineSelect : Business.Dialog.DlgInsertDetail.PageBaseWithFilter
	{
		private BaseGrid m_MachineGrid;
		public BaseGrid MachineGrid
		{
			get{return m_MachineGrid;}
		}

		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public MachineSelect()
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
			this.m_MachineGrid = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_MachineGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// m_MachineGrid
			// 
			this.m_MachineGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
				"gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_MachineGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_MachineGrid.ExtendLastCol = true;
			this.m_MachineGrid.GridCaption = "";
			this.m_MachineGrid.GridName = "GRIDSTATUS_插入定额_机械";
			this.m_MachineGrid.Location = new System.Drawing.Point(0, 0);
			this.m_MachineGrid.Name = "m_MachineGrid";
			this.m_MachineGrid.ParentGrid = null;
			this.m_MachineGrid.PrimaryKeyName = "";
			this.m_MachineGrid.Rows.DefaultSize = 18;
			this.m_MachineGrid.ShowCursor = true;
			this.m_MachineGrid.Size = new System.Drawing.Size(712, 464);
			this.m_MachineGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
				"lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
				"ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
				"ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
				"th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDa" +
				"rkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White" +
				";}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_MachineGrid.TabIndex = 0;
			this.m_MachineGrid.UIElement = null;
			this.m_MachineGrid.UserData = null;
			this.m_MachineGrid.UserData2 = null;
			this.m_MachineGrid.UserData3 = null;
			this.m_MachineGrid.UserData4 = null;
			// 
			// MachineSelect
			// 
			this.Controls.Add(this.m_MachineGrid);
			this.Name = "MachineSelect";
			this.Size = new System.Drawing.Size(712, 464);
			((System.ComponentModel.ISupportInitialize)(this.m_MachineGrid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();
		public override void FilterGrid(string keyWord,bool ShowBig0,bool SoSoFind)
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid = m_MachineGrid;
			if( grid == null)return;
			string filter = "(Price>0) ";

			// m_Filter is reused across calls, so it is emptied before each rebuild.
			m_Filter.Length = 0;
			if (keyWord.Trim().Length > 0)
			{
				//处理一下特殊情况
				string key = keyWord.Trim();
				// Removing % and ' stops the keyword from breaking the quoted LIKE literal.
				// Putting brackets around *, [ and ] makes them match literally, so a*b becomes
				// a[*]b.
				key = key.Replace("%","").Replace("'","");
				key = System.Text.RegularExpressions.Regex.Replace(key, @"[\*\[\]]", "[$0]");
				if (SoSoFind)
				{
					// Without the surrounding % the pattern has no wildcard and matches only whole
					// field values.
					key = "%" + key + "%";
				}

				m_Filter.Append(" ( gljcode LIKE '" + key 
					+ "' OR Name LIKE '" + key 
					+ "' OR Spell LIKE '" + key +"')");
			}//if
			// The grid must be bound to a DataTable, and the filter is set on its DefaultView.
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
				// With ShowBig0 off, only the keyword condition applies; an empty keyword gives an
				// empty filter, which shows every row.
				tbl.DefaultView.RowFilter = m_Filter.ToString();
			}
		}
	}
}
