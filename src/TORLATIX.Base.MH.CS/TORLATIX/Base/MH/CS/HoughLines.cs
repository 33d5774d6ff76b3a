/*
 * Holds a fixed-capacity array of Hough line records (value, angle, radius, count), all
 * preallocated by the constructor, plus a fill count and a minimum that start at zero.
 */
namespace TORLATIX.Base.MH.CS
{
	using System.Windows.Forms;

	// Hough lines
	class HoughLines
	{
		public int NrOf;
		public HLine[] Line;
		public int Min;

		public HoughLines(int maxlines)
		{
			NrOf = 0;
			Min = 0;
			Line = new HLine[maxlines];
			for (int i = 0; i < maxlines; i++)
				Line[i] = new HLine();
		}

		public struct HLine
		{
			public double value;
			public double alpha;
			public double radius;
			public int count;
		}
	}
}
