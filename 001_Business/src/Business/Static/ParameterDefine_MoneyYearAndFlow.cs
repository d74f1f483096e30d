/*
 * Turns one row of data into arrays of SqlParameter for SQL commands, so callers can bind row
 * values by parameter name. Each static method takes an object, casts it to the shape it expects
 * (a DataRow, or an ArrayList for the flow query), and returns a new array. The methods share no
 * state and can be called in any order. One update method binds every year column of a row. A
 * second update method binds two integer fields from a different column set, a delete method binds
 * only the SortID and TreeID key pair, and a select method parses those two keys from a list, with
 * a fallback value.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using UI;
namespace Business.Static
{

	/// <summary>
	/// ParameterDefine 参数智能化定义
	/// </summary>
	public partial class ParameterDefine
	{

		#region 工程管理/投资管理/滚动计划

		#region 编写/更新SQL脚本
		/// <summary>
		/// Builds the full parameter set for updating one row: the SortID and TreeID keys,
		/// twenty-five Y amounts, twenty-five YP amounts, then Memo, name, code and total, which
		/// makes 56 parameters. The names must match the ones the command text uses, so adding a
		/// year column means adding both a Cols entry and a parameter here.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyYear(object row)
		{
			// The cast throws InvalidCastException for any argument that is not a DataRow. A null
			// argument passes the cast, and the first column lookup below then throws
			// NullReferenceException.
			System.Data.DataRow drUpdateInParameters=(System.Data.DataRow)row;
			// Every value is read from the row's current indexer when this line runs. An empty
			// cell arrives as DBNull.Value, which is sent as SQL NULL. A column missing from the
			// row's table makes the indexer throw before any array is returned. The source column
			// is empty, so a data adapter maps nothing here and each value is bound directly.
			// Decimal amounts use size 18 and scale 4, integers use size 4, and the text fields
			// are declared as NVarChar 100, 100 and 20.
			SqlParameter[] parameters={
										  new SqlParameter("@SortID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colSortID]),
										  new SqlParameter("@TreeID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colTreeID]),
										  new SqlParameter("@Y1",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY1]),
										  new SqlParameter("@Y2",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY2]),
										  new SqlParameter("@Y3",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY3]),
										  new SqlParameter("@Y4",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY4]),
										  new SqlParameter("@Y5",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY5]),
										  new SqlParameter("@Y6",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY6]),
										  new SqlParameter("@Y7",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY7]),
										  new SqlParameter("@Y8",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY8]),
										  new SqlParameter("@Y9",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY9]),
										  new SqlParameter("@Y10",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY10]),
										  new SqlParameter("@Y11",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY11]),
										  new SqlParameter("@Y12",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY12]),
										  new SqlParameter("@Y13",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY13]),
										  new SqlParameter("@Y14",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY14]),
										  new SqlParameter("@Y15",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY15]),
										  new SqlParameter("@Y16",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY16]),
										  new SqlParameter("@Y17",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY17]),
										  new SqlParameter("@Y18",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY18]),
										  new SqlParameter("@Y19",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY19]),
										  new SqlParameter("@Y20",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY20]),
										  new SqlParameter("@Y21",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY21]),
										  new SqlParameter("@Y22",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY22]),
										  new SqlParameter("@Y23",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY23]),
										  new SqlParameter("@Y24",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY24]),
										  new SqlParameter("@Y25",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colY25]),
										  new SqlParameter("@YP1",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP1]),
										  new SqlParameter("@YP2",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP2]),
										  new SqlParameter("@YP3",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP3]),
										  new SqlParameter("@YP4",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP4]),
										  new SqlParameter("@YP5",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP5]),
										  new SqlParameter("@YP6",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP6]),
										  new SqlParameter("@YP7",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP7]),
										  new SqlParameter("@YP8",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP8]),
										  new SqlParameter("@YP9",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP9]),
										  new SqlParameter("@YP10",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP10]),
										  new SqlParameter("@YP11",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP11]),
										  new SqlParameter("@YP12",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP12]),
										  new SqlParameter("@YP13",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP13]),
										  new SqlParameter("@YP14",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP14]),
										  new SqlParameter("@YP15",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP15]),
										  new SqlParameter("@YP16",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP16]),
										  new SqlParameter("@YP17",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP17]),
										  new SqlParameter("@YP18",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP18]),
										  new SqlParameter("@YP19",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP19]),
										  new SqlParameter("@YP20",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP20]),
										  new SqlParameter("@YP21",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP21]),
										  new SqlParameter("@YP22",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP22]),
										  new SqlParameter("@YP23",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP23]),
										  new SqlParameter("@YP24",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP24]),
										  new SqlParameter("@YP25",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colYP25]),
										  new SqlParameter("@Memo",System.Data.SqlDbType.NVarChar,100,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colMemeo]),
										  new SqlParameter("@name",System.Data.SqlDbType.NVarChar,100,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colname]),
										  new SqlParameter("@code",System.Data.SqlDbType.NVarChar,20,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colcode]),
										  new SqlParameter("@total",System.Data.SqlDbType.Decimal,18,System.Data.ParameterDirection.Input,false,0,4,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.coltotalMoney])
									  };

			// The array is newly built on each call, so a caller can add it to a command without
			// affecting later calls.
			return parameters;
		}
		/// <summary>
		/// Binds only the level and yearsum integers, read through prjfinalGYS.PrjmoneyinformCols
		/// rather than PrjMoneyYyearCols. The row passed in must therefore come from a table that
		/// has those columns, not from the year-money row used above.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyYearinfo(object row)
		{
			// The same cast rules apply as in the update above: a non-DataRow argument throws
			// here, and a null argument throws at the first column read.
			System.Data.DataRow drUpdateInParameters=(System.Data.DataRow)row;
			// The two values keep their order and types from the row. They are not checked against
			// each other, and both are bound as Int with size 4.
			SqlParameter[] parameters={
										   new SqlParameter("@level",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,drUpdateInParameters[Business.prjfinalGYS.PrjmoneyinformCols.Collevel]),
										   new SqlParameter("@yearsum",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Current,drUpdateInParameters[Business.prjfinalGYS.PrjmoneyinformCols.Colyearsum])
									   };
			// Both parameters are inputs, so the command cannot write back to this array.
			return parameters;
		}
		/// <summary>
		/// Binds only the SortID and TreeID pair from the row, so a delete matches rows by these
		/// two keys and ignores every amount column.
		/// </summary>
		public static SqlParameter[] get_DELETE_MoneyYear(object row)
		{
			// Like the update methods, this requires a DataRow. Its SortID and TreeID columns must
			// hold values that fit Int, or sending the command fails.
			System.Data.DataRow drUpdateInParameters=(System.Data.DataRow)row;
			// The names and types here are identical to the first two parameters of
			// get_UPDATE_MoneyYear, so both commands see the keys the same way.
			SqlParameter[] parameters={
										  new SqlParameter("@SortID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colSortID]),
										  new SqlParameter("@TreeID",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,drUpdateInParameters[Business.PrjMoneyYyear.PrjMoneyYyearCols.colTreeID])
									  };

			// The array holds exactly two parameters, SortID first and TreeID second.
			return parameters;
		}
		/// <summary>
		/// Reads the key pair from a list instead of a DataRow: element 0 is the sort id and
		/// element 1 is the tree id. Each element goes through ToString and int.Parse, so either
		/// strings or boxed numbers are accepted.
		/// </summary>
		public static SqlParameter[] get_SELECT_MoneyFlow(object row)
		{
			// This cast sits outside the try block, so a non-ArrayList argument still throws
			// InvalidCastException. A null list passes the cast and is handled by the catch below.
			ArrayList arrayListInParameters=(ArrayList)row;
			// -9000 is the value bound when the input cannot be read as two integers.
			int nSortId=-9000,nTreeId=-9000;
			// Any failure inside this block falls back to -9000: a null list, fewer than two
			// elements, a null element, or text that is not a whole number.
			try
			{
				// For example, the list {"12", 7} gives nSortId 12 and nTreeId 7. Text such as
				// "12.5" or " " makes int.Parse throw.
				nSortId=int.Parse(arrayListInParameters[0].ToString());
				// If this parse fails after the first one has succeeded, nSortId already holds its
				// parsed value. For {"12", "x"}, nSortId is 12 when the exception is thrown.
				nTreeId=int.Parse(arrayListInParameters[1].ToString());
			}
			catch(Exception)
			{
				// Both values are reset, not just the one that failed. In the {"12", "x"} case
				// this binds -9000 and -9000, not 12 and -9000, so a half-parsed pair is never
				// sent.
				nSortId=-9000;
				nTreeId=-9000;
			}

			// The parameter names here are lower-case @sortid and @treeid, unlike @SortID and
			// @TreeID in the update and delete arrays. The values are the parsed integers or the
			// -9000 fallback, never the raw list elements.
			SqlParameter[] parameters={
										  new SqlParameter("@sortid",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,nSortId),
										  new SqlParameter("@treeid",System.Data.SqlDbType.Int,4,System.Data.ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Current,nTreeId)
									  };

			// No exception from parsing reaches the caller. An unreadable list shows up only as
			// the -9000 keys in the returned parameters.
			return parameters;
		}
		#endregion

		#endregion
	}
}
