/*
 * Data-access layer for the material-calculation formula table, made of a grid column index class
 * and a PrjDataAccess subclass that builds stored-procedure commands. The constructor sets the
 * grid captions and the sort column. Each overridden Get_*Command method returns a new SqlCommand
 * on the shared m_Connection. The update, insert and delete commands take their parameters from
 * ParameterDefine for the row passed in.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid ;

using Business .Function  ;
using Business.Static;

namespace Business.MaterialFormal
{
     /// <summary>
    /// 计材公式维护表的列
    /// </summary>
    public class PrjMaterialFormulaCols
    {
        /// <summary>
        /// Zero-based grid positions; ItemID at 0 is also the default sort column set in the
        /// PrjMaterialFormula constructor.
        /// </summary>
        public static readonly int ItemID=0; //源ID
        public static readonly int ItemName=1; //名称
        public static readonly int Unit=2; //单位
        public static readonly int SmallOrder = 3; //小数位
    }

	/// <summary>
	/// 计材公式维护表
	/// </summary>
	public class PrjMaterialFormula : PrjDataAccess
    {
        public PrjMaterialFormula()
        {
            // Captions are pipe-separated and match the column indices above by position, so
            // ItemID, name and unit fill columns 0 to 2.
            GridCaption = "ItemID|名称|单位";
            m_ColIdex=new ColIdexs ();
            m_ColIdex.ID =PrjMaterialFormulaCols.ItemID  ; //需要排序时,默认用此列
        }
        #region 重载数据库访问模式


        /// <summary>
        /// No parameters are attached, so the stored procedure is called the same way whatever row
        /// is passed.
        /// </summary>
        public override SqlCommand Get_SelectCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "GS_PriceMaterialCalFormula_SelectAll";
            return _sqlCommand; //返回
        }
        public override SqlCommand Get_UpdateCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Update]".Trim();
            // ParameterDefine turns the row's values into SqlParameters, and each one returned is
            // attached to the command unchanged.
            SqlParameter[] sqlPamas = ParameterDefine.get_UPDATE_PriceMaterialFormula(row);
            for (int i = 0; i < sqlPamas.Length; i++)
                _sqlCommand.Parameters.Add(sqlPamas[i]);
            return _sqlCommand; //返回
        }

        public override SqlCommand Get_InsertCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Insert]";
            SqlParameter[] sqlPamas = ParameterDefine.get_INSERT_PriceMaterialFormula(row);
            for (int i = 0; i < sqlPamas.Length; i++)
                _sqlCommand.Parameters.Add(sqlPamas[i]);
            return _sqlCommand; //返回
        }

        public override SqlCommand Get_DeleteCommand(Object row)
        {
            SqlCommand _sqlCommand = new SqlCommand();
            _sqlCommand.Connection = m_Connection;
            _sqlCommand.CommandType = CommandType.StoredProcedure;
            _sqlCommand.CommandText = "[DBO].[GS_PriceMaterialCalFormula_Delete]";
            SqlParameter[] sqlPamas = ParameterDefine.get_DELETE_PriceMaterialFormula(row);
            for (int i = 0; i < sqlPamas.Length; i++)
                _sqlCommand.Parameters.Add(sqlPamas[i]);
            return _sqlCommand; //返回
        }

        #endregion



    }
}
