/*
 * Shows the project's resettlement and environment investment in a tree grid under a title label.
 * LoadInitial binds the grid to the project module's resettlement-investment source, names it from
 * the page enum, and adds the shared tree toolbar to the page. The same toolbar also serves as the
 * grid's context menu. DataFromSource2UI reloads the whole grid, and the calculate-all override
 * does nothing.
 */
using System;
using System.Drawing ;
using System.ComponentModel ;
using System.Windows.Forms ;

using UI ;
using System.Data.SqlClient ;
using Business.Function ;
using Business.prjfinalGYS ;
using WaterCost.Ixtator.PageControls ;

namespace Business.PageControls.FinalGYS
{
	public class PrjpeopleMove : WaterCost.Ixtator.PageControls.PageControlBase 
	{
		#region  定义控件
		private System.Windows.Forms.Panel pnltitle ;
		private System.Windows.Forms.Panel pnlMain ;
		private WaterCost.Ixtator.BaseTree m_PeopleMove;
        #region 标题标签
		private System.Windows.Forms.Label lblTitle ;
     
        #endregion
        #endregion
        #region  成员变量

        #endregion

		#region 

		// <summary>
		// 清理所有正在使用的资源。
		// </summary>
		private System.ComponentModel.Container components = null;

		#endregion

		#region 
		public PrjpeopleMove()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
	        InitializeComponent();
		}

		// <summary>
		// 清理所有正在使用的资源。
		// </summary>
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
        #region  成员方法
		#region Component Designer generated code
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.pnltitle = new System.Windows.Forms.Panel();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_PeopleMove = new WaterCost.Ixtator.BaseTree();
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_PeopleMove)).BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.lblTitle);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(616, 24);
            this.pnltitle.TabIndex = 7;
            // 
            // lblTitle
            // 
            this.lblTitle.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblTitle.Location = new System.Drawing.Point(0, 0);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(128, 24);
            this.lblTitle.TabIndex = 0;
            this.lblTitle.Text = "移民环境投资:";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_PeopleMove);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 24);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(616, 400);
            this.pnlMain.TabIndex = 8;
            // 
            // m_PeopleMove
            // 
            this.m_PeopleMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_PeopleMove.AutoResize = false;
            this.m_PeopleMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_PeopleMove.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_PeopleMove.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_PeopleMove.ExtendLastCol = true;
            this.m_PeopleMove.GridCaption = "";
            this.m_PeopleMove.GridName = "";
            this.m_PeopleMove.Location = new System.Drawing.Point(0, 0);
            this.m_PeopleMove.Name = "m_PeopleMove";
            this.m_PeopleMove.ParentGrid = null;
            this.m_PeopleMove.PrimaryKeyName = "";
            this.m_PeopleMove.Rows.DefaultSize = 18;
            this.m_PeopleMove.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_PeopleMove.ShowCursor = true;
            this.m_PeopleMove.Size = new System.Drawing.Size(616, 400);
            this.m_PeopleMove.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:" +
                "Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{" +
                "BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeC" +
                "olor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:" +
                "Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal" +
                "2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White" +
                ";}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;For" +
                "eColor:White;}\t";
            this.m_PeopleMove.TabIndex = 4;
            this.m_PeopleMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_PeopleMove.UIElement = null;
            this.m_PeopleMove.UserData = null;
            this.m_PeopleMove.UserData2 = null;
            this.m_PeopleMove.UserData3 = null;
            this.m_PeopleMove.UserData4 = null;
            // 
            // PrjpeopleMove
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjpeopleMove";
            this.Size = new System.Drawing.Size(616, 424);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_PeopleMove)).EndInit();
            this.ResumeLayout(false);

        }

		#endregion
        #region  加载
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();
            // Binds the grid to the form's shared tree settings and the module's
            // resettlement-investment data; this must come before the UIElement and toolbar setup.
            m_PeopleMove.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm .m_PrjModule .m_prjMoneyPeopleMove );
            m_PageName = WaterCost.Enum.EnumPageName.peopleMove;
            m_PeopleMove.GridName = m_PageName +"_peopleMove";
            m_PeopleMove.UIElement = new UI.UIElement(m_ItemForm.c1CmdHolderItem);

            // The same toolbar instance is added to this page's controls and also used as the
            // grid's context menu.
            this .Controls .Add ( m_PeopleMove .UIElement .COMM_TREETOOLBAR);
   
            m_PeopleMove.GridContextMenu = m_PeopleMove.UIElement.COMM_TREETOOLBAR;
            Cursor.Current = Cursors.Default;
        }
        #endregion
        #region 数据传送

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();
      
            // Reloads with no level filter, unlike the year-investment page, so the full tree is
            // shown.
            m_PeopleMove.UpdateData (true,null ,null );; //显示
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Overrides the base with an empty body, so a calculate-all request runs nothing for this
        /// page.
        /// </summary>
        protected override void FuncCalcluteAll()
        {
        }
        #endregion
        #endregion
        #endregion

     
    }
}
