/*
 * Builds, analyses and edits the pixel data of the wrapped bitmap by locking it with LockBits and
 * walking the raw bytes through unsafe pointers, stepping by each bitmap's own bytes per pixel and
 * stride. Two constructors join a pair of images side by side, and BlendImage merges a second
 * image into an overlap band of the current one. Both can sample the right image at fractional
 * positions taken from a PointF field, using bilinear weights, and fade it in across the seam.
 * Per-channel histograms are counted into shared fields and turned into relative frequencies,
 * which the drawing methods then read, so BuildHistogram must run before either draw call. calcBin
 * makes a histogram of a cyclic band of rows in one channel, derives two thresholds from it and
 * passes them to BinarizeFilter, which rewrites the same band to 0, 128 or 255.
 */
namespace TORLATIX.Base.MH.CS {
    using System.Drawing;

    using System;
    using System.Drawing.Imaging;
    using System.Windows.Forms;
    using System.Drawing.Drawing2D;

    /// <summary>
    /// The custom class <CODE>clsBMP</CODE> encapsules the standard class <CODE>Bitmap</CODE> by opaque storage access and
    /// optimized image processing functions.
    /// It provides the standard image information (width, height, bytePerPixel, stride) as properties,
    /// encapsules the <CODE>bitmap</CODE>-field and allows direct access with <CODE>bitmap</CODE>.
    /// </summary>
    public partial class clsBMP : IDisposable {

        //////////////////////////////
        // public functions
        //////////////////////////////

        // -------------------------------
        #region --- constructors ---
        // -------------------------------

        /// <summary>
        /// The first constructor takes two TORLATIX.Base.CS.clsBMP as input
        /// (TypedTORLATIX.Base.CS.clsBMP), where also a region for each image is parsed. The two so specified images
        /// are then stitched together to form a new larger image.
        /// </summary>
        /// <param name="imageleft">left input image</param>
        /// <param name="regionleft">importand region of the left image (regions are cliped in order to gurantee valid data)</param>
        /// <param name="imageright">right input image</param>
        /// <param name="regionright">importand region of the right image (regions are cliped in order to gurantee valid data)</param>
        /// <returns>TypedTORLATIX.Base.CS.clsBMP with width = width<sub>left region</sub> + width<sub>right region</sub>, and height = height<sub>left region</sub></returns>
        public clsBMP(clsBMP imageleft, Rectangle regionleft, clsBMP imageright, Rectangle regionright) {
            // X and Y are adjusted before Width and Height because the upper limits passed to
            // clsMath.Clamp for Width and Height are computed from the adjusted X and Y. With a
            // left image 100 pixels wide and regionleft.X = 120, X is brought to 99, so the Width
            // limit becomes 100 - 99 = 1 and the lower limit of 1 still keeps one column.
            regionleft.X = clsMath.Clamp(regionleft.X, 0, imageleft.width - 1);
            regionleft.Y = clsMath.Clamp(regionleft.Y, 0, imageleft.height - 1);
            regionleft.Width = clsMath.Clamp(regionleft.Width, 1, imageleft.width - regionleft.X);
            regionleft.Height = clsMath.Clamp(regionleft.Height, 1, imageleft.height - regionleft.Y);

            // The right region goes through the same two-step adjustment against the right image's
            // own size, so the two regions may end up with different heights.
            regionright.X = clsMath.Clamp(regionright.X, 0, imageright.width - 1);
            regionright.Y = clsMath.Clamp(regionright.Y, 0, imageright.height - 1);
            regionright.Width = clsMath.Clamp(regionright.Width, 1, imageright.width - regionright.X);
            regionright.Height = clsMath.Clamp(regionright.Height, 1, imageright.height - regionright.Y);
            try {
                // The output is always 24 bits per pixel, whatever the input formats. Its width is
                // the sum of both region widths and its height comes from the left region only, so
                // a taller right region is cut to that height and a shorter one leaves the rows
                // below it unwritten on the right side.
                m_bitmap = new Bitmap(regionleft.Width + regionright.Width, regionleft.Height, PixelFormat.Format24bppRgb);
                m_height = m_bitmap.Height;
                m_width = m_bitmap.Width;
                m_aspectratio = (float)m_width / (float)m_height;
                // GetPixelFormatSize gives 24 bits for this format, so m_bytePerPixel is 3 and
                // every output pixel is written at offsets 0, 1 and 2.
                m_bytePerPixel = Image.GetPixelFormatSize(PixelFormat.Format24bppRgb) / 8;

                // There is one histogram row per byte of a pixel, three here. The arrays are only
                // allocated at this point; BuildHistogram fills them.
                m_histogram = new float[m_bytePerPixel, 256];
                m_histMin = new int[m_bytePerPixel];
                m_histMax = new int[m_bytePerPixel];
                m_histTop = new int[m_bytePerPixel];

                // All three bitmaps are locked whole and stay locked until the copy ends. The
                // input cursors start at the first pixel of each region.
                BitmapData output = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height),
                    ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                // The stride is taken from the lock rather than computed as width times 3, because
                // GDI+ pads each row to a multiple of four bytes: a 10-pixel row takes 32 bytes,
                // not 30.
                m_stride = output.Stride;
                // Both inputs are locked over their full size and the region offset is applied to
                // the pointer afterwards, so each buffer must stay locked until the copy loops
                // finish.
                BitmapData inputleft = imageleft.bitmap.LockBits(new Rectangle(0, 0, imageleft.width, imageleft.height), ImageLockMode.ReadWrite, imageleft.bitmap.PixelFormat);
                BitmapData inputright = imageright.bitmap.LockBits(new Rectangle(0, 0, imageright.width, imageright.height), ImageLockMode.ReadWrite, imageright.bitmap.PixelFormat);

                int x, y, xOut, xInLeft, xInRight;
                // yOut, yInLeft and yInRight hold the byte offset of the current row start
                // relative to each cursor, and xOut, xInLeft and xInRight walk along that row.
                int yInLeft = 0;
                int yInRight = 0;
                int yOut = 0;

                unsafe {
                    // The offsets below count bytes from each cursor. Each row starts one stride
                    // further on, and each pixel one bytePerPixel further on.
                    byte* outputRGB = (byte*)(void*)output.Scan0;
                    // The cursor skips regionleft.Y rows and regionleft.X pixels. With Y = 5, X =
                    // 10, a stride of 300 and 3 bytes per pixel, it starts 5 * 300 + 10 * 3 = 1530
                    // bytes after Scan0.
                    byte* inleftRGB = (byte*)(void*)inputleft.Scan0 + regionleft.Y * inputleft.Stride + regionleft.X * imageleft.bytePerPixel;
                    // The right cursor is placed the same way, using the right image's own stride
                    // and bytes per pixel.
                    byte* inrightRGB = (byte*)(void*)inputright.Scan0 + regionright.Y * inputright.Stride + regionright.X * imageright.bytePerPixel;

                    // Each image keeps its own pixel size and stride, so a 32-bit input is read in
                    // 4-byte steps while the output is written in 3-byte steps.
                    int inleftBytesPerPixel = imageleft.bytePerPixel;
                    int inrightBytesPerPixel = imageright.bytePerPixel;
                    int outBytesPerPixel = m_bytePerPixel;

                    int inleftStride = inputleft.Stride;
                    int inrightStride = inputright.Stride;
                    int outStride = m_stride;

                    // Every output row is visited. The right region's height only decides, for
                    // each row, whether the right part is filled.
                    for (y = 0; y < m_height; y++) {
                        xOut = yOut;
                        xInLeft = yInLeft;
                        xInRight = yInRight;

                        // Columns below regionleft.Width come from the left image and the rest
                        // from the right one. With region widths 40 and 60, output columns 0 to 39
                        // read left pixels 0 to 39 and columns 40 to 99 read right pixels 0 to 59.
                        // This works because xInRight restarts at the row start on every row and
                        // only advances in the right branch.
                        for (x = 0; x < m_width; x++) {
                            // left image
                            if (x < regionleft.Width) {
                                // Only the first three bytes of the input pixel are copied, so the
                                // fourth byte of a 32-bit input is passed over.
                                outputRGB[xOut + 0] = inleftRGB[xInLeft + 0];
                                outputRGB[xOut + 1] = inleftRGB[xInLeft + 1];
                                outputRGB[xOut + 2] = inleftRGB[xInLeft + 2];
                                xInLeft += inleftBytesPerPixel;

                                //right image
                            }
                            else if (y < regionright.Height) {
                                outputRGB[xOut + 0] = inrightRGB[xInRight + 0];
                                outputRGB[xOut + 1] = inrightRGB[xInRight + 1];
                                outputRGB[xOut + 2] = inrightRGB[xInRight + 2];
                                xInRight += inrightBytesPerPixel;

                            }
                            // The output cursor moves on in both cases, including for unwritten
                            // right-side pixels, so the columns stay aligned.
                            xOut += outBytesPerPixel;
                        }
                        yOut += outStride;
                        // The input row offsets advance on every row, even on rows the right
                        // branch no longer reads, so they always match output row y.
                        yInLeft += inleftStride;
                        yInRight += inrightStride;
                    }
                }

                imageright.bitmap.UnlockBits(inputright);
                imageleft.bitmap.UnlockBits(inputleft);

                m_bitmap.UnlockBits(output);
            }
            catch (Exception ex) {
                // Exceptions are shown in a message box and not rethrown. The constructor
                // therefore returns normally, and fields assigned before the failure keep their
                // values.
                MessageBox.Show("Exception in clsBMP(clsBMP imageleft, Rectangle regionleft, clsBMP imageright, Rectangle regionright): "
                    + ex.Message, "Error:");
            }
        }

        /// <summary>
        /// This last constructor takes two TORLATIX.Base.CS.clsBMP as inputs. The constructor calculates the even stitching of both images
        /// to know the optimal boundaries and therefore creates an larger image that contains every saved image-information of both images.
        /// </summary>
        /// <param name="imageleft">The left input image.</param> 
        /// <param name="imageright">The right input image.</param>
        /// <param name="translation">A PointF[height,width]. This matrix consists of vectors that provide information to guide correctly matching pixelpoints.</param>
        /// <param name="overlap">The overlapping width of both images in pixel.</param>
        /// <param name="notranslation">A flag to blend the overlap without using the translation</param>
        public unsafe clsBMP(clsBMP imageleft, clsBMP imageright, PointF[,] translation, int overlap, bool notranslation) {
            // The output height is taken from the left image alone, while later loops run over
            // imageright.height rows, so both inputs are expected to share a height. The width is
            // the two widths minus the overlap: 640 + 640 - 100 gives 1180 columns.
            m_height = imageleft.height; // = imageright.height
            m_width = imageleft.width + imageright.width - overlap;
            // The output reuses the left image's pixel format, so m_bytePerPixel and m_stride
            // follow that format.
            m_bitmap = new Bitmap(m_width, m_height, imageleft.bitmap.PixelFormat);

            m_aspectratio = (float)m_width / (float)m_height;
            m_bytePerPixel = Image.GetPixelFormatSize(m_bitmap.PixelFormat) / 8;
            m_histogram = new float[m_bytePerPixel, 256];
            m_histMin = new int[m_bytePerPixel];
            m_histMax = new int[m_bytePerPixel];
            m_histTop = new int[m_bytePerPixel];

            BitmapData output = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height),
                    ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            // Both inputs are locked read-only over their full area; only the output buffer is
            // written.
            BitmapData inputleft = imageleft.bitmap.LockBits(new Rectangle(0, 0, imageleft.width, imageleft.height), ImageLockMode.ReadOnly, imageleft.bitmap.PixelFormat);
            BitmapData inputright = imageright.bitmap.LockBits(new Rectangle(0, 0, imageright.width, imageright.height), ImageLockMode.ReadOnly, imageright.bitmap.PixelFormat);

            m_stride = output.Stride;
            int x, y, xOut, xInLeft, yInLeft, yOut, overlapWidth, imagesize;
            xInLeft = yInLeft = yOut = overlapWidth = 0;
            byte* outputRGB, inleftRGB, inrightRGB;
            float srcX, srcY, wx0, wx1, wy0, wy1, w00, w01, w10, w11;
            int x0, y0, x1, y1, outRed, outGreen, outBlue, leftRed, leftGreen, leftBlue, rightRed, rightGreen, rightBlue, pixCounter;
            IntPtr srcPtr = output.Scan0;

            outputRGB = (byte*)srcPtr.ToPointer();
            srcPtr = inputleft.Scan0;
            inleftRGB = (byte*)srcPtr.ToPointer();
            inrightRGB = (byte*)(void*)inputright.Scan0;

            //copy left image
            for (y = 0; y < imageleft.height; y++) {
                xOut = yOut;
                xInLeft = yInLeft;

                for (x = 0; x < imageleft.width; x++) {
                    outputRGB[xOut + 0] = inleftRGB[xInLeft + 0];
                    outputRGB[xOut + 1] = inleftRGB[xInLeft + 1];
                    outputRGB[xOut + 2] = inleftRGB[xInLeft + 2];
                    xOut += m_bytePerPixel;
                    xInLeft += imageleft.bytePerPixel;
                }
                yOut += m_stride;
                yInLeft += imageleft.stride;
            }

            // A PointF[height, width] array has height * width elements, so dividing by the output
            // height gives the field's column count. A 480-row field with 64 columns has Length
            // 30720 and yields 64.
            overlapWidth = translation.Length / m_height; // overlap in width
            // yOut now points at the first pixel of the last overlapWidth output columns in row 0,
            // and adding m_stride on each row keeps it at that column. The overlap pass writes
            // only these columns, so with 1180 output columns and a 64-column field it covers
            // columns 1116 to 1179.
            yOut = m_bytePerPixel * (m_width - overlapWidth);
            // imagesize is the byte length of the right image's pixel buffer. It is the length by
            // which offsets that run above or below the buffer are wrapped.
            imagesize = imageright.stride * imageright.height;
            srcX = 0;
            pixCounter = 0;

            for (y = 0; y < imageright.height; y++) {
                xOut = yOut;
                // pixCounter restarts at 0 on every row, so the translated fade starts over on
                // each row.
                pixCounter = 0;

                for (x = 0; x < overlapWidth; x++) {
                    // Without translation, the right image's pixel in the same row at column x is
                    // placed into the band. Here leftRed, leftGreen and leftBlue hold that right
                    // pixel.
                    if (notranslation) {
                        int inrightpixel = y * imageright.stride + x * imageright.bytePerPixel;

                        // These are the values currently in the output at this position, written
                        // by the left copy when the column lies inside the left image.
                        outRed = outputRGB[xOut + 0];
                        outGreen = outputRGB[xOut + 1];
                        outBlue = outputRGB[xOut + 2];

                        leftRed = inrightRGB[inrightpixel + 0];
                        leftGreen = inrightRGB[inrightpixel + 1];
                        leftBlue = inrightRGB[inrightpixel + 2];

                        // The first three band columns fade from the old output to the right pixel
                        // in quarter steps: the right pixel's share is 1/4, 1/2 and 3/4, then 1
                        // from column 3 on. For an old value of 200 and a new one of 100 this
                        // gives (600 + 100) >> 2 = 175, then (200 + 100) >> 1 = 150, then (200 +
                        // 300) >> 2 = 125. Sums stay at most 4 * 255 = 1020, so the shifted result
                        // always fits a byte.
                        if (x == 0) {
                            outputRGB[xOut + 0] = (byte)((outRed + outRed + outRed + leftRed) >> 2);
                            outputRGB[xOut + 1] = (byte)((outGreen + outGreen + outGreen + leftGreen) >> 2);
                            outputRGB[xOut + 2] = (byte)((outBlue + outBlue + outBlue + leftBlue) >> 2);
                        }
                        else if (x == 1) {
                            outputRGB[xOut + 0] = (byte)((outRed + leftRed) >> 1);
                            outputRGB[xOut + 1] = (byte)((outGreen + leftGreen) >> 1);
                            outputRGB[xOut + 2] = (byte)((outBlue + leftBlue) >> 1);
                        }
                        else if (x == 2) {
                            outputRGB[xOut + 0] = (byte)((outRed + leftRed + leftRed + leftRed) >> 2);
                            outputRGB[xOut + 1] = (byte)((outGreen + leftGreen + leftGreen + leftGreen) >> 2);
                            outputRGB[xOut + 2] = (byte)((outBlue + leftBlue + leftBlue + leftBlue) >> 2);
                        } else {
                            outputRGB[xOut + 0] = (byte)(leftRed);
                            outputRGB[xOut + 1] = (byte)(leftGreen);
                            outputRGB[xOut + 2] = (byte)(leftBlue);
                        }

                    }
                    else {
                        // translation[y, x] gives the position to sample in the right image for
                        // this band pixel. An X below -1 leaves the pixel as it is. An X from -1
                        // up to, but not including, 0 takes the branch below, and an X of 0 or
                        // more takes full bilinear sampling.
                        srcX = translation[y, x].X;
                        srcY = translation[y, x].Y;

                        // For X in [-1, 0), the sample mixes this output pixel itself with column
                        // 0 of right rows floor(srcY) and floor(srcY) + 1, using weights wx0, wx1
                        // * wy0 and wx1 * wy1, which add up to 1. With srcX = -0.25 and srcY =
                        // 10.5, wx1 is 0.75, so the output pixel gets 0.25 and rows 10 and 11 get
                        // 0.375 each.
                        if (srcX < 0 && srcX >= -1) { // if new translation

                            x1 = xOut;
                            // Row offsets outside the buffer are moved by one imagesize, so
                            // floor(srcY) = -1 maps to the last row and a row one past the end
                            // maps to row 0. An offset more than one image away is still moved
                            // only once.
                            y1 = (int)Math.Floor(srcY) * imageright.stride;
                            if (y1 < 0) {
                                y1 += imagesize;
                            }
                            else if (y1 >= imagesize) {
                                y1 -= imagesize;
                            }
                            y0 = y1 + imageright.stride;
                            if (y0 < 0) {
                                y0 += imagesize;
                            }
                            else if (y0 >= imagesize) {
                                y0 -= imagesize;
                            }
                            // x1 is this pixel's own output offset, which is zero only at the
                            // top-left output pixel; this branch leaves that pixel alone. When the
                            // branch writes, pixCounter becomes 1, so the next pixel with X of 0
                            // or more gets the 1:1 step.
                            if (x1 > 0 && y0 < imagesize) {
                                wx1 = srcX - (float)Math.Floor(srcX);
                                wx0 = 1.0f - wx1;
                                wy1 = srcY - (float)Math.Floor(srcY);
                                wy0 = 1.0f - wy1;

                                w00 = wx0;
                                w01 = wx1 * wy0;
                                w11 = wx1 * wy1;

                                outRed = outputRGB[xOut + 0];
                                outGreen = outputRGB[xOut + 1];
                                outBlue = outputRGB[xOut + 2];

                                // outputRGB[x1] is the pixel's own current value, so w00 keeps
                                // part of it inside the sample before the 3:1 mix below.
                                rightRed = (int)(w00 * outputRGB[x1] + w01 * inrightRGB[y1] + w11 * inrightRGB[y0]);
                                rightGreen = (int)(w00 * outputRGB[x1 + 1] + w01 * inrightRGB[y1 + 1] + w11 * inrightRGB[y0 + 1]);
                                rightBlue = (int)(w00 * outputRGB[x1 + 2] + w01 * inrightRGB[y1 + 2] + w11 * inrightRGB[y0 + 2]);

                                outputRGB[xOut + 0] = (byte)((outRed + outRed + outRed + rightRed) >> 2);
                                outputRGB[xOut + 1] = (byte)((outGreen + outGreen + outGreen + rightGreen) >> 2);
                                outputRGB[xOut + 2] = (byte)((outBlue + outBlue + outBlue + rightBlue) >> 2);
                                pixCounter = 1;
                            }
                        }
                        else if (srcX >= 0) {

                            // x1 is the byte offset of right pixel (floor(srcX), floor(srcY)). x0
                            // is the pixel to its right, y1 the one below and y0 the one below and
                            // to the right, each wrapped once into the buffer. The offsets are
                            // added without a column check, so the right neighbour of a row's last
                            // pixel lies in the bytes that follow it in the buffer.
                            x1 = (int)Math.Floor(srcY) * imageright.stride + (int)Math.Floor(srcX) * imageright.bytePerPixel;
                            if (x1 < 0) {
                                x1 += imagesize;
                            }
                            else if (x1 >= imagesize) {
                                x1 -= imagesize;
                            }
                            x0 = x1 + imageright.bytePerPixel;
                            if (x0 < 0) {
                                x0 += imagesize;
                            }
                            else if (x0 >= imagesize) {
                                x0 -= imagesize;
                            }
                            y1 = x1 + imageright.stride;
                            if (y1 < 0) {
                                y1 += imagesize;
                            }
                            else if (y1 >= imagesize) {
                                y1 -= imagesize;
                            }
                            y0 = y1 + imageright.bytePerPixel;
                            if (y0 < 0) {
                                y0 += imagesize;
                            }
                            else if (y0 >= imagesize) {
                                y0 -= imagesize;
                            }

                            wx1 = srcX - (float)Math.Floor(srcX);
                            wx0 = 1.0f - wx1;
                            wy1 = srcY - (float)Math.Floor(srcY);
                            wy0 = 1.0f - wy1;

                            // These are standard bilinear weights that sum to 1. For srcX = 5.25
                            // and srcY = 2.5, wx1 = 0.25 and wy1 = 0.5 give w00 = 0.375, w01 =
                            // 0.125, w10 = 0.375 and w11 = 0.125.
                            w00 = wx0 * wy0;
                            w01 = wx1 * wy0;
                            w10 = wx0 * wy1;
                            w11 = wx1 * wy1;

                            outRed = outputRGB[xOut + 0];
                            outGreen = outputRGB[xOut + 1];
                            outBlue = outputRGB[xOut + 2];

                            // The int cast truncates each weighted sum. Because the weights sum to
                            // 1, each result stays within 0 to 255.
                            rightRed = (int)(w00 * inrightRGB[x1] + w01 * inrightRGB[x0] + w10 * inrightRGB[y1] + w11 * inrightRGB[y0]);
                            rightGreen = (int)(w00 * inrightRGB[x1 + 1] + w01 * inrightRGB[x0 + 1] + w10 * inrightRGB[y1 + 1] + w11 * inrightRGB[y0 + 1]);
                            rightBlue = (int)(w00 * inrightRGB[x1 + 2] + w01 * inrightRGB[x0 + 2] + w10 * inrightRGB[y1 + 2] + w11 * inrightRGB[y0 + 2]);

                            // pixCounter steps the right sample's share through 1/4, 1/2 and 3/4
                            // on the first three pixels of a row that reach this case, then 1. A
                            // pixel handled by the X in [-1, 0) case sets pixCounter to 1 first,
                            // so the next pixel here starts at 1/2.
                            if (pixCounter == 0) {
                                outputRGB[xOut + 0] = (byte)((outRed + outRed + outRed + rightRed) >> 2);
                                outputRGB[xOut + 1] = (byte)((outGreen + outGreen + outGreen + rightGreen) >> 2);
                                outputRGB[xOut + 2] = (byte)((outBlue + outBlue + outBlue + rightBlue) >> 2);
                                pixCounter = 1;
                            }
                            else if (pixCounter == 1) {
                                outputRGB[xOut + 0] = (byte)((outRed + rightRed) >> 1);
                                outputRGB[xOut + 1] = (byte)((outGreen + rightGreen) >> 1);
                                outputRGB[xOut + 2] = (byte)((outBlue + rightBlue) >> 1);
                                pixCounter = 2;
                            }
                            else if (pixCounter == 2) {
                                outputRGB[xOut + 0] = (byte)((outRed + rightRed + rightRed + rightRed) >> 2);
                                outputRGB[xOut + 1] = (byte)((outGreen + rightGreen + rightGreen + rightGreen) >> 2);
                                outputRGB[xOut + 2] = (byte)((outBlue + rightBlue + rightBlue + rightBlue) >> 2);
                                pixCounter = 3;
                            }
                            else {
                                outputRGB[xOut + 0] = (byte)(rightRed);
                                outputRGB[xOut + 1] = (byte)(rightGreen);
                                outputRGB[xOut + 2] = (byte)(rightBlue);
                            }
                        }
                    }
                    // xOut advances for every band column, including columns no branch wrote.
                    xOut += m_bytePerPixel;
                }
                yOut += m_stride;
            }

            imageleft.bitmap.UnlockBits(inputleft);
            imageright.bitmap.UnlockBits(inputright);

            m_bitmap.UnlockBits(output);
        }
        #endregion

        /// <summary>
        /// Releases all resources used by the <CODE>TORLATIX.Base.CS.clsBMP</CODE>
        /// </summary>
        public void Dispose() {
            // Only the wrapped bitmap is released; the histogram arrays stay allocated.
            m_bitmap.Dispose();
        }

        //////////////////////////////
        // private functions
        //////////////////////////////

        // -------------------------------
        #region --- check function ---
        // -------------------------------

        private static bool CheckRegion(ref Rectangle region, int chkwidth, int chkheight) {
            // if region is completly outside image
            if (region.X >= chkwidth || region.Y >= chkheight || region.Width <= 0 || region.Height <= 0
                || region.X + region.Width <= 0 || region.Y + region.Height <= 0) {
                // A region is rejected when it is empty or lies entirely to the right of, below,
                // left of or above the 0..chkwidth by 0..chkheight area. A region that only
                // touches the edge from outside, such as one with X + Width = 0, counts as
                // outside.
                return false;
            }
            // What remains is the intersection with the image. The start is clamped into the image
            // and the end X + Width is clamped to at most chkwidth before the start is subtracted.
            // On a 100-wide image, X = -10 with Width = 30 becomes X = 0 with Width = 20, and X =
            // 90 with Width = 30 becomes X = 90 with Width = 10.
            int offsetX = clsMath.Clamp(region.X, 0, chkwidth - 1);
            int offsetY = clsMath.Clamp(region.Y, 0, chkheight - 1);

            region.Width = clsMath.Clamp(region.X + region.Width, 1, chkwidth) - offsetX;
            region.Height = clsMath.Clamp(region.Y + region.Height, 1, chkheight) - offsetY;

            // X and Y are written last because the width and height computed above need the
            // unclipped X and Y.
            region.X = offsetX;
            region.Y = offsetY;

            return true;
        }
        #endregion

        // -------------------------------
        #region --- edge detection ---
        // -------------------------------

        private bool EdgeMax(double iAngle, byte[] Grad, int i) {
            // Keeps a gradient value only if it is at least as large as both neighbours along the
            // direction given by iAngle, which is split into four 45-degree sectors. Near 0 or pi
            // the left and right neighbours are compared, near pi/4 the up-left and down-right
            // ones, near pi/2 the ones above and below, and otherwise the up-right and down-left
            // ones. Pi/4 (about 0.785) is below 3*pi/8 (about 1.178), so it takes the first
            // diagonal case. Grad must share this bitmap's stride and pixel size, and i must lie
            // at least one row and one pixel from every border.
            if ((iAngle <= Math.PI / 8) || (iAngle >= 7 * Math.PI / 8))
                return ((Grad[i] >= Grad[i - m_bytePerPixel]) && (Grad[i] >= Grad[i + m_bytePerPixel]));
            if (iAngle <= 3 * Math.PI / 8)
                return ((Grad[i] >= Grad[i - m_stride - m_bytePerPixel]) && (Grad[i] >= Grad[i + m_stride + m_bytePerPixel]));
            if (iAngle <= 5 * Math.PI / 8)
                return ((Grad[i] >= Grad[i - m_stride]) && (Grad[i] >= Grad[i + m_stride]));
            return ((Grad[i] >= Grad[i - m_stride + m_bytePerPixel]) && (Grad[i] >= Grad[i + m_stride - m_bytePerPixel]));
        }

        #endregion

        // -------------------------------
        #region --- histogram ---
        // -------------------------------

        /// <summary>
        /// The method <CODE>BuildHistogram</CODE> computes the color histograms of the objects bitmap.
        /// If the bitmap is a grey-image, only one histogram will be calculated.
        /// </summary>
        public unsafe void BuildHistogram() {
            int x, y, index;
            int pixels = m_width * m_height;
            float histMax = 0;

            // All bins are cleared, and min and max are set to -1 as an unset marker, so repeated
            // calls start fresh; top starts at 0.
            for (index = 0; index < 256; index++) {
                for (x = 0; x < m_bytePerPixel; x++) {
                    m_histogram[x, index] = 0;
                }
            }
            for (x = 0; x < m_bytePerPixel; x++) {
                m_histMin[x] = -1;
                m_histMax[x] = -1;
                m_histTop[x] = 0;
            }
            // The whole bitmap is locked and read row by row from each row's start, so the padding
            // bytes at the end of a stride are never counted.
            BitmapData data = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int offset = 0;

            unsafe {
                byte* rgb = (byte*)(data.Scan0.ToPointer());

                for (y = 0; y < m_height; y++) {
                    index = offset;
                    for (x = 0; x < m_width; x++) {
                        // Histogram j counts the j-th byte of every pixel in memory order, so a
                        // 24-bit image gives three histograms and an 8-bit image gives one.
                        for (int j = 0; j < m_bytePerPixel; j++) {
                            m_histogram[j, rgb[index++]]++;
                        }
                    }
                    offset += m_stride;
                }
            }
            m_bitmap.UnlockBits(data);

            //calculate relative frequency and the minimum, maximum and top of each histogram
            for (x = 0; x < m_bytePerPixel; x++) {
                // Counts become relative frequencies by dividing by width * height, so each
                // channel's bins add up to 1. For channel values 10, 10, 20 and 30, the bins
                // become 0.5, 0.25 and 0.25, with min 10, max 30 and top 10. Because the scan runs
                // upward, min is the first non-empty bin, max the last, and top the first bin
                // holding the largest share, since ties do not replace it.
                histMax = 0.0f;
                for (index = 0; index < 256; index++) {
                    if (m_histogram[x, index] > 0) {
                        m_histogram[x, index] /= pixels;
                        if (m_histMin[x] < 0) {
                            m_histMin[x] = index;
                        }
                        if (index > m_histMax[x]) {
                            m_histMax[x] = index;
                        }
                        if (m_histogram[x, index] > histMax) {
                            histMax = m_histogram[x, index];
                            m_histTop[x] = index;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// draw RGB( optimized for 24bppRGB) histogram
        /// </summary>
        public void DrawHistogram(Graphics g, int left, int top, int height) {
            Pen rpen = new Pen(Color.Red);
            Pen gpen = new Pen(Color.Green);
            Pen bpen = new Pen(Color.Blue);
            Pen blackpen = new Pen(Color.Black);
            int x, y;
            float histYMax = 0;

            // The scale comes from the tallest top bin over all channels, so BuildHistogram must
            // have run first; the tallest bin then reaches height - 2 pixels. With a largest share
            // of 0.05 and height 102, yFaktor is 100 / 0.05 = 2000, and a bin of 0.01 is drawn 20
            // pixels above the frame's bottom edge.
            for (int i = 0; i < m_bytePerPixel; i++) {
                if (m_histogram[i, m_histTop[i]] > histYMax) {
                    histYMax = m_histogram[i, m_histTop[i]];
                }
            }
            float yFaktor = (height - 2) / histYMax;

            g.DrawRectangle(blackpen, left, top, 256 + 1, height);
            // Each of the 256 bins is drawn at column left + 1 + i as a 2-pixel tick per channel.
            // Channels 0, 1 and 2 must all exist, so the method needs at least three bytes per
            // pixel.
            for (int i = 0; i <= 255; i++) {
                x = left + 1 + i;
                y = top + height - (int)(m_histogram[0, i] * yFaktor);
                g.DrawLine(rpen, x, y - 1, x, y);
                y = top + height - (int)(m_histogram[1, i] * yFaktor);
                g.DrawLine(gpen, x, y - 1, x, y);
                y = top + height - (int)(m_histogram[2, i] * yFaktor);
                g.DrawLine(bpen, x, y - 1, x, y);
            }
        }

        /// <summary>
        /// draw gray (only the first channel) histogram
        /// </summary>
        public void DrawHistogramGray(Graphics g, int left, int top, int height) {
            Pen whitpen = new Pen(Color.White);
            Pen blackpen = new Pen(Color.Black);
            Pen redpen = new Pen(Color.Red);
            int x, y;
            float histYMax = 0;

            // The scale is computed as in DrawHistogram, from the largest top bin over every
            // channel, although only channel 0 is drawn.
            for (int i = 0; i < m_bytePerPixel; i++) {
                if (m_histogram[i, m_histTop[i]] > histYMax) {
                    histYMax = m_histogram[i, m_histTop[i]];
                }
            }
            float yFaktor = (height - 2) / histYMax;

            g.DrawRectangle(blackpen, left, top, 256 + 1, height);
            // Each bin of channel 0 is a vertical line from y = height up to the scaled value, at
            // x = left + 1 + i.
            for (int i = 0; i <= 255; i++) {
                x = left + 1 + i;
                y = height - (int)(m_histogram[0, i] * yFaktor);
                g.DrawLine(blackpen, x, height, x, y);
            }
            // Nine short red ticks are drawn at x = 5, 10, ..., 45 between y = 0 and y = 5. Their
            // positions are fixed and do not depend on left or top.
            for (int i = 1; i < 10; i++) {
                g.DrawLine(redpen, 5 * i, 5, 5 * i, 0);
            }
        }

        #endregion

        // -------------------------------
        #region --- thresholding ---
        // -------------------------------

        private int MedianUpdate(int[] sorted, int oldValue, int newValue) {
            // Replaces one occurrence of oldValue with newValue in an ascending array, keeps the
            // array sorted by shifting entries one place, and returns the element at (Length - 1)
            // / 2, the lower middle for even lengths. oldValue must be in the array, since
            // BinarySearch returns a negative index when it is not found. With duplicates it may
            // pick any equal entry, which gives the same result because equal entries are
            // interchangeable.
            int halfIndex = (sorted.Length - 1) / 2;
            int median = sorted[halfIndex];

            if (oldValue == newValue) {
                return median;
            }

            int index = Array.BinarySearch(sorted, oldValue);
            int nIndex;

            // A larger new value moves right: entries after the old slot that are smaller than
            // newValue slide one place left, and newValue fills the gap. [1, 3, 5, 7, 9] with 3
            // replaced by 8 becomes [1, 5, 7, 8, 9] and returns 7.
            if (oldValue < newValue) {
                nIndex = sorted.Length;
                index++;
                for (; index < nIndex && sorted[index] < newValue;
                    index++) {
                    sorted[index - 1] = sorted[index];
                }
                sorted[index - 1] = newValue;
            }
            else {
                // A smaller new value moves left in the mirrored way: [1, 3, 5, 7, 9] with 7
                // replaced by 2 becomes [1, 2, 3, 5, 9] and returns 3.
                index--;
                for (; index >= 0 && sorted[index] > newValue;
                    index--) {
                    sorted[index + 1] = sorted[index];
                }
                sorted[index + 1] = newValue;
            }

            return sorted[halfIndex];
        }

        /// <summary>
        /// Maps one channel of a band of rows in the left quarter of the image to three levels:
        /// values below threshold1 become 0, values below threshold2 become 128, and the rest
        /// become 255. The band grows from a start row in both directions, one row down and one row
        /// up per step, for maxSearch + maxShift steps. calcBin computes the thresholds over
        /// exactly these pixels, so the start-row formula and cursor steps in both methods have to
        /// stay identical.
        /// </summary>
        private unsafe void BinarizeFilter(int lastOffset, int maxShift, int maxSearch, int cut, int threshold1, int threshold2, int channel) {

            BitmapData input = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height),
                    ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            int maxlast1 = maxShift;
            int maxoffset1 = maxSearch;
            int gray1 = threshold1;
            int gray2 = threshold2;
            int x, y, next1, minus1, next, minus;
            int imagesize = m_height * m_stride;
            int xs = m_width / 4;
            byte* inbitmap = (byte*)(input.Scan0.ToPointer());

            // The start row is moved up by maxShift, shifted by (cut - 6) twelfths of the height
            // and by lastOffset, then wrapped by the height. With height 480, maxShift 20, cut 8
            // and lastOffset 5, this gives 480 - 20 + 80 + 5 = 545, and 545 % 480 = 65, so next1
            // starts at row 65 and minus1 at row 64.
            y = ((m_height - maxShift + ((cut - 6) * m_height / 12)) + lastOffset) % m_height;
            next1 = y * m_stride;
            // minus1 is the row above the start, taken as the last row when the start is row 0.
            // channel then selects which byte of each pixel is changed.
            minus1 = (y == 0) ? ((m_height - 1) * m_stride) : (next1 - m_stride);
            next1 = next1 + channel;
            minus1 = minus1 + channel;
            for (y = 0; y < maxoffset1 + maxlast1; y++) {
                next = next1;
                minus = minus1;
                // Only m_width / 4 pixels per row are visited. Each step moves one whole pixel, so
                // only the chosen channel byte changes.
                for (x = 0; x < xs; x++) {
                    if (inbitmap[next] < gray1) {
                        inbitmap[next] = 0;
                    }
                    else if (inbitmap[next] < gray2) {
                        inbitmap[next] = 128;
                    }
                    else {
                        inbitmap[next] = 255;
                    }
                    if (inbitmap[minus] < gray1) {
                        inbitmap[minus] = 0;
                    }
                    else if (inbitmap[minus] < gray2) {
                        inbitmap[minus] = 128;
                    }
                    else {
                        inbitmap[minus] = 255;
                    }
                    next += m_bytePerPixel;
                    minus += m_bytePerPixel;
                }
                // Both cursors wrap around the image: moving down past the last row returns to row
                // 0, and moving up past row 0 returns to the last row. Because imagesize is height
                // * stride, the channel offset survives the wrap.
                next1 += m_stride;
                if (next1 >= imagesize) {
                    next1 -= imagesize;
                }
                minus1 -= m_stride;
                if (minus1 < 0) {
                    minus1 += imagesize;
                }
            }

            m_bitmap.UnlockBits(input);
        }

        /// <summary>
        /// Counts one channel over the same band and quarter width that BinarizeFilter changes,
        /// scores the histogram's peaks, and picks the three best-scored bins. Thresholds derived
        /// from them are handed to BinarizeFilter, which then rewrites the band.
        /// </summary>
        private unsafe void calcBin(int lastOffset, int maxShift, int maxSearch, int cut, int channel) {
            int lastOffset1 = lastOffset;
            int maxlast1 = maxShift;
            int maxoffset1 = maxSearch;
            int cut1 = cut;
            int channel1 = channel;

            int x1 = m_width / 4;
            int x, y, next, minus;
            int imagesize = m_height * m_stride;

            int[] histogram = new int[256];
            int[] funct = new int[256];
            int i, j;

            BitmapData input = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height),
                    ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
            int offset1;
            int offset;
            IntPtr srcPtr = input.Scan0;
            unsafe {
                byte* rgb = (byte*)srcPtr.ToPointer();

                // The start row and cursor set-up match BinarizeFilter. Each step counts one pixel
                // from the row moving down and one from the row moving up, so the histogram holds
                // 2 * (maxSearch + maxShift) * (m_width / 4) samples.
                y = ((m_height - maxlast1 + (cut1 - 6) * m_height / 12) + lastOffset1) % m_height;
                offset1 = y * m_stride;
                if (y == 0) {
                    offset = (m_height - 1) * m_stride;
                }
                else {
                    offset = offset1 - m_stride;
                }
                offset1 += channel1;
                offset += channel1;
                y = 0;
                for (; y < maxoffset1 + maxlast1; ++y) {
                    next = offset1;
                    minus = offset;
                    x = 0;
                    for (; x < x1; ++x) {
                        ++histogram[rgb[next]];
                        ++histogram[rgb[minus]];
                        next += m_bytePerPixel;
                        minus += m_bytePerPixel;
                    }
                    offset1 += m_stride;
                    if (offset1 >= imagesize) {
                        offset1 = offset1 - imagesize;
                    }
                    offset -= m_stride;
                    if (offset < 0) {
                        offset = offset + imagesize;
                    }
                }
                // computation of function
                i = 1;
                // funct[0] is the first index from 1 upwards whose count reaches histogram[0], or
                // 256 when none does; this is also the distance from bin 0 to that index.
                for (; i < 256 && histogram[i] < histogram[0]; ++i) { }
                funct[0] = i;
                j = 1;
                for (; j < 255; ++j) {
                    // Each interior bin that is strictly higher than both neighbours scores the
                    // smaller of two run lengths: how many bins to its left, and how many to its
                    // right, are lower than it before a bin of equal or greater count, or the end,
                    // is met. With counts 90, 10, 20, 30 at bins 96 to 99, 80 at bin 100, and 70,
                    // 95 at bins 101 and 102, the left run is 3 and the right run is 1, so
                    // funct[100] is 1. All other bins score 0.
                    if (histogram[j] > histogram[j + 1]
                            && histogram[j] > histogram[j - 1]) {
                        i = 1;
                        int offset2 = 0;
                        int next2 = 0;
                        for (; i <= j && histogram[j - i] < histogram[j]; ++i) {
                            offset2++;
                        }
                        i = 1;
                        for (; i + j < 256 && histogram[j + i] < histogram[j];
                                ++i) {
                            next2++;
                        }
                        funct[j] = Math.Min(offset2, next2);
                    }
                    else {
                        funct[j] = 0;
                    }
                }
                // funct[255] is set to the highest index below 255 whose count reaches
                // histogram[255], or -1 when none does.
                i = 254;
                for (; i >= 0 && histogram[i] < histogram[255]; i--) { }
                funct[255] = i;
            }
            m_bitmap.UnlockBits(input);

            // evaluation of local maxima and thresholding
            int[] tops = new int[3];

            // The three best-scored bins are picked in turn, and each score is zeroed after it is
            // found, before the next search. posOfMax here scans indices 0 to 254 and keeps the
            // lowest index on ties. Sorting then puts the picks in ascending bin order.
            tops[0] = posOfMax(funct, 256);
            funct[tops[0]] = 0;
            tops[1] = posOfMax(funct, 256);
            funct[tops[1]] = 0;
            tops[2] = posOfMax(funct, 256);
            funct[tops[2]] = 0;
            Array.Sort(tops);
            // x comes from posOfMin over the range from tops[0] to tops[1], and y from the range
            // tops[1] to tops[2]. They are passed as threshold1 and threshold2 together with the
            // original band arguments.
            x = posOfMin(funct, tops[0], tops[1]);
            y = posOfMin(funct, tops[1], tops[2]);

            BinarizeFilter(lastOffset, maxShift, maxSearch, cut, x, y, channel);
        }

        /// <summary>
        /// Orders start and stop, then scans arr[start + 1] to arr[stop - 1] for a value strictly
        /// larger than arr[start]. pos starts at 0, so 0 is returned when no later entry in the
        /// range exceeds arr[start]; otherwise the first position of the largest value is returned.
        /// </summary>
        private int posOfMax(int[] arr, int start, int stop) {
            int swap;
            int pos = 0;

            if (start > stop) {
                swap = start;
                start = stop;
                stop = swap;
            }

            int max = arr[start];

            for (swap = start + 1; swap < stop; swap++) {
                if (arr[swap] > max) {
                    pos = swap;
                    max = arr[swap];
                }
            }

            return pos;
        }

        /// <summary>
        /// Orders the bounds and returns the first position of the smallest value in arr[start] to
        /// arr[stop - 1], with start itself as the fallback. stop is excluded, equal values keep
        /// the earlier position, and when start equals stop the result is start.
        /// </summary>
        private int posOfMin(int[] arr, int start, int stop) {
            int swap;

            if (start > stop) {
                swap = start;
                start = stop;
                stop = swap;
            }
            int pos = start;
            int min = arr[start];

            for (swap = start + 1; swap < stop; swap++) {
                if (arr[swap] < min) {
                    pos = swap;
                    min = arr[swap];
                }
            }

            return pos;
        }

        /// <summary>
        /// Returns the first position of the smallest of arr[0] to arr[len - 2]. The loop bound is
        /// len - 1, so the last element is not compared, and a len of 1 or less returns 0.
        /// </summary>
        private int posOfMin(int[] arr, int len) {
            int i;
            int pos = 0;
            int min = arr[0];

            for (i = 1; i < len - 1; i++) {
                if (arr[i] < min) {
                    pos = i;
                    min = arr[i];
                }
            }

            return pos;
        }

        /// <summary>
        /// Returns the first position of the largest of arr[0] to arr[len - 2], using the same
        /// bound as the minimum search, so a len of 1 or less returns 0.
        /// </summary>
        private int posOfMax(int[] arr, int len) {
            int i;
            int pos = 0;
            int max = arr[0];

            for (i = 1; i < len - 1; i++) {
                if (arr[i] > max) {
                    pos = i;
                    max = arr[i];
                }
            }

            return pos;
        }

        /// <summary>
        /// Adds arr[0] to arr[len - 1] in int arithmetic; a len of 0 or less returns 0.
        /// </summary>
        private int total(int[] arr, int len) {
            int i;
            int total = 0;

            for (i = 0; i < len; i++) {
                total = total + arr[i];
            }
            return total;

        }

        #endregion

        // -------------------------------
        #region --- blending ---
        // -------------------------------

        /// <summary>
        /// blends the given image in this instance at the overlap, so that no seams will vissible
        /// </summary>
        /// <param name="imageright"></param>
        /// <param name="opticalFlowField"></param>
        /// <param name="overlap"></param>
        /// <param name="notranslation"></param>
        /// <param name="actualwidth"></param>
        /// <returns>calculated end offset of the blended image</returns>
        public unsafe int BlendImage(clsBMP imageright, PointF[,] opticalFlowField, int overlap, bool notranslation, int actualwidth) {
            // normparam is the widest fade, in band columns, from the current pixels to the right
            // image. It is narrowed below to what the band allows.
            int normparam = 30;
            int imageRightWidth = imageright.width;
            int imageRightHeight = imageright.height;
            int imageRightBytePerPixel = imageright.bytePerPixel;
            int imageRightStride = imageright.stride;
            // The flow field's column count is the band width, taken as Length divided by the
            // right image's height: a field of 480 rows and 64 columns gives 64.
            int imageRightOverlap = opticalFlowField.Length / imageRightHeight;
            int imageRightScanSize = imageRightStride * imageRightHeight;
            int offsetBegin;

            // offsetBegin is the column just past the band and is also the return value. With
            // actualwidth 600, a right image 640 wide and overlap 100 it is 1140, and for a
            // 64-column field the band covers columns 1076 to 1139.
            offsetBegin = actualwidth + imageRightWidth - overlap;

            // The whole image is locked and leftRGB starts at the overlap band's first pixel, so
            // rows are m_stride apart. The band must lie inside this bitmap, and imageRightHeight
            // rows are processed.
            BitmapData leftData = m_bitmap.LockBits(
                new Rectangle(0, 0, m_width, m_height),
                ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            BitmapData rightData = imageright.bitmap.LockBits(
                new Rectangle(0, 0, imageRightWidth, imageRightHeight),
                ImageLockMode.ReadOnly, imageright.bitmap.PixelFormat);

            byte* leftRGB, rightRGB;
            int xout = 0;
            float x, y;
            int ix, iy, index;
            int rightPix, rightPixNext, rightPixY0, rightPixY1, rightPixRowOffsetY0, rightPixRowOffsetY1;
            int rightRed, rightGreen, rightBlue;
            double w00, w01, w10, w11, wx1, wx0, wy1, wy0;
            double normalize, normalizeScalar;
            int translations = 0;

            // Finds, over all rows, the largest column index at which a row first has a flow X
            // above 0; setting x to imageRightOverlap ends the inner loop at that first column.
            // Rows whose first positive X lies at columns 4 and 7 give translations = 7. An X of
            // exactly 0 does not count.
            for (y = 0; y < imageRightHeight; y++) {
                for (x = 0; x < imageRightOverlap; x++) {
                    if (opticalFlowField[(int)y, (int)x].X > 0) {
                        if (x > translations) {
                            translations = (int)x;
                        }
                        x = imageRightOverlap;
                    }
                }
            }
            if (notranslation) {
                // The fade can be no wider than the
                // overlap, or than the part of the overlap after the first translated column.
                normparam = Math.Min(normparam, imageRightOverlap);
            }
            else {
                // For a 64-column band with translations = 7 this is min(30, 57) = 30; with
                // translations = 50 it drops to 14.
                normparam = Math.Min(normparam, imageRightOverlap - translations);
            }


            //work with pointers
            leftRGB = (byte*)(void*)leftData.Scan0 + (offsetBegin - imageRightOverlap) * m_bytePerPixel;
            // rightRGB starts at the right image's first pixel, so band column ix is matched with
            // right column ix, or with the position the flow field gives.
            rightRGB = (byte*)(void*)rightData.Scan0;
            int leftRedOld, leftGreenOld, leftBlueOld;
            int rightRedNew, rightGreenNew, rightBlueNew;

            // Without a flow field, each band pixel in row iy and column ix is mixed with right
            // pixel (ix, iy).
            if (notranslation) {

                for (iy = 0; iy < imageRightHeight; iy++) {
                    index = xout;

                    for (ix = 0; ix < imageRightOverlap; ix++) {
                        int rightPixel = iy * imageRightStride + ix * imageRightBytePerPixel;

                        leftRedOld = leftRGB[index + 0];
                        leftGreenOld = leftRGB[index + 1];
                        leftBlueOld = leftRGB[index + 2];

                        rightRedNew = rightRGB[rightPixel + 0];
                        rightGreenNew = rightRGB[rightPixel + 1];
                        rightBlueNew = rightRGB[rightPixel + 2];

                        // For ix up to normparam, the right pixel's share is (ix + 1) / (normparam
                        // + 1), rising linearly: with normparam 30 it is 1/31 at ix 0, 16/31 at ix
                        // 15 and exactly 1 at ix 30. Later columns take the right pixel alone. The
                        // byte cast truncates the mixed value, which never exceeds the larger
                        // input.
                        if (ix <= normparam) {
                            normalize = (ix + 1) / (normparam + 1.0f);
                            normalizeScalar = 1.0f - normalize;
                            leftRGB[index + 0] = (byte)(normalizeScalar * leftRedOld + normalize * rightRedNew);
                            leftRGB[index + 1] = (byte)(normalizeScalar * leftGreenOld + normalize * rightGreenNew);
                            leftRGB[index + 2] = (byte)(normalizeScalar * leftBlueOld + normalize * rightBlueNew);
                        }
                        else {

                            leftRGB[index + 0] = (byte)(rightRedNew);
                            leftRGB[index + 1] = (byte)(rightGreenNew);
                            leftRGB[index + 2] = (byte)(rightBlueNew);
                        }
                        index += m_bytePerPixel;
                    }
                    xout += m_stride;
                }
            }
            else {
                for (iy = 0; iy < imageRightHeight; iy++) {
                    index = xout;
                    // translations is reused on each row as the number of pixels mixed so far,
                    // which sets the step of the fade.
                    translations = 0;

                    for (ix = 0; ix < imageRightOverlap; ix++) {
                        x = opticalFlowField[iy, ix].X;
                        y = opticalFlowField[iy, ix].Y;

                        // For X in [-1, 0), the sample combines this band pixel with column 0 of
                        // right rows floor(y) and floor(y) + 1, weighted wx0, wx1 * wy0 and wx1 *
                        // wy1, which sum to 1. rightPix here is the band offset index, zero only
                        // at the band's first pixel in row 0, which this case leaves unchanged. An
                        // X below -1 matches neither case, so that pixel keeps its current value.
                        if (x < 0 && x >= -1) {

                            rightPix = index;
                            rightPixRowOffsetY0 = (int)(Math.Floor(y)) * imageRightStride;

                            if (rightPixRowOffsetY0 < 0) {
                                rightPixRowOffsetY0 = rightPixRowOffsetY0 + imageRightScanSize;
                            }
                            else if (rightPixRowOffsetY0 >= imageRightScanSize) {
                                rightPixRowOffsetY0 = rightPixRowOffsetY0 - imageRightScanSize;
                            }
                            rightPixRowOffsetY1 = rightPixRowOffsetY0 + imageRightStride;
                            if (rightPixRowOffsetY1 < 0) {
                                rightPixRowOffsetY1 = rightPixRowOffsetY1 + imageRightScanSize;
                            }
                            else if (rightPixRowOffsetY1 >= imageRightScanSize) {
                                rightPixRowOffsetY1 = rightPixRowOffsetY1 - imageRightScanSize;
                            }

                            if (rightPix > 0 && rightPixRowOffsetY1 < imageRightScanSize) {
                                wx1 = x - Math.Floor(x);
                                wx0 = 1.0 - wx1;
                                wy1 = y - Math.Floor(y);
                                wy0 = 1.0 - wy1;

                                w00 = wx0;
                                w01 = wy0 * wx1;
                                w11 = wx1 * wy1;

                                leftRedOld = leftRGB[index + 0];
                                leftGreenOld = leftRGB[index + 1];
                                leftBlueOld = leftRGB[index + 2];

                                rightRed = (int)(w00 * leftRGB[rightPix + 0] + w01 * rightRGB[rightPixRowOffsetY0] + w11 * rightRGB[rightPixRowOffsetY1]);
                                rightGreen = (int)(w00 * leftRGB[rightPix + 1] + w01 * rightRGB[rightPixRowOffsetY0 + 1] + w11 * rightRGB[rightPixRowOffsetY1 + 1]);
                                rightBlue = (int)(w00 * leftRGB[rightPix + 2] + w01 * rightRGB[rightPixRowOffsetY0 + 2] + w11 * rightRGB[rightPixRowOffsetY1 + 2]);

                                // The n-th pixel mixed in a row, counting from 1, takes n /
                                // (normparam + 1) of the sample.
                                normalize = (translations + 1) / (normparam + 1.0f);
                                normalizeScalar = 1.0 - normalize;
                                leftRGB[index + 0] = (byte)(normalizeScalar * leftRedOld + normalize * rightRed);
                                leftRGB[index + 1] = (byte)(normalizeScalar * leftGreenOld + normalize * rightGreen);
                                leftRGB[index + 2] = (byte)(normalizeScalar * leftBlueOld + normalize * rightBlue);

                                ++translations;
                            }
                        }
                        else if (x >= 0) {

                            // For X of 0 or more, a 2x2 neighbourhood of the right image at
                            // (floor(x), floor(y)) is read: rightPix, the next pixel, the pixel
                            // below and the one below and to the right. Each offset is wrapped
                            // once by the scan size, so a row index of -1 reads the last row; the
                            // offsets are added without a column check.
                            rightPix = (int)(Math.Floor(y)) * imageRightStride + (int)(Math.Floor(x)) * imageRightBytePerPixel;
                            if (rightPix < 0) {
                                rightPix = rightPix + imageRightScanSize;
                            }
                            else if (rightPix >= imageRightScanSize) {
                                rightPix = rightPix - imageRightScanSize;
                            }
                            rightPixNext = rightPix + imageRightBytePerPixel;
                            if (rightPixNext < 0) {
                                rightPixNext = rightPixNext + imageRightScanSize;
                            }
                            else if (rightPixNext >= imageRightScanSize) {
                                rightPixNext = rightPixNext - imageRightScanSize;
                            }

                            rightPixY0 = rightPix + imageRightStride;
                            if (rightPixY0 < 0) {
                                rightPixY0 = rightPixY0 + imageRightScanSize;
                            }
                            else if (rightPixY0 >= imageRightScanSize) {
                                rightPixY0 = rightPixY0 - imageRightScanSize;
                            }

                            rightPixY1 = rightPixY0 + imageRightBytePerPixel;
                            if (rightPixY1 < 0) {
                                rightPixY1 = rightPixY1 + imageRightScanSize;
                            }
                            else if (rightPixY1 >= imageRightScanSize) {
                                rightPixY1 = rightPixY1 - imageRightScanSize;
                            }

                            wx1 = x - Math.Floor(x);
                            wx0 = 1.0 - wx1;
                            wy1 = y - Math.Floor(y);
                            wy0 = 1.0 - wy1;

                            // These are bilinear weights summing to 1: x = 3.25 and y = 7.5 give
                            // w00 = 0.375, w01 = 0.125, w10 = 0.375 and w11 = 0.125.
                            w00 = wx0 * wy0;
                            w01 = wy0 * wx1;
                            w10 = wx0 * wy1;
                            w11 = wx1 * wy1;

                            leftRedOld = leftRGB[index + 0];
                            leftGreenOld = leftRGB[index + 1];
                            leftBlueOld = leftRGB[index + 2];

                            rightRed = (int)(w00 * rightRGB[rightPix + 0] + w01 * rightRGB[rightPixNext + 0] + w10 * rightRGB[rightPixY0 + 0] + w11 * rightRGB[rightPixY1 + 0]);
                            rightGreen = (int)(w00 * rightRGB[rightPix + 1] + w01 * rightRGB[rightPixNext + 1] + w10 * rightRGB[rightPixY0 + 1] + w11 * rightRGB[rightPixY1 + 1]);
                            rightBlue = (int)(w00 * rightRGB[rightPix + 2] + w01 * rightRGB[rightPixNext + 2] + w10 * rightRGB[rightPixY0 + 2] + w11 * rightRGB[rightPixY1 + 2]);

                            // While the row has mixed at most normparam pixels, the sample is
                            // faded in on the same linear ramp. After that it replaces the pixel
                            // outright, and translations stops growing.
                            if (translations <= normparam) {
                                normalize = (translations + 1) / (normparam + 1.0f);
                                normalizeScalar = 1.0 - normalize;
                                leftRGB[index + 0] = (byte)(normalizeScalar * leftRedOld + normalize * rightRed);
                                leftRGB[index + 1] = (byte)(normalizeScalar * leftGreenOld + normalize * rightGreen);
                                leftRGB[index + 2] = (byte)(normalizeScalar * leftBlueOld + normalize * rightBlue);
                                ++translations;
                            }
                            else {
                                leftRGB[index + 0] = (byte)(rightRed);
                                leftRGB[index + 1] = (byte)(rightGreen);
                                leftRGB[index + 2] = (byte)(rightBlue);
                            }
                        }

                        // index advances for every column, including pixels that no case wrote.
                        index += m_bytePerPixel;
                    }
                    xout += m_stride;
                }
            }
            m_bitmap.UnlockBits(leftData);
            imageright.bitmap.UnlockBits(rightData);

            // The value returned is the offsetBegin computed before any blending and does not
            // depend on the pixels.
            return offsetBegin;
        }
        #endregion

        /// <summary>
        /// Copy image
        /// </summary>
        /// <param name="imageright">image to be copied</param>
        public void FillImage(clsBMP imageright) {
            // The whole source is copied to the top-left corner. This bitmap keeps its size, so a
            // larger source is cut by the clipping in the general overload.
            FillImage(imageright, new Rectangle(0, 0, imageright.width, imageright.height), 0, 0);
        }

        /// <summary>
        /// Copy part of the image
        /// </summary>
        /// <param name="imageright">image to be copied</param>
        /// <param name="region">region to be copied</param>
        public void FillImage(clsBMP imageright, Rectangle region) {
            // The region is placed at (0, 0) of this bitmap.
            FillImage(imageright, region, 0, 0);
        }

        /// <summary>
        /// copy part of the image to the given destination position
        /// </summary>
        /// <param name="srcImage">image to be copied</param>
        /// <param name="srcregion">region to be copied</param>
        /// <param name="destX">destination x position</param>
        /// <param name="destY">destination y position</param>
        public unsafe void FillImage(clsBMP srcImage, Rectangle srcregion, int destX, int destY) {
            // The source region is clipped to the source image first. If none of it lies inside,
            // the method returns without changing anything.
            if (!CheckRegion(ref srcregion, srcImage.width, srcImage.height)) {
                return; // There is nothing to copy...;
            }
            // The target rectangle has the clipped source size and is then clipped to this bitmap.
            // A 100x100 source placed at (80, 0) in a 120x50 bitmap yields a 40x50 target.
            Rectangle destRegion = new Rectangle(destX, destY, srcregion.Width, srcregion.Height);

            if (!CheckRegion(ref destRegion, m_width, m_height)) {
                return; // We are trying to write outside'a the bitmap...;
            }

            // When USEIPP is set, the copy is handed to clsIPP.FillImage with the clipped source
            // region and target position, and the pointer copy in the else branch does not run.
            if (USEIPP) {
                clsIPP.FillImage(srcImage.bitmap, m_bitmap, srcregion, destRegion.X, destRegion.Y);
            }
            else {
                // The source region shrinks to the clipped target size but keeps its X and Y, so
                // the copied block is the top-left part of the clipped source region. In the
                // example above, source columns 0 to 39 and rows 0 to 49 go to columns 80 to 119.
                srcregion.Width = destRegion.Width;
                srcregion.Height = destRegion.Height;
                int srcBytePerPixel = srcImage.bytePerPixel;
                int srcStride = srcImage.stride;
                int height = srcregion.Height;
                int width = srcregion.Width;
                int x, y, index, outindex;
                BitmapData output = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                BitmapData inimage = srcImage.bitmap.LockBits(new Rectangle(0, 0, srcImage.width, srcImage.height), ImageLockMode.ReadOnly, srcImage.bitmap.PixelFormat);
                int outoffset = 0;
                int inoffset = 0;
                unsafe {
                    // Both cursors start at their region's first pixel, using each bitmap's
                    // stride, and each steps by its own pixel size, so a 32-bit source can feed a
                    // 24-bit target. Only three bytes per pixel are copied.
                    byte* outRGB = (byte*)(void*)output.Scan0 + destRegion.Y * output.Stride + destRegion.X * m_bytePerPixel;
                    byte* inRGB = (byte*)(void*)inimage.Scan0 + srcregion.Y * inimage.Stride + srcregion.X * srcBytePerPixel;

                    for (y = 0; y < height; y++) {
                        outindex = outoffset;
                        index = inoffset;
                        for (x = 0; x < width; x++) {
                            outRGB[outindex + 0] = inRGB[index + 0];
                            outRGB[outindex + 1] = inRGB[index + 1];
                            outRGB[outindex + 2] = inRGB[index + 2];
                            outindex += m_bytePerPixel;
                            index += srcBytePerPixel;
                        }
                        outoffset += output.Stride;
                        inoffset += inimage.Stride;
                    }
                }
                srcImage.bitmap.UnlockBits(inimage);
                m_bitmap.UnlockBits(output);
            }
        }
    }
}
