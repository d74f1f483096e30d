/*
 * Shows a project's investment split by year as a tree grid, with a header strip for the
 * construction period in years (1–25), a node level (1–5), a build button and a checkbox that
 * switches the display. LoadInitial binds the grid to the project module's year data and hands the
 * header controls to the grid. DataFromSource2UI loads the period and level into the header, then
 * reloads the grid filtered by that level. DataFromUI2Source writes the header values back to the
 * year-investment manager. FuncCalcluteAll runs a stored procedure, and the edit-permission
 * overrides enable or disable the whole header.
 */
using System;
using System.Drawing ;

using System.Data;
using System.Windows.Forms ;

using UI ;
using System.Data.SqlClient ;

using Business.Function ;
using Business.prjfinalGYS;
using WaterCost.Ixtator.PageControls;
using WaterCost.Enum;


namespace Business.PageControls.FinalGYS
{
	/// <summary>
	/// 项目分年度投资
	/// </summary>
	public class PrjMoneyYear : WaterCost.Ixtator.PageControls.PageControlBase 
	{
		#region  成员变量

		/// <summary>
		/// 项目分年度投资表格
		/// </summary>
		private WaterCost.Ixtator.BaseTree m_MoneyYear;
		#region 头部显示

		private System.Windows.Forms.Panel pnltitle;
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Label lblMoneyYear;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Accepts 1 to 25, as set in InitializeComponent; DataFromSource2UI and DataFromUI2Source
        /// copy it to and from GYSyear.
        /// </summary>
        private System.Windows.Forms.NumericUpDown nupYear;
        /// <summary>
        /// Accepts 1 to 5; its value is passed to the grid's UpdateData as the level to show.
        /// </summary>
        private System.Windows.Forms.NumericUpDown nupLevel;
        private System.Windows.Forms.Label label2;


        /// <summary>
        /// Has no Click handler in this class; LoadInitial hands it to the grid through UserData.
        /// </summary>
        private System.Windows.Forms.Button btnBuild;

        private System.Windows.Forms.CheckBox ckbShowWhat;
        #endregion
        #region 属性

        /// <summary>
        /// 项目分年度投资管理类
        /// </summary>
        private Business.prjfinalGYS.Prjmoneyinform m_prjMoneyYearInfor
        {
            get
            {
                // Read through the owning form each time it is used rather than cached, so it
                // always reflects the form's current project module.
                return ItemForm .m_PrjModule .m_PrjMoneyYearInfo ;
            }
        }
        #endregion

        #endregion

        #region  构造函数

        #endregion

        #region  析构函数

        #endregion

		#region 

		// <summary>
		// 清理所有正在使用的资源。
		// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region 
		public PrjMoneyYear()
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


		#region Component Designer generated code
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.m_MoneyYear = new WaterCost.Ixtator.BaseTree();
            this.pnltitle = new System.Windows.Forms.Panel();
            this.btnBuild = new System.Windows.Forms.Button();
            this.nupLevel = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.nupYear = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.lblMoneyYear = new System.Windows.Forms.Label();
            this.ckbShowWhat = new System.Windows.Forms.CheckBox();
            this.pnlMain = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).BeginInit();
            this.pnltitle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupYear)).BeginInit();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_MoneyYear
            // 
            this.m_MoneyYear.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MoneyYear.AutoResize = false;
            this.m_MoneyYear.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MoneyYear.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MoneyYear.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MoneyYear.ExtendLastCol = true;
            this.m_MoneyYear.GridCaption = "";
            this.m_MoneyYear.GridName = "";
            this.m_MoneyYear.Location = new System.Drawing.Point(0, 0);
            this.m_MoneyYear.Name = "m_MoneyYear";
            this.m_MoneyYear.ParentGrid = null;
            this.m_MoneyYear.PrimaryKeyName = "";
            this.m_MoneyYear.Rows.DefaultSize = 18;
            this.m_MoneyYear.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_MoneyYear.ShowCursor = true;
            this.m_MoneyYear.Size = new System.Drawing.Size(624, 432);
            this.m_MoneyYear.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:" +
                "Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{" +
                "BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeC" +
                "olor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:" +
                "Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal" +
                "2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White" +
                ";}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;For" +
                "eColor:White;}\t";
            this.m_MoneyYear.TabIndex = 4;
            this.m_MoneyYear.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MoneyYear.UIElement = null;
            this.m_MoneyYear.UserData = null;
            this.m_MoneyYear.UserData2 = null;
            this.m_MoneyYear.UserData3 = null;
            this.m_MoneyYear.UserData4 = null;
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.btnBuild);
            this.pnltitle.Controls.Add(this.nupLevel);
            this.pnltitle.Controls.Add(this.label2);
            this.pnltitle.Controls.Add(this.nupYear);
            this.pnltitle.Controls.Add(this.label1);
            this.pnltitle.Controls.Add(this.lblMoneyYear);
            this.pnltitle.Controls.Add(this.ckbShowWhat);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(624, 32);
            this.pnltitle.TabIndex = 5;
            // 
            // btnBuild
            // 
            this.btnBuild.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnBuild.Location = new System.Drawing.Point(459, 4);
            this.btnBuild.Name = "btnBuild";
            this.btnBuild.TabIndex = 10;
            this.btnBuild.Text = "生成";
            // 
            // nupLevel
            // 
            this.nupLevel.Location = new System.Drawing.Point(392, 5);
            this.nupLevel.Maximum = new decimal(new int[] {
                                                              5,
                                                              0,
                                                              0,
                                                              0});
            this.nupLevel.Minimum = new decimal(new int[] {
                                                              1,
                                                              0,
                                                              0,
                                                              0});
            this.nupLevel.Name = "nupLevel";
            this.nupLevel.Size = new System.Drawing.Size(56, 21);
            this.nupLevel.TabIndex = 9;
            this.nupLevel.Value = new decimal(new int[] {
                                                            1,
                                                            0,
                                                            0,
                                                            0});
            this.nupLevel.ValueChanged += new System.EventHandler(this.nupLevel_ValueChanged);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(312, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 32);
            this.label2.TabIndex = 8;
            this.label2.Text = "项目级别:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nupYear
            // 
            this.nupYear.Location = new System.Drawing.Point(216, 5);
            this.nupYear.Maximum = new decimal(new int[] {
                                                             25,
                                                             0,
                                                             0,
                                                             0});
            this.nupYear.Minimum = new decimal(new int[] {
                                                             1,
                                                             0,
                                                             0,
                                                             0});
            this.nupYear.Name = "nupYear";
            this.nupYear.Size = new System.Drawing.Size(56, 21);
            this.nupYear.TabIndex = 7;
            this.nupYear.Value = new decimal(new int[] {
                                                           1,
                                                           0,
                                                           0,
                                                           0});
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(104, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 32);
            this.label1.TabIndex = 6;
            this.label1.Text = "建设工期（年）:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblMoneyYear
            // 
            this.lblMoneyYear.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblMoneyYear.Location = new System.Drawing.Point(0, 0);
            this.lblMoneyYear.Name = "lblMoneyYear";
            this.lblMoneyYear.Size = new System.Drawing.Size(80, 32);
            this.lblMoneyYear.TabIndex = 0;
            this.lblMoneyYear.Text = "分年度投资:";
            this.lblMoneyYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ckbShowWhat
            // 
            this.ckbShowWhat.Checked = true;
            this.ckbShowWhat.CheckState = System.Windows.Forms.CheckState.Checked;
            this.ckbShowWhat.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbShowWhat.Location = new System.Drawing.Point(552, 8);
            this.ckbShowWhat.Name = "ckbShowWhat";
            this.ckbShowWhat.Size = new System.Drawing.Size(80, 16);
            this.ckbShowWhat.TabIndex = 7;
            this.ckbShowWhat.Text = "显示比例";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_MoneyYear);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 32);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(624, 432);
            this.pnlMain.TabIndex = 6;
            // 
            // PrjMoneyYear
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjMoneyYear";
            this.Size = new System.Drawing.Size(624, 464);
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).EndInit();
            this.pnltitle.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupYear)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
        #endregion

        #region  成员方法

        #region 加载
        protected override void LoadInitial()
        {

            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();
            // Binds the grid to the form's shared tree settings and to the project module's
            // year-investment source; the later grid calls depend on this binding.
            m_MoneyYear.InitialBaseGrid (m_ItemForm .m_PrjTreeSetting, m_ItemForm .m_PrjModule.m_PrjMoneyYyear);
            m_PageName = WaterCost.Enum.EnumPageName.MoneyYear;
            m_MoneyYear.GridName = m_PageName+"_MoneyYear";
            m_MoneyYear.UIElement = new UI.UIElement(m_ItemForm.c1CmdHolderItem);
            C1.Win.C1Command.C1ToolBar treemenu;
            string customerString = "删除";
            // Builds a context toolbar from the custom string "删除" and uses it as the grid's
            // right-click menu.
            treemenu = m_MoneyYear.UIElement.CustmerToolBar(customerString);
            m_MoneyYear.GridContextMenu = treemenu;
            // Stores the four header controls in the grid's UserData slots, so the grid code can
            // reach the build button, level, period and checkbox without a reference to this page.
            m_MoneyYear.UserData = btnBuild;
            m_MoneyYear.UserData2 = nupLevel;
            m_MoneyYear.UserData3 = nupYear;
            m_MoneyYear.UserData4 = ckbShowWhat;
            // Loads the manager's data with no row and no state before the checkbox handler is
            // attached.
            m_prjMoneyYearInfor.UpdateData (false,null,null);
            // Attached only after setup, so the designer's initial Checked = true raises no rebind
            // during loading.
            this.ckbShowWhat.CheckedChanged += new EventHandler(ckbShowWhat_CheckedChanged);
            Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        #endregion

        #region  数据传输
        protected override void DataFromSource2UI()
        {

            Cursor.Current = Cursors.WaitCursor;
            
            // Set before the base call and the grid reload; a stored value outside the control's
            // Minimum–Maximum range makes NumericUpDown throw.
            nupLevel.Value = m_prjMoneyYearInfor.GYSlevel ;
            nupYear.Value = m_prjMoneyYearInfor.GYSyear;


            base.DataFromSource2UI();
            // The level just shown, for example 3, is passed to UpdateData so the grid is reloaded
            // for that level.
            int lvl = (int)nupLevel.Value;
            m_MoneyYear.UpdateData (true ,lvl,null) ; //显示数据
            Cursor.Current = Cursors.Default;
        }

        #endregion
        #region 
        protected override void DataFromUI2Source()
        {
            try
            {
                m_prjMoneyYearInfor.GYSlevel = (int)nupLevel.Value;
                m_prjMoneyYearInfor.GYSyear = (int)nupYear.Value;

                // NewRow creates a detached row with the table's schema; it carries only yearsum
                // and nodelevel and is handed to UpdateData marked Modified instead of being added
                // to the table.
                DataRow dr = m_prjMoneyYearInfor.m_DataSet.Tables[0].NewRow();
                dr["yearsum"] = m_prjMoneyYearInfor.GYSyear;
                dr["nodelevel"] = m_prjMoneyYearInfor.GYSlevel;
                m_prjMoneyYearInfor.UpdateData(true, dr, DataRowState.Modified);
            }
            catch (Exception ec)
            {
                // Any failure while copying or saving is routed to the shared exception handler,
                // and the page stays open.
                Business.Function.ExceptionFinction.HandleOtherExption(ec, null);
            }
            finally
            {
            }

        }

        #endregion

        #region 获取显示类型——显示数值或者百分比
        private void ckbShowWhat_CheckedChanged(object sender, EventArgs e)
        {
            // Rebinding resets the cursor, so the current row is saved and restored to keep the
            // user's place.
            int row = m_MoneyYear .Row ;
            m_MoneyYear.BindData (null );
            m_MoneyYear.Row = row;
        }

        #endregion


        #region 刷新数据

        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            int row=m_MoneyYear .Row ;
            m_MoneyYear.UpdateData(true, null, null);
            m_MoneyYear.Row = row;
        }
        #endregion

        #region 按级联次自动执行

        protected override void FuncCalcluteAll()
        {
            try
            {
                // The procedure name is sent as CommandType.Text, and any exception ends the
                // method silently.
                m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (Exception)
            {
                return;
            }


        }

        #endregion

        #region 设置项目级别值

        private void nupLevel_ValueChanged(object sender, EventArgs e)
        {
            // Caps the level at 5, the same upper bound as the control's Maximum.
            if (nupLevel.Value >= 5)
                this.nupLevel.Value = 5;
        }

        #endregion

        #region 权限设置

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Enabling the header panel also enables every control inside it: period, level, build
            // button and checkbox.
            this.pnltitle.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.pnltitle.Enabled = false;
        }
        #endregion

        #endregion



    }
}
