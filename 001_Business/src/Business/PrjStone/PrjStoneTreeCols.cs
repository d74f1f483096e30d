/*
 * Zero-based column positions for the mix-ratio detail rows; the main price class uses them to
 * read and rewrite GljCode, Name and TreeCode, and their order 0 to 19 matches the column list
 * exported from PriceSslTable.
 */
namespace Business.PrjStone
{
    public class PrjStoneTreeCols
    {
        public static int ColTreeId = 0;//砂石料配比单号TreeID
        public static int ColTreeCode = 1;//配比单号
        public static int ColGljCode = 2;//砂石料代号GljCode
        public static int ColUserCode = 3;//职工代号UserCode
        public static int ColName = 4;//材料名称
        public static int ColUnit = 5;//单位
        public static int ColAmount = 6;//定额含量   
        public static int ColPriceID = 7;//混料配比定额ID
        public static int ColPrice = 8;//单价
        public static int ColPricenum = 9;//混料配比定额含量
        public static int ColPriceCode = 10;//混料配比定额号
        public static int ColQcNum = 11;//骨料含水率
        public static int ColPriceQlID = 12;//外加剂配比定额ID  
        public static int ColPriceQl = 13;//外加剂配比定额价
        public static int ColPriceQlcode = 14;//外加剂配比定额号
        public static int ColpriceQLNum = 15;//外加剂配比定额含量
        public static int ColPriceZSNum = 16;//掺合料配比定额含量
        /// <summary>
        /// Coltotalpercent and ColTotal map to two separate columns, totalpercent and Total.
        /// </summary>
        public static int Coltotalpercent = 17;//所有配比之和
        public static int ColTotal = 18;//所有的配比之和
        public static int ColMemo = 19;//备注

    }
}
