/*
 * Runs the stored procedure dbo.PR_MANUAL_CONST_Get once, at construction, with the grade, area
 * kind and engineering type. It copies each returned row into ConstTable, with the row's "name" as
 * key and its "value" as value. The double properties below do not read that table.
 */
namespace Business.PrjManualCal
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Collections;

	public class ManualConst
	{
		/// <summary>
		/// Keys and values are the raw cell objects of the "name" and "value" columns. Nothing is
		/// converted or trimmed.
		/// </summary>
		public System.Collections.Hashtable ConstTable = new Hashtable();

		public ManualConst(PrjModule module,int grade, int AreaKind, int EngineeType)
		{
			// AreaKind is sent as the @AreaCode parameter. All three values go in as Int
			// parameters.
			string strSql = "dbo.PR_MANUAL_CONST_Get";
			SqlParameter[] prams = new SqlParameter[]{	new SqlParameter("@Grade", 
				SqlDbType.Int, 20, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)),
				"", System.Data.DataRowVersion.Original, grade),
														  new SqlParameter("@EngineeType", 
															  SqlDbType.Int, 20, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)),
															  "", System.Data.DataRowVersion.Original, EngineeType),
														  new SqlParameter("@AreaCode", 
															  SqlDbType.Int, 20, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)),
															  "", System.Data.DataRowVersion.Original, AreaKind)};
			DataSet ds;
			ds = module.ExecuteDataset(strSql, prams);
			// Only the first result table is read. If it has no rows, ConstTable stays empty.
			foreach (DataRow row in ds.Tables[0].Rows)
			{
				// Assigning through the indexer overwrites. If a name appears twice, the later
				// row's value is kept and no exception is raised.
				ConstTable[row["name"]] = row["value"];
			}

		}

		public double BaseSalary
		{
			get
			{
				return 0;
			}
		}


		public double AreaNum
		{
			get
			{
				return 0;
			}
		}


		public double AreaJt
		{
			get
			{
				return 0;
			}
		}


		public double WorkJt
		{
			get
			{
				return 0;
			}
		}


		public double DinnerJt
		{
			get
			{
				return 0;
			}
		}


		public double WorkerFlJj
		{
			get
			{
				return 0;
			}
		}


		public double GhFee
		{
			get
			{
				return 0;
			}
		}


		public double OlderBxFee
		{
			get
			{
				return 0;
			}
		}


		public double DoctorBxFee
		{
			get
			{
				return 0;
			}
		}


		public double WorkBxFee
		{
			get
			{
				return 0;
			}
		}


		public double LostWorkBxJJ
		{
			get
			{
				return 0;
			}
		}

		public double HouseGjj
		{
			get
			{
				return 0;
			}
		}
	}
}
