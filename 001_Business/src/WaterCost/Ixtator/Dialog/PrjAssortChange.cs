/*
 * Loads the adjustment methods for the current ration sort into a three-column grid and writes
 * each row's select flag back by its method ID. Only the select column can be edited, and after an
 * edit every other data row's cell in that column is set to false, so one choice stands.
 */
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using CommonCSharp;
using C1.Win.C1FlexGrid;
using Business;

namespace WaterCost.Ixtator.Dialog
{
    /// <summary>
    /// 定额类别选择表格列
    /// </summary>
	public class PrjAssortChangeCol
	{
        /// <summary>
        /// 类别ID
        /// </summary>
        public static readonly int CalID = 0;
        /// <summary>
        /// 类别名称
        /// </summary>
        public static readonly int Calname = 1;
        /// <summary>
        /// 是否选中
        /// </summary>
        public static readonly int CalisSelect = 2;
	}

	/// <summary>
	/// 工程的类别数据
	/// </summary>
	public class PrjAssortChange : PrjDataAccess
	{
		public PrjAssortChange()
		{
			GridCaption = "编号|调整方法|选择";
		}

		/// <summary>
		/// 返回用于下载数据集合的命令
		/// </summary>
		/// <returns>任务</returns>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand m_command = new SqlCommand();
			m_command.Connection = m_Connection;

			m_command.CommandType = CommandType.Text;


			m_command.CommandText = "SELECT ChangeWayID,WayName,isSelect "
				+ "from GSfoundation.dbo.gljAssortChange where rationsort=@rationsort";
			// Rows are filtered by the globally current ration sort, so the grid only shows
			// methods for that sort.
			m_command.Parameters.AddWithValue("@rationsort", TheGlobalRationSort.ID);

			return m_command;
		}

		/// <summary>
		/// 返回保存数据集合的命令
		/// </summary>
		/// <param name="row">数据行</param>
		/// <returns>任务</returns>
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand m_command = new SqlCommand();
			m_command.Connection = m_Connection;
			
			m_command.CommandType = CommandType.Text;			
			DataRow dr = (DataRow)row;

			// The select flag is stored as an int, and a value that cannot be converted becomes 0.
			int changeid=Function.ToInt(dr[PrjAssortChangeCol.CalisSelect],0);
			// An ID that cannot be converted becomes -1.
			int changewayid=Function.ToInt(dr[PrjAssortChangeCol.CalID],-1);
			string str = "UPDATE gsFoundation.dbo.gljAssortChange SET "
				+ "isselect =@isselect WHERE changewayid=@changewayid";
			m_command.CommandText = str;
			m_command.Parameters.AddWithValue("@isselect", changeid);
			m_command.Parameters.AddWithValue("@changewayid", changewayid);

			return m_command;
		}

        /// <summary>
        /// 编辑前
        /// </summary>
		public override void OnBeforeEdit(BaseGrid grid,RowColEventArgs e)
		{
			base.OnBeforeEdit(grid,e);

			// Column indices here count from the first non-fixed column, so ColFixed is added. Any
			// other column cancels the edit.
			if(e.Col != grid.ColFixed+PrjAssortChangeCol.CalisSelect)
				e.Cancel = true;

        }
        /// <summary>
        /// 编辑后
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);
            // For example, with three data rows and the second one just checked, the first and
            // third rows are set to false and the second keeps its value.
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                if (i == e.Row)
                    continue;

                grid[i, e.Col] = false;

            }

        }

	}
}
