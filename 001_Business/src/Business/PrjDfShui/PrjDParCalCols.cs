/*
 * Zero-based data-column positions of the parent parameter grid. PrjDMachineCal finds rows by
 * their trimmed ColFldEle_SPell value and writes the engine sums into ColFldEle_Num.
 */
using System.Data.SqlClient;
using WaterCost.Ixtator;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using Business.Function;


namespace Business.PrjDfShui
{
	public class PrjDParCalCols
	{
		
        public static int ColparID = 0;              //序号
        public static int ColGljCode = 1;             //工料机代号
        public static int ColFldEle_ID = 2;
        public static int ColFldEle_Para = 3;
        public static int ColFldEle_Unit = 4;       
        public static int ColFldEle_Num = 5;        
        public static int ColFldEle_Memo = 6;      
        public static int ColFldEle_SPell = 7;
        public static int Colsort = 8;
        

		

	}

}
