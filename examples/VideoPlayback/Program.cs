// Example: a form with a panel, on whose handle VideoPlayback is initialised; it opens a clip, drives the
// player's jobs and prints the events it receives. The properties dialog and the filter list are modal.
// Usage: VideoPlayback.exe <clip> [folder for the grabbed frames]
using System;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using TORLATIX.Multimedia.Video;
using F = TORLATIX.Multimedia.Video.VideoPlayback.eVPFuncID;

static class Program
{
	/// <summary>
	/// One static player serves both Main and the Shown handler. Its events are hooked up before
	/// Init.
	/// </summary>
	static VideoPlayback player = new VideoPlayback();

	static void Show(string what, object value) { Console.WriteLine("{0,-28} {1}", what, value); }
	/// <summary>
	/// Sleep blocks the UI thread, so DoEvents then handles the messages queued meanwhile, letting
	/// the form repaint between steps.
	/// </summary>
	static void Wait(int ms) { Thread.Sleep(ms); Application.DoEvents(); }

	[STAThread]
	static void Main(string[] args)
	{
		string outDir = args.Length > 1 ? args[1] : Path.GetTempPath();
		int idles = 0;
		player.StateChange += delegate(VideoPlayback.eVPGraphState state) { Console.WriteLine("  event StateChange " + state); };
		// The post-increment tests the old count, so only Idle events 0, 5, 10 and so on are
		// printed.
		player.Idle += delegate(double pos) { if (idles++ % 5 == 0) Console.WriteLine("  event Idle {0:0.000}", pos); };

		Form form = new Form { Text = "VideoPlayback example", ClientSize = new Size(400, 300) };
		Panel panel = new Panel { Dock = DockStyle.Fill, BackColor = Color.Black };
		form.Controls.Add(panel);
		form.Shown += delegate
		{
			// Init takes one string: the panel handle and the program folder joined by a
			// semicolon.
			Show("Init", player.ExecuteFunction(F.Init, panel.Handle + ";" + AppDomain.CurrentDomain.BaseDirectory));
			Show("Unlock", player.ExecuteFunction(F.Unlock, ""));
			// The program's own assembly is opened first to show the result for a file that isn't
			// a clip, before the real clip is opened.
			Show("Open a file that isn't a clip", player.ExecuteFunction(F.OpenMediaFile, typeof(Program).Assembly.Location));
			Show("OpenMediaFile", player.ExecuteFunction(F.OpenMediaFile, args[0]));
			foreach (F id in new[] { F.GetAFilename, F.GetDStreamDuration, F.GetLVideoWidth, F.GetLVideoHeight, F.GetDAspectX,
				F.GetDAspectY, F.GetAVideoDecodername, F.GetAAudioDecoderName, F.GetLGraphState })
				Show(id.ToString(), player.GetValue(id));
			Show("Run", player.ExecuteFunction(F.Run, ""));
			Wait(1500);
			Show("Pause", player.ExecuteFunction(F.Pause, ""));
			Wait(300);
			Show("GetDStreamPos", player.GetValue(F.GetDStreamPos));
			// Seeks to 2.5 while paused, and the position is read back after a 300 ms wait.
			player.SetValue(F.SetDStreamPos, 2.5);
			Wait(300);
			Show("SetDStreamPos 2.5 -> pos", player.GetValue(F.GetDStreamPos));
			Show("GrabPicture frame.bmp", player.ExecuteFunction(F.GrabPicture, Path.Combine(outDir, "frame.bmp")));
			Show("GrabPicture frame.jpg", player.ExecuteFunction(F.GrabPicture, Path.Combine(outDir, "frame.jpg")));
			// The rate is set before Run so the run starts at it. It goes back to 1.0 before Stop.
			player.SetValue(F.SetDPlaybackRate, 0.02);
			Show("Run at rate 0.02", player.ExecuteFunction(F.Run, ""));
			Wait(1000);
			Show("GetLGraphState", player.GetValue(F.GetLGraphState));
			Show("GetDStreamPos", player.GetValue(F.GetDStreamPos));
			player.SetValue(F.SetDPlaybackRate, 1.0);
			Wait(300);
			Show("Stop", player.ExecuteFunction(F.Stop, ""));
			Wait(300);
			Show("GetLGraphState", player.GetValue(F.GetLGraphState));
			Show("Run after Stop", player.ExecuteFunction(F.Run, ""));
			Wait(500);
			Show("GetDStreamPos", player.GetValue(F.GetDStreamPos));
			// The cast requires GetDStreamDuration to return a boxed double. Seeking to 0.2 before
			// the end and waiting 800 ms puts the next Run at or near the end.
			player.SetValue(F.SetDStreamPos, (double)player.GetValue(F.GetDStreamDuration) - 0.2);
			Wait(800);
			Show("Run after the end", player.ExecuteFunction(F.Run, ""));
			Wait(500);
			Show("GetDStreamPos", player.GetValue(F.GetDStreamPos));
			Show("Stop", player.ExecuteFunction(F.Stop, ""));
			player.SetValue(F.SetLBrightness, 20);
			player.SetValue(F.SetDGamma, 1.5);
			Show("ShowGraph", player.ExecuteFunction(F.ShowGraph, ""));
			// The position is passed like Init's argument: two numbers joined by a semicolon.
			Show("ShowPropertiesDlg", player.ExecuteFunction(F.ShowPropertiesDlg, "100;100"));
			foreach (F id in new[] { F.GetLBrightness, F.GetLContrast, F.GetDGamma, F.GetLVolume, F.GetDPlaybackRate, F.GetDAspectY })
				Show(id.ToString(), player.GetValue(id));
			Show("FTest1 (filter list)", player.ExecuteFunction(F.FTest1, ""));
			// The file is closed before UnInit, and GetBIsInitialized is read last. form.Close
			// then ends Application.Run.
			Show("CloseMediaFile", player.ExecuteFunction(F.CloseMediaFile, ""));
			Show("UnInit", player.ExecuteFunction(F.UnInit, ""));
			Show("GetBIsInitialized", player.GetValue(F.GetBIsInitialized));
			form.Close();
		};
		Application.Run(form);
	}
}
