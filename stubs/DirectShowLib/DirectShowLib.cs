// Stand-in for DirectShowLib (the .NET DirectShow interop library) with the TV card, USB encoder, video
// renderer and file writer that part 005's MiravelBox drives, and only the members MiravelBox calls.
// There is no DirectShow and no capture device here. The device list presents the six filters MiravelBox
// looks for; their crossbars route inputs, their decoders keep a video norm and proc-amp values, their pins
// connect and keep a format. The renderer shows a blank (black) frame in a child window of its owner and
// hands that frame out as an image; the file writer records black video of the recorded length to its
// file through Debian's ffmpeg (MPEG-2 program stream) when the graph stops.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace DirectShowLib
{
    public enum PinDirection { Input, Output }
    public enum FilterState { Stopped, Paused, Running }
    public enum OABool { False = 0, True = -1 }
    public enum VfwCompressDialogs { Config = 1, About = 2, QueryConfig = 4, QueryAbout = 8 }
    [Flags] public enum VideoProcAmpFlags { None = 0, Auto = 1, Manual = 2 }
    public enum VideoProcAmpProperty { Brightness, Contrast, Hue, Saturation, Sharpness, Gamma, ColorEnable, WhiteBalance, BacklightCompensation, Gain }
    [Flags] public enum WindowStyle { Child = 0x40000000, ClipChildren = 0x02000000 }
    [Flags] public enum AnalogVideoStandard { None = 0, NTSC_M = 0x1, NTSC_M_J = 0x2, PAL_B = 0x10, PAL_D = 0x20, SECAM_B = 0x1000 }
    public enum PhysicalConnectorType
    {
        Video_Tuner = 1, Video_Composite = 2, Video_SVideo = 3, Video_VideoDecoder = 0x800,
        Audio_Tuner = 0x1000, Audio_Line = 0x1002, Audio_AudioDecoder = 0x1007
    }

    [StructLayout(LayoutKind.Sequential)]
    public class AMMediaType
    {
        public Guid majorType;
        public Guid subType;
        public int sampleSize;
        public Guid formatType;
        public int formatSize;
        public IntPtr formatPtr;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class BitmapInfoHeader
    {
        public int Size;
        public int Width;
        public int Height;
        public short Planes;
        public short BitCount;
        public int Compression;
        public int ImageSize;
        public int XPelsPerMeter;
        public int YPelsPerMeter;
        public int ClrUsed;
        public int ClrImportant;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class VideoInfoHeader
    {
        public long AvgTimePerFrame;
        public BitmapInfoHeader BmiHeader;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class VideoStreamConfigCaps
    {
        public Guid guid;
        public AnalogVideoStandard VideoStandard;
        public Size InputSize;
        public Size MinCroppingSize;
        public Size MaxCroppingSize;
        public Size MinOutputSize;
        public Size MaxOutputSize;
    }

    public struct PinInfo { public IBaseFilter filter; public PinDirection dir; public string name; }
    public struct FilterInfo { public string achName; public IGraphBuilder pGraph; }
    public struct DsCAUUID { public int cElems; public IntPtr pElems; }

    public interface IPin
    {
        int QueryPinInfo(out PinInfo pInfo);
        int ConnectionMediaType(AMMediaType pmt);
        int EnumMediaTypes(out IEnumMediaTypes ppEnum);
    }
    public interface IEnumMediaTypes
    {
        int Next(int cMediaTypes, AMMediaType[] ppMediaTypes, IntPtr pcFetched);
        int Reset();
    }
    public interface IBaseFilter
    {
        int FindPin(string Id, out IPin ppPin);
        int QueryFilterInfo(out FilterInfo pInfo);
    }
    public interface IGraphBuilder { int ConnectDirect(IPin ppinOut, IPin ppinIn, AMMediaType pmt); }
    public interface IMediaControl
    {
        int Run();
        int Pause();
        int Stop();
        int GetState(int msTimeout, out FilterState pfs);
    }
    public interface IVideoWindow
    {
        int put_Owner(IntPtr Owner);
        int put_WindowStyle(WindowStyle WindowStyle);
        int SetWindowPosition(int Left, int Top, int Width, int Height);
        int put_Visible(OABool Visible);
    }
    public interface IBasicVideo { int GetCurrentImage(ref int pBufferSize, IntPtr pDIBImage); }
    public interface IBasicVideo2 : IBasicVideo
    {
        int SetDestinationPosition(int Left, int Top, int Width, int Height);
        int get_SourceWidth(out int p);
        int get_SourceHeight(out int p);
        int get_SourceLeft(out int p);
        int get_SourceTop(out int p);
        int get_DestinationWidth(out int p);
        int get_DestinationHeight(out int p);
        int get_DestinationLeft(out int p);
        int get_DestinationTop(out int p);
        int get_VideoWidth(out int p);
        int get_VideoHeight(out int p);
        int GetPreferredAspectRatio(out int plAspectX, out int plAspectY);
    }
    public interface IAMAnalogVideoDecoder
    {
        int get_AvailableTVFormats(out AnalogVideoStandard lAnalogVideoStandard);
        int put_TVFormat(AnalogVideoStandard lAnalogVideoStandard);
        int get_TVFormat(out AnalogVideoStandard plAnalogVideoStandard);
    }
    public interface IAMCrossbar
    {
        int get_PinCounts(out int OutputPinCount, out int InputPinCount);
        int Route(int OutputPinIndex, int InputPinIndex);
        int get_IsRoutedTo(int OutputPinIndex, out int InputPinIndex);
        int get_CrossbarPinInfo(bool IsInputPin, int PinIndex, out int PinIndexRelated, out PhysicalConnectorType PhysicalType);
    }
    public interface IAMStreamConfig
    {
        int SetFormat(AMMediaType pmt);
        int GetNumberOfCapabilities(out int piCount, out int piSize);
        int GetStreamCaps(int iIndex, out AMMediaType ppmt, IntPtr pSCC);
    }
    public interface IAMVideoProcAmp
    {
        int GetRange(VideoProcAmpProperty Property, out int pMin, out int pMax, out int pSteppingDelta, out int pDefault, out VideoProcAmpFlags pCapsFlags);
        int Set(VideoProcAmpProperty Property, int lValue, VideoProcAmpFlags Flags);
        int Get(VideoProcAmpProperty Property, out int lValue, out VideoProcAmpFlags Flags);
    }
    public interface IAMVfwCompressDialogs { int ShowDialog(VfwCompressDialogs iDialog, IntPtr hwnd); }
    public interface ISpecifyPropertyPages { int GetPages(out DsCAUUID pPages); }
    public interface IFileSinkFilter { int SetFileName(string pszFileName, AMMediaType pmt); }
    public interface IKsPropertySet { }

    public static class DsError
    {
        internal const int E_INVALIDARG = unchecked((int)0x80070057), E_NOINTERFACE = unchecked((int)0x80004002),
            E_PROP_ID_UNSUPPORTED = unchecked((int)0x80070490), VFW_E_NOT_CONNECTED = unchecked((int)0x80040209),
            VFW_E_ALREADY_CONNECTED = unchecked((int)0x80040204), VFW_E_NOT_FOUND = unchecked((int)0x80040216),
            VFW_E_TYPE_NOT_ACCEPTED = unchecked((int)0x8004022A);

        public static void ThrowExceptionForHR(int hr)
        {
            if (hr < 0) throw new COMException(String.Format("DirectShow error 0x{0:X8}", hr), hr);
        }
    }

    public static class DsUtils
    {
        public static void FreeAMMediaType(AMMediaType mt)
        {
            if (mt.formatPtr != IntPtr.Zero) Marshal.FreeCoTaskMem(mt.formatPtr);
            mt.formatPtr = IntPtr.Zero;
            mt.formatSize = 0;
        }

        internal static AMMediaType Copy(AMMediaType from)
        {
            AMMediaType to = new AMMediaType();
            CopyTo(from, to);
            return to;
        }

        internal static void CopyTo(AMMediaType from, AMMediaType to)
        {
            to.majorType = from.majorType; to.subType = from.subType; to.formatType = from.formatType;
            to.sampleSize = from.sampleSize; to.formatSize = from.formatSize;
            to.formatPtr = IntPtr.Zero;
            if (from.formatSize > 0)
            {
                byte[] block = new byte[from.formatSize];
                Marshal.Copy(from.formatPtr, block, 0, block.Length);
                to.formatPtr = Marshal.AllocCoTaskMem(block.Length);
                Marshal.Copy(block, 0, to.formatPtr, block.Length);
            }
        }

        /// <summary>An uncompressed video type of the given size and standard frame time.</summary>
        internal static AMMediaType VideoType(Guid subType, int fourCC, int bitCount, int width, int height, long timePerFrame)
        {
            VideoInfoHeader vih = new VideoInfoHeader();
            vih.AvgTimePerFrame = timePerFrame;
            vih.BmiHeader = new BitmapInfoHeader();
            vih.BmiHeader.Size = Marshal.SizeOf(typeof(BitmapInfoHeader));
            vih.BmiHeader.Width = width; vih.BmiHeader.Height = height;
            vih.BmiHeader.Planes = 1; vih.BmiHeader.BitCount = (short)bitCount; vih.BmiHeader.Compression = fourCC;
            vih.BmiHeader.ImageSize = width * height * bitCount / 8;
            AMMediaType mt = new AMMediaType();
            mt.majorType = MediaType.Video; mt.subType = subType; mt.formatType = FormatType.VideoInfo;
            mt.sampleSize = vih.BmiHeader.ImageSize;
            mt.formatSize = Marshal.SizeOf(typeof(VideoInfoHeader));
            mt.formatPtr = Marshal.AllocCoTaskMem(mt.formatSize);
            Marshal.StructureToPtr(vih, mt.formatPtr, false);
            return mt;
        }

        internal static VideoInfoHeader Header(AMMediaType mt)
        {
            if (mt == null || mt.formatType != FormatType.VideoInfo || mt.formatPtr == IntPtr.Zero) return null;
            VideoInfoHeader vih = new VideoInfoHeader();
            Marshal.PtrToStructure(mt.formatPtr, vih);
            return vih;
        }
    }

    /// <summary>A capture device or filter as the device list presents it.</summary>
    public class DsDevice
    {
        private static bool ms_bPresent = true;
        private readonly Func<BaseFilter> m_Create;

        public string Name { get; private set; }
        internal Guid Category { get; private set; }

        private DsDevice(Guid category, string name, Func<BaseFilter> create)
        {
            Category = category; Name = name; m_Create = create;
        }

        /// <summary>Unplugs (false) or plugs in (true) every capture device: a test's own call.</summary>
        public static void SetDevicesPresent(bool present) { ms_bPresent = present; }

        private static DsDevice[] All()
        {
            List<DsDevice> list = new List<DsDevice>();
            if (ms_bPresent)
            {
                list.Add(new DsDevice(FilterCategory.AMKSCrossbar, "Hauppauge WinTV Crossbar", () => new CrossbarFilter("Hauppauge WinTV Crossbar",
                    new[] { "0: Video Tuner In", "1: Video Composite In", "2: Video SVideo In", "3: Audio Tuner In", "4: Audio Line In" },
                    new[] { PhysicalConnectorType.Video_Tuner, PhysicalConnectorType.Video_Composite, PhysicalConnectorType.Video_SVideo, PhysicalConnectorType.Audio_Tuner, PhysicalConnectorType.Audio_Line })));
                list.Add(new DsDevice(FilterCategory.AMKSCrossbar, "Python2 USB Crossbar", () => new CrossbarFilter("Python2 USB Crossbar",
                    new[] { "0: Video Composite In", "1: Video SVideo In", "2: Audio Line In" },
                    new[] { PhysicalConnectorType.Video_Composite, PhysicalConnectorType.Video_SVideo, PhysicalConnectorType.Audio_Line })));
                list.Add(new DsDevice(FilterCategory.VideoInputDevice, "Hauppauge WinTV Capture", () => new CaptureFilter("Hauppauge WinTV Capture", false)));
                list.Add(new DsDevice(FilterCategory.VideoInputDevice, "Python2 USB WDM Encoder", () => new CaptureFilter("Python2 USB WDM Encoder", true)));
            }
            list.Add(new DsDevice(FilterCategory.LegacyAmFilterCategory, "Video Renderer", () => new VideoRenderer("Video Renderer")));
            list.Add(new DsDevice(FilterCategory.LegacyAmFilterCategory, "ULead File Writer", () => new FileWriter("ULead File Writer")));
            return list.ToArray();
        }

        public static DsDevice[] GetDevicesOfCat(Guid FilterCategory)
        {
            return Array.FindAll(All(), d => d.Category == FilterCategory);
        }

        internal BaseFilter CreateFilter() { return m_Create(); }
    }

    public class DsROTEntry : IDisposable
    {
        public DsROTEntry(object graph) { }
        public void Dispose() { }
    }

    public static class DsFindPin
    {
        public static IPin ByDirection(IBaseFilter vSource, PinDirection vDir, int iIndex)
        {
            List<Pin> pins = ((BaseFilter)vSource).Pins.FindAll(p => p.Direction == vDir);
            return iIndex >= 0 && iIndex < pins.Count ? pins[iIndex] : null;
        }
    }

    /// <summary>The filter graph: its media control runs every filter in it, and its video window and basic
    /// video calls go to the renderer in it.</summary>
    public class FilterGraph : IGraphBuilder, IMediaControl, IVideoWindow, IBasicVideo2, IDisposable
    {
        internal readonly List<BaseFilter> Filters = new List<BaseFilter>();
        private FilterState m_State = FilterState.Stopped;

        internal void AddFilter(BaseFilter filter) { filter.Graph = this; Filters.Add(filter); }

        private VideoRenderer Renderer { get { return (VideoRenderer)Filters.Find(f => f is VideoRenderer); } }

        public int ConnectDirect(IPin ppinOut, IPin ppinIn, AMMediaType pmt)
        {
            Pin pinOut = (Pin)ppinOut, pinIn = (Pin)ppinIn;
            if (pinOut.Direction != PinDirection.Output || pinIn.Direction != PinDirection.Input) return DsError.E_INVALIDARG;
            if (pinOut.ConnectedTo != null || pinIn.ConnectedTo != null) return DsError.VFW_E_ALREADY_CONNECTED;
            if (pinOut.Format.majorType != pinIn.Format.majorType && pinIn.Format.majorType != Guid.Empty) return DsError.VFW_E_TYPE_NOT_ACCEPTED;
            pinOut.ConnectedTo = pinIn; pinIn.ConnectedTo = pinOut;
            return 0;
        }

        private int SetState(FilterState state)
        {
            FilterState old = m_State;
            m_State = state;
            foreach (BaseFilter f in Filters) f.StateChanged(old, state);
            return 0;
        }
        public int Run() { return SetState(FilterState.Running); }
        public int Pause() { return SetState(FilterState.Paused); }
        public int Stop() { return SetState(FilterState.Stopped); }
        public int GetState(int msTimeout, out FilterState pfs) { pfs = m_State; return 0; }

        /// <summary>References held on the graph: its creator's, and one for each FilterInfo handed out.</summary>
        internal int References = 1;

        /// <summary>Drops one reference, as COM's Release does; the last one stops the graph and releases its filters.</summary>
        public void Dispose()
        {
            if (--References != 0) return;
            if (m_State != FilterState.Stopped) Stop();
            foreach (BaseFilter f in Filters) f.Release();
            Filters.Clear();
        }

        private int WithRenderer(Func<VideoRenderer, int> call)
        {
            VideoRenderer r = Renderer;
            return r == null ? DsError.E_NOINTERFACE : call(r);
        }
        private int Get(out int p, Func<VideoRenderer, int> value)
        {
            VideoRenderer r = Renderer;
            p = r == null ? 0 : value(r);
            return r == null ? DsError.E_NOINTERFACE : 0;
        }
        public int put_Owner(IntPtr Owner) { return WithRenderer(r => r.SetOwner(Owner)); }
        public int put_WindowStyle(WindowStyle WindowStyle) { return WithRenderer(r => 0); }
        public int SetWindowPosition(int Left, int Top, int Width, int Height) { return WithRenderer(r => r.SetWindowPosition(new Rectangle(Left, Top, Width, Height))); }
        public int put_Visible(OABool Visible) { return WithRenderer(r => r.SetVisible(Visible != OABool.False)); }
        public int GetCurrentImage(ref int pBufferSize, IntPtr pDIBImage)
        {
            VideoRenderer r = Renderer;
            return r == null ? DsError.E_NOINTERFACE : r.GetCurrentImage(ref pBufferSize, pDIBImage, m_State);
        }
        public int SetDestinationPosition(int Left, int Top, int Width, int Height) { return WithRenderer(r => r.SetDestination(new Rectangle(Left, Top, Width, Height))); }
        public int get_SourceWidth(out int p) { return Get(out p, r => r.VideoSize.Width); }
        public int get_SourceHeight(out int p) { return Get(out p, r => r.VideoSize.Height); }
        public int get_SourceLeft(out int p) { return Get(out p, r => 0); }
        public int get_SourceTop(out int p) { return Get(out p, r => 0); }
        public int get_DestinationWidth(out int p) { return Get(out p, r => r.Destination.Width); }
        public int get_DestinationHeight(out int p) { return Get(out p, r => r.Destination.Height); }
        public int get_DestinationLeft(out int p) { return Get(out p, r => r.Destination.Left); }
        public int get_DestinationTop(out int p) { return Get(out p, r => r.Destination.Top); }
        public int get_VideoWidth(out int p) { return Get(out p, r => r.VideoSize.Width); }
        public int get_VideoHeight(out int p) { return Get(out p, r => r.VideoSize.Height); }
        public int GetPreferredAspectRatio(out int plAspectX, out int plAspectY)
        {
            int r = get_VideoWidth(out plAspectX);
            get_VideoHeight(out plAspectY);
            return r;
        }
    }

    public class Pin : IPin, IEnumMediaTypes
    {
        internal readonly BaseFilter Owner;
        internal readonly string Id;
        internal readonly PinDirection Direction;
        internal Pin ConnectedTo;
        /// <summary>The pin's current format; for an input pin, the connected output's.</summary>
        internal AMMediaType Format;
        /// <summary>The formats the pin offers (its stream capabilities).</summary>
        internal readonly List<AMMediaType> Types = new List<AMMediaType>();
        private int m_iEnum;

        internal Pin(BaseFilter owner, string id, PinDirection direction, AMMediaType format)
        {
            Owner = owner; Id = id; Direction = direction; Format = format;
        }

        public int QueryPinInfo(out PinInfo pInfo)
        {
            pInfo.filter = Owner; pInfo.dir = Direction; pInfo.name = Id;
            return 0;
        }
        public int ConnectionMediaType(AMMediaType pmt)
        {
            if (ConnectedTo == null) return DsError.VFW_E_NOT_CONNECTED;
            DsUtils.CopyTo(Direction == PinDirection.Output ? Format : ConnectedTo.Format, pmt);
            return 0;
        }
        public int EnumMediaTypes(out IEnumMediaTypes ppEnum) { m_iEnum = 0; ppEnum = this; return 0; }
        public int Reset() { m_iEnum = 0; return 0; }
        public int Next(int cMediaTypes, AMMediaType[] ppMediaTypes, IntPtr pcFetched)
        {
            int n = 0;
            while (n < cMediaTypes && m_iEnum < Types.Count) ppMediaTypes[n++] = DsUtils.Copy(Types[m_iEnum++]);
            if (pcFetched != IntPtr.Zero) Marshal.WriteInt32(pcFetched, n);
            return n == cMediaTypes ? 0 : 1;
        }
    }

    /// <summary>A video output pin with one stream capability per norm; its format is set with SetFormat.</summary>
    public class StreamConfigPin : Pin, IAMStreamConfig, ISpecifyPropertyPages
    {
        internal readonly List<AnalogVideoStandard> Standards = new List<AnalogVideoStandard>();

        internal StreamConfigPin(BaseFilter owner, string id) : base(owner, id, PinDirection.Output, null)
        {
            Types.Add(DsUtils.VideoType(MediaSubType.YUY2, 0x32595559, 16, 720, 480, 333667)); Standards.Add(AnalogVideoStandard.NTSC_M);
            Types.Add(DsUtils.VideoType(MediaSubType.YUY2, 0x32595559, 16, 720, 576, 400000)); Standards.Add(AnalogVideoStandard.PAL_B);
            Format = DsUtils.Copy(Types[1]);
        }

        public int GetNumberOfCapabilities(out int piCount, out int piSize)
        {
            piCount = Types.Count; piSize = Marshal.SizeOf(typeof(VideoStreamConfigCaps));
            return 0;
        }
        public int GetStreamCaps(int iIndex, out AMMediaType ppmt, IntPtr pSCC)
        {
            ppmt = null;
            if (iIndex < 0 || iIndex >= Types.Count) return DsError.E_INVALIDARG;
            ppmt = DsUtils.Copy(Types[iIndex]);
            VideoInfoHeader vih = DsUtils.Header(Types[iIndex]);
            VideoStreamConfigCaps caps = new VideoStreamConfigCaps();
            caps.guid = FormatType.VideoInfo;
            caps.VideoStandard = Standards[iIndex];
            caps.InputSize = caps.MaxCroppingSize = caps.MaxOutputSize = new Size(vih.BmiHeader.Width, vih.BmiHeader.Height);
            caps.MinCroppingSize = caps.MinOutputSize = new Size(vih.BmiHeader.Width / 8, vih.BmiHeader.Height / 8);
            Marshal.StructureToPtr(caps, pSCC, false);
            return 0;
        }
        public int SetFormat(AMMediaType pmt)
        {
            VideoInfoHeader vih = DsUtils.Header(pmt);
            if (vih == null || pmt.majorType != MediaType.Video || vih.BmiHeader.Width <= 0 || vih.BmiHeader.Height == 0) return DsError.VFW_E_TYPE_NOT_ACCEPTED;
            AMMediaType old = Format;
            Format = DsUtils.Copy(pmt);
            DsUtils.FreeAMMediaType(old);
            return 0;
        }
        public int GetPages(out DsCAUUID pPages) { return BaseFilter.Pages(out pPages, "71f96467-78f3-11d0-a18c-00a0c9118956"); }
    }

    public abstract class BaseFilter : IBaseFilter
    {
        internal readonly string Name;
        internal FilterGraph Graph;
        internal readonly List<Pin> Pins = new List<Pin>();

        protected BaseFilter(string name) { Name = name; }

        public int FindPin(string Id, out IPin ppPin)
        {
            ppPin = Pins.Find(p => p.Id == Id);
            return ppPin == null ? DsError.VFW_E_NOT_FOUND : 0;
        }
        public int QueryFilterInfo(out FilterInfo pInfo)
        {
            pInfo.achName = Name; pInfo.pGraph = Graph;
            if (Graph != null) Graph.References++;
            return 0;
        }

        internal virtual void StateChanged(FilterState from, FilterState to) { }
        internal virtual void Release() { }

        /// <summary>Property page CLSIDs in task memory, as ISpecifyPropertyPages hands them out.</summary>
        internal static int Pages(out DsCAUUID pPages, params string[] clsids)
        {
            pPages.cElems = clsids.Length;
            pPages.pElems = Marshal.AllocCoTaskMem(16 * clsids.Length);
            for (int i = 0; i < clsids.Length; i++) Marshal.Copy(new Guid(clsids[i]).ToByteArray(), 0, pPages.pElems + 16 * i, 16);
            return 0;
        }
    }

    /// <summary>A crossbar: physical inputs, then the decoder outputs "0: Video Decoder Out" and
    /// "1: Audio Decoder Out"; an input is routed to the output of its own kind.</summary>
    public class CrossbarFilter : BaseFilter, IAMCrossbar, ISpecifyPropertyPages
    {
        private readonly PhysicalConnectorType[] m_InputTypes;
        private readonly int[] m_Routes = { 0, -1 };

        internal CrossbarFilter(string name, string[] inputs, PhysicalConnectorType[] types) : base(name)
        {
            m_InputTypes = types;
            AMMediaType analog = new AMMediaType { majorType = MediaType.AnalogVideo };
            foreach (string input in inputs) Pins.Add(new Pin(this, input, PinDirection.Input, analog));
            Pins.Add(new Pin(this, "0: Video Decoder Out", PinDirection.Output, analog));
            Pins.Add(new Pin(this, "1: Audio Decoder Out", PinDirection.Output, new AMMediaType { majorType = MediaType.AnalogAudio }));
            m_Routes[1] = Array.FindIndex(types, t => IsAudio(t));
        }

        private static bool IsAudio(PhysicalConnectorType t) { return ((int)t & 0x1000) != 0; }

        public int get_PinCounts(out int OutputPinCount, out int InputPinCount)
        {
            OutputPinCount = m_Routes.Length; InputPinCount = m_InputTypes.Length;
            return 0;
        }
        public int get_CrossbarPinInfo(bool IsInputPin, int PinIndex, out int PinIndexRelated, out PhysicalConnectorType PhysicalType)
        {
            PinIndexRelated = -1; PhysicalType = 0;
            if (PinIndex < 0 || PinIndex >= (IsInputPin ? m_InputTypes.Length : m_Routes.Length)) return DsError.E_INVALIDARG;
            PhysicalType = IsInputPin ? m_InputTypes[PinIndex] : PinIndex == 0 ? PhysicalConnectorType.Video_VideoDecoder : PhysicalConnectorType.Audio_AudioDecoder;
            return 0;
        }
        public int Route(int OutputPinIndex, int InputPinIndex)
        {
            if (OutputPinIndex < 0 || OutputPinIndex >= m_Routes.Length || InputPinIndex < 0 || InputPinIndex >= m_InputTypes.Length
                || IsAudio(m_InputTypes[InputPinIndex]) != (OutputPinIndex == 1)) return DsError.E_INVALIDARG;
            m_Routes[OutputPinIndex] = InputPinIndex;
            return 0;
        }
        public int get_IsRoutedTo(int OutputPinIndex, out int InputPinIndex)
        {
            InputPinIndex = -1;
            if (OutputPinIndex < 0 || OutputPinIndex >= m_Routes.Length) return DsError.E_INVALIDARG;
            InputPinIndex = m_Routes[OutputPinIndex];
            return 0;
        }
        public int GetPages(out DsCAUUID pPages) { return Pages(out pPages, "71f96461-78f3-11d0-a18c-00a0c9118956"); }
    }

    /// <summary>A TV card's capture filter (outputs "0" capture and "1" preview, input "3") or a USB MPEG
    /// encoder (output "0" program stream, inputs "2" video and "3" audio), with a video decoder and proc amp.</summary>
    public class CaptureFilter : BaseFilter, IAMAnalogVideoDecoder, IAMVideoProcAmp, ISpecifyPropertyPages, IKsPropertySet
    {
        private AnalogVideoStandard m_Standard = AnalogVideoStandard.NTSC_M;
        private readonly int m_iAmpMin, m_iAmpMax, m_iAmpDefault;
        private readonly Dictionary<VideoProcAmpProperty, int> m_Amp = new Dictionary<VideoProcAmpProperty, int>();

        internal CaptureFilter(string name, bool encoder) : base(name)
        {
            AMMediaType analog = new AMMediaType { majorType = MediaType.AnalogVideo };
            if (encoder)
            {
                Pins.Add(new Pin(this, "0", PinDirection.Output, new AMMediaType { majorType = MediaType.Stream, subType = MediaSubType.Mpeg2Program, formatType = FormatType.None }));
                Pins.Add(new Pin(this, "2", PinDirection.Input, analog));
                Pins.Add(new Pin(this, "3", PinDirection.Input, new AMMediaType { majorType = MediaType.AnalogAudio }));
                m_iAmpMin = -128; m_iAmpMax = 128; m_iAmpDefault = 0;
            }
            else
            {
                Pins.Add(new StreamConfigPin(this, "0"));
                Pins.Add(new StreamConfigPin(this, "1"));
                Pins.Add(new Pin(this, "3", PinDirection.Input, analog));
                m_iAmpMin = 0; m_iAmpMax = 10000; m_iAmpDefault = 5000;
            }
            for (VideoProcAmpProperty p = VideoProcAmpProperty.Brightness; p <= VideoProcAmpProperty.Saturation; p++) m_Amp[p] = m_iAmpDefault;
        }

        internal AnalogVideoStandard Standard { get { return m_Standard; } }

        public int get_AvailableTVFormats(out AnalogVideoStandard lAnalogVideoStandard)
        {
            lAnalogVideoStandard = AnalogVideoStandard.NTSC_M | AnalogVideoStandard.PAL_B;
            return 0;
        }
        public int put_TVFormat(AnalogVideoStandard lAnalogVideoStandard)
        {
            if (lAnalogVideoStandard != AnalogVideoStandard.NTSC_M && lAnalogVideoStandard != AnalogVideoStandard.PAL_B) return DsError.E_INVALIDARG;
            m_Standard = lAnalogVideoStandard;
            return 0;
        }
        public int get_TVFormat(out AnalogVideoStandard plAnalogVideoStandard) { plAnalogVideoStandard = m_Standard; return 0; }

        public int GetRange(VideoProcAmpProperty Property, out int pMin, out int pMax, out int pSteppingDelta, out int pDefault, out VideoProcAmpFlags pCapsFlags)
        {
            bool known = m_Amp.ContainsKey(Property);
            pMin = known ? m_iAmpMin : 0; pMax = known ? m_iAmpMax : 0; pSteppingDelta = known ? 1 : 0; pDefault = known ? m_iAmpDefault : 0;
            pCapsFlags = VideoProcAmpFlags.Manual;
            return known ? 0 : DsError.E_PROP_ID_UNSUPPORTED;
        }
        public int Set(VideoProcAmpProperty Property, int lValue, VideoProcAmpFlags Flags)
        {
            if (!m_Amp.ContainsKey(Property)) return DsError.E_PROP_ID_UNSUPPORTED;
            if (lValue < m_iAmpMin || lValue > m_iAmpMax) return DsError.E_INVALIDARG;
            m_Amp[Property] = lValue;
            return 0;
        }
        public int Get(VideoProcAmpProperty Property, out int lValue, out VideoProcAmpFlags Flags)
        {
            Flags = VideoProcAmpFlags.Manual;
            return m_Amp.TryGetValue(Property, out lValue) ? 0 : DsError.E_PROP_ID_UNSUPPORTED;
        }
        public int GetPages(out DsCAUUID pPages)
        {
            return Pages(out pPages, "71f96464-78f3-11d0-a18c-00a0c9118956", "71f96466-78f3-11d0-a18c-00a0c9118956");
        }
    }

    /// <summary>The video renderer: input "VMR Input0"; a child window of the owner shows the current
    /// (blank) frame in the destination rectangle.</summary>
    public class VideoRenderer : BaseFilter, ISpecifyPropertyPages
    {
        private Control m_Window;
        private Rectangle m_Destination = Rectangle.Empty;

        internal VideoRenderer(string name) : base(name)
        {
            Pins.Add(new Pin(this, "VMR Input0", PinDirection.Input, new AMMediaType { majorType = MediaType.Video }));
        }

        internal Size VideoSize
        {
            get
            {
                VideoInfoHeader vih = Pins[0].ConnectedTo == null ? null : DsUtils.Header(Pins[0].ConnectedTo.Format);
                return vih == null ? Size.Empty : new Size(vih.BmiHeader.Width, Math.Abs(vih.BmiHeader.Height));
            }
        }
        internal Rectangle Destination
        {
            get { return m_Destination.IsEmpty && m_Window != null ? new Rectangle(Point.Empty, m_Window.Size) : m_Destination; }
        }

        internal int SetOwner(IntPtr owner)
        {
            Control parent = Control.FromHandle(owner);
            if (parent == null) return DsError.E_INVALIDARG;
            if (m_Window == null)
            {
                m_Window = new Control();
                m_Window.BackColor = Color.Black;
                m_Window.Visible = false;
                m_Window.Paint += (s, e) => e.Graphics.FillRectangle(Brushes.Black, Destination);
            }
            if (m_Window.Parent != null) m_Window.Parent.Controls.Remove(m_Window);
            parent.Controls.Add(m_Window);
            m_Window.BringToFront();
            return 0;
        }
        internal int SetWindowPosition(Rectangle r)
        {
            if (m_Window == null) return DsError.E_NOINTERFACE;
            m_Window.Bounds = r;
            return 0;
        }
        internal int SetVisible(bool visible)
        {
            if (m_Window == null) return DsError.E_NOINTERFACE;
            m_Window.Visible = visible;
            return 0;
        }
        internal int SetDestination(Rectangle r)
        {
            m_Destination = r;
            if (m_Window != null) m_Window.Invalidate();
            return 0;
        }

        /// <summary>The current frame as a 32-bit bottom-up DIB (header and pixels); it is handed out while
        /// the graph is paused, as a renderer does.</summary>
        internal int GetCurrentImage(ref int size, IntPtr image, FilterState state)
        {
            Size video = VideoSize;
            if (video.IsEmpty) return DsError.VFW_E_NOT_CONNECTED;
            int header = Marshal.SizeOf(typeof(BitmapInfoHeader)), pixels = video.Width * video.Height * 4;
            if (image == IntPtr.Zero) { size = header + pixels; return 0; }
            if (state != FilterState.Paused) return unchecked((int)0x80040227);   // VFW_E_WRONG_STATE
            if (size < header + pixels) return DsError.E_INVALIDARG;
            BitmapInfoHeader bmi = new BitmapInfoHeader();
            bmi.Size = header; bmi.Width = video.Width; bmi.Height = video.Height; bmi.Planes = 1; bmi.BitCount = 32; bmi.ImageSize = pixels;
            Marshal.StructureToPtr(bmi, image, false);
            int[] black = new int[video.Width * video.Height];
            for (int i = 0; i < black.Length; i++) black[i] = unchecked((int)0xFF000000);
            Marshal.Copy(black, 0, image + header, black.Length);
            return 0;
        }

        internal override void Release()
        {
            if (m_Window == null) return;
            if (m_Window.Parent != null) m_Window.Parent.Controls.Remove(m_Window);
            m_Window.Dispose();
            m_Window = null;
        }
        public int GetPages(out DsCAUUID pPages) { return Pages(out pPages, "418afb70-f8b8-11ce-aac6-0020af0b99a3"); }
    }

    /// <summary>The file writer: input "Input"; records while its graph runs and writes the recording to its
    /// file when the graph stops.</summary>
    public class FileWriter : BaseFilter, IFileSinkFilter
    {
        private string m_sFileName;
        private readonly Stopwatch m_Recorded = new Stopwatch();

        internal FileWriter(string name) : base(name)
        {
            Pins.Add(new Pin(this, "Input", PinDirection.Input, new AMMediaType { majorType = MediaType.Stream }));
        }

        public int SetFileName(string pszFileName, AMMediaType pmt)
        {
            if (String.IsNullOrEmpty(pszFileName)) return DsError.E_INVALIDARG;
            m_sFileName = pszFileName;
            return 0;
        }

        internal override void StateChanged(FilterState from, FilterState to)
        {
            if (m_sFileName == null || Pins[0].ConnectedTo == null) return;
            if (from == FilterState.Stopped && to != FilterState.Stopped)
            {
                File.WriteAllBytes(m_sFileName, new byte[0]);
                m_Recorded.Reset();
            }
            if (to == FilterState.Running) m_Recorded.Start(); else m_Recorded.Stop();
            if (from != FilterState.Stopped && to == FilterState.Stopped) Write();
        }

        /// <summary>Black video of the recorded length in the encoder's norm, as an MPEG-2 program stream.</summary>
        private void Write()
        {
            CaptureFilter encoder = Pins[0].ConnectedTo.Owner as CaptureFilter;
            bool ntsc = encoder != null && encoder.Standard == AnalogVideoStandard.NTSC_M;
            double seconds = Math.Max(m_Recorded.Elapsed.TotalSeconds, 0.04);
            ProcessStartInfo psi = new ProcessStartInfo("ffmpeg", String.Format(CultureInfo.InvariantCulture,
                "-nostdin -y -loglevel error -f lavfi -i color=c=black:s={0}:r={1}:d={2:0.###} -c:v mpeg2video -f mpeg \"{3}\"",
                ntsc ? "720x480" : "720x576", ntsc ? "30000/1001" : "25", seconds, m_sFileName));
            psi.UseShellExecute = false;
            using (Process p = Process.Start(psi)) p.WaitForExit();
        }
    }
}

namespace DirectShowLib.Utils
{
    public static class FilterGraphTools
    {
        /// <summary>Creates the device of the category with this name and adds it to the graph.</summary>
        public static IBaseFilter AddFilterByName(IGraphBuilder graphBuilder, Guid deviceCategory, string friendlyName)
        {
            DsDevice device = Array.Find(DsDevice.GetDevicesOfCat(deviceCategory), d => d.Name == friendlyName);
            if (device == null) throw new ArgumentException("No device named " + friendlyName + " in this category");
            BaseFilter filter = device.CreateFilter();
            ((FilterGraph)graphBuilder).AddFilter(filter);
            return filter;
        }
    }
}
