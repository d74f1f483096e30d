/*
 * Maps one money-final row to typed values and database commands. PrjAllGysinforCols fixes six
 * column indexes, and PrjAllGysinfor's properties read and write m_Row at those indexes. The class
 * also supplies the select and update stored-procedure commands.
 */
using System.Data.SqlClient;
using Business.Static;

namespace Business.prjfinalGYS
{
	public class PrjAllGysinforCols
	{
		#region 常量
		public static   int     ColId=0;
		public static   int     ColCaption=1;
		public static   int     ColbankMoney=2;
		public static   int     ColbaseFeeP=3;
		public static   int     ColPriceDiffFee=4;
        public static int ColIsByhand = 5;
		#endregion
	}

	
	
	public class PrjAllGysinfor:PrjDataAccess
	{
		#region 属性

		#region ----属性  GYSID

		/// <summary>
		/// Each property returns 0 or false while no current row is set and ignores writes then; a
		/// value that does not parse makes the getter throw.
		/// </summary>
		public int GYSID
		{
			get
			{ 
				if(m_Row!=null)
					return int.Parse(m_Row[PrjAllGysinforCols.ColId].ToString());
				else
					return 0;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColId]=value;
			}
		}

		#endregion
		#region ----属性  GYScaption

		/// <summary>
		/// The caption column is read and written as a decimal.
		/// </summary>
		public decimal GYScaption
		{
			get
			{ 
				if(m_Row!=null)
					return decimal.Parse(m_Row[PrjAllGysinforCols.ColCaption].ToString());
				else
					return 0;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColCaption]=value;
			}
		}

		#endregion

		#region ----属性  GYSbankNum

		public decimal GYSbankNum
		{
			get
			{ 
				if(m_Row!=null)
					return decimal.Parse(m_Row[PrjAllGysinforCols.ColbankMoney].ToString());
				else
					return 0;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColbankMoney]=value;
			}
		}

		#endregion
		#region ----属性  baseFeeP

		public decimal baseFeeP
		{
			get
			{ 
				if(m_Row!=null)
					return decimal.Parse(m_Row[PrjAllGysinforCols.ColbaseFeeP].ToString());
				else
					return 0;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColbaseFeeP]=value;
			}
		}

		#endregion
		#region ----属性  PriceDiffFee

		public decimal PriceDiffFee
		{
			get
			{ 
				if(m_Row!=null)
					return decimal.Parse(m_Row[PrjAllGysinforCols.ColPriceDiffFee].ToString());
				else
					return 0;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColPriceDiffFee]=value;
			}
		}

		#endregion


		#region ----属性  GYSByhand

		public bool GYSByhand
		{
			get
			{ 
				// bool.Parse accepts only true or false text, in any letter case, with optional
				// surrounding whitespace.
				if(m_Row!=null)
					return bool.Parse(m_Row[PrjAllGysinforCols.ColIsByhand].ToString());
				else
					return false;
			}

			set
			{
				if(m_Row!=null)
					m_Row[PrjAllGysinforCols.ColIsByhand]=value;
			}
		}

		#endregion

		#endregion
		#region 构造函数
		public PrjAllGysinfor():base()
		{
		}

		#endregion

		#region 基类抽象方法的重载

		#region 抽象方法的重载

		/// <summary>
		/// 找得到结果数据集
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		public override SqlCommand Get_SelectCommand(object row)
		{
			System.Data.SqlClient.SqlCommand SelectCommand = new System.Data.SqlClient.SqlCommand();

			SelectCommand.Connection = m_Connection;
			SelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
			
			// No parameters are added and the row argument is not used, so every call runs the
			// same query.
			SelectCommand.CommandText = "[dbo].[GS_MoneyFinalInfor_Select]";
			
		
			SelectCommand.Connection = m_Connection ;
			
			return SelectCommand;
		}


		public override SqlCommand Get_UpdateCommand(object row)
		{
			System.Data.SqlClient.SqlCommand UpdateCommand = new System.Data.SqlClient.SqlCommand();
			
			UpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
			
			UpdateCommand.CommandText = "[dbo].[GS_MoneyFinalInfor_Update]";

			UpdateCommand.Connection = m_Connection ;

			// The update's parameters are built from the row passed in and added in the order
			// returned.
			System.Data.SqlClient.SqlParameter[] ps = ParameterDefine.get_UPDATE_MoneyFinalinfo(row);
			for(int i=0; i < ps.Length; i++)
			{
				UpdateCommand.Parameters.Add(ps[i]);
			}	
			
			return UpdateCommand;
		}
		#endregion

		#endregion
	}
}
