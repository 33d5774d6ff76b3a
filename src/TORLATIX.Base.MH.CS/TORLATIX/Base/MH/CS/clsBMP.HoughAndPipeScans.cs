/*
 * Analyses and edits the pixels of m_bitmap through unsafe pointers after LockBits, addressing
 * pixel (x, y) at y * m_stride + x * m_bytePerPixel; it tests only the first byte of a pixel and,
 * when writing, sets the first three. Thresholding and short-run removal prepare a black-and-white
 * image. Hough voting then finds lines, ellipses and circles, and further scans trace and
 * straighten a vertical joint, find columns holding vertically spread black pixels, a transition
 * row near the top and an average joint width. Each scanning method unlocks what it locked before
 * returning, and list results come back as Hashtables keyed 0, 1, 2 in insertion order.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using System.Windows.Forms;


namespace TORLATIX.Base.MH.CS
{
    /// <summary>
    /// Zusammenfassung für clsBMP.
    /// </summary>
    public partial class clsBMP: IDisposable
    {
        /// <summary>
        /// Returns a new clsBMP built from this one in which every pixel whose first byte is below
        /// threshold gets 0 in its first three bytes and every other pixel 255; invert swaps the
        /// two values. With threshold 128 a first byte of 100 becomes 0, or 255 with invert. Both
        /// bitmaps are locked with this image's size and pixel format and walked with one shared
        /// index, so the copy must match width, height, stride and format; any fourth byte of the
        /// result keeps whatever the copy holds.
        /// </summary>
        public clsBMP Binarize(int threshold,bool invert)
        {
            clsBMP result = new clsBMP(this);
            int iX,iY,index;
            byte blackvalue = 0;
            byte whitevalue = 255;

            if(invert){
                blackvalue = 255;
                whitevalue = 0;
            }

            // The result is locked with the source's pixel format rather than its own, so the same
            // byte arithmetic serves both images.
            BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0,0,m_width,m_height),ImageLockMode.ReadWrite,m_bitmap.PixelFormat);
            BitmapData bitmapdata2 = result.bitmap.LockBits(new Rectangle(0,0,m_width,m_height),ImageLockMode.ReadWrite,m_bitmap.PixelFormat);
            int rowStart = 0;
            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();
                byte* scan1 = (byte*)bitmapdata2.Scan0.ToPointer();

                for (iY = 0; iY < m_height; iY++)
                {
                    // Each row restarts at rowStart, which advances by m_stride, because a row can
                    // carry padding bytes beyond m_width * m_bytePerPixel.
                    index = rowStart;
                    for (iX = 0; iX < m_width; iX++)
                    {
                        // Only the first byte of the source pixel decides; the other channels are
                        // ignored.
                        if (scan0[index] < threshold)
                        {
                            scan1[index] = blackvalue;
                            scan1[index+1] = blackvalue;
                            scan1[index+2] = blackvalue;
                        }
                        else
                        {
                            scan1[index] = whitevalue;
                            scan1[index+1] = whitevalue;
                            scan1[index+2] = whitevalue;
                        }
                        index += m_bytePerPixel;
                    }
                    rowStart += m_stride;
                }
                
                m_bitmap.UnlockBits(bitmapdata);
                result.bitmap.UnlockBits(bitmapdata2);

            } // unsafe

            return result;
        }
        /// <summary>
        /// Removes all edges which are short than "pixel" pixel
        /// </summary>
        /// <param name="pixel">
        /// The minimum lenght of one edge</param>
        public void RemoveShortEdges(int pixel)
        {
            // Passes a rectangle covering m_width by m_height to the region overload.
            RemoveShortEdges(pixel, new Rectangle(0, 0, m_width, m_height));
        }
        /// <summary>
        /// Removes all edges which are short than "pixel" pixel
        /// </summary>
        /// <param name="pixel">
        /// The minimum lenght of one edge</param>
        /// <param name="region">The region which should be processed</param>
        public void RemoveShortEdges(int pixel, Rectangle region)
        {
            // Whitens every black pixel (first byte exactly 0) whose vertical run of black pixels,
            // looked at within a window of 2 * pixel + 1 rows centred on it, is not longer than
            // pixel. Work happens only when clsBMP.CheckRegion returns true; region is passed by
            // reference and may be changed there before use. Changes are made in place while rows
            // are walked top-down, so the upper half of each window already reflects pixels
            // whitened in earlier rows.
            if (clsBMP.CheckRegion(ref region, (int)width, (int)height))
            {
                int iX, iY;
                int index = 0;
                bool complete = true;

                // Rows start pixel rows below the region top and stop pixel rows above its bottom,
                // so window offsets from -pixel to +pixel rows stay inside the region's row span;
                // columns use the full region width because the window is purely vertical.
                int startRow = pixel;
                int endRow = region.Height - pixel;
                int startColumn = 0;
                int endColumn = region.Width;
                int countWhite;

                // Byte offsets of the window rows relative to the centre pixel: for pixel = 2 the
                // five entries are -2, -1, 0, 1 and 2 times m_stride.
                int[] white = new int[2 * pixel + 1];

                for (index = 0; index < white.Length; index++)
                {
                    white[index] = (index - pixel) * m_stride;
                }

                // The whole image is locked and scan0 is moved to the region's top-left pixel, so rows
                // are m_stride bytes apart and the offsets below count from the region origin.
                BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                int rowStart = startRow * m_stride + startColumn * m_bytePerPixel;
                unsafe
                {
                    byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer() + region.Y * m_stride + region.X * m_bytePerPixel;
                    for (iY = startRow; iY < endRow; iY++)
                    {

                        index = rowStart;
                        for (iX = startColumn; iX < endColumn; iX++)
                        {
                            // Non-black pixels are never changed or examined further.
                            if (scan0[index] == 0)
                            {

                                // countWhite counts consecutive black pixels down the window and
                                // restarts at 0 on any other value. Each side of the centre holds
                                // only pixel rows, so a run longer than pixel must pass through
                                // the centre: with pixel = 3, a run of four black rows in the
                                // seven-row window keeps the pixel, a run of three does not.
                                countWhite = 0;
                                for (int k = 0; k < white.Length; k++)
                                {
                                    if (scan0[index + white[k]] == 0)
                                    {
                                        countWhite++;
                                        if (countWhite > pixel)
                                        {
                                            complete = false;
                                        }
                                    }
                                    else
                                    {
                                        countWhite = 0;
                                    }
                                }

                                // complete is still true when no run exceeded pixel, and the pixel
                                // is then set to 255 in its first three bytes; complete is reset
                                // for the next pixel.
                                if (complete)
                                {
                                    scan0[index] = 255;
                                    scan0[index + 1] = 255;
                                    scan0[index + 2] = 255;
                                }

                                complete = true;
                            }
                            index += m_bytePerPixel;
                        }
                        rowStart += m_stride;
                    }
                }
                m_bitmap.UnlockBits(bitmapdata);
            }
        }

        /// <summary>
        /// Finds straight stretches of dark pixels (first byte below 50) and returns each as a
        /// Point[2] with its start and end. Votes are cast in an angle-by-rho accumulator over the
        /// clamped degree range, the strongest peaks are merged into at most 20 candidate lines,
        /// each candidate is extended to a line across the image, and that line is walked to cut
        /// out dark stretches longer than 20 pixels. The full-image lines gathered in result are an
        /// intermediate; the returned table is result2.
        /// </summary>
        public Hashtable LineHoughTransformation(int startangle, int endangle)
        {
            int x, y, i, j, rho, val, size, ang, index;
            double minValue;

            Hashtable result = new Hashtable();
            Hashtable result2 = new Hashtable();

            double degree = Math.PI / 180;
            // MaxRadius is the image diagonal; adding it to x * cos + y * sin shifts every rho
            // into 0 .. 2 * MaxRadius, which is why maxRho is twice the diagonal. For a 300 by 400
            // image the diagonal is 500 and rho indices run from 0 to 999.
            double MaxRadius = Math.Sqrt(m_width * m_width + m_height * m_height);

            int maxRho = (int)(2 * MaxRadius);
            int maxAngle = 180;
            // threshold is the first-byte value below which a pixel counts as dark, both for
            // voting and for the stretch walk later on.
            int threshold = 50; 
            // A two-pixel border on each side of the image casts no votes.
            int xStart = 2;
            int xEnd = m_width - 2;
            int yStart = 2;
            int yEnd = m_height - 2;

            // The angle range is clamped so that angleBegin is 0..179 and angleEnd is at least
            // angleBegin and at most 179, the last entry of the sin and cos tables.
            int angleBegin = clsMath.Clamp(startangle, 0, maxAngle - 1);
            int angleEnd = clsMath.Clamp(endangle, angleBegin, maxAngle - 1);
            // Accumulator cells are ushort; an increment past 65535 wraps to 0 in the default
            // unchecked context. The array spans all 180 angles even when only part of the range
            // receives votes.
            ushort[,] parmSpace = new ushort[maxAngle, maxRho];

            // cos45 later decides whether a candidate is treated as closer to horizontal or to
            // vertical when its end points are computed.
            double cos45 = Math.Sqrt(2) / 2;

            double[] sin = new double[maxAngle];
            double[] cos = new double[maxAngle];

            // houghthreshold is the capacity of the candidate list, not a vote threshold.
            int houghthreshold = 20;

            // Sine and cosine tables for whole degrees 0 .. 179, indexed directly by the angle in
            // degrees.
            for(i = 0; i < maxAngle; i++)
            {
                sin[i] = Math.Sin(i * degree);
                cos[i] = Math.Cos(i * degree);
            }

            unsafe
            {
                // Lock sourcebitmap
                BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                // Get Adress of first pixel starting
                int rowStart = yStart * m_stride + xStart * m_bytePerPixel;
                // Get pointer to first pixel
                byte* scan0 = (byte*)bitmapdata.Scan0;

                for (y = yStart; y < yEnd; y++)
                {
                    i = rowStart;
                    for (x = xStart; x < xEnd; x++)
                    {
                        if (scan0[i] < threshold)
                        {
                            // Every dark interior pixel votes once per angle in the range, at the
                            // shifted rho of the line through it with that normal angle; for x =
                            // 10, y = 20 at angle 0 that is MaxRadius + 10, truncated. Votes
                            // outside 0 .. maxRho - 1 are dropped.
                            for (j = angleBegin; j <= angleEnd; j++)
                            {
                                rho = (int)(MaxRadius + x * cos[j] + y * sin[j]);
                                if (rho >= 0 && rho < maxRho)
                                {
                                    parmSpace[j, rho]++;
                                }
                            }
                        }
                        i += m_bytePerPixel;
                    }
                    rowStart += m_stride;
                }

                // Search for maximum in parameter space to get an approximation of the threshold for hough
                val = int.MinValue;
                foreach (ushort ushortelement in parmSpace)
                {
                    if (ushortelement > val)
                    {
                        val = ushortelement;
                    }
                }

                // Second run to search for maximums in parameterspace and create list of lines
                HoughLines houghList = new HoughLines(houghthreshold);
                int savedLine = -1;
                // A cell must exceed half the highest count but at least 30: a peak of 140 sets
                // the bar at 70, a peak of 40 sets it at 30.
                int houghValue = Math.Max(30, val / 2);
                // rho skips the first and last index, and ang starts at angleBegin + 1 and stays
                // below angleEnd - 1, so the lowest angle and the top two angles of the range
                // never yield candidates.
                for (rho = 1; rho < maxRho - 1; rho++)
                {
                    for (ang = angleBegin + 1; ang < angleEnd - 1; ang++)
                    {
                        // Search in parameterspace only points which are greater than threshold
                        if (parmSpace[ang, rho] > houghValue)
                        {
                            // Look, if we have already one (similar) line in list
                            for (i = 0; i < houghthreshold; i++)
                            {
                                // All 20 slots are compared, and a peak lying within 5 degrees and
                                // 5 rho steps of a slot is merged into the last such slot found.
                                if (Math.Abs(ang - houghList.Line[i].alpha) < 5 &&
                                    Math.Abs(rho - houghList.Line[i].radius) < 5)
                                {
                                    savedLine = i;
                                }
                            }
                            if (savedLine == -1)
                            {
                                // Nichts gefunden, also Hough-Wert voer kleinsten einsetzen, falls groesser als bisheriger Kleinster Wert oder
                                // Liste noch nicht vollstaendig
                                if (houghList.NrOf < houghthreshold)
                                {
                                    houghList.Line[houghList.NrOf].alpha = ang;
                                    houghList.Line[houghList.NrOf].radius = rho;
                                    houghList.Line[houghList.NrOf].value = parmSpace[ang, rho];
                                    houghList.Line[houghList.NrOf].count = 1;
                                    houghList.NrOf++;
                                }
                                else
                                {
                                    // Once the list is full, a new peak replaces the slot at index
                                    // Min only if its vote count is higher, so the list keeps the
                                    // strongest distinct peaks met so far.
                                    if (parmSpace[ang, rho] > houghList.Line[houghList.Min].value)
                                    {
                                        houghList.Line[houghList.Min].alpha = ang;
                                        houghList.Line[houghList.Min].radius = rho;
                                        houghList.Line[houghList.Min].value = parmSpace[ang, rho];
                                        houghList.Line[houghList.Min].count = 1;
                                    }
                                }
                                // Look, if we have filled the list of lines and search for current maximum, if necessary
                                if (houghList.NrOf == houghthreshold)
                                {
                                    // After an insert leaves the list full, Min is recomputed as
                                    // the slot with the smallest value, which is the slot the next
                                    // replacement overwrites.
                                    minValue = houghList.Line[0].value;
                                    houghList.Min = 0;
                                    for (size = 1; size < houghthreshold; size++)
                                    {
                                        if (houghList.Line[size].value < minValue)
                                        {
                                            minValue = houghList.Line[size].value;
                                            houghList.Min = size;
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // A merged peak moves the slot to the running average of all peaks
                                // merged into it, weighted by count: a slot at angle 90 with count
                                // 3 meeting angle 94 becomes (3 * 90 + 94) / 4 = 91. Radius and
                                // value are averaged the same way.
                                houghList.Line[savedLine].alpha = (houghList.Line[savedLine].count * houghList.Line[savedLine].alpha + ang) / (houghList.Line[savedLine].count + 1);
                                houghList.Line[savedLine].radius = (houghList.Line[savedLine].count * houghList.Line[savedLine].radius + rho) / (houghList.Line[savedLine].count + 1);
                                houghList.Line[savedLine].value = (houghList.Line[savedLine].count * houghList.Line[savedLine].value + parmSpace[ang, rho]) / (houghList.Line[savedLine].count + 1);
                                houghList.Line[savedLine].count++;
                            }
                            // savedLine is reset so the next cell starts without a match.
                            savedLine = -1;
                        }
                    }
                }
                // Create linepoints

                double thx, thy, rho2;
                // Only slots that received at least one peak, with count above 0, produce a line.
                foreach (HoughLines.HLine hline in houghList.Line)
                {
                    if (hline.count > 0)
                    {
                        Point[] ppoint = new Point[2];

                        // The candidate stands for x * cos(alpha) + y * sin(alpha) = rho2, with
                        // rho2 the radius minus the MaxRadius shift; thx holds the sine and thy
                        // the cosine, and alpha is truncated to index the tables.
                        rho2 = hline.radius - MaxRadius;
                        thx = sin[(int)hline.alpha];
                        thy = cos[(int)hline.alpha];
                        // When the sine exceeds cos 45 degrees in size the line is closer to
                        // horizontal, so y is solved at x = 0 and x = m_width; otherwise x is
                        // solved at y = 0 and y = m_height. For alpha = 90 and rho2 = 100 the sine
                        // is 1 and the cosine about 0, giving (0, 100) and (m_width, 100). End
                        // points may lie outside the image.
                        if (Math.Abs(thx) > cos45)
                        {
                            ppoint[0].X = 0;
                            ppoint[1].X = m_width;
                            ppoint[0].Y = (int)(rho2 / thx);
                            ppoint[1].Y = (int)((rho2 - m_width * thy) / thx);
                        }
                        else
                        {
                            ppoint[0].X = (int)(rho2 / thy);
                            ppoint[1].X = (int)((rho2 - m_height * thx) / thy);
                            ppoint[0].Y = 0;
                            ppoint[1].Y = m_height;
                        }
                        // The full-image line goes into result under the next free integer key.
                        result.Add(result.Count, ppoint);
                    }
                }

                // Each full-image line is walked one pixel step at a time along its longer axis to
                // split it into dark stretches.
                foreach (Point[] ppoint in result.Values)
                {
                    Point startPoint = new Point();
                    Point endPoint = new Point();
                    Point startPoint2 = new Point();
                    Point endPoint2 = new Point();

                    double dx = Math.Abs(ppoint[0].X - ppoint[1].X);
                    double dy = Math.Abs(ppoint[0].Y - ppoint[1].Y);
                    bool complete = true;
                    int countBreak = 0;
                    // A stretch ends after five consecutive positions without a dark probe and is
                    // kept only if it is longer than 20 pixels.
                    int countBreakTolerance = 5;
                    int minimalLineLength = 20;
                    int offset = 0;

                    // lineMaximum is the byte size of the locked buffer; probes outside 1 ..
                    // lineMaximum - 1 are skipped instead of read.
                    int lineMaximum = m_height * m_stride;

                    // Lines spanning more columns than rows are walked by x. The end points are
                    // ordered so x increases, and the slope divides the integer y difference by
                    // the double dx, so it keeps its fraction.
                    if (dx > dy)
                    {
                        if (ppoint[0].X < ppoint[1].X)
                        {
                            startPoint = ppoint[0];
                            endPoint = ppoint[1];
                        }
                        else
                        {
                            startPoint = ppoint[1];
                            endPoint = ppoint[0];
                        }

                        double slope = (endPoint.Y - startPoint.Y) / dx;

                        for (index = startPoint.X; index < endPoint.X; index++)
                        {
                            y = (int)(startPoint.Y + index * slope);
                            i = y * m_stride + index * m_bytePerPixel;
                            int numblack = 0;
                            // erkennt natuerlich nicht punktierte Strichstaerke
                            for (j = -4; j <= 4; j++)
                                {
                                // Nine pixels in the same column, from four rows above to four
                                // rows below the walk position, are probed, so a thick line or a
                                // slightly offset one still counts as dark.
                                offset = i + j * m_stride;
                                if (offset > 0 && offset < lineMaximum && scan0[offset] < threshold)
                                {
                                    numblack++;
                                }
                            }

                            // One dark probe is enough to continue; the first dark position after
                            // an unstarted or closed stretch becomes its start point, and the gap
                            // counter is reset.
                            if (numblack >= 1)
                            {
                                // The line is continued => We have not to pay attention to it
                                if (complete)
                                {
                                    startPoint2 = new Point(index, y);
                                    complete = false;
                                }
                                countBreak = 0;
                            }
                            else if (!complete)
                            {
                                // If we didn't have a line, but now find a whitepoint
                                if (countBreak == 0)
                                {
                                    // The first light position of a gap is remembered as the end
                                    // point, so a stretch that does not resume ends where the
                                    // light began rather than five steps later.
                                    endPoint2 = new Point(index, y);
                                }
                                countBreak++;
                                // We ran out of the countBreakTolerance, so let's check if the point is not to short. If long enough add it to hashtable
                                if (countBreak == countBreakTolerance)
                                {
                                    // Length is the Euclidean distance between start and end: a
                                    // stretch from (10, 50) to (40, 50) measures 30 and is kept,
                                    // one of exactly 20 is not, because the test is strictly
                                    // greater than minimalLineLength.
                                    if (Math.Sqrt(Math.Pow(endPoint2.X - startPoint2.X, 2) + Math.Pow(endPoint2.Y - startPoint2.Y, 2)) > minimalLineLength)
                                    {
                                        Point[] foo = new Point[2];
                                        foo[0] = startPoint2;
                                        foo[1] = endPoint2;
                                        result2.Add(result2.Count, foo);
                                    }
                                    complete = true;
                                    countBreak = 0;
                                } 
                            }
                        }
                        // A stretch still open when the walk reaches the end point is closed with
                        // endPoint2 as last recorded and kept under the same length rule.
                        if (!complete)
                        {
                            if(Math.Sqrt(Math.Pow(endPoint2.X - startPoint2.X, 2) + Math.Pow(endPoint2.Y - startPoint2.Y, 2)) > minimalLineLength)
                            {
                                Point[] foo = new Point[2];
                                foo[0] = startPoint2;
                                foo[1] = endPoint2;
                                result2.Add(result2.Count, foo);
                            }
                        }
                    } // if (dx > dy) // endgueltigen Strich vorsortieren
                    else
                    {
                        // Lines spanning more rows than columns are walked by y the same way, with
                        // x taken from the slope dx2.
                        complete = true;
                        countBreak = 0;

                        if (ppoint[0].Y < ppoint[1].Y)
                        {
                            startPoint = ppoint[0];
                            endPoint = ppoint[1];
                        }
                        else
                        {
                            startPoint = ppoint[1];
                            endPoint = ppoint[0];
                        }

                        double dx2 = (endPoint.X - startPoint.X) / dy;
                        for (index = startPoint.Y; index < endPoint.Y; index++)
                        {
                            y = index;
                            x = (int)(startPoint.X + index * dx2);
                            i = y * m_stride + x * m_bytePerPixel;
                            int numblack = 0;
                            for (j = -4; j <= 4; j++)
                            {
                                // Here the nine probes step by m_bytePerPixel, along the row, four
                                // pixels to either side, since the line runs mostly vertically.
                                offset = i + j * m_bytePerPixel;
                                if (offset > 0 && offset < lineMaximum && scan0[offset] < threshold)
                                {
                                    numblack++;
                                }
                            }
                            if (numblack >= 1)
                            {
                                // The line is continued => We have not to pay attention to it

                                if (complete)
                                {
                                    startPoint2 = new Point(x, y);
                                    complete = false;
                                }
                                countBreak = 0;
                            }
                            else if (!complete)
                            {
                                // If we didn't have a line, but now find a whitepoint
                                if (countBreak == 0)
                                {
                                    endPoint2 = new Point(x, y);
                                }
                                countBreak++;
                                // We ran out of the countBreakTolerance, so let's check if the point is not to short. If long enough add it to hashtable
                                if (countBreak == countBreakTolerance)
                                {
                                    if (Math.Sqrt(Math.Pow(endPoint2.X - startPoint2.X, 2) + Math.Pow(endPoint2.Y - startPoint2.Y, 2)) > minimalLineLength)
                                    {
                                        Point[] foo = new Point[2];
                                        foo[0] = startPoint2;
                                        foo[1] = endPoint2;
                                        result2.Add(result2.Count, foo);
                                    }
                                    complete = true;
                                    countBreak = 0;
                                }
                            }
                        }
                        if (!complete)
                        {
                            if (Math.Sqrt(Math.Pow(endPoint2.X - startPoint2.X, 2) + Math.Pow(endPoint2.Y - startPoint2.Y, 2)) > minimalLineLength)
                            {
                                Point[] foo = new Point[2];
                                foo[0] = startPoint2;
                                foo[1] = endPoint2;
                                result2.Add(result2.Count, foo);
                            }
                        }
                    } // if (dx > dy) // else
                }// foreach

                // The bitmap stays locked through voting and the stretch walk, since the walk
                // reads scan0 again.
                m_bitmap.UnlockBits(bitmapdata);

            } // Unsafe
            
            return result2;
        }
        /// <summary>
        /// Searches for axis-aligned ellipses with horizontal half-axis rA and vertical half-axis
        /// rB and returns their bounding rectangles. Each black pixel (first byte 0) votes for
        /// every centre from which an ellipse of that size would pass through it; centres with more
        /// votes than the mean half-axis become results unless they lie near an ellipse already
        /// accepted.
        /// </summary>
        public Hashtable EllipseHoughTransformation(int rA, int rB)
        {
            clsPrecisionTimer timer = new clsPrecisionTimer();
            int iX, iY, index, x, y, ellipse, i;
            // height here is the cell count of the accumulator, one int per pixel, not the image
            // height.
            int height = m_width * m_height;
            int[] houghspace = new int[height];
            // tolerance is the mean half-axis truncated: rA = 12 and rB = 8 give 10, which a
            // centre's vote count must exceed.
            int tolerance = (int)((rA + rB) / 2f);
            
            Hashtable result = new Hashtable();

            double begin = 2 * Math.PI;
            // The outline is sampled with an angle step of 2 divided by the mean half-axis, and
            // alpha is also advanced in the loop body, so successive points lie two steps apart.
            // For rA = rB = 10 the step is 0.2 radian, the table holds 33 ints, and 16 points 0.4
            // radian apart fill its first 32 entries.
            double stepsize = 2.0 / ((rA + rB) / 2f);
            double alpha;

            // The table stores x and y offsets in pairs; numEllipsePoints is one less than its
            // length, so the pair loop never reads past the last full pair.
            int[] ellipsePuffer = new int[(int)(begin / stepsize) + 2];
            int numEllipsePoints = ellipsePuffer.Length - 1;

            for (index = 0, alpha = 0;
                 alpha < begin;
                 index += 2, alpha += stepsize)
            {
                // Offsets are truncated toward zero, so each point lies on the ellipse or just
                // inside it.
                ellipsePuffer[index] = (int)(rA * Math.Cos(alpha));
                ellipsePuffer[index + 1] = (int)(rB * Math.Sin(alpha));    
                alpha += stepsize;
            }

            BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int rowStart = 0;

            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();
            
                // The voting time is written to the console once voting ends.
                timer.StartTimer();
                for (iY = 0; iY < m_height; iY++)
                {
                    index = rowStart;
                    for (iX = 0; iX < m_width; iX++)
                    {
                        if (scan0[index] == 0)
                        {
                            for (ellipse = 0; ellipse < numEllipsePoints; ellipse += 2)
                            {
                                x = iX + ellipsePuffer[ellipse];
                                y = iY + ellipsePuffer[ellipse + 1];
                                // Votes landing outside the image, or in column 0 or row 0, are
                                // discarded.
                                if (x > 0 && x < m_width && y > 0 && y < m_height)
                                {
                                    houghspace[y * m_width + x] += 1;
                                }
                            }
                        }
                        index += m_bytePerPixel;
                    }
                    rowStart += m_stride;
                }

                Console.WriteLine("Totaltime: {0,4:F1}ms", timer.StopTimerAndGetMilisec());

                // Second run to search for maximums in parameterspace and create list of ellipses
                bool complete = true;
                // Accumulator cells are visited row by row from the top left, so the first cell
                // above tolerance in that order is accepted and suppresses later cells near it.
                for (y = 0; y < m_height; y++)
                {
                    i = y * m_width;
                    for (x = 0; x < m_width; x++)
                    {
                        // Search in parameterspace only points which are greater than threshold
                        if (houghspace[i + x] > tolerance)
                        {
                            // Look, if we have already one (similar) ellipse in list
                            foreach (Rectangle rect in result.Values)
                            {
                                // A centre counts as the same ellipse when it lies inside an
                                // accepted rectangle widened by rA on the left and right and rB on
                                // top and bottom, that is less than 2 * rA horizontally and 2 * rB
                                // vertically from an accepted centre.
                                if ((x > (rect.X - rA)) && (x < (rect.X + rect.Width + rA)) && 
                                    (y > (rect.Y - rB)) && (y < (rect.Y + rect.Height + rB)))
                                {
                                    complete = false;
                                }
                            }
                            if (complete)
                            {
                                // The rectangle is centred on the accepted cell and spans 2 * rA
                                // by 2 * rB: with rA = rB = 10 a centre at (50, 60) gives (40, 50,
                                // 20, 20).
                                result.Add(result.Count, new Rectangle(x - rA, y - rB , 2 * rA, 2 * rB));
                            }
                            complete = true;
                        } // if hough-piont > threshold
                    }
                }
                m_bitmap.UnlockBits(bitmapdata);
            } // Unsafe
            return result;
        }
        /// <summary>
        /// Searches for circles of every radius from rBegin to rEnd and returns bounding rectangles
        /// of accepted centres. Each black pixel votes in a separate accumulator plane per radius;
        /// planes are scanned from the largest radius down, so larger circles claim their
        /// surroundings before smaller ones can be added there. oheight and borderarea map rows
        /// into a taller frame of height oheight, where only circles clear of its top and bottom
        /// sevenths are accepted.
        /// </summary>
        public Hashtable CircleHoughTransformation(int rBegin, int rEnd, int oheight, int borderarea)
        {
            clsPrecisionTimer timer = new clsPrecisionTimer();
            int iX, iY, index, index2, y, x, ellipse, row;
            int numEllipse = rEnd - rBegin + 1;
            int numEllipsePoints;
            int height = m_width * m_height;
            // One byte per cell for each radius, numEllipse * m_width * m_height bytes in all;
            // byte increments are unchecked by default, so a cell passing 255 votes wraps to 0.
            byte[] houghspace = new byte[numEllipse * m_width * m_height];
            Hashtable result = new Hashtable();

            double begin = 2 * Math.PI;
            double stepsize;
            double alpha = 0;
           
            int even = 0;
            // ellipsePuffer holds one offset table per radius, indexed by radius minus rBegin
            // through the counter even.
            int[][] ellipsePuffer = new int[numEllipse][];


            for (int radius = rBegin; radius <= rEnd; radius++)
            {
                index = 0;
                // Angle step 2 / radius, advanced twice per pass as in the ellipse search: a
                // radius of 20 gives 0.1 radian and points 0.2 radian apart.
                stepsize = 2.0 / radius;
                ellipsePuffer[even] = new int[(int)(begin / stepsize) + 2];

                for (alpha = 0;
                     alpha < begin;
                     index += 2, alpha += stepsize)
                {
                    ellipsePuffer[even][index] = (int)(radius * Math.Cos(alpha));
                    ellipsePuffer[even][index + 1] = (int)(radius * Math.Sin(alpha));
                    alpha += stepsize;
                }
                even++;
            }

            BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int rowStart = 0;

            
            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();

                timer.StartTimer();
                
                for (iY = 0; iY < m_height; iY++)
                {
                    index = rowStart;
                    for (iX = 0; iX < m_width; iX++)
                    {
                        if (scan0[index] == 0)
                        {
                            for (even = 0; even < numEllipse; even++)
                            {
                                // index2 is where this radius's plane starts in the flat
                                // accumulator.
                                index2 = even * height;
                                for (numEllipsePoints = ellipsePuffer[even].Length - 1, ellipse = 0;
                                     ellipse < numEllipsePoints;
                                     ellipse += 2)
                                {
                                    x = iX + ellipsePuffer[even][ellipse];
                                    y = iY + ellipsePuffer[even][ellipse + 1];
                                    
                                    if (x > 0 && x < m_width && y > 0 && y < m_height)
                                    {
                                        houghspace[index2 + y * m_width + x] += 1;
                                    }
                                }
                            }
                        }
                        index += m_bytePerPixel;
                    }
                    rowStart += m_stride;
                }
         
                timer.StopTimerAndGetMilisec();

                bool complete = true;
                

                // Radii are processed from rEnd down to rBegin.
                for (even = rEnd - rBegin; even >= 0; even--)
                {
                    int tolerance;
                    int radius = even + rBegin;
                    
                    // A centre needs more than 1.1 times its radius in votes: radius 20 gives 22,
                    // so 23 or more votes.
                    tolerance = (int)(1.1 * radius);

                    index2 = even * height;
                    for (y = 0; y < m_height; y++)
                    {
                        row = y * m_width;
                        for (x = 0; x < m_width; x++)
                        {
                            // Search in parameterspace only points which are greater than threshold
                            if (houghspace[index2 + row + x] > tolerance)
                            {
                                // scale maps a row of this image into the oheight frame, whose
                                // height is m_height plus borderarea percent of it; testPos is the
                                // row shifted down by that border and scaled. With m_height 100,
                                // borderarea 20 and oheight 240, scale is 2, a centre at row 50
                                // maps to 140, and radius 10 spans 120 .. 160, inside 240 / 7 = 34
                                // and 240 * 6 / 7 = 205, so it is accepted.
                                double scale = (double)oheight / (double)(m_height + m_height * borderarea / 100);
                                int testPos = (int)(scale * (y + m_height * borderarea / 100));
                                if (((testPos - (radius * scale) > oheight / 7)) && ((testPos + (radius * scale) < oheight * 6 / 7)))
                                {
                                    // Look, if we have already one (similar) circle in list
                                    foreach (Rectangle rect in result.Values)
                                    {
                                        // A centre lying inside an accepted rectangle widened by
                                        // the current radius on every side counts as the same
                                        // circle; the search stops at the first such match.
                                        if ((x > (rect.X - radius)) && (x < (rect.X + rect.Width + radius)) &&
                                            (y > (rect.Y - radius)) && (y < (rect.Y + rect.Height + radius)))
                                        {
                                            complete = false;
                                            break;
                                        }
                                    }
                                    if (complete)
                                    {
                                        // The rectangle is centred on the cell, with side 2 *
                                        // radius.
                                        result.Add(result.Count, new Rectangle(x - radius, y - radius, 2 * radius, 2 * radius));
                                    }
                                    complete = true;
                                }
                            } // if hough-piont > threshold
                        }
                    }
                }
                m_bitmap.UnlockBits(bitmapdata);
            } // Unsafe
            return result;
        }
        /// <summary>
        /// Macht aus zwei=>nur diesen
        /// </summary>
        public void StraightenJoint(int posX, clsBMP original, int filenumber)
        {
            // Traces a near-vertical joint in this image around column posX, smooths the trace
            // with an FFT low pass and, when the fit passes a plausibility test, resamples each
            // row of original so that the traced curve lands on the straight column posXNew.
            // original is locked with this image's width and height, so it must be at least that
            // large. Tracing reads first bytes of this image; resampling rewrites the first three
            // bytes of original in place.
            int index, iX, iY, x, row;
            double fraction, position;

            int current = 0;
            double[] lineposition = new double[m_height];
            // Tracing is limited to a band 200 pixels wide centred on posX, passed to CheckRegion
            // by reference before its bounds are read.
            Rectangle region = new Rectangle(posX - 100, 0, 200, m_height);  // Nur bis hier
            CheckRegion(ref region, m_width, m_height);

            SortedList queue = new SortedList();
            int originalbytePerPixel = original.bytePerPixel;
            int originalstride = original.stride;

            int y = region.Y;
            int yy = region.Y + region.Height;
            int x2 = region.X;
            int xx = region.X + region.Width;
            int rowStart = region.Y * m_stride + region.X * m_bytePerPixel;

            BitmapData bitmapdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            BitmapData originaladata = original.bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, original.bitmap.PixelFormat);
            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();

                // lineposition[0] seeds the trace with posX; for the first row the clamped
                // previous-row index points at row y itself, which for y = 0 is this seed.
                lineposition[0] = posX;

                for (iY = y; iY < yy; iY++)
                {
                    index = rowStart;
                    queue.Clear();
                    for (iX = x2; iX < xx; iX++)
                    {
                        // Columns of the band whose first byte exceeds 7 are collected; the
                        // SortedList keeps them ordered, so the key at Count / 2 is their median
                        // column, and a row without any falls back to posX.
                        if (scan0[index] > 7)
                        {
                            queue.Add(iX, 0);
                        }
                        index += m_bytePerPixel;
                    }
                    if (queue.Count > 0)
                    {
                        current = (int)queue.GetKey(queue.Count / 2);
                    }
                    else
                    {
                        current = posX;
                    }
                    // The position may move at most 2 pixels from the previous row's: a previous
                    // position of 100 and a median of 110 give 102.
                    current = clsMath.Clamp(current, (int)(lineposition[clsMath.Clamp(iY - 1, y, yy)] - 2), (int)(lineposition[clsMath.Clamp(iY - 1, y, yy)] + 2));
                    lineposition[iY] = current;
                    rowStart += m_stride;
                }
                m_bitmap.UnlockBits(bitmapdata);

                int newCurrentLine = 0;
                double averageX = 0;

                // numberOfFrequencies serves as the width of a moving average: each of the 512
                // samples averages 61 trace rows, from 30 before to 30 after row iX * increment,
                // wrapping around either end of lineposition.
                int numberOfFrequencies = 61;
                int lengthOfFFT = 512;      // Also number of points where the emperical registered values will be stored

                // increment is the number of image rows per sample; with m_height 1024 each sample
                // is centred two rows after the previous one.
                double increment = (double)m_height / lengthOfFFT;

                double[] currentYvalue = new double[lengthOfFFT];      // Will be used for the eplained FFT
                double[] currentYvalues2 = new double[lengthOfFFT];    // Will be used for the inverse FFT
                double[] coeff1 = new double[lengthOfFFT];             // Will be used for the theta factors 
                double[] coeff2 = new double[lengthOfFFT];             // Will be used for the v factors 
                
                // Save a few points of the edge into an array
                for (iX = 0; iX < lengthOfFFT; iX++)
                {
                    averageX = 0;
                    for (int ii = -numberOfFrequencies / 2; ii <= numberOfFrequencies / 2; ii++ )
                    {
                        newCurrentLine = (int)(iX * increment + ii);
                        if(newCurrentLine < 0)
                        {
                            newCurrentLine += lineposition.Length;
                        }
                        else if(newCurrentLine >= lineposition.Length)
                        {
                            newCurrentLine -= lineposition.Length;
                        }
                        averageX += lineposition[newCurrentLine];
                    }
                    currentYvalue[iX] = averageX / numberOfFrequencies;
                }

                // The averaged samples are kept to measure, after the round trip, how far the
                // smoothed curve departs from them.
                double[] arrayUsedForTheSave = (double[]) currentYvalue.Clone();

                // Do the FFT
                clsMath.FFT(lengthOfFFT, false, ref currentYvalue, ref currentYvalues2, ref coeff1, ref coeff2);

                // Coefficients 2 through 510 are cleared in both arrays, leaving only indices 0, 1
                // and 511 for the inverse transform.
                for (int ii = 2; ii < lengthOfFFT - 1; ii++)
                {
                    coeff1[ii] = 0;
                    coeff2[ii] = 0;
                }

                // The truncated value at index 0 of coeff1 after the forward transform is taken as
                // the new joint column posXNew.
                int posXNew = (int) coeff1[0];
                clsMath.FFT(lengthOfFFT, true, ref coeff1, ref coeff2, ref currentYvalue, ref currentYvalues2);

                int min = int.MaxValue;
                int max = int.MinValue;
                double diffBetweenEmpiricalAndFFT = 0;

                // min and max become the truncated extremes of the smoothed curve, and
                // diffBetweenEmpiricalAndFFT the mean absolute difference between smoothed and
                // averaged samples.
                for (x = 0; x < lengthOfFFT; x++)
                {
                    diffBetweenEmpiricalAndFFT += Math.Abs(currentYvalue[x] - arrayUsedForTheSave[x]);
                    // Test, bzw. Anpassung an die empirischen Werte auf Plausibilitaet
                    if (currentYvalue[x] < min) min = (int)currentYvalue[x];
                    if (currentYvalue[x] > max) max = (int)currentYvalue[x];
                }

                int diffBetweenMaxAndMinEmpFFT = max - min;
                diffBetweenEmpiricalAndFFT /= lengthOfFFT;

                // The trace is replaced by the smoothed curve, each row taking the sample at iY /
                // increment, clamped to 0 .. 511.
                for (iY = 0; iY < lineposition.Length; iY++)
                {
                    x = clsMath.Clamp((int) (iY / increment), 0, lengthOfFFT - 1);
                    lineposition[iY] = currentYvalue[x];
                }

                // Resampling happens only when the curve's spread times its mean deviation is
                // below 200: a spread of 10 with a mean deviation of 5 gives 50 and proceeds, a
                // spread of 40 with 6 gives 240 and leaves original untouched.
                if ((diffBetweenMaxAndMinEmpFFT * diffBetweenEmpiricalAndFFT < 200))
                {
                    unsafe
                    {
                        byte* scan = (byte*)originaladata.Scan0.ToPointer();

                        // The band to rewrite is centred on posXNew and four times the curve's
                        // spread wide, so a spread of 10 gives columns posXNew - 20 to posXNew +
                        // 20; CheckRegion gets original.width - 1, leaving room for the extra
                        // column copied below.
                        region = new Rectangle(posXNew - 2 * diffBetweenMaxAndMinEmpFFT, 0, 4 * diffBetweenMaxAndMinEmpFFT, original.height);
                        CheckRegion(ref region, original.width - 1, original.height);

                        rowStart = region.Y * originalstride + region.X * originalbytePerPixel;
                        y = region.Y;
                        yy = region.Y + region.Height;
                        x2 = region.X;
                        xx = region.X + region.Width;

                        // The band, including column xx, is copied into _original with validline
                        // bytes per row, so interpolation reads unmodified values while scan is
                        // overwritten.
                        int validline = (region.Width + 1) * originalbytePerPixel;
                        byte[] _original = new byte[region.Height * validline];

                        for (iY = y, row = 0; iY < yy; iY++)
                        {
                            index = rowStart;

                            for (iX = x2, x = 0; iX <= xx; iX++)
                            {
                                _original[row + x] = scan[index];
                                _original[row + x + 1] = scan[index + 1];
                                _original[row + x + 2] = scan[index + 2];
                                index += originalbytePerPixel;
                                x += originalbytePerPixel;
                            }
                            rowStart += originalstride;
                            row += validline;
                        }

                   rowStart = region.Y * originalstride + region.X * originalbytePerPixel;
                   for (iY = y; iY < yy; iY++)
                   {
                      index = rowStart;

                      // Left of posXNew each row is stretched or squeezed linearly so region.X
                      // maps to itself and posXNew maps to this row's curve position: with
                      // region.X 80, posXNew 100 and a curve at 104, fraction is 1.2 and column 90
                      // samples position 92.
                      fraction = (lineposition[iY] - region.X) / (posXNew - region.X);

                        for (iX = x2; iX < posXNew; iX++)
                        {
                         position = region.X + (iX - region.X) * fraction;
							int index1 = iY * (int)validline + (int)(Math.Floor(position) - region.X) * originalbytePerPixel;
							int index2 = index1 + originalbytePerPixel;

							// The new value blends the pixel at floor(position) with the next one:
							// position 92.25 takes 75 percent of pixel 92 and 25 percent of pixel
							// 93.
							double frac = (position - (float)Math.Floor(position));
							double frac1 = 1.0 - frac;

                            scan[index    ]= (byte)(frac1 * _original[index1    ] + frac * _original[index2    ]);
                            scan[index + 1]= (byte)(frac1 * _original[index1 + 1] + frac * _original[index2 + 1]);
                            scan[index + 2]= (byte)(frac1 * _original[index1 + 2] + frac * _original[index2 + 2]);

                            index += originalbytePerPixel;
                        }

						// Right of posXNew the mapping runs from the curve position to the band's
						// right edge: column xx - 1 samples position xx - 1, while column posXNew
						// samples lineposition[iY] + fraction - 1.
						fraction = ((double)region.X + (double)region.Width - lineposition[iY]) / ((double)region.X + (double)region.Width - posXNew);
                        for (iX = posXNew; iX < xx; iX++)
                        {
						position = lineposition[iY] + (iX - posXNew + 1) * fraction - 1;
						int index1 = iY * (int)validline + (int)(Math.Floor(position) - region.X) * originalbytePerPixel;
						int index2 = index1 + originalbytePerPixel;

						double frac = (position - (float)Math.Floor(position));
						double frac1 = 1.0 - frac;

                            scan[index] = (byte)(frac1 * _original[index1] + frac * _original[index2]);
                            scan[index + 1] = (byte)(frac1 * _original[index1 + 1] + frac * _original[index2 + 1]);
                            scan[index + 2] = (byte)(frac1 * _original[index1 + 2] + frac * _original[index2 + 2]);
                            index += originalbytePerPixel;
                        }
                        rowStart += originalstride;
                    }

                    } // (diffBetweenMaxAndMinEmpFFT * diffBetweenEmpiricalAndFFT < 200)                        
                }
        
                // original stays locked across the optional resampling and is released here
                // whether or not the plausibility test passed.
                original.bitmap.UnlockBits(originaladata);

            } // Unsafe
        }
        /// <summary>
        /// Finds columns that carry a vertically spread set of black pixels and returns the centre
        /// column of each group of such columns. A row counts as a hit for a column when its pixel,
        /// or one within widthTolerance columns to either side, has first byte 0. A column survives
        /// with more than half its rows hit, at most three empty row blocks, a hit centroid in the
        /// middle quarter of the height and a standard deviation of hit rows of at least a fifth of
        /// the height; survivors are then grouped.
        /// </summary>
        public Hashtable CalcColumnSum(int widthTolerance, string filename)
        {
            //*********************
            // Parameter
            //*********************

            int iX, iY, x, y;
            int totalfails = 0;
            int totalwidthsuccess = 0;
            int totalheightsuccess = 0;
            int totalstdsuccess = 0;

            // Initialisation of local parameter for the run of the searching algorithm ///////////
            int index = 0;
            int temp = 0;
            // keepwhiteraw, half the height, is the hit count a column must exceed, both here and
            // in the grouping pass.
            int keepwhiteraw = m_height / 2;

            int standardizeddeviationValue = m_height / 5;

            int areaLowerLimit = m_height / 2 - m_height / 8;
            int areaHigherLimit = m_height / 2 + m_height / 8;

            // This array takes the sum of white for every column of the picture
            int[] columnsum = new int[width];
            int[] rowsum = new int[height];

            double var;    
            double quantile;

            int totalColumnHeight = 0;
            int totalColumnHeightEmp = 0;
            int countEmptyBlocks = 0;

            Hashtable result = new Hashtable();

            BitmapData bitmapdata = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, bitmap.PixelFormat);
            unsafe
            {
                byte* puffer = (byte*)bitmapdata.Scan0.ToPointer();
                // Fuer jede Spalte: Gibt es aehnlich weisse Punkte in einer Zeile? Wenn ja, addiere.
                for (iX = widthTolerance; iX < width - widthTolerance; iX++)
                {
                    // index starts at row 0 of column iX and moves down one stride per row;
                    // columns within widthTolerance of either edge are skipped.
                    index = iX * m_bytePerPixel;
                    temp = 0;
                    var = 0;
                    quantile = 0;

                    for (iY = 0; iY < height; iY++)
                    {
                        if (puffer[index] == 0)
                        {
                            columnsum[iX]++;
                            rowsum[iY]++;
                            temp += iY;
                        }
                        else
                        {
                            // Neighbours are tried nearest first, left before right at each
                            // distance, and the first black one counts the row once; the left test
                            // requires iX - x above 0, so column 0 never serves as a neighbour.
                            for (x = 1; x <= widthTolerance; x++)
                            {
                                if (iX - x > 0 && puffer[index - x * m_bytePerPixel] == 0)
                                {
                                    columnsum[iX]++;
                                    temp += iY;
                                    rowsum[iY]++;
                                    break;
                                }
                                if (iX + x < width && puffer[index + x * m_bytePerPixel] == 0)
                                {
                                    columnsum[iX]++;
                                    temp += iY;
                                    rowsum[iY]++;
                                    break;
                                }
                            }
                        }
                        index += stride;
                    }


                    // Jetzt werden die groben Messungen (Summe weisser Pixel in einer Spalte) vorgenommen
                    if (columnsum[iX] > keepwhiteraw)
                    {
                        totalColumnHeight = 0;
                        totalColumnHeightEmp = 0;
                        countEmptyBlocks = 0;

                        // Count blocks of 30 rows without any hit
                        for (y = 0; y < m_height; y++)
                        {
                            // Rows are summed in blocks of 30; the row on which a block is
                            // evaluated is added to no block, so blocks start 31 rows apart and a
                            // trailing partial block is never evaluated. A 200-row image yields
                            // six evaluated blocks.
                            if (totalColumnHeight < 30)
                            {
                                totalColumnHeightEmp += rowsum[y];
                                totalColumnHeight++;
                            }
                            else
                            {
                                if (totalColumnHeightEmp < 1)
                                {
                                    countEmptyBlocks++;
                                }
                                totalColumnHeightEmp = 0;
                                totalColumnHeight = 0;
                            }
                        }

                        // More than three empty blocks zeroes the column; otherwise temp, the sum
                        // of hit rows, is divided into their mean row.
                        if(countEmptyBlocks <= 3)   
                        {
                            // Saule vorhanden? Wenn ja, dann tausche Wert der Spalte mit 0
                            if (columnsum[iX] == 0)
                            {
                                temp = m_height / 2;
                            }
                            else
                            {
                                temp /= columnsum[iX]; //y-"Schwerpunkt"
                            }

                            // Use the central height for the wire
                            if (temp > areaLowerLimit && temp < areaHigherLimit)
                            {
                                // Start to calculate the standardize deviation
                                for (y = 0; y < m_height; y++)
                                {
                                    // var sums rowsum[y] times the squared distance of y from the
                                    // centroid; dividing by count - 1 and taking the root gives
                                    // the sample standard deviation of the hit rows.
                                    var += (rowsum[y] * ((y - temp) * (y - temp)));
                                }
                                quantile = Math.Sqrt((1.0 / (columnsum[iX] - 1.0)) * var);

                                // A column whose hits cluster tightly, with deviation below a
                                // fifth of the height, is zeroed, as is one whose centroid lies
                                // outside the middle band. In a 200-row image a surviving column
                                // needs over 100 hits, a centroid strictly between 75 and 125 and
                                // a deviation of at least 40.
                                if (quantile < standardizeddeviationValue)
                                {
                                    columnsum[iX] = 0;
                                    totalstdsuccess++;
                                }
                            }
                            else
                            {
                                totalheightsuccess++;
                                columnsum[iX] = 0;
                            }
                        } 
                        else
                        {
                            totalwidthsuccess++;
                            columnsum[iX] = 0;
                        }
                    }
                    else
                    {
                        totalfails++;
                        columnsum[iX] = 0;
                    }

                    // Settings in prepteration, counter & co
                    for (y = 0; y < m_height; y++)
                    {
                        // rowsum is shared by all columns and cleared after each one, so every
                        // column starts with empty row counts.
                        rowsum[y] = 0;
                    }

                    // Columns below keepwhiteraw are zeroed; with the strict test in the grouping
                    // pass, only columns above it count there.
                    if (columnsum[iX] < keepwhiteraw)
                    {
                        temp = 0;
                        quantile = 0;
                        columnsum[iX] = 0;
                    }
                }


                // Give a reference of the found wire's position back
                bool positionUsed = true;
                // Surviving columns are grouped: a group starts at its first surviving column and
                // ends once 15 non-surviving columns follow in a row, so shorter gaps are bridged.
                // The reported position is the midpoint between the group's start and the first
                // column of its final gap: columns 100 .. 119 followed by a long gap give (120 +
                // 100) / 2 = 110.
                int maximumEmptyLines = 15;
                int countEmptyLines = 0;
                int startPoints = 0;
                int endPoints = 0;

                for (x = 0; x < columnsum.Length; x++)
                {
                    if (columnsum[x] > keepwhiteraw)
                    {
                        if (positionUsed)
                        {
                            startPoints = x;
                            positionUsed = false;
                        }
                        countEmptyLines = 0;
                    }
                    else
                    {
                        if (!positionUsed)
                        {
                            // Two Variants possible: 
                            // (A) Short distance => Point between
                            // (B) Long distance => New point in results file
                            if (countEmptyLines == 0)
                            {
                                endPoints = x;
                                countEmptyLines++;
                            }
                            else countEmptyLines++;

                            // Set back control variables
                            if (countEmptyLines == maximumEmptyLines)
                            {
                                result.Add(result.Count, (int)((endPoints + startPoints) / 2.0f));
                                positionUsed = true;
                                countEmptyLines = 0;
                            }
                        } // if (positionUsed)
                    } // if (columnsum[i] > keepwhiteraw)
                }

                // A group still open after the last column ends at columnsum.Length, the image
                // width.
                if (!positionUsed)
                {
                    // Go on picture's last pixel
                    result.Add(result.Count, (int)((columnsum.Length + startPoints) / 2f));
                }
                bitmap.UnlockBits(bitmapdata);
            } // Unsafe
            return result;
        }
        /// <summary>
        /// Looks in the top fifth of the image, per column, for the first row whose three-row sum
        /// of first bytes differs by more than 160 from the same sum at the top, and returns the
        /// average of those rows as a percentage of the image height. Hits at row 0 or 1 are
        /// ignored and the rest averaged with integer division; with no counted hit the method
        /// returns 0.
        /// </summary>
        public int FindWaterLine()
        {
            int i, j, index, index2, temp;
            int result = 0;
            int found = 0;

            int searchedareaHeight = m_height / 5;

            int[] foundAt = new int[m_width];
            int threshold = 160;

            for (i = 0; i < foundAt.Length; i++)
            {
                // -1 marks a column without a hit; it fails the > 1 test below just like hits at
                // rows 0 and 1.
                foundAt[i] = -1;
            }

            BitmapData bitmapdata = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, bitmap.PixelFormat);
    
            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();
                for (i = 0; i < m_width; i++)
                {
                    index = i * m_bytePerPixel;
                    // temp is the reference sum of rows 0, 1 and 2 in this column; each step
                    // compares the sum of rows j, j + 1 and j + 2 against it.
                    temp = scan0[index] + scan0[index + stride] + scan0[index + stride + stride];
                    for (j = 0; j < searchedareaHeight; j++)
                    {
                        index2 = scan0[index] + scan0[index + stride] + scan0[index + stride + stride];
                        if (Math.Abs(temp - index2) > threshold)
                        {
                            foundAt[i] = j;
                            break;
                        }
                        index += stride;
                    }
                }
                bitmap.UnlockBits(bitmapdata);

                for (i = 0; i < foundAt.Length; i++)
                {
                    if (foundAt[i] > 1)
                    {
                        result += foundAt[i];
                        found++;
                    }
                }
                if (found > 0)
                {
                    result /= found;
                }
            } // Unsafe
            // Integer arithmetic: an average hit row of 30 in a 300-row image returns 10.
            return result * 100 / m_height;
        }
        /// <summary>
        /// ACHTUNG: Die Position des Drahtes muss bereits zentriert sein
        /// </summary>
        public int CalcJointWidth(int jointposition)
        {
            // Averages over all rows the distance between the first and last black pixel (first
            // byte 0) within a 40-column window around jointposition. Rows whose distance is 0 or
            // 1 are left out, and when no row counts the result is 0.
            int i, iXX, index;
            int firstBlack = 0;
            int lastBlack = 0;
            int width = 0;
            int countWidth = 0;
            int countLines = 0;
            bool complete = true;


            // Initialization
            int runningposition = clsMath.Clamp(jointposition - 20, 0, m_width - 40);  // Feste Werte kommen nicht gut an...
            // The window starts at jointposition - 20, held within 0 .. m_width - 40, and ends
            // before jointposition + 20, held within 40 .. m_width; jointposition 100 gives
            // columns 80 to 119.
            int x = clsMath.Clamp(jointposition + 20, 40, m_width);  // Feste Werte kommen nicht gut an...

            // rowStart points at the window's first column in row 0 and moves down one stride per
            // row.
            int rowStart = runningposition*m_bytePerPixel;
          
            // this.width is needed because the local variable width hides the member.
            BitmapData bitmapdata = bitmap.LockBits(new Rectangle(0, 0, this.width, height), ImageLockMode.ReadWrite, bitmap.PixelFormat);
            unsafe
            {
                byte* scan0 = (byte*)bitmapdata.Scan0.ToPointer();
                
                for (iXX = 0; iXX < m_height; iXX++)
                {
                    index = rowStart;
                    firstBlack = lastBlack = 0;
                    complete = true;

                    for (i = runningposition; i < x; i++)
                    {
                        // complete lets only the first black column of the left-to-right pass be
                        // stored; the backward pass does the same from the right.
                        if (complete && scan0[index] == 0)
                        {
                            firstBlack = i;
                            complete = false;
                        }
                        index += m_bytePerPixel;
                    }
                    // After the forward pass index sits one pixel past the window, so stepping
                    // back one pixel puts it on column x - 1 for the backward pass.
                    index -= m_bytePerPixel;
                    complete = true;
                    for (i = x - 1; i >= runningposition; i--)
                    {
                        if (complete && scan0[index] == 0)
                        {
                            lastBlack = i;
                            complete = false;
                        }
                        index -= m_bytePerPixel;
                    }
                    // A row with black at columns 95 and 104 contributes 9; a row with no black
                    // pixel or a single black column gives 0 and is skipped.
                    width = lastBlack - firstBlack;
                    if (width > 1)
                    {
                        countWidth += width;
                        countLines++;
                    }
                    rowStart += m_stride;
                }
                bitmap.UnlockBits(bitmapdata);
            } // Unsafe

            // Integer average of the counted row widths.
            if (countLines > 0) return countWidth / countLines; else return 0;
        }
        public void NonMaxSuppression(bool xGrad, bool yGrad)
        {
            // Runs the region overload over the whole image.
            NonMaxSuppression(new Rectangle(0, 0, m_width, m_height), xGrad, yGrad);
        }
    }
}
