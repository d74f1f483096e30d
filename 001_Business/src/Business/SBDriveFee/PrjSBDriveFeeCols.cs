/*
 * Holds fixed column positions for the PrjSBDriveFee grid, numbered 0 to 15 with one index per
 * column, so code can address cells by name instead of by number. The numbers must stay in step
 * with the grid's column layout and caption order. Reordering a column means renumbering every
 * entry that follows it.
 */
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Business.Static;
using Business.Function;
using C1.Win.C1Command;
using System.Data.SqlClient;


namespace Business.SBDriveFee
{
    public class PrjSBDriveFeeCols
    {
        public static readonly int colSBDriveID = 0;
        public static readonly int colSBUserCode = 1;
        public static readonly int colSBName = 2;
        public static readonly int colSBtype = 3;
        public static readonly int colSBFrom = 4;
        public static readonly int colSBTrainlength = 5;
        public static readonly int colSBCarlength = 6;
        public static readonly int coldSBCarAndTrain = 7;
        public static readonly int colSBDriveBXFee = 8;
        public static readonly int colSBBuyBGFee = 9;
        public static readonly int colSBBigAddFee = 10;
        //营地转移运费中的“次数”列
        public static readonly int colSBnumforFee = 11;

        public static readonly int colSBAllFee = 12;

        //是否手动输入合计列
        public static readonly int ColSBisByhand = 13;
        public static readonly int colSBFeeformula = 14;
        //用于营地转移运费中的“其他”列
        public static readonly int colSBfeeOther = 15;

    }
}
