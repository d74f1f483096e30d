/*
 * Gives the nine machine-list column positions, matching the nine captions in the constructor.
 * Get_SelectCommand returns a stored-procedure command on the inherited m_Connection, which the
 * caller executes.
 */
using Business;
using Business.Static;
using System.Data.SqlClient;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjMachineMainCols 机械表
	/// </summary>
	public class PrjMachineMainCols
	{
		public	 static int GLJCode			= 0	;
		public	 static int Name				= 1	;
		public	 static int Spell			= 2	;
		public	 static int Unit			= 3	;
		public	 static int GGName			= 4	;
		public	 static int GGNumeric		= 5	;
		public	 static int Price			= 6	;
		public	 static int LimitPrice		= 7	;
		public	 static int Memo			= 8	;
	};
	/// <summary>
	/// PrjMachineMain 的摘要说明。
	/// </summary>
	public class PrjMachineMain : PrjDataAccess
	{
		public PrjMachineMain()
		{
			GridCaption = "代号|名称|Spell|单位|规格名称|规格|预算价格|基价|备注";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(System.Object row)
		{
			System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();
			command.Connection  = m_Connection;
			command.CommandType = System.Data.CommandType.StoredProcedure;
			command.CommandText = "GS_Machine_Select_For_InsertDialog";
			// The row argument is passed to ParameterDefine, and each parameter it returns is
			// added in array order, so the parameters come entirely from that helper.
			SqlParameter [] parameters = ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
			for (int i =0; i < parameters.Length;i++)
			{
				command.Parameters.Add(parameters[i]);
			}
			return command;
		}
	}
}
