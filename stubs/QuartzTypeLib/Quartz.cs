// Stand-in for DirectShow's quartz.dll type library (the QuartzTypeLib COM interop), with only the
// members that part 004's clsVideoPlayer calls. There is no DirectShow here: the filter graph keeps
// its clock in managed code and asks Debian's ffprobe for a clip's streams, duration and size and
// ffmpeg for the frame at the current position. The video window is a black child of its owner that hands its
// mouse and keyboard messages on to the message drain; no picture is drawn in it (a renderer is not rebuilt).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace QuartzTypeLib
{
    public interface IMediaControl
    {
        void Run();
        void Pause();
        void Stop();
        void GetState(int msTimeout, out int pfs);
        void RenderFile(string strFilename);
        object FilterCollection { get; }
    }

    public interface IMediaPosition
    {
        double Duration { get; }
        double CurrentPosition { get; set; }
        double Rate { get; set; }
    }

    public interface IBasicAudio
    {
        int Volume { get; set; }
        int Balance { get; set; }
    }

    public interface IBasicVideo2
    {
        int VideoWidth { get; }
        int VideoHeight { get; }
        int SourceWidth { get; set; }
        void SetDestinationPosition(int Left, int Top, int Width, int Height);
        void GetCurrentImage(ref int pBufferSize, ref int pDIBImage);
    }

    public interface IVideoWindow
    {
        int WindowStyle { get; set; }
        int Owner { get; set; }
        int MessageDrain { get; set; }
        int Visible { get; set; }
        int BorderColor { get; set; }
        void SetWindowPosition(int Left, int Top, int Width, int Height);
    }

    public interface IMediaEvent { }
    public interface IMediaEventEx : IMediaEvent { }
    public interface FilgraphManager : IMediaControl { }

    public interface IFilterInfo
    {
        string Name { get; }
        object Pins { get; }
    }

    public interface IPinInfo
    {
        string Name { get; }
    }

    class FilterInfo : IFilterInfo, IPinInfo
    {
        public string Name { get; set; }
        public object Pins { get; set; }
    }

    /// <summary>The video renderer's window: a black child of the owner that posts the mouse and keyboard messages
    /// made in it to the message drain with their parameters as made (client coordinates), as the renderer does
    /// (Mono's PostMessage is its internal XplatUI.PostMessage).</summary>
    class VideoWindow : Control
    {
        static readonly Type s_Msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
        static readonly MethodInfo s_Post = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
            BindingFlags.Static | BindingFlags.NonPublic, null, new[] { typeof(IntPtr), s_Msg, typeof(IntPtr), typeof(IntPtr) }, null);
        readonly IVideoWindow m_oGraph;

        internal VideoWindow(IVideoWindow oGraph)
        {
            m_oGraph = oGraph;
            BackColor = Color.Black;
            SetStyle(ControlStyles.Selectable, false);
        }

        protected override void WndProc(ref Message m)
        {
            // WM_MOUSEACTIVATE, the non-client mouse messages, keys and characters, the client mouse messages
            int i = m.Msg;
            if (m_oGraph.MessageDrain != 0 && (i == 0x21 || (i >= 0xA0 && i <= 0xA9) || (i >= 0x100 && i <= 0x107) || (i >= 0x200 && i <= 0x209)))
                s_Post.Invoke(null, new object[] { new IntPtr(m_oGraph.MessageDrain), Enum.ToObject(s_Msg, i), m.WParam, m.LParam });
            else
                base.WndProc(ref m);
        }
    }

    /// <summary>The filter graph manager: one object that the caller casts to each interface.</summary>
    public class FilgraphManagerClass : FilgraphManager, IMediaPosition, IBasicAudio, IBasicVideo2, IVideoWindow, IMediaEventEx
    {
        const int E_FAIL = unchecked((int)0x80004005), E_INVALIDARG = unchecked((int)0x80070057),
                  E_OUTOFMEMORY = unchecked((int)0x8007000E), VFW_E_UNSUPPORTED_STREAM = unchecked((int)0x80040265);

        string m_sFile;
        double m_dDuration, m_dBasePos, m_dRate = 1.0;
        int m_iWidth, m_iHeight, m_iState;
        readonly Stopwatch m_oClock = new Stopwatch();
        readonly List<Dictionary<string, string>> m_oStreams = new List<Dictionary<string, string>>();

        public void RenderFile(string strFilename)
        {
            string sOut;
            int iExit = RunTool("ffprobe", "-v error -show_entries format=duration:stream=codec_type,codec_name,width,height -of compact=p=0 " + Quote(strFilename), out sOut);
            m_oStreams.Clear();
            foreach (string sLine in sOut.Split('\n'))
            {
                var oFields = new Dictionary<string, string>();
                foreach (string sField in sLine.Trim().Split('|'))
                {
                    int i = sField.IndexOf('=');
                    if (i > 0) oFields[sField.Substring(0, i)] = sField.Substring(i + 1);
                }
                if (oFields.ContainsKey("codec_type")) m_oStreams.Add(oFields);
                else if (oFields.ContainsKey("duration"))
                    double.TryParse(oFields["duration"], NumberStyles.Float, CultureInfo.InvariantCulture, out m_dDuration);
            }
            if (iExit != 0 || m_oStreams.Count == 0)
                throw new COMException("Cannot render the file: " + strFilename, VFW_E_UNSUPPORTED_STREAM);
            foreach (var oStream in m_oStreams)
                if (oStream["codec_type"] == "video" && m_iWidth == 0)
                {
                    int.TryParse(oStream["width"], out m_iWidth);
                    int.TryParse(oStream["height"], out m_iHeight);
                }
            m_sFile = strFilename;
        }

        // Clock: the position runs with wall time times Rate while the graph runs, up to the end.
        double Position
        {
            get
            {
                double d = m_dBasePos + (m_iState == 2 ? m_oClock.Elapsed.TotalSeconds * m_dRate : 0);
                return Math.Min(d, m_dDuration);
            }
        }

        void Rebase(double dPos)
        {
            m_dBasePos = dPos;
            m_oClock.Restart();
        }

        public void Run() { CheckRendered(); Rebase(Position); m_iState = 2; }
        public void Pause() { CheckRendered(); Rebase(Position); m_iState = 1; }
        public void Stop() { Rebase(Position); m_iState = 0; }
        public void GetState(int msTimeout, out int pfs) { pfs = m_iState; }

        public object FilterCollection
        {
            get
            {
                CheckRendered();
                var oFilters = new ArrayList();
                var oSourcePins = new ArrayList();
                oFilters.Add(new FilterInfo { Name = Path.GetFileName(m_sFile), Pins = oSourcePins });
                foreach (var oStream in m_oStreams)
                {
                    string sType = oStream["codec_type"];
                    string sCodec = oStream.ContainsKey("codec_name") ? oStream["codec_name"] : "unknown";
                    oSourcePins.Add(new FilterInfo { Name = "Output " + sType });
                    oFilters.Add(new FilterInfo { Name = sCodec + " Decoder", Pins = new ArrayList { new FilterInfo { Name = "Input" }, new FilterInfo { Name = "Output" } } });
                    oFilters.Add(new FilterInfo { Name = (sType == "audio" ? "Audio" : "Video") + " Renderer", Pins = new ArrayList { new FilterInfo { Name = "Input" } } });
                }
                return oFilters;
            }
        }

        public double Duration { get { CheckRendered(); return m_dDuration; } }

        public double CurrentPosition
        {
            get { CheckRendered(); return Position; }
            set { CheckRendered(); Rebase(Math.Max(0, Math.Min(value, m_dDuration))); }
        }

        public double Rate
        {
            get { return m_dRate; }
            set
            {
                if (value <= 0) throw new COMException("Invalid rate", E_INVALIDARG);
                Rebase(Position);
                m_dRate = value;
            }
        }

        public int Volume { get; set; }
        public int Balance { get; set; }

        public int VideoWidth { get { CheckVideo(); return m_iWidth; } }
        public int VideoHeight { get { CheckVideo(); return m_iHeight; } }
        public int SourceWidth { get { CheckVideo(); return m_iWidth; } set { } }
        public void SetDestinationPosition(int Left, int Top, int Width, int Height) { CheckVideo(); }

        /// <summary>Writes a BITMAPINFOHEADER and the 32-bit bottom-up pixels of the current frame
        /// into the caller's buffer, which starts at pDIBImage and holds pBufferSize bytes.</summary>
        public unsafe void GetCurrentImage(ref int pBufferSize, ref int pDIBImage)
        {
            CheckVideo();
            int iPixels = m_iWidth * m_iHeight * 4;
            if (pBufferSize < 40 + iPixels) throw new COMException("Buffer too small", E_OUTOFMEMORY);
            byte[] aFrame;
            string sArgs = "-v error -ss " + Position.ToString("0.###", CultureInfo.InvariantCulture) + " -i " + Quote(m_sFile) +
                           " -frames:v 1 -vf vflip -pix_fmt bgra -f rawvideo pipe:1";
            if (RunTool("ffmpeg", sArgs, out aFrame) != 0 || aFrame.Length < iPixels)
                throw new COMException("No frame at this position", E_FAIL);
            byte[] aHeader = new byte[40];
            BitConverter.GetBytes(40).CopyTo(aHeader, 0);
            BitConverter.GetBytes(m_iWidth).CopyTo(aHeader, 4);
            BitConverter.GetBytes(m_iHeight).CopyTo(aHeader, 8);
            BitConverter.GetBytes((short)1).CopyTo(aHeader, 12);
            BitConverter.GetBytes((short)32).CopyTo(aHeader, 14);
            BitConverter.GetBytes(iPixels).CopyTo(aHeader, 20);
            fixed (int* p = &pDIBImage)
            {
                Marshal.Copy(aHeader, 0, (IntPtr)p, 40);
                Marshal.Copy(aFrame, 0, (IntPtr)p + 40, iPixels);
            }
        }

        VideoWindow m_oWindow;
        public int WindowStyle { get; set; }
        public int MessageDrain { get; set; }
        public int BorderColor { get; set; }

        /// <summary>The video window becomes a child of the owner (and goes with Owner = 0).</summary>
        public int Owner
        {
            get { return m_oWindow == null || m_oWindow.Parent == null ? 0 : m_oWindow.Parent.Handle.ToInt32(); }
            set
            {
                if (m_oWindow != null) m_oWindow.Dispose();
                m_oWindow = null;
                Control oOwner = Control.FromHandle(new IntPtr(value));
                if (oOwner == null) return;
                m_oWindow = new VideoWindow(this);
                oOwner.Controls.Add(m_oWindow);
                m_oWindow.BringToFront();
            }
        }

        public int Visible
        {
            get { return m_oWindow != null && m_oWindow.Visible ? -1 : 0; }
            set { if (m_oWindow != null) m_oWindow.Visible = value != 0; }
        }

        public void SetWindowPosition(int Left, int Top, int Width, int Height)
        {
            if (m_oWindow != null) m_oWindow.Bounds = new Rectangle(Left, Top, Width, Height);
        }

        void CheckRendered()
        {
            if (m_sFile == null) throw new COMException("No file rendered", E_FAIL);
        }

        void CheckVideo()
        {
            CheckRendered();
            if (m_iWidth == 0) throw new COMException("The graph has no video", unchecked((int)0x80004002));
        }

        static string Quote(string s) { return "\"" + s.Replace("\"", "\\\"") + "\""; }

        static int RunTool(string sTool, string sArgs, out string sOut)
        {
            byte[] a;
            int iExit = RunTool(sTool, sArgs, out a);
            sOut = System.Text.Encoding.UTF8.GetString(a);
            return iExit;
        }

        static int RunTool(string sTool, string sArgs, out byte[] aOut)
        {
            var oInfo = new ProcessStartInfo(sTool, sArgs) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true };
            using (var oProc = Process.Start(oInfo))
            using (var ms = new MemoryStream())
            {
                oProc.StandardError.ReadToEndAsync();
                oProc.StandardOutput.BaseStream.CopyTo(ms);
                oProc.WaitForExit();
                aOut = ms.ToArray();
                return oProc.ExitCode;
            }
        }
    }
}
