/*
 * Gives column indexes for the material detail grid. The number of formula item columns is read at
 * run time from the row count of PriceMaterialCalFormula. Columns 0 to 5 are fixed. The formula
 * columns follow from 6, and every later index is shifted by their count. The count is cached in
 * static fields until NeedRefresh is set. TheModule must be assigned before any shifted index is
 * read.
 */
namespace Business.PrjMaterialCal
{
	using System;
	using System.Data;
	using System.Windows.Forms;

	
	public class PrjMaterialDetailCols
	{

		public PrjMaterialDetailCols()
		{
		}

		/// <summary>
		/// Any assignment clears the cached array. Assigning false therefore makes later reads
		/// return null, and all shifted indexes fall back to their base values.
		/// </summary>
		public static bool NeedRefresh
		{
			set
			{
				_NeedRefresh = value;
				_ColItemFromFormula = null;
			}
		}
		
		public static PrjModule TheModule = null;

		private static int[] _ColItemFromFormula = null;
		private static bool _NeedRefresh = true;
		public static int ColAllowDelete = 0;
		public static int ColTreeId = 1;			//ID
		public static int ColGLjCode = 2;			//工料机编码
		public static int ColName = 3; 				//名称
		public static int ColSpell = 4;
		public static int ColUnit = 5;
		public static int[] ColItemFromFormula//公式中包含的字段列表
		{
			get
			{
				if (_NeedRefresh)
				{
					try
					{
						string sql = "select count(*) from PriceMaterialCalFormula";
						object obj = TheModule.ExecuteScalar(CommandType.Text, sql);
						// The flag is cleared before the cast. After a zero count or a failure,
						// the array stays null and the query is not repeated until NeedRefresh is
						// set again.
						_NeedRefresh = false;
						// count(*) returns an int, so unboxing the scalar to int works.
						int count = (int)obj;
						if (count > 0)
						{
							_ColItemFromFormula = new int[count];
							for(int i = 0 ; i < count ; i++)
								_ColItemFromFormula[i] = ColUnit + i + 1;

						}
						return _ColItemFromFormula; 
					}
					catch(System.Exception err)
					{
						Business.Function.ExceptionFinction.HandleOtherExption(err, null);
					}
				}

				return _ColItemFromFormula;
				
			}
		}

		public static int ColDriveSortID
		{
			get
			{
				// Each shifted getter reads ColItemFromFormula and may run the query. With 3
				// formula columns this returns 9, ColPrice returns 12 and ColUsed returns 19.
				if (ColItemFromFormula == null )
					return 6 ;
				else
					return ColItemFromFormula.Length + 6;
			}
		}

		public static int ColDriveFee
		{
			get
			{
				if (ColItemFromFormula == null)
					return 7 ;
				else
					return ColItemFromFormula.Length + 7;
			}
		}

		public static int ColDriveSortFeeName
		{
			get
			{
				if (ColItemFromFormula == null)
					return 8;
				else
					return ColItemFromFormula.Length + 8;
			}
		}

		public static int ColPrice
		{
			get
			{
				if (ColItemFromFormula == null)
					return 9 ;
				else
					return ColItemFromFormula.Length + 9;
			}
		}

		public static int ColLimitPrice
		{
			get
			{
				if (ColItemFromFormula == null)
					return 10 ;
				else
					return ColItemFromFormula.Length + 10;
			}
		}

		public static int ColIsMainMaterial
		{
			get
			{
				if (ColItemFromFormula == null)
					return 11 ;
				else
					return ColItemFromFormula.Length + 11;
			}
		}

		public static int MasterGive
		{
			get
			{
				if (ColItemFromFormula == null)
					return 12 ;
				else
					return ColItemFromFormula.Length + 12;
			}
		}

		public static int NotAdjust
		{
			get
			{
				if (ColItemFromFormula == null)
					return 13 ;
				else
					return ColItemFromFormula.Length + 13;
			}
		}

		public static int ColMemo
		{
			get
			{
				if (ColItemFromFormula == null)
					return 14 ;
				else
					return ColItemFromFormula.Length + 14;
			}
		}

		public static int ColOrderPrice
		{
			get
			{
				if (ColItemFromFormula == null)
					return 15;
				else
					return ColItemFromFormula.Length + 15;
			}
		}

		public static int ColUsed
		{
			get
			{
				if (ColItemFromFormula == null)
					return 16 ;
				else
					return ColItemFromFormula.Length + 16;
			}
		}
	}
}
