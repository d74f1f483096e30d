/*
 * Column-index tables and data-access classes for the semi-price and sub-price pages of the
 * insert-detail dialog. Each GridCaption lists column titles in the order of its matching Cols
 * class, and each select command calls a stored procedure.
 */
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog.DlgInsertDetail;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	public class PrjSemiPriceCols
	{
		/// <summary>
		/// Indices follow PrjSemiPrice.GridCaption, from PriceID at 0 through Unit at 4.
		/// </summary>
		public static readonly int PriceID = 0;
		public static readonly int PriceCode = 1;
		public static readonly int Name = 2;
		public static readonly int Price = 3;
		public static readonly int Unit = 4;
	}

    public class PrjSemiPrice : Business.PrjDataAccess
    {
        public PrjSemiPrice()
        {
            GridCaption = "PriceID|编号|名称|单价|单位";
        }


        /// <summary>
        /// The row argument is ignored and no parameters are added, so every call runs the same
        /// query.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SemiPrice_Select";
            return cmd;
        }
    }//class PrjSemiPrice


    public class PrjSubpriceCols
    {
        /// <summary>
        /// Indices follow PrjSubPrice.GridCaption, from RationID at 0 through Unit at 3.
        /// </summary>
        public static readonly int RationID = 0;
        public static readonly int RationCode = 1;
        public static readonly int Name = 2;
        public static readonly int Unit = 3;
    }

    public class PrjSubPrice : Business.PrjDataAccess
    {
        public PrjSubPrice()
        {
            GridCaption = "RationID|定额号|名称|单位";
        }


        /// <summary>
        /// As with PrjSemiPrice, the row argument is ignored and the command has no parameters.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Sub_Price_Select";
            return cmd;
        }
    }//class PrjSubPrice
}
