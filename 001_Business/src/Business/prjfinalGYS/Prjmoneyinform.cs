using System.Data;
using System.Data.SqlClient;
using Business.Static;

namespace Business.prjfinalGYS
{
	/// <summary>
	/// Columns of the investment-plan settings row.
	/// </summary>
	public class PrjmoneyinformCols
	{
		public static int Colyearsum = 0;
		public static int Collevel = 1;
	}

	/// <summary>
	/// 资金计划设置 (ProjTableYearSetup, one row): the number of years of the plan and the depth of
	/// the items it lists.
	/// </summary>
	public class Prjmoneyinform : PrjDataAccess
	{
		public Prjmoneyinform() : base()
		{
		}

		/// <summary>
		/// 级别
		/// </summary>
		public int GYSlevel
		{
			get { return int.Parse(m_Row[PrjmoneyinformCols.Collevel].ToString()); }
			set { m_Row[PrjmoneyinformCols.Collevel] = value; }
		}

		/// <summary>
		/// 年数
		/// </summary>
		public int GYSyear
		{
			get { return int.Parse(m_Row[PrjmoneyinformCols.Colyearsum].ToString()); }
			set { m_Row[PrjmoneyinformCols.Colyearsum] = value; }
		}

		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[dbo].[GS_MoneyYearInfor_Select]";
			return command;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand command = new SqlCommand();
			command.Connection = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "[dbo].[GS_MoneyYearInfor_Update]";
			command.Parameters.AddRange(ParameterDefine.get_UPDATE_MoneyYearinfo(row));
			return command;
		}
	}
}
