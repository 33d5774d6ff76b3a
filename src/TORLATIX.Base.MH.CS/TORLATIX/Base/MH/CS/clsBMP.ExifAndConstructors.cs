/*
 * Wraps a System.Drawing bitmap together with cached geometry (width, height, aspect ratio, bytes
 * per pixel, row stride) and per-channel histogram arrays, and offers several ways to build one:
 * blank, from a raw BGR byte buffer, from a file (optionally downscaled or cut to a rectangle), or
 * as a copy of another bitmap or a region of it. Every constructor follows the same order: obtain
 * the bitmap, record its size, derive bytes per pixel from the pixel format, allocate the
 * histogram arrays, then lock and unlock the bitmap once just to read the stride. A static lookup
 * turns numeric image property tag IDs into readable names.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
namespace TORLATIX.Base.MH.CS
{
    public partial class clsBMP : IDisposable
    {
        /// <summary>
        /// Maps a numeric image property tag ID, as carried by GDI+ property items, to a readable
        /// tag name; any ID not listed yields an empty string, so callers can tell an unnamed tag
        /// from a named one.
        /// </summary>
        public static string EXIFIDToString(int iExifID)
        {
            // A plain switch over constants, so the order of the cases has no effect; the GPS IDs
            // 0 to 26 at the end do not overlap any other case.
            switch (iExifID)
            {
                case 254: return "TagNewSubfileType";
                case 255: return "TagSubfileType";
                case 256: return "TagImageWidth";
                case 257: return "TagImageHeight";
                case 258: return "TagBitsPerSample";
                case 259: return "TagCompression";
                case 262: return "TagPhotometricInterp";
                case 263: return "TagThreshHolding";
                case 264: return "TagCellWidth";
                case 265: return "TagCellHeight";
                case 266: return "TagFillOrder";
                case 269: return "TagDocumentName";
                case 270: return "TagImageDescription";
                case 271: return "TagEquipMake";
                case 272: return "TagEquipModel";
                case 273: return "TagStripOffsets";
                case 274: return "TagOrientation";
                case 277: return "TagSamplesPerPixel";
                case 278: return "TagRowsPerStrip";
                case 279: return "TagStripBytesCount";
                case 280: return "TagMinSampleValue";
                case 281: return "TagMaxSampleValue";
                case 282: return "TagXResolution";
                case 283: return "TagYResolution";
                case 284: return "TagPlanarConfig";
                case 285: return "TagPageName";
                case 286: return "TagXPosition";
                case 287: return "TagYPosition";
                case 288: return "TagFreeOffset";
                case 289: return "TagFreeByteCounts";
                case 290: return "TagGrayResponseUnit";
                case 291: return "TagGrayResponseCurve";
                case 292: return "TagT4Option";
                case 293: return "TagT6Option";
                case 296: return "TagResolutionUnit";
                case 297: return "TagPageNumber";
                case 301: return "TagTransferFunction";
                case 305: return "TagSoftwareUsed";
                case 306: return "TagDateTime";
                case 315: return "TagArtist";
                case 316: return "TagHostComputer";
                case 317: return "TagPredictor";
                case 318: return "TagWhitePoint";
                case 319: return "TagPrimaryChromaticities";
                case 320: return "TagColorMap";
                case 321: return "TagHalftoneHints";
                case 322: return "TagTileWidth";
                case 323: return "TagTileLength";
                case 324: return "TagTileOffset";
                case 325: return "TagTileByteCounts";
                case 332: return "TagInkSet";
                case 333: return "TagInkNames";
                case 334: return "TagNumberOfInks";
                case 336: return "TagDotRange";
                case 337: return "TagTargetPrinter";
                case 338: return "TagExtraSamples";
                case 339: return "TagSampleFormat";
                case 340: return "TagSMinSampleValue";
                case 341: return "TagSMaxSampleValue";
                case 342: return "TagTransferRange";
                case 512: return "TagJPEGProc";
                case 513: return "TagJPEGInterFormat";
                case 514: return "TagJPEGInterLength";
                case 515: return "TagJPEGRestartInterval";
                case 517: return "TagJPEGLosslessPredictors";
                case 518: return "TagJPEGPointTransforms";
                case 519: return "TagJPEGQTables";
                case 520: return "TagJPEGDCTables";
                case 521: return "TagJPEGACTables";
                case 529: return "TagYCbCrCoefficients";
                case 530: return "TagYCbCrSubsampling";
                case 531: return "TagYCbCrPositioning";
                case 532: return "TagREFBlackWhite";
                case 769: return "TagGamma";
                case 770: return "TagICCProfileDescriptor";
                case 771: return "TagSRGBRenderingIntent";
                case 800: return "TagImageTitle";
                case 20481: return "TagResolutionXUnit";
                case 20482: return "TagResolutionYUnit";
                case 20483: return "TagResolutionXLengthUnit";
                case 20484: return "TagResolutionYLengthUnit";
                case 20485: return "TagPrintFlags";
                case 20486: return "TagPrintFlagsVersion";
                case 20487: return "TagPrintFlagsCrop";
                case 20488: return "TagPrintFlagsBleedWidth";
                case 20489: return "TagPrintFlagsBleedWidthScale";
                case 20490: return "TagHalftoneLPI";
                case 20491: return "TagHalftoneLPIUnit";
                case 20492: return "TagHalftoneDegree";
                case 20493: return "TagHalftoneShape";
                case 20494: return "TagHalftoneMisc";
                case 20495: return "TagHalftoneScreen";
                case 20496: return "TagJPEGQuality";
                case 20497: return "TagGridSize";
                case 20498: return "TagThumbnailFormat";
                case 20499: return "TagThumbnailWidth";
                case 20500: return "TagThumbnailHeight";
                case 20501: return "TagThumbnailColorDepth";
                case 20502: return "TagThumbnailPlanes";
                case 20503: return "TagThumbnailRawBytes";
                case 20504: return "TagThumbnailSize";
                case 20505: return "TagThumbnailCompressedSize";
                case 20506: return "TagColorTransferFunction";
                case 20507: return "TagThumbnailData";
                case 20512: return "TagThumbnailImageWidth";
                case 20513: return "TagThumbnailImageHeight";
                case 20514: return "TagThumbnailBitsPerSample";
                case 20515: return "TagThumbnailCompression";
                case 20516: return "TagThumbnailPhotometricInterp";
                case 20517: return "TagThumbnailImageDescription";
                case 20518: return "TagThumbnailEquipMake";
                case 20519: return "TagThumbnailEquipModel";
                case 20520: return "TagThumbnailStripOffsets";
                case 20521: return "TagThumbnailOrientation";
                case 20522: return "TagThumbnailSamplesPerPixel";
                case 20523: return "TagThumbnailRowsPerStrip";
                case 20524: return "TagThumbnailStripBytesCount";
                case 20525: return "TagThumbnailResolutionX";
                case 20526: return "TagThumbnailResolutionY";
                case 20527: return "TagThumbnailPlanarConfig";
                case 20528: return "TagThumbnailResolutionUnit";
                case 20529: return "TagThumbnailTransferFunction";
                case 20530: return "TagThumbnailSoftwareUsed";
                case 20531: return "TagThumbnailDateTime";
                case 20532: return "TagThumbnailArtist";
                case 20533: return "TagThumbnailWhitePoint";
                case 20534: return "TagThumbnailPrimaryChromaticities";
                case 20535: return "TagThumbnailYCbCrCoefficients";
                case 20536: return "TagThumbnailYCbCrSubsampling";
                case 20537: return "TagThumbnailYCbCrPositioning";
                case 20538: return "TagThumbnailRefBlackWhite";
                case 20539: return "TagThumbnailCopyRight";
                case 20624: return "TagLuminanceTable";
                case 20625: return "TagChrominanceTable";
                case 20736: return "TagFrameDelay";
                case 20737: return "TagLoopCount";
                case 20738: return "TagGlobalPalette";
                case 20739: return "TagIndexBackground";
                case 20740: return "TagIndexTransparent";
                case 20752: return "TagPixelUnit";
                case 20753: return "TagPixelPerUnitX";
                case 20754: return "TagPixelPerUnitY";
                case 20755: return "TagPaletteHistogram";
                case 33432: return "TagCopyright";
                case 33434: return "TagExifExposureTime";
                case 33437: return "TagExifFNumber";
                case 34665: return "TagExifIFD";
                case 34675: return "TagICCProfile";
                case 34850: return "TagExifExposureProg";
                case 34852: return "TagExifSpectralSense";
                case 34853: return "TagGpsIFD";
                case 34855: return "TagExifISOSpeed";
                case 34856: return "TagExifOECF";
                case 36864: return "TagExifVer";
                case 36867: return "TagExifDTOrig";
                case 36868: return "TagExifDTDigitized";
                case 37121: return "TagExifCompConfig";
                case 37122: return "TagExifCompBPP";
                case 37377: return "TagExifShutterSpeed";
                case 37378: return "TagExifAperture";
                case 37379: return "TagExifBrightness";
                case 37380: return "TagExifExposureBias";
                case 37381: return "TagExifMaxAperture";
                case 37382: return "TagExifSubjectDist";
                case 37383: return "TagExifMeteringMode";
                case 37384: return "TagExifLightSource";
                case 37385: return "TagExifFlash";
                case 37386: return "TagExifFocalLength";
                case 37500: return "TagExifMakerNote";
                case 37510: return "TagExifUserComment";
                case 37520: return "TagExifDTSubsec";
                case 37521: return "TagExifDTOrigSS";
                case 37522: return "TagExifDTDigSS";
                case 40960: return "TagExifFPXVer";
                case 40961: return "TagExifColorSpace";
                case 40962: return "TagExifPixXDim";
                case 40963: return "TagExifPixYDim";
                case 40964: return "TagExifRelatedWav";
                case 40965: return "TagExifInterop";
                case 41483: return "TagExifFlashEnergy";
                case 41484: return "TagExifSpatialFR";
                case 41486: return "TagExifFocalXRes";
                case 41487: return "TagExifFocalYRes";
                case 41488: return "TagExifFocalResUnit";
                case 41492: return "TagExifSubjectLoc";
                case 41493: return "TagExifExposureIndex";
                case 41495: return "TagExifSensingMethod";
                case 41728: return "TagExifFileSource";
                case 41729: return "TagExifSceneType";
                case 41730: return "TagExifCfaPattern";
                // The GPS tags sit in their own small ID range, which starts at zero, so 0 maps to
                // the GPS version tag.
                case 0: return "TagGpsVer";
                case 1: return "TagGpsLatitudeRef";
                case 2: return "TagGpsLatitude";
                case 3: return "TagGpsLongitudeRef";
                case 4: return "TagGpsLongitude";
                case 5: return "TagGpsAltitudeRef";
                case 6: return "TagGpsAltitude";
                case 7: return "TagGpsGpsTime";
                case 8: return "TagGpsGpsSatellites";
                case 9: return "TagGpsGpsStatus";
                case 10: return "TagGpsGpsMeasureMode";
                case 11: return "TagGpsGpsDop";
                case 12: return "TagGpsSpeedRef";
                case 13: return "TagGpsSpeed";
                case 14: return "TagGpsTrackRef";
                case 15: return "TagGpsTrack";
                case 16: return "TagGpsImgDirRef";
                case 17: return "TagGpsImgDir";
                case 18: return "TagGpsMapDatum";
                case 19: return "TagGpsDestLatRef";
                case 20: return "TagGpsDestLat";
                case 21: return "TagGpsDestLongRef";
                case 22: return "TagGpsDestLong";
                case 23: return "TagGpsDestBearRef";
                case 24: return "TagGpsDestBear";
                case 25: return "TagGpsDestDistRef";
                case 26: return "TagGpsDestDist";
            }
            // Reached only when no case matched.
            return "";
        }

        /// <summary>
        /// Returns the wrapped bitmap itself, so drawing on it changes this object's pixels.
        /// </summary>
        public Bitmap bitmap
        {
            get { return m_bitmap; }
        }

        public Int32 width
        {
            get { return m_width; }
        }

        public Int32 height
        {
            get { return m_height; }
        }

        /// <summary>
        /// Builds a new rectangle on every call, anchored at the origin and covering the whole
        /// image, which suits LockBits and Clone calls.
        /// </summary>
        public Rectangle Rect
        {
            get { return new Rectangle(0, 0, m_width, m_height); }
        }

        /// <summary>
        /// Width divided by height, fixed when the object is built; for example a 640 by 480 image
        /// gives about 1.333.
        /// </summary>
        public float aspectratio
        {
            get { return m_aspectratio; }
        }

        public Int32 bytePerPixel
        {
            get { return m_bytePerPixel; }
        }

        public Int32 stride
        {
            get { return m_stride; }
        }

        /// <summary>
        /// Indexed [channel, level]: one row per byte of a pixel, 256 intensity levels per row; the
        /// constructors allocate it but leave it zeroed.
        /// </summary>
        public float[,] histogramm
        {
            get { return m_histogram; }
        }

        /// <summary>
        /// This getter and the two after it hand out the arrays themselves, so writing into them
        /// changes this object's histogram bounds.
        /// </summary>
        public Int32[] histMin
        {
            get { return m_histMin; }
        }

        public Int32[] histMax
        {
            get { return m_histMax; }
        }

        public Int32[] histTop
        {
            get { return m_histTop; }
        }

        // create empty bitmap of size width, height
        public clsBMP(Int32 width, Int32 height)
        {
            try
            {
                // The pixel format is fixed at 24 bits, so each pixel is three bytes in B, G, R
                // order.
                m_bitmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);

                m_height = height;
                m_width = width;
                // Floating division keeps the fraction; integer division would turn 640 by 480
                // into 1.
                m_aspectratio = (float)m_width / (float)m_height;
                // A 24-bit format reports 24 bits, and dividing by 8 gives 3 bytes per pixel.
                m_bytePerPixel = (Image.GetPixelFormatSize(PixelFormat.Format24bppRgb) / 8);

                // Each histogram array is sized by bytes per pixel, so a 24-bit bitmap gets three
                // channel rows.
                m_histogram = new float[m_bytePerPixel, 256];
                m_histMin = new Int32[m_bytePerPixel];
                m_histMax = new Int32[m_bytePerPixel];
                m_histTop = new Int32[m_bytePerPixel];

                // The lock is taken only to learn the stride, the byte length of one stored row,
                // which GDI+ pads to a multiple of 4; for width 101 that is 101*3 = 303 bytes,
                // rounded up to 304.
                BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                m_stride = bmpdata.Stride;
                m_bitmap.UnlockBits(bmpdata);

            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(int width, int height): ", ex.Message), "Error");
            }
        }

        // create from byte buffer
        public unsafe clsBMP(Byte[] bits, Int32 width, Int32 height)
        {
            try
            {
                // Like the blank constructor, this one forces a 24-bit layout whatever the source
                // buffer held.
                m_bitmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);

                m_height = height;
                m_width = width;
                m_aspectratio = (float)m_width / (float)m_height;
                m_bytePerPixel = (Image.GetPixelFormatSize(PixelFormat.Format24bppRgb) / 8);

                m_histogram = new float[m_bytePerPixel, 256];
                m_histMin = new Int32[m_bytePerPixel];
                m_histMax = new Int32[m_bytePerPixel];
                m_histTop = new Int32[m_bytePerPixel];

                // The lock stays open through the copy loop below, because Scan0 is only valid
                // while the bitmap is locked.
                BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadWrite, m_bitmap.PixelFormat);
                m_stride = bmpdata.Stride;

                Int32 x, y = 0;
                Int32 byte_pos = 0, byte_pos_row = 0;
                // Raw pointer to the first byte of the top row; writing through it needs the
                // unsafe context of this constructor.
                byte* firstPixel = (byte*)bmpdata.Scan0.ToPointer();
                for (y = 0; y < m_height; y++)
                {

                    // The same offset indexes both the source array and the bitmap memory, so the
                    // buffer must use this bitmap's stride, padding included; it must hold at
                    // least stride*(height-1) + width*3 bytes.
                    byte_pos = byte_pos_row;
                    for (x = 0; x < m_width; x++)
                    {
                        // Three bytes per pixel are copied one at a time, in the B, G, R order
                        // that 24-bit GDI+ bitmaps store in memory.
                        firstPixel[byte_pos + 0] = bits[byte_pos + 0]; // B
                        firstPixel[byte_pos + 1] = bits[byte_pos + 1]; // G
                        firstPixel[byte_pos + 2] = bits[byte_pos + 2]; // R
                        byte_pos += m_bytePerPixel;
                    }
                    // Each new row starts one stride further on, not width*3 further, which skips
                    // the row padding; with width 101 row 1 begins at byte 304.
                    byte_pos_row += m_stride;
                }
                // Unlocking writes the copied pixels back into the bitmap and ends the pointer's
                // validity.
                m_bitmap.UnlockBits(bmpdata);
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(Byte[] bits, int width, int height): ", ex.Message), "Error");
            }
        }

        // create from file
        public clsBMP(String filename) : this(filename, enmLoadScaleFactor.ORIGINALSIZE) { }

        /// <summary>
        /// Loads an image file, either through the clsIPP JPEG decoder or through Bitmap, and then
        /// reduces it by the integer scale factor when one other than original size is asked for.
        /// </summary>
        public clsBMP(String filename, enmLoadScaleFactor scalefactor)
        {
            try
            {
                // Takes the last four characters and upper-cases them, so ".jpg" and ".JPG" match
                // but a ".jpeg" name takes the Bitmap path.
                String extension = filename.Substring(filename.Length - 4, 4).ToUpper();
                if (USEIPP && extension == ".JPG")
                {
                    // On this path the scale factor is passed straight to the decoder, which is
                    // why the resize step below skips it.
                    clsIPP.DecodeJPGFileToGeneralBuffer(filename, ref m_bitmap, (Int32)scalefactor);
                }
                else
                {
                    // Bitmap keeps the file's own pixel format, so bytes per pixel below may be 3,
                    // 4 or other values.
                    m_bitmap = new Bitmap(filename);
                }

                m_height = m_bitmap.Height;
                m_width = m_bitmap.Width;
                m_aspectratio = (float)m_width / (float)m_height;
                // Unlike the buffer and blank constructors, bytes per pixel here comes from the
                // loaded format; a 32-bit file gives 4 and four histogram rows.
                m_bytePerPixel = (Image.GetPixelFormatSize(m_bitmap.PixelFormat) / 8);

                m_histogram = new float[m_bytePerPixel, 256];
                m_histMin = new Int32[m_bytePerPixel];
                m_histMax = new Int32[m_bytePerPixel];
                m_histTop = new Int32[m_bytePerPixel];

                // A read-only lock is enough here, since only the stride is read.
                BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
                m_stride = bmpdata.Stride;
                m_bitmap.UnlockBits(bmpdata);

                // Scaling applies only when the decoder did not already scale, so a JPEG read
                // through clsIPP is never reduced twice.
                if (!(USEIPP && extension == ".JPG") && scalefactor != enmLoadScaleFactor.ORIGINALSIZE)
                {
                    // Integer division that rounds up, so no edge pixels are dropped; for width
                    // 1001 and factor 4 this gives (1001 + 3) / 4 = 251.
                    Int32 newWidth = (m_width + (Int32)scalefactor - 1) / (Int32)scalefactor;
                    Int32 newHeight = (m_height + (Int32)scalefactor - 1) / (Int32)scalefactor;
                    // Resize is expected to replace the bitmap and refresh the cached size,
                    // because the width, height and stride set above still describe the full
                    // image.
                    Resize(newWidth, newHeight, InterpolationMode.Bilinear);
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(string filename): ", ex.Message), "Error");
            }
        }

        // from file
        public clsBMP(String filename, Rectangle area)
        {
            // The whole file is loaded first, and only the clamped region is kept in this object.
            Bitmap org = new Bitmap(filename);

            // Brings the origin into the image and then limits the size to what fits from there;
            // for a 100-pixel-wide image, X = -5 and Width = 200 become X = 0 and Width = 100,
            // while X = 120 becomes X = 99 with Width 1.
            area.X = clsMath.Clamp(area.X, 0, org.Width - 1);
            area.Y = clsMath.Clamp(area.Y, 0, org.Height - 1);
            area.Width = clsMath.Clamp(area.Width, 1, org.Width - area.X);
            area.Height = clsMath.Clamp(area.Height, 1, org.Height - area.Y);

            try
            {
                // Clone with the source's pixel format copies only the chosen rectangle into a
                // new, independent bitmap.
                m_bitmap = org.Clone(area, org.PixelFormat);
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(clsBMP cbmp, Rectangle area): ", ex.Message, ", area.X:", area.X.ToString(), ", area.Y:", area.Y.ToString(), ", area.Width:", area.Width.ToString(), ", area.Height:", area.Height.ToString()), "Error");
            }

            // The size comes from the clamped area, which matches the cloned bitmap.
            m_height = area.Height;
            m_width = area.Width;
            m_aspectratio = (float)m_width / (float)m_height;
            m_bytePerPixel = (Image.GetPixelFormatSize(m_bitmap.PixelFormat) / 8);


            m_histogram = new float[m_bytePerPixel, 256];
            m_histMin = new Int32[m_bytePerPixel];
            m_histMax = new Int32[m_bytePerPixel];
            m_histTop = new Int32[m_bytePerPixel];

            // Stride is read from the new cropped bitmap; it can be smaller than the source's
            // stride because rows are shorter.
            BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
            m_stride = bmpdata.Stride;
            m_bitmap.UnlockBits(bmpdata);

        }

        // make a copy
        public clsBMP(clsBMP cbmp)
        {
            try
            {
                // Cloning the full rectangle gives an independent pixel copy, so later edits on
                // either object do not affect the other.
                m_bitmap = (Bitmap)cbmp.bitmap.Clone(new Rectangle(0, 0, cbmp.width, cbmp.height), cbmp.bitmap.PixelFormat);

                m_height = cbmp.height;
                m_width = cbmp.width;
                m_aspectratio = cbmp.aspectratio;
                m_bytePerPixel = cbmp.bytePerPixel;
                // Stride and bytes per pixel are copied rather than measured again, which holds
                // because the clone keeps the same size and pixel format.
                m_stride = cbmp.stride;

                // Array Clone copies these value-type arrays element by element, so the new object
                // starts with the source's histogram data but in arrays of its own.
                m_histogram = (float[,])cbmp.histogramm.Clone();
                m_histMin = (Int32[])cbmp.m_histMin.Clone();
                m_histMax = (Int32[])cbmp.m_histMax.Clone();
                m_histTop = (Int32[])cbmp.m_histTop.Clone();
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(clsBMP cbmp): ", ex.Message, ", cbmp.width:", cbmp.width.ToString(), ", cbmp.height:", cbmp.height.ToString()), "Error");
            }
        }

        // make a copy
        public clsBMP(Bitmap bitmap)
        {
            try
            {
                // Clones the caller's bitmap so this object owns its own pixels and the caller may
                // dispose or change the original.
                m_bitmap = (Bitmap)bitmap.Clone(new Rectangle(0, 0, bitmap.Width, bitmap.Height), bitmap.PixelFormat);
            }
            catch (Exception ex)
            {
                String errstr = string.Concat("Exception in clsBMP(Bitmap bitmap): ", ex.Message, ", bitmap.Width:", bitmap.Width.ToString(), ", bitmap.Height:", bitmap.Height.ToString());
                MessageBox.Show(errstr, "Error");
            }

            // Dimensions and format are read from the source bitmap, which match the clone's.
            m_height = bitmap.Height;
            m_width = bitmap.Width;
            m_aspectratio = (float)m_width / (float)m_height;
            m_bytePerPixel = (Image.GetPixelFormatSize(bitmap.PixelFormat) / 8);

            // The histogram is not copied from anywhere; it starts zeroed.
            m_histogram = new float[m_bytePerPixel, 256];
            m_histMin = new Int32[m_bytePerPixel];
            m_histMax = new Int32[m_bytePerPixel];
            m_histTop = new Int32[m_bytePerPixel];

            // The stride comes from the cloned bitmap, the one this object keeps.
            BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
            m_stride = bmpdata.Stride;
            m_bitmap.UnlockBits(bmpdata);

        }

        // make a copy of an area
        public clsBMP(clsBMP cbmp, Rectangle area)
        {
            // Same clamping as the file-region constructor, but bounded by the source object's
            // cached width and height instead of a freshly loaded file.
            area.X = clsMath.Clamp(area.X, 0, cbmp.width - 1);
            area.Y = clsMath.Clamp(area.Y, 0, cbmp.height - 1);
            area.Width = clsMath.Clamp(area.Width, 1, cbmp.width - area.X);
            area.Height = clsMath.Clamp(area.Height, 1, cbmp.height - area.Y);

            try
            {
                Bitmap dst = null;
                // USEIPP chooses the clsIPP crop routine, which fills dst by reference; otherwise
                // Bitmap.Clone cuts the region out.
                if (USEIPP)
                {
                    clsIPP.Crop(cbmp.bitmap, ref dst, area);
                    m_bitmap = dst;
                }
                else
                {
                    // Keeps the source's pixel format, so the crop has the same bytes per pixel as
                    // cbmp.
                    m_bitmap = (Bitmap)cbmp.bitmap.Clone(area, cbmp.bitmap.PixelFormat);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Concat("Exception in clsBMP(clsBMP cbmp, Rectangle area): ", ex.Message, ", area.X:", area.X.ToString(), ", area.Y:", area.Y.ToString(), ", area.Width:", area.Width.ToString(), ", area.Height:", area.Height.ToString()), "Error");
            }

            // The size is taken from the clamped area, not from the new bitmap, so the two must
            // agree for the lock below to cover the image.
            m_height = area.Height;
            m_width = area.Width;
            m_aspectratio = (float)m_width / (float)m_height;
            m_bytePerPixel = (Image.GetPixelFormatSize(m_bitmap.PixelFormat) / 8);

            m_histogram = new float[m_bytePerPixel, 256];
            m_histMin = new Int32[m_bytePerPixel];
            m_histMax = new Int32[m_bytePerPixel];
            m_histTop = new Int32[m_bytePerPixel];

            // The stride is read from the cropped bitmap itself, since a narrower crop has shorter
            // rows than its source.
            BitmapData bmpdata = m_bitmap.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, m_bitmap.PixelFormat);
            m_stride = bmpdata.Stride;
            m_bitmap.UnlockBits(bmpdata);
        }
    } // class clsBMP
} // namespace TORLATIX
