/*
 * Loads the classification list for the global ration sort; PrjAssortTreeCols names its three
 * column offsets, and PrjAssortMain uses the TreeCode offset to read its parent grid.
 */
using System.Data.SqlClient;
using WaterCost.Ixtator;
using Business.Function;
using System.Data;

namespace Business.Dialog.Assort
{
    /// <summary>
    /// Offsets follow the order of the captions set in the PrjAssortTree constructor.
    /// </summary>
    public class PrjAssortTreeCols
    {
        public static readonly int TreeID = 0;
        public static readonly int TreeCode = 1;
        public static readonly int Name = 2;
    }

    public class PrjAssortTree : PrjDataAccess
    {
        public PrjAssortTree():base()
        {
            base.GridCaption = "TreeID|TreeCode|分类列表";

            // Marks column 1 as the tree code column in a new ColIdexs.
            m_ColIdex = new ColIdexs();
            m_ColIdex.TreeCode = PrjAssortTreeCols.TreeCode ;
        }

        /// <summary>
        /// The row argument is ignored, so every call builds the same query.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {

            SqlCommand SqlCmd = new SqlCommand();
            SqlCmd.Connection = m_Connection;
            SqlCmd.CommandType = CommandType.StoredProcedure;
            SqlCmd.CommandText = "GsFoundation..PR_GljAssortSort_SelectAllWRationSortLogic";

            SqlParameter RationSort = new SqlParameter("@RationSort", SqlDbType.Int, 10, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, TheGlobalRationSort.ID);          

            SqlCmd.Parameters.Add(RationSort);

            return SqlCmd;
        }

        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }

    }
}
