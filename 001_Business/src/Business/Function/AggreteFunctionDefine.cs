using System;
using System.Collections;
using C1.Win.C1FlexGrid;

namespace Business.Function
{
	/// <summary>
	/// 树型节点的汇总方法 (AggreteFunction): each takes the child nodes of one node.
	/// A cell that is empty or not a number counts as 0.
	/// </summary>
	public class AggreteFunctionDefine
	{
		/// <summary>
		/// The sum of col over the nodes.
		/// </summary>
		public static double Sum(ArrayList _rows, int col, int colPercent)
		{
			double sum = 0;
			foreach (Node node in _rows)
				sum += ToNumber(node.Row[col]);
			return sum;
		}

		/// <summary>
		/// The sum of col times colPercent/100 over the nodes: 200 at 100 and 100 at 50 give 250.
		/// </summary>
		public static double PercentSum(ArrayList _rows, int col, int colPercent)
		{
			double sum = 0;
			foreach (Node node in _rows)
				sum += ToNumber(node.Row[col]) * ToNumber(node.Row[colPercent]) / 100;
			return sum;
		}

		private static double ToNumber(object value)
		{
			double number;
			if (value == null || value is DBNull) return 0;
			if (value is IConvertible && !(value is string))
			{
				try { return Convert.ToDouble(value); }
				catch (Exception) { return 0; }
			}
			return double.TryParse(value.ToString().Trim(), out number) ? number : 0;
		}
	}
}
