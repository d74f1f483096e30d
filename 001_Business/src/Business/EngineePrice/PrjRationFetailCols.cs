/*
 * Holds sixteen static read-only integer column indexes, numbered 0 to 15 without gaps.
 */
namespace Business.EngineePrice
{
    public class PrjRationFetailCols    
    {
        /// <summary>
        /// Inserting a column means renumbering every later field. Because these are readonly
        /// rather than const, they cannot be switch case labels.
        /// </summary>
        public static readonly int SmallOrder = 0;
        public static readonly int GljId = 1;
        public static readonly int GljCode = 2;
        public static readonly int Name = 3;
        public static readonly int Unit = 4;
        public static readonly int Price = 5;
        public static readonly int LimitPrice = 6;
        public static readonly int OldAmount = 7;
        public static readonly int ChangeFormula = 8;
        public static readonly int NewAmount = 9;
        public static readonly int FeeRate = 10;
        public static readonly int CalState = 11;
        public static readonly int Memo = 12;
        public static readonly int GljSort = 13;
        public static readonly int Team = 14;
        public static readonly int RationID = 15;
    }
}
