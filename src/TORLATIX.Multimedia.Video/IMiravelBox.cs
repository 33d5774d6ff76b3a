using System;
using System.Runtime.InteropServices;

namespace TORLATIX.Multimedia.Video
{
    /// <summary>
    /// The COM interface of MiravelBox (the class exposes no class interface of its own): the preview
    /// graph, the capture graph and the helper calls.
    /// </summary>
    [ComVisible(true)]
    public interface IMiravelBox
    {
        Boolean PreviewGraphCreate(IntPtr PreviewWindowHandle);
        void PreviewGraphSetWindow();
        Boolean PreviewGraphCheckFilters(out string MissingFilters);
        void PreviewGraphRun();
        void PreviewGraphStop();
        MiravelBox.eIBGraphStatus PreviewGraphGetState();
        void PreviewGraphDestroy();
        void PreviewGraphPropPageCrossbar(IntPtr hwndOwner);
        void PreviewGraphPropPageDevice(IntPtr hwndOwner);
        void PreviewGraphPropPageRenderer(IntPtr hwndOwner);
        void PreviewGraphPropOutputPin(IntPtr hwndOwner);
        void PreviewGraphAmpSetValue(MiravelBox.eIBAmpProp Type, int Value);
        int PreviewGraphAmpGetValue(MiravelBox.eIBAmpProp Type);
        int PreviewGraphAmpGetMinMaxValue(MiravelBox.eIBAmpProp Type, bool GetMaxValue);
        int PreviewGraphGetVideoInputChannelCount();
        string PreviewGraphGetVideoInputChannelName(int Index);
        void PreviewGraphSetVideoInputChannel(int Index);
        void PreviewGraphSetInputChannelByName(string InputChannelName);
        void PreviewGraphSetVideoNorm(int Norm);
        void SetAspectRatio(double Ratio);
        void GrabPicture(string Filename);
        bool CaptureGraphCreate();
        Boolean CaptureGraphCheckFilters(out string MissingFilters);
        void CaptureGraphRun(string Filename);
        void CaptureGraphStop();
        MiravelBox.eIBGraphStatus CaptureGraphGetState();
        void CaptureGraphPause();
        void CaptureGraphResume();
        void CaptureGraphDestroy();
        void CaptureGraphPropPageCrossbar(IntPtr hwndOwner);
        void CaptureGraphPropPageDevice(IntPtr hwndOwner);
        void CaptureGraphPropPageRenderer(IntPtr hwndOwner);
        void CaptureGraphPropOutputPin(IntPtr hwndOwner);
        void CaptureGraphAmpSetValue(MiravelBox.eIBAmpProp Type, int Value);
        int CaptureGraphAmpGetValue(MiravelBox.eIBAmpProp Type);
        int CaptureGraphAmpGetMinMaxValue(MiravelBox.eIBAmpProp Type, bool GetMaxValue);
        int CaptureGraphGetVideoInputChannelCount();
        string CaptureGraphGetVideoInputChannelName(int Index);
        void CaptureGraphSetVideoInputChannel(int Index);
        void CaptureGraphSetInputChannelByName(string InputChannelName);
        string CaptureGraphGetCurrentVideoInputChannelName();
        void CaptureGraphSetVideoNorm(int Norm);
        bool SetPropertiesOnCreateGraph { get; set; }
        int Test1(int val);
        int Test2(int val);
        void DisplayCurrentMediaFormat(Boolean UseCaptureGraph);
        void SetPicResolution(int x, int y);
        string ID { get; set; }
    }
}
