/*
 * Drives the MB capture class and the MobileCap card through the call sequences a host uses,
 * checking graph states, frame sizes, written files and refused calls. Each test gets a fresh
 * 500x400 form holding a 400x300 panel, and the panel's handle is the window the video is shown
 * in. Output files go into one per-process folder that is created before the first test and
 * deleted with everything in it after the last. MB graphs go create, run, pause or stop, destroy,
 * while MobileCap goes Init, StartLiveVideo, StopLiveVideo, Close. Two tests turn the devices off
 * or set the board count to 0, and TearDown always sets both back.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using TORLATIX.Multimedia.Video;
using MB = TORLATIX.Multimedia.Video.MiravelBox;

namespace Capture.Tests
{
    /// <summary>
    /// Part 005's TV capture (MiravelBox) and MID2250 card (MobileCap) as a host drives them, on a window
    /// under Xvfb, and part 008's loader. The process's temp folder is the fixture's own, so the debug
    /// output (DebugSettings.ini beside the tests: everything, to the debug monitor's slot) lands in it.
    /// </summary>
    [TestFixture, Apartment(ApartmentState.STA)]
    public class CaptureTests
    {
        /// <summary>
        /// Static because the one-time setup and teardown share it with every test; each test
        /// builds its output paths from it.
        /// </summary>
        static string dir;
        Form form;
        Panel panel;

        /// <summary>
        /// Exported by mid2250.dll. The tests set it to 0 so that Init fails and back to 1 so that
        /// Init succeeds, and TearDown also sets it back to 1.
        /// </summary>
        [DllImport("mid2250.dll")]
        static extern void SN_StandIn_SetNumBoards(int n);

        [OneTimeSetUp]
        public void TempFolder()
        {
            // The process id goes into the name, for example CaptureTests4711, so two test
            // processes never share a folder or delete each other's.
            dir = Path.Combine(Path.GetTempPath(), "CaptureTests" + System.Diagnostics.Process.GetCurrentProcess().Id);
            Directory.CreateDirectory(dir);
            // Set only once the folder exists, so that output directed at the process temp folder,
            // such as the debug log a later test reads, lands in dir.
            Environment.SetEnvironmentVariable("TMPDIR", dir);
        }

        [OneTimeTearDown]
        public void RemoveTempFolder() { Directory.Delete(dir, true); }

        [SetUp]
        public void Window()
        {
            // The panel sits at (10,10) with a known size of 400x300, so the bounds of the video
            // window can be compared exactly.
            form = new Form { Width = 500, Height = 400 };
            panel = new Panel { Left = 10, Top = 10, Width = 400, Height = 300 };
            form.Controls.Add(panel);
            form.Show();
            // Processes pending messages so the shown form is laid out before a test hands the
            // panel handle to a graph.
            Application.DoEvents();
        }

        [TearDown]
        public void CloseWindow()
        {
            // Undoes the device and board changes even when a test's assertions fail part way
            // through; without this, later graph builds and Init calls would fail too.
            DirectShowLib.DsDevice.SetDevicesPresent(true);
            SN_StandIn_SetNumBoards(1);
            form.Dispose();
        }

        static Size BitmapSize(string file)
        {
            // The bitmap is disposed before returning so the file is released, because one test
            // writes a second grab to the same path.
            using (Bitmap b = new Bitmap(file)) return b.Size;
        }

        [Test]
        public void PreviewRunsInTheWindowGrabsAFrameAndIsDestroyed()
        {
            MB box = new MB();
            Assert.That(box.PreviewGraphCreate(panel.Handle), Is.True);
            // Single throws unless creating the graph added exactly one child control to the
            // panel, which is the video window.
            Control video = panel.Controls.Cast<Control>().Single();
            Assert.That(video.Visible && video.Bounds == new Rectangle(0, 0, 400, 300), "video window fills the host");
            panel.Size = new Size(320, 240);
            Application.DoEvents();
            // Called after the panel has been resized and its messages processed, so the video
            // window is refitted to the new 320x240.
            box.PreviewGraphSetWindow();
            Assert.That(video.Bounds, Is.EqualTo(new Rectangle(0, 0, 320, 240)), "and follows its size");
            box.PreviewGraphRun();
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Running));
            string bmp = Path.Combine(dir, "frame.bmp");
            // The grab is taken while the graph runs. With no norm set the frame is 720x576, and
            // the state check that follows shows the graph is running again afterwards.
            box.GrabPicture(bmp);
            Assert.That(BitmapSize(bmp), Is.EqualTo(new Size(720, 576)));
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Running), "running again after the grab");
            box.PreviewGraphStop();
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Stopped));
            box.PreviewGraphDestroy();
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Destroyed));
            // Destroying the graph also removes the video window from the panel.
            Assert.That(panel.Controls.Count, Is.EqualTo(0), "video window closed");
        }

        [Test]
        public void PreviewNormSetsTheFrameSizeAndSurvivesThePropertyPages()
        {
            MB box = new MB();
            box.PreviewGraphCreate(panel.Handle);
            box.PreviewGraphRun();
            // The norm is changed while the graph runs: norm 0 gives 640x480 frames and norm 1
            // gives 768x576, and a grab checks each.
            box.PreviewGraphSetVideoNorm(0);
            // Both property pages are opened with the form as owner, and afterwards the graph must
            // still be running.
            box.PreviewGraphPropPageDevice(form.Handle);
            box.PreviewGraphPropOutputPin(form.Handle);
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Running), "norm change restarts the graph");
            string bmp = Path.Combine(dir, "ntsc.bmp");
            box.GrabPicture(bmp);
            Assert.That(BitmapSize(bmp), Is.EqualTo(new Size(640, 480)));
            box.PreviewGraphSetVideoNorm(1);
            box.GrabPicture(bmp);
            Assert.That(BitmapSize(bmp), Is.EqualTo(new Size(768, 576)));
            box.PreviewGraphDestroy();
        }

        [Test]
        public void AmpValuesOnBothGraphsStayInTheirRanges()
        {
            MB box = new MB();
            box.PreviewGraphCreate(panel.Handle);
            box.CaptureGraphCreate();
            // Passing true gives the maximum (10000 for contrast) and passing false gives the
            // minimum (-128 for hue on the capture graph).
            Assert.That(box.PreviewGraphAmpGetMinMaxValue(MB.eIBAmpProp.Contrast, true), Is.EqualTo(10000));
            box.PreviewGraphAmpSetValue(MB.eIBAmpProp.Contrast, 8900);
            // 20000 is above the maximum of 10000, so the set is ignored and 8900 stays.
            box.PreviewGraphAmpSetValue(MB.eIBAmpProp.Contrast, 20000);
            Assert.That(box.PreviewGraphAmpGetValue(MB.eIBAmpProp.Contrast), Is.EqualTo(8900), "a value out of range is refused");
            Assert.That(box.CaptureGraphAmpGetMinMaxValue(MB.eIBAmpProp.Hue, false), Is.EqualTo(-128));
            box.CaptureGraphAmpSetValue(MB.eIBAmpProp.Hue, 100);
            Assert.That(box.CaptureGraphAmpGetValue(MB.eIBAmpProp.Hue), Is.EqualTo(100));
            // Preview hue still reads 5000 after capture hue was set to 100, which shows each
            // graph keeps its own amplifier settings.
            Assert.That(box.PreviewGraphAmpGetValue(MB.eIBAmpProp.Hue), Is.EqualTo(5000), "the graphs keep their own values");
            box.PreviewGraphDestroy();
            box.CaptureGraphDestroy();
            // With no graph the getter returns 0 instead of throwing.
            Assert.That(box.CaptureGraphAmpGetValue(MB.eIBAmpProp.Hue), Is.EqualTo(0), "no graph, no value");
        }

        [Test]
        public void RecordingWritesTheFileAcrossPauseAndResume()
        {
            MB box = new MB();
            string file = Path.Combine(dir, "rec.mpg");
            Assert.That(box.CaptureGraphCreate(), Is.True);
            // The file to record into is passed when the graph is run, not when it is created.
            box.CaptureGraphRun(file);
            Assert.That(box.CaptureGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Running));
            // The sleeps let data reach the file both before the pause and before the stop.
            Thread.Sleep(300);
            box.CaptureGraphPause();
            Assert.That(box.CaptureGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Paused));
            box.CaptureGraphResume();
            Thread.Sleep(300);
            box.CaptureGraphStop();
            box.CaptureGraphDestroy();
            Assert.That(box.CaptureGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Destroyed));
            // The file is read only after the graph is destroyed, and only its first four bytes
            // are compared.
            byte[] head = File.ReadAllBytes(file).Take(4).ToArray();
            Assert.That(head, Is.EqualTo(new byte[] { 0, 0, 1, 0xBA }), "an MPEG program stream");
        }

        [Test]
        public void MissingDevicesAreListedAndNoGraphIsBuilt()
        {
            MB box = new MB();
            string missing;
            Assert.That(box.PreviewGraphCheckFilters(out missing), Is.True);
            Assert.That(box.CaptureGraphCheckFilters(out missing), Is.True);
            // After this, every device lookup fails until TearDown switches the devices back on.
            DirectShowLib.DsDevice.SetDevicesPresent(false);
            Assert.That(box.PreviewGraphCheckFilters(out missing), Is.False);
            // Each missing name is followed by ';', the last one included, and the preview graph
            // and the capture graph report different devices.
            Assert.That(missing, Is.EqualTo("Hauppauge WinTV Crossbar;Hauppauge WinTV Capture;"));
            Assert.That(box.CaptureGraphCheckFilters(out missing), Is.False);
            Assert.That(missing, Is.EqualTo("Python2 USB Crossbar;Python2 USB WDM Encoder;"));
            // The failed create must leave the state Destroyed and no video window in the panel.
            Assert.That(box.PreviewGraphCreate(panel.Handle), Is.False);
            Assert.That(box.PreviewGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Destroyed));
            Assert.That(panel.Controls.Count, Is.EqualTo(0), "the half-built graph is torn down");
            Assert.That(box.CaptureGraphCreate(), Is.False);
            Assert.That(box.CaptureGraphGetState(), Is.EqualTo(MB.eIBGraphStatus.Destroyed));
        }

        [Test]
        public void CrossbarRoutesTheVideoInputFoundByName()
        {
            MB box = new MB();
            box.CaptureGraphCreate();
            // The crossbar also has audio inputs such as '2: Audio Line In', but only the two
            // video inputs are counted.
            Assert.That(box.CaptureGraphGetVideoInputChannelCount(), Is.EqualTo(2), "audio inputs are not counted");
            // Channel names take the form 'index: name'; a fresh graph starts on input 0.
            Assert.That(box.CaptureGraphGetCurrentVideoInputChannelName(), Is.EqualTo("0: Video Composite In"));
            box.CaptureGraphSetInputChannelByName("1: Video SVideo In");
            Assert.That(box.CaptureGraphGetCurrentVideoInputChannelName(), Is.EqualTo("1: Video SVideo In"));
            box.CaptureGraphSetInputChannelByName("2: Audio Line In");
            box.CaptureGraphSetInputChannelByName("Tuner");
            // Neither the audio name nor the unknown name changed the routing, so S-Video is still
            // selected.
            Assert.That(box.CaptureGraphGetCurrentVideoInputChannelName(), Is.EqualTo("1: Video SVideo In"), "an audio or unknown name routes nothing");

            // A name chosen while no graph exists is routed when the next graph is built, if asked to.
            box.CaptureGraphDestroy();
            // A name set with no graph present is kept. The next create applies it only when
            // SetPropertiesOnCreateGraph is true, so the first rebuild stays on Composite.
            box.CaptureGraphSetInputChannelByName("1: Video SVideo In");
            box.CaptureGraphCreate();
            Assert.That(box.CaptureGraphGetCurrentVideoInputChannelName(), Is.EqualTo("0: Video Composite In"));
            box.SetPropertiesOnCreateGraph = true;
            box.CaptureGraphCreate();
            Assert.That(box.CaptureGraphGetCurrentVideoInputChannelName(), Is.EqualTo("1: Video SVideo In"));
            box.CaptureGraphDestroy();
        }

        [Test]
        public void MediaTypesAreNamedInTheDebugOutput()
        {
            MB box = new MB();
            box.PreviewGraphCreate(panel.Handle);
            string log = Path.Combine(dir, "MLMailSlotDataToDebug.log");
            // Records where the log currently ends, because earlier tests in this process may
            // already have written to it.
            long start = File.Exists(log) ? new FileInfo(log).Length : 0;
            // The assertions show that Test1(0) writes each media type GUID to the debug output
            // together with the name it resolves to.
            box.Test1(0);
            box.PreviewGraphDestroy();
            // Only the text appended since start is searched, so matches left by earlier tests
            // don't count.
            string text = File.ReadAllText(log).Substring((int)start);
            StringAssert.Contains("GUID MediaType SubType: 32595559-0000-0010-8000-00aa00389b71   MediaSubType.YUY2", text);
            StringAssert.Contains("GUID MediaType MajorType: 73646976-0000-0010-8000-00aa00389b71   MediaType.Video", text);
            StringAssert.Contains("GUID MediaType Format: 05589f80-c356-11ce-bf01-00aa0055595a   FormatType.VideoInfo", text);
            StringAssert.Contains("Compression: 0x32595559   YUY2", text);
        }

        [Test]
        public void MobileCapShowsLiveVideoTakesASnapshotAndCloses()
        {
            MobileCap card = new MobileCap();
            // The card draws its live video into the panel, and each call reports success or
            // failure as an eMMRetCode.
            Assert.That(card.Init(panel.Handle), Is.EqualTo(eMMRetCode.NoError));
            Assert.That(card.StartLiveVideo(), Is.EqualTo(eMMRetCode.NoError));
            string jpg = Path.Combine(dir, "snap.jpg");
            Assert.That(card.GrabPicture(jpg), Is.EqualTo(eMMRetCode.NoError));
            Assert.That(BitmapSize(jpg), Is.EqualTo(new Size(720, 576)), "a PAL frame");
            Assert.That(card.StopLiveVideo(), Is.EqualTo(eMMRetCode.NoError));
            card.Close();
            // Once Close has run, calls are refused with ErrUnspecified.
            Assert.That(card.StartLiveVideo(), Is.EqualTo(eMMRetCode.ErrUnspecified), "closed");
        }

        [Test]
        public void MobileCapRefusesCallsWithoutABoardOrStream()
        {
            MobileCap card = new MobileCap();
            SN_StandIn_SetNumBoards(0);
            // With a board count of 0, Init fails. After the count is set back to 1, Init succeeds
            // on the same object.
            Assert.That(card.Init(panel.Handle), Is.EqualTo(eMMRetCode.ErrUnspecified));
            SN_StandIn_SetNumBoards(1);
            Assert.That(card.Init(panel.Handle), Is.EqualTo(eMMRetCode.NoError));
            // Grabbing and stopping both fail when StartLiveVideo was never called.
            Assert.That(card.GrabPicture(Path.Combine(dir, "none.jpg")), Is.EqualTo(eMMRetCode.ErrUnspecified), "no live video");
            Assert.That(card.StopLiveVideo(), Is.EqualTo(eMMRetCode.ErrUnspecified));
            card.Close();
        }

        [Test]
        public void MobileCapKeepsOnlyAnInputItSwitchedTo()
        {
            MobileCap card = new MobileCap();
            card.Init(panel.Handle);
            // The driver reports exactly two inputs, in this order.
            Assert.That(card.GetInputChannels(), Is.EqualTo(new[] { "Composite", "S-Video" }));
            card.InputChannel = "S-Video";
            Assert.That(card.InputChannel, Is.EqualTo("S-Video"));
            card.InputChannel = "Tuner";
            // An input name the driver doesn't list is ignored, so the previous input stays
            // selected.
            Assert.That(card.InputChannel, Is.EqualTo("S-Video"));
            card.Close();
            card.InputChannel = "Composite";
            // After Close, setting even a valid input leaves the property unchanged.
            Assert.That(card.InputChannel, Is.EqualTo("S-Video"), "the closed driver refuses");
        }

        [Test]
        public void LoaderWritesTheDllIntoItsTempFolder()
        {
            // Load writes the DLL into a fixed-name subfolder of the temp path, which is dir
            // because of TMPDIR, and FileName1 holds the full path of the written file.
            Interop.Resources.Files.Loader.Load();
            string expected = Path.Combine(Path.Combine(Path.GetTempPath(), "51F30921-085B-45A0-AF2D-9DA580453C86"), "MIRAVELBiPanoView.dll");
            Assert.That(Interop.Resources.Files.Loader.FileName1, Is.EqualTo(expected));
            Assert.That(File.Exists(expected));
        }
    }
}
