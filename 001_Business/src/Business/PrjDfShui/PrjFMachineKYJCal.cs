/*
 * Binds the shared leaf-machine grid to the 空压机 of an air leaf: rows of sort DFSMachine.KYJ, read
 * and written through the FMachineKYJ parameter sets. Their line totals feed _WindMachinefee, and
 * capacity × quantity feeds _WindMachineNum, in the air parameter grid; both are inputs of
 * _WindFee.
 */
using System.Data.SqlClient;
using Business.Static;

namespace Business.PrjDfShui
{
	/// <summary>
	/// The 空压机 of an air leaf (DFSMachine.KYJ).
	/// </summary>
	public class PrjFMachineKYJCal : PrjDfsLeafMachineCal
	{
		protected override int MachineSort { get { return DFSMachine.KYJ; } }
		protected override PrjDataAccess ParData { get { return TheModule.m_PrjFpar; } }
		protected override string FeeSpell { get { return "_WindMachinefee"; } }
		protected override string CapacitySpell { get { return "_WindMachineNum"; } }

		protected override SqlParameter[] SelectParameters(object materialCode) { return ParameterDefine.get_SELECT_FMachineKYJ(materialCode); }
		protected override SqlParameter[] InsertParameters(object row) { return ParameterDefine.get_insert_FMachineKYJ(row); }
		protected override SqlParameter[] UpdateParameters(object row) { return ParameterDefine.get_update_FMachineKYJ(row); }
		protected override SqlParameter[] DeleteParameters(object row) { return ParameterDefine.get_DELETE_FMachineKYJ(row); }
	}
}
