/*
 * NUnit tests that drive VideoPlayback through ExecuteFunction, GetValue and SetValue, using F
 * function IDs and S graph states. A one-time setup runs ffmpeg to write a 5 s, 320x240 MPEG-2
 * clip into a per-process temporary directory shared by all tests. Each test gets a new player and
 * Panel, calls Init with the panel's handle and OpenMediaFile before other functions, and ends
 * with UnInit in TearDown. StateChange and Idle events are appended to lists under a lock. Until
 * polls those lists for up to about five seconds.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using TORLATIX.Multimedia.Video;
using F = TORLATIX.Multimedia.Video.VideoPlayback.eVPFuncID;
using S = TORLATIX.Multimedia.Video.VideoPlayback.eVPGraphState;

namespace Video.Tests
{
	/// <summary>
	/// VideoPlayback as its callers drive it: Init on a window, a 5 s 320x240 (4:3) clip made with ffmpeg.
	/// </summary>
	[TestFixture, Apartment(ApartmentState.STA)]
	public class VideoPlaybackTests
	{
		static string dir, clip;
		VideoPlayback player;
		Panel panel;
		/// <summary>
		/// These lists are filled by the event handlers; tests clear them where they need only
		/// fresh values.
		/// </summary>
		List<S> states = new List<S>();
		List<double> idles = new List<double>();

		[OneTimeSetUp]
		public void MakeClip()
		{
			// The process id in the name keeps simultaneous test runs from sharing a directory.
			dir = Path.Combine(Path.GetTempPath(), "VideoTests" + Process.GetCurrentProcess().Id);
			Directory.CreateDirectory(dir);
			clip = Path.Combine(dir, "clip.mpg");
			// lavfi testsrc makes a synthetic 5 s picture at 25 fps, and -y overwrites an old
			// file. Only the file's existence is checked afterwards, not ffmpeg's exit code.
			Process p = Process.Start(new ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc=duration=5:size=320x240:rate=25 -c:v mpeg2video \"" + clip + "\"") { UseShellExecute = false });
			p.WaitForExit();
			Assert.That(File.Exists(clip));
		}

		[OneTimeTearDown]
		public void RemoveClip() { Directory.Delete(dir, true); }

		[SetUp]
		public void Open()
		{
			player = new VideoPlayback();
			// The handlers lock the lists because events may arrive on another thread than the
			// test's.
			player.StateChange += s => { lock (states) states.Add(s); };
			player.Idle += pos => { lock (idles) idles.Add(pos); };
			panel = new Panel();
		}

		[TearDown]
		public void Close()
		{
			// UnInit runs after every test, including tests that never reached Init.
			player.ExecuteFunction(F.UnInit, "");
			panel.Dispose();
		}

		void InitAndOpen()
		{
			// Init takes the window handle as a decimal string.
			Assert.That(player.ExecuteFunction(F.Init, panel.Handle.ToString()), Is.EqualTo(eMMRetCode.NoError));
			Assert.That(player.ExecuteFunction(F.OpenMediaFile, clip), Is.EqualTo(eMMRetCode.NoError));
		}

		static void Until(Func<bool> done)
		{
			// 50 tries of 100 ms give about five seconds. The last check asserts, so a timeout
			// fails the test.
			for (int i = 0; i < 50 && !done(); i++)
				Thread.Sleep(100);
			Assert.That(done(), "timed out");
		}

		/// <summary>
		/// When no state has been recorded yet, the result is -1 cast to S.
		/// </summary>
		S LastState() { lock (states) return states.Count > 0 ? states[states.Count - 1] : (S)(-1); }

		[Test]
		public void RunPauseSeekAndStopChangeTheStateWithEvents()
		{
			InitAndOpen();
			Assert.That(player.ExecuteFunction(F.Run, ""), Is.EqualTo(eMMRetCode.NoError));
			Until(() => LastState() == S.RUNNING);
			// Running for 600 ms puts the paused position inside the range 0.3..2.0 checked below.
			Thread.Sleep(600);
			Assert.That(player.ExecuteFunction(F.Pause, ""), Is.EqualTo(eMMRetCode.NoError));
			Until(() => LastState() == S.PAUSED);
			double paused = (double)player.GetValue(F.GetDStreamPos);
			Assert.That(paused, Is.InRange(0.3, 2.0));
			lock (idles) idles.Clear();
			// After the clear, at least two Idle events must arrive, and all of them must report
			// the paused position.
			Until(() => { lock (idles) return idles.Count > 1; });
			lock (idles) Assert.That(idles, Has.All.EqualTo(paused).Within(1e-6));

			// A seek while paused reads back exactly.
			player.SetValue(F.SetDStreamPos, 3.5);
			Assert.That((double)player.GetValue(F.GetDStreamPos), Is.EqualTo(3.5).Within(1e-6));
			Assert.That(player.ExecuteFunction(F.Stop, ""), Is.EqualTo(eMMRetCode.NoError));
			Until(() => LastState() == S.STOPPED);
			Assert.That(Convert.ToInt32(player.GetValue(F.GetLGraphState)), Is.EqualTo((int)S.STOPPED));
			Assert.That(player.ExecuteFunction(F.CloseMediaFile, ""), Is.EqualTo(eMMRetCode.NoError));
			Assert.That(player.GetValue(F.GetBIsStreamLoaded), Is.False);
		}

		[Test]
		public void TheEngineHandsBackTheFileNameAsSet()
		{
			// Through part 010 as VideoPlayback reaches the engine; the input path's parameter.
			string named = Path.Combine(dir, "Bäume été", "Straße \U0001F3A5.mpg");
			Guid input = new Guid("0E53E8E4-F558-48e7-921D-106205BDF7D5");
			Directory.CreateDirectory(Path.GetDirectoryName(named));
			File.Copy(clip, named, true);
			// The player control and its config interface are both disposed by the using blocks.
			using (Garleza.AXPlayerControl control = Garleza.AXPlayerControl.LoadFromFile(Path.Combine(TestContext.CurrentContext.TestDirectory, "mpegplayer.dll")))
			using (Garleza.ModuleConfig config = control.GetPlayerConfigInterface())
			{
				Assert.That(config.SetParamValue(ref input, named), Is.True);
				Assert.That(config.GetParamValue(ref input, null), Is.EqualTo(named));
			}
		}

		[Test]
		public void GrabPictureWritesTheFrameAtThePositionInTheFormatOfTheExtension()
		{
			InitAndOpen();
			// The grab follows a seek to 2.5 s. The file's format follows its extension, which is
			// checked through RawFormat.
			player.SetValue(F.SetDStreamPos, 2.5);
			string bmp = Path.Combine(dir, "frame.bmp"), jpg = Path.Combine(dir, "frame.jpg");
			Assert.That(player.ExecuteFunction(F.GrabPicture, bmp), Is.EqualTo(eMMRetCode.NoError));
			Assert.That(player.ExecuteFunction(F.GrabPicture, jpg), Is.EqualTo(eMMRetCode.NoError));
			using (Image b = Image.FromFile(bmp))
			using (Image j = Image.FromFile(jpg))
			{
				Assert.That(b.RawFormat.Guid, Is.EqualTo(System.Drawing.Imaging.ImageFormat.Bmp.Guid));
				Assert.That(j.RawFormat.Guid, Is.EqualTo(System.Drawing.Imaging.ImageFormat.Jpeg.Guid));
				Assert.That(b.Size, Is.EqualTo(new Size(320, 240)));
			}
		}

		[Test]
		public void PictureAndSoundSettingsAreKept()
		{
			InitAndOpen();
			player.SetValue(F.SetLBrightness, 30);
			player.SetValue(F.SetLHue, -40);
			player.SetValue(F.SetDGamma, 1.5);
			player.SetValue(F.SetLVolume, -2000);
			Assert.That(player.GetValue(F.GetLBrightness), Is.EqualTo(30));
			Assert.That(player.GetValue(F.GetLHue), Is.EqualTo(-40));
			Assert.That(player.GetValue(F.GetDGamma), Is.EqualTo(1.5));
			Assert.That(player.GetValue(F.GetLVolume), Is.EqualTo(-2000));
			// The decoder name is read back after open and must match the clip's MPEG-2 stream.
			Assert.That(player.GetValue(F.GetAVideoDecodername), Is.EqualTo("MPEG-2 video"));
		}

		[Test]
		public void PropertiesDialogShowsTheClipAndSetsDefaultValues()
		{
			InitAndOpen();
			player.SetValue(F.SetLBrightness, 30);
			player.SetValue(F.SetDGamma, 2.0);
			// A cinema stream's 2.35:1 lies beyond the aspect slider's 2.0.
			player.SetValue(F.SetDAspectX, 2.35);
			player.SetValue(F.SetDAspectY, 1.0);
			player.SetValue(F.SetLVolume, -2000);
			string frameSize = null, volume = null;
			// press starts as null so the delegate can refer to itself and unsubscribe.
			// ShowPropertiesDlg is modal, and Application.Idle fires inside its message loop. The
			// handler waits until the dialog form is open, reads its private fields by name
			// through reflection, then clicks the defaults button and then OK.
			EventHandler press = null;
			press = delegate
			{
				Form dlg = Application.OpenForms["dlgVideoPlaybackProperties"];
				if (dlg == null) return;
				Application.Idle -= press;
				Func<string, Control> field = name => (Control)dlg.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dlg);
				frameSize = field("lblFrameSize").Text;
				volume = field("lblVolume").Text;
				((Button)field("cmdSetDefaultValues")).PerformClick();
				((Button)field("cmdOK")).PerformClick();
			};
			Application.Idle += press;
			Assert.That(player.ExecuteFunction(F.ShowPropertiesDlg, "10;10"), Is.EqualTo(eMMRetCode.NoError));
			// The labels are read before the defaults are applied, so they show the clip's size
			// and the volume of -2000.
			Assert.That(frameSize, Is.EqualTo("320 x 240"));
			Assert.That(volume, Is.EqualTo("-2000"));
			Assert.That(player.GetValue(F.GetLVolume), Is.EqualTo(0));
			Assert.That(player.GetValue(F.GetLBrightness), Is.EqualTo(0));
			Assert.That(player.GetValue(F.GetDGamma), Is.EqualTo(1.0));
		}

		[Test]
		public void AFileThatIsNotAClipCannotBuildAGraph()
		{
			Assert.That(player.ExecuteFunction(F.Init, panel.Handle.ToString()), Is.EqualTo(eMMRetCode.NoError));
			string text = Path.Combine(dir, "not-a-clip.mpg");
			File.WriteAllText(text, "no video here");
			// A text file with a .mpg extension yields ErrBuildGraph; afterwards no file name is
			// kept and no stream is loaded.
			Assert.That(player.ExecuteFunction(F.OpenMediaFile, text), Is.EqualTo(eMMRetCode.ErrBuildGraph));
			Assert.That(player.GetValue(F.GetAFilename), Is.EqualTo(""));
			Assert.That(player.GetValue(F.GetBIsStreamLoaded), Is.False);
		}

		[Test]
		public void RatesBelowTheThresholdAreSteppedByHand()
		{
			InitAndOpen();
			player.SetValue(F.SetDStreamPos, 1.0);
			// At 0.02 speed for 1.5 s from 1.0, the expected position is about 1.03, inside
			// 1.005..1.05.
			player.SetValue(F.SetDPlaybackRate, 0.02);
			Assert.That(player.ExecuteFunction(F.Run, ""), Is.EqualTo(eMMRetCode.NoError));
			Assert.That(player.GetValue(F.GetLGraphState), Is.EqualTo(S.RUNNING));
			Thread.Sleep(1500);
			double pos = (double)player.GetValue(F.GetDStreamPos);
			Assert.That(pos, Is.GreaterThan(1.005).And.LessThan(1.05));
			lock (states) states.Clear();
			player.ExecuteFunction(F.Pause, "");
			// PAUSED must already be recorded when Pause returns, with no waiting.
			lock (states) Assert.That(states, Does.Contain(S.PAUSED));
			Assert.That(Convert.ToInt32(player.GetValue(F.GetLGraphState)), Is.EqualTo((int)S.PAUSED));

			player.SetValue(F.SetDPlaybackRate, 1.0);
			player.ExecuteFunction(F.Run, "");
			Thread.Sleep(500);
			// Back at rate 1.0, 500 ms of play must advance the position by more than 0.3 s.
			Assert.That((double)player.GetValue(F.GetDStreamPos), Is.GreaterThan(pos + 0.3));
		}

		[Test]
		public void OpeningPausesAndKeepsTheClipsAspectAndDuration()
		{
			InitAndOpen();
			// Opening alone ends in PAUSED, with no call to Run.
			Until(() => LastState() == S.PAUSED);
			Assert.That(player.GetValue(F.GetDStreamDuration), Is.EqualTo(5.0).Within(0.1));
			player.SetValue(F.SetDAspectX, 16.0);
			player.SetValue(F.SetDAspectY, 9.0);
			Assert.That(player.GetValue(F.GetDAspectX), Is.EqualTo(16.0));
			// The aspect set to 16:9 reads back as set, while the default aspect stays 4:3 from
			// the 320x240 frame.
			Assert.That(player.GetValue(F.GetDDefaultAspectX), Is.EqualTo(4.0));
			Assert.That(player.GetValue(F.GetDDefaultAspectY), Is.EqualTo(3.0));
		}

		[Test]
		public void BeforeInitFunctionsReportNotInitializedAndGettersNull()
		{
			Assert.That(player.ExecuteFunction(F.OpenMediaFile, clip), Is.EqualTo(eMMRetCode.ErrNotInitialized));
			Assert.That(player.ExecuteFunction(F.Run, ""), Is.EqualTo(eMMRetCode.ErrNotInitialized));
			Assert.That(player.GetValue(F.GetDStreamPos), Is.Null);
			Assert.That(player.GetValue(F.GetBIsInitialized), Is.False);
			// A value set before Init does not last: brightness reads 0 after Init.
			player.SetValue(F.SetLBrightness, 10);
			Assert.That(player.ExecuteFunction(F.Init, "not a handle"), Is.EqualTo(eMMRetCode.ErrInvalidParameter));
			Assert.That(player.ExecuteFunction(F.Init, panel.Handle.ToString()), Is.EqualTo(eMMRetCode.NoError));
			Assert.That(player.GetValue(F.GetLBrightness), Is.EqualTo(0));
			Assert.That(player.ExecuteFunction((F)999, ""), Is.EqualTo(eMMRetCode.ErrUnknownFunction));
		}
	}
}
