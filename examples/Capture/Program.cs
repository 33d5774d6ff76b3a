// Runs the capture jobs of part 005 (MiravelBox, MobileCap) and part 008's loader as a host would, and
// prints what came back:
//   Capture preview <grab.bmp> [seconds]   TV card preview in a window, then a grabbed frame
//   Capture record <file.mpg> [seconds]    record from the USB encoder
//   Capture mobilecap <snap.jpg> [seconds] MID2250 live video in a window and a snapshot
//   Capture loader                         write the embedded DLL to its temp folder
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using TORLATIX.Multimedia.Video;
using MB = TORLATIX.Multimedia.Video.MiravelBox;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        // Arguments are job, file and seconds. Seconds defaults to 2, and int.Parse throws on text
        // that isn't a number.
        string job = args.Length > 0 ? args[0] : "";
        string file = args.Length > 1 ? args[1] : null;
        int seconds = args.Length > 2 ? int.Parse(args[2]) : 2;
        switch (job)
        {
            // preview and mobilecap run inside a window because both hand a panel handle to the
            // device. record passes none.
            case "preview": ShowWindow(seconds, panel => Preview(panel, file)); return 0;
            case "record": Record(file, seconds); return 0;
            case "mobilecap": ShowWindow(seconds, panel => Mobile(panel, file)); return 0;
            case "loader":
                // FileName1 is read after Load. FileInfo.Length throws if no file exists at that
                // path.
                Interop.Resources.Files.Loader.Load();
                string written = Interop.Resources.Files.Loader.FileName1;
                Console.WriteLine("Loader.Load wrote {0} ({1} bytes)", written, new FileInfo(written).Length);
                return 0;
        }
        // Any other job, including no job at all, prints the usage and returns 2.
        Console.Error.WriteLine("usage: Capture preview <grab.bmp> [seconds] | record <file.mpg> [seconds] | mobilecap <snap.jpg> [seconds] | loader");
        return 2;
    }

    /// <summary>A host window with a video panel; the job starts once it is shown and ends when it closes.</summary>
    static void ShowWindow(int seconds, Func<Panel, Action> start)
    {
        Form form = new Form { Text = "Capture example", Width = 560, Height = 400 };
        Panel panel = new Panel { Left = 20, Top = 20, Width = 400, Height = 300, BorderStyle = BorderStyle.FixedSingle };
        form.Controls.Add(panel);
        // end is filled only in Shown, so if the form closes earlier the null check skips the
        // cleanup.
        Action end = null;
        // The job starts in Shown, once the panel has a window handle. The threading timer fires
        // once after seconds*1000 ms on a pool thread, so Close is sent back to the UI thread with
        // BeginInvoke.
        form.Shown += (s, e) => { end = start(panel); new System.Threading.Timer(_ => form.BeginInvoke((Action)form.Close), null, seconds * 1000, Timeout.Infinite); };
        // The stop action from the job runs before the window and its panel are destroyed.
        form.FormClosing += (s, e) => { if (end != null) end(); };
        Application.Run(form);
    }

    static Action Preview(Panel panel, string grabFile)
    {
        MB box = new MB();
        string missing;
        Console.WriteLine("PreviewGraphCheckFilters: {0} (missing: \"{1}\")", box.PreviewGraphCheckFilters(out missing), missing);
        Console.WriteLine("PreviewGraphCreate: {0}", box.PreviewGraphCreate(panel.Handle));
        box.PreviewGraphSetVideoNorm(1);
        int inputs = box.PreviewGraphGetVideoInputChannelCount();
        // Lists every input by index. The names printed here are of the kind the next line selects
        // by.
        for (int i = 0; i < inputs; i++) Console.WriteLine("input {0}: {1}", i, box.PreviewGraphGetVideoInputChannelName(i));
        box.PreviewGraphSetInputChannelByName("1: Video Composite In");
        box.PreviewGraphAmpSetValue(MB.eIBAmpProp.Brightness, 6000);
        Console.WriteLine("brightness {0} (range {1}..{2})", box.PreviewGraphAmpGetValue(MB.eIBAmpProp.Brightness),
            box.PreviewGraphAmpGetMinMaxValue(MB.eIBAmpProp.Brightness, false), box.PreviewGraphAmpGetMinMaxValue(MB.eIBAmpProp.Brightness, true));
        // Run comes after the norm, input and brightness are set. The state is printed after Run,
        // Stop and Destroy to show each step.
        box.PreviewGraphRun();
        Console.WriteLine("state after run: {0}", box.PreviewGraphGetState());
        box.SetAspectRatio(1.0);
        box.PreviewGraphPropPageDevice(panel.Handle);
        // The frame is grabbed while the preview is running. The file check shows whether anything
        // was written.
        box.GrabPicture(grabFile);
        Console.WriteLine("GrabPicture: {0} {1}", grabFile, File.Exists(grabFile) ? new FileInfo(grabFile).Length + " bytes" : "not written");
        // The returned action keeps box alive through the closure and stops, then destroys, the
        // graph when the window closes.
        return () =>
        {
            box.PreviewGraphStop();
            Console.WriteLine("state after stop: {0}", box.PreviewGraphGetState());
            box.PreviewGraphDestroy();
            Console.WriteLine("state after destroy: {0}", box.PreviewGraphGetState());
        };
    }

    static void Record(string file, int seconds)
    {
        MB box = new MB();
        string missing;
        Console.WriteLine("CaptureGraphCheckFilters: {0} (missing: \"{1}\")", box.CaptureGraphCheckFilters(out missing), missing);
        Console.WriteLine("CaptureGraphCreate: {0}", box.CaptureGraphCreate());
        box.CaptureGraphSetInputChannelByName("1: Video SVideo In");
        Console.WriteLine("input: {0}", box.CaptureGraphGetCurrentVideoInputChannelName());
        box.CaptureGraphSetVideoNorm(1);
        // Run takes the output file. Recording sleeps half the seconds, pauses, resumes and sleeps
        // the other half: 2 seconds gives 1000 ms and then 1000 ms.
        box.CaptureGraphRun(file);
        Console.WriteLine("state: {0}", box.CaptureGraphGetState());
        Thread.Sleep(seconds * 500);
        box.CaptureGraphPause();
        Console.WriteLine("state: {0}", box.CaptureGraphGetState());
        box.CaptureGraphResume();
        Thread.Sleep(seconds * 500);
        box.CaptureGraphStop();
        Console.WriteLine("state: {0}", box.CaptureGraphGetState());
        // The recorded file is checked only after the graph is stopped and destroyed.
        box.CaptureGraphDestroy();
        Console.WriteLine("state: {0}", box.CaptureGraphGetState());
        Console.WriteLine("recorded: {0} {1}", file, File.Exists(file) ? new FileInfo(file).Length + " bytes" : "not written");
    }

    static Action Mobile(Panel panel, string snapFile)
    {
        MobileCap card = new MobileCap();
        // Init receives the panel handle. InputChannel is read back right after it is set, showing
        // what the card kept.
        Console.WriteLine("Init: {0}", card.Init(panel.Handle));
        card.InputChannel = "S-Video";
        Console.WriteLine("InputChannel: {0}", card.InputChannel);
        Console.WriteLine("StartLiveVideo: {0}", card.StartLiveVideo());
        // Arguments are evaluated left to right, so GrabPicture runs before File.Exists checks the
        // snapshot.
        Console.WriteLine("GrabPicture: {0} -> {1}", card.GrabPicture(snapFile), File.Exists(snapFile) ? new FileInfo(snapFile).Length + " bytes" : "not written");
        return () =>
        {
            // The live video is stopped before the card is closed.
            Console.WriteLine("StopLiveVideo: {0}", card.StopLiveVideo());
            card.Close();
        };
    }
}
