/*
 * Measures and filters the bitmap in m_bitmap by locking its pixels and reading or writing the raw
 * bytes through unsafe pointers. Pixel (x, y) is addressed at y * m_stride + x * m_bytePerPixel,
 * and bytes 0 to 2 are used as the three channels. The measures return numbers about a rectangle
 * or the whole image: brightness, variance, chromaticity spread, near-unique colors,
 * disc-against-neighbor ratios, and seeded random samplings of a central disc whose results repeat
 * for the same seed. Rectangle-based measures first pass the region through CheckRegion and return
 * a fixed value (0, or 1.0 for the pairwise ratio) when it fails. The filters rewrite m_bitmap in
 * place, or hand it to clsIPP when useipp is set, so calling one changes what every later measure
 * sees. Most methods lock the whole bitmap, do their work and unlock before they return.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
namespace TORLATIX.Base.MH.CS;

public partial class clsBMP : IDisposable
{
    /// <summary>
    /// Bitmap that every method here reads or rewrites in place. It is locked with LockBits around
    /// each pointer pass, and a second LockBits on a bitmap that is still locked throws, so no pass
    /// may run while another holds the lock.
    /// </summary>
    private Bitmap m_bitmap;
    /// <summary>
    /// Pixel rows. This is the loop bound for whole-image passes and the source of the sampling
    /// disc's vertical center.
    /// </summary>
    private int m_height;
    /// <summary>
    /// Pixel columns. Besides bounding loops, m_width / 10 sets the radius of the central disc used
    /// by the sampling measures.
    /// </summary>
    private int m_width;
    private float m_aspectratio;
    /// <summary>
    /// Bytes between horizontally adjacent pixels. Every pass reads bytes 0, 1 and 2 of a pixel, so
    /// this must be at least 3.
    /// </summary>
    private int m_bytePerPixel;
    /// <summary>
    /// Bytes per row, used to step from one row to the next. It can exceed m_width * m_bytePerPixel
    /// because bitmap rows may be padded.
    /// </summary>
    private int m_stride;
    private float[,] m_histogram;
    private int[] m_histMin;
    private int[] m_histMax;
    private int[] m_histTop;

    /// <summary>
    /// Compares pos1 with four same-sized rectangles placed two widths right and left and two
    /// heights below and above, so each leaves a one-rectangle gap. For example, pos1 = (100, 100,
    /// 20, 20) gives neighbors at (100, 140), (140, 100), (60, 100) and (100, 60). Each pairwise
    /// ratio comes from the two-rectangle overload, and the value clsMath.Combsort returns for the
    /// four ratios is the result, held in median. A neighbor that fails CheckRegion contributes
    /// 1.0.
    /// </summary>
    public double NeighborRatio(Rectangle pos1)
    {
        Rectangle pos2;
        Rectangle pos3;
        Rectangle pos4;
        Rectangle pos5;
        float[] values;
        double median;

        pos2 = new Rectangle(pos1.X, pos1.Y + pos1.Height * 2, pos1.Width, pos1.Height);
        pos3 = new Rectangle(pos1.X + pos1.Width * 2, pos1.Y, pos1.Width, pos1.Height);
        pos4 = new Rectangle(pos1.X - pos1.Width * 2, pos1.Y, pos1.Width, pos1.Height);
        pos5 = new Rectangle(pos1.X, pos1.Y - pos1.Height * 2, pos1.Width, pos1.Height);

        float nr1 = (float)NeighborRatio(pos1, pos2);
        float nr2 = (float)NeighborRatio(pos1, pos3);
        float nr3 = (float)NeighborRatio(pos1, pos4);
        float nr4 = (float)NeighborRatio(pos1, pos5);

        values = new float[] { nr1, nr2, nr3, nr4 };
        median = clsMath.Combsort(values);

        return median;
    }

    /// <summary>
    /// Returns the sum of the first channel byte over a disc in pos1 divided by the same sum over
    /// an equal disc in pos2. It returns 1.0 when either rectangle fails CheckRegion and 0 when the
    /// pos2 sum is 0. Both discs share one size, the smallest of the four rectangle dimensions, and
    /// sit in the size-by-size square at each rectangle's top-left corner.
    /// </summary>
    public double NeighborRatio(Rectangle pos1, Rectangle pos2)
    {
        double ratio = 1.0;

        if (CheckRegion(ref pos1, m_width, m_height) && CheckRegion(ref pos2, m_width, m_height))
        {
            unsafe
            {
                int x1, x2;
                int y1, y2;
                int x, y;
                int size;

                BitmapData dataBMP;
                byte* bmpData;
                int bmpOffset;
                int bmpOffset2;
                int bmpY;
                int bmpY2;

                x1 = pos1.X;
                x2 = pos2.X;
                y1 = pos1.Y;
                y2 = pos2.Y;

                int radius;
                int radius2;
                double sum = 0;
                double sum2 = 0;

                // Taking the smallest side keeps both size-by-size scans inside their rectangles;
                // for example, 20x30 and 25x18 give size 18.
                size = Math.Min(Math.Min(Math.Min(pos1.Width, pos1.Height), pos2.Width), pos2.Height);
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                radius = size / 2;
                // The +1 widens the disc slightly. With size 20, radius is 10 and radius2 is 101,
                // so (x=0, y=10) at squared distance 100 is counted while the corner (0, 0) at 200
                // is not.
                radius2 = radius * radius + 1;
                sum = 0;
                sum2 = 0;
                // Byte offsets of each rectangle's top-left pixel. Both scans advance in step, by
                // m_bytePerPixel per column and m_stride per row, so the same disc cell is read in
                // both.
                bmpOffset = y1 * m_stride + x1 * m_bytePerPixel;
                bmpOffset2 = y2 * m_stride + x2 * m_bytePerPixel;
                bmpData = (byte*)dataBMP.Scan0.ToPointer();

                for (y = 0; y < size; y++)
                {
                    bmpY = bmpOffset;
                    bmpY2 = bmpOffset2;

                    for (x = 0; x < size; x++)
                    {
                        if ((x - radius) * (x - radius) + (y - radius) * (y - radius) <= radius2)
                        {
                            sum = sum + bmpData[bmpY + 0];
                            sum2 = sum2 + bmpData[bmpY2 + 0];
                        }
                        bmpY = bmpY + m_bytePerPixel;
                        bmpY2 = bmpY2 + m_bytePerPixel;
                    }

                    bmpOffset = bmpOffset + m_stride;
                    bmpOffset2 = bmpOffset2 + m_stride;
                }

                ratio = sum2 != 0 ? (double)sum / (double)sum2 : 0;
                // bmpData is only valid while the lock is held, so the lock is released only after
                // the last read through it.
                m_bitmap.UnlockBits(dataBMP);
            }
        }

        return ratio;
    }

    /// <summary>
    /// Ignores the incoming pos values and replaces them with a central square of side 2 * (m_width
    /// / 10); for a 640x480 image, size is 64 and pos becomes (256, 176, 128, 128). Rectangle is a
    /// struct, so the caller's value is unchanged. Using a Random seeded by seed, it collects 100
    /// pairs, each an inner pixel from the disc of radius size about the square's center and an
    /// outer pixel from the whole image outside the square. It returns the mean of inner over outer
    /// first-channel bytes, adding 0 for a pair whose outer byte is 0, so the same seed on the same
    /// image gives the same result.
    /// </summary>
    public double RandomNeighborRatio(Rectangle pos, int seed)
    {
        unsafe
        {
            BitmapData dataBMP;
            int size;
            int count = 0;
            double avg = 0;
            byte* bmpData;
            Random myRandom;
            int x;
            int y;
            Point center;
            int sqrSize;
            int bmpOffset;
            bool flag = true;
            int sumPos = 0;
            int sumPos2 = 0;

            size = m_width / 10;
            pos.X = m_width / 2 - size;
            pos.Y = m_height / 2 - size;
            pos.Width = size * 2;
            pos.Height = pos.Width;

            center = new Point(pos.X + (pos.Width / 2), pos.Y + (pos.Height / 2));
            sqrSize = size * size;

            dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            myRandom = new Random(seed);
            bmpData = (byte*)dataBMP.Scan0.ToPointer();

            while (count < 100)
            {
                // Offsets span -size to size - 1 around the square's center. A draw outside the
                // disc is discarded without counting, so the loop ends only after 100 accepted
                // draws.
                x = myRandom.Next(pos.Width) - pos.Width / 2;
                y = myRandom.Next(pos.Height) - pos.Height / 2;

                if (x * x + y * y <= sqrSize)
                {
                    bmpOffset = m_stride * (y + pos.Y + pos.Height / 2) + m_bytePerPixel * (x + pos.X + pos.Width / 2);
                    sumPos = bmpData[bmpOffset];

                    flag = true;

                    while (flag)
                    {
                        x = myRandom.Next(m_width);
                        y = myRandom.Next(m_height);

                        // Redraws while the point lies strictly inside the square, so pixels on
                        // its left column and top row count as outside; with pos.X = 256, x = 256
                        // is accepted.
                        if (x > pos.X && x < (pos.X + pos.Width) && y > pos.Y && y < (pos.Y + pos.Height))
                        {
                            flag = true;
                        }
                        else
                        {
                            flag = false;
                        }
                    }

                    // Outer points are absolute image coordinates, unlike the inner point, which
                    // is an offset from the square's center.
                    bmpOffset = m_stride * y + m_bytePerPixel * x;
                    sumPos2 = bmpData[bmpOffset];
                    avg += sumPos2 > 0 ? (double)sumPos / (double)sumPos2 : 0;

                    count++;
                }
            }

            // count is exactly 100 here, so this is the plain mean of the 100 pair ratios.
            avg /= count;
            m_bitmap.UnlockBits(dataBMP);
            return avg;
        }
    }

    /// <summary>
    /// Runs a fixed 2000 draws over the whole image, as offsets from the image center. Only draws
    /// that fall in the disc of radius m_width / 10 about the image center are used, and each is
    /// paired with a second random pixel drawn until it falls outside that disc. For each pair it
    /// adds the integer quotient of the inner over the outer first-channel byte, or the inner byte
    /// when the outer is 0, then divides by the number of used pairs. It returns 0 if no draw lands
    /// in the disc.
    /// </summary>
    public double MCNeighborRatio(Rectangle pos, int seed)
    {
        unsafe
        {
            BitmapData dataBMP;
            int size;
            byte* bmpData;
            Random myRandom;
            int x;
            int y;
            Point center;
            int sqrSize;
            int bmpOffset;
            int bmpOffset2;
            bool flag = true;
            int sumPos;
            int sumPos2;
            int count = 0;
            int iter = 2000;
            double avg = 0;
            ArrayList validIndices = new ArrayList();
            ArrayList allIndices = new ArrayList();
            int a;

            size = m_width / 10; pos.X = m_width / 2 - size;
            pos.Y = m_height / 2 - size;
            pos.Width = size * 2;
            pos.Height = pos.Width;

            center = new Point(pos.X + (pos.Width / 2), pos.Y + (pos.Height / 2));
            sqrSize = size * size;

            dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            myRandom = new Random(seed);
            validIndices = new ArrayList();
            allIndices = new ArrayList();
            bmpData = (byte*)dataBMP.Scan0.ToPointer();

            // The expected share of used draws is the disc area over the image area. For 640x480,
            // pi * 64^2 is about 12868 of 307200 pixels, roughly 84 of the 2000 draws.
            for (a = 0; a < iter; a++)
            {
                x = myRandom.Next(m_width) - m_width / 2;
                y = myRandom.Next(m_height) - m_height / 2;

                // The same seed replays the same draw sequence, so the set of used pairs repeats
                // for one image.
                if (x * x + y * y <= sqrSize)
                {
                    bmpOffset = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                    sumPos = bmpData[bmpOffset];

                    flag = true;

                    while (flag)
                    {
                        x = myRandom.Next(m_width) - m_width / 2;
                        y = myRandom.Next(m_height) - m_height / 2;

                        if (x * x + y * y <= sqrSize)
                        {
                            flag = true;
                        }
                        else
                        {
                            flag = false;
                        }
                    }

                    bmpOffset2 = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                    sumPos2 = bmpData[bmpOffset2];
                    avg += sumPos2 > 0 ? sumPos / sumPos2 : sumPos;
                    count++;
                    validIndices.Add(bmpOffset);
                    allIndices.Add(bmpOffset2);
                }

                bmpOffset2 = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                allIndices.Add(bmpOffset2);
            }

            // Guards the division when no draw hit the disc, leaving avg at 0.
            if (count > 0 )
            {
                avg /= count;
            }

            m_bitmap.UnlockBits(dataBMP);
            return avg;
        }
    }

    /// <summary>
    /// Averages, over every pixel of region, the distance clsMath.GetEuclideanDistance gives
    /// between the pixel's chromaticity and the mean chromaticity of the 3x3 block at region's
    /// center. Chromaticity divides each of the three bytes by their sum, so (60, 120, 60) gives
    /// (0.25, 0.5, 0.25). Returns 0 if region fails CheckRegion.
    /// </summary>
    public double ColorVariation(Rectangle region)
    {
        double cv = 0;

        if (CheckRegion(ref region, m_width, m_height))
        {
            unsafe
            {
                int x, y, i;
                double[] center = new double[3];
                double[] others = new double[3];
                int offsetRow;
                int offset;
                BitmapData dataBMP;
                byte* rgb;
                int[] neighbors;
                // Offset of region's center pixel; region (10, 20, 8, 6) centers on pixel (14,
                // 23).
                offsetRow = m_stride * (region.Y + region.Height / 2) + m_bytePerPixel * (region.X + region.Width / 2);
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;

                #region color codes for neigbours

                offset = offsetRow;
                // neighbors[4] keeps its default 0, so the center pixel itself is the fifth of the
                // nine samples. Terms with +m_stride step one row down in memory.
                neighbors = new int[9];
                neighbors[0] = -m_bytePerPixel + m_stride;
                neighbors[1] = m_stride;
                neighbors[2] = m_bytePerPixel + m_stride;
                neighbors[3] = -m_bytePerPixel;
                neighbors[5] = m_bytePerPixel;
                neighbors[6] = -m_bytePerPixel - m_stride;
                neighbors[7] = -m_stride;
                neighbors[8] = m_bytePerPixel - m_stride;

                for (i = 0; i < neighbors.Length; i++)
                {
                    // An all-zero pixel has no defined chromaticity, so it is given (1/3, 1/3,
                    // 1/3), the same as any neutral gray. This also avoids dividing by a zero byte
                    // sum.
                    if (rgb[offset + neighbors[i]] == 0 && rgb[offset + neighbors[i] + 1] == 0 && rgb[offset + neighbors[i] + 2] == 0)
                    {
                        center[0] += 0.3333333333333333;
                        center[1] += 0.3333333333333333;
                        center[2] += 0.3333333333333333;
                    }
                    else
                    {
                        center[0] += (double)rgb[offset + neighbors[i]] / (double)(rgb[offset + neighbors[i]] + rgb[offset + 1 + neighbors[i]] + rgb[offset + 2 + neighbors[i]]);
                        center[1] += (double)rgb[offset + 1 + neighbors[i]] / (double)(rgb[offset + neighbors[i]] + rgb[offset + 1 + neighbors[i]] + rgb[offset + 2 + neighbors[i]]);
                        center[2] += (double)rgb[offset + 2 + neighbors[i]] / (double)(rgb[offset + neighbors[i]] + rgb[offset + 1 + neighbors[i]] + rgb[offset + 2 + neighbors[i]]);
                    }
                }

                // Dividing by nine turns the three running sums into the mean chromaticity of the
                // block.
                center[0] /= neighbors.Length;
                center[1] /= neighbors.Length;
                center[2] /= neighbors.Length;

                #endregion

                // Rewinds to region's top-left corner for the full scan.
                offsetRow = m_stride * region.Y + m_bytePerPixel * region.X;

                for (y = 0; y < region.Height; y++)
                {
                    offset = offsetRow;

                    for (x = 0; x < region.Width; x++)
                    {
                        if (rgb[offset] == 0 && rgb[offset + 1] == 0 && rgb[offset + 2] == 0)
                        {
                            others[0] = others[1] = others[2] = 0.3333333333333333;
                        }
                        else
                        {
                            others[0] = (double)rgb[offset] / (double)(rgb[offset] + rgb[offset + 1] + rgb[offset + 2]);
                            others[1] = (double)rgb[offset + 1] / (double)(rgb[offset] + rgb[offset + 1] + rgb[offset + 2]);
                            others[2] = (double)rgb[offset + 2] / (double)(rgb[offset] + rgb[offset + 1] + rgb[offset + 2]);
                        }

                        offset = offset + m_bytePerPixel;
                        cv += clsMath.GetEuclideanDistance(center, others);
                    }

                    offsetRow = offsetRow + m_stride;
                }

                // Turns the summed distances into a mean over region's pixel count.
                cv /= region.Width * region.Height;
                m_bitmap.UnlockBits(dataBMP);
            }
        }

        return cv;
    }

    /// <summary>
    /// Uses the same central square and disc as RandomNeighborRatio. It takes 30 accepted inner
    /// pixels, and for each computes its chromaticity, the distances to 30 further pixels addressed
    /// from the square's center, and the value clsMath.Combsort returns for those 30 distances. The
    /// result is clsMath.Combsort over the 30 per-pixel values. It is seeded by seed, so it repeats
    /// for one image.
    /// </summary>
    public double RandomColorVariation(Rectangle pos, int seed)
    {
        unsafe
        {
            BitmapData dataBMP;
            int size;
            byte* bmpData;
            Random myRandom;
            int x;
            int y;
            Point center;
            int sqrSize;
            int bmpOffset;
            bool flag = true;
            // i sets both the number of inner pixels and the number of comparisons per pixel, so
            // 30 * 30 = 900 distances are computed.
            int i = 30;
            int count = 0;
            double[] tmpColor;
            double[] otherColor;
            int j;
            float[] avgs;
            float[] tmp;

            size = m_width / 10;
            pos.X = m_width / 2 - size;
            pos.Y = m_height / 2 - size;
            pos.Width = size * 2;
            pos.Height = pos.Width;

            center = new Point(pos.X + (pos.Width / 2), pos.Y + (pos.Height / 2));
            sqrSize = size * size;

            tmpColor = new double[3];
            otherColor = new double[3];
            avgs = new float[i];
            tmp = new float[i];

            dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            myRandom = new Random(seed);
            bmpData = (byte*)dataBMP.Scan0.ToPointer();

            while (count < i)
            {
                x = myRandom.Next(pos.Width) - pos.Width / 2;
                y = myRandom.Next(pos.Height) - pos.Height / 2;

                if (x * x + y * y <= sqrSize)
                {
                    bmpOffset = m_stride * (y + pos.Y + pos.Height / 2) + m_bytePerPixel * (x + pos.X + pos.Width / 2);

                    // Black maps to (1/3, 1/3, 1/3) as in ColorVariation, which keeps the byte sum
                    // below from being 0.
                    if (bmpData[bmpOffset] == 0 && bmpData[bmpOffset + 1] == 0 && bmpData[bmpOffset + 2] == 0)
                    {
                        tmpColor[0] = 0.3333333333333333;
                        tmpColor[1] = 0.3333333333333333;
                        tmpColor[2] = 0.3333333333333333;
                    }
                    else
                    {
                        tmpColor[0] = (double)bmpData[bmpOffset] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                        tmpColor[1] = (double)bmpData[bmpOffset + 1] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                        tmpColor[2] = (double)bmpData[bmpOffset + 2] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                    }

                    for (j = 0; j < i; j++)
                    {
                        flag = true;

                        while (flag)
                        {
                            x = myRandom.Next(pos.Width) - pos.Width / 2;
                            y = myRandom.Next(pos.Height) - pos.Height / 2;

                            if (x > pos.X && x < (pos.X + pos.Width) && y > pos.Y && y < (pos.Y + pos.Height))
                            {
                                flag = true;
                            }
                            else
                            {
                                flag = false;
                            }
                        }

                        bmpOffset = m_stride * (y + pos.Y + pos.Height / 2) + m_bytePerPixel * (x + pos.X + pos.Width / 2);

                        if (bmpData[bmpOffset] == 0 && bmpData[bmpOffset + 1] == 0 && bmpData[bmpOffset + 2] == 0)
                        {
                            otherColor[0] = 0.3333333333333333;
                            otherColor[1] = 0.3333333333333333;
                            otherColor[2] = 0.3333333333333333;
                        }
                        else
                        {
                            otherColor[0] = (double)bmpData[bmpOffset] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                            otherColor[1] = (double)bmpData[bmpOffset + 1] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                            otherColor[2] = (double)bmpData[bmpOffset + 2] / (double)(bmpData[bmpOffset] + bmpData[bmpOffset + 1] + bmpData[bmpOffset + 2]);
                        }

                        // tmp is reused for every inner pixel, and all 30 slots are rewritten
                        // before clsMath.Combsort reads it.
                        tmp[j] = (float)clsMath.GetEuclideanDistance(tmpColor, otherColor);
                    }

                    // avgs fills one slot per accepted inner pixel, so all 30 are set before the
                    // final call.
                    avgs[count] = clsMath.Combsort(tmp);
                    count++;
                }
            }

            m_bitmap.UnlockBits(dataBMP);
            return clsMath.Combsort(avgs);
        }
    }

    /// <summary>
    /// Samples 100 pairs exactly as RandomNeighborRatio does and returns the share of pairs in
    /// which the inner pixel's first-channel byte is strictly below the outer one, a value from 0
    /// to 1. For example, 37 such pairs give 0.37, and equal bytes count as not below.
    /// </summary>
    public double RandomArea(Rectangle pos, int seed)
    {
        unsafe
        {
            BitmapData dataBMP;
            int size;
            int count = 0;
            byte* bmpData;
            Random myRandom;
            int x;
            int y;
            Point center;
            int sqrSize;
            int bmpOffset;
            bool flag = true;
            int sumPos;
            int sumPos2;
            int count2 = 0;

            size = m_width / 10;
            pos.X = m_width / 2 - size;
            pos.Y = m_height / 2 - size;
            pos.Width = size * 2;
            pos.Height = pos.Width;

            center = new Point(pos.X + (pos.Width / 2), pos.Y + (pos.Height / 2));
            sqrSize = size * size;

            dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            myRandom = new Random(seed);
            bmpData = (byte*)dataBMP.Scan0.ToPointer();

            while (count2 < 100)
            {
                x = myRandom.Next(pos.Width) - pos.Width / 2;
                y = myRandom.Next(pos.Height) - pos.Height / 2;

                if (x * x + y * y <= sqrSize)
                {
                    bmpOffset = m_stride * (y + pos.Y + pos.Height / 2) + m_bytePerPixel * (x + pos.X + pos.Width / 2);
                    sumPos = bmpData[bmpOffset];

                    flag = true;

                    while (flag)
                    {
                        x = myRandom.Next(m_width);
                        y = myRandom.Next(m_height);

                        if (x > pos.X && x < (pos.X + pos.Width) && y > pos.Y && y < (pos.Y + pos.Height))
                        {
                            flag = true;
                        }
                        else
                        {
                            flag = false;
                        }
                    }

                    bmpOffset = m_stride * y + m_bytePerPixel * x;
                    sumPos2 = bmpData[bmpOffset];

                    if (sumPos < sumPos2)
                    {
                        count++;
                    }

                    count2++;
                }
            }

            m_bitmap.UnlockBits(dataBMP);
            // count2 is 100 here, so the result moves in steps of 0.01.
            return (double)count / (double)count2;
        }
    }

    /// <summary>
    /// Makes 2000 draws like MCNeighborRatio and counts the used pairs whose inner first-channel
    /// byte is strictly below the outer one. The count is divided by all 2000 draws rather than by
    /// the used ones, so the result is at most the share of draws landing in the disc, about 84 /
    /// 2000 = 0.042 for a 640x480 image.
    /// </summary>
    public double MCArea(Rectangle pos, int seed)
    {
        unsafe
        {
            BitmapData dataBMP;
            int size;
            int count = 0;
            byte* bmpData;
            Random myRandom;
            int x;
            int y;
            Point center;
            int sqrSize;
            int bmpOffset;
            int bmpOffset2;
            bool flag = true;
            int sumPos;
            int sumPos2;
            int a;
            int iter = 2000;
            double imgArea;

            ArrayList validIndices = new ArrayList();
            ArrayList allIndices = new ArrayList();

            size = m_width / 10;
            pos.X = m_width / 2 - size;
            pos.Y = m_height / 2 - size;
            pos.Width = size * 2;
            pos.Height = pos.Width;

            center = new Point(pos.X + (pos.Width / 2), pos.Y + (pos.Height / 2));
            sqrSize = size * size;

            dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            myRandom = new Random(seed);
            validIndices = new ArrayList();
            allIndices = new ArrayList();
            bmpData = (byte*)dataBMP.Scan0.ToPointer();

            for (a = 0; a < iter; a++)
            {
                x = myRandom.Next(m_width) - m_width / 2;
                y = myRandom.Next(m_height) - m_height / 2;

                if (x * x + y * y <= sqrSize)
                {
                    bmpOffset = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                    sumPos = bmpData[bmpOffset];

                    flag = true;

                    while (flag)
                    {
                        x = myRandom.Next(m_width) - m_width / 2;
                        y = myRandom.Next(m_height) - m_height / 2;

                        if (x * x + y * y <= sqrSize)
                        {
                            flag = true;
                        }
                        else
                        {
                            flag = false;
                        }
                    }

                    bmpOffset2 = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                    sumPos2 = bmpData[bmpOffset2];

                    if (sumPos < sumPos2)
                    {
                        count++;
                        validIndices.Add(bmpOffset);
                    }
                }

                bmpOffset2 = m_stride * (y + m_height / 2) + m_bytePerPixel * (x + m_width / 2);
                allIndices.Add(bmpOffset2);
            }

            imgArea = (m_width) * (m_height);
            double ratio = (double)count / iter;
            double expArea = ((Math.PI) * sqrSize) / imgArea;

            m_bitmap.UnlockBits(dataBMP);
            return ratio;
        }
    }

    /// <summary>
    /// Returns the mean of the three channel bytes over region, scaled to 0..1 by dividing by pixel
    /// count * 3 * 255. An all-white 2x2 region sums to 4 * 765 = 3060, and 3060 / 3060 = 1.
    /// Returns 0 if region fails CheckRegion.
    /// </summary>
    public double Brightness(Rectangle region)
    {
        double bVal = 0;

        if (CheckRegion(ref region, m_width, m_height))
        {
            unsafe
            {
                int x, y, offset;
                int offsetRow;
                BitmapData dataBMP;
                byte* rgb;
                offsetRow = m_stride * region.Y + m_bytePerPixel * region.X;
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;

                for (y = 0; y < region.Height; y++)
                {
                    offset = offsetRow;
                    for (x = 0; x < region.Width; x++)
                    {
                        // Only bytes 0 to 2 are summed; any fourth byte per pixel is stepped over
                        // by m_bytePerPixel.
                        bVal = bVal + (float)rgb[offset];
                        bVal = bVal + (float)rgb[offset + 1];
                        bVal = bVal + (float)rgb[offset + 2];
                        offset = offset + m_bytePerPixel;
                    }

                    offsetRow = offsetRow + m_stride;
                }

                bVal /= region.Width * region.Height * 3 * 255;
                m_bitmap.UnlockBits(dataBMP);
            }
        }

        return bVal;
    }

    /// <summary>
    /// Finds the largest absolute step between adjacent entries of Projection().vertical and where
    /// it occurs. It weights the step by how close that index, read against m_width, is to the
    /// center: 0 at index 0, 1 at m_width / 2, and falling linearly past the center. For width 200,
    /// a step at index 50 or 150 gets 0.5. The step is divided by m_height * 255, and a projection
    /// with no step returns 0.
    /// </summary>
    public double MaxGradient()
    {
        sProjection projection = Projection();
        int maxMin = 0;
        int maxMinX = 0;
        int j;
        int k;

        for (j = 0; j < projection.vertical.Length - 1; j++)
        {
            k = Math.Abs(projection.vertical[j] - projection.vertical[j + 1]);

            // Strict > keeps the first index when two steps tie.
            if (k > maxMin)
            {
                maxMin = k;
                maxMinX = j;
            }
        }

        double center = (double)m_width / 2;
        double centerRatio = 0;

        if (maxMinX < center)
        {
            centerRatio = (double)maxMinX / center;
        }
        else
        {
            centerRatio = 1 - ((double)maxMinX - center) / center;
        }

        return centerRatio * ((double)maxMin / (m_height * 255));
    }

    /// <summary>
    /// Counts the pixels whose color is not within 5 of any earlier pixel in region, where nearness
    /// is the Length() of the clsVector3D difference of the three bytes, and returns that count
    /// over the pixel count. A single-color 10x10 region gives 1 / 100 = 0.01. Returns 0 if region
    /// fails CheckRegion.
    /// </summary>
    public double NumberOfUniqueColors(Rectangle region)
    {
        double numMetric = 0;

        if (CheckRegion(ref region, m_width, m_height))
        {
            unsafe
            {
                int x, y, offset;
                int offsetRow;
                BitmapData dataBMP;
                byte* rgb;
                offsetRow = m_stride * region.Y + m_bytePerPixel * region.X;
                double eps = 5;
                bool isUnique = true;
                ArrayList colorsFound = new ArrayList();
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;
                clsVector3D d;

                for (y = 0; y < region.Height; y++)
                {
                    offset = offsetRow;
                    for (x = 0; x < region.Width; x++)
                    {
                        isUnique = true;
                        d = new clsVector3D(rgb[offset], rgb[offset + 1], rgb[offset + 2]);
                        foreach (clsVector3D cmp in colorsFound)
                        {
                            // The test is strict, so colors exactly 5 apart count as distinct, and
                            // the first close match ends the search.
                            if ((cmp - d).Length() < eps)
                            {
                                isUnique = false;
                                break;
                            }
                        }

                        if (isUnique) numMetric++;

                        // Every pixel is appended, repeated or not, so the list reaches one entry
                        // per pixel and each pixel is compared with all earlier ones; time grows
                        // with the square of the region's area.
                        colorsFound.Add(d);
                        offset = offset + m_bytePerPixel;
                    }

                    offsetRow = offsetRow + m_stride;
                }

                numMetric /= region.Width * region.Height;
                m_bitmap.UnlockBits(dataBMP);
            }
        }

        return numMetric;
    }

    /// <summary>
    /// Population variance of the first channel byte over region, computed in one pass as (sum2 -
    /// sum^2 / n) / n. For a 1x2 region holding 0 and 255: sum is 255, sum2 is 65025 and n is 2,
    /// giving 0.5 * (65025 - 32512.5) = 16256.25. Returns 0 if region fails CheckRegion.
    /// </summary>
    public double Variance(Rectangle region)
    {
        double variance = 0;

        if (CheckRegion(ref region, m_width, m_height))
        {
            unsafe
            {
                int x, y, offset;
                int offsetRow;
                BitmapData dataBMP;
                byte* rgb;
                int sum = 0;
                int sum2 = 0;
                int area = region.Width * region.Height;
                double increment = 1.0 / area;
                offsetRow = m_stride * region.Y + m_bytePerPixel * region.X;
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;

                for (y = 0; y < region.Height; y++)
                {
                    offset = offsetRow;
                    for (x = 0; x < region.Width; x++)
                    {
                        sum = sum + rgb[offset];
                        sum2 = sum2 + rgb[offset] * rgb[offset];
                        offset = offset + m_bytePerPixel;
                    }

                    offsetRow = offsetRow + m_stride;
                }

                // increment * sum is evaluated first as a double, so sum * sum is never formed in
                // int arithmetic.
                variance = increment * (sum2 - increment * sum * sum);
                m_bitmap.UnlockBits(dataBMP);
            }
        }

        return variance;
    }

    /// <summary>
    /// Tiles region and its eight same-sized neighbors in a 3x3 grid, sums all three channel bytes
    /// of each tile, and returns the tile with the smallest sum. Tile i sits (i % 3 - 1) widths
    /// across and (i / 3 - 1) heights down, so tile 4 is region itself; region (50, 50, 10, 10)
    /// gives tile 0 at (40, 40) and tile 8 at (60, 60). On ties the lower index wins. If region
    /// fails CheckRegion, no pixels are read and tile 0 is returned.
    /// </summary>
    public Rectangle FindBlackPosition(Rectangle region)
    {
        unsafe
        {
            int x, y, offset, offsetRow;
            int minIndex;
            Rectangle[] positions = new Rectangle[9];
            int[] posColorCount = new int[9];
            BitmapData dataBMP;
            byte* rgb;

            minIndex = 0;

            for (int i = 0; i < positions.Length; i++)
            {
                // The tiles are built before CheckRegion, which takes region by ref, so they use
                // the caller's values.
                positions[i] = new Rectangle(region.X + ((i % 3) - 1) * region.Width, region.Y + ((i / 3) - 1) * region.Height, region.Width, region.Height);
                posColorCount[i] = 0;
            }

            if (CheckRegion(ref region, m_width, m_height))
            {
                dataBMP = m_bitmap.LockBits(new Rectangle(new Point(), m_bitmap.Size), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;

                for (int i = 0; i < positions.Length; i++)
                {
                    offsetRow = m_stride * positions[i].Y + m_bytePerPixel * positions[i].X;

                    for (y = 0; y < positions[i].Height; y++)
                    {
                        offset = offsetRow;

                        for (x = 0; x < positions[i].Width; x++)
                        {
                            posColorCount[i] = posColorCount[i] + rgb[offset] + rgb[offset + 1] + rgb[offset + 2];
                            offset = offset + m_bytePerPixel;
                        }

                        offsetRow = offsetRow + m_stride;
                    }

                    // Comparing right after each tile's sum is complete keeps a running minimum,
                    // starting from tile 0.
                    if (posColorCount[i] < posColorCount[minIndex])
                    {
                        minIndex = i;
                    }
                }

                m_bitmap.UnlockBits(dataBMP);
            }

            return positions[minIndex];
        }
    }

    /// <summary>
    /// With useipp, clsIPP.Binarize does the work. Otherwise each pixel becomes black when its
    /// first byte is below threshold and white otherwise, writing bytes 0 to 2 in place. With
    /// threshold 128, a byte of 127 becomes 0 and 128 becomes 255; a threshold of 0 or less makes
    /// every pixel white, and one above 255 makes every pixel black. Only the first byte is tested,
    /// so on an image already passed through GrayFilter the three bytes agree.
    /// </summary>
    public void BinarizeFilter(int threshold, bool useipp)
    {
        if (useipp)
        {
            clsIPP.Binarize(m_bitmap, threshold);
        }
        else
        {
            unsafe
            {
                int x, y, offset;
                int offsetRow;
                BitmapData dataBMP;
                byte* rgb;
                offsetRow = 0;
                dataBMP = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                rgb = (byte*)(void*)dataBMP.Scan0;

                for (y = 0; y < m_height; y++)
                {
                    offset = offsetRow;
                    for (x = 0; x < m_width; x++)
                    {
                        if (rgb[offset] < threshold)
                        {
                            rgb[offset] = 0;
                            rgb[offset + 1] = 0;
                            rgb[offset + 2] = 0;
                        }
                        else
                        {
                            rgb[offset] = 255;
                            rgb[offset + 1] = 255;
                            rgb[offset + 2] = 255;
                        }

                        offset = offset + m_bytePerPixel;
                    }

                    offsetRow = offsetRow + m_stride;
                }

                m_bitmap.UnlockBits(dataBMP);
            }
        }
    }

    /// <summary>
    /// Replaces each pixel's three bytes with a weighted sum of them (byte 2 times 76, byte 1 times
    /// 150, byte 0 times 29) shifted right by 8, or hands the whole image to clsIPP.GrayFilter when
    /// useipp is set. The weights add to 255 while the shift divides by 256, so white 255 becomes
    /// 254, and a pixel with only byte 2 at 255 becomes 19380 &gt;&gt; 8 = 75.
    /// </summary>
    public void GrayFilter(bool useipp)
    {
        unsafe
        {
            Rectangle region = new Rectangle(0, 0, m_width, m_height);

            if (CheckRegion(ref region, m_width, m_height))
            {
                if (useipp)
                {
                    clsIPP.GrayFilter(m_bitmap, region);
                }
                else
                {
                    int regiony = 0;
                    int regionHeight = region.Height;
                    int regionx = 0;
                    int regionWidth = region.Width;
                    int x, y;
                    int offset = 0;
                    int offsetRow;
                    byte gray;
                    BitmapData dataBMP;
                    byte* rgb;
                    offsetRow = regiony * m_stride + regionx * m_bytePerPixel;
                    // Locking exactly region, which here is the full image, makes Scan0 its
                    // top-left pixel, matching offsetRow starting at 0.
                    dataBMP = m_bitmap.LockBits(region, ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                    rgb = (byte*)(void*)dataBMP.Scan0;

                    for (y = regiony; y < regionHeight; y++)
                    {
                        offset = offsetRow;

                        for (x = regionx; x < regionWidth; x++)
                        {
                            // The largest possible sum, 65025, shifts down to 254, so the cast to
                            // byte never wraps.
                            gray = (byte)((rgb[offset + 2] * (int)76 + rgb[offset + 1] * (int)150 + rgb[offset] * (int)29) >> 8);
                            rgb[offset] = gray;
                            rgb[offset + 1] = gray;
                            rgb[offset + 2] = gray;
                            offset += m_bytePerPixel;
                        }

                        offsetRow += m_stride;
                    }

                    m_bitmap.UnlockBits(dataBMP);
                }
            }
        }
    }
    
    /// <summary>
    /// Median-filters the image in place, per channel, with a square window of side 2 *
    /// filterradius + 1; the radius is first passed through clsMath.Clamp with bounds 1 and 6, and
    /// useipp hands the work to clsIPP.Median. The managed path visits every pixel at least
    /// filterradius from each edge in a snake order, right along one row and left along the next,
    /// so each step changes the window by one column or one row. Results go into resultData and are
    /// copied back only at the end, so every window sees the unfiltered source, and the
    /// filterradius-wide border keeps its pixels.
    /// </summary>
    public void MedianFilter(int filterradius, bool useipp)
    {
        unsafe
        {
            Rectangle region = new Rectangle(0, 0, m_width, m_height);

            if (CheckRegion(ref region, m_width, m_height))
            {
                filterradius = clsMath.Clamp(filterradius, 1, 6);

                if (useipp)
                {
                    clsIPP.Median(m_bitmap, filterradius, region);
                }
                else
                {
                    // resultData has the bitmap's own byte layout, so a pixel's offset is the same
                    // in both.
                    byte[] resultData = new byte[m_height * m_stride];
                    int filterCenterx = filterradius;
                    int filterCentery = filterradius;
                    int regionHeight = region.Height - filterradius;
                    int regionx = filterradius;
                    int regionWidth = region.Width - filterradius;

                    // For radius 2, filterMask is 5 and filterCount is 25, and a window spans 5 *
                    // m_bytePerPixel bytes across and 5 * m_stride down. filterWidth and
                    // filterHeight are how far the leaving column or row lies from the entering
                    // one.
                    int filterSize = 2 * filterradius;
                    int filterMask = filterSize + 1;
                    int filterCount = filterMask * filterMask;
                    int filterWidth = filterMask * m_bytePerPixel;
                    int filterHeight = filterMask * m_stride;

                    int offset = m_bytePerPixel;
                    int absx;
                    int absy;
                    int x;
                    int y;
                    int sPos = 0;
                    int[] values = new int[filterCount];
                    int[] buffer1 = new int[filterCount];
                    int[] buffer2 = new int[filterCount];
                    int[,] cache = new int[filterMask, filterMask];
                    SortingDelegate srtMethod;

                    // Radius 1 and 2 use clsMath.OptMed9 and OptMed25, named for the 9 and 25
                    // window values. Other radii call clsMath.Combsort once and then take the
                    // MedianUpdate path below.
                    switch (filterradius)
                    {
                        case 1:
                            srtMethod = new SortingDelegate(clsMath.OptMed9);
                            break;
                        case 2:
                            srtMethod = new SortingDelegate(clsMath.OptMed25);
                            break;
                        default:
                            srtMethod = new SortingDelegate(clsMath.Combsort);
                            break;
                    }

                    // cache[absx, absy] is the byte offset of window cell (absx, absy) from the
                    // window center. With radius 1, 3 bytes per pixel and stride 30, cache[0, 0] =
                    // -33, cache[1, 1] = 0 and cache[2, 2] = 33.
                    int x0 = -filterradius * (m_stride + m_bytePerPixel);

                    for (absy = 0; absy < filterMask; absy++)
                    {
                        x = x0;
                        absx = 0;

                        for (absx = 0; absx < filterMask; absx++)
                        {
                            cache[absx, absy] = x;
                            x = x + m_bytePerPixel;
                        }

                        x0 = x0 + m_stride;
                    }

                    BitmapData dataBMP;
                    dataBMP = m_bitmap.LockBits(region, ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                    int offsetRow;
                    int offsetRowStop;
                    // The first window center is pixel (filterradius, filterradius).
                    int filterOffset = filterCentery * m_stride + regionx * m_bytePerPixel;
                    int nX;
                    int nY;
                    int nOffset;
                    int bpos;
                    int xPos;
                    int maxbufferPos;
                    byte* rgb;

                    sPos = 0;
                    // xPos is the cache column of the window's leading edge: 2 * filterradius
                    // while moving right and 0 while moving left.
                    maxbufferPos = filterradius * 2;
                    xPos = maxbufferPos;
                    rgb = (byte*)(void*)dataBMP.Scan0;

                    // Fills the three channel buffers for the first window row by row, so slot
                    // absy * filterMask + absx holds cell (absx, absy).
                    for (absy = 0; absy < filterMask; absy++)
                    {
                        for (absx = 0; absx < filterMask; absx++)
                        {
                            buffer1[sPos] = rgb[filterOffset + cache[absx, absy]];
                            buffer2[sPos] = rgb[filterOffset + cache[absx, absy] + 1];
                            values[sPos] = rgb[filterOffset + cache[absx, absy] + 2];
                            sPos++;
                        }
                    }

                    // For radius 1 and 2 the buffers act as a ring of columns and rows. Each step
                    // overwrites only the slots of the column or row that left the window, since
                    // the median does not depend on slot order.
                    if (filterradius < 3)
                    {
                        // xBufferPos is the buffer column holding the window's trailing column,
                        // and yBufferPos is the buffer row holding its top row.
                        int xBufferPos = 0;
                        int yBufferPos = 0;
                        bool isRight = true;

                        for (y = filterCentery; y < regionHeight; y++)
                        {
                            for (x = regionx; x < regionWidth; x++)
                            {
                                // Medians are taken before stepping, so the last pixel of each row
                                // is also written.
                                resultData[filterOffset] = (byte)srtMethod(buffer1);
                                resultData[filterOffset + 1] = (byte)srtMethod(buffer2);
                                resultData[filterOffset + 2] = (byte)srtMethod(values);

                                if (x < regionWidth - 1)
                                {
                                    // nY captures the trailing column's slot before xBufferPos
                                    // moves; that slot receives the new leading column.
                                    nY = xBufferPos;

                                    if (isRight)
                                    {
                                        filterOffset = filterOffset + m_bytePerPixel;
                                        xBufferPos = xBufferPos + 1;

                                        if (xBufferPos >= filterMask)
                                        {
                                            xBufferPos = 0;
                                        }
                                    }
                                    else
                                    {
                                        filterOffset = filterOffset - m_bytePerPixel;
                                        xBufferPos = xBufferPos - 1;

                                        if (xBufferPos < 0)
                                        {
                                            xBufferPos = maxbufferPos;
                                        }
                                    }

                                    sPos = 0;

                                    // Buffer row absy holds window row absy - yBufferPos (the row ring's rotation).
                                    for (absy = 0; absy < filterMask; absy++)
                                    {
                                        nOffset = filterOffset + cache[xPos, (absy - yBufferPos + filterMask) % filterMask];
                                        buffer1[nY] = rgb[nOffset];
                                        buffer2[nY] = rgb[nOffset + 1];
                                        values[nY] = rgb[nOffset + 2];
                                        nY = nY + filterMask;
                                    }
                                }
                            }

                            // Steps down one row. The direction flips, and xBufferPos moves one
                            // slot back so it names the new trailing column at the opposite edge.
                            filterOffset = filterOffset + m_stride;

                            if (isRight)
                            {
                                isRight = false;
                                xBufferPos = xBufferPos - 1;

                                if (xBufferPos < 0)
                                {
                                    xBufferPos = filterMask - 1;
                                }
                            }
                            else
                            {
                                isRight = true;
                                xBufferPos = xBufferPos + 1;

                                if (xBufferPos >= filterMask)
                                {
                                    xBufferPos = 0;
                                }
                            }

                            // The leading edge switches sides along with the direction.
                            xPos = maxbufferPos - xPos;

                            // A new bottom row goes into the buffer row of the old top row, and
                            // yBufferPos then advances to the new top row. This is skipped after
                            // the last row so nothing below the scanned area is read.
                            if (y < regionHeight - 1)
                            {
                                // Buffer column absx holds window column absx minus the column
                                // ring's rotation (xBufferPos, or xBufferPos + 1 while moving left).
                                nY = yBufferPos * filterMask;

                                for (absx = 0; absx < filterMask; absx++)
                                {
                                    nOffset = filterOffset + cache[(absx - (isRight ? xBufferPos : xBufferPos + 1) + filterMask) % filterMask, maxbufferPos];
                                    buffer1[nY] = rgb[nOffset];
                                    buffer2[nY] = rgb[nOffset + 1];
                                    values[nY] = rgb[nOffset + 2];
                                    nY = nY + 1;
                                }

                                yBufferPos = yBufferPos + 1;

                                if (yBufferPos >= filterMask)
                                {
                                    yBufferPos = 0;
                                }
                            }
                        }
                    }
                    else
                    {
                        // For radius 3 to 6 the three channels start from clsMath.Combsort over
                        // the first window and are then updated by MedianUpdate. It is given each
                        // byte leaving the window and the byte entering it, and its return after
                        // the last pair is the channel's output.
                        int r;
                        int g;
                        int b;
                        r = (int)srtMethod(buffer1);
                        g = (int)srtMethod(buffer2);
                        b = (int)srtMethod(values);

                        for (y = filterCentery; y < regionHeight; y++)
                        {
                            for (x = regionx; x < regionWidth; x++)
                            {
                                resultData[filterOffset] = (byte)r;
                                resultData[filterOffset + 1] = (byte)g;
                                resultData[filterOffset + 2] = (byte)b;

                                if (x < regionWidth - 1)
                                {
                                    filterOffset = filterOffset + offset;

                                    for (absx = 0; absx < filterMask; absx++)
                                    {
                                        nY = filterOffset + cache[xPos, absx];
                                        // nX lies one window width behind the entering byte nY, on
                                        // the column that has just left; the sign of filterWidth
                                        // follows the direction.
                                        nX = nY - filterWidth;
                                        r = MedianUpdate(buffer1, rgb[nX], rgb[nY]);
                                        g = MedianUpdate(buffer2, rgb[nX + 1], rgb[nY + 1]);
                                        b = MedianUpdate(values, rgb[nX + 2], rgb[nY + 2]);
                                    }
                                }
                            }

                            filterOffset = filterOffset + m_stride;
                            xPos = maxbufferPos - xPos;
                            // Negating filterWidth and offset reverses the horizontal direction
                            // for the next row.
                            filterWidth = -filterWidth;
                            offset = -offset;

                            if (y < regionHeight - 1)
                            {
                                for (absx = 0; absx < filterMask; absx++)
                                {
                                    nY = filterOffset + cache[absx, maxbufferPos];
                                    // The leaving byte lies one window height above the entering
                                    // bottom-row byte.
                                    nX = nY - filterHeight;
                                    r = MedianUpdate(buffer1, rgb[nX], rgb[nY]);
                                    g = MedianUpdate(buffer2, rgb[nX + 1], rgb[nY + 1]);
                                    b = MedianUpdate(values, rgb[nX + 2], rgb[nY + 2]);
                                }
                            }
                        }
                    }

                    // Copies back only rows filterradius to regionHeight - 1 and columns
                    // filterradius to regionWidth - 1, the pixels that received a median. For a
                    // 100x80 image with radius 2 that is x 2..97 and y 2..77.
                    offsetRow = filterCenterx * m_stride + regionx * m_bytePerPixel;
                    offsetRowStop = offsetRow + (regionWidth - regionx) * m_bytePerPixel;

                    for (y = filterCenterx; y < regionHeight; y++)
                    {
                        bpos = offsetRow;

                        for (bpos = offsetRow; bpos < offsetRowStop; bpos++)
                        {
                            rgb[bpos] = resultData[bpos];
                        }

                        offsetRow += m_stride;
                        offsetRowStop += m_stride;
                    }

                    m_bitmap.UnlockBits(dataBMP);
                }
            }
        }
    }
    
    /// <summary>
    /// Rotates the image vertically by position rows: rows 0 to position - 1 move to the bottom and
    /// the rest move up. With height 10 and position 3, old rows 0-2 become rows 7-9 and old rows
    /// 3-9 become rows 0-6; position 0 leaves the image unchanged. When useipp is set,
    /// clsIPP.SwapRegion does the work instead. The managed path builds the result in tmpData
    /// first, because moving rows in place would overwrite rows not yet copied.
    /// </summary>
    public void SwapImageRegion(int position, bool useipp)
    {
        if (useipp)
        {
            clsIPP.SwapRegion(m_bitmap, position);
        }
        else
        {
            unsafe
            {
                int idx = 0;
                int tmp = position * m_stride;
                int x, y, xOffset, tmpRow;
                byte[] tmpData = new byte[m_height * m_stride];
                BitmapData dataBMP;
                byte* data;
                dataBMP = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                data = (byte*)(void*)dataBMP.Scan0;

                //copy first part of image after second part!
                idx = 0;
                // Destination of the first source row, position rows up from the bottom.
                tmp = (m_height - position) * m_stride;

                for (y = 0; y < position; y++)
                {
                    xOffset = idx;
                    tmpRow = tmp;

                    for (x = 0; x < m_width; x++)
                    {
                        tmpData[tmpRow] = data[xOffset];
                        tmpData[tmpRow + 1] = data[xOffset + 1];
                        tmpData[tmpRow + 2] = data[xOffset + 2];
                        xOffset = xOffset + m_bytePerPixel;
                        tmpRow = tmpRow + m_bytePerPixel;
                    }

                    idx = idx + m_stride;
                    tmp = tmp + m_stride;
                }

                //copy second part of image after first part!
                idx = position * m_stride;
                tmp = 0;

                for (y = position; y < m_height; y++)
                {
                    xOffset = idx;
                    tmpRow = tmp;

                    for (x = 0; x < m_width; x++)
                    {
                        tmpData[tmpRow] = data[xOffset];
                        tmpData[tmpRow + 1] = data[xOffset + 1];
                        tmpData[tmpRow + 2] = data[xOffset + 2];
                        xOffset = xOffset + m_bytePerPixel;
                        tmpRow = tmpRow + m_bytePerPixel;
                    }

                    idx = idx + m_stride;
                    tmp = tmp + m_stride;
                }

                idx = 0;

                //write back modified image!
                for (y = 0; y < m_height; y++)
                {
                    xOffset = idx;

                    for (x = 0; x < m_width; x++)
                    {
                        // Only bytes 0 to 2 of each pixel are copied, in this pass as in the two
                        // before it.
                        data[xOffset] = tmpData[xOffset];
                        data[xOffset + 1] = tmpData[xOffset + 1];
                        data[xOffset + 2] = tmpData[xOffset + 2];
                        xOffset = xOffset + m_bytePerPixel;
                    }

                    idx = idx + m_stride;
                }

                m_bitmap.UnlockBits(dataBMP);
            }
        }
    }

    /// <summary>
    /// Forwards to the overload that takes a rectangle, passing the full image bounds.
    /// </summary>
    public void MedianFilter(int filterradius)
    {
        MedianFilter(filterradius, new Rectangle(0, 0, m_width, m_height));
    }
}
