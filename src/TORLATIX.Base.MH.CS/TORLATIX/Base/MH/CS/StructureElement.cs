namespace TORLATIX.Base.MH.CS
{
	using System;

	/// <summary>
	/// Circular mask turned into a list of pixel offsets from its centre.
	/// </summary>
	class StructureElement
	{
		private int[] m_mask;
		private int[,] m_vect;

		private int m_N;
		private int m_width = 1;
		private int m_height = 1;
		private int m_radius;
		private int m_shift;

		public int width { get { return m_width; } }
		public int height { get { return m_height; } }

		public int[,] vect { get { return m_vect; } }
		public int shift { get { return m_shift; } }
		public int radius { get { return m_radius; } }

		public StructureElement(int shift, int radius)
		{
			m_shift = shift; m_radius = radius;
			m_mask = this.createCircularMask();
			m_vect = this.calcVect();
		}

		private int[] createCircularMask()
		{
			// Width is 2 * (radius + shift) + 1. For example, radius 3 and shift 1 give a 9x9
			// mask.
			m_width = (int)((m_radius + m_shift) + 0.5) * 2 + 1;
			m_height = m_width;
			int[] mask = new int[m_width * m_width];
			int c = m_width >> 1; // mask center position
			// The +1 admits pixels just outside the radius. Radius 2 accepts i² + j² <= 5, for
			// example (1,2).
			int rr = m_radius * m_radius + 1;
			for (int i = -c; i <= c; i++)
			{
				for (int j = -c; j <= c; j++)
				{
					if (i * i + j * j <= rr)
					{
						mask[c + i + (c + j) * m_width] = 255;
						++m_N;
					}
				}
			}
			return mask;
		}

		// calc the number of non-zeroed pixels
		// calc the members: offset's row and col
		// collect the members: pointers to the image data relatively to the cener (0, 0)
		private int[,] calcVect()
		{
			int total = m_mask.Length;

			int cy = (int)Math.Floor((double)(m_height / 2));
			int cx = (int)Math.Floor((double)(m_width / 2));

			// One row per set mask pixel: row offset, column offset, value. m_N is counted in
			// createCircularMask, so it must run first.
			int[,] pVect = new int[m_N, 3];

			int i, j;
			int cnt = 0;
			for (int k = 0; k < total; ++k)
			{
				i = k / m_width;	// row
				j = k % m_width;	// col

				// check if it's non-zero
				if (m_mask[k] > 0)
				{
					pVect[cnt, 0] = i - cy;
					pVect[cnt, 1] = j - cx;
					pVect[cnt, 2] = m_mask[k];
					++cnt;
				}
			}
			return pVect;
		}
	}
}
