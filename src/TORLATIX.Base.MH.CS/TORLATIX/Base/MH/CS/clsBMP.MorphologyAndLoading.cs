/*
 * Runs image operations on the wrapped GDI+ bitmap m_bitmap: Sobel-based edge thinning, reading
 * and offsetting per-channel brightness, YCbCr conversion, anisotropic diffusion, grey-level
 * morphology and file loading. Many methods branch on the static USEIPP flag. When it is set they
 * hand the whole bitmap to clsIPP; otherwise they lock the bitmap with LockBits and walk raw bytes
 * row by row using m_stride and m_bytePerPixel. The byte walks touch only the first three bytes of
 * each pixel, so a fourth byte in 32-bit formats is left as it is. Init clears USEIPP on Windows
 * Vista before initialising clsIPP, and DoMorphology builds a structure element and dispatches to
 * the private Erode, Dilate, Open and Close.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
namespace TORLATIX.Base.MH.CS;

public partial class clsBMP : IDisposable
{
    /// <summary>
    /// Non-maximum Suppression
    /// </summary>
    /// <param name="region">target region</param>
    /// <remarks>
    /// </remarks>
    public unsafe void NonMaxSuppression(Rectangle region, bool xGrad, bool yGrad)
    {
        // CheckRegion receives region by ref and may adjust it; when it returns false the image is
        // left untouched.
        if (CheckRegion(ref region, m_width, m_height))
        {
            // The i loop walks rows, bounded by region.Height, and the j loop walks columns,
            // bounded by region.Width, whatever the X and Y in the names suggest.
            int startX = 1, endX = region.Height - 1, startY = 1, endY = region.Width - 1;
            int i, j;
            int index = 0;

            int gradX = 0, gradY = 0, grad;

            // These buffers use the same byte offset as ptr, measured from the region's top-left
            // pixel, so sizing them to the whole bitmap covers any region inside it.
            int[] bufGradX = new int[m_height * m_stride];
            int[] bufGradY = new int[m_height * m_stride];
            byte[] buf = new byte[m_height * m_stride];
            // Neighbour byte offsets in a 3x3 grid: entries 0-2 are the next row (left, centre,
            // right), 3-5 the same row and 6-8 the previous row, because adding m_stride moves one
            // row on in memory.
            int[] arr = { -m_bytePerPixel + m_stride, m_stride, m_bytePerPixel + m_stride,
                            -m_bytePerPixel         , 0       , m_bytePerPixel          ,
                            -m_bytePerPixel - m_stride, -m_stride, m_bytePerPixel - m_stride };

            BitmapData Datap = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);

            // Starts one pixel in from the region's corner so every neighbour offset in arr stays
            // inside the region.
            int offset = startX * m_stride + startY * m_bytePerPixel;
            byte* ptr = (byte*)Datap.Scan0.ToPointer() + region.Y * m_stride + region.X * m_bytePerPixel;

            for (i = startX; i < endX; ++i)
            {
                index = offset;
                for (j = startY; j < endY; ++j)
                {
                    if (xGrad)
                    {
                        // Sobel weights 1-2-1 on the left column minus the right column, reading
                        // only the first byte of each pixel. Example: a left column of 10,10,10
                        // and a right column of 40,40,40 give 40 - 160 = -120.
                        gradX += (ptr[index + arr[0]] + (ptr[index + arr[3]] << 1) + ptr[index + arr[6]]) -
                                 (ptr[index + arr[2]] + (ptr[index + arr[5]] << 1) + ptr[index + arr[8]]);
                    }
                    if (yGrad)
                    {
                        // The same 1-2-1 weights on the next row minus the previous row. When a
                        // flag is false its gradient stays 0, so the magnitude comes from the
                        // other axis alone.
                        gradY += (ptr[index + arr[0]] + (ptr[index + arr[1]] << 1) + ptr[index + arr[2]]) -
                                 (ptr[index + arr[6]] + (ptr[index + arr[7]] << 1) + ptr[index + arr[8]]);
                    }
                    // Example: gradX -120 and gradY 0 give 120; gradX 300 and gradY 400 give 500,
                    // which is cut to 255.
                    grad = (int)Math.Sqrt(gradX * gradX + gradY * gradY);
                    if (grad > 255) { grad = 255; }

                    // The signed gradients are kept whole, so the direction in the second pass
                    // is taken from these full values.
                    bufGradX[index] = gradX;
                    bufGradY[index] = gradY;
                    buf[index] = (byte)grad;

                    // Both sums are built with +=, so they must be cleared before the next pixel.
                    gradX = gradY = 0;
                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }


            offset = startX * m_stride + startY * m_bytePerPixel;
            for (i = startX; i < endX; ++i)
            {
                index = offset;
                for (j = startY; j < endY; ++j)
                {
                    //// 最大値なら出力.最大値でなければ黒を出力
                    double arg = Math.Atan2(bufGradY[index], bufGradX[index]);
                    // Adding π folds the angle into 0..π, so opposite gradients share one
                    // direction. For example, gradX -10 and gradY -10 give -3π/4, which becomes
                    // π/4, the same as gradX 10 and gradY 10.
                    if (arg < 0) { arg += Math.PI; }
                    // Kept pixels get the buffered magnitude in all three bytes and the others get
                    // 0; the outermost rows and columns of the region are never written.
                    if (EdgeMax(arg, buf, index))
                    {
                        ptr[index] = ptr[index + 1] = ptr[index + 2] = buf[index];
                    }
                    else
                    {
                        ptr[index] = ptr[index + 1] = ptr[index + 2] = 0;
                    }

                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }

            this.m_bitmap.UnlockBits(Datap);
        }
    }


    /// <summary>
    /// ChangeBrightness
    /// </summary>
    /// <param name="offset">offset[height, width, 3]</param>
    /// <remarks>
    /// </remarks>
    public unsafe void ChangeBrightness(float[,,] offset)
    {
        // Adds offset[row, column, channel] to the first three bytes of every pixel in the bitmap,
        // so offset must be at least [m_height, m_width, 3], the layout GetBrightness returns.
        int j, i;
        int pixel = 0;
        BitmapData Datap = this.m_bitmap.LockBits(
            new Rectangle(0, 0, this.m_width, this.m_height),
            ImageLockMode.ReadWrite,
            this.m_bitmap.PixelFormat);

        int offsetX = 0;
        byte* ptr = (byte*)Datap.Scan0.ToPointer();

        for (i = 0; i < this.m_height; i++)
        {
            pixel = offsetX;
            for (j = 0; j < this.m_width; j++)
            {
                // The float is truncated toward zero before it is added, so 2.7 adds 2 and -2.7
                // subtracts 2; the sum then passes through clsMath.ByteClamp before it is stored.
                ptr[pixel] = clsMath.ByteClamp(ptr[pixel] + (int)offset[i, j, 0]);
                ptr[pixel + 1] = clsMath.ByteClamp(ptr[pixel + 1] + (int)offset[i, j, 1]);
                ptr[pixel + 2] = clsMath.ByteClamp(ptr[pixel + 2] + (int)offset[i, j, 2]);
                pixel += this.m_bytePerPixel;
            }
            offsetX += this.m_stride;
        }

        this.m_bitmap.UnlockBits(Datap);
    }


    /// <summary>
    /// GetBrightness
    /// </summary>
    /// <remarks>
    /// </remarks>
    public unsafe float[,,] GetBrightness()
    {
        // The result is indexed [row, column, channel] and holds the first three bytes of each
        // pixel in memory order, which for GDI+ 24- and 32-bit formats is blue, green, red; the
        // values are whole numbers from 0 to 255.
        float[,,] brightness = new float[this.m_height, this.m_width, 3];

        int j, i;
        int pixel = 0;
        BitmapData Datap = this.m_bitmap.LockBits(
            new Rectangle(0, 0, this.m_width, this.m_height),
            ImageLockMode.ReadWrite,
            this.m_bitmap.PixelFormat);

        int offsetX = 0;
        byte* ptr = (byte*)Datap.Scan0.ToPointer();

        for (i = 0; i < this.m_height; i++)
        {
            pixel = offsetX;
            for (j = 0; j < this.m_width; j++)
            {
                brightness[i, j, 0] = ptr[pixel];
                brightness[i, j, 1] = ptr[pixel + 1];
                brightness[i, j, 2] = ptr[pixel + 2];
                pixel += this.m_bytePerPixel;
            }
            offsetX += this.m_stride;
        }

        this.m_bitmap.UnlockBits(Datap);

        return brightness;
    }


    /// <summary>
    /// GetBrightnessDiff
    /// </summary>
    /// <param name="image2">image2</param>
    /// <param name="region1">target region</param>
    /// <param name="region2">target region</param>
    public float[] GetBrightnessDiff(clsBMP image2, Rectangle region1, Rectangle region2)
    {
        if (USEIPP)
        {
            // The IPP path passes the Bitmap objects and both regions straight to clsIPP.
            return clsIPP.GetBrightnessDiff(this.bitmap, image2.bitmap, region1, region2);
        }
        else
        {
            // Each element is this image's sum in region1 minus image2's sum in region2. The
            // result has as many elements as this image's GetColorSum returns, so image2's array
            // must be at least that long.
            float[] a = this.GetColorSum(region1);
            float[] b = image2.GetColorSum(region2);
            float[] diff = new float[a.Length];

            for (int i = 0; i < diff.Length; ++i)
            {
                diff[i] = a[i] - b[i];
            }
            return diff;
        }
    }


    /// <summary>
    /// change BGR color space to YCbCr color space
    /// </summary>
    /// <remarks>
    /// YCbCr : Monochrome:Y(0-255)
    ///         Blue  Color:U(0-255)
    ///         Red   Color:V(0-255)
    /// </remarks>
    public unsafe void RGBtoYUV()
    {
        if (USEIPP)
        {
            clsIPP.RGB2YUV(m_bitmap);
        }
        else
        {
            int i, j;
            int pixel = 0;
            byte B8, G8, R8, Y8, U8, V8;
            BitmapData Datap = this.m_bitmap.LockBits(
                new Rectangle(0, 0, this.m_width, this.m_height),
                ImageLockMode.ReadWrite,
                this.m_bitmap.PixelFormat);
            int offset = 0;
            byte* ptr = (byte*)Datap.Scan0.ToPointer();

            for (i = 0; i < this.m_height; i++)
            {
                pixel = offset;
                for (j = 0; j < this.m_width; j++)
                {
                    // R8 takes byte 0 and B8 takes byte 2. With GDI+ blue-first byte order this
                    // puts red in B8, so the formulas weight red 66, green 129 and blue 25 for Y:
                    // the ITU-R BT.601 studio-range coefficients scaled by 256.
                    R8 = ptr[pixel];
                    G8 = ptr[pixel + 1];
                    B8 = ptr[pixel + 2];
                    // Worked values: white gives ((220*255 + 128) >> 8) + 16 = 235 and black gives
                    // 16; the +128 rounds the division by 256.
                    Y8 = (byte)(((66 * B8 + 129 * G8 + 25 * R8 + 128) >> 8) + 16);
                    // The U and V weights each sum to zero with a positive part of 112, so the
                    // shifted sum lies in -112..112 (>> on a negative int rounds down) and the
                    // stored value lies in 16..240. The byte casts therefore never wrap.
                    U8 = (byte)(((-38 * B8 - 74 * G8 + 112 * R8 + 128) >> 8) + 128);
                    V8 = (byte)(((112 * B8 - 94 * G8 - 18 * R8 + 128) >> 8) + 128);

                    // Y goes to byte 0, U to byte 1 and V to byte 2, the order YUVtoRGB reads
                    // back.
                    ptr[pixel] = Y8;
                    ptr[pixel + 1] = U8;
                    ptr[pixel + 2] = V8;

                    pixel += this.m_bytePerPixel;
                }
                offset += this.m_stride;
            }

            this.m_bitmap.UnlockBits(Datap);
        }
    }


    /// <summary>
    /// change YCbCr color sapce to BGR space
    /// </summary>
    public unsafe void YUVtoRGB()
    {
        if (USEIPP)
        {
            clsIPP.YUV2RGB(m_bitmap);
        }
        else
        {
            int i, j;
            int pixel = 0;
            byte R, G, B, Y, U, V;
            int C, D, E;
            BitmapData Datap = this.m_bitmap.LockBits(
                new Rectangle(0, 0, this.m_width, this.m_height),
                ImageLockMode.ReadWrite,
                this.m_bitmap.PixelFormat);
            int offset = 0;
            byte* ptr = (byte*)Datap.Scan0.ToPointer();

            for (i = 0; i < this.m_height; ++i)
            {
                pixel = offset;
                for (j = 0; j < this.m_width; ++j)
                {
                    Y = ptr[pixel];
                    U = ptr[pixel + 1];
                    V = ptr[pixel + 2];

                    // This inverts RGBtoYUV with 256-scaled integer coefficients, clamping because
                    // a YUV triple need not map to a valid colour. Example: Y 235, U 128 and V 128
                    // give C 219 and (298*219 + 128) >> 8 = 255 for every channel; Y 16 gives 0.
                    C = Y - 16;
                    D = U - 128;
                    E = V - 128;

                    R = clsMath.ByteClamp((298 * C + 409 * E + 128) >> 8);
                    G = clsMath.ByteClamp((298 * C - 100 * D - 208 * E + 128) >> 8);
                    B = clsMath.ByteClamp((298 * C + 516 * D + 128) >> 8);

                    // Blue goes to byte 0 and red to byte 2, matching the byte order RGBtoYUV
                    // read.
                    ptr[pixel] = B;
                    ptr[pixel + 1] = G;
                    ptr[pixel + 2] = R;

                    pixel += this.m_bytePerPixel;
                }
                offset += this.m_stride;
            }
            this.m_bitmap.UnlockBits(Datap);
        }
    }


    /// <summary>
    /// apply anisotropic diffusion
    /// </summary>
    public unsafe void AnisotropicDiffusion(double kappa, int iter, double dt)
    {
        // Images smaller than 3x3 have no interior pixel and are left unchanged.
        if ((m_width >= 3) && (m_height >= 3))
        {
            int i, j, k, cnt;
            // table[255 + d] holds the flux for a difference d between a pixel and a neighbour,
            // for d from -255 to 255. The lower half mirrors the upper half with the sign changed,
            // and table[255] is 0.
            double[] table = new double[511];
            for (k = 255; k < 511; ++k)
            {
                //原著:P.Perona and J.Malik, Scale-space and edge detection using anisotropic diffusion 
                table[k] = Math.Exp(-Math.Sqrt((k - 255) / kappa)) * (k - 255) * dt;

                // (k - 255) / kappa is a double division. The flux d*exp(-sqrt(d/kappa))*dt rises
                // to a peak at d = 4*kappa and then falls, so strong edges diffuse less; with
                // kappa 4, d = 16 gives about 2.17*dt and d = 64 about 1.17*dt.
                table[510 - k] = -table[k];
            }

            // cloned is the second buffer of a ping-pong pair. Because it starts as a copy, its
            // border pixels, which no pass writes, match m_bitmap's.
            Bitmap cloned = (Bitmap)m_bitmap.Clone();

            BitmapData Data2p = cloned.LockBits(
                new Rectangle(0, 0, cloned.Width, cloned.Height),
                ImageLockMode.ReadWrite,
                cloned.PixelFormat);

            BitmapData Datap = m_bitmap.LockBits(
                new Rectangle(0, 0, m_width, m_height),
                ImageLockMode.ReadWrite,
                m_bitmap.PixelFormat);

            // Byte offsets of the right, left, next-row and previous-row neighbours; the same
            // pixel offset is used in both buffers.
            int[] offset = { m_bytePerPixel, -m_bytePerPixel, m_stride, -m_stride };
            int o = m_stride + m_bytePerPixel;

            byte* ptrCloned = (byte*)Data2p.Scan0.ToPointer();
            byte* ptrBitmap = (byte*)Datap.Scan0.ToPointer();
            byte* ptr;
            byte* ptrFR;

            //apply diffusion
            if ((iter % 2) == 1)
            {
                //iteration count must not be odd, because of "pointer" operation.
                iter++;
            }

            int pixel = m_bytePerPixel;

            //apply anisotropic diffusion
            for (cnt = 0; cnt < iter; ++cnt)
            {
                //bitmap pointer copy
                //中身の書き換えではなく、ポインタの付け変えを使うことで処理が非常に速くなる。
                o = m_stride + m_bytePerPixel;
                // Even passes read m_bitmap and write cloned, and odd passes do the reverse. Since
                // iter was rounded up to an even number, the last pass is odd and writes m_bitmap:
                // iter 3 runs 4 passes ending in m_bitmap, and iter 0 runs none.
                ptr = ((cnt % 2) == 0) ? ptrBitmap : ptrCloned;
                ptrFR = ((cnt % 2) == 0) ? ptrCloned : ptrBitmap;

                // Only rows and columns 1 to size-2 are visited, so every neighbour offset stays
                // inside the image.
                for (i = 1; i < m_height - 1; i++)
                {
                    //get positions
                    pixel = o;
                    for (j = 1; j < m_width - 1; j++)
                    {
                        // Each channel moves by the rounded sum of four fluxes, so a pixel
                        // brighter than its neighbours gets a positive sum and darkens, and a
                        // darker one brightens. Adding 0.5 and truncating turns a sum of 1.6 into
                        // 2 and a sum of -1.6 into -1.
                        ptrFR[pixel] = clsMath.ByteClamp(ptr[pixel] - (int)(table[255 + ptr[pixel] - ptr[pixel + offset[0]]] +
                                                         table[255 + ptr[pixel] - ptr[pixel + offset[1]]] +
                                                         table[255 + ptr[pixel] - ptr[pixel + offset[2]]] +
                                                         table[255 + ptr[pixel] - ptr[pixel + offset[3]]] + 0.5));

                        ptrFR[pixel + 1] = clsMath.ByteClamp(ptr[pixel + 1] - (int)(table[255 + ptr[pixel + 1] - ptr[pixel + 1 + offset[0]]] +
                                                             table[255 + ptr[pixel + 1] - ptr[pixel + 1 + offset[1]]] +
                                                             table[255 + ptr[pixel + 1] - ptr[pixel + 1 + offset[2]]] +
                                                             table[255 + ptr[pixel + 1] - ptr[pixel + 1 + offset[3]]] + 0.5));

                        ptrFR[pixel + 2] = clsMath.ByteClamp(ptr[pixel + 2] - (int)(table[255 + ptr[pixel + 2] - ptr[pixel + 2 + offset[0]]] +
                                                             table[255 + ptr[pixel + 2] - ptr[pixel + 2 + offset[1]]] +
                                                             table[255 + ptr[pixel + 2] - ptr[pixel + 2 + offset[2]]] +
                                                             table[255 + ptr[pixel + 2] - ptr[pixel + 2 + offset[3]]] + 0.5));

                        pixel += m_bytePerPixel;
                    }
                    o += m_stride;
                }
            }
            m_bitmap.UnlockBits(Datap);
            cloned.UnlockBits(Data2p);
        }
    }


    /// <summary>
    /// apply morphlogical operator
    /// </summary>
    /// <param name="radius">radius of structure element</param>
    /// <param name="morphoptions">type of operator</param>
    public void DoMorphology(int radius, enmMorphOperation morphoptions)
    {
        // th is passed as the first StructureElement argument. The clsIPP paths use se.radius,
        // while the byte paths use se.vect.
        int th = 1;
        StructureElement se = new StructureElement(th, radius);

        switch (morphoptions)
        {
            case enmMorphOperation.ERODE:
                this.Erode(se);
                break;
            case enmMorphOperation.DILATE:
                this.Dilate(se);
                break;
            case enmMorphOperation.OPEN:
                this.Open(se);
                break;
            case enmMorphOperation.CLOSE:
                this.Close(se);
                break;
            // Values outside the four cases leave the image unchanged.
            default:
                break;
        }
    }


    /// <summary>
    /// Dilate bitmap using specified structure element
    /// </summary>
    /// <param name="se">structure elemnt</param>
    private unsafe void Dilate(StructureElement se)
    {
        if (USEIPP)
        {
            Bitmap b = null;
            // clsIPP hands back a new Bitmap through b, and m_bitmap is replaced by it.
            clsIPP.Dilate(m_bitmap, ref b, se.radius);
            this.m_bitmap = b;
        }
        else
        {
            // buf is addressed with the same offsets as ptr, so results can be copied back pixel
            // for pixel.
            int size = m_stride * height;
            int max = 0;
            int size_se = se.vect.GetLength(0);
            byte[] buf = new byte[size];
            int[,] vset = new int[size_se, 4];
            int j, i, index, k, x, max_tmp;

            //copy to local variable and compute "offset"
            for (k = 0; k < size_se; ++k)
            {
                vset[k, 0] = se.vect[k, 0];
                vset[k, 1] = se.vect[k, 1];
                vset[k, 2] = se.vect[k, 2];
                // Column 0 of se.vect is a row offset and column 1 a column offset, folded here
                // into one byte offset; column 2 is added to each sample before the maximum is
                // taken.
                vset[k, 3] = m_stride * se.vect[k, 0] + m_bytePerPixel * se.vect[k, 1];
            }

            BitmapData Datap = this.m_bitmap.LockBits(
                new Rectangle(new Point(0, 0), this.m_bitmap.Size),
                ImageLockMode.ReadWrite,
                this.m_bitmap.PixelFormat);

            int offset = 0;
            byte* ptr = (byte*)Datap.Scan0.ToPointer();

            for (j = 0; j < m_height; j++)
            {
                index = offset;
                for (i = 0; i < m_width; i++)
                {
                    max = 0;
                    for (k = 0; k < size_se; ++k)
                    {
                        x = index + vset[k, 3];
                        // The x range test catches rows past the top or bottom, and the column
                        // test catches offsets that would wrap into a neighbouring row. Samples
                        // outside the image count as 0, and only byte 0 of each neighbour is read.
                        if (x < 0 || x >= size || i + vset[k, 1] < 0 || i + vset[k, 1] >= m_width)
                        {
                            max_tmp = 0;
                        }
                        else
                        {
                            max_tmp = ptr[x];
                        }
                        max_tmp += vset[k, 2];//for two bins
                        if (max_tmp > max)
                        {
                            max = max_tmp;
                        }
                    }
                    // Takes the element value added above off again and keeps the low byte.
                    max -= 0xff;
                    max &= 0xff;
                    // Example with column 2 equal to 255 for every element: neighbours 10 and 200
                    // give 265 and 455, so max is 455 and 200 is written. The same value goes to
                    // all three bytes, so the output is grey.
                    buf[index] = (byte)max;
                    buf[index + 1] = (byte)max;
                    buf[index + 2] = (byte)max;
                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }

            // Results are gathered in buf and copied back only after the full pass, so every
            // maximum is taken over the original values rather than ones already dilated.
            offset = 0;
            for (j = 0; j < m_height; j++)
            {
                index = offset;
                for (i = 0; i < m_width; i++)
                {
                    ptr[index] = buf[index];
                    ptr[index + 1] = buf[index + 1];
                    ptr[index + 2] = buf[index + 2];
                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }
            m_bitmap.UnlockBits(Datap);
        }
    }


    /// <summary>
    /// Erode bitmap using specified structure element
    /// </summary>
    /// <param name="se">structure elemnt</param>
    private unsafe void Erode(StructureElement se)
    {
        if (USEIPP)
        {
            Bitmap b = null;
            clsIPP.Erode(m_bitmap, ref b, se.radius);
            this.m_bitmap = b;
        }
        else
        {
            // This mirrors Dilate with the roles swapped: column 2 is subtracted from each sample
            // and the minimum is kept.
            int size = m_stride * height;
            int min = 255 * 10;
            int size_se = se.vect.GetLength(0);
            byte[] buf = new byte[size];
            int[,] vset = new int[size_se, 4];
            int j, i, index, k, x, min_tmp;

            for (k = 0; k < size_se; ++k)
            {
                vset[k, 0] = se.vect[k, 0];
                vset[k, 1] = se.vect[k, 1];
                vset[k, 2] = se.vect[k, 2];
                vset[k, 3] = m_stride * se.vect[k, 0] + m_bytePerPixel * se.vect[k, 1];
            }

            BitmapData Datap = this.m_bitmap.LockBits(
                new Rectangle(new Point(0, 0), this.m_bitmap.Size),
                ImageLockMode.ReadWrite,
                this.m_bitmap.PixelFormat);

            int offset = 0;
            byte* ptr = (byte*)Datap.Scan0.ToPointer();

            for (j = 0; j < m_height; j++)
            {
                index = offset;
                for (i = 0; i < m_width; i++)
                {
                    // Example with column 2 equal to 255: neighbours 10 and 200 give -245 and -55,
                    // so min is -245, and adding 255 writes 10.
                    min = 255 * 10;
                    for (k = 0; k < size_se; ++k)
                    {
                        x = index + vset[k, 3];
                        // Samples outside the image count as 255 here, the opposite of Dilate, so
                        // the image border does not pull values down.
                        if (x < 0 || x >= size || i + vset[k, 1] < 0 || i + vset[k, 1] >= m_width)
                        {
                            min_tmp = 0xff;
                        }
                        else
                        {
                            min_tmp = ptr[x];
                        }
                        min_tmp -= vset[k, 2];//for two bins
                        if (min_tmp < min)
                        {
                            min = min_tmp;
                        }
                    }
                    min += 0xff;
                    min &= 0xff;
                    buf[index] = (byte)min;
                    buf[index + 1] = (byte)min;
                    buf[index + 2] = (byte)min;
                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }

            // The copy-back runs after the full pass, as in Dilate.
            offset = 0;
            for (j = 0; j < m_height; j++)
            {
                index = offset;
                for (i = 0; i < m_width; i++)
                {
                    ptr[index] = buf[index];
                    ptr[index + 1] = buf[index + 1];
                    ptr[index + 2] = buf[index + 2];
                    index += m_bytePerPixel;
                }
                offset += m_stride;
            }
            m_bitmap.UnlockBits(Datap);
        }
    }


    /// <summary>
    /// Open
    /// </summary>
    /// <param name="se">structure element</param>
    private void Open(StructureElement se)
    {
        if (USEIPP)
        {
            Bitmap b = null;
            clsIPP.Open(m_bitmap, ref b, se.radius);
            this.m_bitmap = b;
        }
        else
        {
            // Erosion runs before dilation. In the byte path each step locks and writes the bitmap
            // on its own, so the second step reads the output of the first.
            this.Erode(se);
            this.Dilate(se);
        }
    }


    /// <summary>
    /// Close
    /// </summary>
    /// <param name="se">structure element</param>
    private void Close(StructureElement se)
    {
        if (USEIPP)
        {
            Bitmap b = null;
            clsIPP.Close(m_bitmap, ref b, se.radius);
            this.m_bitmap = b;
        }
        else
        {
            // Dilation runs before erosion, the reverse of Open.
            this.Dilate(se);
            this.Erode(se);
        }
    }


    /// <summary>
    /// load image from file
    /// </summary>
    /// <param name="filename">image filename</param>
    public static Image LoadFromFile(string filename)
    {
        try
        {
            Bitmap bmp = null;
            // With USEIPP set, every file goes through the JPEG decoder, whatever its extension.
            if (USEIPP)
            {
                clsIPP.DecodeJPGFileToGeneralBuffer(filename, ref bmp, 1);
            }
            else
            {
                // GDI+ keeps the file locked for as long as this Bitmap is alive.
                bmp = new Bitmap(filename);
            }

            return bmp;
        }
        catch (Exception e)
        {
            // Any failure shows a message box and returns null, so callers must check the result
            // for null.
            System.Windows.Forms.MessageBox.Show("Exception in clsBMP(string filename): " + e.Message, "Error");
            return null;
        }
    }


    /// <summary>
    /// get image size
    /// </summary>
    /// <param name="filename">input file name</param>
    public static Size GetImageSize(string filename)
    {
        // ext is the last four characters in upper case. Names shorter than four characters make
        // Substring throw, and only names ending in .jpg, in any case, take the clsIPP path; a
        // .jpeg name does not.
        string ext = filename.Substring(filename.Length - 4, 4).ToUpper();

        if (USEIPP && (ext == ".JPG"))
        {
            return clsIPP.GetImageSize(filename);
        }
        else
        {
            // Other files are fully decoded by GDI+ just to read the size, and the using block
            // disposes the Bitmap.
            using (Bitmap b = new System.Drawing.Bitmap(filename))
            {
                return new Size(b.Width, b.Height);
            }
        }
    }


    /// <summary>
    /// 高速化ライブラリ利用可否チェック
    /// </summary>
    public static void Init()
    {
        // USEIPP is cleared for Windows Vista before clsIPP.Init runs; clsIPP.Init is called on
        // every OS.
        if (clsG.GetOSVersion() == clsG.enmOS.WindowsVista)
        {
            clsBMP.USEIPP = false;
        }

        clsIPP.Init();
    }


    /// <summary>
    /// get cpu type
    /// </summary>
    /// <returns></returns>
    public static string GetCPUtype()
    {
        // This forwards to clsIPP.GetCpuType whatever the value of USEIPP.
        return clsIPP.GetCpuType();
    }
}
