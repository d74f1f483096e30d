/*
 * Column positions for a tree grid, and a data-access class that loads its rows with
 * GS_DTree_Select and saves changes with GS_DTree_Update. The class exposes the price and the
 * by-hand flag of the row held in m_Row as typed properties.
 */
using System.Data;
using System.Data.SqlClient;
using WaterCost.Ixtator;

using C1.Win.C1FlexGrid;
using System.Windows.Forms;

using Business.Static;

namespace Business.PrjDfShui
{
	public class PrjDNotgridCols
	{
        public static int ColTreeId          = 0  ;
        public static int ColTreeCode        = 1  ;
        public static int ColMaterialCode    = 2  ;
        public static int ColName            = 3  ;
        public static int ColSpell           = 4  ;
        public static int ColUnit            = 5  ;
        public static int ColBasePriceNumber = 6;
        public static int ColBaseprice       = 7;
        public static int ColSJPercent       = 8;
        public static int Colprice           = 9;
        public static int ColIsByHand        = 10;
        public static int ColSort            = 11;

	}
	public class PrjDnotgrid:PrjDataAccess
	{	
		    /// <summary>
		    /// Reads and writes the Colprice cell of m_Row. With no row it reads 0 and ignores
		    /// writes, and the cell's text must parse as a decimal.
		    /// </summary>
		    public decimal TotolDfee
        {
            get
            {
               
                if(m_Row ==null)
                    return new decimal(0);
                else
                    return decimal.Parse(m_Row[PrjDNotgridCols.Colprice].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjDNotgridCols.Colprice] = value;
            }
        }
        /// <summary>
        /// Works the same way for ColIsByHand: it reads false when there is no row, and the cell
        /// text must parse as a bool, True or False in any case.
        /// </summary>
        public bool isbyhand
        {
            get
            {
                if (m_Row == null)
                    return false;
                else
                    return bool.Parse(m_Row[PrjDNotgridCols.ColIsByHand].ToString());
            }
            set
            {
                if (m_Row != null)
                    m_Row[PrjDNotgridCols.ColIsByHand] = value;
            }
        }
        
       
        public PrjDnotgrid()
		{ 
           
        }
        /// <summary>
        /// No parameters are attached, so the row argument does not change what is loaded.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row) 
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DTree_Select]";
            cmd.Connection = m_Connection;

            return cmd;
        
    
        }
        /// <summary>
        /// The update's parameter values come from the row through
        /// ParameterDefine.get_UPDATE_DTree.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row) 
        {

            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DTree_Update]";
            cmd.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_DTree(row);
                for (int i = 0; i < parameters.Length; ++i)
                    cmd.Parameters.Add(parameters[i]);
                

            return cmd;
        
        
        }
        
		
        
	}
}
