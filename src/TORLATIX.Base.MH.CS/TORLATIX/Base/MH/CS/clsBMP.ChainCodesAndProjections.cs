/*
 * Measures and rewrites the wrapped bitmap's intensity data through raw pointers. It builds
 * per-column profiles over a seven-column window, boundary chain codes with area and perimeter,
 * row and column projections, and a min/max-based contrast compression. Every method locks the
 * whole bitmap in its own pixel format, steps rows by m_stride and pixels by m_bytePerPixel, and
 * reads only the first byte of each pixel, apart from Normalize, which reads and rewrites the
 * first three. Each method releases its lock before returning. Normalize relies on this:
 * GetMaxMinIntensity locks and unlocks the bitmap itself, so Normalize calls it before taking its
 * own lock.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
namespace TORLATIX.Base.MH.CS;

public partial class clsBMP: IDisposable
{
    #region [Enums]
    public enum enmLoadScaleFactor:int
    {
        ORIGINALSIZE = 1,
        ONEHALF = 2,
        ONEQUARTER = 4,
        ONEEIGHTH = 8,
    }

    public enum enmMorphOperation : int
    {
        ERODE = 0,
        DILATE = 1,
        OPEN = 2,
        CLOSE = 3,
    }
    #endregion

    #region [Properties]
    /// <summary>
    /// Static, so one setting is shared by every clsBMP instance in the process.
    /// </summary>
    public static bool USEIPP = true;
    #endregion

    #region [Methods]
    /// <summary>
    /// Builds five values for each column from a window of seven columns centred on it (k-3 to
    /// k+3). Measure 0 is the window's total intensity and 1 its intensity-weighted mean row.
    /// Measure 2 is the standard deviation of the per-row window sums, 3 the value clsMath.Combsort
    /// returns for those row sums, and 4 their integer mean.
    /// </summary>
    public unsafe int[,] CalcColumnSumOLD()
    {
        // Indexed [column, measure]. It stays zero-filled when the width test below fails, so
        // images six columns wide or less give all zeros.
        int[,] sum = new int[m_width, 5];

        int[] s = new int[m_width];
        int[] c = new int[m_width];
        int[] stdev = new int[m_width];
        // Per-row sums for the current window. The variance loop resets them to zero, so they
        // start clean for the next column.
        int[] temp = new int[m_height];
        int[] max = new int[m_width];
        int[] avg = new int[m_width];

        int k, i, j, y, localS;
        double var = 0.0;
        int sum2 = 0;

        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite , m_bitmap.PixelFormat);

        // The window reaches three columns to each side, so only columns 3 to width-4 are computed
        // directly.
        if (m_width > 3 + 3)
        {
            // Byte offset of column 3 in row 0. It advances one pixel per output column and is
            // copied into localS, which then steps down the rows by stride.
            int indexW = 3 * m_bytePerPixel;
            byte* scan0 = (byte*) bd.Scan0;            

            for (k = 3; k < m_width - 3; k++)
            {
                localS = indexW;
                
                for (i = 0; i < m_height; i++)
                {
                    for (j = -3; j <= 3; j++)
                    {
                        // j*m_bytePerPixel reaches the neighbouring pixels in the same row, so
                        // each row adds seven first-channel bytes.
                        s[k] += scan0[localS + j * m_bytePerPixel];
                        temp[i] += scan0[localS + j * m_bytePerPixel];
                        
                        // Weighting by the row index i gives the numerator of the intensity
                        // centroid. For example, a window whose only nonzero byte is 10 in row 4
                        // ends with c = 40 and s = 10, so the centroid is row 4.
                        c[k] += i * scan0[localS + j *m_bytePerPixel];
                    }
                    localS += m_stride;
                }
                
                // Passes a copy, so the row sums in temp stay as they are for the mean and
                // variance loop below.
                max[k] = clsMath.Combsort((int[])temp.Clone());
                // A column whose window is all zero keeps c = 0 instead of dividing by zero.
                if (s[k] > 0)
                {
                    c[k] = c[k] / s[k];                    
                }
                
                // Integer mean of the row sums, used as the centre for the variance. It equals
                // avg[k] below, because sum2 also adds up to s[k].
                y = s[k] / m_height;
                var = 0;
                sum2 = 0;
                for (j = 0; j < m_height; j++)
                {
                    sum2 += temp[j];
                    var += (temp[j] - y) * (temp[j] - y);
                    temp[j] = 0;
                }
                avg[k] = sum2 / m_height;
                // Sample standard deviation with divisor height-1, truncated to int.
                stdev[k] = (int)Math.Sqrt(var / (m_height-1));

                indexW += m_bytePerPixel;
            }
            
            // Columns 0-2 copy column 3 and the last three copy column width-4, so the borders the
            // window cannot reach repeat the nearest computed value.
            for(k = 0; k < 3; k++)
            {
                //repeat edge pixel value at the first and last column
                s[s.Length - (k +1)] = s[s.Length -4];
                s[k] = s[3];
                c[c.Length - (k + 1)] = c[c.Length - 4];
                c[k] = c[3];
                stdev[stdev.Length - (k + 1)] = stdev[stdev.Length - 4];
                stdev[k] = stdev[3];
                avg[avg.Length - (k + 1)] = avg[avg.Length - 4];
                avg[k] = avg[3];
                max[max.Length - (k + 1)] = max[max.Length - 4];
                max[k] = max[3];
            }

            // Transposes the five per-column arrays into the [column, measure] result.
            for(k = 0; k < m_width; k++)
            {
                sum[k,0] = s[k];
                sum[k,1] = c[k];
                sum[k,2] = stdev[k];
                sum[k,3] = max[k];
                sum[k,4] = avg[k];
            }
        }

        m_bitmap.UnlockBits(bd);
        return sum;
    }

    /// <summary>
    /// For each column, [column, 0] is the total first-channel intensity of the seven-column window
    /// centred on it, and [column, 1] is clsMath.Median of the per-row window sums. The total is
    /// set to zero when the window's intensity-weighted mean row falls outside a band of height/6
    /// rows on either side of the middle row. Widths of six or less give an all-zero result.
    /// </summary>
    public unsafe int[,] CalcColumnSum()
    {
        int[,] sum = new int[m_width, 2];

        int center = m_height/2;
        // Uses integer division. For a height of 120, center is 60 and the band is 2*120/12 = 20
        // rows, so centroids from row 40 to row 80 keep their sum. botLimit holds the smaller row
        // index.
        int botLimit = center - (2 * m_height / 12);
        int topLimit = center + (2 * m_height / 12);
        int[] temp = new int[m_height];
        int localCenter = 0;
                                
        int k, i, j, localS,value;

        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        if (m_width > 3 + 3)
        {
            int indexW = 3 * m_bytePerPixel;
            byte* scan0 = (byte*)bd.Scan0;

            for (k = 3; k < m_width - 3; k++)
            {
                localS = indexW;

                for (i = 0; i < m_height; i++)
                {
                    for (j = -3; j <= 3; j++)
                    {
                        value = scan0[localS + j * m_bytePerPixel];
                        temp[i] += value;

                        // Accumulated straight into the result, so it can be zeroed afterwards if
                        // the centroid test fails.
                        sum[k, 0] += value;  
                        localCenter += i * value;
                    }
                    localS += m_stride;
                }

                // temp holds only this column's row sums, because it is cleared at the end of each
                // pass.
                sum[k,1] = clsMath.Median(temp);
                // Math.Max keeps an all-zero window from dividing by zero.
                localCenter = localCenter / Math.Max(1, sum[k,0]);
               
                if (localCenter > topLimit || localCenter < botLimit)
                {
                    sum[k, 0] = 0;
                }

                // temp and localCenter are declared outside the column loop, so without this reset
                // they would carry totals into the next column.
                for (i = 0; i < m_height; i++)
                {
                    temp[i] = 0;
                }
                localCenter = 0;
                indexW += m_bytePerPixel;
            }

            // Columns 0-2 take column 3's values and the last three take column width-4's, for
            // both measures.
            for (k = 0; k < 3; k++)
            {
                //repeat edge pixel value at the first and last column
                sum[m_width - (k + 1), 0] = sum[m_width - 4, 0];
                sum[k, 0] = sum[3, 0];
                sum[m_width - (k + 1), 1] = sum[m_width - 4, 1];
                sum[k, 1] = sum[3, 1];
            }
        }

        m_bitmap.UnlockBits(bd);
        return sum;
    }

    /// <summary>
    /// Traces the boundary of the first foreground pixel found in raster order within region. The
    /// walk follows pixel edges from grid corner to grid corner and records each unit step as 'n',
    /// 'e', 's' or 'w' in chain.code. Coordinates are relative to region, and pixels outside region
    /// count as background. Along the way it sums the enclosed area and an approximate perimeter.
    /// If the region has no foreground, the chain is returned as constructed.
    /// </summary>
    public unsafe sChaincode GetChaincode(Rectangle region, byte background, byte foreground)
    {
        sChaincode chain = new sChaincode();

        // region is passed by reference, so the walk uses the bounds left after CheckRegion. If
        // CheckRegion returns false, nothing is locked and the new chain is returned unchanged.
        if (CheckRegion(ref region, m_width, m_height))
        {
            BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            // A step that turns after a straight step adds only this amount (about 0.414), and the
            // rounded flag makes the following step add a full 1. A single foreground pixel,
            // traced s, e, n, w, therefore totals 1 + 0.414 + 1 + 0.414, about 2.83.
            double cornerLength = Math.Sqrt(2.0) - 1.0;
            bool rounded = false;
            char prev = 's', next = 's';
            int x, y;
            int rowLen = region.Width;
            int colLen = region.Height;
            int offset = 0;
            byte* ptr;
            bool found = false;

            // offset always points at the pixel whose top-left corner is the current vertex (x,
            // y). So offset - m_stride is the pixel above-right of the vertex, offset -
            // m_bytePerPixel the one below-left, and offset - m_stride - m_bytePerPixel the one
            // above-left.
            int rowOffset = region.Y * m_stride + region.X * m_bytePerPixel;
            ptr = (byte*)bd.Scan0.ToPointer();
            
            // Searches top-most first, then left-most, so the found pixel's upper and left
            // neighbours inside the region are background and its top-left corner lies on the
            // boundary.
            for (y = 0; y < colLen; y++)
            {
                offset = rowOffset;
                for (x = 0; x < rowLen; x++)
                {
                    // When the loop breaks, offset still points at the found pixel, and the walk
                    // starts from that offset.
                    if (ptr[offset] == foreground)
                    {
                        chain.start.X = x;
                        chain.start.Y = y;
                        found = true;
                        break;
                    }
                    offset += m_bytePerPixel;
                }
                if (found)
                {
                    break;
                }
                rowOffset += m_stride;
            }

            if (!found)
            {
                m_bitmap.UnlockBits(bd);
                return chain;
            }

            // The walk begins with an implied south step down the start pixel's left edge, already
            // counted in code ("s") and perimeter (1.0). South steps never change the area.
            chain.code = "s";
            chain.area = 0;
            chain.perimeter = 1.0;

            // After that first step the vertex is one row below the start, so offset moves down a
            // row with it.
            x = chain.start.X;
            y = chain.start.Y + 1;
            offset += m_stride;
            do
            {
                //find next direction
                switch (prev)
                {
                    // The foreground is kept on the walker's left: try a right turn first, then
                    // straight, else turn left. Moving east, the ahead-right pixel is below-right
                    // (offset) and the ahead-left pixel is above-right (offset - m_stride). At the
                    // region edge (x == rowLen) the walk turns north, because everything beyond
                    // counts as background.
                    case 'e':
                        if (x == rowLen)
                        {
                            next = 'n';
                        }
                        else if (y < colLen && ptr[offset] == foreground)
                        {
                            next = 's';
                        }
                        else if (ptr[offset - m_stride] == foreground)
                        {
                            next = 'e';
                        }
                        else
                        {
                            next = 'n';
                        }
                        break;
                    // Moving south, ahead-right is below-left (offset - m_bytePerPixel) and
                    // ahead-left is below-right (offset). The x > 0 test treats the column left of
                    // the region as background, and at the bottom edge the walk turns east.
                    case 's':
                        if (y == colLen)
                        {
                            next = 'e';
                        }
                        else if (x > 0 && ptr[offset - m_bytePerPixel] == foreground)
                        {
                            next = 'w';
                        }
                        else if (ptr[offset] == foreground)
                        {
                            next = 's';
                        }
                        else
                        {
                            next = 'e';
                        }
                        break;
                    // Moving west, ahead-right is above-left and ahead-left is below-left. The y >
                    // 0 test treats the row above the region as background, and at x == 0 the walk
                    // turns south.
                    case 'w':
                        if (x == 0)
                        {
                            next = 's';
                        }
                        else if (y > 0 && ptr[offset - m_stride - m_bytePerPixel] == foreground)
                        {
                            next = 'n';
                        }
                        else if (ptr[offset  - m_bytePerPixel] == foreground)
                        {
                            next = 'w';
                        }
                        else
                        {
                            next = 's';
                        }
                        break;
                    // Moving north, ahead-right is above-right and ahead-left is above-left. The x
                    // < rowLen test treats the column past the region as background, and at y == 0
                    // the walk turns west.
                    case 'n':
                        if (y == 0)
                        {
                            next = 'w';
                        }
                        else if (x < rowLen && ptr[offset - m_stride] == foreground)
                        {
                            next = 'e';
                        }
                        else if (ptr[offset - m_stride - m_bytePerPixel] == foreground)
                        {
                            next = 'n';
                        }
                        else
                        {
                            next = 'w';
                        }
                        break;
                }

                switch (next)
                {
                    // Each case updates the perimeter by the turn rule, appends its letter, and
                    // moves the vertex and its byte offset together so they stay in step.
                    case 'e':
                        if (prev == 'e' || rounded)
                        {
                            chain.perimeter += 1;
                            rounded = false;
                        }
                        else
                        {
                            chain.perimeter += cornerLength;
                            rounded = true;
                        }

                        prev = 'e';
                        chain.code = chain.code + "e";
                        x++;
                        // East steps add the current row y and west steps subtract it, which sums
                        // the enclosed area as in the shoelace formula. The pixel at (0, 0) adds 1
                        // on its east step at y = 1 and 0 on its west step at y = 0, giving area
                        // 1.
                        chain.area += y;

                        offset += m_bytePerPixel;
                        break;
                    case 's':
                        if (prev == 's' || rounded)
                        {
                            chain.perimeter += 1;
                            rounded = false;
                        }
                        else
                        {
                            chain.perimeter += cornerLength;
                            rounded = true;
                        }

                        prev = 's';
                        chain.code = chain.code + "s";
                        y++;

                        offset += m_stride;
                        break;
                    case 'w':
                        if (prev == 'w' || rounded)
                        {
                            chain.perimeter += 1;
                            rounded = false;
                        }
                        else
                        {
                            chain.perimeter += cornerLength;
                            rounded = true;
                        }

                        prev = 'w';
                        chain.code = chain.code + "w";
                        x--;
                        chain.area -= y;

                        offset -= m_bytePerPixel;
                        break;
                    case 'n':
                        if (prev == 'n' || rounded)
                        {
                            chain.perimeter += 1;
                            rounded = false;
                        }
                        else
                        {
                            chain.perimeter += cornerLength;
                            rounded = true;
                        }

                        prev = 'n';
                        chain.code = chain.code + "n";
                        y--;

                        offset -= m_stride;
                        break;                  
                }
            } while (x != chain.start.X || y != chain.start.Y);

            // Reached once the walk is back at its start vertex.
            m_bitmap.UnlockBits(bd);
        }
        return chain;
    }

    /// <summary>
    /// Traces the foreground components of the whole bitmap with the same turn rule and area and
    /// perimeter bookkeeping as the region overload. It collects each chain with positive area, as
    /// an sChaincode, into an ArrayList. A visited map stops pixels already reached from a traced
    /// boundary from starting new traces. Coordinates are image-absolute, and pixels beyond the
    /// image edges count as background. Each chain also gets a bounding rectangle.
    /// </summary>
    public unsafe ArrayList GetChaincode(byte background, byte foreground)
    {
        ArrayList chains = new ArrayList();
        int x, y, offset = 0;

        double cornerLength = Math.Sqrt(2.0) - 1.0;
        bool rounded = false;
        char prev = 's', next = 's';       
        sChaincode chain;
        int x_min,x_max,y_min,y_max;
        // Indexed [x, y] by pixel. A pixel is marked when it starts a trace, when a south step
        // runs down its left edge, or when the scan reaches it with a marked left neighbour.
        bool[,] visited = new bool[m_width, m_height];

        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        int rowOffset = 0;
        byte * ptr = (byte*)bd.Scan0.ToPointer();

        for (y = 0; y < m_height; y++)
        {
            offset = rowOffset;
            for (x = 0; x < m_width; x++)
            {
                // An unvisited foreground pixel whose left neighbour is visited is only marked and
                // skipped. This carries the mark along the rest of a run that was entered from a
                // traced boundary.
                if (visited[x, y] == false && ptr[offset] == foreground)
                {
                    if (x > 0 && visited[x - 1, y])
                    {
                        visited[x, y] = true;
                    }
                    else
                    {
                        // The same locals serve every trace, so all per-trace state is reset here.
                        chain = new sChaincode();
                        chain.start.X = x;
                        chain.start.Y = y;
                        visited[x, y] = true;
                        rounded = false;
                        prev = 's';
                        next = 's';
                        chain.code = "s";
                        chain.area = 0;
                        chain.perimeter = 1.0;

                        // x, y and offset are the scan loop's own variables. The trace moves them,
                        // and they are put back to the start pixel after the trace.
                        x = chain.start.X;
                        y = chain.start.Y + 1;
                        offset += m_stride;

                        // The extremes start at the opposite ends of int, so the first recorded
                        // vertex sets all four.
                        x_min = y_min = Int32.MaxValue;
                        x_max = y_max = Int32.MinValue;

                        do
                        {
                            //find next direction
                            switch (prev)
                            {
                                // Same turn order as the region overload (right, then straight,
                                // then left), with the image size m_width and m_height in place of
                                // the region size.
                                case 'e':
                                    if (x == m_width)
                                    {
                                        next = 'n';
                                    }
                                    else if (y < m_height && ptr[offset] == foreground)
                                    {
                                        next = 's';
                                    }
                                    else if (ptr[offset - m_stride] == foreground)
                                    {
                                        next = 'e';
                                    }
                                    else
                                    {
                                        next = 'n';
                                    }
                                    break;
                                case 's':
                                    if (y == m_height)
                                    {
                                        next = 'e';
                                    }
                                    else if (x > 0 && ptr[offset - m_bytePerPixel] == foreground)
                                    {                                        
                                        next = 'w';
                                    }
                                    else if (ptr[offset] == foreground)
                                    {
                                        next = 's';
                                    }
                                    else
                                    {
                                        next = 'e';
                                    }
                                    break;
                                case 'w':
                                    if (x == 0)
                                    {
                                        next = 's';
                                    }
                                    else if (y > 0 && ptr[offset - m_stride - m_bytePerPixel] == foreground)
                                    {
                                        next = 'n';
                                    }
                                    else if (ptr[offset  - m_bytePerPixel] == foreground)
                                    {                                        
                                        next = 'w';
                                    }
                                    else
                                    {
                                        next = 's';
                                    }
                                    break;
                                case 'n':
                                    if (y == 0)
                                    {
                                        next = 'w';
                                    }
                                    else if (x < m_width && ptr[offset - m_stride] == foreground)
                                    {
                                        next = 'e';
                                    }
                                    else if (ptr[offset - m_stride - m_bytePerPixel] == foreground)
                                    {                                        
                                        next = 'n';
                                    }
                                    else
                                    {
                                        next = 'w';
                                    }
                                    break;
                            }

                            switch (next)
                            {
                                case 'e':
                                    if (prev == 'e' || rounded)
                                    {
                                        chain.perimeter += 1;
                                        rounded = false;
                                    }
                                    else
                                    {
                                        chain.perimeter += cornerLength;
                                        rounded = true;
                                    }
                                    if (x < x_min)
                                        x_min = x;
                                    if (x > x_max)
                                        x_max = x;
                                    if (y < y_min)
                                        y_min = y;
                                    if (y > y_max)
                                        y_max = y;

                                    prev = 'e';
                                    chain.code = chain.code + "e";
                                    x++;
                                    chain.area += y;

                                    offset += m_bytePerPixel;
                                    break;
                                case 's':
                                    if (prev == 's' || rounded)
                                    {
                                        chain.perimeter += 1;
                                        rounded = false;
                                    }
                                    else
                                    {
                                        chain.perimeter += cornerLength;
                                        rounded = true;
                                    }
                                    if (x < x_min)
                                        x_min = x;
                                    if (x > x_max)
                                        x_max = x;
                                    if (y < y_min)
                                        y_min = y;
                                    if (y > y_max)
                                        y_max = y;
                                    // Marks the foreground pixel whose left edge this south step
                                    // walks, so the scan will not start another trace from it.
                                    visited[x, y] = true;
                                    prev = 's';
                                    chain.code = chain.code + "s";
                                    y++;

                                    offset += m_stride;
                                    break;
                                case 'w':
                                    if (prev == 'w' || rounded)
                                    {
                                        chain.perimeter += 1;
                                        rounded = false;
                                    }
                                    else
                                    {
                                        chain.perimeter += cornerLength;
                                        rounded = true;
                                    }
                                    if (x < x_min)
                                        x_min = x;
                                    if (x > x_max)
                                        x_max = x;
                                    if (y < y_min)
                                        y_min = y;
                                    if (y > y_max)
                                        y_max = y;

                                    prev = 'w';
                                    chain.code = chain.code + "w";
                                    x--;
                                    chain.area -= y;

                                    offset -= m_bytePerPixel;
                                    break;
                                case 'n':
                                    if (prev == 'n' || rounded)
                                    {
                                        chain.perimeter += 1;
                                        rounded = false;
                                    }
                                    else
                                    {
                                        chain.perimeter += cornerLength;
                                        rounded = true;
                                    }
                                    if (x < x_min)
                                        x_min = x;
                                    if (x > x_max)
                                        x_max = x;
                                    if (y < y_min)
                                        y_min = y;
                                    if (y > y_max)
                                        y_max = y;

                                    prev = 'n';
                                    chain.code = chain.code + "n";
                                    y--;

                                    offset -= m_stride;
                                    break;
                            }
                        } while (x != chain.start.X || y != chain.start.Y);

                        // Each step records the vertex it leaves, and width and height are
                        // differences of vertex coordinates. For example, the single pixel at (0,
                        // 0) records (0, 1), (1, 1) and (1, 0), giving Rectangle(0, 0, 1, 1).
                        chain.region = new Rectangle(x_min, y_min, x_max - x_min, y_max - y_min);

                        // Chains with zero or negative area are dropped.
                        if (chain.area > 0)
                            chains.Add(chain);
                       
                        // Puts the scan back at the start pixel. The offset += m_bytePerPixel
                        // below then moves on to the next pixel.
                        x = chain.start.X;
                        y = chain.start.Y;
                        offset = y * m_stride + x * m_bytePerPixel;
                    }
                }
                offset += m_bytePerPixel;
            }
            rowOffset += m_stride;
        }       
        
        m_bitmap.UnlockBits(bd);
        return chains;
    }

    /// <summary>
    /// Sums the first byte of every pixel per row into horizontal (length m_height) and per column
    /// into vertical (length m_width). For example, a row of 100 pixels whose first byte is 255
    /// gives 25500.
    /// </summary>
    public unsafe sProjection Projection()
    {        
        sProjection proj = new sProjection();
        proj.horizontal = new int[m_height];
        proj.vertical = new int[m_width];
                
        int x, y, offset;

        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        int rowOffset = 0;
        byte* ptr = (byte*)bd.Scan0.ToPointer();

        for (y = 0; y < m_height; y++)
        {
            offset = rowOffset;
            for (x = 0; x < m_width; x++)
            {
                proj.horizontal[y] += ptr[offset];
                proj.vertical[x] += ptr[offset];
                offset += m_bytePerPixel;
            }
            rowOffset += m_stride;
        }

        m_bitmap.UnlockBits(bd);

        return proj;
    }

    /// <summary>
    /// Shifts intensities down by the minimum from GetMaxMinIntensity and, if the spread exceeds
    /// 85, scales them to span 0-85. With min 40 and max 240, range1 = 200, range2 = 85 and scale
    /// is 0.425, so 40 maps to 0, 140 to 42 and 240 to 85. A spread of 85 or less keeps scale 1 and
    /// only shifts the values.
    /// </summary>
    public unsafe void Normalize()
    {
        //find intensity range of the image
        int[] minmax = GetMaxMinIntensity();

        int x, y, offset;
        // minmax[0] is the maximum and minmax[1] the minimum. A flat first channel gives range1 =
        // 0, where scale falls back to 1 and every first-channel value becomes 0.
        int range1 = minmax[0] - minmax[1];
        int range2 = range1 > 85 ? 85 : range1;
        double scale = range1 != 0 ? ((double)range2) / range1 : 1;                
        
        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
    
        int rowOffset = 0;
        byte* ptr = (byte*)bd.Scan0.ToPointer();
        int bytesPerPixel = m_bytePerPixel;

        for (y = 0; y < m_height; y++)
        {
            offset = rowOffset;
            for (x = 0; x < m_width; x++)
            {
                // All three bytes are shifted and scaled by the first channel's minimum and scale.
                // Each result goes through clsMath.ByteClamp before the cast back to byte.
                ptr[offset] = (byte)clsMath.ByteClamp((int)((ptr[offset] - minmax[1]) * scale));
                ptr[offset + 1] = (byte)clsMath.ByteClamp((int)((ptr[offset + 1] - minmax[1]) * scale));
                ptr[offset + 2] = (byte)clsMath.ByteClamp((int)((ptr[offset + 2] - minmax[1]) * scale));
                                                
                offset += bytesPerPixel;
            }
            rowOffset += m_stride;
        }

        m_bitmap.UnlockBits(bd);
    }

    /// <summary>
    /// Returns {max, min} of the first byte of each pixel over the whole image. Because the scan
    /// starts from 0 and 255, an image with no pixels returns max 0 and min 255.
    /// </summary>
    public unsafe int[] GetMaxMinIntensity()
    {
        int[] minmax = new int[2];
        int max = 0;
        int min = 255;
        
        int x, y, offset;
                
        BitmapData bd = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

        int rowOffset = 0;
        byte* ptr = (byte*)bd.Scan0.ToPointer();

        for (y = 0; y < m_height; y++)
        {
            offset = rowOffset;
            for (x = 0; x < m_width; x++)
            {
                max = ptr[offset] > max ? ptr[offset] : max;                
                min = ptr[offset] < min ? ptr[offset] : min;

                offset += m_bytePerPixel;
            }
            rowOffset += m_stride;
        }

        minmax[0] = max;
        minmax[1] = min;

        m_bitmap.UnlockBits(bd);

        return minmax;
    }    
    #endregion
}
