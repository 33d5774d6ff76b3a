/*
 * Wraps a native capture-board library, mid2250.dll, through P/Invoke declarations and exposes a
 * small instance API for a single board. Init checks that at least one board is present, opens the
 * library and applies fixed display settings to board m_iBoardNum. StartLiveVideo, StopLiveVideo,
 * GrabPicture and InputChannel then act on that board. Close stops recording and streaming before
 * closing the library. Each native call returns an int that is compared with ERRCONST.SUCCESS, and
 * the latest code is kept in the shared field result.
 */
using System;
using System.Runtime.InteropServices;
using TORLATIX.Basics;

namespace TORLATIX.Multimedia.Video
{
	/// <summary>
	/// Holds the native entry points, their enums and constants, and per-instance state for one
	/// board. Init must succeed before the other instance methods have an open library to talk to.
	/// </summary>
	public class MobileCap
	{
        /// <summary>
        /// Return codes of the native calls: zero is success and every failure is negative. SUCCESS
        /// and ERR_NONE share the value 0, so a zero return compares equal to either.
        /// </summary>
        public enum ERRCONST
        {
            SUCCESS = 0,

            ERR_NONE = 0,
            ERR_UNSPECIFIED = -1,
            ERR_CAPTURING = -2,
            ERR_NOTCAPTURING = -3,
            ERR_RUNNING = -4,
            ERR_SNAPSHOT = -5,
            ERR_INVALIDFILE = -6,
            ERR_DIRECTX = -7,
            ERR_NODEVICE = -8,
            ERR_NOTINITIALIZED = -9,
            ERR_INVALIDMODE = -10,
            ERR_NOMEM = -11,
            ERR_INVALIDPARAM = -12,
            ERR_INVALIDUSERDATA = -13,
            ERR_NONEWDATA = -14,
            ERR_PAUSERESUME_MUX = -15
        }

        /// <summary>
        /// Sequential layout with ANSI strings mirrors the native struct field by field. szFilePath
        /// is a fixed inline buffer of 260 characters, read back as a string up to its first null.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet=CharSet.Ansi)]
        public struct MID2250STATUS
        {
            public uint iFileSize;       //Current file size on disk
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
            public string szFilePath;     //Full path and filename of current recording
            public int bIsRecording;    //Boolean value, 0 if false, 1 if true
            public int bIsPlaying;      //Boolean value, 0 if false, 1 if true
        }

        /// <summary>
        /// The numeric values are passed straight to the native side, so each member must keep the
        /// number shown here.
        /// </summary>
        public enum MID2250_OPMODE
        {
	        MID2250_OPMODE_NORMAL = 0,
	        MID2250_OPMODE_MJPEG_CAPTURE = 1,
	        MID2250_OPMODE_MPEGONLY_CAPTURE = 2,
	        MID2250_OPMODE_SAMPLEGRAB = 3
        };

        public enum MID2250_ENCODING
        {
	        MID2250_ENCODE_MPEG1 = 0,
	        MID2250_ENCODE_MPEG2 = 1,
	        MID2250_ENCODE_MPEG4 = 2,
	        MID2250_ENCODE_MOTIONJPEG = 3,
            /// <summary>
            /// The value jumps from 3 to 9, so casting a loop counter or an arbitrary int to this
            /// enum can produce unnamed values.
            /// </summary>
            MID2250_ENCODE_MPEG4DIVX = 9,
        };

        public enum MID2250_SOURCE {
	        MID2250_SOURCE_COMPOSITE_0 = 0,
	        MID2250_SOURCE_SVIDEO_0 = 1,
	        /// <summary>
	        /// Unlike the two members before it, this one equals the count of those inputs rather
	        /// than naming a third.
	        /// </summary>
	        MID2250_SOURCE_NUM = 2
        };

        /// <summary>
        /// Numbering starts at 1, so default(MID2250_VIDSYS), which is 0, is not a named member.
        /// </summary>
        public enum MID2250_VIDSYS {
	        MID2250_VIDSYS_PAL = 1,
	        MID2250_VIDSYS_NTSC = 2
        };

        public enum MID2250_REC
        {
	        MID2250_REC_MUX = 0,
	        MID2250_REC_VIDEOONLY = 1,
	        MID2250_REC_VIDEOONLY2 = 2,
	        MID2250_REC_SPLIT1 = 3,
	        MID2250_REC_SPLIT2 = 4,
	        MID2250_REC_SPLIT3 = 5,
	        MID2250_REC_SPLIT4 = 6,
	        MID2250_REC_AES = 7,
	        MID2250_REC_AUDIOWAVE = 8,
	        MID2250_REC_PES = 9
        };

        public enum MID2250_ASPECT_MODE
        {
	        MID2250_ASPECT_NONE = 0,
	        MID2250_ASPECT_CONST = 1
        };

        public enum MID2250_AUDIO_INPUT
        {
	        MID2250_AUDIO_LINE = 0,
	        MID2250_AUDIO_MIC = 1
        };

        public enum MID2250_SEQMODE
        {
	        MID2250_SEQMODE_IFRAMESONLY = 0,
	        MID2250_SEQMODE_DEFAULT = 1,
	        MID2250_SEQMODE_IPFRAMESONLY = 2
        };

        /// <summary>
        /// Only the enum is declared here; no member of this class passes a resolution value to the
        /// driver.
        /// </summary>
        public enum MIDSRAY_RES
        {
	        MIDSRAY_RES_D1 = 0,
	        MIDSRAY_RES_SIF = 1,
	        MIDSRAY_RES_CIF = 2,
	        MIDSRAY_RES_VGA = 3,
	        MIDSRAY_RES_QCIF = 4
        };

        /// <summary>
        /// Each level constant is a single distinct bit, 1, 2, 4 and 8, so no two overlap when
        /// tested with a bitwise AND.
        /// </summary>
        public const int MID2250_LEVEL_CONTRAST =       0x01;
        public const int MID2250_LEVEL_BRIGHTNESS =     0x02;
        public const int MID2250_LEVEL_SATURATION =     0x04;
        public const int MID2250_LEVEL_HUE =            0x08;

        /// <summary>
        /// The file-type constants are also single bits; GrabPicture passes only the JPEG bit.
        /// </summary>
        public const int MID2250_FILE_JPEG =        0x01;		
        public const int MID2250_FILE_BMP =         0x02;	
        public const int MID2250_FILE_PPM =         0x04;


		/// <summary>
		/// Each import binds to the export named in EntryPoint. With no CharSet given, string and
		/// char parameters are marshaled as ANSI, and bool parameters as 4-byte Win32 BOOL values.
		/// </summary>
		[DllImport ("mid2250.dll", EntryPoint="SN_Open")] 
		public static extern int SN_Open();
		[DllImport ("mid2250.dll", EntryPoint="SN_Close")] 
		public static extern int SN_Close();
		[DllImport ("mid2250.dll", EntryPoint="SN_SetOpMode")] 
		public static extern int SN_SetOpMode(MobileCap.MID2250_OPMODE mode, int board);
        [DllImport ("mid2250.dll", EntryPoint="SN_SetSource")] 
		public static extern int SN_SetSource(MobileCap.MID2250_SOURCE input, int board); 
        [DllImport ("mid2250.dll", EntryPoint="SN_GetSource")] 
		public static extern int SN_GetSource(out MobileCap.MID2250_SOURCE pSource, int board);
        [DllImport ("mid2250.dll", EntryPoint="SN_SetVidSys")] 
		public static extern int SN_SetVidSys(MobileCap.MID2250_VIDSYS vidsys, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetVidSys")] 
		public static extern int SN_GetVidSys(ref MobileCap.MID2250_VIDSYS vidsys, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetEncodeType")] 
		public static extern int SN_SetEncodeType(MobileCap.MID2250_ENCODING encodeType, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetEncodeType")] 
		public static extern int SN_GetEncodeType(int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetBitrate")] 
		public static extern int SN_SetBitrate(int bitrate, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetBitrate")] 
		public static extern int SN_GetBitrate(int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_GetStatus")]
        public static extern int SN_GetStatus(out MobileCap.MID2250STATUS status, int boardnum);
		[DllImport ("mid2250.dll", EntryPoint="SN_StartStream")] 
		public static extern int SN_StartStream(int aLayerCount);
        [DllImport("mid2250.dll", EntryPoint = "SN_StopStream")]
        public static extern int SN_StopStream(int aLayerCount);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetRecordMode")] 
		public static extern int SN_SetRecordMode(MobileCap.MID2250_REC recMode, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetRecordMode")] 
		public static extern int SN_GetRecordMode(out MobileCap.MID2250_REC recMode, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_StartRecord")] 
		public static extern int SN_StartRecord(string filename, int size, int breakrec, int boardnum);
		[DllImport ("mid2250.dll", EntryPoint="SN_PauseRecord")] 
		public static extern int SN_PauseRecord(int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_ResumeRecord")] 
		public static extern int SN_ResumeRecord(int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_StopRecord")] 
		public static extern int SN_StopRecord(int boardnum);
        [DllImport("mid2250.dll", EntryPoint = "SN_SnapshotToFile")]
        public static extern int SN_SnapshotToFile(string szFilename, int filetype, int qual, int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_PlaybackVideo")]
        public static extern int SN_PlaybackVideo(string filename_plus_path);
        [DllImport("mid2250.dll", EntryPoint = "SN_StopPlayback")]
        public static extern int SN_StopPlayback();
        [DllImport("mid2250.dll", EntryPoint = "SN_PausePlayback")]
        public static extern int SN_PausePlayback(bool bPause);
		[DllImport ("mid2250.dll", EntryPoint="SN_PlaybackSetRate")] 
		public static extern int SN_PlaybackSetRate(double drate);
        [DllImport("mid2250.dll", EntryPoint = "SN_PlaybackSetSeekPosition")]
        public static extern int SN_PlaybackSetSeekPosition(int percent, int range);
        [DllImport("mid2250.dll", EntryPoint = "SN_PlaybackGetSeekPosition")]
        public static extern int SN_PlaybackGetSeekPosition(int range);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetLevels")] 
		public static extern int SN_SetLevels(int param, char value, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetAudioInput")] 
		public static extern int SN_SetAudioInput(MobileCap.MID2250_AUDIO_INPUT audio, int micBoost, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetMute")] 
		public static extern int SN_SetMute(bool bMute, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetMute")] 
		public static extern int SN_GetMute(ref bool bMute, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetVidSize")] 
		public static extern int SN_SetVidSize(int iVidSize, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetVidSize")] 
		public static extern int SN_GetVidSize(ref int iVidSize, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetRenderVideo")] 
		public static extern int SN_SetRenderVideo(bool bDisplayVideo, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetRenderVideo")] 
		public static extern int SN_GetRenderVideo(ref bool bDisplayVideo, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetAspectRatio")] 
		public static extern int SN_SetAspectRatio(MobileCap.MID2250_ASPECT_MODE mode, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_DisplayChange")] 
		public static extern int SN_DisplayChange(int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetPlaybackWindow")] 
		public static extern int SN_SetPlaybackWindow(IntPtr hwnd, bool reserved);
		/// <summary>
		/// hwnd is the window handle that Init passes through for the board's video output.
		/// </summary>
		[DllImport ("mid2250.dll", EntryPoint="SN_SetBoardWindow")] 
		public extern static int SN_SetBoardWindow(IntPtr hwnd, int bresize, int boardnum);
        [DllImport("mid2250.dll", EntryPoint = "SN_SetRemoveMsg")]
        public extern static int SN_SetRemoveMsg(IntPtr messageHwnd, int removeMsg, int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_TestDeviceRemoval")]
        public static extern int SN_TestDeviceRemoval(int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_SetVideoPosition")]
        public static extern int SN_SetVideoPosition(int xpos, int ypos, int xsize, int ysize, int left_clip, int top_clip, int right_clip, int bottom_clip, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetNumBoards")] 
        public static extern int SN_GetNumBoards(ref int pNumBoards);
		[DllImport ("mid2250.dll", EntryPoint="SN_SetMpegSequence")] 
		public static extern int SN_SetMpegSequence(MobileCap.MID2250_SEQMODE seqMode, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_GetMpegSequence")] 
		public static extern int SN_GetMpegSequence(ref MobileCap.MID2250_SEQMODE seqMode, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_EnableSnapshots")] 
		public static extern int SN_EnableSnapshots(bool bOnOff, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_SnapshotStreamDecoding")] 
		public static extern int SN_SnapshotStreamDecoding(bool bOnOff, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_AVSync")] 
		public static extern int SN_AVSync(bool bOnOff, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_ChangeFFMerit")] 
		public static extern int SN_ChangeFFMerit(int unused);
        [DllImport("mid2250.dll", EntryPoint = "SN_SetDVDCompliant")]
        public static extern int SN_SetDVDCompliant(bool bDVDCompliant, int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_StopPreview")]
        public static extern int SN_StopPreview(int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_StartPreview")]
        public static extern int SN_StartPreview(int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_SetFrameFilter")]
        public static extern int SN_SetFrameFilter(int filter, int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_ShiftWin")]
        public static extern int SN_ShiftWin(int h, int v, int board);
        [DllImport("mid2250.dll", EntryPoint = "SN_SetFPS")]
        public static extern int SN_SetFPS(int fps, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_LowLatency")] 
		public static extern int SN_LowLatency(bool bON, int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_OpenBoard")] 
		public static extern int SN_OpenBoard(int board);
		[DllImport ("mid2250.dll", EntryPoint="SN_CloseBoard")] 
		public static extern int SN_CloseBoard(int board);

        /// <summary>
        /// Last native return code, overwritten by every call in this class, so it reflects only
        /// the most recent call.
        /// </summary>
        int result = 0;
        /// <summary>
        /// Board index passed to every per-board call. It starts at 0, the first board, and no
        /// method in this class changes it.
        /// </summary>
        int m_iBoardNum = 0;
        bool m_bInitialized = false;
        bool m_bLiveVideo = false;
        bool m_bRecording = false;
		public MobileCap()
		{
		}

        /// <summary>
        /// Returns ErrUnspecified if no board is found or the library fails to open. Otherwise it
        /// applies the display settings and returns NoError.
        /// </summary>
        public eMMRetCode Init(System.IntPtr hwnd)
        {
            int iNumBoards = 0;
            
            // Counting boards happens before SN_Open, so a machine with no board never opens the
            // library.
            result = MobileCap.SN_GetNumBoards(ref iNumBoards);
            if (result != (int)MobileCap.ERRCONST.SUCCESS || iNumBoards == 0)
            {
                return eMMRetCode.ErrUnspecified;
            }

            result = MobileCap.SN_Open();
            if (result != (int)MobileCap.ERRCONST.SUCCESS)
            {
                return eMMRetCode.ErrUnspecified;
            }

            // These four return codes are not compared with SUCCESS; only the last one remains in
            // result, and none of them changes Init's return value. Video size is set to 0 and the
            // video system is fixed to PAL.
            result = MobileCap.SN_SetAspectRatio(MobileCap.MID2250_ASPECT_MODE.MID2250_ASPECT_CONST, this.m_iBoardNum);
            result = MobileCap.SN_SetBoardWindow(hwnd, 0, this.m_iBoardNum);
            result = MobileCap.SN_SetVidSize(0, this.m_iBoardNum);
            result = MobileCap.SN_SetVidSys(MobileCap.MID2250_VIDSYS.MID2250_VIDSYS_PAL, this.m_iBoardNum);
            this.m_bInitialized = true;

            return eMMRetCode.NoError;
        }

        /// <summary>
        /// The order is recording, then streaming, then the library. All return codes are ignored
        /// and every flag is cleared even if a stop call fails.
        /// </summary>
        public void Close()
        {
            result = MobileCap.SN_StopRecord(m_iBoardNum);
            m_bRecording = false;
            result = MobileCap.SN_StopStream(m_iBoardNum);
            m_bLiveVideo = false;
            result = MobileCap.SN_Close();
            m_bInitialized = false;
        }

        public eMMRetCode StartLiveVideo()
        {
            // If the stream fails to start, m_bLiveVideo stays false and the aspect mode is not
            // reapplied.
            result = MobileCap.SN_StartStream(this.m_iBoardNum);
            if (result != (int)MobileCap.ERRCONST.SUCCESS)
            {
                return eMMRetCode.ErrUnspecified;			
            }
            // The constant aspect mode is set again after the stream starts. Its return code does
            // not affect the result.
            result = MobileCap.SN_SetAspectRatio(MobileCap.MID2250_ASPECT_MODE.MID2250_ASPECT_CONST, this.m_iBoardNum);
            this.m_bLiveVideo = true;

            return eMMRetCode.NoError;
        }

        public eMMRetCode StopLiveVideo()
        {
            // On failure m_bLiveVideo keeps its previous value.
            result = MobileCap.SN_StopStream(m_iBoardNum);
            if (result != (int)MobileCap.ERRCONST.SUCCESS)
            {
                return eMMRetCode.ErrUnspecified;
            }
            this.m_bLiveVideo = false;

            return eMMRetCode.NoError;
        }

        /// <summary>
        /// A fixed width-to-height ratio that is not read from the board. For example, a
        /// 400-pixel-high area gives 400 × 1.25 = 500 pixels of width.
        /// </summary>
        public double AspectRatio
        {
            get
            {
                return (double)1.25;	// width/height
            }
        }

        public eMMRetCode GrabPicture(string Filename)
        {
            // Saves a JPEG with quality 0x64, which is 100, to the given path. Any nonzero driver
            // code is reported only as ErrUnspecified.
            result = MobileCap.SN_SnapshotToFile(Filename, (int)MobileCap.MID2250_FILE_JPEG, 0x64, this.m_iBoardNum);
            if (result != (int)MobileCap.ERRCONST.SUCCESS)
            {
                return eMMRetCode.ErrUnspecified;
            }

            return eMMRetCode.NoError;
        }

        public string[] GetInputChannels()
        {
            // These names are the exact strings the InputChannel setter accepts. Index 0 matches
            // MID2250_SOURCE_COMPOSITE_0 (0) and index 1 matches MID2250_SOURCE_SVIDEO_0 (1).
            string[] sChannels = new string[2];
            sChannels[0]="Composite";
            sChannels[1]="S-Video";
            return sChannels;			
        }

        /// <summary>
        /// Name of the last input the driver accepted. It is empty until a set succeeds.
        /// </summary>
        private string m_sInputChannel = "";
        /// <summary>
        /// The getter returns the cached name without asking the driver. The setter compares names
        /// with the case-sensitive string ==, so "composite" or null falls through to the refusal
        /// branch.
        /// </summary>
        public string InputChannel 
        {
            get
            {
                return this.m_sInputChannel;
            }
            set
            {
                if( value == "Composite" )
                    result = MobileCap.SN_SetSource(MobileCap.MID2250_SOURCE.MID2250_SOURCE_COMPOSITE_0, this.m_iBoardNum);
                else if( value == "S-Video" )
                    result = MobileCap.SN_SetSource(MobileCap.MID2250_SOURCE.MID2250_SOURCE_SVIDEO_0, this.m_iBoardNum);
                // Any other name is refused without a driver call, so it is never stored.
                else
                    result = (int)MobileCap.ERRCONST.ERR_INVALIDPARAM;
                // A name is stored only when the driver returns SUCCESS. After a failed
                // SN_SetSource the previous name stays in place.
                if( result == (int)MobileCap.ERRCONST.SUCCESS )
                    this.m_sInputChannel = value;
            }
        }
    }
}
