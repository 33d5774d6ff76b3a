/*
 * Checks clsCameraCalibrator against chessboard images drawn with a known camera: focal length
 * 600, centre (320,240) in a 640x480 image, and radial distortion k1 = -1. The first test draws
 * six tilted views and lets a timer click OK in the calibrator's folder dialog. It then checks the
 * result, the settings the calibrator writes, the undistorted preview and a reload of the saved
 * parameters. The second test writes the parameters by hand and runs the example's undistort job
 * as separate processes, once without a display and once with one.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using NUnit.Framework;
using TORLATIX.Base.MH.CS;

namespace ImageProcessing.Tests
{
    [TestFixture]
    public class CalibrationTests
    {
        /// <summary>
        /// Focal length in pixels per unit of u and v. Calibration must recover it to within 5
        /// percent, that is 30 pixels.
        /// </summary>
        const double Focal = 600;

        // A board of 9x6 squares (8x5 inner corners) of 40 units, turned by the two angles and seen
        // 900 units away by a pinhole camera with the given focal length and its centre in the middle,
        // whose lens moves each corner by the radial distortion k1 (r measured in focal lengths).
        static Bitmap Chessboard(double turnX, double turnY, double k1 = 0)
        {
            Bitmap b = new Bitmap(640, 480, PixelFormat.Format24bppRgb);
            Func<double, double, PointF> project = (x, y) =>
            {
                // The point is turned about the y axis by turnY, then about the x axis by turnX,
                // then pushed 900 units along z, so the board centre (0,0) lands at (320,240).
                double x1 = x * Math.Cos(turnY), z1 = -x * Math.Sin(turnY);
                double y2 = y * Math.Cos(turnX) - z1 * Math.Sin(turnX), z2 = y * Math.Sin(turnX) + z1 * Math.Cos(turnX) + 900;
                // The scale is Focal times 1 + k1*r². With k1 = -1, the point x=180, y=0 on an
                // unturned board has u = 0.2 and r² = 0.04, so it is drawn 600*0.96*0.2 = 115.2
                // pixels right of centre instead of 120.
                double u = x1 / z2, v = y2 / z2, s = Focal * (1 + k1 * (u * u + v * v));
                return new PointF((float)(320 + s * u), (float)(240 + s * v));
            };
            using (Graphics g = Graphics.FromImage(b))
            {
                g.Clear(Color.White);
                // Squares where r + c is even are black, starting with the top-left one; x runs
                // from -180 to 180 and y from -120 to 120, so the board is centred.
                for (int r = 0; r < 6; r++)
                    for (int c = 0; c < 9; c++)
                        if ((r + c) % 2 == 0)
                        {
                            double x = c * 40 - 180, y = r * 40 - 120;
                            g.FillPolygon(Brushes.Black, new[] { project(x, y), project(x + 40, y), project(x + 40, y + 40), project(x, y + 40) });
                        }
            }
            return b;
        }

        static Button FindOk(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                // Searches depth-first through nested containers and returns the first button
                // marked as OK by its DialogResult or its text.
                Button b = c as Button ?? FindOk(c);
                if (b != null && (b.DialogResult == DialogResult.OK || b.Text == "OK")) return b;
            }
            return null;
        }

        [Test]
        public void CalibratesFromChessboardImagesAndUndistorts()
        {
            string dir = Path.Combine(Path.GetTempPath(), "ip-calib-" + Guid.NewGuid().ToString("N"));
            string images = Path.Combine(dir, "CalibrationImages");
            Directory.CreateDirectory(images);
            // Six (turnX, turnY) pairs in radians, chosen so the calibration sees the board tilted
            // in different directions.
            double[,] turns = { { 0.1, 0 }, { 0.4, 0 }, { -0.3, 0.2 }, { 0, 0.45 }, { 0.3, -0.35 }, { -0.35, -0.25 } };
            for (int i = 0; i < turns.GetLength(0); i++)
                Chessboard(turns[i, 0], turns[i, 1], -1).Save(Path.Combine(images, "view" + i + ".jpg"), ImageFormat.Jpeg);
            string ini = Path.Combine(dir, "settings.ini");
            // CameraCalibFile starts out empty, and Calibrate fills it in.
            File.WriteAllText(ini, "[General]\nCameraCalibFile=\n");

            // The folder dialog opens on <appPath>/CalibrationImages; OK takes it.
            Timer timer = new Timer { Interval = 200 };
            // The tick runs through the message loop that the modal dialog pumps inside Calibrate.
            // It stops the timer before clicking so the dialog is accepted only once.
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    Button ok = FindOk(f);
                    if (ok != null) { timer.Stop(); ok.PerformClick(); return; }
                }
            };
            timer.Start();
            // Passing no calibration file means the calibrator starts uncalibrated until Calibrate
            // succeeds.
            clsCameraCalibrator calibrator = new clsCameraCalibrator(new FileInfo(ini), null, new DirectoryInfo(dir));
            PictureBox original = new PictureBox(), undistorted = new PictureBox();
            try
            {
                Assert.IsTrue(calibrator.Calibrate(original, undistorted));
                Assert.IsTrue(calibrator.IsCalibrated);
                Assert.AreEqual(new Size(640, 480), undistorted.Image.Size);
                // The preview has the barrel distortion found taken out: the board's outer corners move out.
                Bitmap a = (Bitmap)original.Image, b = (Bitmap)undistorted.Image;
                int moved = 0;
                // Samples every second pixel, 320x240 = 76800 points, and counts those whose red
                // value differs by more than 128, which means black in one image and white in the
                // other.
                for (int y = 0; y < 480; y += 2)
                    for (int x = 0; x < 640; x += 2)
                        if (Math.Abs(a.GetPixel(x, y).R - b.GetPixel(x, y).R) > 128) moved++;
                Assert.Greater(moved, 500);

                string calibFile = Path.Combine(dir, "CamCalibParams_CalibrationImages.txt");
                // The name of the saved parameter file is built from the name of the image folder.
                Assert.AreEqual("CamCalibParams_CalibrationImages.txt", clsWinAPI.GetINIString(ini, "General", "CameraCalibFile", ""));
                Assert.AreEqual(Focal, double.Parse(clsWinAPI.GetINIString(ini, "General", "CameraFxPX", "0")), Focal * 0.05);
                Assert.AreEqual(Focal, double.Parse(clsWinAPI.GetINIString(ini, "General", "CameraFyPX", "0")), Focal * 0.05);
                StringAssert.Contains("image_count", File.ReadAllText(calibFile));

                // The new instance reads its parameters from the saved file alone, without
                // calibrating again.
                clsCameraCalibrator loaded = new clsCameraCalibrator(new FileInfo(ini), new FileInfo(calibFile), new DirectoryInfo(dir));
                Assert.IsTrue(loaded.IsCalibrated);
                // Undistorting keeps the input's 640x480 size.
                Assert.AreEqual(new Size(640, 480), loaded.Undistort(Chessboard(0.2, 0.1)).Size);
            }
            finally
            {
                // The finally block runs even when an assertion fails, so the timer stops and the
                // images are released before the folder is deleted.
                timer.Dispose();
                calibrator.ReleaseImages();
                calibrator.Dispose();
                Directory.Delete(dir, true);
            }
        }

        // In processes of their own (the example's undistort job), which load the saved calibration
        // before GDI+ has read any image and before Windows Forms has started: with no display, and
        // with a display where the result is then shown in a window, which a click closes.
        [Test]
        public void UndistortsAJpegWithSavedParameters()
        {
            string dir = Path.Combine(Path.GetTempPath(), "ip-undistort-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string ini = Path.Combine(dir, "settings.ini"), jpg = Path.Combine(dir, "view.jpg");
            File.WriteAllText(ini, "[General]\nCameraCalibFile=CamCalibParams_CalibrationImages.txt\n");
            // The camera matrix (fx 600, cx 320, fy 600, cy 240) and the first distortion
            // coefficient of -1 match what Chessboard draws with k1 = -1.
            File.WriteAllText(Path.Combine(dir, "CamCalibParams_CalibrationImages.txt"), "%YAML:1.0\n---\n" +
                "camera_matrix: !!opencv-matrix\n   rows: 3\n   cols: 3\n   dt: d\n   data: [ 600., 0., 320., 0., 600., 240., 0., 0., 1. ]\n" +
                "distortion_coefficients: !!opencv-matrix\n   rows: 1\n   cols: 4\n   dt: d\n   data: [ -1., 0., 0., 0. ]\n");
            Chessboard(0.2, 0.1, -1).Save(jpg, ImageFormat.Jpeg);
            string example = Path.Combine(TestContext.CurrentContext.TestDirectory, "ImageProcessing.exe");
            // The empty value runs the job with no display; 'show' runs it with the display, so
            // the result window opens.
            foreach (string show in new[] { "", "show" })
            {
                string output = Path.Combine(dir, "undistorted" + show + ".jpg");
                ProcessStartInfo start = new ProcessStartInfo("mono", string.Format("\"{0}\" undistort \"{1}\" \"{2}\" \"{3}\" {4}", example, ini, jpg, output, show)) { UseShellExecute = false };
                // Removing DISPLAY from the child's environment takes the display away from that
                // process only.
                if (show == "") start.EnvironmentVariables.Remove("DISPLAY");
                using (Process p = Process.Start(start))
                {
                    if (show != "")
                    {
                        // Waits for a visible window titled exactly 'Undistorted', moves the
                        // pointer into it and clicks, which closes the window so the job can exit.
                        Process xdotool = Process.Start(new ProcessStartInfo("xdotool", "search --sync --onlyvisible --name ^Undistorted$ mousemove --window %1 100 100 click 1") { UseShellExecute = false });
                        if (!xdotool.WaitForExit(60000)) xdotool.Kill();
                    }
                    // Each wait is capped at 60 seconds, and a process that hangs is killed
                    // instead of blocking the run.
                    if (!p.WaitForExit(60000)) p.Kill();
                    Assert.AreEqual(0, p.ExitCode, show);
                }
                // Each run must have written its own 640x480 result.
                Assert.AreEqual(new Size(640, 480), Image.FromFile(output).Size);
            }
            Directory.Delete(dir, true);
        }
    }
}
