/*
 * Pixel-level operations on the bitmap held in m_bitmap: filling and copying regions, cropping,
 * summing and averaging regions, template matching by normalized correlation, resizing, rotating,
 * saving, rolling rows cyclically and searching for a mirror-symmetric row boundary. Most methods
 * lock the whole bitmap, walk its raw bytes with row offsets built from m_stride and
 * m_bytePerPixel, and unlock it again. Several methods hand the work to clsIPP when USEIPP is set.
 * Resize and RotateFlip replace the bitmap and then refresh m_width, m_height, m_aspectratio and
 * m_stride, which every byte-offset calculation here depends on. calcShift2Center returns a row
 * offset, and Shift and swapImageRegion roll the image by a row count.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;

namespace TORLATIX.Base.MH.CS
{
    public partial class clsBMP : IDisposable
    {
        // Fills the given region of the image with the color specified
        public unsafe void FillImage(Color color, Rectangle region)
        {
            // Work happens only when CheckRegion returns true; region is passed by ref, so the
            // loops use whatever bounds it leaves in it.
            if (CheckRegion(ref region, m_width, m_height))
            {
                int x, y, p;
                int w = region.Width;
                int h = region.Height;
                // The whole image is locked and ptr starts at the region's top-left pixel, so the
                // offsets start at 0 and rows are the locked data's stride apart.
                BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                int o = 0;
                Byte* ptr = (byte*)(void*)data.Scan0 + region.Y * data.Stride + region.X * m_bytePerPixel;

                for (y = 0; y < h; y++)
                {
                    p = o;
                    for (x = 0; x < w; x++)
                    {
                        // Pixels are stored blue, green, red in memory, so the color is written in
                        // that order; any fourth byte per pixel is left untouched.
                        ptr[p] = color.B;
                        ptr[p + 1] = color.G;
                        ptr[p + 2] = color.R;

                        p += m_bytePerPixel;
                    }
                    o += data.Stride;
                }
                m_bitmap.UnlockBits(data);
            }
        }

        // Copy a section of the image to another position in the same image given as a Rectangle 
        public unsafe void CopyRegion(Rectangle srcregion, Point destination)
        {
            // Only the source rectangle goes through CheckRegion; the destination point is used as
            // given.
            if (CheckRegion(ref srcregion, m_width, m_height))
            {
                if (USEIPP)
                {
                    clsIPP.CopyRegion(m_bitmap, srcregion, destination);
                    return;
                }


                int xsource = srcregion.X;
                int xsourceend = srcregion.X + srcregion.Width;
                int ysource = srcregion.Y;
                int ysourceend = srcregion.Y + srcregion.Height;
                // podest and quelle are byte offsets of the first pixel of the current destination
                // and source rows; both advance by one stride per row.
                int podest = destination.Y * m_stride + destination.X * m_bytePerPixel;
                int quelle = srcregion.Y * m_stride + srcregion.X * m_bytePerPixel;
                int x, y, o1, o2, p;
                // One row of source bytes is buffered before it is written, so a destination that
                // overlaps the source within the same row still receives the original bytes.
                Byte[] buffer = new Byte[srcregion.Width * m_bytePerPixel];
                BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                Byte* ptr = (byte*)(void*)data.Scan0;
                for (y = ysource; y < ysourceend; y++)
                {
                    o2 = podest;
                    o1 = quelle;
                    p = 0;
                    for (x = xsource; x < xsourceend; x++)
                    {
                        // Only the first three bytes of each pixel are copied.
                        buffer[p++] = ptr[o1];
                        buffer[p++] = ptr[o1 + 1];
                        buffer[p++] = ptr[o1 + 2];
                        o1 += m_bytePerPixel;
                    }
                    p = 0;
                    for (x = xsource; x < xsourceend; x++)
                    {
                        ptr[o2] = buffer[p++];
                        ptr[o2 + 1] = buffer[p++];
                        ptr[o2 + 2] = buffer[p++];
                        o2 += m_bytePerPixel;
                    }
                    podest += m_stride;
                    quelle += m_stride;
                }
                m_bitmap.UnlockBits(data);
            }
        }

        // Returns a section of the image as a bitmap image
        public unsafe Bitmap CopyRegion(int x, int y, int w, int h)
        {
            if (x < 0 || x >= m_bitmap.Width) MessageBox.Show("Error in clsBMP.CopySection: Invalid x param.", "Error");
            if (y < 0 || y >= m_bitmap.Height) MessageBox.Show("Error in clsBMP.CopySection: Invalid y param.", "Error");
            if (x + w > m_bitmap.Width) MessageBox.Show("Error in clsBMP.CopySection: Invalid x+w param.", "Error");
            if (y + h > m_bitmap.Height) MessageBox.Show("Error in clsBMP.CopySection: Invalid y+h param.", "Error");

            // The result has the source's pixel format, so the per-pixel byte count is the same on
            // both sides.
            Bitmap dstBMP = new Bitmap(w, h, m_bitmap.PixelFormat);
            BitmapData srcData = m_bitmap.LockBits(new Rectangle(0, 0, m_bitmap.Width, m_bitmap.Height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
            BitmapData dstData = dstBMP.LockBits(new Rectangle(0, 0, dstBMP.Width, dstBMP.Height), ImageLockMode.WriteOnly, dstBMP.PixelFormat);

            // Bytes per pixel come from the format's bit size, e.g. 24 bits gives 3 and 32 bits
            // gives 4.
            int bytePerPixel = Image.GetPixelFormatSize(m_bitmap.PixelFormat) / 8;
            int srcStride = srcData.Stride;
            int dstStride = dstData.Stride;
            // The source and the new bitmap can have different strides, so each side keeps its own
            // row offset.
            int xSrcPos = y * srcStride + x * bytePerPixel;
            int xDstPos = 0;

            unsafe
            {
                byte* srcPtr = (byte*)(void*)srcData.Scan0;
                byte* dstPtr = (byte*)(void*)dstData.Scan0;

                for (int offsetY = y; offsetY < (y + h); offsetY++)
                {

                    int offsetSrc = xSrcPos;
                    int offsetDst = xDstPos;

                    for (int offsetX = x; offsetX < (x + w); offsetX++)
                    {
                        dstPtr[offsetDst] = srcPtr[offsetSrc];
                        dstPtr[offsetDst + 1] = srcPtr[offsetSrc + 1];
                        dstPtr[offsetDst + 2] = srcPtr[offsetSrc + 2];

                        offsetSrc += bytePerPixel;
                        offsetDst += bytePerPixel;
                    }

                    // Update Pointer to the next line
                    xSrcPos += srcStride;
                    xDstPos += dstStride;
                } // for y
            } // unsafe

            m_bitmap.UnlockBits(srcData);
            dstBMP.UnlockBits(dstData);

            return dstBMP;
        }

        // get the rectangle with the most edge result will have 
        // one entry for every row (lock at y axis)
        public unsafe void GetMostEdgeRectangle(ref float[] result, int templatesize, Rectangle searcharea)
        {
            // The result array is indexed by absolute image row, so it must be at least
            // searcharea.Y + searcharea.Height - templatesize long.
            if (USEIPP)
            {
                clsIPP.GetMostEdgeRectangle(m_bitmap, result, templatesize, searcharea);
                return;
            }
            int x, b, c, d;
            Rectangle template = new Rectangle(0, 0, templatesize, templatesize);
            int ymin = searcharea.Y;
            // A square of templatesize rows must fit below each start row, e.g. Y = 10, Height =
            // 50, templatesize = 20 gives start rows 10 to 39, 30 sums.
            int ymax = searcharea.Y + searcharea.Height - templatesize;
            int ypos1 = searcharea.Y * m_stride + searcharea.X * m_bytePerPixel;
            int ypos = ypos1;
            float summe = 0;

            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            Byte* ptr = (byte*)(void*)data.Scan0;

            // check all possible template positions
            for (x = ymin; x < ymax; x++)
            {
                // The loop variable x counts rows here; for each start row the square at column
                // searcharea.X, templatesize pixels wide and high, is summed.
                for (d = 0; d < template.Height; d++)
                {
                    b = ypos;
                    for (c = 0; c < template.Width; c++)
                    {
                        // Only the first byte of each pixel is added.
                        summe += ptr[b];
                        b += m_bytePerPixel;
                    }
                    ypos += m_stride;
                }

                result[x] = summe;
                summe = 0;
                // The next square starts one row lower, so consecutive squares overlap in all but
                // one row.
                ypos1 += m_stride;
                ypos = ypos1;
            }
            // unlock bitmap so that it is available for other processes
            m_bitmap.UnlockBits(data);
        }

        // Return the mean of all pixel values of a region
        public unsafe float[] GetColorSum(Rectangle region)
        {
            // With USEIPP set the region is handed to clsIPP unchanged, without going through
            // CheckRegion.
            if (USEIPP) return clsIPP.GetColorSum(m_bitmap, region);

            float[] col = new float[3];

            // If CheckRegion rejects the region, the array is returned with all three entries 0.
            if (CheckRegion(ref region, m_width, m_height))
            {
                int x, y, c;
                int xmin = 0;
                int ymin = 0;
                // xmax holds the row count and ymax the column count, and the loops below use them
                // that way.
                int xmax = region.Height;
                int ymax = region.Width;
                float n = ymax * xmax;

                int q = 0;
                // The whole image is locked and p starts at the region's corner, so the offsets
                // are relative to that corner and xmin and ymin stay 0.
                BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                int o = ymin * m_stride + xmin * m_bytePerPixel;
                Byte* p = (byte*)(void*)data.Scan0 + region.Y * data.Stride + region.X * m_bytePerPixel;

                for (y = ymin; y < xmax; y++)
                {
                    q = o;
                    for (x = xmin; x < ymax; x++)
                    {
                        // The three entries are the sums of the first, second and third byte of
                        // each pixel; q then skips any remaining bytes of the pixel.
                        col[0] += p[q]; q++;
                        col[1] += p[q]; q++;
                        col[2] += p[q]; q += m_bytePerPixel - 2;
                    }
                    o += data.Stride;
                }
                m_bitmap.UnlockBits(data);

                // Dividing by the pixel count turns the sums into means, e.g. a sum of 5000 over a
                // 10 by 10 region gives 50.
                col[0] /= n;
                col[1] /= n;
                col[2] /= n;
            }
            return col;
        }

        // Slightly modified version of an AForge.Net funtion.
        public unsafe Rectangle FCorrelate(clsBMP template, Rectangle searcharea, ref float probability)
        {
            int width = template.width;
            int height = template.height;
            int byteperpixel = template.bytePerPixel;
            int stride2 = template.stride;
            probability = 0;

            int i, j, ii, jj, p2, q2;

            int minx = searcharea.Location.X;
            // The upper bounds are inclusive, so every tested window lies inside the search area,
            // e.g. a width of 100 with a 20 pixel template gives 81 column positions.
            int maxx = searcharea.Location.X + searcharea.Width - width;
            int miny = searcharea.Location.Y;
            int maxy = searcharea.Location.Y + searcharea.Height - height;

            float XY = 0;
            float XX = 0;
            float n = width * height;
            float YY;
            float ab;
            float ac;
            float deler;
            float correlation = 0;
            int pos1 = 0, pos2 = 0;
            // Any real correlation beats float.MinValue, so the first tested position always
            // becomes the initial match.
            float maxcorrelation = float.MinValue;
            Rectangle validMatch = new Rectangle(0, 0, width, height);

            BitmapData tdata = template.bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, template.bitmap.PixelFormat);
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            byte* ptr = (byte*)(void*)data.Scan0;
            byte* temptr = (byte*)(void*)tdata.Scan0;

            // Despite their names, XY collects the sum of the template's first bytes and XX the
            // sum of their squares; they are computed once and reused for every window.
            for (jj = 0; jj < height; jj++)
            {
                p2 = pos1;
                for (ii = 0; ii < width; ii++)
                {
                    if (temptr[p2 + 2] != temptr[p2 + 1])
                        Console.WriteLine("R: {0,4}  G: {1,4}  B: {2,4}", temptr[p2 + 2], temptr[p2 + 1], temptr[p2]);
                    XY += temptr[p2];
                    XX += temptr[p2] * temptr[p2];
                    p2 += byteperpixel;
                }
                pos1 += stride2;
            }

            // Each window accumulates the sum of its first bytes (YY), their squares (ac) and
            // their products with the template bytes (ab).
            for (j = miny; j <= maxy; j++)
            {
                for (i = minx; i <= maxx; i++)
                {
                    pos2 = j * m_stride + i * m_bytePerPixel;
                    pos1 = 0;
                    YY = 0;
                    ab = 0;
                    ac = 0;

                    for (jj = 0; jj < height; jj++)
                    {
                        p2 = pos1;
                        q2 = pos2;
                        for (ii = 0; ii < width; ii++)
                        {
                            YY += ptr[q2];
                            ac += ptr[q2] * ptr[q2];
                            ab += ptr[q2] * temptr[p2];
                            p2 += byteperpixel;
                            q2 += m_bytePerPixel;
                        }
                        pos1 += stride2;
                        pos2 += m_stride;
                    }

                    // This is the Pearson coefficient n·Σxy − Σx·Σy over the root of the two
                    // variance terms; a flat window or flat template makes the product
                    // non-positive and the score -1.
                    if ((deler = (n * ac - YY * YY) * (n * XX - XY * XY)) > 0)
                        correlation = (n * ab - YY * XY) / (float)Math.Sqrt(deler);
                    else
                        correlation = -1;

                    if (correlation > maxcorrelation)
                    {
                        maxcorrelation = correlation;
                        validMatch.X = i;
                        validMatch.Y = j;
                    }
                }
            }
            // The coefficient in -1..1 is mapped to 0..1, e.g. 0.6 gives 0.8.
            probability = (maxcorrelation + 1) / 2.0f;
            m_bitmap.UnlockBits(data);
            template.bitmap.UnlockBits(tdata);
            return validMatch;
        }

        // Slightly modified version of an AForge.Net funtion.
        public unsafe Rectangle FCorrelateFast(clsBMP template, Rectangle searcharea, ref float probability, int xMedianpos)
        {
            // The search area is clipped to the image before its corner becomes the origin of ptr.
            CheckRegion(ref searcharea, m_width, m_height);

            int width = template.width;
            int height = template.height;
            int byteperpixel = template.bytePerPixel;
            int stride2 = template.stride;
            probability = 0;
            int i1, j, ii, jj, p2, q2;

            // Grid coordinates are relative to the clipped search area and start at 1 with one
            // column and row kept free at the far side, so the neighbours tested later stay in
            // range.
            int minx = 1;
            int maxx = searcharea.Width - width - 1;
            int miny = 1;
            int maxy = searcharea.Height - height - 1;

            // All sums are integers here, and the template sums XY and XX are computed once before
            // any window is scored.
            int XY = 0;
            int XX = 0;
            int n = width * height;
            double correlation;
            double deler;
            int YY;
            int ac;
            int ab;
            int pos1 = 0, pos2 = 0;

            double maxcorrelation = double.MinValue;
            double maxcorrelation2 = double.MinValue;
            Rectangle validMatch2 = new Rectangle(0, 0, width, height);
            Rectangle validMatch = new Rectangle(0, 0, width, height);
            // xFactor has maxx + 2 entries so that index maxx + 1, the right neighbour of the last
            // grid column, exists.
            double[] xFactor = new double[maxx + 2];
            if (xMedianpos < 0)
            {
                for (int i = 0; i < xFactor.Length; i++)
                {
                    xFactor[i] = 1;
                }
            }
            else
            {
                for (int i = 0; i < xFactor.Length; i++)
                {
                    // Each column is weighted by 1 − 0.001·d² for its distance d from xMedianpos,
                    // clamped to 0..1, e.g. d = 10 gives 0.9 and d of 32 or more gives 0.
                    xFactor[i] = clsMath.Clamp(-0.001 * (i - xMedianpos) * (i - xMedianpos) + 1d, 0d, 1d);
                }
            }

            BitmapData tdata = template.bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, template.bitmap.PixelFormat);
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            byte* ptr = (byte*)(void*)data.Scan0 + searcharea.Y * m_stride + searcharea.X * m_bytePerPixel;
            byte* temptr = (byte*)(void*)tdata.Scan0;

            // template mean
            for (jj = 0; jj < height; jj++)
            {
                p2 = pos1;
                for (ii = 0; ii < width; ii++)
                {
                    XY += temptr[p2];
                    XX += temptr[p2] * temptr[p2];
                    p2 += byteperpixel;
                }
                pos1 += stride2;
            }

            // The template's variance term is the same for every window, so it is computed once.
            long nXX_XY_XY = n * XX - XY * XY;
            // The coarse pass tests only every second row and column, roughly a quarter of the
            // positions.
            for (j = miny; j <= maxy; j += 2)
            {
                for (i1 = minx; i1 <= maxx; i1 += 2)
                {
                    pos2 = j * m_stride + i1 * m_bytePerPixel;
                    pos1 = 0;
                    YY = 0;
                    ab = 0;
                    ac = 0;

                    for (jj = 0; jj < height; jj++)
                    {
                        p2 = pos1;
                        q2 = pos2;
                        for (ii = 0; ii < width; ii++)
                        {
                            YY += ptr[q2];
                            ac += ptr[q2] * ptr[q2];
                            ab += ptr[q2] * temptr[p2];

                            p2 += byteperpixel;
                            q2 += m_bytePerPixel;
                        }
                        pos1 += stride2;
                        pos2 += m_stride;
                    }

                    if ((deler = (n * ac - YY * YY) * nXX_XY_XY) > 0)
                        correlation = (n * ab - YY * XY) / Math.Sqrt(deler);
                    else
                        correlation = -1;
                    correlation *= xFactor[i1];

                    // Besides the best position, the second best is kept: a new best pushes the
                    // old best into second place.
                    if (correlation > maxcorrelation)
                    {
                        maxcorrelation2 = maxcorrelation;
                        validMatch2.X = validMatch.X;
                        validMatch2.Y = validMatch.Y;
                        maxcorrelation = correlation;
                        validMatch.X = i1;
                        validMatch.Y = j;
                    }
                    else if (correlation > maxcorrelation2)
                    {
                        maxcorrelation2 = correlation;
                        validMatch2.X = i1;
                        validMatch2.Y = j;
                    }
                }
            }
            // The eight neighbours of the best and of the second best coarse positions are listed
            // for the refinement pass.
            Point[] neighbourhood = new Point[16];
            neighbourhood[0].X = validMatch.X - 1;
            neighbourhood[0].Y = validMatch.Y - 1;
            neighbourhood[1].X = validMatch.X;
            neighbourhood[1].Y = validMatch.Y - 1;
            neighbourhood[2].X = validMatch.X + 1;
            neighbourhood[2].Y = validMatch.Y - 1;
            neighbourhood[3].X = validMatch.X - 1;
            neighbourhood[3].Y = validMatch.Y;
            neighbourhood[4].X = validMatch.X + 1;
            neighbourhood[4].Y = validMatch.Y;
            neighbourhood[5].X = validMatch.X - 1;
            neighbourhood[5].Y = validMatch.Y + 1;
            neighbourhood[6].X = validMatch.X;
            neighbourhood[6].Y = validMatch.Y + 1;
            neighbourhood[7].X = validMatch.X + 1;
            neighbourhood[7].Y = validMatch.Y + 1;
            neighbourhood[8].X = validMatch2.X - 1;
            neighbourhood[8].Y = validMatch2.Y - 1;
            neighbourhood[9].X = validMatch2.X;
            neighbourhood[9].Y = validMatch2.Y - 1;
            neighbourhood[10].X = validMatch2.X + 1;
            neighbourhood[10].Y = validMatch2.Y - 1;
            neighbourhood[11].X = validMatch2.X - 1;
            neighbourhood[11].Y = validMatch2.Y;
            neighbourhood[12].X = validMatch2.X + 1;
            neighbourhood[12].Y = validMatch2.Y;
            neighbourhood[13].X = validMatch2.X - 1;
            neighbourhood[13].Y = validMatch2.Y + 1;
            neighbourhood[14].X = validMatch2.X;
            neighbourhood[14].Y = validMatch2.Y + 1;
            neighbourhood[15].X = validMatch2.X + 1;
            neighbourhood[15].Y = validMatch2.Y + 1;

            // Each neighbour is scored as in the coarse pass; it replaces the match only if it
            // beats the current best, so the result can move to the second candidate's area.
            for (int i = 0; i < neighbourhood.Length; i++)
            {

                pos2 = neighbourhood[i].Y * m_stride + neighbourhood[i].X * m_bytePerPixel;
                pos1 = 0;
                YY = 0;
                ab = 0;
                ac = 0;

                for (jj = 0; jj < height; jj++)
                {
                    p2 = pos1;
                    q2 = pos2;
                    for (ii = 0; ii < width; ii++)
                    {
                        YY += ptr[q2];
                        ac += ptr[q2] * ptr[q2];
                        ab += ptr[q2] * temptr[p2];

                        p2 += byteperpixel;
                        q2 += m_bytePerPixel;
                    }
                    pos1 += stride2;
                    pos2 += m_stride;
                }

                if ((deler = (n * ac - YY * YY) * nXX_XY_XY) > 0)
                    correlation = (n * ab - YY * XY) / Math.Sqrt(deler);
                else
                    correlation = -1;
                // The weight uses the neighbour's own column, so refinement keeps the same
                // horizontal bias.
                correlation *= xFactor[neighbourhood[i].X];

                if (correlation > maxcorrelation)
                {
                    maxcorrelation = correlation;
                    validMatch.X = neighbourhood[i].X;
                    validMatch.Y = neighbourhood[i].Y;
                }
            }

            // The matching was done in coordinates relative to the search area. Adding its
            // origin converts the result back into image coordinates.
            validMatch.X += searcharea.X;
            validMatch.Y += searcharea.Y;

            // The returned probability is built from the weighted score, so a strong match far
            // from xMedianpos can still yield a low value.
            probability = (float)(maxcorrelation + 1) / 2.0f;
            m_bitmap.UnlockBits(data);
            template.bitmap.UnlockBits(tdata);
            return validMatch;
        }

        // Resize the bitmap in m_bitmap  
        public void Resize(int width, int height, InterpolationMode mode)
        {
            try
            {
                Bitmap bitmap = null;;

                // Under IPP, enlarging in either direction downgrades the high-quality bilinear
                // and bicubic modes to their plain versions before clsIPP.Resize fills bitmap.
                if (USEIPP)
                {
                    if (width > m_width || height > m_height)
                    {
                        if (mode.Equals(InterpolationMode.HighQualityBilinear)) mode = InterpolationMode.Bilinear;
                        if (mode.Equals(InterpolationMode.HighQualityBicubic)) mode = InterpolationMode.Bicubic;
                    }
                    clsIPP.Resize(m_bitmap, ref bitmap, width, height, mode);
                }
                else
                {
                    bitmap = new Bitmap(width, height, m_bitmap.PixelFormat);
                    Graphics gfx = Graphics.FromImage(bitmap);
                    gfx.InterpolationMode = mode;
                    ImageAttributes attrib = new ImageAttributes();
                    // Tiling with mirrored copies makes GDI+ sample reflected pixels past the
                    // source edges instead of blending in empty ones, which avoids darkened
                    // borders.
                    attrib.SetWrapMode(WrapMode.TileFlipXY);
                    gfx.DrawImage(m_bitmap, new Rectangle(0, 0, width, height), 0, 0, m_width, m_height, GraphicsUnit.Pixel, attrib);
                }
                // The old bitmap is disposed and every cached size field is refreshed, because
                // other methods compute byte offsets from them.
                m_bitmap.Dispose();
                m_bitmap = bitmap;
                m_width = width;
                m_height = height;
                m_aspectratio = (float)m_width / (float)m_height;
                // The stride is read from a short lock, since it can include row padding and is
                // not simply width times bytes per pixel.
                BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
                m_stride = data.Stride;
                m_bitmap.UnlockBits(data);
            }
            catch (Exception e)
            {
                // Failures only raise a message box; the exception is not rethrown.
                MessageBox.Show("Exception in clsBMP.New: " + e.Message, "Error");
            }
        }

        // Resize the bitmap in m_bitmap  
        public void Resize(int width, int height, InterpolationMode mode, bool useIPP)
        {
            try
            {
                Bitmap bitmap = null; ;

                // Same as the overload above, except the caller chooses whether clsIPP is used
                // instead of the USEIPP setting.
                if (useIPP)
                {
                    if (width > m_width || height > m_height)
                    {
                        if (mode.Equals(InterpolationMode.HighQualityBilinear)) mode = InterpolationMode.Bilinear;
                        if (mode.Equals(InterpolationMode.HighQualityBicubic)) mode = InterpolationMode.Bicubic;
                    }
                    clsIPP.Resize(m_bitmap, ref bitmap, width, height, mode);
                }
                else
                {
                    bitmap = new Bitmap(width, height, m_bitmap.PixelFormat);
                    Graphics gfx = Graphics.FromImage(bitmap);
                    gfx.InterpolationMode = mode;
                    ImageAttributes attrib = new ImageAttributes();
                    attrib.SetWrapMode(WrapMode.TileFlipXY);
                    gfx.DrawImage(m_bitmap, new Rectangle(0, 0, width, height), 0, 0, m_width, m_height, GraphicsUnit.Pixel, attrib);
                }
                m_bitmap.Dispose();
                m_bitmap = bitmap;
                m_width = width;
                m_height = height;
                m_aspectratio = (float)m_width / (float)m_height;
                BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
                m_stride = data.Stride;
                m_bitmap.UnlockBits(data);
            }
            catch (Exception e)
            {
                MessageBox.Show("Exception in clsBMP.New: " + e.Message, "Error");
            }
        }

        // Resize the bitmap in another bitmap  
        public Bitmap ResizeBitmap(int destwidth, Rectangle srcregion)
        {
            // The output keeps the image height; only the width becomes destwidth, and srcregion
            // is stretched to fill it.
            Rectangle dstregion = new Rectangle(0, 0, destwidth, m_height);
            // The output is always 24 bits per pixel, whatever the source format.
            Bitmap dstbitmap = new Bitmap(destwidth, m_height, PixelFormat.Format24bppRgb);
            Graphics graphics = Graphics.FromImage(dstbitmap);
            graphics.InterpolationMode = InterpolationMode.Bilinear;
            graphics.DrawImage(m_bitmap, dstregion, srcregion, GraphicsUnit.Pixel);
            graphics.Dispose();
            return dstbitmap;
        }

        // Resize the bitmap in another bitmap  
        public Bitmap ResizeBitmap(double factorX, double factorY, InterpolationMode mode)
        {
            if (USEIPP)
            {
                Bitmap bitmap = null;
                // As in Resize, enlarging in either direction downgrades the high-quality modes
                // before the IPP call.
                if (factorX > 1 || factorY > 1)
                {
                    if (mode.Equals(InterpolationMode.HighQualityBilinear)) mode = InterpolationMode.Bilinear;
                    if (mode.Equals(InterpolationMode.HighQualityBicubic)) mode = InterpolationMode.Bicubic;
                }
                clsIPP.Resize(m_bitmap, ref bitmap, factorX, factorY, mode);

                return bitmap;
            }
            else
            {

                Rectangle srcregion = new Rectangle(0, 0, m_width, m_height);
                // Target sizes are truncated, e.g. a width of 101 with factorX 0.5 gives 50.
                Rectangle dstregion = new Rectangle(0, 0, (int)(m_width * factorX), (int)(m_height * factorY));

                Bitmap dstbitmap = new Bitmap(dstregion.Width, dstregion.Height, PixelFormat.Format24bppRgb);
                Graphics graphics = Graphics.FromImage(dstbitmap);
                graphics.InterpolationMode = mode;
                graphics.DrawImage(m_bitmap, dstregion, srcregion, GraphicsUnit.Pixel);
                graphics.Dispose();
                return dstbitmap;
            }
        }

        // Rotate the image
        public void RotateFlip(RotateFlipType type)
        {
            // Mono's libgdiplus crashes turning a 24-bit bitmap that a Graphics has drawn on (as
            // Resize does); it turns a copy of it.
            m_bitmap = m_bitmap.Clone(new Rectangle(0, 0, m_width, m_height), m_bitmap.PixelFormat);
            m_bitmap.RotateFlip(type);
            // A 90 or 270 degree rotation swaps the width and height, so both are re-read from the
            // bitmap, and the stride with them.
            m_height = m_bitmap.Height;
            m_width = m_bitmap.Width;
            m_aspectratio = (float)m_width / (float)m_height;
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
            m_stride = data.Stride;
            m_bitmap.UnlockBits(data);
        }

        // Save the bitmap as jpeg to file
        public void SaveJPG(string filename)
        {
            m_bitmap.Save(filename, ImageFormat.Jpeg);
        }

        public void SaveJPG(string filename, int compression)
        {
            EncoderParameters myEncoderParameters = new EncoderParameters(1);
            ImageCodecInfo myImageCodecInfo = GetEncoderInfo("image/jpeg");
            // The number passed as compression is the JPEG Quality encoder parameter.
            myEncoderParameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)compression);

            m_bitmap.Save(filename, myImageCodecInfo, myEncoderParameters);
        }

        public void SaveJPG(Stream stream, int compression)
        {
            EncoderParameters myEncoderParameters = new EncoderParameters(1);
            ImageCodecInfo myImageCodecInfo = GetEncoderInfo("image/jpeg");
            myEncoderParameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)compression);

            m_bitmap.Save(stream, myImageCodecInfo, myEncoderParameters);
        }

        // Save the bitmap as bitmap to file
        public void SaveBMP(string filename)
        {
            m_bitmap.Save(filename, ImageFormat.Bmp);
        }

        // Save the bitmap as png to file
        public void SavePNG(string filename)
        {
            EncoderParameters myEncoderParameters = new EncoderParameters(1);
            ImageCodecInfo myImageCodecInfo = GetEncoderInfo("image/png");

            // The PNG is written with the encoder's default settings.
            m_bitmap.Save(filename, myImageCodecInfo, null);

        }
        // Helper function for savejpg. 
        // Returns an ImageCodecInfo for the given mimeType
        private ImageCodecInfo GetEncoderInfo(String mimeType)
        {
            int j;
            ImageCodecInfo[] encoders;
            encoders = ImageCodecInfo.GetImageEncoders();
            for (j = 0; j < encoders.Length; j++)
            {
                // The MIME type must match exactly; null is returned when no installed encoder has
                // it.
                if (encoders[j].MimeType == mimeType) return encoders[j];
            }
            return null;
        }

        // Swaps the image in such a way that all pixels above position gets below
        // and all other above. This allows an easy calculation of the mean.
        public unsafe void swapImageRegion(int position)
        {
            // The image is rolled up by position rows: with a height of 10 and position 3, rows 0
            // to 2 end up as rows 7 to 9 and rows 3 to 9 as rows 0 to 6.
            if (USEIPP)
            {
                clsIPP.SwapRegion(m_bitmap, position);
                return;
            }
            int destr = 0;
            int destr2 = position * m_stride;
            int x, i, j, o;
            Byte[] buffer = new Byte[m_height * m_stride];
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            Byte* ptr = (byte*)(void*)data.Scan0;

            //copy + swap from original to buffer
            destr = 0;
            // The top position rows go to the bottom of the buffer, starting at row m_height −
            // position.
            destr2 = (m_height - position) * m_stride;
            for (x = 0; x < position; x++)
            {
                j = destr;
                o = destr2;
                for (i = 0; i < m_width; i++)
                {
                    buffer[o] = ptr[j];
                    buffer[o + 1] = ptr[j + 1];
                    buffer[o + 2] = ptr[j + 2];
                    j += m_bytePerPixel;
                    o += m_bytePerPixel;
                }
                destr += m_stride;
                destr2 += m_stride;
            }
            // The remaining rows, from row position down, go to the top of the buffer.
            destr = position * m_stride;
            destr2 = 0;
            for (x = position; x < m_height; x++)
            {
                j = destr;
                o = destr2;
                for (i = 0; i < m_width; i++)
                {
                    buffer[o] = ptr[j];
                    buffer[o + 1] = ptr[j + 1];
                    buffer[o + 2] = ptr[j + 2];
                    j += m_bytePerPixel;
                    o += m_bytePerPixel;
                }
                destr += m_stride;
                destr2 += m_stride;
            }
            //copy from buffer to original
            destr = 0;
            // The buffer uses the bitmap's stride layout, so one offset addresses the same pixel
            // in both; only the first three bytes of each pixel are written back.
            for (x = 0; x < m_height; x++)
            {
                j = destr;
                for (i = 0; i < m_width; i++)
                {
                    ptr[j] = buffer[j];
                    ptr[j + 1] = buffer[j + 1];
                    ptr[j + 2] = buffer[j + 2];
                    j += m_bytePerPixel;
                }
                destr += m_stride;
            }
            m_bitmap.UnlockBits(data);
        }

        public unsafe int calcShift2Center(int lastOffset, int maxShift, int maxSearch, int cut)
        {
            // calcBin is run for the values 0, 1 and 2 before the bitmap is locked here.
            calcBin(lastOffset, maxShift, maxSearch, cut, 0);
            calcBin(lastOffset, maxShift, maxSearch, cut, 1);
            calcBin(lastOffset, maxShift, maxSearch, cut, 2);
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int lastOffset2 = lastOffset;
            int middleOfS = maxShift;
            int maxSearch2 = maxSearch;
            // stride2 is the byte size of the whole image and is used to wrap row offsets past the
            // bottom or top.
            int stride2 = m_height * m_stride;
            int offsetMin;
            int r, d;
            int[] SAD = new int[2 * maxShift];
            int q, i, j, m, k, l;

            // tenth holds m_width / 4, so only the leftmost quarter of each row is compared.
            int tenth = m_width / 4;

            byte* ptr = (byte*)data.Scan0.ToPointer();

            // The first candidate row lies maxShift rows before the center chosen by cut and
            // lastOffset, wrapped by the height, e.g. height 120, maxShift 10, cut 9, lastOffset 0
            // gives 20, around row 30.
            i = (m_height - middleOfS + (cut - 6) * m_height / 12 + lastOffset2) % m_height;
            for (j = 0; j < 2 * middleOfS; j++)
            {
                q = i * m_stride;
                // Row i is compared downward with the rows from i − 1 upward, wrapping from row 0
                // to the last row, so each candidate is scored as a mirror line between rows i − 1
                // and i.
                m = (i == 0 ? (m_height - 1) * m_stride : q - m_stride);

                for (k = 0; k < maxSearch2; k++)
                {
                    r = q;
                    l = m;
                    for (d = 0; d < tenth; d++)
                    {
                        // Squared differences are summed with the first byte of each pixel
                        // weighted four times as much as the other two.
                        SAD[j] += 4 * (ptr[r] - ptr[l]) * (ptr[r] - ptr[l]);
                        SAD[j] += (ptr[r + 1] - ptr[l + 1]) * (ptr[r + 1] - ptr[l + 1]);
                        SAD[j] += (ptr[r + 2] - ptr[l + 2]) * (ptr[r + 2] - ptr[l + 2]);
                        r += m_bytePerPixel;
                        l += m_bytePerPixel;
                    }
                    q += m_stride;
                    // Both row offsets wrap around the image, treating it as vertically cyclic.
                    if (q >= stride2)
                        q -= stride2;
                    m -= m_stride;
                    if (m < 0)
                        m += stride2;
                }
                if (++i == m_height)
                    i = 0;
            }
            m_bitmap.UnlockBits(data);
            // The index from posOfMin, less maxShift, is added to lastOffset, e.g. maxShift 20 and
            // index 25 give lastOffset + 5.
            offsetMin = posOfMin(SAD, 2 * middleOfS) - middleOfS;
            return (offsetMin + lastOffset2);
        }

        public unsafe void Shift(int offset, int cut)
        {
            if (offset != 0)
            {
                // On the IPP path a negative offset is turned into offset + height before being
                // handed to clsIPP.SwapRegion.
                if (USEIPP)
                {
                    if (offset < 0) offset += m_height;
                    clsIPP.SwapRegion(m_bitmap, offset);
                    return;
                }

                // The offset is brought into the range of about half the height either way, e.g.
                // height 100 and offset 70 become -30, so the shorter roll is used.
                if (offset > m_height / 2) offset -= m_height;
                if (offset < -m_height / 2) offset += m_height;

                int z2;
                int z3;
                int y;
                int x;
                int z;

                // The whole image is first copied into the buffer, so rows can be written back in
                // any order without reading already-moved data.
                Byte[] buffer = new Byte[m_height * m_stride];
                BitmapData d = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                z2 = 0;
                z3 = 0;


                byte* ptr = (byte*)d.Scan0.ToPointer();
                for (y = 0; y < m_height; y++)
                {
                    x = z2;
                    z = z3;
                    for (int j = 0; j < m_width; j++)
                    {
                        buffer[z] = ptr[x];
                        buffer[z + 1] = ptr[x + 1];
                        buffer[z + 2] = ptr[x + 2];
                        x += m_bytePerPixel;
                        z += m_bytePerPixel;
                    }
                    z2 += m_stride;
                    z3 += m_stride;
                }
                // A positive offset rolls the image up: buffer row offset becomes row 0 and the
                // top offset rows wrap to the bottom.
                if (offset > 0)
                {
                    z3 = offset * m_stride;
                    z2 = 0;
                    for (y = offset; y < m_height; y++)
                    {
                        x = z2;
                        z = z3;
                        for (int j = 0; j < m_width; j++)
                        {
                            ptr[x] = buffer[z];
                            ptr[x + 1] = buffer[z + 1];
                            ptr[x + 2] = buffer[z + 2];
                            x += m_bytePerPixel;
                            z += m_bytePerPixel;
                        }
                        z2 += m_stride;
                        z3 += m_stride;
                    }
                    z3 = 0;
                    z2 = (m_height - offset) * m_stride;
                    for (y = 0; y < offset; y++)
                    {
                        x = z2;
                        z = z3;
                        for (int j = 0; j < m_width; j++)
                        {
                            ptr[x] = buffer[z];
                            ptr[x + 1] = buffer[z + 1];
                            ptr[x + 2] = buffer[z + 2];
                            x += m_bytePerPixel;
                            z += m_bytePerPixel;
                        }
                        z2 += m_stride;
                        z3 += m_stride;
                    }
                }
                // A negative offset rolls the image down by its absolute value: buffer row 0
                // becomes row k and the bottom k rows wrap to the top.
                if (offset < 0)
                {
                    offset *= -1;
                    z2 = offset * m_stride;
                    z3 = 0;
                    for (y = offset; y < m_height; y++)
                    {
                        x = z2;
                        z = z3;
                        for (int j = 0; j < m_width; j++)
                        {
                            ptr[x] = buffer[z];
                            ptr[x + 1] = buffer[z + 1];
                            ptr[x + 2] = buffer[z + 2];
                            x += m_bytePerPixel;
                            z += m_bytePerPixel;
                        }
                        z2 += m_stride;
                        z3 += m_stride;
                    }
                    z3 = (m_height - offset) * m_stride;
                    z2 = 0;
                    for (y = 0; y < offset; y++)
                    {
                        x = z2;
                        z = z3;
                        for (int j = 0; j < m_width; j++)
                        {
                            ptr[x] = buffer[z];
                            ptr[x + 1] = buffer[z + 1];
                            ptr[x + 2] = buffer[z + 2];
                            x += m_bytePerPixel;
                            z += m_bytePerPixel;
                        }
                        z2 += m_stride;
                        z3 += m_stride;
                    }
                }
                m_bitmap.UnlockBits(d);
            }
        }

        public unsafe int[] GetHorizontalPeak()
        {
            // Each entry is the column of the brightest first byte in that row.
            int[] result = new int[m_height];
            int b, c, index;
            int current = 0;

            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int destr = 0;
            Byte* ptr = (byte*)(void*)data.Scan0;
            for (c = 0; c < m_height; c++)
            {
                index = destr;
                current = 0;
                for (b = 0; b < m_width; b++)
                {
                    // The strict comparison keeps the first maximum in a row, and a row whose
                    // first bytes are all 0 keeps the default column 0.
                    if (ptr[index] > current)
                    {
                        current = ptr[index];
                        result[c] = b;
                    }
                    index += m_bytePerPixel;
                }
                destr += m_stride;
            }
            m_bitmap.UnlockBits(data);
            return result;
        }
    }
}
