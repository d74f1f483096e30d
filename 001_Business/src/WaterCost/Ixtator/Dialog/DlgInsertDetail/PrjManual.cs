/*
 * Gives the seven labour-list column positions in the same order as the constructor's captions.
 * Get_SelectCommand builds a stored-procedure command on the inherited m_Connection and leaves
 * running it to the caller.
 */
using Business;
using Business.Static;
using System.Data.SqlClient;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjManualCols 人工表
	/// </summary>
	public class PrjManualCols
	{
		public	static readonly int GljCode			= 0	;
		public	static readonly int Name			= 1	;
		public	static readonly int Spell			= 2	;
		public	static readonly int Unit			= 3	;
		public	static readonly int Price			= 4	;
		public	static readonly int LimitPrice		= 5	;
		public	static readonly int Memo			= 6	;
	};
	/// <summary>
	/// PrjManual 的摘要说明。
	/// </summary>
	public class PrjManual : PrjDataAccess
	{
		public PrjManual()
		{
			GridCaption = "编号|名称|Spell|单位|单价|基价|备注";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(System.Object row)
		{
			System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();
			command.Connection  = m_Connection;
			command.CommandType = System.Data.CommandType.StoredProcedure;
			command.CommandText = "GS_Manual_Select_For_InsertDialog";
			// The selection row goes to ParameterDefine, which supplies every parameter, and they
			// are added in the order it returns them.
			SqlParameter [] parameters = ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
			for (int i =0; i < parameters.Length;i++)
			{
				command.Parameters.Add(parameters[i]);
			}
			return command;
		}
	}//class ending
}
