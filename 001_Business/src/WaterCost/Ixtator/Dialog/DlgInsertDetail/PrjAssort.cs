/*
 * Gives the eight column positions of the assort list, and the captions set in the constructor
 * follow the same order. Get_SelectCommand ignores the row it receives and returns a
 * stored-procedure command on the inherited m_Connection with no parameters; the caller runs it.
 */
using Business;
using Business.Static;
using System.Data;
using System.Data.SqlClient;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjAssortCols 配比列
	/// </summary>
	public class PrjAssortCols
	{
		public	static int 	GljCode =0		;
		public	static int 	Name			= 1		;
		public	static int 	Spell			= 2		;
		public	static int 	Unit			= 3		;
		public	static int 	Price			= 4		;
		public	static int 	LimitPrice		= 5		;
		public	static int 	Memo			= 6		;
		public	static int 	ToPrinter		= 7		;
	};
	public class PrjAssort : PrjDataAccess
	{
		public PrjAssort() 
		{
			GridCaption = "编号|名称|Spell|单位|预算单价|基价|Memo|ToPrinter";
		}
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(System.Object row)
		{
			System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();
			command.Connection  = m_Connection;
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = "GS_Assort_Select";
			return command;
		}
	}//class ending
}
