/*
 * Applies per-pixel and windowed image filters directly to the bitmap held in m_bitmap, plus AND
 * and OR combinations that return a new clsBMP. The managed paths lock the bitmap with LockBits
 * and walk it through a raw byte pointer, using m_stride bytes per row and m_bytePerPixel bytes
 * per pixel. They treat the first three bytes of a pixel as its colour channels. Windowed filters
 * other than the edge filters write results into a scratch array the size of the pixel buffer and
 * copy the interior back afterwards, so each window reads unmodified source pixels. Several
 * methods hand the work to clsIPP when USEIPP is set and return. Region overloads pass the
 * rectangle through CheckRegion first and offset the base pointer to its top-left corner.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace TORLATIX.Base.MH.CS
{
	public partial class clsBMP : IDisposable
	{
    /// <summary>
    /// Median filter over the interior of region. The window is (2r+1) by (2r+1) pixels, with r
    /// clamped to 1..6, and output pixels lie at least r pixels from each region edge, so the
    /// window never reads outside the region. The window walks in a serpentine, right along one row
    /// and left along the next, so each move brings in only one new column or row. Radius 1 and 2
    /// keep the window in ring-ordered arrays and recompute the median each step; larger radii call
    /// MedianUpdate with the outgoing and incoming values instead.
    /// </summary>
    public unsafe void MedianFilter(int filterradius,
      Rectangle region)
    {
      // Filtering happens only when CheckRegion returns true; it takes the region by ref, so the
      // rectangle used below is whatever it leaves there.
      if (CheckRegion(ref region, m_width, m_height))
      {
        // Clamped before the clsIPP call, so clsIPP also receives a radius in 1..6.
        filterradius = clsMath.Clamp(filterradius, 1, 6);

        if (USEIPP)
        {
          clsIPP.Median(m_bitmap, filterradius, region);
          return;
        }

        // Results go to this scratch buffer, indexed with the same region-relative offsets as
        // SrcPointer, so later windows still read original pixels; it is copied back at the end.
        byte[] tempBytes = new byte[m_height * m_stride];

        // Output rows run from offsety to sy-1 and columns from offsetx to sx-1, region-relative;
        // for r = 2 and a region 10 pixels high that is rows 2..7, leaving an r-pixel frame
        // unchanged.
        int offsety = filterradius;
        int sy = region.Height - filterradius;

        int offsetx = filterradius;
        int sx = region.Width - filterradius;

        // divoffset is the window side in pixels (2r+1) and filterdiameter its last index (2r);
        // for r = 1 the window is 3x3, divlen is 9, and step is the window width in bytes.
        int filterdiameter = 2 * filterradius;
        int divoffset = filterdiameter + 1;

        int divlen = divoffset * divoffset;
        int step = divoffset * m_bytePerPixel;
        // line2 is the window height in bytes; moving down one row, the row leaving the window
        // lies line2 bytes above the row entering it.
        int line2 = divoffset * m_stride;

        // Kept as a local because the r >= 3 path negates it at each row turn to walk the other
        // way, while m_bytePerPixel stays positive for the offset tables.
        int bytesPerPixel = m_bytePerPixel;
        int[] cordR = new int[divlen];
        int[] cordG = new int[divlen];
        int[] cordB = new int[divlen];

        // For radius 1 and 2 the chosen function gets a whole window channel array and its return
        // value is used as that channel's median; other radii use Combsort once to seed the
        // MedianUpdate path.
        SortingDelegate fastsort;
        switch (filterradius)
        {
          case 1:
            fastsort = clsMath.OptMed9;
            break;
          case 2:
            fastsort = clsMath.OptMed25;
            break;
          default:
            fastsort = clsMath.Combsort;
            break;
        }

        int[,] basecord = new int[divoffset, divoffset];
        int basex;
        int index;
        // basecord[x, y] is the byte offset of window cell (x, y) from the window centre: (y - r)
        // * m_stride + (x - r) * m_bytePerPixel. For r = 1, 3 bytes per pixel and stride 300,
        // basecord[0,0] is -303 and basecord[2,2] is 303.
        for (index = 0, basex = -filterradius * (m_stride + m_bytePerPixel);
             index < divoffset;
             index++, basex += m_stride)
          for (int x = 0, posx = basex; x < divoffset; x++, posx += m_bytePerPixel)
            basecord[x, index] = posx;

        // The whole image is locked and SrcPointer starts at the region's top-left corner, so every
        // offset below is relative to the region and rows are m_stride apart.
        BitmapData srcData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        // Offset of the first output pixel relative to the region corner; it follows the
        // serpentine and marks where the current window's median is stored.
        int cursor = offsety * m_stride + offsetx * m_bytePerPixel;
        int curpointer;
        // edgecol is the window column that enters on a horizontal move: 2r (right edge) while
        // moving right, flipped to 0 at each row turn.
        int edgecol = filterdiameter;

        int medR;
        int medG;
        int medB;

        byte* SrcPointer = (byte*)srcData.Scan0.ToPointer() + region.Y * m_stride + region.X * m_bytePerPixel;

        // Seeds the three channel arrays with the first window in row-major order, slot y *
        // divoffset + x, which matches curoffset and curpointer both starting at 0.
        int ptr = 0;
        for (int y = 0; y < divoffset; y++)
          for (int x = 0; x < divoffset; x++, ptr++)
          {
            cordR[ptr] = SrcPointer[cursor + basecord[x, y]];
            cordG[ptr] = SrcPointer[cursor + basecord[x, y] + 1];
            cordB[ptr] = SrcPointer[cursor + basecord[x, y] + 2];
          }

        // Radii 1 and 2 overwrite slots in place. curoffset is the column slot holding the column
        // about to leave, and curpointer is the ring row holding the oldest row; doend is true
        // while moving right.
        if (filterradius < 3)
        {
          int curoffset = 0;
          int newoffset = 0;
          bool doend = true;
          curpointer = 0;

          for (int y = offsety; y < sy; y++)
          {
            for (int x = offsetx; x < sx; x++)
            {
              tempBytes[cursor] = (byte)fastsort(cordR);
              tempBytes[cursor + 1] = (byte)fastsort(cordG);
              tempBytes[cursor + 2] = (byte)fastsort(cordB);

              // There is no horizontal move after the last column of a row; the window goes down
              // instead.
              if (x < (sx - 1))
              {
                // Moving right, the slot at curoffset holds the leftmost column, which leaves;
                // moving left, it holds the rightmost. For r = 1 moving right from curoffset 0,
                // the steps overwrite slots 0, 1, 2 and then wrap back to 0.
                newoffset = curoffset;

                if (doend == true)
                {
                  cursor += m_bytePerPixel;
                  curoffset++;
                }
                else
                {
                  cursor -= m_bytePerPixel;
                  curoffset--;
                }

                if (curoffset < 0)
                  curoffset = filterdiameter;
                if (curoffset >= divoffset)
                  curoffset = 0;

                // Ring row slot rows holds window row rows - curpointer (the row ring's rotation).
                for (int rows = 0; rows < divoffset; rows++)
                {
                  int index2 = cursor + basecord[edgecol, (rows - curpointer + divoffset) % divoffset];

                  cordR[newoffset] = SrcPointer[index2];
                  cordG[newoffset] = SrcPointer[index2 + 1];
                  cordB[newoffset] = SrcPointer[index2 + 2];

                  newoffset += divoffset;
                }
              }
            }

            // Move down one row; the new window differs from the old one only by its bottom row.
            cursor += m_stride;

            // At the turn, the slot to overwrite next changes from the leftmost column to the
            // rightmost, which sits one slot back (or one slot forward when turning right again).
            // For r = 1 after two rightward steps curoffset is 2; it drops to 1, the slot holding
            // the rightmost column.
            if (doend == true)
            {
              doend = false;
              curoffset--;
              if (curoffset < 0)
                curoffset = divoffset - 1;
            }
            else
            {
              doend = true;
              curoffset++;
              if (curoffset >= divoffset)
                curoffset = 0;
            }

            edgecol = filterdiameter - edgecol;

            // The new bottom row is written over the ring row at curpointer, which holds the row
            // that just left the top of the window.
            if (y < (sy - 1))
            {
              // Ring column slot cols holds window column cols minus the column ring's rotation
              // (curoffset, or curoffset + 1 while moving left).
              newoffset = curpointer * divoffset;
              for (int cols = 0; cols < divoffset; cols++)
              {
                int index2 = cursor + basecord[(cols - (doend ? curoffset : curoffset + 1) + divoffset) % divoffset, filterdiameter];

                cordR[newoffset] = SrcPointer[index2];
                cordG[newoffset] = SrcPointer[index2 + 1];
                cordB[newoffset] = SrcPointer[index2 + 2];

                newoffset++;
              }
              // Advance to the row slot that is now oldest, wrapping within 0..2r.
              curpointer++;
              if (curpointer >= divoffset)
                curpointer = 0;
            }
          }
        }
        else
        {
          // Radius 3 and above: the first window's median is computed once. Afterwards each move
          // hands MedianUpdate the channel array, the leaving value and the entering value, and
          // keeps the returned value as the current median.
          medR = fastsort(cordR);
          medG = fastsort(cordG);
          medB = fastsort(cordB);

          for (int y = offsety; y < sy; y++)
          {
            for (int x = offsetx; x < sx; x++)
            {
              tempBytes[cursor] = (byte)medR;
              tempBytes[cursor + 1] = (byte)medG;
              tempBytes[cursor + 2] = (byte)medB;

              if (x < sx - 1)
              {
                // bytesPerPixel is negative on leftward rows, so this advances in the current
                // direction.
                cursor += bytesPerPixel;

                for (int rows = 0; rows < divoffset; rows++)
                {
                  // The entering column is at edgecol, and the leaving column lies one window
                  // width (step bytes) behind it. Moving right with r = 3, the entering column is
                  // at x offset +3 and the leaving one at -4; after step is negated the pair is -3
                  // and +4.
                  int newoffset = cursor + basecord[edgecol, rows];
                  int oldoffset = newoffset - step;

                  medR = MedianUpdate(
                    cordR,
                    SrcPointer[oldoffset],
                    SrcPointer[newoffset]);
                  medG = MedianUpdate(
                    cordG,
                    SrcPointer[oldoffset + 1],
                    SrcPointer[newoffset + 1]);
                  medB = MedianUpdate(
                    cordB,
                    SrcPointer[oldoffset + 2],
                    SrcPointer[newoffset + 2]);
                }
              }
            }

            cursor += m_stride;

            // Reverse for the next row: the entering column switches edge, and step and
            // bytesPerPixel change sign, so both the walk and the leaving-column offset follow the
            // new direction.
            edgecol = filterdiameter - edgecol;

            step = -step;
            bytesPerPixel = -bytesPerPixel;

            if (y < sy - 1)
            {
              for (int rows = 0; rows < divoffset; rows++)
              {
                // The entering pixels are the new bottom row (window row 2r); the leaving ones are
                // divoffset rows above, the old top row.
                int newoffset = cursor + basecord[rows, filterdiameter];
                int oldoffset = newoffset - line2;

                medR = MedianUpdate(cordR, SrcPointer[oldoffset], SrcPointer[newoffset]);
                medG = MedianUpdate(cordG, SrcPointer[oldoffset + 1], SrcPointer[newoffset + 1]);
                medB = MedianUpdate(cordB, SrcPointer[oldoffset + 2], SrcPointer[newoffset + 2]);

              }
            }
          }
        }

        // Copies the interior span of each output row, columns offsetx..sx-1 for rows
        // offsety..sy-1, byte by byte from tempBytes into the bitmap; pixels in the r-wide frame
        // keep their source values.
        curpointer = offsety * m_stride + offsetx * m_bytePerPixel;

        int divright = curpointer + (sx - offsetx) * m_bytePerPixel;

        int x1;
        for (x1 = offsety; x1 < sy; x1++)
        {
          for (int x2 = curpointer; x2 < divright; x2++)
          {
            SrcPointer[x2] = tempBytes[x2];
          }
          curpointer += m_stride;
          divright += m_stride;
        }

        m_bitmap.UnlockBits(srcData);
      }
    }

		/// <summary>
		/// Sobel edge magnitude from the first byte of each pixel only, written as gray to the
		/// first three bytes; the one-pixel frame of the image is left unchanged. Results collect
		/// in tempBytes and are copied back afterwards, so each 3x3 window reads original values.
		/// </summary>
		public void SobelFilter()
		{
			byte[] tempBytes = new byte[m_height * m_stride];
			int x, y;
			int gx = 0;
			int gy = 0;
			int fx = 0;

			// Neighbour offsets in a 3x3 grid: entries 0-2 are the row below (m_stride ahead in
			// memory), 3-5 the same row, and 6-8 the row above, each left to right; entry 4 is the
			// pixel itself.
			int[] filterMatrix = new int[9] {-m_bytePerPixel + m_stride, m_stride, m_bytePerPixel + m_stride, -m_bytePerPixel, 0, m_bytePerPixel, -m_bytePerPixel - m_stride, -m_stride, m_bytePerPixel - m_stride};

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int rest = m_stride + m_bytePerPixel;

			unsafe
			{
				byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

				for (y = 1; y < m_height - 1; y++)
				{
					fx = rest;
					for (x = 1; x < m_width - 1; x ++)
					{
						// gx is the left column minus the right column, with weight 2 in the
						// middle row; gy is the row below minus the row above. Example: a left
						// column of 40 and a right column of 0 give gx 160, which is halved to 80,
						// so val is 80.
						gx += imagePointer1[fx + filterMatrix[0]];
                        gx -= imagePointer1[fx + filterMatrix[2]];
						gx += imagePointer1[fx + filterMatrix[3]] << 1;
						gx -= imagePointer1[fx + filterMatrix[5]] << 1;
						gx += imagePointer1[fx + filterMatrix[6]];
						gx -= imagePointer1[fx + filterMatrix[8]];

                        gy += imagePointer1[fx + filterMatrix[0]];
						gy += imagePointer1[fx + filterMatrix[1]] << 1;
						gy += imagePointer1[fx + filterMatrix[2]];
						gy -= imagePointer1[fx + filterMatrix[6]];
						gy -= imagePointer1[fx + filterMatrix[7]] << 1;
						gy -= imagePointer1[fx + filterMatrix[8]];

                        gx /= 2;
						gy /= 2;

                        int val = (int) System.Math.Sqrt((gx * gx + gy * gy));

						// Clamps to a byte: a full 0-to-255 step gives gx 1020, halved to 510,
						// then clamped to 255.
						if (val > 255)
							val = 255;

						tempBytes[fx + 2] = tempBytes[fx + 1] = tempBytes[fx] = (byte) val;

						// The accumulators are summed with += and must start at 0 for the next
						// pixel.
						gx = gy = 0;
						fx += m_bytePerPixel;
					}
					rest += m_stride;
				}

                // The copy-back covers the same interior rows and columns that the first pass
                // wrote.
                rest = m_stride + m_bytePerPixel;

				for	(y = 1; y < m_height - 1; y++)
				{
					fx = rest;
					for(x =1 ; x < m_width-1; x++)
					{
						imagePointer1[fx] = tempBytes[fx];
						imagePointer1[fx + 1] = tempBytes[fx + 1];
						imagePointer1[fx + 2] = tempBytes[fx + 2];

						fx += m_bytePerPixel;
					}
					rest += m_stride;
				}
			}

			m_bitmap.UnlockBits( bmpData );
		}

		//Nuke Borders
		/// <summary>
		/// Sets around each image border a black border of size border.
		/// </summary>
		/// <param name="border">The size of black border.</param>
		public unsafe void ClearBorder(int border)
		{
			// Zeroes the first three bytes of pixels in the outer band. With border 2 on a
			// 10-pixel-wide image, columns 0, 1, 8 and 9 are cleared. A border of 0 or less leaves
			// the image as it was.
			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
			int ay = border;
			int by = m_height - border;
			int ax = border;
			int bx = m_width - border;

			int j;
			int i;
		
			int k2;

			int rest = 0;

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					if (j<ay || j>=by || i<ax || i>=bx)
					{
						imagePointer1[k2] =imagePointer1[k2 + 1]= imagePointer1[k2 + 2] = 0;
					}

					k2 +=m_bytePerPixel;
				}
				rest += m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
		}

		/// <summary>
		/// Horizontal difference filter inside region: each inner pixel becomes the absolute
		/// difference between its right neighbour's first byte and its own, written as gray, and
		/// the region's outer band is zeroed. It works in place because pixels are visited left to
		/// right and each reads only itself and the pixel to its right, neither of which is written
		/// yet.
		/// </summary>
		public unsafe void EdgeFilterX(int border, Rectangle region)
		{
      if (CheckRegion(ref region, m_width, m_height))
      {
        if (USEIPP)
        {
          clsIPP.EdgeFilterX(m_bitmap, border, region);
          return;
        }

        int ay = border;
			  int by = region.Height-border;
			  int ax = border;
			  // bx carries an extra -1 so the rightmost inner pixel still has a right neighbour
			  // inside the region: with width 10 and border 1, inner columns are 1..7 and reads
			  // reach column 8.
			  int bx = region.Width-border-1;

        int j;
			  int i;
			  byte gval;
			  int gx;

			  int k0;

			  BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			  int rest = 0;

			  // The base pointer is the region's top-left corner, so j and i are region-relative.
			  byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer() + region.Y * bmpData.Stride + region.X * m_bytePerPixel;

			  for ( j = 0 ; j < region.Height; j ++)
			  {
				  k0 = rest;
				  for ( i = 0 ; i < region.Width; i ++)
				  {
					  if (j<ay || j>=by || i<ax || i>=bx)
					  {
						  imagePointer1[k0] =imagePointer1[k0 + 1]= imagePointer1[k0 + 2] = 0;
					  }
					  else
					  {
						  // Example: own value 90 and right neighbour 30 give gx -60, stored as
						  // 60.
						  gx = -imagePointer1[k0];
						  gx += imagePointer1[k0 + m_bytePerPixel];

						  gval = clsMath.ByteClamp(System.Math.Abs(gx));
						  imagePointer1[k0] = gval;
						  imagePointer1[k0 + 1] = gval;
						  imagePointer1[k0 + 2] = gval;
					  }

					  k0 += m_bytePerPixel;
				  }
				  rest +=bmpData.Stride;
			  }

			  m_bitmap.UnlockBits( bmpData );
      }
		}

		/// <summary>
		/// Same horizontal difference as the region overload, applied to the whole image with no
		/// CheckRegion or clsIPP path.
		/// </summary>
		public unsafe void EdgeFilterX(int border)
		{
			int ay = border;
			int by = m_height-border;
			int ax = border;
			int bx = m_width-border-1;
			int j;
		
			int i;
			byte gval;
			int gx;
		
			int k0;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int rest = 0;

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k0 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					if (j<ay || j>=by || i<ax || i>=bx)
					{
						imagePointer1[k0] =imagePointer1[k0 + 1]= imagePointer1[k0 + 2] = 0;
					}
					else
					{
						gx = -imagePointer1[k0];
						gx += imagePointer1[k0 + m_bytePerPixel];

						gval = clsMath.ByteClamp(System.Math.Abs(gx));
						imagePointer1[k0] = gval;
						imagePointer1[k0 + 1] = gval;
						imagePointer1[k0 + 2] = gval;
					}

					k0 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
		}

		/// <summary>
		/// Vertical counterpart: each inner pixel becomes the absolute difference between the first
		/// byte of the pixel below and its own, as gray, and the outer band is zeroed. Rows are
		/// processed top to bottom, so the row below is still unwritten when it is read; by carries
		/// the extra -1 so that row lies inside the image.
		/// </summary>
		public unsafe void EdgeFilterY(int border)
		{
			int ay = border;
			int by = m_height-border-1;
			int ax = border;
			int bx = m_width-border;

			int j;
		
			int i;
			byte gval;
			int gy;
		
			int k0;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int rest = 0;

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k0 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					if (j<ay || j>=by || i<ax || i>=bx)
					{
						imagePointer1[k0] =imagePointer1[k0 + 1]= imagePointer1[k0 + 2] = 0;
					}
					else
					{
						gy = -imagePointer1[k0];
						gy += imagePointer1[k0 + m_stride];

						gval = clsMath.ByteClamp(System.Math.Abs(gy));
						imagePointer1[k0] = gval;
						imagePointer1[k0 + 1] = gval;
						imagePointer1[k0 + 2] = gval;
					}

				  k0 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
		}

		/// <summary>
		/// Returns a new clsBMP built from this image whose first three bytes per pixel are the
		/// bitwise AND of this image and image. image is locked with this image's width, height and
		/// pixel format, and only the result bitmap is written.
		/// </summary>
		public unsafe clsBMP ANDFilter(clsBMP image)
		{
			clsBMP filterImage = new clsBMP(this);

			int j;
			int i;
			int rest = 0;

			int k2;

			byte* imagePointer1;
			byte* imagePointer2;
			byte* imagePointer3;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			BitmapData bmpData2 = image.bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			BitmapData bmpDataF = filterImage.bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			imagePointer1 = (byte*) bmpData.Scan0.ToPointer();
			imagePointer2 = (byte*)bmpData2.Scan0.ToPointer();
			imagePointer3 = (byte*) bmpDataF.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					// Example: 240 AND 60 gives 48 in that channel.
					imagePointer3[k2] = (byte) (imagePointer1[k2] & imagePointer2[k2]);
					imagePointer3[k2 + 1] = (byte) (imagePointer1[k2 + 1] & imagePointer2[k2 + 1]);
					imagePointer3[k2 + 2] = (byte) (imagePointer1[k2 + 2] & imagePointer2[k2 + 2]);

					k2 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
			image.bitmap.UnlockBits( bmpData2 );
			filterImage.bitmap.UnlockBits( bmpDataF );

			return filterImage;
		}

		/// <summary>
		/// Same as ANDFilter but combines the channels with bitwise OR; 240 OR 60 gives 252.
		/// </summary>
		public unsafe clsBMP ORFilter(clsBMP image)
		{
			clsBMP filterImage = new clsBMP(this);

			int j;
			int i;
			int rest = 0;

			int k2;

			byte* imagePointer1;
			byte* imagePointer2;
			byte* imagePointer3;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			BitmapData bmpData2 = image.bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			BitmapData bmpDataF = filterImage.bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			imagePointer1 = (byte*) bmpData.Scan0.ToPointer();
			imagePointer2 = (byte*) bmpData2.Scan0.ToPointer();
			imagePointer3 = (byte*) bmpDataF.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					imagePointer3[k2] = (byte) (imagePointer1[k2] | imagePointer2[k2]);
					imagePointer3[k2 + 1] = (byte) (imagePointer1[k2 + 1] | imagePointer2[k2 + 1]);
					imagePointer3[k2 + 2] = (byte) (imagePointer1[k2 + 2] | imagePointer2[k2 + 2]);

					k2 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
			image.bitmap.UnlockBits( bmpData2 );
			filterImage.bitmap.UnlockBits( bmpDataF );

			return filterImage;
		}

		/// <summary>
		/// Whole-image Gaussian; the full rectangle still goes through CheckRegion and the clsIPP
		/// test in the overload.
		/// </summary>
		public void GaussFilter(int filterradius)
		{
			GaussFilter(filterradius, new Rectangle(0, 0, m_width, m_height));
		}
		/// <summary>
		/// Binomial approximation of a Gaussian over a (2r+1)-square window, applied per channel to
		/// the region interior at least r pixels from each edge. clsIPP handles radius 1 and 2 when
		/// USEIPP is set. That test runs before clamping, so other radii, including 0 (clamped to
		/// 1), use the managed path.
		/// </summary>
		public unsafe void GaussFilter(int filterradius, Rectangle region)
		{
      if (CheckRegion(ref region, m_width, m_height))
      {
        if (USEIPP)
        {
          if (filterradius == 1 || filterradius == 2)
          {
            clsIPP.GaussFilter(m_bitmap, filterradius, region);
            return;
          }
        }

        filterradius = clsMath.Clamp(filterradius, 1, 6);
        int x;
        int y;

        int offsety = filterradius;
        int sy = region.Height - filterradius;

        int offsetx = filterradius;
        int sx = region.Width - filterradius;


        int filterdiameter = filterradius * 2 + 1;
        int coorlen = filterdiameter * filterdiameter;
        // nearbyconst is 4r because the kernel weights sum to (2^(2r))^2 = 2^(4r); for r = 1 the
        // sum is 16 and the shift is 4.
        int nearbyconst = 4 * filterradius;
        byte[] tempBytes = new byte[m_height * m_stride];

        int[] suball = new int[filterdiameter];
        int[] subcube = new int[coorlen];
        int[] cordbase = new int[coorlen];

        int cdx = 0;
        int Temp_R = 0;
        int Temp_G = 0;
        int Temp_B = 0;

        // suball[i] is C(2r, i), a row of Pascal's triangle: 1, 2, 1 for r = 1 and 1, 4, 6, 4, 1
        // for r = 2. Factorial is needed up to (2r)!, which is 12! at r = 6.
        for (int i = 0; i < filterdiameter; i++)
        {
          suball[i] = clsMath.Factorial(filterdiameter - 1) / (clsMath.Factorial(i) * clsMath.Factorial(filterdiameter - 1 - i));
        }

        // Outer product of the row with itself: for r = 1 the corners weigh 1, the edges 2 and the
        // centre 4.
        for (y = 0; y < filterdiameter; y++)
        {
          for (x = 0; x < filterdiameter; x++)
          {
            subcube[(y * filterdiameter) + x] = suball[y] * suball[x];
          }
        }

        // cordbase lists the byte offsets of window cells, starting with the row r above the
        // centre and moving down. The kernel is symmetric, so row order does not change the sum as
        // long as subcube and cordbase share an index.
        for (y = filterradius; y >= -filterradius; y--)
        {
          for (x = -filterradius; x <= filterradius; x++)
          {
            cordbase[cdx] = (x * m_bytePerPixel) - (y * m_stride);
            cdx++;
          }
        }

        BitmapData srcData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        int cursor = offsety * m_stride + offsetx * m_bytePerPixel;

        // Region-relative base pointer; cursor and tempBytes use the same offsets.
        byte* SrcPointer = (byte*)srcData.Scan0.ToPointer() + region.Y * m_stride + region.X * m_bytePerPixel;

        for (y = offsety; y < sy; y++)
        {
          cdx = cursor;
          for (x = offsetx; x < sx; x++)
          {
            for (int rows = 0; rows < cordbase.Length; rows++)
            {
              Temp_R += (subcube[rows] * SrcPointer[cdx + cordbase[rows]]);
              Temp_G += (subcube[rows] * SrcPointer[cdx + cordbase[rows] + 1]);
              Temp_B += (subcube[rows] * SrcPointer[cdx + cordbase[rows] + 2]);
            }

            // Example for r = 1 on a flat area of 100: the sum is 1600, and 1600 >> 4 gives back
            // 100.
            tempBytes[cdx] = (byte)(Temp_R >> nearbyconst);
            tempBytes[cdx + 1] = (byte)(Temp_G >> nearbyconst);
            tempBytes[cdx + 2] = (byte)(Temp_B >> nearbyconst);

            Temp_B = Temp_G = Temp_R = 0;
            cdx += m_bytePerPixel;
          }
          cursor += m_stride;
        }

        // Only the interior written above is copied back; the r-wide frame of the region is left
        // as it was.
        cursor = offsety * m_stride + offsetx * m_bytePerPixel;

        for (y = offsety; y < sy; y++)
        {
          cdx = cursor;
          for (x = offsetx; x < sx; x++)
          {
            SrcPointer[cdx] = tempBytes[cdx];
            SrcPointer[cdx + 1] = tempBytes[cdx + 1];
            SrcPointer[cdx + 2] = tempBytes[cdx + 2];

            cdx += m_bytePerPixel;
          }
          cursor += m_stride;
        }

        m_bitmap.UnlockBits(srcData);
      }
		}

		/// <summary>
		/// Same binomial kernel as GaussFilter, applied to the whole image without CheckRegion or
		/// clsIPP. It sums only the first byte of each pixel and writes the result into all three
		/// channels, so the interior becomes gray.
		/// </summary>
		public unsafe void GaussOneChannelFilter(int filterradius)
		{
			filterradius = clsMath.Clamp(filterradius, 1, 6);
			int x;
			int y;
			int sum_THIS;
		
			int x1=0;
			int x2 = 0;

			Rectangle region = new Rectangle(0, 0, m_width, m_height);
		
			int offsety = filterradius;
			int sy = region.Height-filterradius;

			int offsetx = filterradius;
			int sx = region.Width-filterradius;


			int filterdiameter = filterradius*2 +1;
			int coorlen = filterdiameter * filterdiameter;
			int nearbyconst = 4 * filterradius;
			byte[] tempBytes = new byte[m_height * m_stride];

			int[] suball = new int[filterdiameter];
			int[] subcube = new int[coorlen];
			int[] cordbase = new int[coorlen];

			for ( x = 0  ; x < filterdiameter ; x++)
			{
				suball[x] = clsMath.Factorial(filterdiameter-1)/(clsMath.Factorial(x) * clsMath.Factorial(filterdiameter-1-x));
			}

			for ( y = 0 ; y < filterdiameter ; y++)
			{
				for ( x = 0 ; x < filterdiameter ; x++)
				{
					subcube[(y*filterdiameter) + x]  = suball[y] * suball[x];
				}
			}

			int indctr = coorlen;
			int cdx = 0;

			for (y = filterradius; y >= -filterradius; y--)
				for (x = -filterradius ; x <= filterradius; x ++)
				{
					cordbase[cdx] = (x*m_bytePerPixel) - (y*m_stride);
					cdx++;
				}
		
			BitmapData srcData = m_bitmap.LockBits(region, ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int cursor = offsety*m_stride + offsetx *m_bytePerPixel;

			byte* SrcPointer = (byte*) srcData.Scan0.ToPointer();

			for (y = offsety;y<sy; y ++)
			{
				x1 = cursor;
				for (x = offsetx;x<sx; x ++)
				{
					sum_THIS = 0;
					for ( x2 = 0 ; x2<indctr; x2++)
					{
						sum_THIS += (subcube[x2] * SrcPointer[x1 + cordbase[x2]]) ;
					}

					tempBytes[x1] = (byte) (sum_THIS>>nearbyconst);
					x1 += m_bytePerPixel;
				}
				cursor +=m_stride;
			}

			cursor = offsety*m_stride + offsetx *m_bytePerPixel;

			for (y = offsety; y < sy; y ++)
			{
				x1 = cursor;
				for (x = offsetx ; x < sx; x ++)
				{
					SrcPointer[x1] =SrcPointer[x1 + 1]= SrcPointer[x1 + 2] =tempBytes[x1];

					x1 += m_bytePerPixel;
				}
				cursor +=m_stride;
			}

			m_bitmap.UnlockBits( srcData );
		}

		/// <summary>
		/// Box blur of each pixel's first byte over a (2r+1)-square window, with r clamped to 1..6,
		/// written as gray to the interior. Integer division truncates, so a 3x3 window summing to
		/// 907 yields 100.
		/// </summary>
		public unsafe void SmoothFilter(int filterradius)
		{
			filterradius = clsMath.Clamp(filterradius, 1, 6);
			int x;
			int y;
			int sum_THIS;
		
			int x1=0;
			int x2 = 0;

			Rectangle region = new Rectangle(0, 0, m_width, m_height);
		
			int offsety = filterradius;
			int sy = region.Height-filterradius;

			int offsetx = filterradius;
			int sx = region.Width-filterradius;


			int filterdiameter = filterradius*2 +1;
			int coorlen = filterdiameter * filterdiameter;
			byte[] tempBytes = new byte[m_height * m_stride];

			int[] subcube = new int[coorlen];
			int[] cordbase = new int[coorlen];

			int indctr = coorlen;
		
			// All weights are 1, so the sum is the plain window total and coorlen is the divisor.
			for (x = 0; x < subcube.Length; x++)
				subcube[x] =1;
			
			int cdx = 0;

			for (y = filterradius; y >= -filterradius; y--)
				for (x = -filterradius ; x <= filterradius; x ++)
				{
					cordbase[cdx] = (x*m_bytePerPixel) - (y*m_stride);
					cdx++;
				}
		
			BitmapData srcData = m_bitmap.LockBits(region, ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int cursor = offsety*m_stride + offsetx *m_bytePerPixel;

			byte* SrcPointer = (byte*) srcData.Scan0.ToPointer();

			for (y = offsety;y<sy; y ++)
			{
				x1 = cursor;
				for (x = offsetx;x<sx; x ++)
				{
					sum_THIS = 0;
					for ( x2 = 0 ; x2<indctr; x2++)
					{
						sum_THIS += (subcube[x2] * SrcPointer[x1 + cordbase[x2]]) ;
					}
					tempBytes[x1] = (byte) (sum_THIS = sum_THIS / coorlen);
					x1 += m_bytePerPixel;
				}
				cursor +=m_stride;
			}

			cursor = offsety*m_stride + offsetx *m_bytePerPixel;

			for (y = offsety; y < sy; y ++)
			{
				x1 = cursor;
				for (x = offsetx ; x < sx; x ++)
				{
					SrcPointer[x1] =SrcPointer[x1 + 1]= SrcPointer[x1 + 2] =tempBytes[x1];
					x1 += m_bytePerPixel;
				}
				cursor +=m_stride;
			}

			m_bitmap.UnlockBits( srcData );
		}

		/// <summary>
		/// Vertical moving average of each pixel's first byte over filterlength rows, clamped to
		/// 3..15, written as gray to the whole image. clsIPP takes over when USEIPP is set; the
		/// clamp runs first, so it too receives a length in 3..15.
		/// </summary>
		public unsafe void SmoothColumnFilter(int filterlength)
		{
		    filterlength = clsMath.Clamp(filterlength, 3, 15);

        if (USEIPP)
        {
          clsIPP.SmoothColumnFilter(m_bitmap, filterlength);
          return;
        }

        int halflength = filterlength/2;
        int x;
        int y;
        int mainoffset;
        int pointer;
        int sum;
        int sum_Size;

        int sy = m_height * m_stride;

        Rectangle region = new Rectangle(0, 0, m_width, m_height);

        byte[] tempBytes = new byte[sy];

        int[] subcube = new int[filterlength];
        int[] cordbase = new int[filterlength];

        for (x = 0; x < subcube.Length; x++)
          subcube[x] = 1;

        int index = 0;
        // Tap offsets run from -halflength to filterlength - halflength - 1 rows: -2..2 for length
        // 5, and -2..1 for an even length such as 4, one more row above than below.
        for (x = -halflength; x < filterlength - halflength; x++)
        {
          cordbase[index] = x * m_stride;
          index++;
        }

        BitmapData srcData = m_bitmap.LockBits(region, ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        int cursor = 0;

        byte* SrcPointer = (byte*)srcData.Scan0.ToPointer();

        for (y = 0; y < m_height; y++)
        {
          mainoffset = cursor;
          for (x = 0; x < m_width; x++)
          {
            sum = 0;
            sum_Size = 0;

            for (int maskidx = 0; maskidx < filterlength; maskidx++)
            {
              pointer = mainoffset + cordbase[maskidx];

              // Taps outside the pixel buffer are skipped and not counted, so edge rows average
              // fewer values: on the top row with length 5 only offsets 0, 1 and 2 count, and the
              // divisor is 3. A vertical offset leaves the buffer exactly when it leaves the first
              // or last row. Tap 0 is always inside, so sum_Size is never 0.
              if ((pointer >= 0) && (pointer < sy))
              {
                sum += subcube[maskidx] * SrcPointer[mainoffset + cordbase[maskidx]];
                sum_Size += subcube[maskidx];
              }
            }

            tempBytes[mainoffset] = (byte)(sum = sum / sum_Size);

            mainoffset += m_bytePerPixel;
          }
          cursor += m_stride;
        }

        cursor = 0;

        for (y = 0; y < m_height; y++)
        {
          mainoffset = cursor;
          for (x = 0; x < m_width; x++)
          {
            SrcPointer[mainoffset] = SrcPointer[mainoffset + 1] = SrcPointer[mainoffset + 2] = tempBytes[mainoffset];

            mainoffset += m_bytePerPixel;
          }
          cursor += m_stride;
        }

        m_bitmap.UnlockBits(srcData);
		}

		/// <summary>
		/// 3x3 sharpen per channel: nine times the centre minus its eight neighbours, on each pixel
		/// except the one-pixel frame; clsIPP handles it when USEIPP is set. A flat area keeps its
		/// value (9*100 - 8*100 = 100), while a centre of 110 among 100s becomes 190.
		/// </summary>
		public unsafe void SharpenFilter()
		{
      if (USEIPP)
      {
        clsIPP.SharpenFilter(m_bitmap);
        return;
      }
      
      byte[] tempBytes = new byte[m_height * m_stride];
		
			int x, y;

			int dx = 0;
			int dy = 0;
			int dd = 0;
			int dt = 0;

			int[] filterMatrix = new int[9];

			filterMatrix[0] = -m_bytePerPixel + m_stride;
			filterMatrix[1] = m_stride;
			filterMatrix[2] = m_bytePerPixel + m_stride;
			filterMatrix[3] = -m_bytePerPixel;
			// Same neighbour layout as in SobelFilter; entry 4 is never assigned, so it keeps the
			// array default of 0 and points at the centre pixel.
			filterMatrix[5] = m_bytePerPixel;
			filterMatrix[6] = -m_bytePerPixel - m_stride;
			filterMatrix[7] = -m_stride;
			filterMatrix[8] = m_bytePerPixel - m_stride;

      BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			int rest = m_stride + m_bytePerPixel;

      byte* imagePointer1 = (byte*)bmpData.Scan0.ToPointer();

      for (y = 1; y < m_height - 1; y++)
			{
				dt = rest;
				for (x =1 ; x < m_width-1; x++)
				{
					dx -= imagePointer1[dt + filterMatrix[0]];
					dx -= imagePointer1[dt + filterMatrix[1]];
					dx -= imagePointer1[dt + filterMatrix[2]];
					dx -= imagePointer1[dt + filterMatrix[3]];
					dx += imagePointer1[dt + filterMatrix[4]] * 9;
					dx -= imagePointer1[dt + filterMatrix[5]];
					dx -= imagePointer1[dt + filterMatrix[6]];
					dx -= imagePointer1[dt + filterMatrix[7]];
					dx -= imagePointer1[dt + filterMatrix[8]];

					dy -= imagePointer1[dt + filterMatrix[0] + 1];
					dy -= imagePointer1[dt + filterMatrix[1] + 1];
					dy -= imagePointer1[dt + filterMatrix[2] + 1];
					dy -= imagePointer1[dt + filterMatrix[3] + 1];
					dy += imagePointer1[dt + filterMatrix[4] + 1] * 9;
					dy -= imagePointer1[dt + filterMatrix[5] + 1];
					dy -= imagePointer1[dt + filterMatrix[6] + 1];
					dy -= imagePointer1[dt + filterMatrix[7] + 1];
					dy -= imagePointer1[dt + filterMatrix[8] + 1];

					dd -= imagePointer1[dt + filterMatrix[0] + 2];
					dd -= imagePointer1[dt + filterMatrix[1] + 2];
					dd -= imagePointer1[dt + filterMatrix[2] + 2];
					dd -= imagePointer1[dt + filterMatrix[3] + 2];
					dd += imagePointer1[dt + filterMatrix[4] + 2] * 9;
					dd -= imagePointer1[dt + filterMatrix[5] + 2];
					dd -= imagePointer1[dt + filterMatrix[6] + 2];
					dd -= imagePointer1[dt + filterMatrix[7] + 2];
					dd -= imagePointer1[dt + filterMatrix[8] + 2];

					// dx, dy and dd are the sums for bytes 0, 1 and 2 of the pixel; each is
					// clamped separately.
					tempBytes[dt] = clsMath.ByteClamp(dx);
					tempBytes[dt + 1] = clsMath.ByteClamp(dy);
					tempBytes[dt + 2] = clsMath.ByteClamp(dd);

					dd = dy = dx = 0;

					dt += m_bytePerPixel;
				}
				rest +=m_stride;
			}

			// Copies back only the interior written above, so the one-pixel frame keeps its source
			// values.
			rest = m_stride + m_bytePerPixel;

			for ( y = 1 ; y < m_height-1 ; y++)
			{
				dt = rest;

				for (x =1 ; x < m_width-1; x++)
				{
					imagePointer1[dt] = tempBytes[dt];
					imagePointer1[dt + 1] = tempBytes[dt + 1];
					imagePointer1[dt + 2] = tempBytes[dt + 2];

					dt += m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
		}

		/// <summary>
		/// Whole-image gray conversion routed through the region overload, including its
		/// CheckRegion and clsIPP checks.
		/// </summary>
		public void GrayFilter()
		{
			GrayFilter(new Rectangle(0, 0, m_width, m_height));
		}

		/// <summary>
		/// Converts the region to gray in place, using weights 76, 150 and 29 out of 256 for bytes
		/// 2, 1 and 0; clsIPP does it instead when USEIPP is set. Each pixel reads only itself, so
		/// no scratch buffer is needed.
		/// </summary>
		public unsafe void GrayFilter(Rectangle region)
		{
      if (CheckRegion(ref region, m_width, m_height))
      {
        if (USEIPP)
        {
          clsIPP.GrayFilter(m_bitmap, region);
          return;
        }

			  int ay = 0;
			  int by = region.Height;
			  int ax = 0;
			  int bx = region.Width;

			  int j;
			  int i;
			  byte vale;
			  int k2;

			  BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			  // ay and ax are 0, so k3 starts at the region's corner and j and i count from 0
			  // across the region.
			  int k3 = ay*m_stride + ax * m_bytePerPixel;
			  byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer() + region.Y * bmpData.Stride + region.X * m_bytePerPixel;
			  for ( j = ay ; j < by; j ++)
			  {
				  k2 = k3;
				  for ( i = ax ; i < bx; i ++)
				  {
					  // The shift applies to the whole sum because + binds tighter than >>.
					  // Example: byte 2 = 200 and the other two 0 give 15200 >> 8 = 59.
					  vale =(byte) ( 76 * imagePointer1[k2 + 2] + 150 * imagePointer1[k2 + 1] + 29 *imagePointer1[k2] >> 8);

					  imagePointer1[k2] =vale;
					  imagePointer1[k2 + 1] =vale;
					  imagePointer1[k2 + 2] =vale;

            k2 += m_bytePerPixel;
          }
				  k3 +=bmpData.Stride;
			  }

			  m_bitmap.UnlockBits( bmpData );
      }
		}
		
		/// <summary>
		/// Replaces each of the first three bytes with 255 minus its value over the whole image, so
		/// 30 becomes 225; bytes past the first three are not written.
		/// </summary>
		public unsafe void InvertFilter()
		{
			int j;
			int i;
			int rest = 0;

			int k2;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{
					imagePointer1[k2] = (byte)(255 - imagePointer1[k2]);
					imagePointer1[k2 + 1] = (byte)(255 - imagePointer1[k2 +1]);
					imagePointer1[k2 + 2] = (byte)(255 - imagePointer1[k2 +2]);

					k2 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );
		}

		/// <summary>
		/// Thresholds on the first byte only: below threshold all three channels become 0,
		/// otherwise 255. A threshold of 0 or less turns the image white, and one above 255 turns
		/// it black; clsIPP receives the raw threshold when USEIPP is set.
		/// </summary>
		public unsafe void BinarizeFilter(int threshold)
		{
			
			if (USEIPP)
			{
				clsIPP.Binarize(m_bitmap, threshold);
				return;
			}
				


			int j;
			int i;
			int rest = 0;

			int k2;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				for ( i = 0 ; i < m_width; i ++)
				{

					if (imagePointer1[k2] < threshold)
					{
						imagePointer1[k2] = 0;
						imagePointer1[k2 + 1] = 0;
						imagePointer1[k2 + 2] = 0;
					}
					else
					{
						imagePointer1[k2] = 255;
						imagePointer1[k2 + 1] = 255;
						imagePointer1[k2 + 2] = 255;
					}

					k2 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );

		}

		/// <summary>
		/// Row-wise threshold: for row j the reference is the first byte at column peaks[j] of that
		/// row, minus offset, so peaks needs one entry per row holding a column inside the image.
		/// </summary>
		public unsafe void BinarizeFilter(int[] peaks, int offset)
		{
			int j;
			int i;
			int rest = 0;

			int k2;
			int localthreshold;

			BitmapData bmpData = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

			byte* imagePointer1 = (byte*) bmpData.Scan0.ToPointer();

			for ( j = 0 ; j < m_height; j ++)
			{
				k2 = rest;
				// Read before the row is rewritten, so the reference is the original value.
				// Example: reference 180 and offset 20 give 160, so a pixel of 159 turns black and
				// one of 160 turns white. With offset 0 or more, the reference pixel itself turns
				// white.
				localthreshold = imagePointer1[k2 + peaks[j] * m_bytePerPixel] - offset;
				for ( i = 0 ; i < m_width; i ++)
				{

					if (imagePointer1[k2] < localthreshold)
					{
						imagePointer1[k2] = 0;
						imagePointer1[k2 + 1] = 0;
						imagePointer1[k2 + 2] = 0;
					}
					else
					{
						imagePointer1[k2] = 255;
						imagePointer1[k2 + 1] = 255;
						imagePointer1[k2 + 2] = 255;
					}

					k2 +=m_bytePerPixel;
				}
				rest +=m_stride;
			}

			m_bitmap.UnlockBits( bmpData );

		}
	}
}
