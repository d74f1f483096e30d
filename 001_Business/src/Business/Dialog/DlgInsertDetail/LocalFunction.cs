/*
 * Splits a target value across the rows of a lookup table by linear interpolation. Each chosen
 * source row is read through its Number and NumberSort columns, copied into tbl, and its weight is
 * stored in rowsAmount keyed by the new row. CalcluteInterpolateRows first calls getRowsInfoStruct
 * to find the smallest and largest plain rows and the row whose NumberSort begins with 增. It then
 * takes one of four paths: a below-range or exact match at weight 1.0, bracketing between the
 * nearest lower and higher values, extrapolation from the two largest values, or the largest row
 * plus a multiple of the 增 row.
 */
using System;
using System.Data;
using System.Collections;

namespace Business.Dialog.DlgInsertDetail
{
	/// <summary>
	/// LocalFunction 的摘要说明。
	/// </summary>
	public class LocalFunction
	{
		/// <summary>
		/// Scan result of getRowsInfoStruct. The sentinel start values let the first plain row win
		/// both comparisons. increaseNumber stays NaN and IncressRow null when no NumberSort begins
		/// with 增, and maxRow and minRow stay null when there is no plain row.
		/// </summary>
		public class LocalFunctionStruct
		{
			public	bool							addFlag = false;
			public	System.Data.DataRow				IncressRow = null;
			public	System.Data.DataRow				minRow = null;
			public	System.Data.DataRow				maxRow = null;
			public	double							increaseNumber = double.NaN;
			public	double							maxNumber = double.MinValue;
			public	double							minNumber = double.MaxValue;
		};
		public LocalFunction()
		{
		}
		//复制一个dataRow
		public static void CopySameRow2Row(System.Data.DataRow sourceRow,System.Data.DataRow toRow)
		{
			for (int i = 0; i < sourceRow.ItemArray.Length;i++)
			{
				toRow[i] = sourceRow[i];
			}
		}
		//根据给定的值带增的插值计算插值法
		private static void CalcluteInterpolateRowsWithAdd(double model,System.Data.DataRowCollection rows,System.Data.DataTable tbl,ref Hashtable rowsAmount)
		{
			// Reached only when model is at or above the largest plain value and a 增 row exists.
			// The largest row goes in at 1.0 and the 增 row covers the excess: with maxNumber 20,
			// increaseNumber 5 and model 32, the excess is 12 and the weight is 12/5 = 2.4.
			LocalFunctionStruct info = getRowsInfoStruct(rows);
			
			System.Data.DataRow newRow = tbl.NewRow();
			CopySameRow2Row(info.maxRow,newRow);
			tbl.Rows.Add(newRow);
			rowsAmount[newRow] = 1.0;

			model -= info.maxNumber;
			double intMulti = System.Math.Round(model/info.increaseNumber,2);
			
			newRow = tbl.NewRow();
			CopySameRow2Row(info.IncressRow,newRow);
			tbl.Rows.Add(newRow);
			rowsAmount[newRow] = intMulti;
			
		}//end of function

		//和不带增环境的插值计算
		private static void CalcluteInterpolateRowsWithoutAdd(double model,System.Data.DataRowCollection rows,System.Data.DataTable tbl,ref Hashtable rowsAmount)
		{
			//在这里比以前的算法好在：就是当插值元素个数大于2的时候，计算的方式要方便一点
			//找到大于拟和数的最小值
			int idxLeft = 0;
			// Picks the largest Number as the right row and the next largest, at another index, as
			// the left, then extrapolates past the top. Scanning from the end with a strict
			// comparison sends ties to the higher index. With values 10 and 20 and model 25, the
			// 10 row gets weight -0.5 and the 20 row gets 1.5.
			int idxRight = rows.Count;
			double maxDiff = double.MinValue;
			//减数
			for (int i = (rows.Count-1) ; i >= 0 ; i--)
			{
				double t1 = double.Parse(rows[i]["Number"].ToString());
				if (t1 > maxDiff)
				{
					maxDiff = t1;
					idxRight = i;
				}
			}
			maxDiff = double.MinValue;
			//被减数
			for (int i = (rows.Count-1) ; i >= 0 ; i--)
			{
				double t1 = double.Parse(rows[i]["Number"].ToString());
				if (t1 > maxDiff && i != idxRight)
				{
					maxDiff = t1;
					idxLeft = i;
				}
			}
			DataRow rightRow = rows[idxRight];
			DataRow leftRow = rows[idxLeft];
            CalcluteInterpolateRowsNormal(model, leftRow, rightRow, tbl, ref rowsAmount);
		}//end of function

		//一般的插值计算
		private static void CalcluteInterpolateRowsNormal(double model,System.Data.DataRow leftRow,System.Data.DataRow rightRow,System.Data.DataTable tbl,ref Hashtable rowsAmount)
		{
			// The two weights sum to 1 before they are rounded to two decimals. With v1 10, v2 20
			// and model 14, the left row gets (20-14)/10 = 0.6 and the right row gets (14-10)/10 =
			// 0.4. A weight that rounds to zero means the target sits on the other row, so no row
			// is added for it.
			double v1 = double.Parse(leftRow["Number"].ToString());
			double v2 = double.Parse(rightRow["Number"].ToString());
			double mulit21 = System.Math.Round((v2-model)/(v2-v1),2);
			double mulit11 = System.Math.Round((model-v1)/(v2-v1),2);
				
			System.Data.DataRow newRow = null;
			if (System.Math.Abs(mulit21)>0.0001)
			{
				newRow = tbl.NewRow();
				CopySameRow2Row(leftRow,newRow);
				tbl.Rows.Add(newRow);
				rowsAmount[newRow] = mulit21;
			}//第一个的长度不为0
			if (System.Math.Abs(mulit11)>0.0001)
			{
				newRow = tbl.NewRow();
				CopySameRow2Row(rightRow,newRow);
				tbl.Rows.Add(newRow);
				rowsAmount[newRow] = mulit11;
			}//第二个的长度不为0
		}//end of function

		//一般的插值计算
		private static void CalcluteInterpolateRowsNormal(double model,System.Data.DataRowCollection rows,System.Data.DataTable tbl,ref Hashtable rowsAmount)
		{
			//通用的算法
			int idxLeft = 0;
			// Finds the nearest value strictly below model and the nearest strictly above,
			// skipping 增 rows; an equal value fits neither side. The entry calls this only when
			// model is below the largest plain value, so an upper row exists.
			int idxRight = rows.Count;
			double diffLeft = double.MaxValue;
			double diffRight = double.MaxValue;
			for (int i = 0; i < rows.Count ;i++)
			{
				if (rows[i]["NumberSort"].ToString().StartsWith("增"))
				{
					continue;
				}//跳过插值元素文本中所有含"增"的行
				//获取插值元素的值
				double t1 = double.Parse(rows[i]["Number"].ToString());
				double diff = model - t1;
				if (diff > 0 && diff < diffLeft )
				{
					idxLeft = i;
					diffLeft = diff;
				}//要保证是比model小的最接近的值
				diff = -1 * diff;
				if (diff > 0 && diff < diffRight)
				{
					idxRight = i;
					diffRight = diff;
				}//要保证是比model大的最接近的值
			}//for

			DataRow rightRow = rows[idxRight];
			DataRow leftRow = rows[idxLeft];
            CalcluteInterpolateRowsNormal(model, leftRow, rightRow, tbl, ref rowsAmount);
		}//end of function

		//返回一个包含关键信息的结构
		private static LocalFunctionStruct getRowsInfoStruct(System.Data.DataRowCollection rows)
		{
			//拟和数据
			LocalFunctionStruct info = new LocalFunctionStruct();
			// Number is parsed before the empty check, so every row needs a numeric Number. If
			// several rows start with 增, the last one wins.
			for (int i = 0; i < rows.Count; i++)
			{
				double v1 = double.Parse(rows[i]["Number"].ToString());
				string t1 = rows[i]["NumberSort"].ToString();
				if (t1.Equals(""))
				{
					continue;
				}//if
				if ("增".Equals(t1.Substring(0,1)))
				{
					info.IncressRow = rows[i];
					info.addFlag = true;
					info.increaseNumber = v1;
				}
				else
				{
					if (info.maxNumber < v1)
					{
						info.maxRow = rows[i];
						info.maxNumber = v1;
					}
					if (info.minNumber > v1)
					{
						info.minRow = rows[i];
						info.minNumber = v1;
					}
				}//else
			}//for
			return info;
		}//end of function

		//根据给定的值插值插值法
		public static void CalcluteInterpolateRows(double model,System.Data.DataRowCollection rows,System.Data.DataTable tbl,ref Hashtable rowsAmount)
		{
			LocalFunctionStruct info = getRowsInfoStruct(rows);

			// A target at or below the smallest plain value uses the smallest row at 1.0; an exact
			// match found below replaces it.
			System.Data.DataRow minRow = null;
			if (model <= info.minNumber )	minRow = info.minRow;
			for (int i = 0; i < rows.Count; i++)
			{
				//拟合数的最小值位于插值元素的最小值之前
				double t1 = double.Parse(rows[i]["Number"].ToString());
				if (System.Math.Abs(model - t1) < 0.000001)
				{
					if (rows[i]["NumberSort"].ToString().StartsWith("增"))
					{
						continue;
					}//跳过插值元素文本中所有含"增"的行
					minRow = rows[i];
					break;
				}//找到第一个与拟和数相等的索引数值
			}//for

			// The checks run in order, so a below-range or exact match takes precedence over the
			// three interpolation paths.
			if (minRow != null )
			{
				System.Data.DataRow newRow = tbl.NewRow();
				CopySameRow2Row(minRow,newRow);
				tbl.Rows.Add(newRow);
				rowsAmount[newRow] = 1.0;
			}//如果拟和数据处在区间的不带增最小值的位置短路算法
			else if (model < info.maxNumber)
			{
				CalcluteInterpolateRowsNormal(model,rows,tbl,ref rowsAmount);
			}//算法1 一般算法
			else if (!info.addFlag)
			{
				CalcluteInterpolateRowsWithoutAdd(model,rows,tbl,ref rowsAmount);
			}//算法2 不带增环境的算法
			else 
			{
				CalcluteInterpolateRowsWithAdd(model,rows,tbl,ref rowsAmount);
			}//算法3 带增环境的算法
		}//end of function
	}
}
