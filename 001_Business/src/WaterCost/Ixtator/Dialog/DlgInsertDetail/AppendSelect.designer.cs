using VbLibrary;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
    partial class AppendSelect
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public AppendSelect()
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
            this.m_GridAppend = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAppend)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridAppend
            // 
            this.m_GridAppend.AllowEditing = false;
            this.m_GridAppend.AutoResize = false;
            this.m_GridAppend.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridAppend.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridAppend.ExtendLastCol = true;
            this.m_GridAppend.GridCaption = "";
            this.m_GridAppend.GridName = "GRIDSTATUS_插入定额_补充定额";
            this.m_GridAppend.Location = new System.Drawing.Point(0, 0);
            this.m_GridAppend.Name = "m_GridAppend";
            this.m_GridAppend.ParentGrid = null;
            this.m_GridAppend.PrimaryKeyName = "";
            this.m_GridAppend.Rows.DefaultSize = 18;
            this.m_GridAppend.ShowCursor = true;
            this.m_GridAppend.Size = new System.Drawing.Size(696, 432);
            this.m_GridAppend.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
                "Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
                "tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
                "ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
                "th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDar" +
                "kDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Control" +
                "DarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridAppend.TabIndex = 1;
            this.m_GridAppend.UIElement = null;
            this.m_GridAppend.UserData = null;
            this.m_GridAppend.UserData2 = null;
            this.m_GridAppend.UserData3 = null;
            this.m_GridAppend.UserData4 = null;
            // 
            // AppendSelect
            // 
            this.Controls.Add(this.m_GridAppend);
            this.Name = "AppendSelect";
            this.Size = new System.Drawing.Size(696, 432);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridAppend)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
