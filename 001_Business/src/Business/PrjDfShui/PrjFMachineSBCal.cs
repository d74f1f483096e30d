/*
 * Binds the shared leaf-machine grid to the 水泵 of an air leaf: rows of sort DFSMachine.SB, read
 * and written through the FMachineSB parameter sets. Their line totals feed _WindWaterMachineFee
 * in the air parameter grid.
 */
using System.Data.SqlClient;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// The 水泵 of an air leaf (DFSMachine.SB).
	/// </summary>
	public class PrjFMachineSBCal : PrjDfsLeafMachineCal
	{
		protected override int MachineSort { get { return DFSMachine.SB; } }
		protected override PrjDataAccess ParData { get { return TheModule.m_PrjFpar; } }
		protected override string FeeSpell { get { return "_WindWaterMachineFee"; } }
		/// <summary>
		/// With no capacity spell, the pumps' rated capacity is summed but written nowhere.
		/// </summary>
		protected override string CapacitySpell { get { return null; } }

		protected override SqlParameter[] SelectParameters(object materialCode) { return ParameterDefine.get_SELECT_FMachineSB(materialCode); }
		protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_FMachineSB(row); }
		protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_FMachineSB(row); }
		protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_FMachineSB(row); }
	}
}
