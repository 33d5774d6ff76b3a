namespace TORLATIX.Base.MH.CS
{
	using System;

	/// <summary>
	/// A point or difference in a three-dimensional space, such as a colour.
	/// </summary>
	public class clsVector3D
	{
		public double x, y, z;

		public clsVector3D(double x, double y, double z)
		{
			this.x = x;
			this.y = y;
			this.z = z;
		}

		public static clsVector3D operator -(clsVector3D a, clsVector3D b)
		{
			return new clsVector3D(a.x - b.x, a.y - b.y, a.z - b.z);
		}

		public double Length()
		{
			return Math.Sqrt(x * x + y * y + z * z);
		}
	}
}
