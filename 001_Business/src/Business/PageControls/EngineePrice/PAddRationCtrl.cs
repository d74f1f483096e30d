/*
 * Lets the user pick rations from three tabs (base rations grouped by chapter, append rations and
 * sub-prices) and attach the picked one to the price row currently selected in ThePriceGrid.
 * PAddRationCtrl_Load builds each tab's grid from ItemForm.m_PrjModule and hooks a double-click
 * handler to each grid. Each handler builds a GS_PriceRation_Insert command, runs it through the
 * module and reloads ThePriceRationGrid. The caller must assign ThePriceGrid and
 * ThePriceRationGrid before any double-click, because every handler reads the current row of the
 * first and refreshes the second.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Business.EngineePrice;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;
using C1.Win.C1FlexGrid;
using Business.Dialog.DlgInsertDetail;
using Crownwood.Magic.Controls;

namespace Business.PageControls.EngineePrice
{
    public class PAddRationCtrl : WaterCost.Ixtator.PageControls.PageControlBase
    {
        /// <summary>
        /// Static, so every instance of this control shares this chapter source and the ration
        /// source below; each Load points them at the current module again.
        /// </summary>
        static PrjRationChapter theChap = new PrjRationChapter();
        static PrjRation theRation = new PrjRation();
        private Crownwood.Magic.Controls.TabPage tabBaseRation;
        private Crownwood.Magic.Controls.TabPage tabSubPrice;
        private Crownwood.Magic.Controls.TabPage tabExtRation;
        private Crownwood.Magic.Controls.TabControl tabControl;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Grid that lists the rations attached to a price; each insert handler reloads it so the
        /// new row appears at once.
        /// </summary>
        public BaseGrid ThePriceRationGrid = null;
        /// <summary>
        /// Price grid whose current row supplies the PriceID of every insert.
        /// </summary>
        public BaseGrid ThePriceGrid = null;
        FoundationRationSelect ctrl = new FoundationRationSelect();
        AppendSelect appendCtrl = new AppendSelect();
        PrjAppend append = new PrjAppend();
        PrjSubPrice subPrice = new PrjSubPrice();
        SubpriceSelect subPriceSelect = new SubpriceSelect();
		public PAddRationCtrl ()
		{
			InitializeComponent ();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}
		#region 组件设计器生成的代码
		private void InitializeComponent() {
            this.tabControl = new Crownwood.Magic.Controls.TabControl();
            this.tabBaseRation = new Crownwood.Magic.Controls.TabPage();
            this.tabExtRation = new Crownwood.Magic.Controls.TabPage();
            this.tabSubPrice = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tabControl.Location = new System.Drawing.Point(0, 0);
            this.tabControl.Name = "tabControl";
            this.tabControl.PositionTop = true;
            this.tabControl.SelectedIndex = 0;
            this.tabControl.SelectedTab = tabBaseRation;
            this.tabControl.Size = new System.Drawing.Size(264, 456);
            this.tabControl.TabIndex = 0;
            this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] { this.tabBaseRation, this.tabExtRation, this.tabSubPrice });
            // 
            // tabBaseRation
            // 
            this.tabBaseRation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabBaseRation.Location = new System.Drawing.Point(0, 0);
            this.tabBaseRation.Name = "tabBaseRation";
            this.tabBaseRation.Size = new System.Drawing.Size(264, 431);
            this.tabBaseRation.TabIndex = 0;
            this.tabBaseRation.Title = "基础定额";
            // 
            // tabExtRation
            // 
            this.tabExtRation.Location = new System.Drawing.Point(0, 0);
            this.tabExtRation.Name = "tabExtRation";
            this.tabExtRation.Selected = false;
            this.tabExtRation.Size = new System.Drawing.Size(264, 431);
            this.tabExtRation.TabIndex = 2;
            this.tabExtRation.Title = "补充定额";
            // 
            // tabSubPrice
            // 
            this.tabSubPrice.Location = new System.Drawing.Point(0, 0);
            this.tabSubPrice.Name = "tabSubPrice";
            this.tabSubPrice.Selected = false;
            this.tabSubPrice.Size = new System.Drawing.Size(264, 431);
            this.tabSubPrice.TabIndex = 1;
            this.tabSubPrice.Title = "子单价";
            // 
            // PAddRationCtrl
            // 
            this.Controls.Add(this.tabControl);
            this.Name = "PAddRationCtrl";
            this.Size = new System.Drawing.Size(264, 456);
            this.Load += new System.EventHandler(this.PAddRationCtrl_Load);
            this.ResumeLayout(false);

		}
		#endregion



        private void PAddRationCtrl_Load(object sender, EventArgs e)
        {
            // The chapter tree and the detail grid each get the module before InitialBaseGrid, and
            // UpdateData loads rows before BindData shows them; each grid on the other two tabs
            // follows the same order.
            theChap.TheModule = ItemForm.m_PrjModule;
            ctrl.m_TreeChapter.InitialBaseGrid(null,theChap);
            ctrl.m_TreeChapter.UpdateData(true);
            ctrl.m_TreeChapter.AllowEditing = false;
            ctrl.m_GridDetail.AllowEditing = false;
            theRation.TheModule = ItemForm.m_PrjModule;
            ctrl.m_GridDetail.InitialBaseGrid(null, theRation);
            ctrl.m_GridDetail.UpdateData(true);
            ctrl.m_GridDetail.BindData();
            ctrl.m_TreeChapter.BindData();
           
            ctrl.RationSort = ItemForm.m_PrjModule.m_PrjProperty.TheGlobalRationSort;
            tabBaseRation.Controls.Add(ctrl);
            ctrl.m_GridDetail.DoubleClick += new EventHandler(m_GridDetail_DoubleClick);
            ctrl.Dock = DockStyle.Fill;

            append.TheModule = ItemForm.m_PrjModule;
            appendCtrl.m_GridAppend.InitialBaseGrid(null,append);
            appendCtrl.m_GridAppend.UpdateData(true);
            appendCtrl.m_GridAppend.GridName = this.Name + "补充定额";
            appendCtrl.m_GridAppend.BindData();
            appendCtrl.Dock = DockStyle.Fill;
            appendCtrl.m_GridAppend.AllowEditing = false;
            tabExtRation.Controls.Add(appendCtrl);
            appendCtrl.m_GridAppend.DoubleClick += new EventHandler(m_GridAppend_DoubleClick);

            subPrice.TheModule = ItemForm.m_PrjModule;
            subPriceSelect.m_GridSubprice.InitialBaseGrid(null,subPrice);
            subPriceSelect.m_GridSubprice.UpdateData(true);
            subPriceSelect.m_GridSubprice.BindData();
            subPriceSelect.m_GridSubprice.GridName = this.Name + "Subprice";
            subPriceSelect.m_GridSubprice.AllowEditing = false;
            subPriceSelect.Dock = DockStyle.Fill;
            tabSubPrice.Controls.Add(subPriceSelect);
            subPriceSelect.m_GridSubprice.DoubleClick += new EventHandler(m_GridSubprice_DoubleClick);
        }

        void m_GridDetail_DoubleClick(object sender, EventArgs e)
        {
            // Filled by OnRationDoubleClicked with one amount per returned DataRow, keyed by that
            // row.
            Hashtable ht = new Hashtable();
            try
            {
                DataTable dt = theRation.OnRationDoubleClicked(ctrl.m_GridDetail, ref ht);
                BaseGrid bgrid = ThePriceGrid;
                int prilID = int.Parse(bgrid[bgrid.Row, bgrid.ColFixed + PrjPriceCols.PriceID].ToString());
                // Returns without inserting when no rations were returned.
                if (dt.Rows.Count <= 0 || dt == null)
                    return;
                // Inserts one row per returned ration with Style 1 and SubPriceID 0, refreshing
                // the price-ration grid after each one. For example, RationSort 3, PriceID 12,
                // amount 2.5 and code A'1 give @Code='A''1', because single quotes are doubled
                // inside the quoted literal.
                for (int i = 0 ; i < dt.Rows.Count ; i++)
                {
                    int RationSort = int.Parse(dt.Rows[i][PrjRationCols.RationSort].ToString());
                    string Code = dt.Rows[i][PrjRationCols.RationCode].ToString();

                    //数据
                    DataRow row = dt.Rows[i];
                    decimal amount = decimal.Parse(ht[row].ToString());
                    string sqlCmd = "GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}";
                    sqlCmd = string.Format(sqlCmd,RationSort,prilID,amount,Code.Replace("'", "''"),0,1);
                    ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sqlCmd);
                    ThePriceRationGrid.UpdateData(true);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Adds the selected append ration with Amount fixed at 1, SubPriceID 0 and Style 2.
        /// RationSort comes from the price foundation's global ration sort, not from the row.
        /// Unlike the base-ration handler, this one has no try block, so parse or database errors
        /// reach the caller.
        /// </summary>
        void m_GridAppend_DoubleClick(object sender, EventArgs e)
        {
            BaseGrid b =  ThePriceGrid;
            int PriceID = int.Parse(b[b.Row, b.ColFixed + PrjPriceCols.PriceID].ToString());
            int RationSort=theRation.TheModule.m_prjPriceFoundation.TheGlobalRationSort.ID;
            string Code = appendCtrl.m_GridAppend[appendCtrl.m_GridAppend.Row, appendCtrl.m_GridAppend.ColFixed + PrjAppendCols.AppendRationCode].ToString();
            decimal Amount = 1;

            string strSqlCmd = "GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}";
            strSqlCmd = string.Format(strSqlCmd,RationSort,PriceID,Amount,Code.Replace("'", "''"),0,2);
            ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, strSqlCmd);
            this.ThePriceRationGrid.UpdateData(true);
        }

        void m_GridSubprice_DoubleClick(object sender, EventArgs e)
        {
            BaseGrid b = ThePriceGrid;
            int PriceID = int.Parse(b[b.Row, b.ColFixed + PrjPriceCols.PriceID].ToString());
            int RationSort = theRation.TheModule.m_prjPriceFoundation.TheGlobalRationSort.ID;
            string Code = subPriceSelect.m_GridSubprice[subPriceSelect.m_GridSubprice.Row, subPriceSelect.m_GridSubprice.ColFixed + PrjSubpriceCols.RationCode].ToString();
            decimal Amount = 1;
            object ID = subPriceSelect.m_GridSubprice[subPriceSelect.m_GridSubprice.Row, subPriceSelect.m_GridSubprice.ColFixed + PrjSubpriceCols.RationID];

            string strSqlCmd = "GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}";
            strSqlCmd = string.Format(strSqlCmd, RationSort, PriceID, Amount, Code.Replace("'", "''"), ID,4);
            ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, strSqlCmd);
            ThePriceRationGrid.UpdateData(true);
        }

        /// <summary>
        /// Reloads only the append-ration list when the page is selected; the base-ration and
        /// sub-price grids keep the rows loaded at Load.
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            appendCtrl.m_GridAppend.UpdateData(true);
            appendCtrl.m_GridAppend.BindData();
        }

        /// <summary>
        /// Reloads the sub-price list. FuncRefreshDataForSelected does not do this, so callers must
        /// invoke it when sub-prices change.
        /// </summary>
        public void RefreshSubprice()
        {
            subPriceSelect.m_GridSubprice.UpdateData(true);
            subPriceSelect.m_GridSubprice.BindData();
        }
    }
}
