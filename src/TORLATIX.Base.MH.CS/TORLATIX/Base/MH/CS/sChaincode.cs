namespace TORLATIX.Base.MH.CS
{
	using System.Drawing;

	/// <summary>
	/// The outline of an object: start corner, direction letters (n, e, s, w), enclosed area,
	/// perimeter with cut corners and bounding box.
	/// </summary>
	public struct sChaincode
	{
		public Point start;
		public string code;
		public int area;
		public double perimeter;
		public Rectangle region;
	}

	/// <summary>
	/// Sums of the image per row (horizontal) and per column (vertical).
	/// </summary>
	public struct sProjection
	{
		public int[] horizontal;
		public int[] vertical;
	}
}
