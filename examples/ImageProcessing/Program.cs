// Example for the image processing library (parts 001/002): loads an image, runs the chosen
// operation and saves the result (JPG, BMP or PNG by the output's extension).
//   ImageProcessing.exe <operation> <input> <output> [managed]
//   ImageProcessing.exe calibrate <ini file> <output>      (asks for the folder of chessboard *.jpg)
//   ImageProcessing.exe undistort <ini file> <input> <output> [show]   (with the calibration the INI file names)
//   ImageProcessing.exe translate <folder of .lng files> <language>
//   ImageProcessing.exe cpu
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Windows.Forms;
using TORLATIX.Base.MH.CS;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        clsBMP.Init();
        if (args[0] == "cpu") { Console.WriteLine(clsBMP.GetCPUtype()); return; }
        if (args[0] == "calibrate") { Calibrate(args[1], args[2]); return; }
        if (args[0] == "undistort") { Undistort(args[1], args[2], args[3], args.Length > 4 && args[4] == "show"); return; }
        if (args[0] == "translate") { Translate(args[1], args[2]); return; }
        clsBMP.USEIPP = args.Length < 4 || args[3] != "managed";
        clsBMP img = new clsBMP(args[1]);
        if (img.bitmap == null) return;
        clsBMP result = img;
        switch (args[0])
        {
            case "resize": img.Resize(img.width / 2, img.height / 2, InterpolationMode.Bilinear); break;
            case "rotate": img.RotateFlip(RotateFlipType.Rotate90FlipX); break;
            case "fill": img.FillImage(Color.Red, new Rectangle(img.width / 4, img.height / 4, img.width / 2, img.height / 2)); break;
            case "gray": img.GrayFilter(); break;
            case "binarize": img.BinarizeFilter(128); break;
            case "median": img.MedianFilter(2); break;
            case "gauss": img.GaussFilter(2); break;
            case "sharpen": img.SharpenFilter(); break;
            case "sobel": img.SobelFilter(); break;
            case "yuv": img.RGBtoYUV(); break;
            case "diffusion": img.AnisotropicDiffusion(20, 10, 0.2); break;
            case "erode": img.DoMorphology(2, clsBMP.enmMorphOperation.ERODE); break;
            case "dilate": img.DoMorphology(2, clsBMP.enmMorphOperation.DILATE); break;
            case "nonmax": img.NonMaxSuppression(img.Rect, true, true); break;
            case "hough":
                // Draws the segments found on dark lines.
                Hashtable lines = img.LineHoughTransformation(0, 180);
                result = new clsBMP(img);
                using (Graphics g = Graphics.FromImage(result.bitmap))
                    foreach (Point[] line in lines.Values) { g.DrawLine(Pens.Red, line[0], line[1]); Console.WriteLine("line {0} - {1}", line[0], line[1]); }
                break;
            case "chaincode":
                foreach (sChaincode c in img.GetChaincode(0, 255))
                    Console.WriteLine("object at {0}: area {1}, perimeter {2:F1}, code {3}", c.start, c.area, c.perimeter, c.code);
                break;
            case "histogram":
                img.BuildHistogram();
                result = new clsBMP(300, 200);
                using (Graphics g = Graphics.FromImage(result.bitmap)) { g.Clear(Color.White); img.DrawHistogram(g, 20, 10, 180); }
                break;
            case "correlate":
                // Finds a piece cut from the middle of the image again.
                clsBMP template = new clsBMP(img, new Rectangle(img.width / 2, img.height / 2, 32, 32));
                float probability = 0;
                Rectangle found = img.FCorrelate(template, img.Rect, ref probability);
                Console.WriteLine("template found at {0}, probability {1:F2}", found, probability);
                img.FillImage(Color.Red, new Rectangle(found.X, found.Y, found.Width, 2));
                break;
            case "waterline": Console.WriteLine("water line at {0}% of the height", img.FindWaterLine()); break;
            case "stitch":
                // Joins the left half and the right half of a copy again.
                result = new clsBMP(img, new Rectangle(0, 0, img.width / 2, img.height), new clsBMP(img), new Rectangle(img.width / 2, 0, img.width / 2, img.height));
                break;
            default: Console.WriteLine("unknown operation " + args[0]); return;
        }
        Save(result, args[2]);
    }

    static void Save(clsBMP img, string file)
    {
        switch (Path.GetExtension(file).ToLower())
        {
            case ".jpg": img.SaveJPG(file, 90); break;
            case ".bmp": img.SaveBMP(file); break;
            default: img.SavePNG(file); break;
        }
    }

    // Calibrates from the chessboard images of a folder and shows the first one beside its undistorted copy.
    static void Calibrate(string iniFile, string output)
    {
        Form form = new Form { Width = 900, Height = 400, Text = "Calibration" };
        PictureBox original = new PictureBox { Dock = DockStyle.Left, Width = 440 };
        PictureBox undistorted = new PictureBox { Dock = DockStyle.Right, Width = 440 };
        form.Controls.Add(original);
        form.Controls.Add(undistorted);
        form.Shown += delegate
        {
            clsCameraCalibrator calibrator = new clsCameraCalibrator(new FileInfo(iniFile), null, new DirectoryInfo(Path.GetDirectoryName(Path.GetFullPath(iniFile))));
            if (calibrator.Calibrate(original, undistorted))
                new clsBMP((Bitmap)undistorted.Image).SavePNG(output);
            Console.WriteLine("calibrated: " + calibrator.IsCalibrated);
        };
        Application.Run(form);
    }

    // Loads the calibration saved by calibrate (the INI file's CameraCalibFile) and undistorts an image with it;
    // with show, the result is shown in a window that a click closes.
    static void Undistort(string iniFile, string input, string output, bool show)
    {
        string dir = Path.GetDirectoryName(Path.GetFullPath(iniFile));
        string calibFile = Path.Combine(dir, clsWinAPI.GetINIString(iniFile, "General", "CameraCalibFile", ""));
        clsCameraCalibrator calibrator = new clsCameraCalibrator(new FileInfo(iniFile), new FileInfo(calibFile), new DirectoryInfo(dir));
        Console.WriteLine("calibrated: " + calibrator.IsCalibrated);
        Bitmap undistorted = calibrator.Undistort(new clsBMP(input).bitmap);
        Save(new clsBMP(undistorted), output);
        if (!show) return;
        Form form = new Form { Width = undistorted.Width + 20, Height = undistorted.Height + 40, Text = "Undistorted" };
        PictureBox picture = new PictureBox { Dock = DockStyle.Fill, Image = undistorted };
        picture.Click += delegate { form.Close(); };
        form.Controls.Add(picture);
        Application.Run(form);
    }

    // Translates a small form (frmMain, panel1.btnOk) with the .lng files of a folder and shows it.
    static void Translate(string folder, string language)
    {
        Form form = new Form { Name = "frmMain", Text = "frmMain", Width = 300, Height = 120 };
        Panel panel = new Panel { Name = "panel1", Dock = DockStyle.Fill };
        Button ok = new Button { Name = "btnOk", Text = "btnOk", Left = 100, Top = 20 };
        panel.Controls.Add(ok);
        form.Controls.Add(panel);
        clsTranslator translator = new clsTranslator(new DirectoryInfo(folder));
        Console.WriteLine("languages: " + string.Join(", ", translator.GetValvaRiaLanguages()));
        translator.Translate(form, language, false);
        Console.WriteLine("{0} / {1}", form.Text, ok.Text);
        Application.Run(form);
    }
}
