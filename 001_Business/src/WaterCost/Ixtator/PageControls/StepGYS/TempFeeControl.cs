/*
 * Shows the temporary-works unit-price list as one BaseTree grid docked in a panel and backed by
 * the module's m_PrjStepTempFee. LoadInitial binds the grid to that object and builds a toolbar
 * whose new-price and import buttons call handlers on it; DataFromSource2UI then loads the rows
 * for EngineeListType.TempFee. PurviewAuthentication narrows the parent StepGYSControl's combo box
 * to construction and installation prices. FuncCalcluteAll recomputes every project price in the
 * database and then re-aggregates the totals, building a grid that is never added to the form when
 * m_PrjStepTempFee has none yet.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


using VbLibrary.DataLayer;
using C1.Win.C1FlexGrid;
using Business;
using Business.Static;
using Business.PrjStepGys;
using UI;

namespace WaterCost.Ixtator.PageControls.StepGYS
{
	/// <summary>
	/// 临时工程单价  
	/// </summary>
	public class TempFeeControl : PageControlBase
	{
		private System.Windows.Forms.Panel panelMain;
		public BaseTree  m_StepGYSStellFix;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public TempFeeControl()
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

		#region Component Designer generated code
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			
			this.panelMain = new System.Windows.Forms.Panel();
			this.m_StepGYSStellFix = new WaterCost.Ixtator.BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSStellFix)).BeginInit();
			this.SuspendLayout();
			// 
			// panelMain
			// 
			this.panelMain.Controls.Add(this.m_StepGYSStellFix);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(488, 384);
			this.panelMain.TabIndex = 0;
			// 
			// m_StepGYSStellFix
			// 
			this.m_StepGYSStellFix.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSStellFix.AutoResize = false;
			this.m_StepGYSStellFix.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSStellFix.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSStellFix.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSStellFix.ExtendLastCol = true;
			this.m_StepGYSStellFix.GridName = "";
			this.m_StepGYSStellFix.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSStellFix.Name = "m_StepGYSStellFix";
			this.m_StepGYSStellFix.ParentGrid = null;
			this.m_StepGYSStellFix.PrimaryKeyName = "";
			this.m_StepGYSStellFix.Rows.DefaultSize = 18;
			this.m_StepGYSStellFix.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_StepGYSStellFix.ShowCursor = true;
			this.m_StepGYSStellFix.Size = new System.Drawing.Size(488, 384);
			this.m_StepGYSStellFix.StyleInfo = @"Normal{Font:宋体, 12world;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
				"Dark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor" +
				"{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	New" +
				"Row{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTota" +
				"l{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	S" +
				"ubtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDar" +
				"kDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subt" +
				"otal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDark" +
				"Dark;ForeColor:White;}	";
			this.m_StepGYSStellFix.TabIndex = 10;
			this.m_StepGYSStellFix.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSStellFix.UIElement = null;
			this.m_StepGYSStellFix.UserData = null;
			this.m_StepGYSStellFix.UserData2 = null;
			this.m_StepGYSStellFix.UserData3 = null;
			this.m_StepGYSStellFix.UserData4 = null;
			// 
			// TempFeeControl
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "TempFeeControl";
			this.Size = new System.Drawing.Size(488, 384);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSStellFix)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Order matters here: InitialBaseGrid wires the grid to m_PrjStepTempFee first, and
		/// m_PageName must be set before GridName, which is built from it plus '_Fundation'.
		/// </summary>
		protected override void LoadInitial()
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			//初始化表格
			this.m_StepGYSStellFix.InitialBaseGrid( this.m_ItemForm.m_PrjTreeSetting, 
				this.m_ItemForm.m_PrjModule.m_PrjStepTempFee );
			
			m_PageName = WaterCost.Enum.EnumPageName.StepGYSTempFee;

			this.m_StepGYSStellFix.GridName = this.m_PageName + "_Fundation";
			this.m_StepGYSStellFix.UIElement = new UI.UIElement( this.ItemForm.c1CmdHolderItem );
			
			// The toolbar is made from eight pipe-separated command labels. The new-price button
			// is inserted at index 0 so it comes first, and the import button is appended after
			// the eight.
			C1.Win.C1Command.C1ToolBar commandBaseAll = 
				this.m_StepGYSStellFix.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|汇总");
			 


			//增加建新单价
			C1.Win.C1Command.C1Command cmdNewPrice = new C1.Win.C1Command.C1Command();
			cmdNewPrice.Text = "新建单价";
			cmdNewPrice.Image  = (System.Drawing.Image)UI.UIResource.ImageList.Images[ UI.UIResourceIndex.Excel ];
			C1.Win.C1Command.C1CommandLink comm = new C1.Win.C1Command.C1CommandLink(cmdNewPrice);
			comm.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image ;
			comm.Delimiter = true;
			commandBaseAll.CommandLinks.Insert( 0, comm );
			cmdNewPrice.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepTempFee.NewPriceExcel_Click);
			
			//增加导入
			C1.Win.C1Command.C1Command cmdImport = new C1.Win.C1Command.C1Command();
			cmdImport.Text = "导入";
			cmdImport.Image  = (System.Drawing.Image)UI.UIResource.ImageList.Images[ UI.UIResourceIndex.Excel ];
			comm =  new C1.Win.C1Command.C1CommandLink(cmdImport);
			comm.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			comm.Delimiter = true;
			commandBaseAll.CommandLinks.Add( comm );
			cmdImport.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepTempFee.ImportExcel_Click);
			 

			// The same toolbar is docked at the top of this control, used as the grid's context
			// menu and kept in UserData4.
			this.Controls.Add( commandBaseAll );
			commandBaseAll.Dock = DockStyle.Top;
			this.m_StepGYSStellFix.GridContextMenu = commandBaseAll;
			this.m_StepGYSStellFix.UserData4 = commandBaseAll;


			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		/// <summary>
		/// Reloads the grid with the TempFee list type (4) and then binds it.
		/// </summary>
		protected override void DataFromSource2UI()
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			this.m_StepGYSStellFix.UpdateData(true, Business.Static.EngineeListType.TempFee);
			this.m_StepGYSStellFix.BindData( null );
			
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// UserData is hard-cast to StepGYSControl, so a different type throws InvalidCastException
		/// and null fails on the next line. ComposeMode is switched off, and the combo then offers
		/// only construction and installation, with index 0 selecting construction.
		/// </summary>
		public override void PurviewAuthentication()
		{
			base.PurviewAuthentication();
			this.m_StepGYSStellFix.Invalidate();	//重绘一次表格

			StepGYSControl cont = (StepGYSControl) this.UserData;
			cont.ComposeMode = false;
			cont.comboBox1.Items.Clear();

			cont.comboBox1.Items.Add( Business.Static.PriceType.ConstructPrice );
			cont.comboBox1.Items.Add( Business.Static.PriceType.InstallPrice );
			cont.comboBox1.SelectedIndex = 0;//默认为建筑工程
		}
		/// <summary>
		/// Refreshes without the TempFee argument that DataFromSource2UI passes.
		/// </summary>
		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected();

			this.m_StepGYSStellFix.UpdateData(true);
		}

		protected override void FuncCalcluteAll ()
		{
			// Updates every Projtable row joined to projPrice on priceid. The price is divided by
			// what FUN_GetUnitPreNum returns for the unit and cast to numeric(19,2), which rounds
			// to two decimals; with a divisor of 1, 12.345 becomes 12.35.
			string sqlString = @"update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   from  Projtable  A, projPrice B where a.priceid=b.priceid";
			this.m_ItemForm.m_PrjModule.ExecuteNonQuery ( System.Data.CommandType.Text, sqlString );


			//打开进度												
			if ( this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid == null )
			{
				//未打开过该单位
				BaseTree baseTreeTempFee = new BaseTree();
				// No grid exists yet, so a fresh PrjStepTempFee on this module and an unattached
				// BaseTree are built and loaded with the TempFee rows before the totals are
				// computed.
				PrjStepTempFee sFee = new PrjStepTempFee();
				sFee.TheModule = this.m_ItemForm.m_PrjModule;
				baseTreeTempFee.InitialBaseGrid(null, sFee );
				baseTreeTempFee.UpdateData( true, Business.Static.EngineeListType.TempFee );									
				baseTreeTempFee.BindData( null );
												
				// When LimitPrice is on, SetPriceDiff runs and the tree is reloaded so it holds
				// the changed prices.
				if ( m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
				{
					//更新限价后价格
					sFee.SetPriceDiff ( 4 ); //4、8            
					baseTreeTempFee.UpdateData ( true, EngineeListType.TempFee );									
				}
				// Rows.Fixed is the index of the first row after the header rows, so the cursor
				// sits on the first data row before AggreteAllTotalNode runs.
				baseTreeTempFee.Row = baseTreeTempFee.Rows.Fixed;
				sFee.AggreteAllTotalNode();

			}
			else
			{
				if ( m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
				{
					//更新限价后价格
					this.ItemForm.m_PrjModule.m_PrjStepTempFee.SetPriceDiff( 4 ); //4、8            
				}	
				// Reloaded in any case, so the totals read the prices updated above.
				this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.UpdateData( true );									
								
				// As in the other branch, the first data row is selected before aggregating, and
				// focus then moves to the module's grid.
				this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.Rows.Fixed;
				this.ItemForm.m_PrjModule.m_PrjStepTempFee.AggreteAllTotalNode();
				this.ActiveControl = this.ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid;
			}	

		}

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Returns a new one-element array on each read.
				return new BaseGrid[]{ this.m_StepGYSStellFix};
			}
		}
	
	}
}
