/*
 * Builds arrays of SqlParameter that carry one DataRow's fields into SQL commands for money-flow
 * detail rows, final money rows, final summary info and people-move rows. Each method casts its
 * object argument to a DataRow, reads the cells it needs once, and returns a new array. The names,
 * types and sizes in that array must line up with the parameters the target command declares. The
 * methods share no state and can be called in any order. Only the people-move set has update,
 * insert and delete variants, and only the insert variant gets a value back, through an output
 * parameter.
 */
using System.Data;
using System.Data.SqlClient;

namespace Business.Static
{
	/// <summary>
	/// PrjFinal模块相关参数定义
	/// </summary>
	public partial class ParameterDefine
	{
		/// <summary>
		/// Maps a money-flow detail row to the 33 parameters of its update: two integer keys,
		/// twenty-five decimal columns YP1 through YP25, three text fields, a percent, a year and a
		/// sort value. The array length must equal the number of assigned slots. Adding a field
		/// means raising 33 as well, or the assignment throws IndexOutOfRangeException; a slot left
		/// unassigned stays null.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyFlow(object row)
		{
			// The cast throws InvalidCastException for anything that isn't a DataRow. A null
			// argument passes the cast but fails at the first indexer read below.
			DataRow r = (DataRow)row;
			SqlParameter[] parms = new SqlParameter[33];
			// Each cell is read when its line runs, so later edits to the row are not seen unless
			// the method is called again. An empty cell comes back as DBNull.Value, which
			// SqlClient sends as SQL NULL. Each column constant must resolve to a column of the
			// row's table, or the indexer throws.
			parms[0]=new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colSortID]);
			parms[1]=new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colTreeID]);
			// Decimal parameters declare size 18, precision 0 and scale 4, so values are described
			// with four digits after the point, for example 1234.5678. In this method YPn sits in
			// slot n+1, so YP1 is slot 2 and YP25 is slot 26.
			parms[2]=new SqlParameter("@YP1",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP1]);
			parms[3]=new SqlParameter("@YP2",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP2]);
			parms[4]=new SqlParameter("@YP3",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP3]);
			parms[5]=new SqlParameter("@YP4",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP4]);
			parms[6]=new SqlParameter("@YP5",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP5]);
			parms[7]=new SqlParameter("@YP6",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP6]);
			parms[8]=new SqlParameter("@YP7",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP7]);
			parms[9]=new SqlParameter("@YP8",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP8]);
			parms[10]=new SqlParameter("@YP9",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP9]);
			parms[11]=new SqlParameter("@YP10",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP10]);
			parms[12]=new SqlParameter("@YP11",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP11]);
			parms[13]=new SqlParameter("@YP12",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP12]);
			parms[14]=new SqlParameter("@YP13",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP13]);
			parms[15]=new SqlParameter("@YP14",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP14]);
			parms[16]=new SqlParameter("@YP15",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP15]);
			parms[17]=new SqlParameter("@YP16",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP16]);
			parms[18]=new SqlParameter("@YP17",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP17]);
			parms[19]=new SqlParameter("@YP18",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP18]);
			parms[20]=new SqlParameter("@YP19",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP19]);
			parms[21]=new SqlParameter("@YP20",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP20]);
			parms[22]=new SqlParameter("@YP21",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP21]);
			parms[23]=new SqlParameter("@YP22",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP22]);
			parms[24]=new SqlParameter("@YP23",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP23]);
			parms[25]=new SqlParameter("@YP24",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP24]);
			parms[26]=new SqlParameter("@YP25",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colYP25]);
			// For variable-length types the size caps what is sent, so a 150-character memo goes
			// out as its first 100 characters. VarChar also sends the text as non-Unicode.
			parms[27]=new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colMemo]);
			parms[28]=new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colname]);
			parms[29]=new SqlParameter("@code",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colcode]);
			// The parameter name and the column constant differ here and on the next line. The
			// parameter name must match the command's declared name exactly, whatever the row's
			// column is called.
			parms[30]=new SqlParameter("@SomePercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colSomeperccent]);
            parms[31]=new SqlParameter("@FixtureComYear",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colfitureyear]);
            parms[32] = new SqlParameter("@moneysort", SqlDbType.Int,4, ParameterDirection.Input, false, 0, 0, "", DataRowVersion.Proposed, r[PrjMoneyYyear.PrjMoneyFlowDetailCols.colmoneysort]);
			return parms;
		}
		/// <summary>
		/// Maps a summary row to five parameters: four decimal percentages or fees with scale 4,
		/// plus a bit flag. It reads a different column set than the other methods, so the row
		/// passed in must come from a table that has those columns.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyFinalinfo(object row)
		{
			DataRow r = (DataRow)row;
			SqlParameter[] parms = new SqlParameter[5];
			parms[0]=new SqlParameter("@CaptionPercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[prjfinalGYS.PrjAllGysinforCols.ColCaption]);
			parms[1]=new SqlParameter("@BankMoneyPercent",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[prjfinalGYS.PrjAllGysinforCols.ColbankMoney]);
			parms[2]=new SqlParameter("@basefeeP",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[prjfinalGYS.PrjAllGysinforCols.ColbaseFeeP]);
			parms[3]=new SqlParameter("@pricedifffee",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[prjfinalGYS.PrjAllGysinforCols.ColPriceDiffFee]);
			// A Bit parameter takes a boolean cell. A DBNull cell is sent as NULL, not as false.
			parms[4]=new SqlParameter("@IsByhand",SqlDbType.Bit,1,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[prjfinalGYS.PrjAllGysinforCols.ColIsByhand]);
			return parms;
		}
		/// <summary>
		/// Maps a final money row to 30 parameters. It has the same shape as the money-flow update,
		/// minus the sort key, percent, year and sort value, and with a total added at the end.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyFinal(object row)
		{
			DataRow r = (DataRow)row;
			// Slot 0 is the key and slot 29 the total. The YP columns fill slots 1 to 25, so YPn
			// is slot n here, one lower than in the money-flow update; any caller that reads
			// parameters by index must use this layout.
			SqlParameter[] parms = new SqlParameter[30];
			parms[0]=new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colTreeID]);
			parms[1]=new SqlParameter("@YP1",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP1]);
			parms[2]=new SqlParameter("@YP2",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP2]);
			parms[3]=new SqlParameter("@YP3",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP3]);
			parms[4]=new SqlParameter("@YP4",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP4]);
			parms[5]=new SqlParameter("@YP5",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP5]);
			parms[6]=new SqlParameter("@YP6",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP6]);
			parms[7]=new SqlParameter("@YP7",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP7]);
			parms[8]=new SqlParameter("@YP8",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP8]);
			parms[9]=new SqlParameter("@YP9",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP9]);
			parms[10]=new SqlParameter("@YP10",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP10]);
			parms[11]=new SqlParameter("@YP11",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP11]);
			parms[12]=new SqlParameter("@YP12",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP12]);
			parms[13]=new SqlParameter("@YP13",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP13]);
			parms[14]=new SqlParameter("@YP14",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP14]);
			parms[15]=new SqlParameter("@YP15",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP15]);
			parms[16]=new SqlParameter("@YP16",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP16]);
			parms[17]=new SqlParameter("@YP17",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP17]);
			parms[18]=new SqlParameter("@YP18",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP18]);
			parms[19]=new SqlParameter("@YP19",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP19]);
			parms[20]=new SqlParameter("@YP20",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP20]);
			parms[21]=new SqlParameter("@YP21",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP21]);
			parms[22]=new SqlParameter("@YP22",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP22]);
			parms[23]=new SqlParameter("@YP23",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP23]);
			parms[24]=new SqlParameter("@YP24",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP24]);
			parms[25]=new SqlParameter("@YP25",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colYP25]);
			parms[26]=new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colMemo]);
			parms[27]=new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colname]);
			// The row's code column is sent under the name @usercode here, while the money-flow
			// update sends its code as @code. The two commands expect different names for it.
			parms[28]=new SqlParameter("@usercode",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.colcode]);
			parms[29]=new SqlParameter("@total",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyFinalCol.coltotalMoney]);
			return parms;
		}
		/// <summary>
		/// Maps a people-move row to the 11 parameters of its update, with TreeID as an input that
		/// identifies the row to change. SqlClient binds by name, so the slot order here, which
		/// differs from the insert, only matters to callers that read parameters by index.
		/// </summary>
		public static SqlParameter[] get_UPDATE_MoneyPeopleMove(object row)
		{
			DataRow r = (DataRow)row;
			SqlParameter[] parms = new SqlParameter[11];
			// The tree id comes from the row here. In the insert variant the same name is an
			// output instead.
			parms[0]=new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreeid]);
			parms[1]=new SqlParameter("@totol",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltotol]);
			parms[2]=new SqlParameter("@treecode",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreecode]);
			parms[3]=new SqlParameter("@code",SqlDbType.VarChar,50,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcode]);
			parms[4]=new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colname]);
			parms[5]=new SqlParameter("@formula",SqlDbType.VarChar,200,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colformula]);
			parms[6]=new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.ColUnit]);
			parms[7]=new SqlParameter("@codesort",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcodesort]);
			parms[8]=new SqlParameter("@memo",SqlDbType.VarChar,500,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colmemo]);
			parms[9]=new SqlParameter("@amount",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colamount]);
			parms[10]=new SqlParameter("@price",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colprice]);
			return parms;
		}
		public static SqlParameter[] get_INSERT_MoneyPeopleMove(object row)
		{
			DataRow r = (DataRow)row;
			SqlParameter[] parms = new SqlParameter[11];
			// No value is supplied because the direction is Output, and the row's own tree id cell
			// is not read. The row may therefore still have an empty key when this is built.
			parms[0]=new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Output,false,0, 0, "",DataRowVersion.Proposed,null);
			// The ten inputs match those of the update by name, type and size. A change to one
			// field's type or length belongs in both methods, or the two commands will receive the
			// same cell described differently.
			parms[1]=new SqlParameter("@totol",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltotol]);
			parms[2]=new SqlParameter("@code",SqlDbType.VarChar,50,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcode]);
			parms[3]=new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.ColUnit]);
			parms[4]=new SqlParameter("@treecode",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreecode]);
			parms[5]=new SqlParameter("@name",SqlDbType.VarChar,100,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colname]);
			parms[6]=new SqlParameter("@formula",SqlDbType.VarChar,200,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colformula]);
			parms[7]=new SqlParameter("@memo",SqlDbType.VarChar,500,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colmemo]);
			parms[8]=new SqlParameter("@amount",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colamount]);
			parms[9]=new SqlParameter("@price",SqlDbType.Decimal,18,ParameterDirection.Input,false,0, 4, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colprice]);
			parms[10]=new SqlParameter("@codesort",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Colcodesort]);
			return parms;
		}
		/// <summary>
		/// Builds the single key parameter for deleting a people-move row. Only the tree id cell is
		/// read, so the row's other columns play no part.
		/// </summary>
		public static SqlParameter[] get_DELETE_MoneyPeopleMove(object row)
		{
			DataRow r = (DataRow)row;
			SqlParameter[] parms = new SqlParameter[1];
			// If the cell is DBNull, the key is sent as NULL.
			parms[0]=new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,false,0, 0, "",DataRowVersion.Proposed,r[PrjMoneyYyear.PrjMoneyPeopleMoveCols.Coltreeid]);
			return parms;
		}
	}
}
