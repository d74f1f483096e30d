using VbLibrary;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
    partial class AssortSelect
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public AssortSelect()
        {
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.m_GridAssort = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAssort)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridAssort
            // 
            this.m_GridAssort.AutoResize = false;
            this.m_GridAssort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridAssort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridAssort.ExtendLastCol = true;
            this.m_GridAssort.GridCaption = "";
            this.m_GridAssort.GridName = "GRIDSTATUS_插入定额_配合比";
            this.m_GridAssort.Location = new System.Drawing.Point(0, 0);
            this.m_GridAssort.Name = "m_GridAssort";
            this.m_GridAssort.ParentGrid = null;
            this.m_GridAssort.PrimaryKeyName = "";
            this.m_GridAssort.Rows.DefaultSize = 18;
            this.m_GridAssort.ShowCursor = true;
            this.m_GridAssort.Size = new System.Drawing.Size(696, 432);
            this.m_GridAssort.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
                "Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
                "tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
                "ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
                "th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDar" +
                "kDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Control" +
                "DarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridAssort.TabIndex = 1;
            this.m_GridAssort.UIElement = null;
            this.m_GridAssort.UserData = null;
            this.m_GridAssort.UserData2 = null;
            this.m_GridAssort.UserData3 = null;
            this.m_GridAssort.UserData4 = null;
            // 
            // AssortSelect
            // 
            this.Controls.Add(this.m_GridAssort);
            this.Name = "AssortSelect";
            this.Size = new System.Drawing.Size(696, 432);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAssort)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
