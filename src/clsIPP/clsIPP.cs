/*
 * Holds static image helpers: a per-channel sum difference between two bitmap regions, a circular
 * byte mask written through a raw pointer, and GDI+ interpolation modes mapped to integer codes.
 */
#pragma warning disable 0626
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

public partial class clsIPP
{
    public static void Init()
    {
        Module1.ippStaticInit();
    }

    public static float[] GetBrightnessDiff(Bitmap bmpsrc1, Bitmap bmpsrc2, Rectangle region1, Rectangle region2)
    {
        float[] result = new float[3];
        float[] v1 = GetColorSum(bmpsrc1, region1);
        float[] v2= GetColorSum(bmpsrc2, region2);

        // Each entry is first minus second, so a positive value means region1 of bmpsrc1 has the
        // larger sum.
        result[0] = v1[0] - v2[0];
        result[1] = v1[1] - v2[1];
        result[2] = v1[2] - v2[2];

        return result;
    }

    unsafe static void CreateCircularMask(byte* pMask, double radius)
    {
        // Radius 2.0 gives (int)3.5 = 3, so size 7 and mid 3; pMask must hold size*size bytes.
        int size = ((int)(radius + 1.0 + 0.5)) * 2 + 1;
        int mid = size / 2;
        int y0 = -mid;
        int y;
        int sqr_rad = (int)(radius * radius) + 1;

        for (y = y0; y <= mid; y++)
        {
            int ysq = y * y;
            int x;
            for (x = y0; x <= mid; x++)
            {
                // The index equals (x+mid)*size + (y+mid), so offsets -mid..mid fill the square.
                pMask[mid * size + x * size + mid + y] = (byte)(x * x + ysq > sqr_rad ? 0 : 1);
            }
        }
    }

    static int ConvertInterpolationMode(InterpolationMode interpolationmode)
    {
        switch (interpolationmode)
        {
            case InterpolationMode.Bilinear:
                return 2;
            case InterpolationMode.Bicubic:
                return 4;
            case InterpolationMode.NearestNeighbor:
                return 1;
            case InterpolationMode.HighQualityBilinear:
                return 8;
            case InterpolationMode.HighQualityBicubic:
                return 8;
            // Unlisted modes get 1, the NearestNeighbor code.
            default:
                return 1;
        }
    }
}
