/*
 * Lists the four column positions of the append-ration list in the same order as the caption set
 * in the constructor. Get_SelectCommand ignores its row argument and returns a parameterless
 * stored-procedure command bound to the inherited m_Connection, without executing it.
 */
using Business;
using Business.Static;
using System.Data;
using System.Data.SqlClient;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjAppendCols 附加定额列
	/// </summary>
	public class PrjAppendCols
	{
		public	static readonly int		AppendRationCode =0		;
		public	static readonly int		Name			= 1		;
		public	static readonly int		Spell			= 2		;
		public	static readonly int		Unit			= 3		;
	};

	public class PrjAppend : PrjDataAccess
	{
		public PrjAppend() 
		{
			GridCaption = "定额号|名称|Spell|单位";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(System.Object row)
		{
			System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();
			command.Connection  = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_AppendRation_SelectAll";
			return command;
		}

	}//class ending
}
