/*
 * Builds the step page that lists foundation items in a tree grid and recalculates their prices.
 * LoadInitial binds the grid to the project's tree settings and foundation business object, then
 * adds a toolbar that also serves as the grid's context menu. DataFromSource2UI loads and binds
 * the rows. FuncCalcluteAll writes unit prices back to the database, then recomputes price
 * differences and totals. It uses the page's visible grid when the business object has one, and a
 * temporary grid otherwise.
 */
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using UI;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
    /// <summary>
    /// The base page class calls the protected overrides; the grid field is public so the owning
    /// step control can reach it.
    /// </summary>
    public class FoundationContro : PageControlBase
    {

        //与界面控制相关的代码

        private System.Windows.Forms.Panel panelMain;

        //定义DataGrid对象
        public BaseTree m_StepGYSFundation;

        private System.ComponentModel.IContainer components = null;

        public FoundationContro()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if ( disposing && components != null )
                components.Dispose();
            base.Dispose( disposing );
        }

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSFundation = new BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSFundation)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYSFundation);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(576, 448);
            this.panelMain.TabIndex = 0;
            // 
            // m_StepGYSFundation
            // 
            this.m_StepGYSFundation.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYSFundation.AutoResize = false;
            this.m_StepGYSFundation.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_StepGYSFundation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYSFundation.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYSFundation.ExtendLastCol = true;
            this.m_StepGYSFundation.GridCaption = "";
            this.m_StepGYSFundation.GridName = "";
            this.m_StepGYSFundation.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYSFundation.Name = "m_StepGYSFundation";
            this.m_StepGYSFundation.ParentGrid = null;
            this.m_StepGYSFundation.PrimaryKeyName = "";
            this.m_StepGYSFundation.Rows.DefaultSize = 18;
            this.m_StepGYSFundation.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_StepGYSFundation.ShowCursor = true;
            this.m_StepGYSFundation.Size = new System.Drawing.Size(576, 448);
            this.m_StepGYSFundation.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{" +
                "BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Co" +
                "ntrolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{" +
                "}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor" +
                ":Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark" +
                ",Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Contro" +
                "lDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;" +
                "}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Cont" +
                "rolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whit" +
                "e;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYSFundation.TabIndex = 9;
            this.m_StepGYSFundation.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYSFundation.UIElement = null;
            this.m_StepGYSFundation.UserData = null;
            this.m_StepGYSFundation.UserData2 = null;
            this.m_StepGYSFundation.UserData3 = null;
            this.m_StepGYSFundation.UserData4 = null;
            // 
            // FoundationContro
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "FoundationContro";
            this.Size = new System.Drawing.Size(576, 448);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSFundation)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        //对数据显示进行初始化的工作
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;

            // Binding the grid to m_PrjStepFundation links this page's grid to the object that
            // handles the toolbar clicks wired below.
            m_StepGYSFundation.InitialBaseGrid( m_ItemForm.m_PrjTreeSetting , m_ItemForm.m_PrjModule.m_PrjStepFundation );
            // The page name must be set before the next line, which builds GridName from it, e.g.
            // "StepGYS_Fundation".
            m_PageName = WaterCost.Enum.EnumPageName.StepGYS;
            m_StepGYSFundation.GridName = this.m_PageName + "_Fundation";
            m_StepGYSFundation.UIElement = new UIElement( ItemForm.c1CmdHolderItem );
            C1.Win.C1Command.C1ToolBar customToolBar;
            C1.Win.C1Command.C1CommandLink c1CommandLink;
            // The pipe-separated string names the standard commands passed to CustmerToolBar; the
            // two Excel commands are added to the returned bar afterwards.
            customToolBar = m_StepGYSFundation.UIElement.CustmerToolBar( "删除|同级插入|下级插入|上移|下移|升级|降级|汇总" );
            C1.Win.C1Command.C1Command cmd;
            cmd = new C1.Win.C1Command.C1Command();
            cmd.Text = "新建单价";
            cmd.Image = UI.UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
            c1CommandLink = new C1.Win.C1Command.C1CommandLink( cmd ); //与工具条按钮相关联的命令链接），系统提供的命令名字
            c1CommandLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            c1CommandLink.Delimiter = true;  //按钮上的分组线
            // Inserting at index 0 puts "新建单价" ahead of the standard buttons, while "导入" below is
            // appended at the end.
            customToolBar.CommandLinks.Insert( 0 , c1CommandLink ); //插入
            cmd.Click += new C1.Win.C1Command.ClickEventHandler( m_ItemForm.m_PrjModule.m_PrjStepFundation.NewPriceExcel_Click );
            //
            cmd = new C1.Win.C1Command.C1Command();
            cmd.Text = "导入";
            cmd.Image = UI.UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
            c1CommandLink = new C1.Win.C1Command.C1CommandLink( cmd ); //与工具条按钮相关联的命令链接），系统提供的命令名字
            c1CommandLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            c1CommandLink.Delimiter = true;  //按钮上的分组线
            customToolBar.CommandLinks.Add( c1CommandLink ); //插入
            cmd.Click += new C1.Win.C1Command.ClickEventHandler( m_ItemForm.m_PrjModule.m_PrjStepFundation.ImportExcel_Click );
            this.Controls.Add( customToolBar );
            customToolBar.Dock = DockStyle.Top;
            // The same toolbar is kept in UserData4 and used as the grid's context menu, so both
            // show the same commands.
            m_StepGYSFundation.UserData4 = customToolBar;
            m_StepGYSFundation.GridContextMenu = customToolBar;
            Cursor.Current = Cursors.Default;
        }

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            // Loads the rows for the foundation list type and then binds them; refresh below
            // reloads with no list type.
            m_StepGYSFundation.UpdateData( true , Business.Static.EngineeListType.Foundation , null );
            m_StepGYSFundation.BindData( null );
            Cursor.Current = Cursors.Default;
        }

        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();
            // UserData must hold the owning StepGYSControl, or the cast throws
            // InvalidCastException.
            StepGYSControl stepGysControl = (StepGYSControl) this.UserData;
            stepGysControl.ComposeMode = false;
            // The price-type combo is left with one entry, the construction price, and it is
            // selected.
            stepGysControl.comboBox1.Items.Clear();
            stepGysControl.comboBox1.Items.Add( Business.Static.PriceType.ConstructPrice );
            stepGysControl.comboBox1.SelectedIndex = 0;
        }

        /// <summary>
        /// 刷新用户打开节当前选择页面的数据
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            this.m_StepGYSFundation.UpdateData( true , null , null );
        }

        protected override void FuncCalcluteAll()
        {
            // Sets each item's price to its linked price divided by the unit factor from
            // FUN_GetUnitPreNum, rounded to two decimals. For example, 250 with a factor of 100
            // stores 2.50. Rows with no matching priceid are not touched.
            string sql =
                "update  a set a.price= " +
                " cast ( " +
                "  b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) ) " +
                "  from " +
                " Projtable  A, projPrice B " +
                "where a.priceid=b.priceid";
            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);

            // When the business object has no grid, a temporary tree and a new PrjStepFundation
            // are loaded from the same module so that differences and totals can still be
            // computed.
            if( this.ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid == null )
            {
                BaseTree bt = new BaseTree();
                Business.PrjStepGys.PrjStepFundation psf = new Business.PrjStepGys.PrjStepFundation();
                // TheModule must be set before InitialBaseGrid so that the new object reads the
                // current project.
                psf.TheModule = this.m_ItemForm.m_PrjModule;
                bt.InitialBaseGrid( null , psf );
                bt.UpdateData( true , Business.Static.EngineeListType.Foundation , null );
                bt.BindData( null );

                if( this.m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice == true )
                {
                    // With price limiting on, price differences are set first and the grid is
                    // reloaded so that the totals read them.
                    psf.SetPriceDiff( 1 );
                    bt.UpdateData( true , Business.Static.EngineeListType.Foundation , null );
                }
                // Moves the current row to the first data row, below the fixed header rows, before
                // totalling.
                bt.Row = bt.Rows.Fixed;
                psf.AggreteAllTotalNode();
            }
            else
            {
                if( this.ItemForm.m_PrjModule.m_PrjProperty.LimitPrice == true )
                {
                    this.ItemForm.m_PrjModule.m_PrjStepFundation.SetPriceDiff( 1 );
                }
                this.ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.UpdateData( true , null , null );
                // Same order as the standalone branch: price difference, reload, cursor reset,
                // then totals; the shown grid is reloaded even without the limit, so the totals
                // read the prices updated above.
                this.ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.Rows.Fixed;
                this.ItemForm.m_PrjModule.m_PrjStepFundation.AggreteAllTotalNode();
                // Moves focus to the recalculated grid.
                this.ActiveControl = this.ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid;
            }
        }
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A new one-element array is returned on each call, holding the page's only grid.
                BaseGrid[] ret = new BaseGrid[1];
                ret[ 0 ] = m_StepGYSFundation;
                return ret;
            }
        }
    }
}
