namespace Business.PrjDfShui
{
	/// <summary>
	/// Columns of the water parameter grid: the same layout as the electricity one.
	/// </summary>
	public class PrjSParCalCols : PrjDParCalCols
	{
	}
}
