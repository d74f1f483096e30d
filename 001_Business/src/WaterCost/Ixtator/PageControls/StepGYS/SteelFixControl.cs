/*
 * Hosts the steel pipe price-fix page: a BaseTree grid bound to the project module's steel fix
 * business object, with a toolbar docked above it. LoadInitial binds the grid to that object and
 * wires the toolbar buttons to its handlers; DataFromSource2UI then loads and binds the SteelFix
 * rows. PurviewAuthentication resets the price combo of the StepGYSControl held in UserData and
 * rebuilds the drive-fee submenu from cmdDriveFees. FuncCalcluteAll recomputes prices in the
 * database and rolls the totals up, using a temporary grid when the business object has none.
 */
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Command;
using WaterCost.Enum;
using C1.Win.C1FlexGrid;
using UI;
using Business.Static;
 
namespace WaterCost.Ixtator.PageControls.StepGYS
{
	/// <summary>
	/// 钢管子目录统计
	/// </summary>
	public class SteelFixControl : PageControlBase
	{
		private System.Windows.Forms.Panel panelMain;
		/// <summary>
		/// 钢管价格修正
		/// </summary>
		public WaterCost.Ixtator.BaseTree m_StepGYSSteelFix;
		private System.ComponentModel.Container components = null;
       
		/// <summary>
		/// Commands for the drive-fee submenu; cmd_Click casts each one's UserData to a DataRow.
		/// While null, InsertDriveFeeManu leaves the submenu untouched.
		/// </summary>
		public System.Collections.ArrayList cmdDriveFees=null;
		public SteelFixControl()
		{
		
			InitializeComponent();

		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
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
			this.panelMain = new System.Windows.Forms.Panel();
			this.m_StepGYSSteelFix = new WaterCost.Ixtator.BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSSteelFix)).BeginInit();
			this.SuspendLayout();
			// 
			// panelMain
			// 
			this.panelMain.Controls.Add(this.m_StepGYSSteelFix);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(592, 424);
			this.panelMain.TabIndex = 0;
			// 
			// m_StepGYSSteelFix
			// 
			this.m_StepGYSSteelFix.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSSteelFix.AutoResize = false;
			this.m_StepGYSSteelFix.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
				";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSSteelFix.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSSteelFix.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSSteelFix.ExtendLastCol = true;
			this.m_StepGYSSteelFix.GridName = "";
			this.m_StepGYSSteelFix.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSSteelFix.Name = "m_StepGYSSteelFix";
			this.m_StepGYSSteelFix.ParentGrid = null;
			this.m_StepGYSSteelFix.PrimaryKeyName = "";
			this.m_StepGYSSteelFix.Rows.DefaultSize = 18;
			this.m_StepGYSSteelFix.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_StepGYSSteelFix.ShowCursor = true;
			this.m_StepGYSSteelFix.Size = new System.Drawing.Size(592, 424);
			this.m_StepGYSSteelFix.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Bac" +
				"kColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
				"{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;" +
				"}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
				"\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;" +
				"ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal" +
				"2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDar" +
				"k;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
				"al5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_StepGYSSteelFix.TabIndex = 10;
			this.m_StepGYSSteelFix.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSSteelFix.UIElement = null;
			this.m_StepGYSSteelFix.UserData = null;
			this.m_StepGYSSteelFix.UserData2 = null;
			this.m_StepGYSSteelFix.UserData3 = null;
			this.m_StepGYSSteelFix.UserData4 = null;
			// 
			// SteelFixControl
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "SteelFixControl";
			this.Size = new System.Drawing.Size(592, 424);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSSteelFix)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current=Cursors.WaitCursor;
			// Binds the grid to the module's steel fix business object, whose handlers the two
			// buttons added below call.
			this.m_StepGYSSteelFix.InitialBaseGrid(this.m_ItemForm.m_PrjTreeSetting,this.m_ItemForm.m_PrjModule.m_PrjStepStellFix);

			this.m_PageName=EnumPageName.StepGYSStellFix;
			// The enum name plus the suffix gives "StepGYSStellFix_StellFix".
			this.m_StepGYSSteelFix.GridName=this.m_PageName+"_StellFix";
				
			this.m_StepGYSSteelFix.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
			// The button inserted at index 0 comes before these named commands, and the one
			// appended later comes after them.
			C1ToolBar tb=this.m_StepGYSSteelFix.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|汇总|运杂费");
			{
				C1Command cmd=new	C1Command();
				cmd.Text="新建单价";
				cmd.Image=UIResource.ImageList.Images[UIResourceIndex.Excel];
		
				C1CommandLink y=new C1CommandLink(cmd);
				y.ButtonLook=		ButtonLookFlags.Image|ButtonLookFlags.Text;
				y.Delimiter=true;
				tb.CommandLinks.Insert(0,y);
				cmd.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepStellFix.NewPriceExcel_Click);
			}
			// One toolbar serves as both the grid's context menu and the strip docked at the top,
			// and is also kept in UserData4.
			this.m_StepGYSSteelFix.GridContextMenu=tb;
			this.m_StepGYSSteelFix.UserData4=tb;
			{
				C1Command cmd=new	C1Command();
				cmd.Text="导入";
				cmd.Image=UIResource.ImageList.Images[UIResourceIndex.Excel];
		
				C1CommandLink y=new C1CommandLink(cmd);
				y.ButtonLook=		ButtonLookFlags.Image|ButtonLookFlags.Text;
				y.Delimiter=true;
				tb.CommandLinks.Add(y);
				cmd.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepStellFix.ImportExcel_Click);
			}
			this.Controls.Add(tb);
			tb.Dock=DockStyle.Top;
			Cursor.Current=Cursors.Default;
		}
		 
		protected override void DataFromSource2UI()
		{
			Cursor.Current=Cursors.WaitCursor;
			this.m_StepGYSSteelFix.UpdateData(true,Business.Static.EngineeListType.SteelFix,null);
			this.m_StepGYSSteelFix.BindData(null);
			Cursor.Current=Cursors.Default; 
		}
		private void InsertDriveFeeManu()
		{
			if(this.cmdDriveFees==null)return ;
		  
			// Clearing first stops repeated calls from listing the same command twice.
			this.m_StepGYSSteelFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Clear();
			C1.Win.C1Command.ClickEventHandler newcmd=new C1.Win.C1Command.ClickEventHandler(cmd_Click);
			foreach(C1Command cmd in  this.cmdDriveFees)
			{
				C1.Win.C1Command.C1CommandLink y= new C1.Win.C1Command.C1CommandLink(cmd);
				this.m_StepGYSSteelFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Add(y);
				// Delegates on the same method and target compare equal, so removing before adding
				// leaves one subscription per command however often this runs.
				cmd.Click-= newcmd;
				cmd.Click+= newcmd;
			} 
		}
		private void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			C1.Win.C1Command.C1Command cmd=(C1.Win.C1Command.C1Command) sender;
			System.Data.DataRow dr=(System.Data.DataRow)cmd.UserData;
			this.m_ItemForm.m_PrjModule.m_PrjStepStellFix.SuitDriveFee(dr);
		 
		}
	 
		public override void PurviewAuthentication()
		{
			base.PurviewAuthentication ();
 
			// The cast throws if UserData holds any other type.
			StepGYSControl  step=(StepGYSControl)this.UserData;
			step.ComposeMode=false;
			step.comboBox1.Items.Clear();
			step.comboBox1.Items.Add(PriceType.InstallPrice);
			// InstallPrice is the only item, so index 0 selects it.
			step.comboBox1.SelectedIndex=0;
 
 			// Runs before InsertDriveFeeManu, which builds the submenu from cmdDriveFees.
 			this.ItemForm.ctrlStepGYS.UpdateDriveFeeCommand();
 
			this.InsertDriveFeeManu();
		}
		/// <summary>
		/// 刷新活动单元格所在行
		/// </summary>
		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected ();
			this.m_StepGYSSteelFix.UpdateData(true,null,null);
		
		}

		/// <summary>
		/// 计算清单的所有单价
		/// </summary>
		protected override void FuncCalcluteAll()
		{
			// Each row's price becomes the linked price divided by the unit function's result,
			// cast to two decimals; for example 1234.5 with a result of 1000 gives 1.23.
			string strsql="update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   from  Projtable  A, projPrice B where a.priceid=b.priceid" ;
 			m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,strsql); 
			// With no grid attached, a throwaway grid and business object on the same module load
			// the data so the roll-up can still run.
			if(this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid==null)
			{
				WaterCost.Ixtator.BaseTree grid=new WaterCost.Ixtator.BaseTree();
				Business.PrjStepGys.PrjStepSteelFix prj=new Business.PrjStepGys.PrjStepSteelFix();
				prj.TheModule =this.m_ItemForm.m_PrjModule;

				grid.InitialBaseGrid(null,prj);
				grid.UpdateData(true,Business.Static.EngineeListType.SteelFix,null);
				grid.BindData(null);

				if(m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
				{
					// The prices are reloaded after this so the grid shows the adjusted values.
					prj.SetPriceDiff(3);
					grid.UpdateData(true,Business.Static.EngineeListType.SteelFix,null);
				}
				// Rows.Fixed counts the header rows, so this selects the first data row.
				grid.Row =  grid.Rows.Fixed;
		
				prj.AggreteAllTotalNode ();
			}
			else
			{
				if(m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
				{
					this.ItemForm.m_PrjModule.m_PrjStepStellFix.SetPriceDiff(3);
				}
				// Reloaded in any case, so the roll-up reads the prices updated above.
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.UpdateData(true,null,null);
				
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.Row =  this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.Rows.Fixed;
		
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.AggreteAllTotalNode ();
				// Puts focus on the business object's grid after the roll-up.
				this.ActiveControl= this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid ;
			}
 
		}
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The page exposes its single grid.
				BaseGrid[] bg=new BaseGrid[1];

				bg[0]=( BaseGrid)this.m_StepGYSSteelFix;

				return bg;
			}
		}
	}
}
