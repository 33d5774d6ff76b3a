/*
 * Wraps two separate DirectShow filter graphs for analog video. One is a preview graph (crossbar,
 * then capture filter, then renderer), drawn as a child window of a host window. The other is a
 * capture graph (crossbar, then encoder, then file writer) that records to a file. Each graph is
 * built by its create method from devices found by exact friendly name and wired pin to pin by pin
 * id. It is torn down by its destroy method, which create also calls before rebuilding and after a
 * failure. The graph objects live in fields. Many methods treat a null media-control field as "no
 * graph" and then do nothing and return a default. Input channel and video norm requests are also
 * stored in fields, so that create can re-apply them when SetPropertiesOnCreateGraph is true.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.IO;
using TORLATIX.DebugUtilities;
using DirectShowLib;
using DirectShowLib.Utils;

namespace TORLATIX.Multimedia.Video
{
    /// <summary>
    /// Exposed to COM with no generated class interface, so COM clients reach the object only
    /// through IMiravelBox.
    /// </summary>
    [ComVisible(true)]
    [Guid("90B3B9EC-455D-49d3-997A-9BC9DCA14C60")]
    [ClassInterface(ClassInterfaceType.None)]
    public class MiravelBox : IMiravelBox
    {
        #region private definitions
       
        /// <summary>
        /// Passed as the source label in the DebugOutput messages of the graph methods.
        /// </summary>
        const string csClassName = "MiravelBox";

        /// <summary>
        /// Preview graph device names. AddFilterByName and FindFilterByName compare them exactly
        /// against device friendly names in the crossbar, video input and legacy filter categories.
        /// </summary>
        private const string sCrossbarL = "Hauppauge WinTV Crossbar";
        private const string sCaptureL = "Hauppauge WinTV Capture";
        private const string sRendererL = "Video Renderer";
        /// <summary>
        /// Host window given to PreviewGraphCreate. PreviewGraphSetWindow re-reads its size through
        /// this handle later.
        /// </summary>
        private IntPtr m_PreviewWindowHandle = IntPtr.Zero;
        /// <summary>
        /// Index, among output pins only, of the preview capture pin wired to the renderer. Format
        /// changes and the output pin property page use it.
        /// </summary>
        private const int iPreviewOutputPin = 1;
        /// <summary>
        /// Position in the pin's GetStreamCaps list used for each norm: 0 for NTSC, 1 for PAL.
        /// </summary>
        private const int iPreviewMediaTypeIndexNTSC = 0;
        private const int iPreviewMediaTypeIndexPAL = 1;
        /// <summary>
        /// Frame sizes written into the format block when switching norm. NTSC gives 640x480 and
        /// PAL gives 768x576.
        /// </summary>
        private const int iPreviewNTSCResX = 640;
        private const int iPreviewNTSCResY = 480;
        private const int iPreviewPALResX = 768;
        private const int iPreviewPALResY = 576;
        /// <summary>
        /// Last norm requested for preview, where 0 is NTSC and 1 is PAL. -1 means none was
        /// requested, so create skips re-applying it.
        /// </summary>
        private int m_iPreviewGraphVideoNorm = -1;
        /// <summary>
        /// Last input channel name requested for preview. Create re-applies it only when it is
        /// non-empty.
        /// </summary>
        private string m_sPreviewGraphInputChannel = "";

        /// <summary>
        /// Capture graph device names, matched in the same three categories as the preview names.
        /// </summary>
        private const string sCrossbarF = "Python2 USB Crossbar";
        private const string sCaptureF = "Python2 USB WDM Encoder";
        private const string sFileWriterF = "ULead File Writer";
        /// <summary>
        /// Output pin index whose property page CaptureGraphPropOutputPin shows.
        /// </summary>
        private const int iCaptureOutputPin = 0;
        private const int iCaptureMediaTypeIndexNTSC = 0;
        private const int iCaptureMediaTypeIndexPAL = 1;
        /// <summary>
        /// Capture graph counterparts of the stored norm and channel. CaptureGraphCreate re-applies
        /// them under the same conditions as preview.
        /// </summary>
        private int m_iCaptureGraphVideoNorm = -1;
        private string m_sCaptureGraphInputChannel = "";
        /// <summary>
        /// When true, the create, set-window and check-filter methods rethrow caught exceptions
        /// instead of returning false or returning quietly.
        /// </summary>
        private bool cbThrowExceptions = false;
        /// <summary>
        /// When true, each preview amp change is also sent, rescaled, to the capture graph's amp.
        /// </summary>
        private bool cbSyncAmpValues = false;

        /// <summary>
        /// Members are declared in the same order as VideoProcAmpProperty, so the Amp methods
        /// convert them with a plain integer cast. Reordering or inserting members would address a
        /// different hardware property.
        /// </summary>
        [Guid("22CEC4F0-6B6B-4bb2-8A17-F88ACD818723")]
        [ComVisible(true)]
        public enum eIBAmpProp : int
        {
              Brightness    // = VideoProcAmpProperty_Brightness (0)
            , Contrast      // = VideoProcAmpProperty_Contrast (1)
            , Hue           // = VideoProcAmpProperty_Hue (2)
            , Saturation    // = VideoProcAmpProperty_Saturation (3)
            , Sharpness     // = VideoProcAmpProperty_Sharpness (4)
            , Gamma         // = VideoProcAmpProperty_Gamma (5)
            , ColorEnable   // = VideoProcAmpProperty_ColorEnable (6)
            , WhiteBalance  // = VideoProcAmpProperty_WhiteBalance (7)
            , BacklightCompensation  // = VideoProcAmpProperty_BacklightCompensation (8)
            , Gain          // = VideoProcAmpProperty_Gain (9)
        }

        /// <summary>
        /// Preview graph objects. The media control is the graph itself cast to IMediaControl, and
        /// most preview methods use its being non-null as the test that a graph exists.
        /// </summary>
        private IMediaControl m_MediaControlPreview = null;
        private IGraphBuilder m_GraphBuilderPreview = null;
        private IBaseFilter m_FiCrossbarP = null;
        private IBaseFilter m_FiCaptureP = null;
        private IBaseFilter m_FiRendererP = null;
        /// <summary>
        /// Registers the preview graph in the running object table so that outside graph tools can
        /// attach to it. Destroy disposes it.
        /// </summary>
        private DsROTEntry m_rotPreview = null;
        /// <summary>
        /// Set to the current time string only when a create succeeds. It appears in the create and
        /// destroy log lines and is exposed through ID.
        /// </summary>
        private string m_sPreviewGraphID = "xxxx";

        /// <summary>
        /// Capture graph objects, laid out like the preview fields and used the same way by the
        /// capture methods.
        /// </summary>
        private IMediaControl m_MediaControlCapture = null;
        private IGraphBuilder m_GraphBuilderCapture = null;
        private IBaseFilter m_FiCrossbarC = null;
        private IBaseFilter m_FiCaptureC = null;
        private IBaseFilter m_FiFileWriterC = null;
        private DsROTEntry m_rotCapture = null;
        private string m_sCaptureGraphID = "yyyyy";

        /// <summary>
        /// Field order matches the Win32 RECT that GetWindowRect fills.
        /// </summary>
        private struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }
        /// <summary>
        /// Screen rectangle of the host window from the last GetWindowRect call. Width is Right
        /// minus Left, height is Bottom minus Top.
        /// </summary>
        private RECT m_PreviewWindowRect;
        /// <summary>
        /// The return value is not checked by the callers here.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern int GetWindowRect(IntPtr hwnd, out RECT rc);

        /// <summary>
        /// Shows a property sheet built from the given page CLSIDs for one object and returns when
        /// the sheet is closed.
        /// </summary>
        [DllImport("oleaut32.dll")]
        public static extern int OleCreatePropertyFrame(
            [In] IntPtr hwndOwner,          // Owner [in]
            [In] int x,                     // (Obsolete) [in]
            [In] int y,                     // (Obsolete) [in]
            [In][MarshalAs(UnmanagedType.LPWStr)] string
       lpszCaption,                         // Caption for the dialog box [in]
            [In] int cObjects,              // Number of objects (just 1)(Obsolete) [in]
            [In][MarshalAs(UnmanagedType.Interface)] 
 ref object ppUnk,                           // Array of object pointers. [in]
            [In] int cPages,                // Number of property pages[in]
            [In] IntPtr lpPageClsID,        // Array of property page CLSIDs
            [In] int lcid,                  // Locale ID for property pages
            [In] int dwReserved,            // Reserved
            [In] IntPtr lpvReserved
        );                                  // Reserved
        #endregion

        #region GRABER
        /// <summary>
        /// Builds and shows the preview graph in the given window and returns true on success. It
        /// first destroys any existing preview graph. It then adds three devices, connects them,
        /// sets PAL, makes the renderer window a child of the host, and optionally re-applies the
        /// stored channel and norm. The graph is left stopped; PreviewGraphRun starts it.
        /// </summary>
        public Boolean PreviewGraphCreate(
                 IntPtr PreviewWindowHandle
                )
        {
            int hr = 0;
            // The handle and rectangle are stored before the try block. Later SetWindow and
            // SetAspectRatio calls use these values.
            m_PreviewWindowHandle = PreviewWindowHandle;
            GetWindowRect(PreviewWindowHandle, out m_PreviewWindowRect);
            try
            {
                // if a graph already exists, we destroy it
                if (m_GraphBuilderPreview != null) PreviewGraphDestroy();

                // A new FilterGraph COM object. Every other interface of the preview graph is
                // obtained by casting this one object.
                m_GraphBuilderPreview = (IGraphBuilder)new FilterGraph();
                m_rotPreview = new DsROTEntry(m_GraphBuilderPreview);
                // The devices are added in this order. If any name is not found, the resulting
                // exception reaches the catch block, which destroys what was built.
                m_FiCrossbarP = FilterGraphTools.AddFilterByName(m_GraphBuilderPreview, FilterCategory.AMKSCrossbar, sCrossbarL);
                m_FiCaptureP = FilterGraphTools.AddFilterByName(m_GraphBuilderPreview, FilterCategory.VideoInputDevice, sCaptureL);
                m_FiRendererP = FilterGraphTools.AddFilterByName(m_GraphBuilderPreview, FilterCategory.LegacyAmFilterCategory, sRendererL);

                // Pin ids are filter-specific strings looked up with FindPin. The crossbar's video
                // decoder output feeds capture input "3", and capture output "1" feeds the
                // renderer input.
                ConnectFiltersById(m_GraphBuilderPreview, m_FiCrossbarP, "0: Video Decoder Out", m_FiCaptureP, "3");
                ConnectFiltersById(m_GraphBuilderPreview, m_FiCaptureP, "1", m_FiRendererP, "VMR Input0");

                // wenigstens bei manchen Karten (WinTV Go II) muss bei PAL
                // diese Zeile stehen, sonst wird (bei einer bereits existierenden VideoNetChannel)
                // über die Anwendung und DirectShow abwechselnd NTSC und PAL gewählt
                // standardmässig ist diese Einstellung NTSC
                IAMAnalogVideoDecoder aanv = m_FiCaptureP as IAMAnalogVideoDecoder;
                // PAL is always set at creation. A stored NTSC norm only replaces it when
                // SetPropertiesOnCreateGraph is true.
                hr = aanv.put_TVFormat(AnalogVideoStandard.PAL_B);
                DsError.ThrowExceptionForHR(hr);

                IVideoWindow videoWindow = null;
                // The graph hands out the renderer's IVideoWindow. Setting its owner turns the
                // video window into a child of the host handle.
                videoWindow = (IVideoWindow)m_GraphBuilderPreview;
                hr = videoWindow.put_Owner(m_PreviewWindowHandle);
                DsError.ThrowExceptionForHR(hr);
                // Combined style value 0x42000000: a child window clipped to its owner that does
                // not paint over its own children.
                const int WS_CHILD = 0x40000000;
                const int WS_CLIPCHILDREN = 0x02000000;
                hr = videoWindow.put_WindowStyle((WindowStyle)(WS_CHILD | WS_CLIPCHILDREN));
                DsError.ThrowExceptionForHR(hr);

                // Position is relative to the owner's client area, so it starts at 0,0. For
                // example, a rectangle with Left 100 and Right 740 gives a width of 640.
                hr = videoWindow.SetWindowPosition(0, 0, m_PreviewWindowRect.Right - m_PreviewWindowRect.Left, m_PreviewWindowRect.Bottom - m_PreviewWindowRect.Top);
                DsError.ThrowExceptionForHR(hr);

                hr = videoWindow.put_Visible(OABool.True);
                DsError.ThrowExceptionForHR(hr);

                // Assigned only after the window setup has succeeded. The re-apply calls below
                // need it, because they do nothing while it is null.
                m_MediaControlPreview = (IMediaControl)m_GraphBuilderPreview;

                // Each setter stores its value again and routes or formats the live graph. A norm
                // of 1 repeats the PAL setting made above and also rewrites the output format.
                if (m_bSetPropertiesOnCreateGraph)
                {
                    if (m_sPreviewGraphInputChannel.Length > 0) 
                        PreviewGraphSetInputChannelByName(m_sPreviewGraphInputChannel);
                    if (m_iPreviewGraphVideoNorm >= 0) 
                        PreviewGraphSetVideoNorm(m_iPreviewGraphVideoNorm);
                }
   
            }
            catch (Exception ex)
            {
                // Any failure tears down the partial graph, so the fields are left null rather
                // than half built.
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphCreate()", ex.Message, 0);
                PreviewGraphDestroy();
                if (cbThrowExceptions) throw ex; else return false;
            }
            // The ID changes only on success. After a failed create it keeps its previous value.
            m_sPreviewGraphID = DateTime.Now.ToString();
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphCreate()", "Graph created " + m_sPreviewGraphID, 0);

            return true;
        }
        /// <summary>
        /// Call after the host window changes size. It re-reads the rectangle and stretches both
        /// the video window and the destination rectangle over the whole window. This replaces any
        /// letterboxing set by SetAspectRatio.
        /// </summary>
        public void PreviewGraphSetWindow()
        {
            int hr = 0;

            // The rectangle is re-read even when no graph exists, so a later create or
            // SetAspectRatio sees the new size.
            GetWindowRect(m_PreviewWindowHandle, out m_PreviewWindowRect);
            try
            {
                if (m_GraphBuilderPreview != null)
                {
                    IVideoWindow videoWindow = null;
                    videoWindow = (IVideoWindow)m_GraphBuilderPreview;
                    hr = videoWindow.SetWindowPosition(0, 0, m_PreviewWindowRect.Right - m_PreviewWindowRect.Left, m_PreviewWindowRect.Bottom - m_PreviewWindowRect.Top);
                    DsError.ThrowExceptionForHR(hr);

                    // The destination rectangle is set separately from the window position, so the
                    // picture also scales to the new size.
                    IBasicVideo2 ibasic = (IBasicVideo2)m_GraphBuilderPreview;
                    hr = ibasic.SetDestinationPosition(0, 0, m_PreviewWindowRect.Right - m_PreviewWindowRect.Left, m_PreviewWindowRect.Bottom - m_PreviewWindowRect.Top);

                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphSetWindow()", ex.Message, 0);
                if (cbThrowExceptions) throw ex;
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphSetWindow()", "", 0);
        }
        /// <summary>
        /// Checks that all three preview devices are installed without building a graph. It returns
        /// true only if every name is found. MissingFilters receives each missing name followed by
        /// a semicolon; for example, only the renderer missing gives "Video Renderer;".
        /// </summary>
        public Boolean PreviewGraphCheckFilters(out string MissingFilters)
        {
            MissingFilters = "";
            try
            {
                if (!FindFilterByName(sCrossbarL, FilterCategory.AMKSCrossbar)) MissingFilters += "Hauppauge WinTV Crossbar;";
                if (!FindFilterByName(sCaptureL, FilterCategory.VideoInputDevice)) MissingFilters += "Hauppauge WinTV Capture;";
                if (!FindFilterByName(sRendererL, FilterCategory.LegacyAmFilterCategory)) MissingFilters += "Video Renderer;";
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphCheckFilters()", ex.Message, 0);
                if (cbThrowExceptions) throw ex;else return false;
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphCheckFilters()", "", 0);
            // An empty list means nothing is missing. On an exception without rethrow, false is
            // returned even though the list may be empty.
            if (MissingFilters.Length == 0) return true; else return false;
        }
        /// <summary>
        /// Starts the preview graph if it exists. Failures are logged only, and nothing is reported
        /// to the caller.
        /// </summary>
        public void PreviewGraphRun()
        {
            try
            {
                if (m_MediaControlPreview != null) m_MediaControlPreview.Run();
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphRun()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphRun()", "", 0);
        }
        public void PreviewGraphStop()
        {
            try
            {
                if (m_MediaControlPreview != null) m_MediaControlPreview.Stop();
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphStop()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphStop()", "", 0);
        }
        /// <summary>
        /// Graph states reported to callers. Destroyed (0) stands for no graph and is also returned
        /// when the state cannot be read.
        /// </summary>
        [ComVisible(true)]
        [Guid("2297E772-7FD7-42ad-AFB2-57251E02D12E")]
        public enum eIBGraphStatus:int
        {
            Destroyed = 0,
            Running = 1,
            Stopped = 2,
            Paused = 3
        }
        /// <summary>
        /// Maps the preview graph's FilterState onto eIBGraphStatus. It waits at most 50 ms for the
        /// state. A state outside the three cases, or an exception, falls through to Destroyed.
        /// </summary>
        public eIBGraphStatus PreviewGraphGetState()
        {
            try
            {
                if (m_MediaControlPreview != null)
                {
                    FilterState fs;
                    // The HRESULT is not checked. Whatever fs holds after the call decides the
                    // result.
                    m_MediaControlPreview.GetState(50, out fs);
                    switch (fs)
                    {
                        case FilterState.Paused:
                            return eIBGraphStatus.Paused; 
                        case FilterState.Running:
                            return eIBGraphStatus.Running; 
                        case FilterState.Stopped:
                            return eIBGraphStatus.Stopped; 
                    }
                }
                else
                {
                    return eIBGraphStatus.Destroyed;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphGetState()", ex.Message, 0);
            }
            return eIBGraphStatus.Destroyed;
        }
        /// <summary>
        /// Stops the graph, then releases the three filters, the media control and the builder, and
        /// finally removes the ROT registration. Each field is nulled after release, so a second
        /// call or the destroy-before-create in PreviewGraphCreate finds nothing left to free. An
        /// exception part way through ends the sequence, and the fields not yet reached keep their
        /// values.
        /// </summary>
        public void PreviewGraphDestroy()
        {
            try
            {
                // The graph is stopped before its filters are released, so no filter is still
                // streaming when its reference is dropped.
                if (m_MediaControlPreview != null)
                    m_MediaControlPreview.Stop();
                if (m_FiCrossbarP != null)
                {
                    Marshal.ReleaseComObject(m_FiCrossbarP);
                    m_FiCrossbarP = null;
                }
                if (m_FiCaptureP != null)
                {
                    Marshal.ReleaseComObject(m_FiCaptureP);
                    m_FiCaptureP = null;
                }
                if (m_FiRendererP != null)
                {
                    Marshal.ReleaseComObject(m_FiRendererP);
                    m_FiRendererP = null;
                }
                if (m_MediaControlPreview != null)
                {
                    Marshal.ReleaseComObject(m_MediaControlPreview);
                    m_MediaControlPreview = null;
                }
                if (m_GraphBuilderPreview != null)
                {
                    Marshal.ReleaseComObject(m_GraphBuilderPreview);
                    m_GraphBuilderPreview = null;
                }
                if (m_rotPreview != null)
                {
                    m_rotPreview.Dispose();
                    m_rotPreview = null;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphDestroy()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphDestroy()", "Graph destroyed " + m_sPreviewGraphID, 0);
        }
        /// <summary>
        /// Shows the preview crossbar's property pages owned by hwndOwner. With no graph the filter
        /// field is null, so DisplayPropertyPage finds no interfaces and returns without showing
        /// anything.
        /// </summary>
        public void PreviewGraphPropPageCrossbar(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiCrossbarP, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphPropPageCrossbar()", ex.Message, 0);
            }
        }
        public void PreviewGraphPropPageDevice(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiCaptureP, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphPropPageDevice()", ex.Message, 0);
            }
        }
        public void PreviewGraphPropPageRenderer(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiRendererP, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphPropPageRenderer()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Shows the property pages of capture output pin iPreviewOutputPin, the pin that feeds the
        /// renderer.
        /// </summary>
        public void PreviewGraphPropOutputPin(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPagePin(m_FiCaptureP, iPreviewOutputPin, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphPropOutputPin()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Sets one video processor property on the preview capture filter in manual mode (flags
        /// None). With cbSyncAmpValues set, the capture graph gets (Value - 5000) / 39, truncated.
        /// For example, 5000 becomes 0, 8900 becomes 100 and 3050 becomes -50.
        /// </summary>
        public void PreviewGraphAmpSetValue(eIBAmpProp Type, int Value)
        {
            try
            {
                if (m_MediaControlPreview != null)
                {
                    int hr = 0;

                    IAMVideoProcAmp pAmp = m_FiCaptureP as IAMVideoProcAmp;
                    // The enum is cast directly to VideoProcAmpProperty, which relies on the
                    // matching member order of eIBAmpProp.
                    hr = pAmp.Set((VideoProcAmpProperty)(Type), Value, VideoProcAmpFlags.None);
                    DsError.ThrowExceptionForHR(hr);

                    if (cbSyncAmpValues) CaptureGraphAmpSetValue(Type, (int)((Value - 5000)/39.0));
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphAmpSetValue()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Reads the current value of one amp property. The result is 0 when no graph exists or the
        /// read fails, so 0 alone does not show success.
        /// </summary>
        public int PreviewGraphAmpGetValue(eIBAmpProp Type)
        {
            int CurrentVal = 0;

            try
            {
                if (m_MediaControlPreview != null)
                {
                    int hr = 0;
                    VideoProcAmpFlags flags;

                    IAMVideoProcAmp pAmp = m_FiCaptureP as IAMVideoProcAmp;
                    hr = pAmp.Get((VideoProcAmpProperty)(Type), out CurrentVal, out flags);
                    DsError.ThrowExceptionForHR(hr);
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphAmpGetValue()", ex.Message, 0);
            }
            return CurrentVal;
        }
        /// <summary>
        /// Returns the maximum when GetMaxValue is true, otherwise the minimum, from the device's
        /// range. Step and default are read but not returned. On failure or with no graph the
        /// result is 0.
        /// </summary>
        public int PreviewGraphAmpGetMinMaxValue(eIBAmpProp Type, bool GetMaxValue)
        {
            int retVal = 0;

            try
            {
                if (m_MediaControlPreview != null)
                {
                    int hr = 0;
                    int MinValue, MaxValue, StepVal, DefVal;
                    VideoProcAmpFlags flags;

                    IAMVideoProcAmp pAmp = m_FiCaptureP as IAMVideoProcAmp;
                    hr = pAmp.GetRange((VideoProcAmpProperty)(Type), out MinValue, out MaxValue, out StepVal, out DefVal, out flags);
                    DsError.ThrowExceptionForHR(hr);

                    if (GetMaxValue) retVal = MaxValue; 
                    else retVal = MinValue;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphAmpGetMaxValue()", ex.Message, 0);
            }
            return retVal;
        }
        /// <summary>
        /// Counts crossbar input pins that are not audio connectors. Every audio member of
        /// PhysicalConnectorType has the Audio_Tuner bit set, so the mask test skips them. The name
        /// lookup uses indices 0 to count-1, so it only searches that many of the lowest-indexed
        /// input pins.
        /// </summary>
        public int PreviewGraphGetVideoInputChannelCount()
        {
            int hr = 0;
            int count = 0;
            try
            {
                if (m_MediaControlPreview != null)
                {
                    IAMCrossbar amCross = m_FiCrossbarP as IAMCrossbar;
                    int OutputPinCount, InputPinCount;
                    // Crossbar pin indices count inputs and outputs separately, and
                    // get_CrossbarPinInfo is asked about inputs only (true).
                    hr = amCross.get_PinCounts(out OutputPinCount, out InputPinCount);
                    DsError.ThrowExceptionForHR(hr);
                    for (int i = 0; i < InputPinCount; i++)
                    {
                        int PinIndexRelated;
                        PhysicalConnectorType PhysicalType;
                        hr = amCross.get_CrossbarPinInfo(true,i, out PinIndexRelated,out PhysicalType);
                        if (((int)PhysicalType & (int)PhysicalConnectorType.Audio_Tuner) == 0) count++;
                    }
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphGetVideoInputChannelCount()", ex.Message, 0);
            }
            return count;
        }
        /// <summary>
        /// Returns the name of the Index-th input pin of the preview crossbar, counting input pins
        /// only. It returns "xxxxxx" when no such pin exists, and "yyyyyy" when there is no graph
        /// or an error occurs.
        /// </summary>
        public string PreviewGraphGetVideoInputChannelName(int Index)
        {
            try
            {
                if (m_MediaControlPreview != null)
                {
                    IPin pin = DsFindPin.ByDirection(m_FiCrossbarP, PinDirection.Input, Index);
                    if (pin == null) return "xxxxxx";
                    PinInfo pInfo;
                    pin.QueryPinInfo(out pInfo);
                    return pInfo.name;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphGetVideoInputChannelName()", ex.Message, 0);
            }
            return "yyyyyy";
        }
        /// <summary>
        /// Connects crossbar output 0 to input Index. Output 0 is the crossbar output the create
        /// method wires toward the capture filter.
        /// </summary>
        public void PreviewGraphSetVideoInputChannel(int Index)
        {
            try
            {
                if (m_MediaControlPreview != null)
                {
                    IAMCrossbar amCross = m_FiCrossbarP as IAMCrossbar;
                    amCross.Route(0, Index);
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphSetVideoInputChannel()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Routes the preview crossbar to the input whose pin name equals InputChannelName exactly,
        /// case included. The name is stored first, so it is kept for the next create even when no
        /// graph exists now. Every matching index is routed in turn, so with duplicate names the
        /// last match stays active.
        /// </summary>
        public void PreviewGraphSetInputChannelByName(string InputChannelName)
        {
            try
            {
                m_sPreviewGraphInputChannel = InputChannelName;

                if (m_MediaControlPreview != null)
                {
                    int InputChannelCount = PreviewGraphGetVideoInputChannelCount();
                    for (int i = 0; (i < InputChannelCount); i++)
                    {
                        if (PreviewGraphGetVideoInputChannelName(i) == InputChannelName)
                        {
                            PreviewGraphSetVideoInputChannel(i);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphSetInputChannelByName()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphSetInputChannelByName()", InputChannelName, 0);
        }
        /// <summary>
        /// Switches the preview graph between NTSC (0) and PAL (1). It stores the norm, stops a
        /// running graph, sets the decoder's TV format, and rewrites the output pin's format block
        /// to the norm's caps entry and frame size. If the graph was running, it runs again
        /// afterwards. Because the restart is inside the try block, an exception leaves the graph
        /// stopped.
        /// </summary>
        public void PreviewGraphSetVideoNorm(int Norm)
        {
            bool wasRunning = false;
            int Index = -1;
            int ResX = 0;
            int ResY = 0;
            try
            {
                // Norm = 0 means NTSC
                // Norm = 1 means PAL
                m_iPreviewGraphVideoNorm = Norm;

                if (m_MediaControlPreview != null)
                {
                    // The pin format can only be changed while the graph is stopped, so a running
                    // graph is stopped first and wasRunning records that.
                    if (PreviewGraphGetState() == eIBGraphStatus.Running) { wasRunning = true; m_MediaControlPreview.Stop(); }

                    IAMAnalogVideoDecoder analogVideoDecoder = m_FiCaptureP as IAMAnalogVideoDecoder;
                    if (analogVideoDecoder != null)
                    {
                        // Only 0 and 1 select a format. For any other value, Index stays -1 and
                        // ResX and ResY stay 0 when they are passed on below.
                        if (Norm == 0)
                        {
                            analogVideoDecoder.put_TVFormat(AnalogVideoStandard.NTSC_M);
                            Index = iPreviewMediaTypeIndexNTSC;
                            ResX = iPreviewNTSCResX; ResY = iPreviewNTSCResY;
                        }
                        else if (Norm == 1)
                        {
                            analogVideoDecoder.put_TVFormat(AnalogVideoStandard.PAL_B);
                            Index = iPreviewMediaTypeIndexPAL;
                            ResX = iPreviewPALResX; ResY = iPreviewPALResY;
                        }
                    }

                    IPin pin = DsFindPin.ByDirection(m_FiCaptureP, PinDirection.Output, iPreviewOutputPin);

                    if (pin != null)
                    {
                        IAMStreamConfig outPinStreamConfiguration = pin as IAMStreamConfig;
                        int nmbofCaps, sizeofCaps;
                        outPinStreamConfiguration.GetNumberOfCapabilities(out nmbofCaps, out sizeofCaps);
                        VideoStreamConfigCaps vscc = new VideoStreamConfigCaps();
                        AMMediaType am;
                        // Receives the VideoStreamConfigCaps that GetStreamCaps writes out. This
                        // method does not read it, and it is freed after SetFormat.
                        IntPtr vscc_ptr = Marshal.AllocHGlobal(1000); 


                        // The caps entry for the norm supplies a complete media type. Its
                        // VideoInfoHeader is copied out, edited, written back in place and passed
                        // to SetFormat.
                        outPinStreamConfiguration.GetStreamCaps(Index, out am, vscc_ptr);
                        VideoInfoHeader vih = new VideoInfoHeader();
                        Marshal.PtrToStructure(am.formatPtr, vih);
                        vih.BmiHeader.Width = ResX;
                        vih.BmiHeader.Height = ResY;
                        // The image size follows from the new dimensions and the driver's bit
                        // depth. For example, PAL at 16 bits gives 768*576*16/8 = 884736 bytes,
                        // and the sample size is set to match.
                        vih.BmiHeader.ImageSize = vih.BmiHeader.Width * vih.BmiHeader.Height * vih.BmiHeader.BitCount / 8;
                        am.sampleSize = vih.BmiHeader.ImageSize;
                        Marshal.StructureToPtr(vih, am.formatPtr, false);
                        outPinStreamConfiguration.SetFormat(am);
                        Marshal.FreeHGlobal(vscc_ptr);
                        // Frees the format block and the media type that GetStreamCaps allocated.
                        DsUtils.FreeAMMediaType(am);
                        am = null;
                    }
                    if (wasRunning) m_MediaControlPreview.Run();
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "PreviewGraphSetVideoNorm()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "PreviewGraphSetVideoNorm()", Norm.ToString(), 0);
        }
        /// <summary>
        /// Letterboxes or pillarboxes the preview inside the last-read window rectangle. The target
        /// aspect is the native video width/height multiplied by Ratio, and the picture is
        /// centered. It uses m_PreviewWindowRect as it is, and PreviewGraphSetWindow resets the
        /// destination, so call this after SetWindow when the window is resized.
        /// </summary>
        public void SetAspectRatio(double Ratio)
        {
            try
            {
                if (m_MediaControlPreview != null)
                {
                    // The graph passes IBasicVideo2 calls to the renderer. The source and
                    // destination values read below are not used in the calculation.
                    IBasicVideo2 ibasic = (IBasicVideo2)m_GraphBuilderPreview;
                    int k1, k2, k3, k4;
                    ibasic.get_SourceWidth(out k1);
                    ibasic.get_SourceHeight(out k2);
                    ibasic.get_SourceLeft(out k3);
                    ibasic.get_SourceTop(out k4);
                    int l1, l2, l3, l4;
                    ibasic.get_DestinationWidth(out l1);
                    ibasic.get_DestinationHeight(out l2);
                    ibasic.get_DestinationLeft(out l3);
                    ibasic.get_DestinationTop(out l4);

                    int VideoWidth, VideoHeight;
                    ibasic.get_VideoWidth(out VideoWidth);
                    ibasic.get_VideoHeight(out VideoHeight);
                    int AspectWidth, AspectHeight;
                    ibasic.GetPreferredAspectRatio(out AspectWidth, out AspectHeight);

                    // Window size from the stored rectangle, so it is only as current as the last
                    // GetWindowRect call.
                    int WindowWidth = m_PreviewWindowRect.Right - m_PreviewWindowRect.Left;
                    int WindowHeight = m_PreviewWindowRect.Bottom - m_PreviewWindowRect.Top;

                    int NewWidth, NewHeight, NewLeft, NewTop;

                    // Compute Aspect Ratio Application
                    double PreviewWindowRatio = ((double)(WindowWidth))/((double)(WindowHeight));
                    // For example, a 768x576 video with Ratio 1.0 gives 1.333.
                    double AspectCorrectionRatio = ((double)(VideoWidth))/((double)(VideoHeight))*Ratio;

                    // A wider target than the window fills the width and shrinks the height.
                    // Example: a 640x480 window (ratio 1.333) with target 1.778 gives height
                    // 480/1.3333 = 360 and top (480-360)/2 = 60.
                    if (AspectCorrectionRatio > PreviewWindowRatio)
                    {
                        NewWidth = WindowWidth;
                        NewHeight = (int)(WindowHeight / (AspectCorrectionRatio / PreviewWindowRatio));
                        NewLeft = 0;
                        NewTop = (WindowHeight - NewHeight) / 2;
                    }
                    else
                    {
                        // A narrower target fills the height and shrinks the width. Example: an
                        // 800x450 window (ratio 1.778) with target 1.333 gives width 800/1.3333 =
                        // 600 and left (800-600)/2 = 100.
                        NewWidth = (int)(WindowWidth / (PreviewWindowRatio / AspectCorrectionRatio));
                        NewHeight = WindowHeight;
                        NewLeft = (WindowWidth - NewWidth) / 2;
                        NewTop = 0;
                    }
                    ibasic.SetDestinationPosition(NewLeft, NewTop, NewWidth, NewHeight);
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "SetAspectRatio()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Saves the frame the renderer currently shows as a BMP file. The first GetCurrentImage
        /// call, with a null buffer, only returns the size needed. The graph is paused around the
        /// copy and Run is always called afterwards, so a stopped graph ends up running.
        /// </summary>
        public void GrabPicture(string Filename)
        {
            IntPtr ptrBMI = IntPtr.Zero;
            Bitmap OutImage = null;
            try
            {
                if (m_MediaControlPreview != null)
                {
                    IBasicVideo MediaDet = (IBasicVideo)m_GraphBuilderPreview;
                    int size = 0;
                    MediaDet.GetCurrentImage(ref size, IntPtr.Zero);
                    ptrBMI = Marshal.AllocCoTaskMem(size);
                    m_MediaControlPreview.Pause();
                    MediaDet.GetCurrentImage(ref size, ptrBMI);
                    m_MediaControlPreview.Run();
                    BitmapInfoHeader BMI = new BitmapInfoHeader();
                    Marshal.PtrToStructure(ptrBMI, BMI);
                    // The pixels are taken to start right after the BitmapInfoHeader, with no
                    // color table between them.
                    IntPtr BitmapPointer = (IntPtr)(ptrBMI.ToInt64() + Marshal.SizeOf(typeof(BitmapInfoHeader)));
                    // Bytes per row are BitCount/8 times Width. For example, 32 bits at width 640
                    // gives 2560.
                    int stride = (BMI.BitCount / 8) * BMI.Width;

                    // This Bitmap constructor reads the pixels from the unmanaged buffer and does
                    // not own it. The pixel format is fixed at 32bpp ARGB whatever BitCount says.
                    OutImage = new Bitmap(BMI.Width, BMI.Height, stride, PixelFormat.Format32bppArgb, BitmapPointer);
                    // Rotating 180 degrees and flipping on X together amount to a vertical flip.
                    // This turns the bottom-up rows of the DIB the right way up.
                    OutImage.RotateFlip(RotateFlipType.Rotate180FlipX);
                    OutImage.Save(Filename, ImageFormat.Bmp);
                    // The buffer is freed only after Save, because the Bitmap reads from it until
                    // then. The Bitmap itself is not disposed here.
                    Marshal.FreeCoTaskMem(ptrBMI);
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "GrabPicture()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "GrabPicture()", Filename, 0);
        }
        /// <summary>
        /// Writes the current frame as a complete BMP file. A buffer with room for a
        /// BITMAPFILEHEADER is allocated, the DIB is fetched just after it, and the header is
        /// filled in front. The whole block is then written out to a fixed path.
        /// </summary>
        private void GrabPictureSolution2()
        {
            IBasicVideo MediaDet = (IBasicVideo)m_GraphBuilderPreview;
            int size = 0;
            MediaDet.GetCurrentImage(ref size, IntPtr.Zero);
            // 14 bytes, because the header struct is packed to 1 byte: 2+4+2+2+4.
            int bmfh_len = Marshal.SizeOf(typeof(BITMAPFILEHEADER));
            IntPtr data = Marshal.AllocCoTaskMem(size + bmfh_len);
            IntPtr ipBmp = new IntPtr(data.ToInt64() + bmfh_len);
            try
            {
                MediaDet.GetCurrentImage(ref size, ipBmp);
                // bmi Header
                BitmapInfoHeader bmi = (BitmapInfoHeader)Marshal.PtrToStructure(ipBmp, typeof(BitmapInfoHeader));
                // The BITMAPFILEHEADER fields are packed in reverse
                // bf.type = {'B', 'M'};
                BITMAPFILEHEADER bf = new BITMAPFILEHEADER();
                bf.Type = 0x4D42; bf.Size = (uint)(size + bmfh_len); bf.Reserved1 = 0; bf.Reserved2 = 0;
                // Pixel data offset is the file header plus the info header, for example 14 + 40 =
                // 54, assuming no color table follows.
                bf.OffBits = (uint)(bmfh_len + bmi.Size);
                Marshal.StructureToPtr(bf, data, false);
                // byte array to write

                byte[] write = new byte[size + bmfh_len];
                Marshal.Copy(data, write, 0, size + bmfh_len);
                System.IO.File.WriteAllBytes("c:\\cxp.bmp", write);
            }
            finally
            {
                if (data != IntPtr.Zero) Marshal.FreeCoTaskMem(data);
            }
        }
        /// <summary>
        /// Pack = 1 keeps the in-memory layout identical to the 14-byte on-disk BMP file header,
        /// with no padding after Type.
        /// </summary>
        [Serializable]
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct BITMAPFILEHEADER
        {
            public UInt16 Type;
            public UInt32 Size;
            public UInt16 Reserved1;
            public UInt16 Reserved2;
            public UInt32 OffBits;
        }

        #endregion
    
        #region CAPTURER

        /// <summary>
        /// Builds the capture graph and returns true on success. It wires the crossbar's video and
        /// audio decoder outputs to encoder inputs "2" and "3", and encoder output "0" to the file
        /// writer input. It has no window and no TV format step, unlike preview. The graph stays
        /// stopped until CaptureGraphRun supplies a file name.
        /// </summary>
        public bool CaptureGraphCreate()
        {
            try
            {
                // if a graph already exists, we destroy it
                if (m_GraphBuilderCapture != null)
                    CaptureGraphDestroy();

                // A new graph registered in the ROT, like preview.
                m_GraphBuilderCapture = (IGraphBuilder)new FilterGraph();
                m_rotCapture = new DsROTEntry(m_GraphBuilderCapture);
                m_FiCrossbarC = FilterGraphTools.AddFilterByName(m_GraphBuilderCapture, FilterCategory.AMKSCrossbar, sCrossbarF);
                m_FiCaptureC = FilterGraphTools.AddFilterByName(m_GraphBuilderCapture, FilterCategory.VideoInputDevice, sCaptureF);
                m_FiFileWriterC = FilterGraphTools.AddFilterByName(m_GraphBuilderCapture, FilterCategory.LegacyAmFilterCategory, sFileWriterF);

                // All three connections must succeed. Any failing FindPin or ConnectDirect throws
                // into the catch block, which destroys the partial graph.
                ConnectFiltersById(m_GraphBuilderCapture, m_FiCrossbarC, "0: Video Decoder Out", m_FiCaptureC, "2");
                ConnectFiltersById(m_GraphBuilderCapture, m_FiCrossbarC, "1: Audio Decoder Out", m_FiCaptureC, "3");
                ConnectFiltersById(m_GraphBuilderCapture, m_FiCaptureC, "0", m_FiFileWriterC, "Input");

                // Assigned after wiring. The re-apply calls below do nothing while it is null.
                m_MediaControlCapture = (IMediaControl)m_GraphBuilderCapture;

                if (m_bSetPropertiesOnCreateGraph)
                {
                    if (m_sCaptureGraphInputChannel.Length > 0) 
                        CaptureGraphSetInputChannelByName(m_sCaptureGraphInputChannel);
                    if (m_iCaptureGraphVideoNorm >= 0) 
                        CaptureGraphSetVideoNorm(m_iCaptureGraphVideoNorm);
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphCreate()", ex.Message, 0);
                // On failure, the partially built graph is torn down so that no fields are left
                // half set.
                CaptureGraphDestroy();
                if (cbThrowExceptions) throw ex; else return false;
            }
            m_sCaptureGraphID = DateTime.Now.ToString();
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphCreate()", "Graph created" + m_sCaptureGraphID, 0);

            return true;
        }
        /// <summary>
        /// Checks that the three capture devices are installed. It returns true only if each is
        /// found, and lists every missing name with a trailing semicolon.
        /// </summary>
        public Boolean CaptureGraphCheckFilters(out string MissingFilters)
        {
            MissingFilters = "";
            try
            {
                if (!FindFilterByName(sCrossbarF, FilterCategory.AMKSCrossbar)) MissingFilters += "Python2 USB Crossbar;";
                if (!FindFilterByName(sCaptureF, FilterCategory.VideoInputDevice)) MissingFilters += "Python2 USB WDM Encoder;";
                if (!FindFilterByName(sFileWriterF, FilterCategory.LegacyAmFilterCategory)) MissingFilters += "ULead File Writer;";
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphCheckFilters()", ex.Message, 0);
                if (cbThrowExceptions) throw ex;else return false;
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphCheckFilters()", "", 0);
            if (MissingFilters.Length == 0) return true; else return false;
        }
        /// <summary>
        /// Sets the output file on the writer and starts recording. The name is set on every call,
        /// so each run can target a new file. If the writer lacks IFileSinkFilter, the resulting
        /// exception is logged and the graph is not started.
        /// </summary>
        public void CaptureGraphRun(string Filename)
        {
            try
            {
                if (m_MediaControlCapture != null)
                {
                    IFileSinkFilter fileSink = m_FiFileWriterC as IFileSinkFilter;
                    // A null media type leaves the file format to the writer.
                    fileSink.SetFileName(Filename, null);
                    m_MediaControlCapture.Run();
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphRun()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphRun()", "", 0);
        }
        /// <summary>
        /// Stops recording if the graph exists. Errors are logged only.
        /// </summary>
        public void CaptureGraphStop()
        {
            try
            {
                if (m_MediaControlCapture != null) m_MediaControlCapture.Stop();
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphStop()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphStop()", "", 0);
        }
        /// <summary>
        /// Same mapping as PreviewGraphGetState, for the capture graph, with the same 50 ms wait
        /// and Destroyed fallback.
        /// </summary>
        public eIBGraphStatus CaptureGraphGetState()
        {
            try
            {
                if (m_MediaControlCapture != null)
                {
                    FilterState fs;
                    m_MediaControlCapture.GetState(50, out fs);
                    switch (fs)
                    {
                        case FilterState.Paused:
                            return eIBGraphStatus.Paused; 
                        case FilterState.Running:
                            return eIBGraphStatus.Running; 
                        case FilterState.Stopped:
                            return eIBGraphStatus.Stopped; 
                    }
                }
                else
                {
                    return eIBGraphStatus.Destroyed;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphGetState()", ex.Message, 0);
            }
            return eIBGraphStatus.Destroyed;
        }
        /// <summary>
        /// Pauses the capture graph. CaptureGraphResume continues it with Run, which keeps the file
        /// name already set.
        /// </summary>
        public void CaptureGraphPause()
        {
            try
            {
                if (m_MediaControlCapture != null) m_MediaControlCapture.Pause();
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphPause()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphPause()", "", 0);
        }
        /// <summary>
        /// Continues a paused capture with Run. On a stopped graph it starts one, writing to
        /// whichever file name was last set.
        /// </summary>
        public void CaptureGraphResume()
        {
            try
            {
                if (m_MediaControlCapture != null) m_MediaControlCapture.Run();
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphResume()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphResume()", "", 0);
        }
        /// <summary>
        /// Releases the capture graph in the same order and with the same null-after-release rule
        /// as PreviewGraphDestroy, so repeated calls are harmless.
        /// </summary>
        public void CaptureGraphDestroy()
        {
            try
            {
                if (m_MediaControlCapture != null)
                    m_MediaControlCapture.Stop();

                if (m_FiCrossbarC != null)
                {
                    Marshal.ReleaseComObject(m_FiCrossbarC);
                    m_FiCrossbarC = null;
                }
                if (m_FiCaptureC != null)
                {
                    Marshal.ReleaseComObject(m_FiCaptureC);
                    m_FiCaptureC = null;
                }
                if (m_FiFileWriterC != null)
                {
                    Marshal.ReleaseComObject(m_FiFileWriterC);
                    m_FiFileWriterC = null;
                }
                if (m_MediaControlCapture != null)
                {
                    Marshal.ReleaseComObject(m_MediaControlCapture);
                    m_MediaControlCapture = null;
                }
                if (m_GraphBuilderCapture != null)
                {
                    Marshal.ReleaseComObject(m_GraphBuilderCapture);
                    m_GraphBuilderCapture = null;
                }
                if (m_rotCapture != null)
                {
                    m_rotCapture.Dispose();
                    m_rotCapture = null;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphDestroy()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphDestroy()", "Graph destroyed " + m_sCaptureGraphID, 0);
        }
        /// <summary>
        /// The capture property page methods mirror the preview ones. With no graph they show
        /// nothing.
        /// </summary>
        public void CaptureGraphPropPageCrossbar(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiCrossbarC, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphPropPageCrossbar()", ex.Message, 0);
            }
        }
        public void CaptureGraphPropPageDevice(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiCaptureC, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphPropPageDevice()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Shows the file writer's pages, the filter in the renderer position of the capture graph.
        /// </summary>
        public void CaptureGraphPropPageRenderer(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPage(m_FiFileWriterC, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphPropPageRenderer()", ex.Message, 0);
            }
        }
        public void CaptureGraphPropOutputPin(IntPtr hwndOwner)
        {
            try
            {
                DisplayPropertyPagePin(m_FiCaptureC, iCaptureOutputPin, hwndOwner);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphPropOutputPin()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Sets a capture amp property in manual mode. Unlike the preview version, it does not
        /// forward the value anywhere.
        /// </summary>
        public void CaptureGraphAmpSetValue(eIBAmpProp Type, int Value)
        {
            try
            {
                if (m_MediaControlCapture != null)
                {
                    int hr = 0;

                    IAMVideoProcAmp pAmp = m_FiCaptureC as IAMVideoProcAmp;
                    hr = pAmp.Set((VideoProcAmpProperty)(Type), Value, VideoProcAmpFlags.None);
                    DsError.ThrowExceptionForHR(hr);
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphAmpSetValue()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Returns 0 when no graph exists or the read fails, like the preview version.
        /// </summary>
        public int CaptureGraphAmpGetValue(eIBAmpProp Type)
        {
            int CurrentVal = 0;

            try
            {
                if (m_MediaControlCapture != null)
                {
                    int hr = 0;
                    VideoProcAmpFlags flags;

                    IAMVideoProcAmp pAmp = m_FiCaptureC as IAMVideoProcAmp;
                    hr = pAmp.Get((VideoProcAmpProperty)(Type), out CurrentVal, out flags);
                    DsError.ThrowExceptionForHR(hr);
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphAmpGetValue()", ex.Message, 0);
            }
            return CurrentVal;
        }
        /// <summary>
        /// Minimum or maximum of the capture amp range, or 0 on failure or with no graph.
        /// </summary>
        public int CaptureGraphAmpGetMinMaxValue(eIBAmpProp Type, bool GetMaxValue)
        {
            int retVal = 0;

            try
            {
                if (m_MediaControlCapture != null)
                {
                    int hr = 0;
                    int MinValue, MaxValue, StepVal, DefVal;
                    VideoProcAmpFlags flags;

                    IAMVideoProcAmp pAmp = m_FiCaptureC as IAMVideoProcAmp;
                    hr = pAmp.GetRange((VideoProcAmpProperty)(Type), out MinValue, out MaxValue, out StepVal, out DefVal, out flags);
                    DsError.ThrowExceptionForHR(hr);

                    if (GetMaxValue) retVal = MaxValue; else retVal = MinValue;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphAmpGetMinMaxValue()", ex.Message, 0);
            }
            return retVal;
        }

        /// <summary>
        /// Same video-input count as the preview version, for the capture crossbar.
        /// </summary>
        public int CaptureGraphGetVideoInputChannelCount()
        {
            int hr = 0;
            int count = 0;
            try
            {
                if (m_MediaControlCapture != null)
                {
                    IAMCrossbar amCross = m_FiCrossbarC as IAMCrossbar;
                    int OutputPinCount, InputPinCount;
                    hr = amCross.get_PinCounts(out OutputPinCount, out InputPinCount);
                    DsError.ThrowExceptionForHR(hr);
                    for (int i = 0; i < InputPinCount; i++)
                    {
                        int PinIndexRelated;
                        PhysicalConnectorType PhysicalType;
                        hr = amCross.get_CrossbarPinInfo(true, i, out PinIndexRelated, out PhysicalType);
                        if (((int)PhysicalType & (int)PhysicalConnectorType.Audio_Tuner) == 0) count++;
                    }
                }

            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphGetVideoInputChannelCount()", ex.Message, 0);
            }
            return count;
        }
        /// <summary>
        /// Input pin name by index on the capture crossbar. It returns "aaaaa" when no such pin
        /// exists, and "bbbbb" with no graph or on error.
        /// </summary>
        public string CaptureGraphGetVideoInputChannelName(int Index)
        {
            try
            {
                if (m_MediaControlCapture != null)
                {
                    IPin pin = DsFindPin.ByDirection(m_FiCrossbarC, PinDirection.Input, Index);
                    if (pin == null) return "aaaaa";
                    PinInfo pInfo;
                    pin.QueryPinInfo(out pInfo);
                    return pInfo.name;
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphGetVideoInputChannelName()", ex.Message, 0);
            }
            return "bbbbb";
        }
        /// <summary>
        /// Routes capture crossbar output 0 to input Index. Errors are logged only.
        /// </summary>
        public void CaptureGraphSetVideoInputChannel(int Index)
        {
            try
            {
                if (m_MediaControlCapture != null)
                {
                    IAMCrossbar amCross = m_FiCrossbarC as IAMCrossbar;
                    amCross.Route(0, Index);
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphSetVideoInputChannel()", ex.Message, 0);
            }
        }
        /// <summary>
        /// Stores the name for re-apply, then routes every capture crossbar input with exactly that
        /// name. With duplicates the last one wins.
        /// </summary>
        public void CaptureGraphSetInputChannelByName(string InputChannelName)
        {
            try
            {
                m_sCaptureGraphInputChannel = InputChannelName;

                if (m_MediaControlCapture != null)
                {
                    int InputChannelCount = CaptureGraphGetVideoInputChannelCount();
                    for (int i = 0; (i < InputChannelCount); i++)
                    {
                        if (CaptureGraphGetVideoInputChannelName(i) == InputChannelName)
                        {
                            CaptureGraphSetVideoInputChannel(i);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphSetInputChannelByName()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphSetInputChannelByName()", InputChannelName, 0);
        }
        /// <summary>
        /// Returns the name of the crossbar input currently routed to output 0 of the capture
        /// graph. It does not check whether a graph exists. On any failure the default PinInfo is
        /// kept, so its name, null, is both logged and returned.
        /// </summary>
        public string CaptureGraphGetCurrentVideoInputChannelName()
        {
            int hr = 0;
            PinInfo pIn = new PinInfo();
            try
            {
                IAMCrossbar amCross = m_FiCrossbarC as IAMCrossbar;
                int CurrentPinNumber;
                // get_IsRoutedTo gives the input index counted among inputs, which matches how
                // DsFindPin.ByDirection counts input pins.
                hr = amCross.get_IsRoutedTo(0, out CurrentPinNumber);
                IPin pCurrentPin = DsFindPin.ByDirection(m_FiCrossbarC, PinDirection.Input, CurrentPinNumber);
                pCurrentPin.QueryPinInfo(out pIn);
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphGetCurrentVideoInputChannelName()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphGetCurrentVideoInputChannelName()", pIn.name, 0);
            return pIn.name;
        }
        /// <summary>
        /// Sets only the TV format of the capture decoder. Unlike preview, it does not change the
        /// pin format. Values other than 0 and 1 change nothing on the device but are still stored,
        /// and a stored value of 0 or more is re-applied by create.
        /// </summary>
        public void CaptureGraphSetVideoNorm(int Norm)
        {
            bool wasRunning = false;
            try
            {
                // Norm = 0 means NTSC
                // Norm = 1 means PAL

                m_iCaptureGraphVideoNorm = Norm;

                if (m_MediaControlCapture != null)
                {
                    // Stops a running graph before the change and restarts it after. An exception
                    // in between leaves it stopped.
                    if (CaptureGraphGetState() == eIBGraphStatus.Running) { wasRunning = true; m_MediaControlCapture.Stop(); }

                    IAMAnalogVideoDecoder analogVideoDecoder = m_FiCaptureC as IAMAnalogVideoDecoder;
                    if (analogVideoDecoder != null)
                    {
                        if (Norm == 0)
                        {
                            analogVideoDecoder.put_TVFormat(AnalogVideoStandard.NTSC_M);
                        }
                        else if (Norm == 1)
                        {
                            analogVideoDecoder.put_TVFormat(AnalogVideoStandard.PAL_B);
                        }
                    }
                    if (wasRunning) m_MediaControlCapture.Run();
                }
            }
            catch (Exception ex)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.ERROR, csClassName, "CaptureGraphSetVideoNorm()", ex.Message, 0);
            }
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "CaptureGraphSetVideoNorm()", Norm.ToString(), 0);
        }
       
        #endregion

        #region Others

        private enum eDebugFlags : uint
        {
            // debug flags
            GraphState = 0x00000001,
        }

        /// <summary>
        /// Default false, so values stored while no graph exists are applied only after create when
        /// this is switched on.
        /// </summary>
        private bool m_bSetPropertiesOnCreateGraph = false;
        public bool SetPropertiesOnCreateGraph { get => m_bSetPropertiesOnCreateGraph; set => m_bSetPropertiesOnCreateGraph = value; }
        /// <summary>
        /// Diagnostic routine for the preview capture filter. It logs the current and available TV
        /// formats, walks the media types of output pin 1, and logs each stream caps entry. It also
        /// changes the format: caps entry 1 is rewritten to the PAL frame size. It is not wrapped
        /// in try, so exceptions reach the caller; it returns 0 otherwise.
        /// </summary>
        public int Test1(int val)
        {
                int hr = 0;
            // Testfunktion
                IAMAnalogVideoDecoder iVD = m_FiCaptureP as IAMAnalogVideoDecoder;
                AnalogVideoStandard availableNorms, currentNorm;

                if (iVD != null)
                {
                    availableNorms = AnalogVideoStandard.None;
                    currentNorm = AnalogVideoStandard.None;

                    // The HRESULTs are not checked. If the call fails, the None values set just
                    // above are what gets logged.
                    hr = iVD.get_AvailableTVFormats(out availableNorms);
                    hr = iVD.get_TVFormat(out currentNorm);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "\r\n\r\nCurrentVideoStandard: " + currentNorm.ToString(), 0);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "Available VideoStandards: " + availableNorms.ToString(), 0);
                }

                IKsPropertySet cps = m_FiCaptureP as IKsPropertySet;
                IPin outputPin0 = DsFindPin.ByDirection(m_FiCaptureP, PinDirection.Output, 1);
                
                if (outputPin0 != null)
                {
                    PinInfo pInfo;

                    outputPin0.QueryPinInfo(out pInfo);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "PinInfo: ", 0);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "Name: " + pInfo.name, 5);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "Direction: " + pInfo.dir.ToString(), 5);
                    
                    IEnumMediaTypes emt;
                    outputPin0.EnumMediaTypes(out emt);
                    // The enumerator is reset so the walk starts at the first media type.
                    hr = emt.Reset();

                    AMMediaType[] amt = new AMMediaType[1];
                    int i = 0;
                    hr = emt.Next(1, amt, IntPtr.Zero);
                    // Next returns 0 (S_OK) while a type was fetched, so the loop stops at the end
                    // of the list. The count in i is overwritten by the caps loop below.
                    while (hr == 0)
                    {
                        hr = emt.Next(1, amt, IntPtr.Zero);
                        i++;
                    }

                    AMMediaType am = new AMMediaType();
                    outputPin0.ConnectionMediaType(am);


                    IAMStreamConfig outPinStreamConfiguration = outputPin0 as IAMStreamConfig;
                    int nmbofCaps, sizeofCaps;
                    hr = outPinStreamConfiguration.GetNumberOfCapabilities(out nmbofCaps, out sizeofCaps);
                    AMMediaType mediatype;
                    VideoStreamConfigCaps vscc = new VideoStreamConfigCaps();
                    // Buffer that receives each VideoStreamConfigCaps, which is then copied into
                    // vscc and logged.
                    IntPtr vscc_ptr = Marshal.AllocHGlobal(1000);
                    DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "PinMediaTypes: ", 0);

                    for (i = 0; i < nmbofCaps; i++)
                    {
                        DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "PinMediaType " + i, 3);
                        hr = outPinStreamConfiguration.GetStreamCaps(i, out mediatype, vscc_ptr);
                        Marshal.PtrToStructure(vscc_ptr, vscc);
                        PrintMediaTypeInfo(mediatype, vscc);

                        // Only caps entry 1 is modified: PAL size at 2 bytes per pixel, 768*576*2
                        // = 884736 bytes, applied with SetFormat.
                        if (i == 1)
                        {
                            VideoInfoHeader vih = new VideoInfoHeader();
                            Marshal.PtrToStructure(mediatype.formatPtr, vih);
                            vih.BmiHeader.Width = iPreviewPALResX;
                            vih.BmiHeader.Height = iPreviewPALResY;
                            vih.BmiHeader.ImageSize = vih.BmiHeader.Width * vih.BmiHeader.Height * 2;
                            mediatype.sampleSize = vih.BmiHeader.Width * vih.BmiHeader.Height * 2;
                            Marshal.StructureToPtr(vih, mediatype.formatPtr, false);
                            hr = outPinStreamConfiguration.SetFormat(mediatype);
                        }
                    }

                    Marshal.FreeHGlobal(vscc_ptr);
                }


            return 0;
        }
        /// <summary>
        /// Diagnostic that shows, in a message box, the capture crossbar input routed to output 0.
        /// It has no null checks or try block, so any failure reaches the caller.
        /// </summary>
        public int Test2(int val)
        {
            int hr = 0;
            // Testfunktion
                IAMCrossbar amCross = m_FiCrossbarC as IAMCrossbar;
                int CurrentPinNumber;
                hr = amCross.get_IsRoutedTo(0,out CurrentPinNumber);
                IPin currPin = DsFindPin.ByDirection(m_FiCrossbarC, PinDirection.Input, CurrentPinNumber);
                PinInfo pIn = new PinInfo();
                currPin.QueryPinInfo(out pIn);
                MessageBox.Show("Current input pin: " + pIn.name);
            return 0;
        }
        /// <summary>
        /// Shows a message box describing one graph's state. It lists the routed crossbar input,
        /// the capture output pin, its negotiated media type and subtype, the TV format, and for
        /// VideoInfo formats the frame timing and size. Preview uses output pin 1 and capture uses
        /// output pin 0, which are the pins each create method connects. Nothing is shown when that
        /// pin is missing.
        /// </summary>
        public void DisplayCurrentMediaFormat(Boolean UseCaptureGraph)
        {
            IAMAnalogVideoDecoder IAV;
            IBaseFilter Crossbar, Capture;
            int CaptureOutputPin;
            int CrossbarInputPin;

            if (!UseCaptureGraph)
            {
                IAV = m_FiCaptureP as IAMAnalogVideoDecoder;
                Crossbar = m_FiCrossbarP;
                Capture = m_FiCaptureP;
                CaptureOutputPin = 1;
                CrossbarInputPin = 0;
            }
            else
            {
                IAV = m_FiCaptureC as IAMAnalogVideoDecoder;
                Crossbar = m_FiCrossbarC;
                Capture = m_FiCaptureC;
                CaptureOutputPin = 0;
                CrossbarInputPin = 0;
            }

            AnalogVideoStandard CurrentStandard = AnalogVideoStandard.None;
            if (IAV != null)
            {
                // CurrentStandard stays None when the filter has no IAMAnalogVideoDecoder.
                IAV.get_TVFormat(out CurrentStandard);
            }

            IAMCrossbar amCross = Crossbar as IAMCrossbar;
            int CurrentPinNumber;
            // Asks which input feeds crossbar output CrossbarInputPin, here always 0.
            amCross.get_IsRoutedTo(CrossbarInputPin, out CurrentPinNumber);
            IPin currPin = DsFindPin.ByDirection(Crossbar, PinDirection.Input, CurrentPinNumber);
            PinInfo pInM = new PinInfo();
            currPin.QueryPinInfo(out pInM);

            IPin outputPin = DsFindPin.ByDirection(Capture, PinDirection.Output, CaptureOutputPin);
            if (outputPin != null)
            {
                PinInfo pInC = new PinInfo();
                outputPin.QueryPinInfo(out pInC);
                AMMediaType mediatype = new AMMediaType();
                // ConnectionMediaType fills the type actually agreed on the connection, so the pin
                // must be connected.
                outputPin.ConnectionMediaType(mediatype);

                string info = "InputPin name: " + pInM.name + "\r\nOutputPin name: " + pInC.name + "\r\nMediaType: " + MediaTypeFormatToString(mediatype.majorType) +
                    "\r\nMediaSubType: " + MediaTypeFormatToString(mediatype.subType) + "\r\nVideonorm: " + CurrentStandard.ToString() + "\r\n";
                
                Guid gMediaVideo = FormatType.VideoInfo;
                Guid gMediaNone = FormatType.None;

                // Only a VideoInfo format block is decoded. None and other format types get a
                // one-line note.
                if (mediatype.formatType == gMediaVideo)
                {
                    VideoInfoHeader vih = new VideoInfoHeader();
                    Marshal.PtrToStructure(mediatype.formatPtr, vih);
                    // AvgTimePerFrame is in 100 ns units, so fps is 10,000,000 divided by it. For
                    // example, 400000 gives 25 fps.
                    info += "Time/Frame: " + vih.AvgTimePerFrame + " = " + (10000000.0 / vih.AvgTimePerFrame) + "fps\r\n";
                    info += "w x h: " + vih.BmiHeader.Width + "x" + vih.BmiHeader.Height + "\r\n";
                    info += "Bits/Pixel: " + vih.BmiHeader.BitCount + "\r\n";
                    info += "Compression: " + String.Format("0x{0:X}", vih.BmiHeader.Compression) + "   " + CompressionFormatToString(vih.BmiHeader.Compression) + "\r\n";
                    info += "SizeImage: " + vih.BmiHeader.ImageSize + "\r\n";
                }
                else if (mediatype.formatType == gMediaNone)
                {
                    info = info + "No MediaFormatType (none)\r\n";
                }
                else
                {
                    info = info + "MediaTypeFormat not supported.";
                }
                MessageBox.Show(info, "Media Info", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        /// <summary>
        /// Sets the frame size of preview capture output pin 1 to x by y. The caps entry is chosen
        /// from the current TV format: 0 for NTSC_M, 1 for PAL_B. Any other format gives -1, no
        /// entry matches, and nothing changes. A running graph is stopped around the change and
        /// restarted afterwards. There is no try block, so exceptions reach the caller and the
        /// graph stays stopped.
        /// </summary>
        public void SetPicResolution(int x, int y)
        {
            int hr = 0;
            int actCaps;
            bool wasRunning = false;

            if (PreviewGraphGetState() == eIBGraphStatus.Running)
            {
                wasRunning = true;
                m_MediaControlPreview.Stop();
            }

            IAMAnalogVideoDecoder IAV = m_FiCaptureP as IAMAnalogVideoDecoder;
            if (IAV != null)
            {
                AnalogVideoStandard avs = AnalogVideoStandard.None;
                IAV.get_TVFormat(out avs);
                if (avs == AnalogVideoStandard.NTSC_M) actCaps = 0; else if (avs == AnalogVideoStandard.PAL_B) actCaps = 1; else actCaps = -1;

                IPin outputPin0 = DsFindPin.ByDirection(m_FiCaptureP, PinDirection.Output, 1);

                if (outputPin0 != null)
                {

                    IAMStreamConfig outPinStreamConfiguration = outputPin0 as IAMStreamConfig;
                    int nmbofCaps, sizeofCaps;
                    hr = outPinStreamConfiguration.GetNumberOfCapabilities(out nmbofCaps, out sizeofCaps);
                    AMMediaType mediatype;
                    VideoStreamConfigCaps vscc = new VideoStreamConfigCaps();
                    IntPtr vscc_ptr = Marshal.AllocHGlobal(1000);

                    // Every caps entry is fetched, but only the one matching the current norm is
                    // edited and applied.
                    for (int i = 0; i < nmbofCaps; i++)
                    {
                        hr = outPinStreamConfiguration.GetStreamCaps(i, out mediatype, vscc_ptr);
                        Marshal.PtrToStructure(vscc_ptr, vscc);
                        if (i == actCaps)
                        {
                            VideoInfoHeader vih = new VideoInfoHeader();
                            Marshal.PtrToStructure(mediatype.formatPtr, vih);
                            vih.BmiHeader.Width = x;
                            vih.BmiHeader.Height = y;
                            // For example, 720x576 at 16 bits gives 720*576*16/8 = 829440 bytes,
                            // which is also used as the sample size.
                            vih.BmiHeader.ImageSize = vih.BmiHeader.Width * vih.BmiHeader.Height * vih.BmiHeader.BitCount/8;
                            mediatype.sampleSize = vih.BmiHeader.ImageSize;
                            Marshal.StructureToPtr(vih, mediatype.formatPtr, false);
                            hr = outPinStreamConfiguration.SetFormat(mediatype);
                        }
                    }
                    Marshal.FreeHGlobal(vscc_ptr);
                }
            }
            if (wasRunning) m_MediaControlPreview.Run();

        }

        #endregion

        #region Helper Functions



        /// <summary>
        /// Gets or sets the preview graph ID. A successful PreviewGraphCreate overwrites it with
        /// the creation time string.
        /// </summary>
        public string ID { get => m_sPreviewGraphID; set => m_sPreviewGraphID = value; }
        /// <summary>
        /// Logs one stream caps entry and its media type for Test1, under the "Test1()" label. The
        /// caps details are skipped with a note when VSCC is null. Frame timing and size are
        /// printed only for VideoInfo format blocks.
        /// </summary>
        private void PrintMediaTypeInfo(AMMediaType MediaType, VideoStreamConfigCaps VSCC)
        {
            if (VSCC != null)
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-GUID: " + VSCC.guid.ToString() + "   " + MediaTypeFormatToString(VSCC.guid), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-VideoStandards: " + VSCC.VideoStandard.ToString(), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-InputSize: " + VSCC.InputSize.ToString(), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-MaxCroppingSize: " + VSCC.MaxCroppingSize.ToString(), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-MinCroppingSize: " + VSCC.MinCroppingSize.ToString(), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-MaxOutputSize: " + VSCC.MaxOutputSize.ToString(), 5);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "VSCC-MinOutputSize: " + VSCC.MinOutputSize.ToString(), 5);
            }
            else
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.FUNCTION_BOUNDARIES, csClassName, "Test1()", "No VideoStreamConfigCaps passed.", 5);
            }

            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "GUID MediaType Format: " + MediaType.formatType + "   " + MediaTypeFormatToString(MediaType.formatType), 10);
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "GUID MediaType SubType: " + MediaType.subType + "   " + MediaTypeFormatToString(MediaType.subType), 10);
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "GUID MediaType MajorType: " + MediaType.majorType + "   " + MediaTypeFormatToString(MediaType.majorType), 10);

            Guid gMediaVideo = FormatType.VideoInfo;
            if (MediaType.formatType == gMediaVideo)
            {
                VideoInfoHeader vih = new VideoInfoHeader();
                Marshal.PtrToStructure(MediaType.formatPtr, vih);

                // Frame rate again from 100 ns units, for example 333667 gives about 29.97 fps.
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "Time/Frame: " + vih.AvgTimePerFrame + " = " + (10000000.0 / vih.AvgTimePerFrame) + "fps", 10);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "w x h: " + vih.BmiHeader.Width + "x" + vih.BmiHeader.Height, 10);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "Bits/Pixel: " + vih.BmiHeader.BitCount, 10);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "Compression: " + String.Format("0x{0:X}", vih.BmiHeader.Compression) + "   " + CompressionFormatToString(vih.BmiHeader.Compression), 10);
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "SizeImage: " + vih.BmiHeader.ImageSize, 10);
            }
            else
            {
                DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.DATA_DUMP, "", "", "MediaTypeFormat not supported.", 10);
            }
        }
        /// <summary>
        /// Turns a DirectShow GUID into a readable constant name for logs and the info box.
        /// Subtypes are checked first, then format types, then major types, and the first match
        /// wins. A GUID that appears in several tables is always named from the earliest one.
        /// Anything unmatched gives "unknown GUID".
        /// </summary>
        private string MediaTypeFormatToString(Guid g)
        {
            if (g == MediaSubType.A2B10G10R10) return "MediaSubType.A2B10G10R10";
            if (g == MediaSubType.A2R10G10B10) return "MediaSubType.A2R10G10B10";
            if (g == MediaSubType.AI44) return "MediaSubType.AI44";
            if (g == MediaSubType.AIFF) return "MediaSubType.AIFF";
            if (g == MediaSubType.AnalogVideo_NTSC_M) return "MediaSubType.AnalogVideo_NTSC_M";
            if (g == MediaSubType.AnalogVideo_PAL_B) return "MediaSubType.AnalogVideo_PAL_B";
            if (g == MediaSubType.AnalogVideo_PAL_D) return "MediaSubType.AnalogVideo_PAL_D";
            if (g == MediaSubType.AnalogVideo_PAL_G) return "MediaSubType.AnalogVideo_PAL_G";
            if (g == MediaSubType.AnalogVideo_PAL_H) return "MediaSubType.AnalogVideo_PAL_H";
            if (g == MediaSubType.AnalogVideo_PAL_I) return "MediaSubType.AnalogVideo_PAL_I";
            if (g == MediaSubType.AnalogVideo_PAL_M) return "MediaSubType.AnalogVideo_PAL_M";
            if (g == MediaSubType.AnalogVideo_PAL_N) return "MediaSubType.AnalogVideo_PAL_N";
            if (g == MediaSubType.AnalogVideo_PAL_N_COMBO) return "MediaSubType.AnalogVideo_PAL_N_COMBO";
            if (g == MediaSubType.AnalogVideo_SECAM_B) return "MediaSubType.AnalogVideo_SECAM_B";
            if (g == MediaSubType.AnalogVideo_SECAM_D) return "MediaSubType.AnalogVideo_SECAM_D";
            if (g == MediaSubType.AnalogVideo_SECAM_G) return "MediaSubType.AnalogVideo_SECAM_G";
            if (g == MediaSubType.AnalogVideo_SECAM_H) return "MediaSubType.AnalogVideo_SECAM_H";
            if (g == MediaSubType.AnalogVideo_SECAM_K) return "MediaSubType.AnalogVideo_SECAM_K";
            if (g == MediaSubType.AnalogVideo_SECAM_K1) return "MediaSubType.AnalogVideo_SECAM_K1";
            if (g == MediaSubType.AnalogVideo_SECAM_L) return "MediaSubType.AnalogVideo_SECAM_L";
            if (g == MediaSubType.ARGB1555) return "MediaSubType.ARGB1555";
            if (g == MediaSubType.ARGB1555_D3D_DX7_RT) return "MediaSubType.ARGB1555_D3D_DX7_RT";
            if (g == MediaSubType.ARGB1555_D3D_DX9_RT) return "MediaSubType.ARGB1555_D3D_DX9_RT";
            if (g == MediaSubType.ARGB32) return "MediaSubType.ARGB32";
            if (g == MediaSubType.ARGB32_D3D_DX7_RT) return "MediaSubType.ARGB32_D3D_DX7_RT";
            if (g == MediaSubType.ARGB32_D3D_DX9_RT) return "MediaSubType.ARGB32_D3D_DX9_RT";
            if (g == MediaSubType.ARGB4444) return "MediaSubType.ARGB4444";
            if (g == MediaSubType.ARGB4444_D3D_DX7_RT) return "MediaSubType.ARGB4444_D3D_DX7_RT";
            if (g == MediaSubType.ARGB4444_D3D_DX9_RT) return "MediaSubType.ARGB4444_D3D_DX9_RT";
            if (g == MediaSubType.Asf) return "MediaSubType.Asf";
            if (g == MediaSubType.AtscSI) return "MediaSubType.AtscSI";
            if (g == MediaSubType.AU) return "MediaSubType.AU";
            if (g == MediaSubType.Avi) return "MediaSubType.Avi";
            if (g == MediaSubType.AYUV) return "MediaSubType.AYUV";
            if (g == MediaSubType.CFCC) return "MediaSubType.CFCC";
            if (g == MediaSubType.CLJR) return "MediaSubType.CLJR";
            if (g == MediaSubType.CLPL) return "MediaSubType.CLPL";
            if (g == MediaSubType.CPLA) return "MediaSubType.CPLA";
            if (g == MediaSubType.Data708_608) return "MediaSubType.Data708_608";
            if (g == MediaSubType.DOLBY_AC3_SPDIF) return "MediaSubType.DOLBY_AC3_SPDIF";
            if (g == MediaSubType.DolbyAC3) return "MediaSubType.DolbyAC3";
            if (g == MediaSubType.DRM_Audio) return "MediaSubType.DRM_Audio";
            if (g == MediaSubType.DssAudio) return "MediaSubType.DssAudio";
            if (g == MediaSubType.DssVideo) return "MediaSubType.DssVideo";
            if (g == MediaSubType.DtvCcData) return "MediaSubType.DtvCcData";
            if (g == MediaSubType.dv25) return "MediaSubType.dv25";
            if (g == MediaSubType.dv50) return "MediaSubType.dv50";
            if (g == MediaSubType.DvbSI) return "MediaSubType.DvbSI";
            if (g == MediaSubType.DVCS) return "MediaSubType.DVCS";
            if (g == MediaSubType.dvh1) return "MediaSubType.dvh1";
            if (g == MediaSubType.dvhd) return "MediaSubType.dvhd";
            if (g == MediaSubType.DVSD) return "MediaSubType.DVSD";
            if (g == MediaSubType.dvsl) return "MediaSubType.dvsl";
            if (g == MediaSubType.H264) return "MediaSubType.H264";
            if (g == MediaSubType.I420) return "MediaSubType.I420";
            if (g == MediaSubType.IA44) return "MediaSubType.IA44";
            if (g == MediaSubType.IEEE_FLOAT) return "MediaSubType.IEEE_FLOAT";
            if (g == MediaSubType.IF09) return "MediaSubType.IF09";
            if (g == MediaSubType.IJPG) return "MediaSubType.IJPG";
            if (g == MediaSubType.IMC1) return "MediaSubType.IMC1";
            if (g == MediaSubType.IMC2) return "MediaSubType.IMC2";
            if (g == MediaSubType.IMC3) return "MediaSubType.IMC3";
            if (g == MediaSubType.IMC4) return "MediaSubType.IMC4";
            if (g == MediaSubType.IYUV) return "MediaSubType.IYUV";
            if (g == MediaSubType.Line21_BytePair) return "MediaSubType.Line21_BytePair";
            if (g == MediaSubType.Line21_GOPPacket) return "MediaSubType.Line21_GOPPacket";
            if (g == MediaSubType.Line21_VBIRawData) return "MediaSubType.Line21_VBIRawData";
            if (g == MediaSubType.MDVF) return "MediaSubType.MDVF";
            if (g == MediaSubType.MJPG) return "MediaSubType.MJPG";
            if (g == MediaSubType.MPEG1Audio) return "MediaSubType.MPEG1Audio";
            if (g == MediaSubType.MPEG1AudioPayload) return "MediaSubType.MPEG1AudioPayload";
            if (g == MediaSubType.MPEG1Packet) return "MediaSubType.MPEG1Packet";
            if (g == MediaSubType.MPEG1Payload) return "MediaSubType.MPEG1Payload";
            if (g == MediaSubType.MPEG1System) return "MediaSubType.MPEG1System";
            if (g == MediaSubType.MPEG1SystemStream) return "MediaSubType.MPEG1SystemStream";
            if (g == MediaSubType.MPEG1Video) return "MediaSubType.MPEG1Video";
            if (g == MediaSubType.MPEG1VideoCD) return "MediaSubType.MPEG1VideoCD";
            if (g == MediaSubType.Mpeg2Audio) return "MediaSubType.Mpeg2Audio";
            if (g == MediaSubType.Mpeg2Data) return "MediaSubType.Mpeg2Data";
            if (g == MediaSubType.Mpeg2Program) return "MediaSubType.Mpeg2Program";
            if (g == MediaSubType.Mpeg2Transport) return "MediaSubType.Mpeg2Transport";
            if (g == MediaSubType.Mpeg2TransportStride) return "MediaSubType.Mpeg2TransportStride";
            if (g == MediaSubType.Mpeg2Video) return "MediaSubType.Mpeg2Video";
            if (g == MediaSubType.None) return "MediaSubType.None";
            if (g == MediaSubType.Null) return "MediaSubType.Null";
            if (g == MediaSubType.NV12) return "MediaSubType.NV12";
            if (g == MediaSubType.NV24) return "MediaSubType.NV24";
            if (g == MediaSubType.Overlay) return "MediaSubType.Overlay";
            if (g == MediaSubType.PCM) return "MediaSubType.PCM";
            if (g == MediaSubType.PCMAudio_Obsolete) return "MediaSubType.PCMAudio_Obsolete";
            if (g == MediaSubType.PLUM) return "MediaSubType.PLUM";
            if (g == MediaSubType.QTJpeg) return "MediaSubType.QTJpeg";
            if (g == MediaSubType.QTMovie) return "MediaSubType.QTMovie";
            if (g == MediaSubType.QTRle) return "MediaSubType.QTRle";
            if (g == MediaSubType.QTRpza) return "MediaSubType.QTRpza";
            if (g == MediaSubType.QTSmc) return "MediaSubType.QTSmc";
            if (g == MediaSubType.RAW_SPORT) return "MediaSubType.RAW_SPORT";
            if (g == MediaSubType.RGB1) return "MediaSubType.RGB1";
            if (g == MediaSubType.RGB16_D3D_DX7_RT) return "MediaSubType.RGB16_D3D_DX7_RT";
            if (g == MediaSubType.RGB16_D3D_DX9_RT) return "MediaSubType.RGB16_D3D_DX9_RT";
            if (g == MediaSubType.RGB24) return "MediaSubType.RGB24";
            if (g == MediaSubType.RGB32) return "MediaSubType.RGB32";
            if (g == MediaSubType.RGB32_D3D_DX7_RT) return "MediaSubType.RGB32_D3D_DX7_RT";
            if (g == MediaSubType.RGB32_D3D_DX9_RT) return "MediaSubType.RGB32_D3D_DX9_RT";
            if (g == MediaSubType.RGB4) return "MediaSubType.RGB4";
            if (g == MediaSubType.RGB555) return "MediaSubType.RGB555";
            if (g == MediaSubType.RGB565) return "MediaSubType.RGB565";
            if (g == MediaSubType.RGB8) return "MediaSubType.RGB8";
            if (g == MediaSubType.S340) return "MediaSubType.S340";
            if (g == MediaSubType.S342) return "MediaSubType.S342";
            if (g == MediaSubType.SPDIF_TAG_241h) return "MediaSubType.SPDIF_TAG_241h";
            if (g == MediaSubType.TELETEXT) return "MediaSubType.TELETEXT";
            if (g == MediaSubType.TVMJ) return "MediaSubType.TVMJ";
            if (g == MediaSubType.UYVY) return "MediaSubType.UYVY";
            if (g == MediaSubType.VideoImage) return "MediaSubType.VideoImage";
            if (g == MediaSubType.VPS) return "MediaSubType.VPS";
            if (g == MediaSubType.VPVBI) return "MediaSubType.VPVBI";
            if (g == MediaSubType.VPVideo) return "MediaSubType.VPVideo";
            if (g == MediaSubType.WAKE) return "MediaSubType.WAKE";
            if (g == MediaSubType.WAVE) return "MediaSubType.WAVE";
            if (g == MediaSubType.WebStream) return "MediaSubType.WebStream";
            if (g == MediaSubType.WSS) return "MediaSubType.WSS";
            if (g == MediaSubType.Y211) return "MediaSubType.Y211";
            if (g == MediaSubType.Y411) return "MediaSubType.Y411";
            if (g == MediaSubType.Y41P) return "MediaSubType.Y41P";
            if (g == MediaSubType.YUY2) return "MediaSubType.YUY2";
            if (g == MediaSubType.YUYV) return "MediaSubType.YUYV";
            if (g == MediaSubType.YV12) return "MediaSubType.YV12";
            if (g == MediaSubType.YVU9) return "MediaSubType.YVU9";
            if (g == MediaSubType.YVYU) return "MediaSubType.YVYU";

            if (g == FormatType.AnalogVideo) return "FormatType.AnalogVideo";
            if (g == FormatType.DolbyAC3) return "FormatType.DolbyAC3";
            if (g == FormatType.DvInfo) return "FormatType.DvInfo";
            if (g == FormatType.Mpeg2Audio) return "FormatType.Mpeg2Audio";
            if (g == FormatType.Mpeg2Video) return "FormatType.Mpeg2Video";
            if (g == FormatType.MpegStreams) return "FormatType.MpegStreams";
            if (g == FormatType.MpegVideo) return "FormatType.MpegVideo";
            if (g == FormatType.None) return "FormatType.None";
            if (g == FormatType.Null) return "FormatType.Null";
            if (g == FormatType.VideoInfo) return "FormatType.VideoInfo";
            if (g == FormatType.VideoInfo2) return "FormatType.VideoInfo2";
            if (g == FormatType.WaveEx) return "FormatType.WaveEx";
            if (g == FormatType.WSS525) return "FormatType.WSS525";

            if (g == MediaType.AnalogAudio) return "MediaType.AnalogAudio";
            if (g == MediaType.AnalogVideo) return "MediaType.AnalogVideo";
            if (g == MediaType.Audio) return "MediaType.Audio";
            if (g == MediaType.AuxLine21Data) return "MediaType.AuxLine21Data";
            if (g == MediaType.DTVCCData) return "MediaType.DTVCCData";
            if (g == MediaType.File) return "MediaType.File";
            if (g == MediaType.Interleaved) return "MediaType.Interleaved";
            if (g == MediaType.LMRT) return "MediaType.LMRT";
            if (g == MediaType.Midi) return "MediaType.Midi";
            if (g == MediaType.Mpeg2Sections) return "MediaType.Mpeg2Sections";
            if (g == MediaType.MSTVCaption) return "MediaType.MSTVCaption";
            if (g == MediaType.Null) return "MediaType.Null";
            if (g == MediaType.ScriptCommand) return "MediaType.ScriptCommand";
            if (g == MediaType.Stream) return "MediaType.Stream";
            if (g == MediaType.Text) return "MediaType.Text";
            if (g == MediaType.Timecode) return "MediaType.Timecode";
            if (g == MediaType.URLStream) return "MediaType.URLStream";
            if (g == MediaType.VBI) return "MediaType.VBI";
            if (g == MediaType.Video) return "MediaType.Video";

            return "unknown GUID";
        }
        /// <summary>
        /// Maps the integer Compression field of a BitmapInfoHeader to the four-letter name listed
        /// beside it. Values outside the list give "unknown CompressionFormat".
        /// </summary>
        private string CompressionFormatToString(int Compression)
        {
            switch (Compression)
            {
                case 1280330819: return "CLPL";
                case 1448695129: return "YUYV";
                case 1448433993: return "IYUV";
                case 961893977: return "YVU9";
                case 825308249: return "Y411";
                case 1345401945: return "Y41P";
                case 844715353: return "YUY2";
                case 1431918169: return "YVYU";
                case 1498831189: return "UYVY";
                case 825307737: return "Y211";
                case 1380600899: return "CLJR";
                case 959465033: return "IF09";
                case 1095520323: return "CPLA";
                case 1196444237: return "MJPG";
                case 1246582356: return "TVMJ";
                case 1162559831: return "WAKE";
                case 1128482371: return "CFCC";
                case 1196444233: return "IJPG";
                case 1836411984: return "PLUM";
                case 1396921924: return "DVCS";
                case 1146312260: return "DVSD";
                case 1180058701: return "MDVF";
                case 842094169: return "YV12";
            }

            return "unknown CompressionFormat";
        }
        /// <summary>
        /// Returns true if any device in the category has exactly this friendly name, case
        /// included, and stops at the first match. Devices are enumerated fresh on each call.
        /// </summary>
        private Boolean FindFilterByName(String FilterName, Guid Category)
        {
            foreach (DsDevice dev in DsDevice.GetDevicesOfCat(Category))
            {
                if (dev.Name == FilterName) return true;
            }
            return false;
        }

        /// <summary>
        /// Connects the output pin with id sourcePinId on upFilter directly to pin destPinId on
        /// downFilter. Passing null for the media type lets the two pins negotiate it, and no
        /// intermediate filters are inserted. Any failing step throws, which aborts the calling
        /// create method and triggers its destroy.
        /// </summary>
        private void ConnectFiltersById(IGraphBuilder graphBuilder, IBaseFilter upFilter, string sourcePinId, IBaseFilter downFilter, string destPinId)
        {
            IPin upOut = null, downIn = null;
            int hr = 0;

            hr = upFilter.FindPin(sourcePinId, out upOut);
            DsError.ThrowExceptionForHR(hr);

            hr = downFilter.FindPin(destPinId, out downIn);
            DsError.ThrowExceptionForHR(hr);

            hr = graphBuilder.ConnectDirect(upOut, downIn, null);
            DsError.ThrowExceptionForHR(hr);

            // Both pin references from FindPin are released after connecting. The graph keeps the
            // connection on its own.
            Marshal.ReleaseComObject(upOut);
            Marshal.ReleaseComObject(downIn);
        }
        /// <summary>
        /// Shows the property sheet of a filter, owned by hwnOwner and titled with the filter's
        /// name. If the filter does not offer property pages, its VfW configuration dialog is shown
        /// instead where available; otherwise nothing happens. A null filter reaches the same
        /// silent return.
        /// </summary>
        private void DisplayPropertyPage(IBaseFilter dev, IntPtr hwnOwner)
        {
            ISpecifyPropertyPages pProp = dev as ISpecifyPropertyPages;

            int hr = 0;
            
            if (pProp == null)
            {
                IAMVfwCompressDialogs vfwD;
                vfwD = dev as IAMVfwCompressDialogs;
                if (vfwD != null)
                {
                    hr = vfwD.ShowDialog(VfwCompressDialogs.Config, IntPtr.Zero);
                    DsError.ThrowExceptionForHR(hr);
                }
                return;
            }
            
            FilterInfo fInfo;
            // QueryFilterInfo supplies the caption and also adds a reference to the graph in
            // pGraph, which is released at the end.
            hr = dev.QueryFilterInfo(out fInfo);
            DsError.ThrowExceptionForHR(hr);

            DsCAUUID caGUID;
            // GetPages returns an array of page CLSIDs allocated with CoTaskMem, which must be
            // freed with FreeCoTaskMem once the frame closes.
            hr = pProp.GetPages(out caGUID);
            DsError.ThrowExceptionForHR(hr);

            // The frame takes an array of objects. One object is passed by reference as that
            // array.
            object oPtr = dev;
            hr = OleCreatePropertyFrame(
             hwnOwner,
             0, 0,
             fInfo.achName,
             1, ref oPtr,
             caGUID.cElems, caGUID.pElems,
             0, 0, IntPtr.Zero);
            
            DsError.ThrowExceptionForHR(hr);
            
            Marshal.FreeCoTaskMem(caGUID.pElems);
            // Releases the ISpecifyPropertyPages reference obtained from the cast above.
            Marshal.ReleaseComObject(pProp);
            
            if (fInfo.pGraph != null)
            {
                Marshal.ReleaseComObject(fInfo.pGraph);
            }
            
        }
        /// <summary>
        /// Like DisplayPropertyPage, but for the output pin at the given index among the filter's
        /// output pins. The caption reads "filter name (pin name)". If the pin is missing or has no
        /// property pages, nothing is shown.
        /// </summary>
        private void DisplayPropertyPagePin(IBaseFilter dev, int IndexOutputPin, IntPtr hwnOwner)
        {
            IPin pinToDisplay = DsFindPin.ByDirection(dev, PinDirection.Output, IndexOutputPin);
            ISpecifyPropertyPages pProp = pinToDisplay as ISpecifyPropertyPages;

            int hr = 0;

            if (pProp == null)
            {
                return;
            }

            FilterInfo fInfo;
            hr = dev.QueryFilterInfo(out fInfo);
            DsError.ThrowExceptionForHR(hr);

            PinInfo pinInfo;
            hr = pinToDisplay.QueryPinInfo(out pinInfo);
            DsError.ThrowExceptionForHR(hr);

            DsCAUUID caGUID;
            hr = pProp.GetPages(out caGUID);
            DsError.ThrowExceptionForHR(hr);

            object oPtr = pinToDisplay;
            hr = OleCreatePropertyFrame(
             hwnOwner,
             0, 0,
             fInfo.achName + " (" + (string)pinInfo.name + ")",
             1, ref oPtr,
             caGUID.cElems, caGUID.pElems,
             0, 0, IntPtr.Zero);
            
            DsError.ThrowExceptionForHR(hr);

            Marshal.FreeCoTaskMem(caGUID.pElems);
            Marshal.ReleaseComObject(pProp);

            if (fInfo.pGraph != null)
            {
                Marshal.ReleaseComObject(fInfo.pGraph);
            }

        }
        #endregion
    }
}
