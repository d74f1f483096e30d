/*
 * Binds the shared leaf-machine grid to the 水泵 of a water leaf: rows of sort DFSMachine.SB, read
 * and written through the SMachineSB parameter sets. Line totals feed _BengMachineFee, and
 * capacity × quantity feeds _BengNum, in the water parameter grid m_PrjSpar.
 */
using System.Data.SqlClient;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// The 水泵 of a water leaf (DFSMachine.SB).
	/// </summary>
	public class PrjSMachineSBCal : PrjDfsLeafMachineCal
	{
		protected override int MachineSort { get { return DFSMachine.SB; } }
		protected override PrjDataAccess ParData { get { return TheModule.m_PrjSpar; } }
		protected override string FeeSpell { get { return "_BengMachineFee"; } }
		protected override string CapacitySpell { get { return "_BengNum"; } }

		protected override SqlParameter[] SelectParameters(object materialCode) { return ParameterDefine.get_SELECT_SMachineSB(materialCode); }
		protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_SMachineSB(row); }
		protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_SMachineSB(row); }
		protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_SMachineSB(row); }
	}
}
