// Part of the DirectShowLib stand-in (see DirectShowLib.cs): the DirectShow media type, subtype and format
// GUIDs that part 005 names (values of the Windows SDK constants MEDIATYPE_*, MEDIASUBTYPE_*, FORMAT_*), and
// the three device categories it asks for.
using System;

namespace DirectShowLib
{
    public static class MediaType
    {
        public static readonly Guid AnalogAudio = new Guid("0482dee1-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo = new Guid("0482dde1-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid Audio = new Guid("73647561-0000-0010-8000-00aa00389b71");
        public static readonly Guid AuxLine21Data = new Guid("670aea80-3a82-11d0-b79b-00aa003767a7");
        public static readonly Guid DTVCCData = new Guid("fb77e152-53b2-499c-b46b-509fc33edfd7");
        public static readonly Guid File = new Guid("656c6966-0000-0010-8000-00aa00389b71");
        public static readonly Guid Interleaved = new Guid("73766169-0000-0010-8000-00aa00389b71");
        public static readonly Guid LMRT = new Guid("74726c6d-0000-0010-8000-00aa00389b71");
        public static readonly Guid MSTVCaption = new Guid("b88b8a89-b049-4c80-adcf-5898985e22c1");
        public static readonly Guid Midi = new Guid("7364696d-0000-0010-8000-00aa00389b71");
        public static readonly Guid Mpeg2Sections = new Guid("455f176c-4b06-47ce-9aef-8caef73df7b5");
        public static readonly Guid Null = new Guid("00000000-0000-0000-0000-000000000000");
        public static readonly Guid ScriptCommand = new Guid("73636d64-0000-0010-8000-00aa00389b71");
        public static readonly Guid Stream = new Guid("e436eb83-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid Text = new Guid("73747874-0000-0010-8000-00aa00389b71");
        public static readonly Guid Timecode = new Guid("0482dee3-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid URLStream = new Guid("736c7275-0000-0010-8000-00aa00389b71");
        public static readonly Guid VBI = new Guid("f72a76e1-eb0a-11d0-ace4-0000c0cc16ba");
        public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00aa00389b71");
    }

    public static class MediaSubType
    {
        public static readonly Guid A2B10G10R10 = new Guid("576f7893-bdf6-48c4-875f-ae7b81834567");
        public static readonly Guid A2R10G10B10 = new Guid("2f8bb76d-b644-4550-acf3-d30caa65d5c5");
        public static readonly Guid AI44 = new Guid("34344941-0000-0010-8000-00aa00389b71");
        public static readonly Guid AIFF = new Guid("e436eb8d-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid ARGB1555 = new Guid("297c55af-e209-4cb3-b757-c76d6b9c88a8");
        public static readonly Guid ARGB1555_D3D_DX7_RT = new Guid("35314137-0000-0010-8000-00aa00389b71");
        public static readonly Guid ARGB1555_D3D_DX9_RT = new Guid("35314139-0000-0010-8000-00aa00389b71");
        public static readonly Guid ARGB32 = new Guid("773c9ac0-3274-11d0-b724-00aa006c1a01");
        public static readonly Guid ARGB32_D3D_DX7_RT = new Guid("38384137-0000-0010-8000-00aa00389b71");
        public static readonly Guid ARGB32_D3D_DX9_RT = new Guid("38384139-0000-0010-8000-00aa00389b71");
        public static readonly Guid ARGB4444 = new Guid("6e6415e6-5c24-425f-93cd-80102b3d1cca");
        public static readonly Guid ARGB4444_D3D_DX7_RT = new Guid("34344137-0000-0010-8000-00aa00389b71");
        public static readonly Guid ARGB4444_D3D_DX9_RT = new Guid("34344139-0000-0010-8000-00aa00389b71");
        public static readonly Guid AU = new Guid("e436eb8c-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid AYUV = new Guid("56555941-0000-0010-8000-00aa00389b71");
        public static readonly Guid AnalogVideo_NTSC_M = new Guid("0482dde2-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_B = new Guid("0482dde5-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_D = new Guid("0482dde6-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_G = new Guid("0482dde7-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_H = new Guid("0482dde8-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_I = new Guid("0482dde9-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_M = new Guid("0482ddea-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_N = new Guid("0482ddeb-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_PAL_N_COMBO = new Guid("0482ddec-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_B = new Guid("0482ddf0-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_D = new Guid("0482ddf1-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_G = new Guid("0482ddf2-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_H = new Guid("0482ddf3-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_K = new Guid("0482ddf4-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_K1 = new Guid("0482ddf5-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid AnalogVideo_SECAM_L = new Guid("0482ddf6-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid Asf = new Guid("3db80f90-9412-11d1-aded-0000f8754b99");
        public static readonly Guid AtscSI = new Guid("b3c7397c-d303-414d-b33c-4ed2c9d29733");
        public static readonly Guid Avi = new Guid("e436eb88-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid CFCC = new Guid("43434643-0000-0010-8000-00aa00389b71");
        public static readonly Guid CLJR = new Guid("524a4c43-0000-0010-8000-00aa00389b71");
        public static readonly Guid CLPL = new Guid("4c504c43-0000-0010-8000-00aa00389b71");
        public static readonly Guid CPLA = new Guid("414c5043-0000-0010-8000-00aa00389b71");
        public static readonly Guid DOLBY_AC3_SPDIF = new Guid("00000092-0000-0010-8000-00aa00389b71");
        public static readonly Guid DRM_Audio = new Guid("00000009-0000-0010-8000-00aa00389b71");
        public static readonly Guid DVCS = new Guid("53435644-0000-0010-8000-00aa00389b71");
        public static readonly Guid DVSD = new Guid("44535644-0000-0010-8000-00aa00389b71");
        public static readonly Guid Data708_608 = new Guid("0af414bc-4ed2-445e-9839-8f095568ab3c");
        public static readonly Guid DolbyAC3 = new Guid("e06d802c-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid DssAudio = new Guid("a0af4f82-e163-11d0-bad9-00609744111a");
        public static readonly Guid DssVideo = new Guid("a0af4f81-e163-11d0-bad9-00609744111a");
        public static readonly Guid DtvCcData = new Guid("f52addaa-36f0-43f5-95ea-6d866484262a");
        public static readonly Guid DvbSI = new Guid("e9dd31a3-221d-4adb-8532-9af309c1a408");
        public static readonly Guid H264 = new Guid("34363248-0000-0010-8000-00aa00389b71");
        public static readonly Guid I420 = new Guid("30323449-0000-0010-8000-00aa00389b71");
        public static readonly Guid IA44 = new Guid("34344149-0000-0010-8000-00aa00389b71");
        public static readonly Guid IEEE_FLOAT = new Guid("00000003-0000-0010-8000-00aa00389b71");
        public static readonly Guid IF09 = new Guid("39304649-0000-0010-8000-00aa00389b71");
        public static readonly Guid IJPG = new Guid("47504a49-0000-0010-8000-00aa00389b71");
        public static readonly Guid IMC1 = new Guid("31434d49-0000-0010-8000-00aa00389b71");
        public static readonly Guid IMC2 = new Guid("32434d49-0000-0010-8000-00aa00389b71");
        public static readonly Guid IMC3 = new Guid("33434d49-0000-0010-8000-00aa00389b71");
        public static readonly Guid IMC4 = new Guid("34434d49-0000-0010-8000-00aa00389b71");
        public static readonly Guid IYUV = new Guid("56555949-0000-0010-8000-00aa00389b71");
        public static readonly Guid Line21_BytePair = new Guid("6e8d4a22-310c-11d0-b79a-00aa003767a7");
        public static readonly Guid Line21_GOPPacket = new Guid("6e8d4a23-310c-11d0-b79a-00aa003767a7");
        public static readonly Guid Line21_VBIRawData = new Guid("6e8d4a24-310c-11d0-b79a-00aa003767a7");
        public static readonly Guid MDVF = new Guid("4656444d-0000-0010-8000-00aa00389b71");
        public static readonly Guid MJPG = new Guid("47504a4d-0000-0010-8000-00aa00389b71");
        public static readonly Guid MPEG1Audio = new Guid("e436eb87-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1AudioPayload = new Guid("00000050-0000-0010-8000-00aa00389b71");
        public static readonly Guid MPEG1Packet = new Guid("e436eb80-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1Payload = new Guid("e436eb81-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1System = new Guid("e436eb84-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1SystemStream = new Guid("e436eb84-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1Video = new Guid("e436eb86-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1VideoCD = new Guid("e436eb85-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid Mpeg2Audio = new Guid("e06d802b-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Data = new Guid("c892e55b-252d-42b5-a316-d997e7a5d995");
        public static readonly Guid Mpeg2Program = new Guid("e06d8022-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Transport = new Guid("e06d8023-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2TransportStride = new Guid("138aa9a4-1ee2-4c5b-988e-19abfdbc8a11");
        public static readonly Guid Mpeg2Video = new Guid("e06d8026-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid NV12 = new Guid("3231564e-0000-0010-8000-00aa00389b71");
        public static readonly Guid NV24 = new Guid("3432564e-0000-0010-8000-00aa00389b71");
        public static readonly Guid None = new Guid("e436eb8e-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid Null = new Guid("00000000-0000-0000-0000-000000000000");
        public static readonly Guid Overlay = new Guid("e436eb7f-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid PCM = new Guid("00000001-0000-0010-8000-00aa00389b71");
        public static readonly Guid PCMAudio_Obsolete = new Guid("e436eb8a-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid PLUM = new Guid("6d756c50-0000-0010-8000-00aa00389b71");
        public static readonly Guid QTJpeg = new Guid("6765706a-0000-0010-8000-00aa00389b71");
        public static readonly Guid QTMovie = new Guid("e436eb89-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid QTRle = new Guid("20656c72-0000-0010-8000-00aa00389b71");
        public static readonly Guid QTRpza = new Guid("617a7072-0000-0010-8000-00aa00389b71");
        public static readonly Guid QTSmc = new Guid("20636d73-0000-0010-8000-00aa00389b71");
        public static readonly Guid RAW_SPORT = new Guid("00000240-0000-0010-8000-00aa00389b71");
        public static readonly Guid RGB1 = new Guid("e436eb78-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB16_D3D_DX7_RT = new Guid("36315237-0000-0010-8000-00aa00389b71");
        public static readonly Guid RGB16_D3D_DX9_RT = new Guid("36315239-0000-0010-8000-00aa00389b71");
        public static readonly Guid RGB24 = new Guid("e436eb7d-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB32 = new Guid("e436eb7e-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB32_D3D_DX7_RT = new Guid("32335237-0000-0010-8000-00aa00389b71");
        public static readonly Guid RGB32_D3D_DX9_RT = new Guid("32335239-0000-0010-8000-00aa00389b71");
        public static readonly Guid RGB4 = new Guid("e436eb79-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB555 = new Guid("e436eb7c-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB565 = new Guid("e436eb7b-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB8 = new Guid("e436eb7a-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid S340 = new Guid("30343353-0000-0010-8000-00aa00389b71");
        public static readonly Guid S342 = new Guid("32343353-0000-0010-8000-00aa00389b71");
        public static readonly Guid SPDIF_TAG_241h = new Guid("00000241-0000-0010-8000-00aa00389b71");
        public static readonly Guid TELETEXT = new Guid("f72a76e3-eb0a-11d0-ace4-0000c0cc16ba");
        public static readonly Guid TVMJ = new Guid("4a4d5654-0000-0010-8000-00aa00389b71");
        public static readonly Guid UYVY = new Guid("59565955-0000-0010-8000-00aa00389b71");
        public static readonly Guid VPS = new Guid("a1b3f620-9792-4d8d-81a4-86af25772090");
        public static readonly Guid VPVBI = new Guid("5a9b6a41-1a22-11d1-bad9-00609744111a");
        public static readonly Guid VPVideo = new Guid("5a9b6a40-1a22-11d1-bad9-00609744111a");
        public static readonly Guid VideoImage = new Guid("1d4a45f2-e5f6-4b44-8388-f0ae5c0e0c37");
        public static readonly Guid WAKE = new Guid("454b4157-0000-0010-8000-00aa00389b71");
        public static readonly Guid WAVE = new Guid("e436eb8b-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid WSS = new Guid("2791d576-8e7a-466f-9e90-5d3f3083738b");
        public static readonly Guid WebStream = new Guid("776257d4-c627-41cb-8f81-7ac7ff1c40cc");
        public static readonly Guid Y211 = new Guid("31313259-0000-0010-8000-00aa00389b71");
        public static readonly Guid Y411 = new Guid("31313459-0000-0010-8000-00aa00389b71");
        public static readonly Guid Y41P = new Guid("50313459-0000-0010-8000-00aa00389b71");
        public static readonly Guid YUY2 = new Guid("32595559-0000-0010-8000-00aa00389b71");
        public static readonly Guid YUYV = new Guid("56595559-0000-0010-8000-00aa00389b71");
        public static readonly Guid YV12 = new Guid("32315659-0000-0010-8000-00aa00389b71");
        public static readonly Guid YVU9 = new Guid("39555659-0000-0010-8000-00aa00389b71");
        public static readonly Guid YVYU = new Guid("55595659-0000-0010-8000-00aa00389b71");
        public static readonly Guid dv25 = new Guid("35327664-0000-0010-8000-00aa00389b71");
        public static readonly Guid dv50 = new Guid("30357664-0000-0010-8000-00aa00389b71");
        public static readonly Guid dvh1 = new Guid("31687664-0000-0010-8000-00aa00389b71");
        public static readonly Guid dvhd = new Guid("64687664-0000-0010-8000-00aa00389b71");
        public static readonly Guid dvsl = new Guid("6c737664-0000-0010-8000-00aa00389b71");
    }

    public static class FormatType
    {
        public static readonly Guid AnalogVideo = new Guid("0482dde0-7817-11cf-8a03-00aa006ecb65");
        public static readonly Guid DolbyAC3 = new Guid("e06d80e4-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid DvInfo = new Guid("05589f84-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid Mpeg2Audio = new Guid("e06d80e5-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Video = new Guid("e06d80e3-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid MpegStreams = new Guid("05589f83-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid MpegVideo = new Guid("05589f82-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid None = new Guid("0f6417d6-c318-11d0-a43f-00a0c9223196");
        public static readonly Guid Null = new Guid("00000000-0000-0000-0000-000000000000");
        public static readonly Guid VideoInfo = new Guid("05589f80-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid VideoInfo2 = new Guid("f72a76a0-eb0a-11d0-ace4-0000c0cc16ba");
        public static readonly Guid WSS525 = new Guid("c7ecf04d-4582-4869-9abb-bfb523b62edf");
        public static readonly Guid WaveEx = new Guid("05589f81-c356-11ce-bf01-00aa0055595a");
    }

    public static class FilterCategory
    {
        public static readonly Guid AMKSCrossbar = new Guid("a799a801-a46d-11d0-a18c-00a02401dcd4");
        public static readonly Guid VideoInputDevice = new Guid("860bb310-5d01-11d0-bd3b-00a0c911ce86");
        public static readonly Guid LegacyAmFilterCategory = new Guid("083863f1-70de-11d0-bd40-00a0c911ce86");
    }
}
