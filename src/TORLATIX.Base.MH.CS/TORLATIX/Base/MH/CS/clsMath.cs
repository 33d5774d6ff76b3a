namespace TORLATIX.Base.MH.CS
{
	using System;

	/// <summary>
	/// Delegate for the median routines of clsMath used by the median filters.
	/// </summary>
	public delegate int SortingDelegate(int[] values);

	/// <summary>
	/// Math helpers of the image library: clamping, medians, distances, factorial and Fourier transform.
	/// The median index is (Length - 1) / 2, as in clsBMP.MedianUpdate.
	/// </summary>
	public static class clsMath
	{
		public static int Clamp(int value, int min, int max)
		{
			return value < min ? min : value > max ? max : value;
		}

		public static double Clamp(double value, double min, double max)
		{
			return value < min ? min : value > max ? max : value;
		}

		public static byte ByteClamp(int value)
		{
			return (byte)(value < 0 ? 0 : value > 255 ? 255 : value);
		}

		/// <summary>
		/// Sorts the array in place (comb sort) and returns its median.
		/// </summary>
		public static int Combsort(int[] values)
		{
			int gap = values.Length;
			bool swapped = true;
			while (gap > 1 || swapped)
			{
				gap = Math.Max(1, gap * 10 / 13);
				swapped = false;
				for (int i = 0; i + gap < values.Length; i++)
				{
					if (values[i] > values[i + gap])
					{
						int t = values[i]; values[i] = values[i + gap]; values[i + gap] = t;
						swapped = true;
					}
				}
			}
			return values[(values.Length - 1) / 2];
		}

		public static float Combsort(float[] values)
		{
			Array.Sort(values);
			return values[(values.Length - 1) / 2];
		}

		/// <summary>
		/// Median of 9 values; the array keeps its order.
		/// </summary>
		public static int OptMed9(int[] values)
		{
			return Median(values);
		}

		/// <summary>
		/// Median of 25 values; the array keeps its order.
		/// </summary>
		public static int OptMed25(int[] values)
		{
			return Median(values);
		}

		/// <summary>
		/// Median of the values; the array keeps its order.
		/// </summary>
		public static int Median(int[] values)
		{
			return Combsort((int[])values.Clone());
		}

		public static double GetEuclideanDistance(double[] a, double[] b)
		{
			double sum = 0;
			for (int i = 0; i < a.Length; i++)
				sum += (a[i] - b[i]) * (a[i] - b[i]);
			return Math.Sqrt(sum);
		}

		public static int Factorial(int n)
		{
			int f = 1;
			for (int i = 2; i <= n; i++)
				f *= i;
			return f;
		}

		/// <summary>
		/// Discrete Fourier transform of n complex samples (re, im) into (outRe, outIm). The forward
		/// transform is scaled by 1/n, so outRe[0] is the mean; the inverse is not scaled.
		/// </summary>
		public static void FFT(int n, bool inverse, ref double[] re, ref double[] im, ref double[] outRe, ref double[] outIm)
		{
			double sign = inverse ? 1 : -1;
			double scale = inverse ? 1 : 1.0 / n;
			for (int k = 0; k < n; k++)
			{
				double sr = 0, si = 0;
				for (int t = 0; t < n; t++)
				{
					double a = sign * 2 * Math.PI * ((long)k * t % n) / n;
					sr += re[t] * Math.Cos(a) - im[t] * Math.Sin(a);
					si += re[t] * Math.Sin(a) + im[t] * Math.Cos(a);
				}
				outRe[k] = sr * scale;
				outIm[k] = si * scale;
			}
		}
	}
}
