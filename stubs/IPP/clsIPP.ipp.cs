// Stand-in for the Intel IPP calls of clsIPP (the native image primitives are not available here):
// the called members, doing the same image work in managed code on 24/32-bit bitmaps.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

public partial class clsIPP
{
    // Copies the whole bitmap into a byte array; Put writes it back and unlocks.
    static byte[] Get(Bitmap b, out BitmapData d)
    {
        d = b.LockBits(new Rectangle(0, 0, b.Width, b.Height), ImageLockMode.ReadWrite, b.PixelFormat);
        byte[] buf = new byte[d.Stride * b.Height];
        Marshal.Copy(d.Scan0, buf, 0, buf.Length);
        return buf;
    }

    static void Put(Bitmap b, BitmapData d, byte[] buf)
    {
        Marshal.Copy(buf, 0, d.Scan0, buf.Length);
        b.UnlockBits(d);
    }

    static int Bpp(Bitmap b) { return Image.GetPixelFormatSize(b.PixelFormat) / 8; }

    static Rectangle Clip(Bitmap b, Rectangle r) { return Rectangle.Intersect(r, new Rectangle(0, 0, b.Width, b.Height)); }

    static byte Clamp(int v) { return (byte)(v < 0 ? 0 : v > 255 ? 255 : v); }

    public static string GetCpuType()
    {
        if (File.Exists("/proc/cpuinfo"))
            foreach (string line in File.ReadAllLines("/proc/cpuinfo"))
                if (line.StartsWith("model name")) return line.Substring(line.IndexOf(':') + 1).Trim();
        return Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER") ?? "";
    }

    // Per-channel mean of the first three bytes over the region.
    public static float[] GetColorSum(Bitmap bmp, Rectangle region)
    {
        float[] col = new float[3];
        region = Clip(bmp, region);
        if (region.Width <= 0 || region.Height <= 0) return col;
        BitmapData d;
        byte[] p = Get(bmp, out d);
        int bpp = Bpp(bmp);
        for (int y = region.Top; y < region.Bottom; y++)
            for (int x = region.Left, o = y * d.Stride + x * bpp; x < region.Right; x++, o += bpp)
                for (int c = 0; c < 3; c++) col[c] += p[o + c];
        bmp.UnlockBits(d);
        for (int c = 0; c < 3; c++) col[c] /= region.Width * region.Height;
        return col;
    }

    public static void Binarize(Bitmap bmp, int threshold)
    {
        Point(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height), (p, o) => p[o] = p[o + 1] = p[o + 2] = (byte)(p[o] < threshold ? 0 : 255));
    }

    public static void GrayFilter(Bitmap bmp, Rectangle region)
    {
        Point(bmp, region, (p, o) => p[o] = p[o + 1] = p[o + 2] = (byte)((76 * p[o + 2] + 150 * p[o + 1] + 29 * p[o]) >> 8));
    }

    // Y, U, V into bytes 0, 1, 2 (BT.601, scaled integers), and back to B, G, R.
    public static void RGB2YUV(Bitmap bmp)
    {
        Point(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height), (p, o) =>
        {
            int b = p[o], g = p[o + 1], r = p[o + 2];
            p[o] = (byte)(((66 * r + 129 * g + 25 * b + 128) >> 8) + 16);
            p[o + 1] = (byte)(((-38 * r - 74 * g + 112 * b + 128) >> 8) + 128);
            p[o + 2] = (byte)(((112 * r - 94 * g - 18 * b + 128) >> 8) + 128);
        });
    }

    public static void YUV2RGB(Bitmap bmp)
    {
        Point(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height), (p, o) =>
        {
            int c = p[o] - 16, d = p[o + 1] - 128, e = p[o + 2] - 128;
            p[o] = Clamp((298 * c + 516 * d + 128) >> 8);
            p[o + 1] = Clamp((298 * c - 100 * d - 208 * e + 128) >> 8);
            p[o + 2] = Clamp((298 * c + 409 * e + 128) >> 8);
        });
    }

    static void Point(Bitmap bmp, Rectangle region, Action<byte[], int> f)
    {
        region = Clip(bmp, region);
        BitmapData d;
        byte[] p = Get(bmp, out d);
        int bpp = Bpp(bmp);
        for (int y = region.Top; y < region.Bottom; y++)
            for (int x = region.Left, o = y * d.Stride + x * bpp; x < region.Right; x++, o += bpp)
                f(p, o);
        Put(bmp, d, p);
    }

    // Runs f(source, x, y, channel) for every pixel of the region at least margin away from its
    // edge and stores the result; the frame keeps its values.
    static void Neighbourhood(Bitmap bmp, Rectangle region, int margin, Func<byte[], int, int, int, int, int> f)
    {
        region = Clip(bmp, region);
        BitmapData d;
        byte[] src = Get(bmp, out d);
        byte[] dst = (byte[])src.Clone();
        int bpp = Bpp(bmp);
        for (int y = region.Top + margin; y < region.Bottom - margin; y++)
            for (int x = region.Left + margin; x < region.Right - margin; x++)
                for (int c = 0; c < 3; c++)
                    dst[y * d.Stride + x * bpp + c] = Clamp(f(src, d.Stride, bpp, y * d.Stride + x * bpp + c, c));
        Put(bmp, d, dst);
    }

    public static void Median(Bitmap bmp, int radius, Rectangle region)
    {
        int n = 2 * radius + 1;
        int[] w = new int[n * n];
        Neighbourhood(bmp, region, radius, (p, stride, bpp, o, c) =>
        {
            int k = 0;
            for (int dy = -radius; dy <= radius; dy++)
                for (int dx = -radius; dx <= radius; dx++) w[k++] = p[o + dy * stride + dx * bpp];
            Array.Sort(w);
            return w[w.Length / 2];
        });
    }

    // Binomial kernel: 1 2 1 for radius 1, 1 4 6 4 1 for radius 2.
    public static void GaussFilter(Bitmap bmp, int radius, Rectangle region)
    {
        int[] k = radius == 1 ? new[] { 1, 2, 1 } : new[] { 1, 4, 6, 4, 1 };
        int total = radius == 1 ? 16 : 256;
        Neighbourhood(bmp, region, radius, (p, stride, bpp, o, c) =>
        {
            int sum = 0;
            for (int dy = -radius; dy <= radius; dy++)
                for (int dx = -radius; dx <= radius; dx++) sum += k[dy + radius] * k[dx + radius] * p[o + dy * stride + dx * bpp];
            return (sum + total / 2) / total;
        });
    }

    // Nine times the centre minus the eight neighbours.
    public static void SharpenFilter(Bitmap bmp)
    {
        Neighbourhood(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height), 1, (p, stride, bpp, o, c) =>
        {
            int sum = 10 * p[o];
            for (int dy = -1; dy <= 1; dy++)
                for (int dx = -1; dx <= 1; dx++) sum -= p[o + dy * stride + dx * bpp];
            return sum;
        });
    }

    // |p(x+1) - p(x)| of channel 0 as grey; pixels within border of the region edge become black.
    public static void EdgeFilterX(Bitmap bmp, int border, Rectangle region)
    {
        region = Clip(bmp, region);
        BitmapData d;
        byte[] p = Get(bmp, out d);
        int bpp = Bpp(bmp);
        for (int j = 0; j < region.Height; j++)
            for (int i = 0, o = (region.Y + j) * d.Stride + region.X * bpp; i < region.Width; i++, o += bpp)
            {
                bool inside = j >= border && j < region.Height - border && i >= border && i < region.Width - border - 1;
                p[o] = p[o + 1] = p[o + 2] = inside ? Clamp(Math.Abs(p[o + bpp] - p[o])) : (byte)0;
            }
        Put(bmp, d, p);
    }

    // Vertical mean of channel 0 over filterlength rows (fewer at the top and bottom), as grey.
    public static void SmoothColumnFilter(Bitmap bmp, int filterlength)
    {
        BitmapData d;
        byte[] src = Get(bmp, out d);
        byte[] dst = (byte[])src.Clone();
        int bpp = Bpp(bmp), half = filterlength / 2;
        for (int y = 0; y < bmp.Height; y++)
            for (int x = 0; x < bmp.Width; x++)
            {
                int sum = 0, n = 0;
                for (int yy = Math.Max(0, y - half); yy < Math.Min(bmp.Height, y - half + filterlength); yy++, n++)
                    sum += src[yy * d.Stride + x * bpp];
                int o = y * d.Stride + x * bpp;
                dst[o] = dst[o + 1] = dst[o + 2] = (byte)(sum / n);
            }
        Put(bmp, d, dst);
    }

    // Rows 0..position-1 move to the bottom, the others to the top.
    public static void SwapRegion(Bitmap bmp, int position)
    {
        BitmapData d;
        byte[] src = Get(bmp, out d);
        int split = position * d.Stride;
        byte[] dst = new byte[src.Length];
        Array.Copy(src, split, dst, 0, src.Length - split);
        Array.Copy(src, 0, dst, src.Length - split, split);
        Put(bmp, d, dst);
    }

    public static void Dilate(Bitmap src, ref Bitmap dst, int radius) { dst = Morph(src, radius, true); }

    public static void Erode(Bitmap src, ref Bitmap dst, int radius) { dst = Morph(src, radius, false); }

    public static void Open(Bitmap src, ref Bitmap dst, int radius)
    {
        using (Bitmap eroded = Morph(src, radius, false)) dst = Morph(eroded, radius, true);
    }

    public static void Close(Bitmap src, ref Bitmap dst, int radius)
    {
        using (Bitmap dilated = Morph(src, radius, true)) dst = Morph(dilated, radius, false);
    }

    // Maximum (dilate) or minimum (erode) per channel over the circular mask; cells outside the image are left out.
    static unsafe Bitmap Morph(Bitmap bmp, int radius, bool dilate)
    {
        int size = ((int)(radius + 1.0 + 0.5)) * 2 + 1, mid = size / 2;
        byte* mask = stackalloc byte[size * size];
        CreateCircularMask(mask, radius);
        Bitmap result = (Bitmap)bmp.Clone(new Rectangle(0, 0, bmp.Width, bmp.Height), bmp.PixelFormat);
        BitmapData sd, dd;
        byte[] s = Get(bmp, out sd);
        byte[] p = Get(result, out dd);
        int bpp = Bpp(bmp);
        for (int y = 0; y < bmp.Height; y++)
            for (int x = 0; x < bmp.Width; x++)
                for (int c = 0; c < 3; c++)
                {
                    int v = dilate ? 0 : 255;
                    for (int my = 0; my < size; my++)
                        for (int mx = 0; mx < size; mx++)
                        {
                            int yy = y + my - mid, xx = x + mx - mid;
                            if (mask[my * size + mx] == 0 || yy < 0 || xx < 0 || yy >= bmp.Height || xx >= bmp.Width) continue;
                            int q = s[yy * sd.Stride + xx * bpp + c];
                            v = dilate ? Math.Max(v, q) : Math.Min(v, q);
                        }
                    p[y * dd.Stride + x * bpp + c] = (byte)v;
                }
        bmp.UnlockBits(sd);
        Put(result, dd, p);
        return result;
    }

    // Decodes an image file into a 24-bit bitmap, shrunk by scale (rounded up).
    public static void DecodeJPGFileToGeneralBuffer(string filename, ref Bitmap bmp, int scale)
    {
        using (Bitmap file = new Bitmap(filename))
        {
            scale = Math.Max(1, scale);
            bmp = new Bitmap((file.Width + scale - 1) / scale, (file.Height + scale - 1) / scale, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.InterpolationMode = scale == 1 ? InterpolationMode.NearestNeighbor : InterpolationMode.HighQualityBilinear;
                g.PixelOffsetMode = PixelOffsetMode.Half;
                g.DrawImage(file, new Rectangle(0, 0, bmp.Width, bmp.Height));
            }
        }
    }

    public static Size GetImageSize(string filename)
    {
        using (FileStream fs = File.OpenRead(filename))
        using (Image img = Image.FromStream(fs, false, false))
            return img.Size;
    }

    public static void Crop(Bitmap src, ref Bitmap dst, Rectangle area)
    {
        dst = new Bitmap(area.Width, area.Height, src.PixelFormat);
        BitmapData sd, dd;
        byte[] s = Get(src, out sd), p = Get(dst, out dd);
        int bpp = Bpp(src);
        for (int j = 0; j < area.Height; j++)
            Array.Copy(s, (area.Y + j) * sd.Stride + area.X * bpp, p, j * dd.Stride, area.Width * bpp);
        Put(dst, dd, p);
        src.UnlockBits(sd);
    }

    // Copies the first three bytes of each pixel of srcregion in src to (x, y) in dst.
    public static void FillImage(Bitmap src, Bitmap dst, Rectangle srcregion, int x, int y)
    {
        srcregion = Clip(src, srcregion);
        Rectangle dr = Clip(dst, new Rectangle(x, y, srcregion.Width, srcregion.Height));
        BitmapData sd, dd;
        byte[] s = Get(src, out sd), p = s;
        if (src == dst) { dd = sd; s = (byte[])s.Clone(); } else p = Get(dst, out dd);
        int sb = Bpp(src), db = Bpp(dst);
        for (int j = 0; j < dr.Height; j++)
            for (int i = 0; i < dr.Width; i++)
                for (int c = 0; c < 3; c++)
                    p[(dr.Y + j) * dd.Stride + (dr.X + i) * db + c] = s[(srcregion.Y + j) * sd.Stride + (srcregion.X + i) * sb + c];
        Put(dst, dd, p);
        if (src != dst) src.UnlockBits(sd);
    }

    public static void CopyRegion(Bitmap bmp, Rectangle srcregion, Point destination)
    {
        FillImage(bmp, bmp, srcregion, destination.X, destination.Y);
    }

    // result[y] = sum of channel 0 over the templatesize square at (searcharea.X, y).
    public static void GetMostEdgeRectangle(Bitmap bmp, float[] result, int templatesize, Rectangle searcharea)
    {
        BitmapData d;
        byte[] p = Get(bmp, out d);
        int bpp = Bpp(bmp);
        for (int y = searcharea.Y; y < searcharea.Bottom - templatesize; y++)
        {
            float sum = 0;
            for (int j = 0; j < templatesize; j++)
                for (int i = 0; i < templatesize; i++) sum += p[(y + j) * d.Stride + (searcharea.X + i) * bpp];
            result[y] = sum;
        }
        bmp.UnlockBits(d);
    }

    public static void Resize(Bitmap src, ref Bitmap dst, int width, int height, InterpolationMode mode)
    {
        dst = new Bitmap(width, height, src.PixelFormat);
        using (Graphics g = Graphics.FromImage(dst))
        using (ImageAttributes attrib = new ImageAttributes())
        {
            g.InterpolationMode = mode;
            attrib.SetWrapMode(WrapMode.TileFlipXY);
            g.DrawImage(src, new Rectangle(0, 0, width, height), 0, 0, src.Width, src.Height, GraphicsUnit.Pixel, attrib);
        }
    }

    public static void Resize(Bitmap src, ref Bitmap dst, double factorX, double factorY, InterpolationMode mode)
    {
        Resize(src, ref dst, (int)(src.Width * factorX), (int)(src.Height * factorY), mode);
    }
}
