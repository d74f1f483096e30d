/*
 * A page control with three tabs over one project module: electricity price (parameter grid,
 * diesel-engine grid, total-fee box and manual checkbox), water price (category tree, parameter
 * grid, pump grid) and wind price (category tree, parameter grid, compressor grid, pump grid).
 * LoadInitial binds every grid or tree to its module table and gives each one a toolbar that also
 * serves as its context menu. DataFromSource2UI reloads and binds the top-level grids and trees.
 * DataFromUI2Source writes the checkbox state and the typed total back to the electricity tree
 * object. The checkbox decides whether the total is typed by hand or copied from the parameter
 * grid.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;
using C1.Win.C1Command;
using Business;
using Business.PrjDfShui;
using Business.Function;
using System.Data.OleDb;
using C1.Win.C1FlexGrid;


namespace WaterCost.Ixtator.PageControls.PDFSCalCtrl
{
    /// <summary>
    /// PDFSCalCtrl 的摘要说明。
    /// </summary>
    public class PDFSCalCtrl : PageControlBase
    {
        private Crownwood.Magic.Controls.TabControl CrownWoodMain;
        private Crownwood.Magic.Controls.TabPage CrownWood_D;
        private Crownwood.Magic.Controls.TabPage CrownWood_F;
        private Crownwood.Magic.Controls.TabPage CrownWood_S;
        private System.Windows.Forms.Panel pnlDFS_DPar;
        public BaseGrid m_DPar_grid;
        public BaseGrid m_DMachine_grid; 
        private System.Windows.Forms.Panel pnlF;
        public BaseTree m_FCal_tree;
        private System.Windows.Forms.Splitter splitter2;
        private System.Windows.Forms.Panel pnlFpar;
        public BaseGrid m_FPar_grid;
        private System.Windows.Forms.Splitter splitter3;
        private System.Windows.Forms.Panel pnlF_MachineKYJ;
        public BaseGrid m_FMachineKYJ_grid;
        private System.Windows.Forms.Splitter splitter4;
        public BaseGrid m_FMachineSB_grid;
        private System.Windows.Forms.Splitter splitter5;
        private System.Windows.Forms.Panel pnlSTree;
        public BaseTree m_SCal_tree;
        private System.Windows.Forms.Panel pnlSPar;
        public BaseGrid m_SPar_grid;
        private System.Windows.Forms.Splitter splitter6;
        public BaseGrid m_SMachine_grid;
        private System.Windows.Forms.Panel pnlDMachine;
        private System.Windows.Forms.Panel pnlFSB;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnltopD;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox ckbIsbyhand;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblFtree;
        private System.Windows.Forms.Label lblFpar;
        private System.Windows.Forms.Label lblWindmachine;
        private System.Windows.Forms.Label lblWatermachine;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Panel pnlSSB;
        private VEditBox txtEndDnum;
        /// <summary>
        /// Reads through ItemForm.m_PrjModule on every access, so it only works once ItemForm and
        /// its module are set. It holds the manual flag and the total fee shared by the top-bar
        /// controls.
        /// </summary>
        private Business.PrjDfShui.PrjDnotgrid _PrjDtree
        {
            get
            {
                return this.ItemForm.m_PrjModule.m_PrjDTree;
            }
        }
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnRoot;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// SpecialInitial runs after InitializeComponent, so it can rely on every designer control
        /// already existing.
        /// </summary>
        public PDFSCalCtrl()
        {
            // 该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
            this.SpecialInitial();
        }

        // 释放所有正在使用的资源。
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here. The child controls are released
            // through base.Dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.CrownWoodMain = new Crownwood.Magic.Controls.TabControl();
            this.CrownWood_D = new Crownwood.Magic.Controls.TabPage();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlDMachine = new System.Windows.Forms.Panel();
            this.m_DMachine_grid = new BaseGrid();
            this.label3 = new System.Windows.Forms.Label();
            this.pnlDFS_DPar = new System.Windows.Forms.Panel();
            this.m_DPar_grid = new BaseGrid();
            this.pnltopD = new System.Windows.Forms.Panel();
            this.txtEndDnum = new VbLibrary.VEditBox();
            this.ckbIsbyhand = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.CrownWood_S = new Crownwood.Magic.Controls.TabPage();
            this.pnlSSB = new System.Windows.Forms.Panel();
            this.m_SMachine_grid = new BaseGrid();
            this.label6 = new System.Windows.Forms.Label();
            this.splitter6 = new System.Windows.Forms.Splitter();
            this.pnlSPar = new System.Windows.Forms.Panel();
            this.m_SPar_grid = new BaseGrid();
            this.label5 = new System.Windows.Forms.Label();
            this.splitter5 = new System.Windows.Forms.Splitter();
            this.pnlSTree = new System.Windows.Forms.Panel();
            this.m_SCal_tree = new BaseTree();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnRoot = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Label();
            this.CrownWood_F = new Crownwood.Magic.Controls.TabPage();
            this.pnlFSB = new System.Windows.Forms.Panel();
            this.m_FMachineSB_grid = new BaseGrid();
            this.lblWatermachine = new System.Windows.Forms.Label();
            this.splitter4 = new System.Windows.Forms.Splitter();
            this.pnlF_MachineKYJ = new System.Windows.Forms.Panel();
            this.m_FMachineKYJ_grid = new BaseGrid();
            this.lblWindmachine = new System.Windows.Forms.Label();
            this.splitter3 = new System.Windows.Forms.Splitter();
            this.pnlFpar = new System.Windows.Forms.Panel();
            this.m_FPar_grid = new BaseGrid();
            this.lblFpar = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlF = new System.Windows.Forms.Panel();
            this.m_FCal_tree = new BaseTree();
            this.lblFtree = new System.Windows.Forms.Label();
            this.CrownWood_D.SuspendLayout();
            this.pnlDMachine.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_DMachine_grid)).BeginInit();
            this.pnlDFS_DPar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_DPar_grid)).BeginInit();
            this.pnltopD.SuspendLayout();
            this.CrownWood_S.SuspendLayout();
            this.pnlSSB.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SMachine_grid)).BeginInit();
            this.pnlSPar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SPar_grid)).BeginInit();
            this.pnlSTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SCal_tree)).BeginInit();
            this.panel1.SuspendLayout();
            this.CrownWood_F.SuspendLayout();
            this.pnlFSB.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_FMachineSB_grid)).BeginInit();
            this.pnlF_MachineKYJ.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_FMachineKYJ_grid)).BeginInit();
            this.pnlFpar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_FPar_grid)).BeginInit();
            this.pnlF.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_FCal_tree)).BeginInit();
            this.SuspendLayout();
            // 
            // CrownWoodMain
            // 
            this.CrownWoodMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CrownWoodMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.CrownWoodMain.Location = new System.Drawing.Point(0, 0);
            this.CrownWoodMain.Name = "CrownWoodMain";
            this.CrownWoodMain.PositionTop = true;
            this.CrownWoodMain.SelectedIndex = 0;
            this.CrownWoodMain.SelectedTab = this.CrownWood_D;
            this.CrownWoodMain.Size = new System.Drawing.Size(696, 480);
            this.CrownWoodMain.TabIndex = 0;
            this.CrownWoodMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
                                                                                        this.CrownWood_D,
                                                                                        this.CrownWood_S,
                                                                                        this.CrownWood_F});
            this.CrownWoodMain.SelectionChanged += new System.EventHandler(this.CrownWoodMain_SelectionChanged);
            // 
            // CrownWood_D
            // 
            this.CrownWood_D.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.splitter1,
                                                                                      this.pnlDMachine,
                                                                                      this.pnlDFS_DPar,
                                                                                      this.pnltopD});
            this.CrownWood_D.Location = new System.Drawing.Point(0, 0);
            this.CrownWood_D.Name = "CrownWood_D";
            this.CrownWood_D.Size = new System.Drawing.Size(696, 455);
            this.CrownWood_D.TabIndex = 0;
            this.CrownWood_D.Title = "电价计算";
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 344);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(696, 3);
            this.splitter1.TabIndex = 11;
            this.splitter1.TabStop = false;
            // 
            // pnlDMachine
            // 
            this.pnlDMachine.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.m_DMachine_grid,
                                                                                      this.label3});
            this.pnlDMachine.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDMachine.Location = new System.Drawing.Point(0, 344);
            this.pnlDMachine.Name = "pnlDMachine";
            this.pnlDMachine.Size = new System.Drawing.Size(696, 111);
            this.pnlDMachine.TabIndex = 8;
            // 
            // m_DMachine_grid
            // 
            this.m_DMachine_grid.AutoResize = false;
            this.m_DMachine_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_DMachine_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_DMachine_grid.ExtendLastCol = true;
            this.m_DMachine_grid.GridCaption = "";
            this.m_DMachine_grid.GridName = "";
            this.m_DMachine_grid.Location = new System.Drawing.Point(0, 24);
            this.m_DMachine_grid.Name = "m_DMachine_grid";
            this.m_DMachine_grid.ParentGrid = null;
            this.m_DMachine_grid.PrimaryKeyName = "";
            this.m_DMachine_grid.Rows.DefaultSize = 18;
            this.m_DMachine_grid.ShowCursor = true;
            this.m_DMachine_grid.Size = new System.Drawing.Size(696, 87);
            this.m_DMachine_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_DMachine_grid.TabIndex = 7;
            this.m_DMachine_grid.UIElement = null;
            this.m_DMachine_grid.UserData = null;
            this.m_DMachine_grid.UserData2 = null;
            this.m_DMachine_grid.UserData3 = null;
            this.m_DMachine_grid.UserData4 = null;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(696, 24);
            this.label3.TabIndex = 13;
            this.label3.Text = "电价计算柴油机列表";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlDFS_DPar
            // 
            this.pnlDFS_DPar.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.m_DPar_grid});
            this.pnlDFS_DPar.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlDFS_DPar.Location = new System.Drawing.Point(0, 24);
            this.pnlDFS_DPar.Name = "pnlDFS_DPar";
            this.pnlDFS_DPar.Size = new System.Drawing.Size(696, 320);
            this.pnlDFS_DPar.TabIndex = 5;
            // 
            // m_DPar_grid
            // 
            this.m_DPar_grid.AutoResize = false;
            this.m_DPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_DPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_DPar_grid.ExtendLastCol = true;
            this.m_DPar_grid.GridCaption = "";
            this.m_DPar_grid.GridName = "";
            this.m_DPar_grid.Location = new System.Drawing.Point(0, 0);
            this.m_DPar_grid.Name = "m_DPar_grid";
            this.m_DPar_grid.ParentGrid = null;
            this.m_DPar_grid.PrimaryKeyName = "";
            this.m_DPar_grid.Rows.DefaultSize = 18;
            this.m_DPar_grid.ShowCursor = true;
            this.m_DPar_grid.Size = new System.Drawing.Size(696, 320);
            this.m_DPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_DPar_grid.TabIndex = 0;
            this.m_DPar_grid.UIElement = null;
            this.m_DPar_grid.UserData = null;
            this.m_DPar_grid.UserData2 = null;
            this.m_DPar_grid.UserData3 = null;
            this.m_DPar_grid.UserData4 = null;
            // 
            // pnltopD
            // 
            this.pnltopD.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.txtEndDnum,
                                                                                  this.ckbIsbyhand,
                                                                                  this.label2,
                                                                                  this.label1});
            this.pnltopD.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltopD.Location = new System.Drawing.Point(0, 0);
            this.pnltopD.Name = "pnltopD";
            this.pnltopD.Size = new System.Drawing.Size(696, 24);
            this.pnltopD.TabIndex = 10;
            // 
            // txtEndDnum
            // 
            this.txtEndDnum.Dock = System.Windows.Forms.DockStyle.Left;
            this.txtEndDnum.Location = new System.Drawing.Point(224, 0);
            this.txtEndDnum.Name = "txtEndDnum";
            this.txtEndDnum.Size = new System.Drawing.Size(136, 21);
            this.txtEndDnum.TabIndex = 13;
            this.txtEndDnum.Text = "";
            this.txtEndDnum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtEndDnum.XKey = "";
            this.txtEndDnum.XRowIndex = 0;
            // 
            // ckbIsbyhand
            // 
            this.ckbIsbyhand.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbIsbyhand.Location = new System.Drawing.Point(384, 0);
            this.ckbIsbyhand.Name = "ckbIsbyhand";
            this.ckbIsbyhand.Size = new System.Drawing.Size(64, 24);
            this.ckbIsbyhand.TabIndex = 11;
            this.ckbIsbyhand.Text = "手算";
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Left;
            this.label2.Location = new System.Drawing.Point(152, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 24);
            this.label2.TabIndex = 10;
            this.label2.Text = "综合电价：";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Left;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(152, 24);
            this.label1.TabIndex = 9;
            this.label1.Text = "电价计算参数详细列表";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // CrownWood_S
            // 
            this.CrownWood_S.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.pnlSSB,
                                                                                      this.splitter6,
                                                                                      this.pnlSPar,
                                                                                      this.splitter5,
                                                                                      this.pnlSTree});
            this.CrownWood_S.Location = new System.Drawing.Point(0, 0);
            this.CrownWood_S.Name = "CrownWood_S";
            this.CrownWood_S.Selected = false;
            this.CrownWood_S.Size = new System.Drawing.Size(696, 455);
            this.CrownWood_S.TabIndex = 2;
            this.CrownWood_S.Title = "水价计算";
            // 
            // pnlSSB
            // 
            this.pnlSSB.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.m_SMachine_grid,
                                                                                 this.label6});
            this.pnlSSB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSSB.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.pnlSSB.Location = new System.Drawing.Point(451, 203);
            this.pnlSSB.Name = "pnlSSB";
            this.pnlSSB.Size = new System.Drawing.Size(245, 252);
            this.pnlSSB.TabIndex = 12;
            // 
            // m_SMachine_grid
            // 
            this.m_SMachine_grid.AutoResize = false;
            this.m_SMachine_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SMachine_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_SMachine_grid.ExtendLastCol = true;
            this.m_SMachine_grid.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.m_SMachine_grid.GridCaption = "";
            this.m_SMachine_grid.GridName = "";
            this.m_SMachine_grid.Location = new System.Drawing.Point(0, 23);
            this.m_SMachine_grid.Name = "m_SMachine_grid";
            this.m_SMachine_grid.ParentGrid = null;
            this.m_SMachine_grid.PrimaryKeyName = "";
            this.m_SMachine_grid.Rows.DefaultSize = 18;
            this.m_SMachine_grid.ShowCursor = true;
            this.m_SMachine_grid.Size = new System.Drawing.Size(245, 229);
            this.m_SMachine_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_SMachine_grid.TabIndex = 11;
            this.m_SMachine_grid.UIElement = null;
            this.m_SMachine_grid.UserData = null;
            this.m_SMachine_grid.UserData2 = null;
            this.m_SMachine_grid.UserData3 = null;
            this.m_SMachine_grid.UserData4 = null;
            // 
            // label6
            // 
            this.label6.Dock = System.Windows.Forms.DockStyle.Top;
            this.label6.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.label6.Location = new System.Drawing.Point(0, 0);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(245, 23);
            this.label6.TabIndex = 12;
            this.label6.Text = "水价水泵机械列表";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter6
            // 
            this.splitter6.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter6.Location = new System.Drawing.Point(451, 200);
            this.splitter6.Name = "splitter6";
            this.splitter6.Size = new System.Drawing.Size(245, 3);
            this.splitter6.TabIndex = 10;
            this.splitter6.TabStop = false;
            // 
            // pnlSPar
            // 
            this.pnlSPar.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.m_SPar_grid,
                                                                                  this.label5});
            this.pnlSPar.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSPar.Location = new System.Drawing.Point(451, 0);
            this.pnlSPar.Name = "pnlSPar";
            this.pnlSPar.Size = new System.Drawing.Size(245, 200);
            this.pnlSPar.TabIndex = 9;
            // 
            // m_SPar_grid
            // 
            this.m_SPar_grid.AutoResize = false;
            this.m_SPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_SPar_grid.ExtendLastCol = true;
            this.m_SPar_grid.GridCaption = "";
            this.m_SPar_grid.GridName = "";
            this.m_SPar_grid.Location = new System.Drawing.Point(0, 23);
            this.m_SPar_grid.Name = "m_SPar_grid";
            this.m_SPar_grid.ParentGrid = null;
            this.m_SPar_grid.PrimaryKeyName = "";
            this.m_SPar_grid.Rows.DefaultSize = 18;
            this.m_SPar_grid.ShowCursor = true;
            this.m_SPar_grid.Size = new System.Drawing.Size(245, 177);
            this.m_SPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_SPar_grid.TabIndex = 7;
            this.m_SPar_grid.UIElement = null;
            this.m_SPar_grid.UserData = null;
            this.m_SPar_grid.UserData2 = null;
            this.m_SPar_grid.UserData3 = null;
            this.m_SPar_grid.UserData4 = null;
            // 
            // label5
            // 
            this.label5.Dock = System.Windows.Forms.DockStyle.Top;
            this.label5.Location = new System.Drawing.Point(0, 0);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(245, 23);
            this.label5.TabIndex = 10;
            this.label5.Text = "水价计算参数列表";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter5
            // 
            this.splitter5.Location = new System.Drawing.Point(448, 0);
            this.splitter5.Name = "splitter5";
            this.splitter5.Size = new System.Drawing.Size(3, 455);
            this.splitter5.TabIndex = 8;
            this.splitter5.TabStop = false;
            // 
            // pnlSTree
            // 
            this.pnlSTree.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.m_SCal_tree,
                                                                                   this.panel1});
            this.pnlSTree.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlSTree.Location = new System.Drawing.Point(0, 0);
            this.pnlSTree.Name = "pnlSTree";
            this.pnlSTree.Size = new System.Drawing.Size(448, 455);
            this.pnlSTree.TabIndex = 6;
            // 
            // m_SCal_tree
            // 
            this.m_SCal_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_SCal_tree.AutoResize = false;
            this.m_SCal_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SCal_tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_SCal_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_SCal_tree.ExtendLastCol = true;
            this.m_SCal_tree.GridCaption = "";
            this.m_SCal_tree.GridName = "";
            this.m_SCal_tree.Location = new System.Drawing.Point(0, 32);
            this.m_SCal_tree.Name = "m_SCal_tree";
            this.m_SCal_tree.ParentGrid = null;
            this.m_SCal_tree.PrimaryKeyName = "";
            this.m_SCal_tree.Rows.DefaultSize = 18;
            this.m_SCal_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_SCal_tree.ShowCursor = true;
            this.m_SCal_tree.Size = new System.Drawing.Size(448, 423);
            this.m_SCal_tree.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_SCal_tree.TabIndex = 7;
            this.m_SCal_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_SCal_tree.UIElement = null;
            this.m_SCal_tree.UserData = null;
            this.m_SCal_tree.UserData2 = null;
            this.m_SCal_tree.UserData3 = null;
            this.m_SCal_tree.UserData4 = null;
            // 
            // panel1
            // 
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.btnRoot,
                                                                                 this.label4});
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(448, 32);
            this.panel1.TabIndex = 10;
            // 
            // btnRoot
            // 
            this.btnRoot.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnRoot.Location = new System.Drawing.Point(88, 4);
            this.btnRoot.Name = "btnRoot";
            this.btnRoot.Size = new System.Drawing.Size(120, 23);
            this.btnRoot.TabIndex = 11;
            this.btnRoot.Text = "水价（根节点）";
            this.btnRoot.Visible = false;
            // 
            // label4
            // 
            this.label4.Dock = System.Windows.Forms.DockStyle.Left;
            this.label4.Location = new System.Drawing.Point(0, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(88, 32);
            this.label4.TabIndex = 9;
            this.label4.Text = "水价分类列表";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // CrownWood_F
            // 
            this.CrownWood_F.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.pnlFSB,
                                                                                      this.splitter4,
                                                                                      this.pnlF_MachineKYJ,
                                                                                      this.splitter3,
                                                                                      this.pnlFpar,
                                                                                      this.splitter2,
                                                                                      this.pnlF});
            this.CrownWood_F.Location = new System.Drawing.Point(0, 0);
            this.CrownWood_F.Name = "CrownWood_F";
            this.CrownWood_F.Selected = false;
            this.CrownWood_F.Size = new System.Drawing.Size(696, 455);
            this.CrownWood_F.TabIndex = 1;
            this.CrownWood_F.Title = "风价计算";
            // 
            // pnlFSB
            // 
            this.pnlFSB.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.m_FMachineSB_grid,
                                                                                 this.lblWatermachine});
            this.pnlFSB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFSB.Location = new System.Drawing.Point(323, 411);
            this.pnlFSB.Name = "pnlFSB";
            this.pnlFSB.Size = new System.Drawing.Size(373, 44);
            this.pnlFSB.TabIndex = 13;
            // 
            // m_FMachineSB_grid
            // 
            this.m_FMachineSB_grid.AutoResize = false;
            this.m_FMachineSB_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FMachineSB_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FMachineSB_grid.ExtendLastCol = true;
            this.m_FMachineSB_grid.GridCaption = "";
            this.m_FMachineSB_grid.GridName = "";
            this.m_FMachineSB_grid.Location = new System.Drawing.Point(0, 23);
            this.m_FMachineSB_grid.Name = "m_FMachineSB_grid";
            this.m_FMachineSB_grid.ParentGrid = null;
            this.m_FMachineSB_grid.PrimaryKeyName = "";
            this.m_FMachineSB_grid.Rows.DefaultSize = 18;
            this.m_FMachineSB_grid.ShowCursor = true;
            this.m_FMachineSB_grid.Size = new System.Drawing.Size(373, 21);
            this.m_FMachineSB_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FMachineSB_grid.TabIndex = 12;
            this.m_FMachineSB_grid.UIElement = null;
            this.m_FMachineSB_grid.UserData = null;
            this.m_FMachineSB_grid.UserData2 = null;
            this.m_FMachineSB_grid.UserData3 = null;
            this.m_FMachineSB_grid.UserData4 = null;
            // 
            // lblWatermachine
            // 
            this.lblWatermachine.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblWatermachine.Location = new System.Drawing.Point(0, 0);
            this.lblWatermachine.Name = "lblWatermachine";
            this.lblWatermachine.Size = new System.Drawing.Size(373, 23);
            this.lblWatermachine.TabIndex = 13;
            this.lblWatermachine.Text = "风价水泵列表";
            this.lblWatermachine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter4
            // 
            this.splitter4.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter4.Location = new System.Drawing.Point(323, 408);
            this.splitter4.Name = "splitter4";
            this.splitter4.Size = new System.Drawing.Size(373, 3);
            this.splitter4.TabIndex = 11;
            this.splitter4.TabStop = false;
            // 
            // pnlF_MachineKYJ
            // 
            this.pnlF_MachineKYJ.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                          this.m_FMachineKYJ_grid,
                                                                                          this.lblWindmachine});
            this.pnlF_MachineKYJ.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlF_MachineKYJ.Location = new System.Drawing.Point(323, 203);
            this.pnlF_MachineKYJ.Name = "pnlF_MachineKYJ";
            this.pnlF_MachineKYJ.Size = new System.Drawing.Size(373, 205);
            this.pnlF_MachineKYJ.TabIndex = 10;
            // 
            // m_FMachineKYJ_grid
            // 
            this.m_FMachineKYJ_grid.AutoResize = false;
            this.m_FMachineKYJ_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FMachineKYJ_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FMachineKYJ_grid.ExtendLastCol = true;
            this.m_FMachineKYJ_grid.GridCaption = "";
            this.m_FMachineKYJ_grid.GridName = "";
            this.m_FMachineKYJ_grid.Location = new System.Drawing.Point(0, 23);
            this.m_FMachineKYJ_grid.Name = "m_FMachineKYJ_grid";
            this.m_FMachineKYJ_grid.ParentGrid = null;
            this.m_FMachineKYJ_grid.PrimaryKeyName = "";
            this.m_FMachineKYJ_grid.Rows.DefaultSize = 18;
            this.m_FMachineKYJ_grid.ShowCursor = true;
            this.m_FMachineKYJ_grid.Size = new System.Drawing.Size(373, 182);
            this.m_FMachineKYJ_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FMachineKYJ_grid.TabIndex = 7;
            this.m_FMachineKYJ_grid.UIElement = null;
            this.m_FMachineKYJ_grid.UserData = null;
            this.m_FMachineKYJ_grid.UserData2 = null;
            this.m_FMachineKYJ_grid.UserData3 = null;
            this.m_FMachineKYJ_grid.UserData4 = null;
            // 
            // lblWindmachine
            // 
            this.lblWindmachine.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblWindmachine.Location = new System.Drawing.Point(0, 0);
            this.lblWindmachine.Name = "lblWindmachine";
            this.lblWindmachine.Size = new System.Drawing.Size(373, 23);
            this.lblWindmachine.TabIndex = 10;
            this.lblWindmachine.Text = "风价空压机列表";
            this.lblWindmachine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter3
            // 
            this.splitter3.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter3.Location = new System.Drawing.Point(323, 200);
            this.splitter3.Name = "splitter3";
            this.splitter3.Size = new System.Drawing.Size(373, 3);
            this.splitter3.TabIndex = 9;
            this.splitter3.TabStop = false;
            // 
            // pnlFpar
            // 
            this.pnlFpar.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.m_FPar_grid,
                                                                                  this.lblFpar});
            this.pnlFpar.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlFpar.Location = new System.Drawing.Point(323, 0);
            this.pnlFpar.Name = "pnlFpar";
            this.pnlFpar.Size = new System.Drawing.Size(373, 200);
            this.pnlFpar.TabIndex = 8;
            // 
            // m_FPar_grid
            // 
            this.m_FPar_grid.AutoResize = false;
            this.m_FPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FPar_grid.ExtendLastCol = true;
            this.m_FPar_grid.GridCaption = "";
            this.m_FPar_grid.GridName = "";
            this.m_FPar_grid.Location = new System.Drawing.Point(0, 23);
            this.m_FPar_grid.Name = "m_FPar_grid";
            this.m_FPar_grid.ParentGrid = null;
            this.m_FPar_grid.PrimaryKeyName = "";
            this.m_FPar_grid.Rows.DefaultSize = 18;
            this.m_FPar_grid.ShowCursor = true;
            this.m_FPar_grid.Size = new System.Drawing.Size(373, 177);
            this.m_FPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FPar_grid.TabIndex = 7;
            this.m_FPar_grid.UIElement = null;
            this.m_FPar_grid.UserData = null;
            this.m_FPar_grid.UserData2 = null;
            this.m_FPar_grid.UserData3 = null;
            this.m_FPar_grid.UserData4 = null;
            // 
            // lblFpar
            // 
            this.lblFpar.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblFpar.Location = new System.Drawing.Point(0, 0);
            this.lblFpar.Name = "lblFpar";
            this.lblFpar.Size = new System.Drawing.Size(373, 23);
            this.lblFpar.TabIndex = 9;
            this.lblFpar.Text = "风价计算参数列表";
            this.lblFpar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter2
            // 
            this.splitter2.Location = new System.Drawing.Point(320, 0);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(3, 455);
            this.splitter2.TabIndex = 7;
            this.splitter2.TabStop = false;
            // 
            // pnlF
            // 
            this.pnlF.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                               this.m_FCal_tree,
                                                                               this.lblFtree});
            this.pnlF.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlF.Location = new System.Drawing.Point(0, 0);
            this.pnlF.Name = "pnlF";
            this.pnlF.Size = new System.Drawing.Size(320, 455);
            this.pnlF.TabIndex = 5;
            // 
            // m_FCal_tree
            // 
            this.m_FCal_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_FCal_tree.AutoResize = false;
            this.m_FCal_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FCal_tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FCal_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_FCal_tree.ExtendLastCol = true;
            this.m_FCal_tree.GridCaption = "";
            this.m_FCal_tree.GridName = "";
            this.m_FCal_tree.Location = new System.Drawing.Point(0, 23);
            this.m_FCal_tree.Name = "m_FCal_tree";
            this.m_FCal_tree.ParentGrid = null;
            this.m_FCal_tree.PrimaryKeyName = "";
            this.m_FCal_tree.Rows.DefaultSize = 18;
            this.m_FCal_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_FCal_tree.ShowCursor = true;
            this.m_FCal_tree.Size = new System.Drawing.Size(320, 432);
            this.m_FCal_tree.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FCal_tree.TabIndex = 7;
            this.m_FCal_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_FCal_tree.UIElement = null;
            this.m_FCal_tree.UserData = null;
            this.m_FCal_tree.UserData2 = null;
            this.m_FCal_tree.UserData3 = null;
            this.m_FCal_tree.UserData4 = null;
            // 
            // lblFtree
            // 
            this.lblFtree.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblFtree.Location = new System.Drawing.Point(0, 0);
            this.lblFtree.Name = "lblFtree";
            this.lblFtree.Size = new System.Drawing.Size(320, 23);
            this.lblFtree.TabIndex = 8;
            this.lblFtree.Text = "风价分类列表";
            this.lblFtree.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // PDFSCalCtrl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.CrownWoodMain});
            this.Name = "PDFSCalCtrl";
            this.Size = new System.Drawing.Size(696, 480);
            this.CrownWood_D.ResumeLayout(false);
            this.pnlDMachine.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_DMachine_grid)).EndInit();
            this.pnlDFS_DPar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_DPar_grid)).EndInit();
            this.pnltopD.ResumeLayout(false);
            this.CrownWood_S.ResumeLayout(false);
            this.pnlSSB.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SMachine_grid)).EndInit();
            this.pnlSPar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SPar_grid)).EndInit();
            this.pnlSTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SCal_tree)).EndInit();
            this.panel1.ResumeLayout(false);
            this.CrownWood_F.ResumeLayout(false);
            this.pnlFSB.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_FMachineSB_grid)).EndInit();
            this.pnlF_MachineKYJ.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_FMachineKYJ_grid)).EndInit();
            this.pnlFpar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_FPar_grid)).EndInit();
            this.pnlF.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_FCal_tree)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// The wait cursor is set first and reset at the end. It is reset only if every step in
        /// between completes.
        /// </summary>
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.LoadInitial();

            // The grid is bound before m_PageName is assigned, but GridName is built after that
            // assignment, so GridName gets the page prefix.
            this.m_DPar_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjDPar);
            this.m_PageName = WaterCost.Enum.EnumPageName.DFSCal;
            this.m_DPar_grid.GridName = this.m_PageName + "_Dpar";
            this.m_DPar_grid.AllowSorting = AllowSortingEnum.None;
            // The textbox and checkbox are stored on the parameter grid, so code that only holds
            // the grid can still reach these two controls.
            this.m_DPar_grid.UserData = this.txtEndDnum;
            this.m_DPar_grid.UserData2 = this.ckbIsbyhand;
            // The values are read from the tree object after this call, so the box and the
            // checkbox show whatever that call leaves in TotolDfee and isbyhand.
            this._PrjDtree.UpdateData(false,null,null);
            this.txtEndDnum.Text = this._PrjDtree.TotolDfee.ToString();
            this.ckbIsbyhand.Checked = this._PrjDtree.isbyhand;
            // The handlers are attached only after Text and Checked are set, so filling those
            // values during load does not fire UpdateData.
            this.ckbIsbyhand.CheckedChanged += new EventHandler(ckbIsbyhand_CheckedChanged);
            this.txtEndDnum.TextChanged +=new EventHandler(txtEndDnum_TextChanged);
            

            // 柴油机
            this.m_DMachine_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjDMachine);
            this.m_DMachine_grid.GridName = this.m_PageName + "_DMachine";
            // Each grid gets its own UIElement on the form's command holder. CustmerToolBar builds
            // a toolbar from pipe-separated item captions ("add|delete" here).
            this.m_DMachine_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            C1ToolBar machineMenu = m_DMachine_grid.UIElement.CustmerToolBar("添加|删除");
            // The same toolbar object is placed in the panel and used as the grid's context menu.
            this.pnlDMachine.Controls.Add(machineMenu);
            this.m_DMachine_grid.GridContextMenu = machineMenu;
            // The diesel grid keeps a reference to the electricity parameter grid in UserData.
            this.m_DMachine_grid.UserData = this.m_DPar_grid;

            // 风机树
            this.m_FCal_tree.InitialBaseTree(m_ItemForm.m_PrjTreeSetting, this.m_ItemForm.m_PrjModule.m_PrjFTree);
            this.m_FCal_tree.GridName = this.m_PageName + "_FTree";
            this.m_FCal_tree.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            string sMenu = "删除|同级插入|下级插入";
            C1ToolBar menu = this.m_FCal_tree.UIElement.CustmerToolBar(sMenu);
            this.pnlF.Controls.Add(menu);
            this.m_FCal_tree.GridContextMenu = menu;
            // 风机参数表
            this.m_FPar_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjFpar);
            this.m_FPar_grid.GridName = this.m_PageName + "_Fpar";
            // The parameter, compressor and pump grids on this tab all name the wind tree as
            // ParentGrid.
            this.m_FPar_grid.ParentGrid = this.m_FCal_tree;
            this.m_FPar_grid.AllowSorting = AllowSortingEnum.None;
            // 空压机
            this.m_FMachineKYJ_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjFMachineKYJ);
            this.m_FMachineKYJ_grid.GridName = this.m_PageName + "_FKYJ";
            this.m_FMachineKYJ_grid.ParentGrid = this.m_FCal_tree;
            this.m_FMachineKYJ_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            menu = this.m_FMachineKYJ_grid.UIElement.CustmerToolBar("添加|删除");
            this.pnlF_MachineKYJ.Controls.Add(menu);
            this.m_FMachineKYJ_grid.GridContextMenu = menu;
            // 水泵
            this.m_FMachineSB_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjFMachineSB);
            this.m_FMachineSB_grid.GridName = this.m_PageName + "_FSB";
            this.m_FMachineSB_grid.ParentGrid = this.m_FCal_tree;
            this.m_FMachineSB_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            menu = this.m_FMachineSB_grid.UIElement.CustmerToolBar("添加|删除");
            this.pnlFSB.Controls.Add(menu);
            this.m_FMachineSB_grid.GridContextMenu = menu;
            

            // 水泵树
            this.m_SCal_tree.InitialBaseTree(m_ItemForm.m_PrjTreeSetting, this.m_ItemForm.m_PrjModule.m_PrjSTree);
            // Unlike the other names, there is no underscore between the page name and "STree".
            this.m_SCal_tree.GridName = this.m_PageName + "STree";
            this.m_SCal_tree.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            string sMenu1 = "删除|同级插入|下级插入";
            C1ToolBar menu1 = this.m_SCal_tree.UIElement.CustmerToolBar(sMenu1);
            this.pnlSTree.Controls.Add(menu1);
            this.m_SCal_tree.GridContextMenu = menu1;
            // 水泵参数表

            this.m_SPar_grid.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjSpar);
            this.m_SPar_grid.GridName = this.m_PageName + "_Spar";
            // The water parameter and pump grids both name the water tree as ParentGrid.
            this.m_SPar_grid.ParentGrid = this.m_SCal_tree;
            this.m_SPar_grid.AllowSorting = AllowSortingEnum.None;
            // 水泵机械
            this.m_SMachine_grid.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjSMachineSB);
            this.m_SMachine_grid.GridName = m_PageName + "_SMachine";
            this.m_SMachine_grid.ParentGrid = this.m_SCal_tree;
            this.m_SMachine_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            menu1 = this.m_SMachine_grid.UIElement.CustmerToolBar("添加|删除");
            this.pnlSSB.Controls.Add(menu1);
            this.m_SMachine_grid.GridContextMenu = menu1;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Only the two electricity grids and the two trees are updated and bound here. The other
        /// five grids are not touched directly.
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.DataFromSource2UI();
            this.m_DPar_grid.UpdateData(true, null, null);
            this.m_DPar_grid.BindData(null);

            this.m_DMachine_grid.UpdateData(true, null, null);
            m_DMachine_grid.BindData(null);

            this.m_FCal_tree.UpdateData(true, null, null);
            m_FCal_tree.BindData(null); 

            this.m_SCal_tree.UpdateData(true, null, null);
            m_SCal_tree.BindData(null);
            
            // This runs after the data is bound, so the total box's enabled state matches the
            // checkbox as just loaded.
            this.PDFSCalCtr_first();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        private void SpecialInitial()
        {
            
        }

        /// <summary>
        /// Data flows from the UI back to the tree object. The outer catch passes null as the
        /// owner, while the inner one passes this.
        /// </summary>
        protected override void DataFromUI2Source()
        {
            try
            {   
                this._PrjDtree.isbyhand = this.ckbIsbyhand.Checked;
                try
                {
                    // The box text is the format string and "0.000" is the argument, so a plain
                    // number like "12.5" passes through unchanged. Text containing braces makes
                    // Format throw, and so does non-numeric text in Parse.
                    this._PrjDtree.TotolDfee = decimal.Parse(string.Format(this.txtEndDnum.Text, "0.000"));
                }
                catch (System.Exception ex)
                {
                    ExceptionFinction.HandleOtherExption(ex, this);
                    // On any format or parse failure the total falls back to zero, after the
                    // handler has been told.
                    this._PrjDtree.TotolDfee =(decimal)0;
                }
                // The tree is updated with the first row of its first table. An empty table throws
                // here, and the outer catch reports it.
                this._PrjDtree.UpdateData(true, this._PrjDtree.m_DataSet.Tables[0].Rows[0],null);
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {
            }
        }

        /// <summary>
        /// When the checkbox is cleared, the total box is locked and filled from the "_DFeeAll" row
        /// of the parameter grid.
        /// </summary>
        private void ckbIsbyhand_CheckedChanged(object sender, System.EventArgs e)
        {
            this.UpdateData(false);
            bool bIsbyhand = this.ckbIsbyhand.Checked;
            if (bIsbyhand == false)
            {
                txtEndDnum.Enabled = false;
                double endelc = 0;
                try
                {
                    // The row comes from getRow on "_DFeeAll". The column is ColFldEle_Num offset
                    // by the grid's fixed columns.
                    endelc = double.Parse(m_DPar_grid[
                        this.m_ItemForm.m_PrjModule.m_PrjDPar.getRow("_DFeeAll", m_DPar_grid), 
                        (m_DPar_grid.ColFixed + Business.PrjDfShui.PrjDParCalCols.ColFldEle_Num)].ToString());
                }
                catch (System.Exception)
                {
                    // A missing row, a null cell or unparsable text all end up as 0, shown as
                    // "0.000".
                    endelc = 0;
                }
                // For example, a cell holding "1.23456" becomes "1.235". Assigning Text also
                // raises txtEndDnum_TextChanged, which calls UpdateData(false) a second time.
                this.txtEndDnum.Text = endelc.ToString("0.000");
            }
            // The box is editable only in manual mode. This line also re-enables it when the box
            // is checked.
            this.txtEndDnum.Enabled = bIsbyhand;
        }

        private void txtEndDnum_TextChanged(object sender, System.EventArgs e)
        {
            // Every keystroke in the total box triggers UpdateData(false).
            this.UpdateData(false);
        }

        private void PDFSCalCtr_first()
        {
            // Keeps the box's editability in step with the checkbox after a data load, when no
            // CheckedChanged event fires.
            this.txtEndDnum.Enabled = this.ckbIsbyhand.Checked;
        }

        private void CrownWoodMain_SelectionChanged(object sender, System.EventArgs e)
        {

        }
        protected override void FuncCalcluteAll()
        {
        }

        /// <summary>
        /// The base refresh runs first, then every bound grid and tree is reloaded from the source.
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            this.DataFromSource2UI();
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A new array is built on each get. The order is electricity, then wind, then
                // water, which differs from the tab order electricity, water, wind.
                BaseGrid[] aBaseGrid = new BaseGrid[9];
                aBaseGrid[0] = this.m_DPar_grid;
                aBaseGrid[1] = this.m_DMachine_grid;
                aBaseGrid[2] = this.m_FCal_tree;
                aBaseGrid[3] = this.m_FPar_grid;
                aBaseGrid[4] = this.m_FMachineKYJ_grid;
                aBaseGrid[5] = this.m_FMachineSB_grid;
                aBaseGrid[6] = this.m_SCal_tree;
                aBaseGrid[7] = this.m_SPar_grid;
                aBaseGrid[8] = this.m_SMachine_grid;

                return aBaseGrid;
            }
        }
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();

            // The checkbox and the total box are only shown while editing is allowed, and they are
            // hidden again by DisableAllowEdit.
            this.ckbIsbyhand.Visible = true;
            this.txtEndDnum.Visible = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.ckbIsbyhand.Visible =  false;
            this.txtEndDnum.Visible = false;
        }
    }
}
