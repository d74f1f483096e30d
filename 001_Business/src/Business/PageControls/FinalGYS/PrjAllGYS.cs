/*
 * Shows the project's total estimate in a grid, with a header panel of five inputs: a
 * manual-interest checkbox and four percentage boxes. Any change to an input calls
 * UpdateData(false), which reaches DataFromUI2Source. That method parses all five values into the
 * shared info object and submits them as one modified row. DataFromSource2UI goes the other way,
 * reading every value before writing any box. FuncCalcluteAll recomputes the final amounts and
 * reloads the grid while keeping the cursor row. Edit permission enables or disables the header
 * panel as a whole.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using Business.Function;
using Business.prjfinalGYS;
using VbLibrary;
using WaterCost.Enum;

using WaterCost.Ixtator.PageControls;
namespace Business.PageControls.FinalGYS
{
    public class PrjAllGYS : PageControlBase
    {
        private Panel pnltitle;
        private Panel pnlMain;
        private WaterCost.Ixtator.BaseGrid m_AllGYS;
        private Label lblAllGys;
        private VEditBox txtcaption;
        private Label lblCaption;
        private Label lblBankNum;
        private VEditBox txtbankNum;
        private CheckBox ckbByhand;
        private VEditBox txtPriceDiffFee;
        private Label label1;
        private VEditBox txtBaseFeeP;
        private Label label2;
        /// <summary>
        /// Resolved through ItemForm on every access, so it always reflects the info object the
        /// project module currently holds.
        /// </summary>
        private PrjAllGysinfor m_prjMoneyFinalInfor
        {
            get { return ItemForm.m_PrjModule.m_PrjMoneyFinalInfor; }
        }


        private System.ComponentModel.Container components = null;

        /// <summary>
        /// specialIn must follow InitializeComponent because it attaches handlers to controls
        /// created there.
        /// </summary>
        public PrjAllGYS()
        {
            InitializeComponent();
            specialIn();
        }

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

        private void InitializeComponent()
        {
            this.pnltitle = new System.Windows.Forms.Panel();
            this.txtPriceDiffFee = new VbLibrary.VEditBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtBaseFeeP = new VbLibrary.VEditBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtbankNum = new VbLibrary.VEditBox();
            this.lblCaption = new System.Windows.Forms.Label();
            this.txtcaption = new VbLibrary.VEditBox();
            this.lblAllGys = new System.Windows.Forms.Label();
            this.lblBankNum = new System.Windows.Forms.Label();
            this.ckbByhand = new System.Windows.Forms.CheckBox();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_AllGYS = new WaterCost.Ixtator.BaseGrid();
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_AllGYS)).BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.txtPriceDiffFee);
            this.pnltitle.Controls.Add(this.label1);
            this.pnltitle.Controls.Add(this.txtBaseFeeP);
            this.pnltitle.Controls.Add(this.label2);
            this.pnltitle.Controls.Add(this.txtbankNum);
            this.pnltitle.Controls.Add(this.lblCaption);
            this.pnltitle.Controls.Add(this.txtcaption);
            this.pnltitle.Controls.Add(this.lblAllGys);
            this.pnltitle.Controls.Add(this.lblBankNum);
            this.pnltitle.Controls.Add(this.ckbByhand);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(824, 40);
            this.pnltitle.TabIndex = 8;
            // 
            // txtPriceDiffFee
            // 
            this.txtPriceDiffFee.Location = new System.Drawing.Point(288, 8);
            this.txtPriceDiffFee.Name = "txtPriceDiffFee";
            this.txtPriceDiffFee.Size = new System.Drawing.Size(64, 21);
            this.txtPriceDiffFee.TabIndex = 14;
            this.txtPriceDiffFee.Text = "";
            this.txtPriceDiffFee.XKey = "";
            this.txtPriceDiffFee.XRowIndex = 0;
            // 
            // label1
            // 
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(96, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 48);
            this.label1.TabIndex = 12;
            this.label1.Text = "基本预备费率(%):";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtBaseFeeP
            // 
            this.txtBaseFeeP.Location = new System.Drawing.Point(160, 8);
            this.txtBaseFeeP.Name = "txtBaseFeeP";
            this.txtBaseFeeP.Size = new System.Drawing.Size(64, 21);
            this.txtBaseFeeP.TabIndex = 11;
            this.txtBaseFeeP.Text = "";
            this.txtBaseFeeP.XKey = "";
            this.txtBaseFeeP.XRowIndex = 0;
            // 
            // label2
            // 
            this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label2.Location = new System.Drawing.Point(232, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(48, 48);
            this.label2.TabIndex = 13;
            this.label2.Text = "年物价指数(%):";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtbankNum
            // 
            this.txtbankNum.Location = new System.Drawing.Point(576, 8);
            this.txtbankNum.Name = "txtbankNum";
            this.txtbankNum.Size = new System.Drawing.Size(56, 21);
            this.txtbankNum.TabIndex = 5;
            this.txtbankNum.Text = "";
            this.txtbankNum.XKey = "";
            this.txtbankNum.XRowIndex = 0;
            // 
            // lblCaption
            // 
            this.lblCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblCaption.Location = new System.Drawing.Point(368, 8);
            this.lblCaption.Name = "lblCaption";
            this.lblCaption.Size = new System.Drawing.Size(56, 48);
            this.lblCaption.TabIndex = 3;
            this.lblCaption.Text = "资本金比例(%):";
            this.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtcaption
            // 
            this.txtcaption.Location = new System.Drawing.Point(432, 8);
            this.txtcaption.Name = "txtcaption";
            this.txtcaption.Size = new System.Drawing.Size(56, 21);
            this.txtcaption.TabIndex = 2;
            this.txtcaption.Text = "";
            this.txtcaption.XKey = "";
            this.txtcaption.XRowIndex = 0;
            // 
            // lblAllGys
            // 
            this.lblAllGys.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblAllGys.Location = new System.Drawing.Point(8, 15);
            this.lblAllGys.Name = "lblAllGys";
            this.lblAllGys.Size = new System.Drawing.Size(100, 48);
            this.lblAllGys.TabIndex = 1;
            this.lblAllGys.Text = "工程总概算:";
            this.lblAllGys.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblBankNum
            // 
            this.lblBankNum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblBankNum.Location = new System.Drawing.Point(504, 8);
            this.lblBankNum.Name = "lblBankNum";
            this.lblBankNum.Size = new System.Drawing.Size(64, 48);
            this.lblBankNum.TabIndex = 4;
            this.lblBankNum.Text = "建设期贷款利率(%):";
            this.lblBankNum.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ckbByhand
            // 
            this.ckbByhand.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbByhand.Location = new System.Drawing.Point(640, 8);
            this.ckbByhand.Name = "ckbByhand";
            this.ckbByhand.TabIndex = 10;
            this.ckbByhand.Text = "手填利息";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_AllGYS);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 40);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(824, 368);
            this.pnlMain.TabIndex = 9;
            // 
            // m_AllGYS
            // 
            this.m_AllGYS.AutoResize = false;
            this.m_AllGYS.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
    "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixe" +
    "d:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_AllGYS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AllGYS.ExtendLastCol = true;
            this.m_AllGYS.GridCaption = "";
            this.m_AllGYS.GridName = "";
            this.m_AllGYS.Location = new System.Drawing.Point(0, 0);
            this.m_AllGYS.Name = "m_AllGYS";
            this.m_AllGYS.ParentGrid = null;
            this.m_AllGYS.PrimaryKeyName = "";
            this.m_AllGYS.Rows.DefaultSize = 18;
            this.m_AllGYS.ShowCursor = true;
            this.m_AllGYS.Size = new System.Drawing.Size(824, 368);
            this.m_AllGYS.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
    "\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
    "\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
    "\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}" +
    "\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_AllGYS.TabIndex = 4;
            this.m_AllGYS.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_AllGYS.UIElement = null;
            this.m_AllGYS.UserData = null;
            this.m_AllGYS.UserData2 = null;
            this.m_AllGYS.UserData3 = null;
            this.m_AllGYS.UserData4 = null;
            // 
            // PrjAllGYS
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjAllGYS";
            this.Size = new System.Drawing.Size(824, 408);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_AllGYS)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();
            //网格初始化处理20051212
            this.m_AllGYS.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_prjMoneyFinal);
            m_PageName = EnumPageName.FinalGYS;
            // The grid name is set after InitialBaseGrid and before the first UpdateData, giving
            // "FinalGYS_MoneyFinal" when the page name prints that way.
            m_AllGYS.GridName = this.m_PageName + "_MoneyFinal";
            m_AllGYS.UpdateData(true, null, null);
            Control[] arrControls ={ckbByhand, txtbankNum, txtcaption, txtBaseFeeP, txtPriceDiffFee};
            // The grid keeps the five header inputs in UserData4, in the order checkbox, bank
            // rate, capital share, base fee rate, price index.
            this.m_AllGYS.UserData4 = arrControls;
            this.m_prjMoneyFinalInfor.UpdateData(false, null, null);
            Cursor.Current = Cursors.Default;
        }
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            // Writing these values raises TextChanged and CheckedChanged, which call
            // UpdateData(false) and write the boxes back to the source, so every value is read
            // from the source before the first one is written.
            bool byhand = m_prjMoneyFinalInfor.GYSByhand;
            decimal bankNum = m_prjMoneyFinalInfor.GYSbankNum, caption = m_prjMoneyFinalInfor.GYScaption, baseFeeP = m_prjMoneyFinalInfor.baseFeeP, priceDiffFee = m_prjMoneyFinalInfor.PriceDiffFee;
            this.ckbByhand.Checked = byhand;
            this.txtbankNum.Text = bankNum.ToString();
            this.txtcaption.Text = caption.ToString();
            this.txtBaseFeeP.Text = baseFeeP.ToString();
            this.txtPriceDiffFee.Text = priceDiffFee.ToString();
            base.DataFromSource2UI();
            Cursor.Current = Cursors.Default;
        }
        protected override void DataFromUI2Source()
        {
            try
            {
                //给实体赋值
                m_prjMoneyFinalInfor.GYSByhand = this.ckbByhand.Checked;
                // decimal.Parse throws on empty or non-numeric text, such as a box the user has
                // just cleared. The catch then reports the error, and fields already assigned keep
                // their new values, but no row is submitted.
                m_prjMoneyFinalInfor.GYSbankNum = decimal.Parse(this.txtbankNum.Text);
                m_prjMoneyFinalInfor.GYScaption = decimal.Parse(this.txtcaption.Text);
                //20051210添加
                m_prjMoneyFinalInfor.baseFeeP = decimal.Parse(this.txtBaseFeeP.Text);
                m_prjMoneyFinalInfor.PriceDiffFee = decimal.Parse(this.txtPriceDiffFee.Text);
                // The new row is filled but never added to the table; it carries the five values
                // into UpdateData flagged as Modified.
                DataRow curRow = m_prjMoneyFinalInfor.m_DataSet.Tables[0].NewRow();
                curRow["CaptionPercent"] = m_prjMoneyFinalInfor.GYScaption;
                curRow["BankMoneyPercent"] = m_prjMoneyFinalInfor.GYSbankNum;
                curRow["IsByhand"] = m_prjMoneyFinalInfor.GYSByhand;
                //20051210添加
                curRow["baseFeeP"] = m_prjMoneyFinalInfor.baseFeeP;
                curRow["PriceDiffFee"] = m_prjMoneyFinalInfor.PriceDiffFee;

                m_prjMoneyFinalInfor.UpdateData(true, curRow, DataRowState.Modified);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {
            }
        }
        /// <summary>
        /// All five inputs share one handler, so a single keystroke or toggle writes all five
        /// values back.
        /// </summary>
        private void specialIn()
        {
            txtcaption.TextChanged += new EventHandler(txtcaption_TextChanged);
            txtbankNum.TextChanged += new EventHandler(txtcaption_TextChanged);
            ckbByhand.CheckedChanged += new EventHandler(txtcaption_TextChanged);
            txtBaseFeeP.TextChanged += new EventHandler(txtcaption_TextChanged);
            txtPriceDiffFee.TextChanged += new EventHandler(txtcaption_TextChanged);
        }
        private void txtcaption_TextChanged(object sender, EventArgs e)
        {
            UpdateData(false);
        }
        protected override void FuncCalcluteAll()
        {
            try
            {
                // Reloading the grid can move the cursor, so the selected row is saved first and
                // restored afterwards. Any exception from the computation is swallowed, which
                // leaves the grid as it was.
                int rowIndex =  m_AllGYS.Row;

                m_ItemForm.m_PrjModule.m_prjMoneyFinal.ComputEnd();

                m_AllGYS.UpdateData(true, null, null);
                m_AllGYS.Row = rowIndex;
            }
            catch (Exception)
            {
            }
        }
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Enabling the panel also enables all five header inputs; disabling it locks them.
            pnltitle.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            pnltitle.Enabled = false;
        }
    }
}
