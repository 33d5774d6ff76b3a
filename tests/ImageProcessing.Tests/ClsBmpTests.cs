/*
 * NUnit tests for clsBMP image operations and for clsTranslator. The images are small bitmaps
 * built in code: seeded noise from Noise, or a background with shapes drawn by Filled. The
 * expected values are hand-traced pixels, a brute-force median, or the same operation run on
 * another pixel format. clsBMP.USEIPP is a static flag shared by every test. SetUp clears it and
 * TearDown sets it back to true. Tests that switch it on partway reset it to false, so their later
 * steps run the default path again. Each test writes its files into its own temporary directory,
 * which TearDown deletes recursively.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NUnit.Framework;
using TORLATIX.Base.MH.CS;

namespace ImageProcessing.Tests
{
    // The library's own (managed) code paths: USEIPP is cleared for every test.
    [TestFixture]
    public class ClsBmpTests
    {
        /// <summary>
        /// Per-test scratch directory, unique through a fresh Guid, for saved images and language
        /// files.
        /// </summary>
        string dir;

        [SetUp]
        public void SetUp()
        {
            // USEIPP is static, so it must be set again before each test rather than once per
            // fixture.
            clsBMP.USEIPP = false;
            dir = Path.Combine(Path.GetTempPath(), "ip-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
        }

        [TearDown]
        public void TearDown()
        {
            clsBMP.USEIPP = true;
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// The same seed always gives the same pixels, so two calls with one seed but different
        /// formats hold the same content. Color.FromArgb with three arguments gives alpha 255, so
        /// 32-bit noise is fully opaque.
        /// </summary>
        static Bitmap Noise(int w, int h, int seed, PixelFormat format = PixelFormat.Format24bppRgb)
        {
            Random rnd = new Random(seed);
            Bitmap b = new Bitmap(w, h, format);
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                    b.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)));
            return b;
        }

        /// <summary>
        /// The Graphics is disposed before the bitmap is returned, so every drawing call is
        /// finished on it.
        /// </summary>
        static Bitmap Filled(int w, int h, Color background, Action<Graphics> draw)
        {
            Bitmap b = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(b))
            {
                g.Clear(background);
                draw(g);
            }
            return b;
        }

        /// <summary>
        /// Only the blue channel is tested, which is enough because the images it is used on hold
        /// only black and white.
        /// </summary>
        static bool IsWhite(clsBMP img, int x, int y) { return img.bitmap.GetPixel(x, y).B == 255; }

        [Test]
        public void LoadScaleCropAndSaveInEachFormat()
        {
            Bitmap src = Noise(40, 30, 1);
            string png = Path.Combine(dir, "a.png");
            // PNG is lossless, so the pixels read back must match the source exactly.
            new clsBMP(src).SavePNG(png);

            clsBMP img = new clsBMP(png);
            Assert.AreEqual(src.GetPixel(7, 9), img.bitmap.GetPixel(7, 9));
            img.SaveBMP(Path.Combine(dir, "a.bmp"));
            img.SaveJPG(Path.Combine(dir, "a.jpg"), 90);
            // BMP is lossless too and can be compared pixel by pixel; JPEG is lossy, so only its
            // size is checked.
            Assert.AreEqual(src.GetPixel(39, 29), new clsBMP(Path.Combine(dir, "a.bmp")).bitmap.GetPixel(39, 29));
            Assert.AreEqual(new Size(40, 30), clsBMP.GetImageSize(Path.Combine(dir, "a.jpg")));

            // ONEHALF halves each side: 40x30 becomes 20x15, on the default path and again with
            // USEIPP on.
            clsBMP half = new clsBMP(png, clsBMP.enmLoadScaleFactor.ONEHALF);
            Assert.AreEqual(new Size(20, 15), new Size(half.width, half.height));
            clsBMP.USEIPP = true;
            half = new clsBMP(png, clsBMP.enmLoadScaleFactor.ONEHALF);
            clsBMP.USEIPP = false;
            Assert.AreEqual(new Size(20, 15), new Size(half.width, half.height));
            // The rectangle runs past the 40x30 image and is clipped to x 30..39 and y 20..29,
            // which gives 10x10. Crop pixel (1,2) is therefore source pixel (31,22).
            clsBMP crop = new clsBMP(png, new Rectangle(30, 20, 50, 50));
            Assert.AreEqual(new Size(10, 10), new Size(crop.width, crop.height));
            Assert.AreEqual(src.GetPixel(31, 22), crop.bitmap.GetPixel(1, 2));
        }

        [Test]
        public void RotatedImageIsFilteredWithItsOwnRowLength()
        {
            // 5x3 at 24 bits has 16-byte rows, 3x5 has 12-byte rows.
            Bitmap src = Noise(5, 3, 2);
            clsBMP img = new clsBMP(src);
            img.RotateFlip(RotateFlipType.Rotate90FlipNone);
            img.InvertFilter();
            Assert.AreEqual(new Size(3, 5), new Size(img.width, img.height));
            // A 90° clockwise turn sends source (x,y) of an image with h rows to (h-1-y, x):
            // source (1,0) with h=3 lands at (2,1).
            Color o = src.GetPixel(1, 0), r = img.bitmap.GetPixel(2, 1);
            Assert.AreEqual(Color.FromArgb(255 - o.R, 255 - o.G, 255 - o.B), r);

            // A resized image has been drawn on by a Graphics, and turns as well.
            img.Resize(6, 10, InterpolationMode.NearestNeighbor);
            img.RotateFlip(RotateFlipType.Rotate270FlipNone);
            // Turning the 6x10 resized image by 270° swaps its sides, giving 10x6.
            Assert.AreEqual(new Size(10, 6), img.bitmap.Size);
        }

        [Test]
        public void FillCopyAndGrayStayInsideTheirRegion()
        {
            clsBMP img = new clsBMP(Filled(50, 40, Color.FromArgb(10, 100, 200), g => { }));
            // The rectangle covers x 5..11 and y 6..13. The checks take the last pixel inside,
            // (11,13), and its neighbours just right of it and just below it.
            img.FillImage(Color.Red, new Rectangle(5, 6, 7, 8));
            Assert.AreEqual(Color.FromArgb(255, 0, 0), img.bitmap.GetPixel(11, 13));
            Assert.AreEqual(Color.FromArgb(10, 100, 200), img.bitmap.GetPixel(12, 13));
            Assert.AreEqual(Color.FromArgb(10, 100, 200), img.bitmap.GetPixel(11, 14));

            // The region's corner moves from (5,6) to (30,20), so source (11,13) lands at (36,27).
            img.CopyRegion(new Rectangle(5, 6, 7, 8), new Point(30, 20));
            Assert.AreEqual(Color.FromArgb(255, 0, 0), img.bitmap.GetPixel(36, 27));

            img.GrayFilter(new Rectangle(30, 20, 3, 3));
            // Only red is nonzero: 76*255 = 19380, and shifting right by 8 gives 75 for every
            // channel.
            byte gray = (byte)((76 * 255) >> 8);
            Assert.AreEqual(Color.FromArgb(gray, gray, gray), img.bitmap.GetPixel(32, 22));
            // The 3x3 gray region spans x 30..32 and y 20..22, so (33,22) and (32,23) stay red.
            Assert.AreEqual(Color.FromArgb(255, 0, 0), img.bitmap.GetPixel(33, 22));
            Assert.AreEqual(Color.FromArgb(255, 0, 0), img.bitmap.GetPixel(32, 23));
        }

        [Test]
        public void RegionOperationsChangeA32BitImageAsA24BitOne()
        {
            Rectangle r = new Rectangle(20, 10, 15, 12);
            // Each operation runs on a 24-bit and a 32-bit image with the same noise; b is a
            // second image used as a source. The results of GetColorSum and of the stitching
            // constructor are discarded, so for those two only the unchanged input is compared.
            Action<clsBMP, clsBMP>[] ops = {
                (img, b) => img.FillImage(Color.Red, r),
                (img, b) => img.GrayFilter(r),
                (img, b) => img.EdgeFilterX(2, r),
                (img, b) => img.GetColorSum(r),
                (img, b) => img.FillImage(b, r, 5, 3),
                (img, b) => new clsBMP(img, r, b, r),
            };
            for (int i = 0; i < ops.Length; i++)
            {
                clsBMP[] results = new clsBMP[2];
                foreach (PixelFormat format in new[] { PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb })
                {
                    clsBMP img = new clsBMP(Noise(50, 40, 7, format));
                    ops[i](img, new clsBMP(Noise(50, 40, 8, format)));
                    // Slot 0 holds the 24-bit result and slot 1 the 32-bit result.
                    results[format == PixelFormat.Format24bppRgb ? 0 : 1] = img;
                }
                for (int y = 0; y < 40; y++)
                    for (int x = 0; x < 50; x++)
                        Assert.AreEqual(results[0].bitmap.GetPixel(x, y), results[1].bitmap.GetPixel(x, y), "operation {0} at ({1}, {2})", i, x, y);
            }
        }

        [Test]
        public void CopyOfAnAreaThroughIppKeepsEveryByteOfEachPixel()
        {
            foreach (PixelFormat format in new[] { PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb })
            {
                clsBMP img = new clsBMP(Noise(50, 40, 7, format));
                // The copy made with USEIPP off is the reference for the copy of the same area
                // made with it on.
                clsBMP cloned = new clsBMP(img, new Rectangle(10, 10, 30, 20));
                clsBMP.USEIPP = true;
                clsBMP cropped = new clsBMP(img, new Rectangle(10, 10, 30, 20));
                for (int y = 0; y < 20; y++)
                    for (int x = 0; x < 30; x++)
                        Assert.AreEqual(cloned.bitmap.GetPixel(x, y), cropped.bitmap.GetPixel(x, y), "{0} at ({1}, {2})", format, x, y);
                // The flag is reset inside the loop, so the next format's reference copy again
                // uses the default path.
                clsBMP.USEIPP = false;
            }
        }

        [Test]
        public void FiltersBinarizeAndFindEdges()
        {
            // Left half 40, right half 200.
            clsBMP img = new clsBMP(Filled(20, 10, Color.FromArgb(40, 40, 40), g => g.FillRectangle(new SolidBrush(Color.FromArgb(200, 200, 200)), 10, 0, 10, 10)));
            clsBMP bin = new clsBMP(img);
            // With threshold 128, the left half at 40 turns black and the right half at 200 turns
            // white. Columns 9 and 10 sit on either side of the step.
            bin.BinarizeFilter(128);
            Assert.AreEqual(Color.FromArgb(0, 0, 0), bin.bitmap.GetPixel(9, 5));
            Assert.AreEqual(Color.FromArgb(255, 255, 255), bin.bitmap.GetPixel(10, 5));

            // Flat areas give no gradient. At column 9 the step from 40 to 200 is far larger than
            // 255, and the test expects 255 there.
            img.SobelFilter();
            Assert.AreEqual(0, img.bitmap.GetPixel(5, 5).R);
            Assert.AreEqual(255, img.bitmap.GetPixel(9, 5).R);
            Assert.AreEqual(0, img.bitmap.GetPixel(15, 5).R);

            // A bright disc: its edges fall and rise in every direction, and the thinned ring is
            // its own mirror image.
            Bitmap disc = new Bitmap(41, 41, PixelFormat.Format24bppRgb);
            // The disc has radius 12 (12² = 144) and is centred at (20,20), so the image is
            // symmetric about column 20.
            for (int y = 0; y < 41; y++)
                for (int x = 0; x < 41; x++)
                    disc.SetPixel(x, y, (x - 20) * (x - 20) + (y - 20) * (y - 20) <= 144 ? Color.FromArgb(200, 200, 200) : Color.FromArgb(40, 40, 40));
            clsBMP ring = new clsBMP(disc);
            ring.NonMaxSuppression(ring.Rect, true, true);
            // Column x is compared with column 40-x; column 20 is the axis and is not checked.
            for (int y = 0; y < 41; y++)
                for (int x = 0; x < 20; x++)
                    Assert.AreEqual(ring.bitmap.GetPixel(x, y), ring.bitmap.GetPixel(40 - x, y), "at {0},{1}", x, y);
        }

        /// <summary>
        /// The window holds (2r+1)² values, an odd count, so index Count/2 after sorting is the
        /// exact median: for r=1, 9 values and index 4. The caller keeps (x,y) at least r pixels
        /// from every edge.
        /// </summary>
        static int BruteMedian(Bitmap b, int x, int y, int r, Func<Color, int> channel)
        {
            var values = new System.Collections.Generic.List<int>();
            for (int dy = -r; dy <= r; dy++)
                for (int dx = -r; dx <= r; dx++) values.Add(channel(b.GetPixel(x + dx, y + dy)));
            values.Sort();
            return values[values.Count / 2];
        }

        [TestCase(1)]
        [TestCase(2)]
        [TestCase(3)]
        public void MedianFilterMatchesBruteForceMedian(int radius)
        {
            Bitmap src = Noise(23, 19, 3);
            clsBMP img = new clsBMP(src), img2 = new clsBMP(src);
            img.MedianFilter(radius);
            img2.MedianFilter(radius, false);
            // The two calls must give the same brightness values whether or not the second
            // argument is false.
            CollectionAssert.AreEqual(img.GetBrightness(), img2.GetBrightness());
            // Only pixels whose whole window fits inside the image are checked; border handling is
            // not asserted.
            for (int y = radius; y < 19 - radius; y++)
                for (int x = radius; x < 23 - radius; x++)
                {
                    Color c = img.bitmap.GetPixel(x, y);
                    Assert.AreEqual(BruteMedian(src, x, y, radius, p => p.R), c.R, "R at {0},{1}", x, y);
                    Assert.AreEqual(BruteMedian(src, x, y, radius, p => p.G), c.G, "G at {0},{1}", x, y);
                    Assert.AreEqual(BruteMedian(src, x, y, radius, p => p.B), c.B, "B at {0},{1}", x, y);
                }
        }

        [Test]
        public void MorphologyGrowsAndShrinksByTheDisc()
        {
            // Radius 2 takes every offset with dx*dx + dy*dy <= 5.
            clsBMP dot = new clsBMP(Filled(15, 15, Color.Black, g => g.FillRectangle(Brushes.White, 7, 7, 1, 1)));
            // Offsets in a 5x5 square with dx²+dy² ≤ 5 number 1+4+4+4+8 = 21. That is the square
            // without its four corners, where the squared distance is 8.
            dot.DoMorphology(2, clsBMP.enmMorphOperation.DILATE);
            for (int y = 0; y < 15; y++)
                for (int x = 0; x < 15; x++)
                    Assert.AreEqual((x - 7) * (x - 7) + (y - 7) * (y - 7) <= 5, IsWhite(dot, x, y), "at {0},{1}", x, y);
            Assert.AreEqual(Color.FromArgb(255, 255, 255), dot.bitmap.GetPixel(7, 7));

            clsBMP square = new clsBMP(Filled(15, 15, Color.Black, g => g.FillRectangle(Brushes.White, 3, 3, 9, 9)));
            // The square spans 3..11. Erosion clears its outer ring, so (3,7) and (4,3) on that
            // ring turn black and the inner corner (4,4) stays white.
            square.DoMorphology(1, clsBMP.enmMorphOperation.ERODE);
            Assert.IsFalse(IsWhite(square, 3, 7));
            Assert.IsTrue(IsWhite(square, 4, 4));
            Assert.IsFalse(IsWhite(square, 4, 3));

            clsBMP open = new clsBMP(Filled(15, 15, Color.Black, g => { g.FillRectangle(Brushes.White, 2, 2, 1, 1); g.FillRectangle(Brushes.White, 6, 6, 7, 7); }));
            // Opening removes the isolated pixel at (2,2) but keeps the 7x7 block, down to its
            // corner (6,6).
            open.DoMorphology(1, clsBMP.enmMorphOperation.OPEN);
            Assert.IsFalse(IsWhite(open, 2, 2));
            Assert.IsTrue(IsWhite(open, 6, 6));
        }

        [Test]
        public void ChainCodeTracesEachObject()
        {
            // A 3x2 white block at (4,5) and a single pixel at (10,1).
            clsBMP img = new clsBMP(Filled(14, 10, Color.Black, g => { g.FillRectangle(Brushes.White, 4, 5, 3, 2); g.FillRectangle(Brushes.White, 10, 1, 1, 1); }));
            // Each code letter is one pixel edge walked around the object. The 3x2 block gives 2
            // s, 3 e, 2 n and 3 w, ten steps; a single pixel gives four.
            ArrayList chains = img.GetChaincode(0, 255);
            Assert.AreEqual(2, chains.Count);
            sChaincode dot = (sChaincode)chains[0], block = (sChaincode)chains[1];
            Assert.AreEqual(new Point(10, 1), dot.start);
            Assert.AreEqual("senw", dot.code);
            Assert.AreEqual(new Point(4, 5), block.start);
            Assert.AreEqual("sseeennwww", block.code);
            Assert.AreEqual(6, block.area);

            // Inside a region the start is counted from the region's corner.
            sChaincode inRegion = img.GetChaincode(new Rectangle(2, 3, 9, 6), 0, 255);
            Assert.AreEqual(new Point(2, 2), inRegion.start);
            Assert.AreEqual("sseeennwww", inRegion.code);
            Assert.AreEqual(6, inRegion.area);
        }

        [Test]
        public void HoughFindsADrawnLine()
        {
            clsBMP img = new clsBMP(Filled(200, 150, Color.White, g => g.DrawLine(new Pen(Color.Black, 3), 20, 130, 180, 30)));
            Hashtable lines = img.LineHoughTransformation(0, 179);
            Assert.AreEqual(1, lines.Count);
            Point[] line = (Point[])lines[0];
            // The two ends are sorted by X because their order in the array is not asserted. The
            // ends may be 3 pixels off, or 6 in Y at the right end.
            Point[] ends = line.OrderBy(p => p.X).ToArray();
            Assert.That(Math.Abs(ends[0].X - 20) <= 3 && Math.Abs(ends[0].Y - 130) <= 3, "start {0}", ends[0]);
            Assert.That(Math.Abs(ends[1].X - 180) <= 3 && Math.Abs(ends[1].Y - 30) <= 6, "end {0}", ends[1]);
        }

        [Test]
        public void StatisticsOfARegion()
        {
            // 32-bit image: blue 60, green 120, red 180 on the left, black on the right.
            Bitmap b = new Bitmap(8, 4, PixelFormat.Format32bppArgb);
            // FromArgb takes red, green, blue in that order, so the sums come back blue first: 60,
            // 120, 180.
            using (Graphics g = Graphics.FromImage(b)) { g.Clear(Color.Black); g.FillRectangle(new SolidBrush(Color.FromArgb(180, 120, 60)), 0, 0, 4, 4); }
            clsBMP img = new clsBMP(b);
            float[] mean = img.GetColorSum(new Rectangle(1, 1, 2, 2));
            CollectionAssert.AreEqual(new float[] { 60, 120, 180 }, mean);
            // Columns 2..5 are half coloured and half black, so each channel mean is halved: 30,
            // 60, 90.
            CollectionAssert.AreEqual(new float[] { 30, 60, 90 }, img.GetColorSum(new Rectangle(2, 0, 4, 4)));

            sProjection proj = img.Projection();
            // Each row has four coloured pixels and each coloured column has four rows; 240 is
            // 4×60, and 60 is the blue value.
            CollectionAssert.AreEqual(new[] { 240, 240, 240, 240 }, proj.horizontal);
            CollectionAssert.AreEqual(new[] { 240, 240, 240, 240, 0, 0, 0, 0 }, proj.vertical);
            CollectionAssert.AreEqual(new[] { 60, 0 }, img.GetMaxMinIntensity());
        }

        [Test]
        public void CorrelationFindsACutOutTemplate()
        {
            clsBMP img = new clsBMP(Noise(40, 30, 4));
            clsBMP template = new clsBMP(img, new Rectangle(17, 9, 8, 6));
            float probability = 0;
            // The template is an exact copy taken from (17,9), so the search over the whole image
            // finds that location with probability 1.
            Rectangle found = img.FCorrelate(template, new Rectangle(0, 0, 40, 30), ref probability);
            Assert.AreEqual(new Point(17, 9), found.Location);
            Assert.AreEqual(1.0f, probability, 1e-4);
        }

        [Test]
        public void PipeScansSwapRowsAndMeasureTheJoint()
        {
            // A black band, columns 47..52, on white.
            clsBMP joint = new clsBMP(Filled(100, 20, Color.White, g => g.FillRectangle(Brushes.Black, 47, 0, 6, 20)));
            // The expected 5 is the distance from the first black column to the last, 52 minus 47,
            // not the band's six columns.
            Assert.AreEqual(5, joint.CalcJointWidth(50));

            Bitmap src = Noise(6, 5, 5);
            clsBMP img = new clsBMP(src);
            img.SwapImageRegion(2, false);
            Assert.AreEqual(src.GetPixel(3, 2), img.bitmap.GetPixel(3, 0));
            // With 5 rows and argument 2, row 2 comes out at the top and row 0 at row 3; rows move
            // round as a block.
            Assert.AreEqual(src.GetPixel(3, 0), img.bitmap.GetPixel(3, 3));
        }

        [Test]
        public void StitchJoinsTwoRegions()
        {
            Bitmap src = Noise(30, 10, 6);
            clsBMP left = new clsBMP(src), right = new clsBMP(src);
            // The left and right regions are adjacent strips of the same source, so the stitched
            // 30x10 image equals the source.
            clsBMP joined = new clsBMP(left, new Rectangle(0, 0, 12, 10), right, new Rectangle(12, 0, 18, 10));
            Assert.AreEqual(new Size(30, 10), joined.bitmap.Size);
            for (int x = 0; x < 30; x++)
                Assert.AreEqual(src.GetPixel(x, 7), joined.bitmap.GetPixel(x, 7), "column {0}", x);

            clsBMP canvas = new clsBMP(Filled(30, 10, Color.Black, g => { }));
            canvas.FillImage(right, new Rectangle(20, 2, 5, 5), 3, 4);
            // The region's corner (20,2) is placed at (3,4), so source (21,3) lands at (4,5).
            Assert.AreEqual(src.GetPixel(21, 3), canvas.bitmap.GetPixel(4, 5));

            // A right region shorter than the left one leaves the rows below it empty.
            joined = new clsBMP(left, new Rectangle(0, 0, 12, 10), right, new Rectangle(12, 0, 18, 5));
            Assert.AreEqual(src.GetPixel(20, 4), joined.bitmap.GetPixel(20, 4));
            // The right region has only 5 rows, so row 7 on that side stays black.
            Assert.AreEqual(Color.FromArgb(0, 0, 0), joined.bitmap.GetPixel(20, 7));
        }

        [Test]
        public void TranslatorSetsFormTexts()
        {
            // The file names follow LANGUAGE_Viewer.lng. Keys are the form name or a
            // container.control path under the form's section, and only the UK file has the
            // toolStrip1.mnuOpen key.
            File.WriteAllText(Path.Combine(dir, "UK_Viewer.lng"), "[frmMain]\nfrmMain=Pipe Assistant\npanel1.btnOk=OK\ntoolStrip1.mnuOpen=Open\n");
            File.WriteAllText(Path.Combine(dir, "GERMANY_Viewer.lng"), "[frmMain]\nfrmMain=Rohr-Assistent\npanel1.btnOk=Gut\n");
            clsTranslator translator = new clsTranslator(new DirectoryInfo(dir));
            // The languages come back sorted, GERMANY before UK.
            CollectionAssert.AreEqual(new[] { "GERMANY", "UK" }, translator.GetValvaRiaLanguages());
            Assert.AreEqual("de", translator.GetISOBaseLanguage("GERMANY"));

            Form form = new Form { Name = "frmMain", Text = "designer" };
            Panel panel = new Panel { Name = "panel1" };
            Button ok = new Button { Name = "btnOk", Text = "designer" };
            ToolStrip strip = new ToolStrip { Name = "toolStrip1" };
            ToolStripButton open = new ToolStripButton { Name = "mnuOpen", Text = "designer" };
            panel.Controls.Add(ok);
            strip.Items.Add(open);
            form.Controls.Add(panel);
            form.Controls.Add(strip);

            // The lower-case "uk" still selects the UK file.
            translator.Translate(form, "uk", false);
            Assert.AreEqual("Pipe Assistant", form.Text);
            Assert.AreEqual("OK", ok.Text);
            Assert.AreEqual("Open", open.ToolTipText);
            translator.Translate(form, "GERMANY", false);
            Assert.AreEqual("Gut", ok.Text);
            // The German file has no toolStrip1.mnuOpen key, yet the button's Text is expected to
            // read the UK value.
            Assert.AreEqual("Open", open.Text);
        }
    }
}
