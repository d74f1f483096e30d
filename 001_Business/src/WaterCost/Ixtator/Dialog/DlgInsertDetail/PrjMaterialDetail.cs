/*
 * Gives the eight material-list column positions, including the main-material flag at 6, matching
 * the captions set in the constructor. Get_SelectCommand returns an unexecuted stored-procedure
 * command on the inherited m_Connection for the caller to run.
 */
using System;
using System.Data;

namespace WaterCost.Ixtator.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjMaterialDetailCols 材料
	/// </summary>
	public class PrjMaterialDetailCols
	{
		public	static int ColGLjCode		= 0		;
		public	static int ColName			= 1		;
		public	static int ColSpell			= 2		;
		public	static int ColUnit			= 3		;
		public	static int ColPrice			= 4		;
		public	static int ColLimitPrice	= 5		;
		public	static int ColIsMainMaterial =6	;
		public	static int ColMemo			= 7		;
	};

    public class PrjMaterialDetail : Business.PrjDataAccess
    {
        public PrjMaterialDetail()
        {
            GridCaption = "代号|名称|Spell|单位|价格|基价|是否主材|备注";
        }

        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(System.Object row)
        {
            System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_Material_Select_For_InsertDialog";

            // The same ParameterDefine helper used by the machine and labour lists turns the row
            // into the parameter array. Each parameter is appended in order, so whatever that
            // helper returns is what the procedure receives.
            System.Data.SqlClient.SqlParameter[] parameters = Business.Static.ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                command.Parameters.Add(parameters[i]);
            }
            return command;
        }
    }
}
