/*
 * Maps a selected range of an AxCell spreadsheet onto ProjTable fields and lets the user arrange
 * the rows as a tree before inserting them. On load, the last line of TheStepGys.GridCaption
 * supplies field names for a dropdown in row 1. Each selected sheet row then becomes a grid row
 * from row 2 onward. The upgrade and degrade buttons change row levels through TreeFunction. OK
 * reads each row through PrepareInsert, formats its values with the ConvertObject2Db helpers and
 * runs one INSERT per row. cellImport and TheStepGys must be assigned before the form loads.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using CommonCSharp;
using Business.PrjStepGys;
using System.Collections.Generic;
using System.Data;
using Business.Function;

namespace Business.Dialog.StepGys
{
	public class ImportNext : WaterCost.Ixtator.BaseForm
	{
        /// <summary>
        /// Row 1 is the frozen mapping row: its data cells hold field indices and its last cell
        /// holds the starting tree code. Imported data starts at row 2.
        /// </summary>
        public WaterCost.Ixtator.BaseTree m_StepGYSTree;
        private System.Windows.Forms.Button btnUpgrade;
		private System.Windows.Forms.Button btnDegrade;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Spreadsheet whose current sheet and selection supply the data. When it is null, the load
		/// handler leaves the grid as designed.
		/// </summary>
		public AxCELL50Lib.AxCell cellImport=null;
		/// <summary>
		/// Supplies the caption list, the SortID written with every row, and the module that runs
		/// the SQL.
		/// </summary>
		public Business.PrjStepGys.BasePrjStepGys TheStepGys =null;


		public ImportNext()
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
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_StepGYSTree = new WaterCost.Ixtator.BaseTree();
			this.btnUpgrade = new System.Windows.Forms.Button();
			this.btnDegrade = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSTree)).BeginInit();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_StepGYSTree
			// 
			this.m_StepGYSTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSTree.AutoResize = false;
			this.m_StepGYSTree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
    "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
    "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSTree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSTree.ExtendLastCol = true;
			this.m_StepGYSTree.GridCaption = "";
			this.m_StepGYSTree.GridName = "GRIDSTATUS_ImportStepList";
			this.m_StepGYSTree.Location = new System.Drawing.Point(8, 8);
			this.m_StepGYSTree.Name = "m_StepGYSTree";
			this.m_StepGYSTree.ParentGrid = null;
			this.m_StepGYSTree.PrimaryKeyName = "";
			this.m_StepGYSTree.Rows.DefaultSize = 18;
			this.m_StepGYSTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_StepGYSTree.ShowCursor = true;
			this.m_StepGYSTree.Size = new System.Drawing.Size(808, 464);
			this.m_StepGYSTree.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_StepGYSTree.TabIndex = 10;
			this.m_StepGYSTree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSTree.UIElement = null;
			this.m_StepGYSTree.UserData = null;
			this.m_StepGYSTree.UserData2 = null;
			this.m_StepGYSTree.UserData3 = null;
			this.m_StepGYSTree.UserData4 = null;
			// 
			// btnUpgrade
			// 
			this.btnUpgrade.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnUpgrade.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnUpgrade.Location = new System.Drawing.Point(32, 8);
			this.btnUpgrade.Name = "btnUpgrade";
			this.btnUpgrade.TabIndex = 11;
			this.btnUpgrade.Text = "升级";
			this.btnUpgrade.Click += new System.EventHandler(this.btnUpgrade_Click);
			// 
			// btnDegrade
			// 
			this.btnDegrade.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnDegrade.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnDegrade.Location = new System.Drawing.Point(144, 8);
			this.btnDegrade.Name = "btnDegrade";
			this.btnDegrade.TabIndex = 12;
			this.btnDegrade.Text = "降级";
			this.btnDegrade.Click += new System.EventHandler(this.btnDegrade_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.btnCancel);
			this.panel1.Controls.Add(this.btnOK);
			this.panel1.Controls.Add(this.btnUpgrade);
			this.panel1.Controls.Add(this.btnDegrade);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 486);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(824, 40);
			this.panel1.TabIndex = 13;
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(720, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 14;
			this.btnCancel.Text = "取消";
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(624, 8);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 13;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// ImportNext
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(824, 526);
			this.Controls.Add(this.m_StepGYSTree);
			this.Controls.Add(this.panel1);
			this.Name = "ImportNext";
			this.ShowInTaskbar = false;
			this.Text = "选择导入的数据列";
			this.TopMost = true;
			this.Load += new System.EventHandler(this.ImportNext_Load);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSTree)).EndInit();
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void ImportNext_Load(object sender, System.EventArgs e)
		{
			Cursor.Current=Cursors.WaitCursor;
			this.m_StepGYSTree.Rows.Frozen=1;
			if(cellImport==null)return;
			// Only the last line of GridCaption is used, split on '|' into candidate field names.
			string[] s= TheStepGys.GridCaption.Split('\n');
			s=s[s.Length-1].Split('|');
			IDictionary dict = new System.Collections.Specialized.ListDictionary();
			dict.Clear();
            ArrayList colID = new ArrayList();
			// Entries for which IsletterOrDigit returns true are dropped. Each kept entry is keyed
			// by its position in the caption list, and colID records those positions in order. For
			// example, keeping entries 0 and 2 maps 0 and 2 to their names.
			for(int i=0;i<s.Length;i++)if(!CommonCSharp.Function.IsletterOrDigit(s[i])){
												  dict.Add(i,s[i]);
                                                  
                                                  colID.Add(i);
                                                  
                                              }
			// The dictionary acts as a dropdown on row 1, so a mapping cell shows a field name
			// while storing its index.
			this.m_StepGYSTree.Rows[1].DataMap=dict;
			this.m_StepGYSTree.SelectionMode=SelectionModeEnum.RowRange; 
			int top=0;
			int left=0;
			int bottom=0;
			int right=0;
            int sheetIndex = cellImport.GetCurSheet();
			// GetSelectRange fills the ref arguments with the selection corners. An inverted range
			// ends the load before any columns change.
			cellImport.GetSelectRange(ref left,ref top,ref right,ref bottom);
            if (right - left < 0 || bottom - top < 0) return;
            // Data columns are rebuilt. The column count is the larger of right - left + 1 and the
            // number of mappable fields, and row 1 is preset to the field indices in order.
            this.m_StepGYSTree.Cols.RemoveRange(this.m_StepGYSTree.Cols.Fixed, this.m_StepGYSTree.Cols.Count - 1);
            // Example: sheet columns 3..5 give 3, and with 5 kept fields the grid gets 5 data
            // columns with row 1 prefilled with indices in colID order. Sheet columns fill grid
            // columns 1..3 and columns 4..5 stay empty.
            int colCount = right - left + 1;
            colCount = colCount > dict.Count ? colCount : dict.Count;
            for (int i = 0; i < colCount; i++)
            {
                Column col = this.m_StepGYSTree.Cols.Add();
                col.TextAlign = TextAlignEnum.LeftTop;
                if (i < colID.Count)
                    this.m_StepGYSTree[1, i + 1] = colID[i];
              
            }
         
			// A zero-width TreeCode column is appended last. PrepareInsert and the upgrade/degrade
			// handlers rely on it being the final column.
			C1.Win.C1FlexGrid.Column c=this.m_StepGYSTree.Cols.Add();
			c.Width=0;c.Caption="TreeCode";c.Name="TreeCode";
			this.m_StepGYSTree[1,c.Index]=genCurTreeCode();
			m_StepGYSTree.Tree.Column=1;

            // Data rows left from an earlier fill are removed, keeping rows 0 and 1.
            this.m_StepGYSTree.Rows.RemoveRange(2, this.m_StepGYSTree.Rows.Count - 2);
            int row_index = 1;
			for(int i=top;i<=bottom;i++)
			{
                IList changeValues = new ArrayList();
				m_StepGYSTree.Rows[row_index].IsNode=true;
				// InsertBrotherRow is given the current row and the index of the column before
				// TreeCode. It returns the node whose row receives the sheet values, and row_index
				// then advances so the next sheet row is placed after it.
				Node n=TreeFunction.InsertBrotherRow(m_StepGYSTree,row_index,c.Index-1,ref changeValues);

				for (int j = left; j <= right;j++)
				{
                    if (j - left + 1 >= this.m_StepGYSTree.Cols["TreeCode"].Index)
                    {
                        continue;
                    }
                    // GetCellString takes column, row and sheet. Sheet column j lands in grid
                    // column j-left+1, so the leftmost selected column fills grid column 1.
                    n.Row[j - left + 1] = cellImport.GetCellString(j, i, sheetIndex);
				}
				row_index++;
			}
			System.Windows.Forms.Cursor.Current=Cursors.Default;
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			
			
			// With no data rows below the mapping row, nothing is inserted and the form stays
			// open.
			if(this.m_StepGYSTree.Rows.Count-2 <=0) return ;
            string sqlCMD = "insert into  dbo.ProjTable" +
              "(SortID,TreeCode,Code,Name,GGxh,Unit,Amount,CalBase,Price,PriceID,FixturePrice,Total,FixtureTotal,TypeName,Memo,IsMainFixture,PriceCode,IsSum,SBdriveID) ";
            // Each placeholder receives either a quoted value or the word null from the
            // ConvertObject2Db helpers, so isnull supplies the default when a field is unmapped or
            // unparsable. IsSum and SBdriveID are always 0 and -1.
            string sqlValue = " values({0},{1},isnull({2},''),isnull({3},''),isnull({4},''),isnull({5},''),"+
                              "isnull({6},0),isnull({7},''), "+
                              "isnull({8},0), isnull({9},-1),isnull({10},0), "+
                              "isnull({11},0),isnull({12},0),isnull({13},-1),  "+
                              "isnull({14},''),isnull({15},0),isnull({16},''),0,-1)";
            // Each data row is inserted with its own ExecuteNonQuery call.
            for (int r = 2; r < this.m_StepGYSTree.Rows.Count; r++)
            {
                Hashtable hashValue = PrepareInsert(r);
                object odSortID = TheStepGys.SortID;

                object odTreeCode = ConvertObject2DbString(hashValue["TreeCode"]);

                object odPriceCode = ConvertObject2DbString(hashValue[PrjStepGysCols.colPriceCode]);

                object odCode = ConvertObject2DbString(hashValue[PrjStepGysCols.colCode]);

                object odTypeName = ConvertObject2DbInt(hashValue[PrjStepGysCols.colTypeName]);

                object odName = ConvertObject2DbString(hashValue[PrjStepGysCols.colName]);

                object odGGxh = ConvertObject2DbString(hashValue[PrjStepGysCols.colGGxh]);

                object odUnit = ConvertObject2DbString(hashValue[PrjStepGysCols.colUnit]);

                object odCalBase = ConvertObject2DbDouble(hashValue[PrjStepGysCols.colCalBase]);

                // The value mapped to colCalBase fills slot {6} (Amount) as a number and slot {7}
                // (CalBase) as quoted text.
                object odCalArg =  ConvertObject2DbString(hashValue[PrjStepGysCols.colCalBase]);

                 object odFixturePrice=ConvertObject2DbDouble(hashValue[PrjStepGysCols.colFixturePrice]);

                object odPriceID = ConvertObject2DbInt(hashValue[PrjStepGysCols.colPriceID]);

                object odPrice = ConvertObject2DbDouble(hashValue[PrjStepGysCols.colPrice]);

                object odFixtureTotal = ConvertObject2DbDouble(hashValue[PrjStepGysCols.colFixtureTotal]);

                object odTotal = ConvertObject2DbDouble(hashValue[PrjStepGysCols.colTotal]);

                object odMemo = ConvertObject2DbString(hashValue[PrjStepGysCols.colMemo]);

                object odMainFixture = 0;

                string _SortID = string.Format(sqlValue, new object[] {
                    odSortID.ToString(), odTreeCode.ToString(), odCode.ToString(), odName.ToString(),
                    odGGxh.ToString(), odUnit.ToString(), odCalBase.ToString(), odCalArg.ToString(),
                    odPrice.ToString(), odPriceID.ToString(), odFixturePrice.ToString(), odTotal.ToString(),
                    odFixtureTotal.ToString(), odTypeName.ToString(), odMemo.ToString(),
                    odMainFixture.ToString(), odPriceCode.ToString() });
                _SortID = sqlCMD + _SortID;
                TheStepGys.TheModule.ExecuteNonQuery(CommandType.Text, _SortID);
                
            }
			this.Close();
		}
        /// <summary>
        /// Wraps the value in single quotes and doubles any quote inside it, so it's becomes
        /// 'it''s'. A null value yields the bare word null.
        /// </summary>
        private string ConvertObject2DbString(object o)
        {
            if (o != null)
                return "'" + o.ToString().Replace("'", "''") + "'";
            else
                return "null";
        }
      public   string  ConvertObject2DbDouble(object o)
        {
            double db = CommonCSharp.Function.ToDouble(o, double.NaN );
            if (!Double.IsNaN(db))
                return "'"+db.ToString()+"'";
            else
                return "null";
        }
        /// <summary>
        /// Int32.MinValue is the sentinel for a failed conversion, so a genuine Int32.MinValue also
        /// comes out as null.
        /// </summary>
        public string ConvertObject2DbInt(object o)
        {
            int db = CommonCSharp.Function.ToInt(o, Int32.MinValue);
            if (db != Int32.MinValue)
                return "'" + db.ToString() + "'";
            else
                return "null";
        }
        /// <summary>
        /// Keys are the field indices chosen in row 1, and each maps to that row's cell. Column 0
        /// and the last column (TreeCode) are excluded, and unmapped columns are skipped. If two
        /// columns share a field, the later column wins. The tree code is stored under the key
        /// "TreeCode".
        /// </summary>
        private Hashtable PrepareInsert(int row)
        {
            Hashtable hashCol = new Hashtable();
            for (int c = 1; c < this.m_StepGYSTree.Cols.Count - 1; c++)
                if (this.m_StepGYSTree[1, c] != null)
                    hashCol[this.m_StepGYSTree[1, c]] = this.m_StepGYSTree[row, c];
            hashCol["TreeCode"] = this.m_StepGYSTree[row,this.m_StepGYSTree.Cols.Count-1];
            return hashCol;
        }
        private string genCurTreeCode()
		{
			// The query prefixes '0001' to either '0001', when the SortID has no tree codes, or
			// the largest four characters found from position 5 onward.
			string sqlMC = @"SELECT '0001'+ case isnull(len(MAX(substring(TreeCode, 5, 8))), 0) "+
				"when 0 then '0001' else MAX(substring(TreeCode, 5, 4)) end AS MaxTreeCode "+
				"FROM ProjTable WHERE (SortID = {0})";
			sqlMC =string.Format(sqlMC, TheStepGys.SortID);
			object mc = TheStepGys.TheModule.ExecuteScalar(System.Data.CommandType.Text, sqlMC);
			// Example: with no rows, "00010001" parses to 10001, which is incremented to 10002
			// before formatting.
			mc= (int.Parse(mc.ToString())+1).ToString("0#######");
			return mc.ToString();
		}

		private void btnDegrade_Click(object sender, System.EventArgs e)
		{
			// Every selected row except row 2, the first data row, goes to DegradeRow with the
			// index of the column before TreeCode. The original selection is restored afterwards.
			int top=this.m_StepGYSTree.Selection.TopRow;
			int bottom=this.m_StepGYSTree.Selection.BottomRow;
			CellRange cr  =this.m_StepGYSTree.Selection; 
			for(int i=top;i<=bottom;i++){
				if(i==2){continue;}
				IList changeValues = new ArrayList();
                TreeFunction.DegradeRow(this.m_StepGYSTree, i, this.m_StepGYSTree.Cols.Count - 2, ref changeValues);
			}
			this.m_StepGYSTree.Select(cr);
		}

		private void btnUpgrade_Click(object sender, System.EventArgs e)
		{
			// Mirrors btnDegrade_Click but calls UpgradeRow, again skipping row 2 and restoring
			// the selection.
			int top=this.m_StepGYSTree.Selection.TopRow;
			int bottom=this.m_StepGYSTree.Selection.BottomRow;
			CellRange cr  =this.m_StepGYSTree.Selection; 
			for(int i=top;i<=bottom;i++){
				if(i==2){continue;}
				IList changeValues = new ArrayList();
                TreeFunction.UpgradeRow(this.m_StepGYSTree, i, this.m_StepGYSTree.Cols.Count - 2, ref changeValues);
			}
			this.m_StepGYSTree.Select(cr);
		}
	}
}
