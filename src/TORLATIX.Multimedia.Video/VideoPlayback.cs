/*
 * Wraps an external media player control, loaded from a DLL at run time, behind a COM-visible
 * interface that takes numeric function IDs and string parameters. Each request becomes a read or
 * write of one player parameter, addressed by a GUID from a table the constructor fills. Init,
 * reached through ExecuteFunction, loads the control, gets its configuration object and registers
 * a notification callback. Until Init succeeds, the other functions are refused and the getters
 * return null. Playback rates below 0.05 never reach the player: the player is paused and the
 * position is advanced by hand on each graph notification, with ExecuteFunction, SetValue,
 * GetValue and the callback sharing m_bManualPlaying and m_dPlaybackRate. A handler for the
 * application domain's assembly-resolve event finds the player's managed assembly by searching the
 * file system.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Reflection;
using TORLATIX.DebugUtilities;
using TORLATIX.Basics;
using Garleza;

namespace TORLATIX.Multimedia.Video
{
	/// <summary>
	/// Implementiert die Garleza Player Komponente (ILiveMedia)
	/// </summary>
	[Guid("9C6467DA-B038-4466-A300-5194C1289EA9")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces(typeof(TORLATIX.Multimedia.Video.IVideoPlaybackEvents))]
	[ComVisible(true)]
	public class VideoPlayback : IVideoPlayback
	{
		#region Constants, structures, enums
		private const string csClassName					= "VideoPlayback";
		private const string csGarlezaPlayer				= "mpegplayer.dll";
		private const string csGarlezaAssembly				= "ConfigClasses";
		private const string csTORLATIXBasicsAssembly			= "TORLATIX.Basics";
		private const string csGarlezaSubDir				= "garleza";
		/// <summary>
		/// Rates below this value are emulated by manual stepping. For example, a rate of 0.02
		/// pauses the player and moves the position from the callback, while 0.05 and above go
		/// straight to the player.
		/// </summary>
		private const double cdManualPlaybackThreshold		= 0.05;
		private const ePlayMode PlayMode					= ePlayMode.Sync;


		/// <summary>
		/// Garleza param guids
		/// </summary>
		private enum ParamID
		{
			/// <summary>
			/// These values index m_ClsID directly, so they must stay contiguous from 0 and below
			/// the array length of 32 that GetParam and SetParam check against.
			/// </summary>
			InputString 		= 0,
			Run					= 1,
			Pause				= 2,
			Stop				= 3,
			Position			= 4,
			Duration			= 5,
			AudioVolume			= 6,
			GrabToFile			= 7,
			GrabToFileMode		= 8,
			GrabToFileFormat	= 9,
			ShowGraph			= 10,
			PlaybackRate		= 11,
			AvailableAudio		= 12,
			ParentWindow		= 13,
			UpdateVideoPos		= 14,
			UpdateVideoSize		= 15,
			VideoDecoderName	= 16,
			AudioDecoderName	= 17,
			Video_Width			= 18,
			Video_Height		= 19,
			Video_AspectX		= 20,
			Video_AspectY		= 21,
			Brightness			= 22,
			Contrast			= 23,
			Gamma				= 24,
			Saturation			= 25,
			Hue					= 26,
			ShowGraphEvent		= 27,
			GraphState			= 28,
			FiltersCount		= 29,
			FilterGuid			= 30,
			Unlock				= 31
		}

		/// <summary>
		/// Event codes that arrive as the value of a ShowGraphEvent notification. The callback
		/// reacts only to these three.
		/// </summary>
		private enum GraphEventEx	: int
		{
			Completed		= 1,
			Idle			= 32772,
			StateChanged	= 32773
		}

		private enum GrabMode		: int
		{
			/// <summary>
			/// Init selects the decoder mode, and GrabPicture switches to the renderer mode before
			/// each grab.
			/// </summary>
			GRABMODE_VideoRenderer,
			GRABMODE_VideoDecoder
		}

		private enum GrabImageFormat : int
		{ 
			/// <summary>
			/// GrabPicture picks the format from the target file's extension: ".bmp" selects bmp,
			/// and any other extension selects jpg.
			/// </summary>
			GrabImageFormat_bmp,
			GrabImageFormat_jpg
		}
		private enum ePlayMode		: int
		{
			Async,
			Sync
		}



		/// <summary>
		/// Function IDs
		/// </summary>
		[ComVisible(true)]
		[Guid("ADC9B7AC-E21A-445a-8F7D-BFC3CEC997BA")]
		public enum eVPFuncID : int
		{
			/// <summary>
			/// Values below 1000 are handled by ExecuteFunction, the 1000 range by SetValue and the
			/// 2000 range by GetValue. The two test IDs go through ExecuteFunction.
			/// </summary>
			NoFunction						= 0,
			Init							= 1,
			UnInit							= 2,
			Unlock							= 3,
			OpenMediaFile					= 4,
			CloseMediaFile					= 5,
			OutputWindow					= 6,
			Run								= 7,
			Pause							= 8,
			Stop							= 9,
			UpdateVideoSize					= 10,
			UpdateVideoPos					= 11,
			ShowGraph						= 12,
			ShowPropertiesDlg				= 13,
			GrabPicture						= 14,

			SetLBrightness					= 1000,
			SetLSaturation					= 1001,
			SetLHue							= 1002,
			SetDGamma						= 1003,
			SetLContrast					= 1004,
			SetLVolume						= 1005,
			SetDPlaybackRate				= 1006,
			SetDAspectX						= 1007,
			SetDAspectY						= 1008,
			SetDStreamPos					= 1009,

			GetLBrightness					= 2000,
			GetLSaturation					= 2001,
			GetLHue							= 2002,
			GetDGamma						= 2003,
			GetLContrast					= 2004,
			GetLVolume						= 2005,
			GetDPlaybackRate				= 2006,
			GetDAspectX						= 2007,
			GetDAspectY						= 2008,
			GetDDefaultAspectX				= 2009,
			GetDDefaultAspectY				= 2010,
			GetDStreamPos					= 2011,
			GetLVideoWidth					= 2012,
			GetLVideoHeight					= 2013,
			GetDStreamDuration				= 2014,
			GetAAudioDecoderName			= 2015,
			GetAVideoDecodername			= 2016,
			GetAFilename					= 2017,
			GetLGraphState					= 2018,
			GetBIsInitialized				= 2019,
			GetBIsStreamLoaded				= 2020,

			FTest1							= 10001,
			FTest2							= 10002
		}


		[Guid("19E9D752-29EE-4410-BB2A-BBD473BECF9A")]
		[ComVisible(true)]
		public enum eVPGraphState		: int
		{
			/// <summary>
			/// The callback casts the player's raw graph state integer into this enum, and
			/// GetLGraphState reports RUNNING while manual stepping is active.
			/// </summary>
			STOPPED				= 0,
			PAUSED				= 1,
			RUNNING				= 2,
			PAUSEDNOTPUSHING	= 16    /*0x00000010*/,
			INTERMEDIATE		= 32    /*0x00000020*/,
			NONE				= 48    /*0x00000010 | 0x00000020*/,
			ERROR				= 64    /*0x00000040*/ 
		}

		private enum eDebugFlags		: uint
		{
			/// <summary>
			/// When this bit is set in the class-specific module flags read by Init, the callback
			/// logs state changes and completion.
			/// </summary>
			GraphState		= 1
		}
		
		#endregion

		#region Events
		/// <summary>
		/// Raised for StateChanged and Completed notifications, and by Pause when manual stepping
		/// ends.
		/// </summary>
		public event StateChangeEvent StateChange;
		/// <summary>
		/// Raised for Idle notifications with the current position, clamped to the stream duration
		/// stored by OpenFile.
		/// </summary>
		public event IdleEvent Idle;
		#endregion

		#region Private variables
		/// <summary>
		/// One GUID per ParamID, filled in the constructor and passed by ref to every parameter
		/// read and write on the player configuration.
		/// </summary>
		private Guid[] m_ClsID										= new Guid[32];
		private Garleza.AXPlayerControl m_oPlayerCtrl				= null;
		private Garleza.ModuleConfig m_oPlayerConfig				= null;
		private Garleza.ModuleCallbackNotify m_oCallback			= null;
		private bool m_bIsInitialized								= false;
		private bool m_bVideoIsLoaded								= false;
		private string m_sPathFileName								= "";
		/// <summary>
		/// Captured by OpenFile right after the stream is paused, and returned unchanged by
		/// GetDDefaultAspectX and GetDDefaultAspectY.
		/// </summary>
		private double m_dDefAspectX								= 0.0f;
		private double m_dDefAspectY								= 0.0f;
		/// <summary>
		/// Duration read by OpenFile. The callback uses it as the upper bound for the position it
		/// reports in the Idle event.
		/// </summary>
		private double m_dStreamDuration							= 0;
		/// <summary>
		/// Starts with all bits set, so every message gated by these flags passes until Init
		/// replaces the value with the module flags.
		/// </summary>
		private DebugOutput.DebMsgTypes m_lDebugflags				= unchecked((DebugOutput.DebMsgTypes)0xffffffff);
		private eDebugFlags m_lDebugflagsCls						= 0;
		/// <summary>
		/// Set by PresetGarlezaPath or by the second Init parameter, and overwritten with the
		/// directory SearchAssembly finds. It is passed to the search as its preferred path.
		/// </summary>
		private string m_sPathToGarleza = "";

		//SLOW_DOWN:suport for playback rates less than 0.05
		private bool m_bManualPlaying								= false;
		/// <summary>
		/// The rate last requested through SetValue, stored even when it is below the threshold and
		/// never sent to the player. OpenFile resets it to 1, and m_bManualPlaying above marks
		/// whether manual stepping is active.
		/// </summary>
		private double m_dPlaybackRate								= 1.0f;
		/// <summary>
		/// Tick count of the last manual step, masked to a non-negative value. The callback
		/// measures the elapsed time since this step.
		/// </summary>
		private int m_iLastManualPosTime							= 0;
		#endregion
		#region Constructor/Destructor
		public VideoPlayback()
		{
			// Each slot is indexed by its ParamID, so an entry and its enum member have to be
			// changed together.
			m_ClsID[(int)ParamID.InputString]		= new Guid("0E53E8E4-F558-48e7-921D-106205BDF7D5");
			m_ClsID[(int)ParamID.Run]				= new Guid("D6F1D09A-D007-4429-84EC-8DA34396CE06");
			m_ClsID[(int)ParamID.Pause]				= new Guid("A7690E5D-EA5A-4389-A459-8D97F71754DB");
			m_ClsID[(int)ParamID.Stop]				= new Guid("D9C285C8-6075-4f4d-889C-3BBDF646551B");
			m_ClsID[(int)ParamID.Position]			= new Guid("45F592ED-DEAF-46ae-9A8B-FBCC21341DA9");
			m_ClsID[(int)ParamID.Duration]			= new Guid("D6D78DD7-0CA9-45fc-AAED-DEC49E9CD603");
			m_ClsID[(int)ParamID.AudioVolume]		= new Guid("B770D577-3DFA-44ba-8D65-B66DDE7737EE");
			m_ClsID[(int)ParamID.GrabToFile]		= new Guid("B419AE93-B76D-400d-A744-C546DA5F33EC");
			m_ClsID[(int)ParamID.GrabToFileMode]	= new Guid("6417BB26-18B8-4318-9783-A081CBF01D09");
			m_ClsID[(int)ParamID.GrabToFileFormat]	= new Guid("C1E87419-6136-438d-8F2C-4AC78A360469");
			m_ClsID[(int)ParamID.ShowGraph]			= new Guid("B517512C-10EF-4a15-B09D-9B0A1EE4B3AA");
			m_ClsID[(int)ParamID.PlaybackRate]		= new Guid("B5D52232-DBDD-4aa6-98D7-FDB9202617E1");
			m_ClsID[(int)ParamID.AvailableAudio]	= new Guid("880DEEA9-6453-46c9-8D6E-6BBBD4E21509");
			m_ClsID[(int)ParamID.ParentWindow]		= new Guid("E1ED126E-767A-4b41-A252-B8B064945DA4");
			m_ClsID[(int)ParamID.UpdateVideoPos]	= new Guid("7BB8098F-A205-4d33-B525-21EA9B63B418");
			m_ClsID[(int)ParamID.UpdateVideoSize]	= new Guid("18A98085-3107-4115-9089-3128C832F72A");
			m_ClsID[(int)ParamID.VideoDecoderName]	= new Guid("79DCC8C6-087C-4fd1-82D1-01A9FF1CC604");
			m_ClsID[(int)ParamID.AudioDecoderName]	= new Guid("3E6BEE64-11CA-4577-A4B4-56DCD97D484D");
			m_ClsID[(int)ParamID.Video_Width]		= new Guid("1071C63E-7CCA-4d2c-A46E-D0ADA3B22C91");
			m_ClsID[(int)ParamID.Video_Height]		= new Guid("BEB1FB46-3A1C-4402-8B84-3134ED3AAED4");
			m_ClsID[(int)ParamID.Video_AspectX]		= new Guid("9387FFBD-80D1-45b0-8CEB-5A07FCAB504D");
			m_ClsID[(int)ParamID.Video_AspectY]		= new Guid("55B0C94E-EF60-4e70-8221-1BA9864766FB");
			m_ClsID[(int)ParamID.Brightness]		= new Guid("6DEEF5AD-09BD-4097-B3B7-AF7440FCE507");
			m_ClsID[(int)ParamID.Contrast]			= new Guid("EAA26ED6-01FD-487c-8870-1C786EF0A6BA");
			m_ClsID[(int)ParamID.Gamma]				= new Guid("2CBE9EE2-6A15-4794-AE6F-4DBF4ED4E1E2");
			m_ClsID[(int)ParamID.Saturation]		= new Guid("987D7EEE-A00A-490c-BFF3-3500D958D794");
			m_ClsID[(int)ParamID.Hue]				= new Guid("9ED61A52-D270-4b1e-8391-AB502D757B19");
			m_ClsID[(int)ParamID.ShowGraphEvent]	= new Guid("CC83E045-D8A6-4a06-AC8B-1CEA6E5AC2EC");
			m_ClsID[(int)ParamID.GraphState]		= new Guid("502A2BFE-EBCF-4602-96C1-9F5EC7AF2C6C");
			m_ClsID[(int)ParamID.FiltersCount]		= new Guid("B89B002E-648D-49c8-8631-6D3D2A2EF1D6");
			m_ClsID[(int)ParamID.FilterGuid]		= new Guid("9083A41A-7F0F-4e21-83CD-DE8850955623");
			m_ClsID[(int)ParamID.Unlock]			= new Guid("A2CC7FAE-FFBB-A44F-D06F-44E81EC4C939");

			// Lets later load requests for the player's managed assembly be answered from the
			// directory found by searching the file system.
			AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
			LoadDebugFlags();
		}

		/// <summary>
		/// Only writes a log entry. The player is released only through Dispose, which callers have
		/// to invoke themselves.
		/// </summary>
		~VideoPlayback()
		{
			if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
					csClassName, "Destructor","");
		}


		#endregion

		#region Private methods

		/// <summary>
		/// Funktion zum kontrollierten laden der diversen verwendeten Assemblies
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="args"></param>
		/// <returns></returns>
		Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
		{
			string sMissingAssembly = args.Name;			
			
			// Assembly: 		"Name, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null"

			string[] stringarray = sMissingAssembly.Split(',');
			string sCurAssemblyName = stringarray[0];			

			// A missing TORLATIX.Basics is fatal: this class depends on it, so a message box is
			// shown and loading fails.
			if(sCurAssemblyName == csTORLATIXBasicsAssembly)
			{
				System.Windows.Forms.MessageBox.Show("FatalError: " + sCurAssemblyName + ".dll, " + stringarray[1] + " not found.", 
					Assembly.GetExecutingAssembly().FullName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				throw new System.IO.FileNotFoundException(args.Name);
			}
			else
			{					
				string sAsmPath;

				// SearchAssembly accepts only ConfigClasses, so the file loaded here is always
				// ConfigClasses.dll from the directory it found.
				if(SearchAssembly(sCurAssemblyName, out sAsmPath))
					return Assembly.LoadFile(System.IO.Path.Combine(sAsmPath,csGarlezaAssembly+".dll"), Assembly.GetExecutingAssembly().Evidence);		

				// Returning null tells the runtime that this handler could not resolve the name.
				return null;
			}
		}		

		/// <summary>
		/// versucht das übergebene Missing-Assembly zu finden
		/// </summary>
		/// <param name="MissingAssembly"></param>
		/// <param name="asmPath"></param>
		/// <returns></returns>
		private bool SearchAssembly(string MissingAssembly, out string asmPath)
		{
			if(MissingAssembly == csGarlezaAssembly)
			{				
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
					csClassName, "CurrentDomain_AssemblyResolve()", m_sPathToGarleza
					+ ", " + GetAppPathAndName()
					,0);

				// This is the same flag set Init uses for the player DLL, so both files are looked
				// for in the same places.
				const TORLATIXBasics.eBASearchFlags cSearchFlags =		TORLATIXBasics.eBASearchFlags.SearchBelowAppPath	|	TORLATIXBasics.eBASearchFlags.SearchAppDir			|	
																	TORLATIXBasics.eBASearchFlags.SearchSubDirs		|	TORLATIXBasics.eBASearchFlags.SubDirsOnlyOnApp		|	TORLATIXBasics.eBASearchFlags.SearchInTORLATIXFolder;

				if(TORLATIXBasics.SearchFile(csGarlezaAssembly + ".dll", 
					m_sPathToGarleza, 
					System.IO.Path.GetDirectoryName(GetAppPathAndName()),
					csGarlezaSubDir, 
					cSearchFlags, out asmPath))
				{
					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.WriteToLocalLog) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
							csClassName, "CurrentDomain_AssemblyResolve()", "Assembly found: " + System.IO.Path.Combine(asmPath,csGarlezaAssembly+".dll")
							,0);

					// The found directory is remembered and becomes the preferred path for later
					// searches.
					m_sPathToGarleza = asmPath;	
					return true;
				}

				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
					csClassName, "CurrentDomain_AssemblyResolve()", "Assembly " + csGarlezaAssembly + " not found"
					,0);
				return false;
			}
			else
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
					csClassName, "CurrentDomain_AssemblyResolve()", "Unknown Assembly: " + MissingAssembly
					,0);
				// An out parameter has to be assigned on every path, including the rejected one.
				asmPath = "";
				return false;
			}
		}
		#endregion

		#region Public methods

		/// <summary>
		/// Destruktormethode zum bereinigen
		/// </summary>
		public void Dispose()
		{
			// The whole teardown runs inside one try block. An exception partway through is
			// logged, and the steps after it are skipped.
			try
			{
				if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
						csClassName, "Dispose()", "Start");
                
				if(m_oPlayerConfig != null)
				{
					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
							csClassName, "Dispose()", "Stopping playback");
					// Playback is stopped before the file is closed and the window is detached.
					SetParam(ParamID.Stop, ePlayMode.Sync);
					
					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
							csClassName, "Dispose()", "Closing file");
					
					CloseFile();

					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
							csClassName, "Dispose()", "Free window");
					SetParam(ParamID.ParentWindow, IntPtr.Zero);
					
					if(m_oCallback != null)
					{
						if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
							DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
								csClassName, "Dispose()", "Disposing callback");
						// The callback is unregistered before it is disposed, so the player stops
						// calling into it.
						m_oPlayerConfig.UnRegisterFromNotifies(m_oCallback);
						m_oCallback.Dispose();
						m_oCallback=null;
					}
					
					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
							csClassName, "Dispose()", "Disposing player config");
					m_oPlayerConfig.Dispose();
					m_oPlayerConfig = null;
					// With these flags reset, ExecuteFunction accepts only Init again, so the same
					// instance can be initialised anew.
					m_bVideoIsLoaded = false;
					m_bIsInitialized = false;
					m_sPathFileName = "";

                    
					if(m_oPlayerCtrl != null)
					{
						if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
							DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
								csClassName, "Dispose()", "Disposing player control");
						// The control is disposed last, after the configuration object it
						// produced.
						m_oPlayerCtrl.Dispose();
						m_oPlayerCtrl = null;
					}
				}
				if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.Info) != 0)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Info,
						csClassName, "Dispose()", "End");

			}
			catch(Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "Dispose()", "Garleza exception.\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Versionsnummer der Assembly ermitteln;
		/// wird wegen COM-Interop bei Interface-Funktion benötigt (ascii-Variante)
		/// </summary>
		/// <param name="Major">Major-Nummer</param>
		/// <param name="Minor">Minor-Nummer</param>
		/// <param name="Revision">Revisions-Nummer</param>
		public void GetAppVersion(out Int32 Major, out Int32 Minor, out Int32 Revision)
		{
			System.Version version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;

			Major = version.Major;
			Minor = version.Minor;
			Revision = version.Revision;
		}

		/// <summary>
		/// den Path inkl. Name des ausführenden Assembly ermitteln;
		/// in CVB verwenden für Capture-ClassientDll-Pfad!	z.B.: "file:///C:/mplayer/TORLATIX/TORLATIX.VideoPlayback.dll"
		/// nicht vergessen, am Beginn des Strings "file:///" zu entfernen, sonst passt das nicht mit File.Exists!
		/// </summary>
		/// <returns></returns>
		public string GetAppPathAndName()
		{
			string sPathFile;
            
			sPathFile = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase; 
			sPathFile = new Uri(sPathFile).LocalPath;

			return sPathFile;
		}

		/// <summary>
		/// den Pfad, in dem Garleza liegt, direkt setzen (i.d.R. aus custom.ini)
		/// </summary>
		/// <param name="PathToGarleza"></param>
		public void PresetGarlezaPath(string PathToGarleza)
		{
			DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
				csClassName, "PresetGarlezaPath()", PathToGarleza ,0);
			// Takes effect only for searches made after this call, such as the next assembly
			// resolve.
			m_sPathToGarleza = PathToGarleza;
		}
        
		/// <summary>
		/// По сути просто задает путь к .ini файлу, заданному параметром
		/// используется как альтернатива TORLATIXSettings.AppPath = Application.StartupPath;
		/// что не работает, если Activex запущен из браузера
		/// </summary>
		/// <param name="Inipath">папка с .ini файлом</param>
		public void InitTORLATIXBasics( string Inipath)
		{
			// The path is set only while it is still empty, so the first caller wins and later
			// calls are ignored.
			if(TORLATIXSettings.AppPath.Length == 0) 
			{
				TORLATIXSettings.AppPath = Inipath;
				TORLATIXSettings.DocumentsInApplicationDir = false;
			}
		}
		/// <summary>
		/// Funktionen von der Videoklasse ausführen
		/// </summary>
		/// <param name="FuncID">ID der Funktion</param>
		/// <param name="Parameters">Parameter für die Funktion. Falls mehrere Parameter, diese mit ";" trennen.</param>
		/// <returns></returns>
		public eMMRetCode ExecuteFunction(eVPFuncID FuncID, string Parameters)
		{
			eMMRetCode iRetcode = eMMRetCode.NoError;

			// Init is the only function accepted before initialisation. Everything else returns
			// ErrNotInitialized.
			if(!m_bIsInitialized && FuncID != eVPFuncID.Init)
				return eMMRetCode.ErrNotInitialized;
			
			try
			{
				switch(FuncID)
				{
					case eVPFuncID.Init:
						int hwnd;
						string sPathToPlayer = "";

						// The expected format is "hwnd;path", for example "132456;C:\player". With
						// only one field, the path stays empty and m_sPathToGarleza keeps its
						// earlier value. A null string throws here and ends as ErrException.
						string [] parameters = Parameters.Split(';');
						if(parameters.Length >= 2)
						{
							sPathToPlayer = parameters[1];
							m_sPathToGarleza = parameters[1];
							DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
								csClassName, "ExecuteFunction()", m_sPathToGarleza ,0);
						}
						// The window handle has to be a decimal 32-bit integer. Anything else
						// gives ErrInvalidParameter without loading the player.
						if(int.TryParse(parameters[0], out hwnd) ) 
							iRetcode = Init((IntPtr)hwnd, sPathToPlayer);
						else 
							iRetcode = eMMRetCode.ErrInvalidParameter;
						break;
                    
					case eVPFuncID.UnInit:
						Dispose();
						break;
                    
					case eVPFuncID.Unlock:
						iRetcode = SetParam(ParamID.Unlock, null);
						break;

					case eVPFuncID.OpenMediaFile:
						// The entire parameter string is taken as the media path.
						iRetcode = OpenFile(Parameters);
						break;

					case eVPFuncID.CloseMediaFile:
						iRetcode = CloseFile();
						break;
                        
					case eVPFuncID.OutputWindow:
						// The handle is parsed the same way as in Init.
						if(int.TryParse(Parameters, out hwnd))
							iRetcode = SetParam(ParamID.ParentWindow, (IntPtr)hwnd);
						else 
							iRetcode = eMMRetCode.ErrInvalidParameter;
						break;

					case eVPFuncID.Run:
						
						//SLOW_DOWN
						if(m_dPlaybackRate < cdManualPlaybackThreshold)
						{
							// Below the threshold, the player is only paused and the flag is set.
							// The callback then advances the position itself.
							m_bManualPlaying = true;
							iRetcode = SetParam(ParamID.Pause, ePlayMode.Sync);
						}
						else
						{
							iRetcode = SetParam(ParamID.Run, ePlayMode.Sync);
						}
						break;

					case eVPFuncID.Stop:
						// The flag is cleared first so the callback stops stepping before the
						// player stops.
						m_bManualPlaying = false;
						iRetcode = SetParam(ParamID.Stop, ePlayMode.Sync);
						break;

					case eVPFuncID.Pause:
						// While stepping, GetLGraphState reports RUNNING even though the player is
						// paused, so PAUSED is raised here to tell listeners that stepping has
						// ended.
						if(m_bManualPlaying) 
						{
							//SLOW_DOWN
							if(StateChange != null) StateChange(eVPGraphState.PAUSED);
							m_bManualPlaying = false;
						}

						iRetcode = SetParam(ParamID.Pause, ePlayMode.Sync);
						break;
                        
					case eVPFuncID.UpdateVideoPos:
						iRetcode = SetParam(ParamID.UpdateVideoPos, null);
						break;

					case eVPFuncID.UpdateVideoSize:
						iRetcode = SetParam(ParamID.UpdateVideoSize, null);
						break;
					
					case eVPFuncID.ShowGraph:
						iRetcode = SetParam(ParamID.ShowGraph, null);
						break;

					case eVPFuncID.ShowPropertiesDlg:
						// The optional "left;top" parameters set the dialog position. A field that
						// fails to parse leaves that coordinate at 0, because TryParse assigns 0
						// on failure.
						int iCurLeft = 0;
						int iCurTop = 0;
						if(Parameters != null)
						{
							string [] curparameters = Parameters.Split(';');
							if(curparameters.Length >= 2)
							{
								int.TryParse(curparameters[0], out iCurLeft);
								int.TryParse(curparameters[1], out iCurTop);
							}
						}
						if(iRetcode == eMMRetCode.NoError)
						{
							// ShowDialog is modal and blocks this call until the dialog closes.
							dlgVideoPlaybackProperties dlgProps = new dlgVideoPlaybackProperties(this, iCurLeft, iCurTop);
							dlgProps.ShowDialog();
						}
						break; 

					case eVPFuncID.GrabPicture: 
						iRetcode = GrabPicture(Parameters);
						break;

					case eVPFuncID.FTest1:
						ShowFilters();
						break;

					case eVPFuncID.FTest2:
						// Behaves exactly like UnInit.
						Dispose();
						break;

					default:
						iRetcode = eMMRetCode.ErrUnknownFunction;
						break;
				}
			}
			catch(Exception ex)
			{
				// Any exception from the called functions is logged and turned into ErrException
				// instead of reaching the COM caller.
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "ExecuteFunction()", FuncID.ToString() + "\r\n" + ex.ToString());
				iRetcode = eMMRetCode.ErrException;
			}

			return iRetcode;
		}


		public object GetValue(eVPFuncID FuncID)
		{
			// Only GetBIsInitialized is answered before Init. Every other request returns null.
			if(!m_bIsInitialized && FuncID != eVPFuncID.GetBIsInitialized)
				return null;

			try
			{
				switch(FuncID) 
				{
					case eVPFuncID.GetLBrightness:
						return GetParam(ParamID.Brightness);
                        
					case eVPFuncID.GetLSaturation:
						return GetParam(ParamID.Saturation);
                        
					case eVPFuncID.GetLHue:
						return GetParam(ParamID.Hue);

					case eVPFuncID.GetDGamma:
						return GetParam(ParamID.Gamma);

					case eVPFuncID.GetLContrast:
						return GetParam(ParamID.Contrast);

					case eVPFuncID.GetLVolume:
						return GetParam(ParamID.AudioVolume);

					case eVPFuncID.GetDPlaybackRate:
						// Returns the stored rate instead of asking the player, because rates
						// below the threshold never reach the player.
						return m_dPlaybackRate;

					case eVPFuncID.GetDAspectX:
						return GetParam(ParamID.Video_AspectX);

					case eVPFuncID.GetDAspectY:
						return GetParam(ParamID.Video_AspectY);

					case eVPFuncID.GetDDefaultAspectX:
						return m_dDefAspectX;

					case eVPFuncID.GetDDefaultAspectY:
						return m_dDefAspectY;

					case eVPFuncID.GetDStreamPos:
						return GetParam(ParamID.Position);

					case eVPFuncID.GetLVideoWidth:
						return GetParam(ParamID.Video_Width);

					case eVPFuncID.GetLVideoHeight:
						return GetParam(ParamID.Video_Height);

					case eVPFuncID.GetDStreamDuration:
						return GetParam(ParamID.Duration);

					case eVPFuncID.GetAAudioDecoderName:
						return GetParam(ParamID.AudioDecoderName);

					case eVPFuncID.GetAVideoDecodername:
						return GetParam(ParamID.VideoDecoderName);

					case eVPFuncID.GetAFilename:
						return m_sPathFileName;

					case eVPFuncID.GetLGraphState:
						//SLOW_DOWN
						if(m_bManualPlaying) 
							return eVPGraphState.RUNNING;
					
						// Returns the player's boxed value without conversion, and the same holds
						// for every GetParam result in this switch.
						return GetParam(ParamID.GraphState);

					case eVPFuncID.GetBIsInitialized:
						return m_bIsInitialized;

					case eVPFuncID.GetBIsStreamLoaded:
						return m_bIsInitialized && m_bVideoIsLoaded;

					default:
						return null;
				}
			}
			catch(Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "GetValue()", FuncID.ToString() + "\r\n" + ex.ToString());
				return null;
			}
		}

		public void SetValue(eVPFuncID FuncID, object value)
		{
			// Requests made before Init, and SetParam failures inside the switch, are dropped
			// without any return code.
			if(!m_bIsInitialized)
				return;

			try
			{
				switch(FuncID) 
				{
					case eVPFuncID.SetLBrightness:
						SetParam(ParamID.Brightness, value);
						break;

					case eVPFuncID.SetLSaturation:
						SetParam(ParamID.Saturation, value);
						break;

					case eVPFuncID.SetLHue:
						SetParam(ParamID.Hue, value);
						break;

					case eVPFuncID.SetDGamma:
						SetParam(ParamID.Gamma, value);
						break;

					case eVPFuncID.SetLContrast:
						SetParam(ParamID.Contrast, value);
						break;

					case eVPFuncID.SetLVolume:
						SetParam(ParamID.AudioVolume, value);
						break;

					case eVPFuncID.SetDPlaybackRate:
						// The rate is stored first, so GetDPlaybackRate reflects it even when the
						// player is not touched.
						m_dPlaybackRate = Convert.ToDouble(value);

						//SLOW_DOWN
						if(m_dPlaybackRate >= cdManualPlaybackThreshold)
						{
							SetParam(ParamID.PlaybackRate, value);
							if(m_bManualPlaying) 
							{
								SetParam(ParamID.Run, ePlayMode.Sync);
							}
							m_bManualPlaying = false;
						} 
						else if((eVPGraphState)GetParam(ParamID.GraphState) == eVPGraphState.RUNNING)
						{
							SetParam(ParamID.Pause, ePlayMode.Sync);
							m_bManualPlaying = true;
						}
						break;

					case eVPFuncID.SetDAspectX:
						SetParam(ParamID.Video_AspectX, value);
						break;

					case eVPFuncID.SetDAspectY:
						SetParam(ParamID.Video_AspectY, value);
						break;

					case eVPFuncID.SetDStreamPos:
						// The value is converted to double before it is passed to the player.
						SetParam(ParamID.Position, Convert.ToDouble(value));
						break;

					default:
						break;
				}
			}
			catch(Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "SetValue()", FuncID.ToString() + "\r\n" + ex.ToString());
			}
		}
		#endregion

		#region Subs for interface functions

		private void LoadDebugFlags()
		{
		}
        
		/// <summary>
		/// Garleza-Player initialisieren
		/// </summary>
		/// <param name="windowHandle">Output-Window Handle</param>
		/// <returns>Returncode</returns>
		private eMMRetCode Init(IntPtr windowHandle, string PathToPlayer)
		{
			const TORLATIXBasics.eBASearchFlags cSearchFlags =	TORLATIXBasics.eBASearchFlags.SearchBelowAppPath	|	TORLATIXBasics.eBASearchFlags.SearchAppDir				|	TORLATIXBasics.eBASearchFlags.SearchSubDirs			|	
															TORLATIXBasics.eBASearchFlags.SubDirsOnlyOnApp		|	TORLATIXBasics.eBASearchFlags.SearchInTORLATIXFolder;
			string asmPath;
			
			// Replaces the all-bits-set default with the configured general flags and the
			// class-specific eDebugFlags bits.
			m_lDebugflags = (DebugOutput.DebMsgTypes)DebugOutput.GetModuleFlags("TORLATIX.VideoPlayback", true);
			m_lDebugflagsCls = (eDebugFlags)DebugOutput.GetModuleFlags("TORLATIX.VideoPlayback", false);
            
			// The DLL is searched with the second Init parameter as the preferred path. If loading
			// from the resulting path fails, LoadFromFile returns null and the check below handles
			// it.
			TORLATIXBasics.SearchFile(csGarlezaPlayer, 
				PathToPlayer, 
				System.IO.Path.GetDirectoryName(GetAppPathAndName()),
				csGarlezaSubDir, 
				cSearchFlags, out asmPath);  

			if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.WriteToLocalLog) != 0)
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
					csClassName, "Init()", asmPath);
			
			m_oPlayerCtrl = AXPlayerControl.LoadFromFile(System.IO.Path.Combine(asmPath,csGarlezaPlayer));
            
			if(m_oPlayerCtrl == null)
			{
				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "Init()", 
						"Can't load ActiveX control from file: " + asmPath);
				return eMMRetCode.ErrInitDriver;
			}
            
			m_oPlayerConfig = m_oPlayerCtrl.GetPlayerConfigInterface();
            
			if(m_oPlayerConfig == null)
			{
				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "Init()",
						"m_oPlayerCtrl.GetPlayerConfigInterface failed.");
				return eMMRetCode.ErrInitDriver;
			}

			// From here on, player notifications arrive in ModuleCallbackNotifyEvent.
			m_oCallback = new ModuleCallbackNotify();
			m_oCallback.ModuleNotify += new ModuleCallbackNotify.ModuleNotifyEventHandler(this.ModuleCallbackNotifyEvent);
			m_oPlayerConfig.RegisterForNotifies(m_oCallback);

			// These results are not checked. The defaults are the output window, jpg grabs and
			// decoder grab mode.
			SetParam(ParamID.ParentWindow, windowHandle);
			SetParam(ParamID.GrabToFileFormat, GrabImageFormat.GrabImageFormat_jpg);
			SetParam(ParamID.GrabToFileMode, GrabMode.GRABMODE_VideoDecoder);

			// Set last, so an early return above leaves the object rejecting every function except
			// Init.
			m_bIsInitialized = true;
			return eMMRetCode.NoError;
		}

	
		/// <summary>
		/// Video-File öffnen
		/// </summary>
		/// <param name="pathfilename">Pfad & Filename</param>
		/// <returns>Returncode</returns>
		private eMMRetCode OpenFile(string pathfilename)
		{
			//SLOW_DOWN
			m_bManualPlaying=false;
			// Stepping is cancelled and the rate is reset before any check, so a failed open also
			// returns to normal rate.
			m_dPlaybackRate = 1.0f;
            
			if(m_oPlayerConfig == null)
			{
				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "OpenFile()",
						"Garleza component not initialized");
				return eMMRetCode.ErrNotInitialized;
			}

			try
			{
				if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.WriteToLocalLog) != 0)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
						csClassName, "OpenFile()", pathfilename);

				// Setting the input string makes the player open the file. A false result becomes
				// ErrBuildGraph.
				if(SetParam(ParamID.InputString, pathfilename)== eMMRetCode.NoError)
				{
					m_sPathFileName = pathfilename;

					SetParam(ParamID.UpdateVideoSize, null);
					// The new stream is left paused rather than running. The aspect and duration
					// values are read only after this pause.
					SetParam(ParamID.Pause, ePlayMode.Sync);
					// These casts expect the player to return doubles. Any other type throws, and
					// the catch below marks the file as not loaded.
					m_dDefAspectX = (double)GetParam(ParamID.Video_AspectX);
					m_dDefAspectY = (double)GetParam(ParamID.Video_AspectY);
					m_dStreamDuration = (double)GetParam(ParamID.Duration);
					m_bVideoIsLoaded = true;
					return eMMRetCode.NoError;
				}

				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "OpenFile()", "Can`t build graph.");
				m_bVideoIsLoaded = false;
				m_sPathFileName = "";
				return eMMRetCode.ErrBuildGraph;
			}
			catch(Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "OpenFile()", "Garleza exception.\r\n" + ex.ToString());
				m_bVideoIsLoaded = false;
				m_sPathFileName = "";
				return eMMRetCode.ErrException;
			}
		}

		/// <summary>
		/// Video-File schließen
		/// <returns>Returncode</returns>
		/// </summary>
		private eMMRetCode CloseFile()
		{
			if(m_oPlayerConfig == null)
			{
				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "CloseFile()",
						"Garleza component not initialized");
				return eMMRetCode.ErrNotInitialized;
			}

			try
			{
				// The local state is cleared before the player is asked, so the file counts as
				// closed even if the request fails.
				m_bVideoIsLoaded = false;
				m_sPathFileName = "";
				// An empty input string unloads the stream. Both outcomes return NoError.
				if(SetParam(ParamID.InputString, "")== eMMRetCode.NoError)
				{
					return eMMRetCode.NoError;
				}
				return eMMRetCode.NoError;
			}
			catch(Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception,
					csClassName, "CloseFile()", "Garleza exception.\r\n" + ex.ToString());
				return eMMRetCode.ErrException;
			}
		}

		/// <summary>
		/// Grab Picture
		/// <returns>Returncode</returns>
		/// </summary>
		private eMMRetCode GrabPicture(string imagePathFileName)
		{
			// Grabbing requires a loaded stream. Without one, this returns ErrNotInitialized even
			// after a successful Init.
			if(m_oPlayerConfig != null && m_bVideoIsLoaded) 
			{ 
				System.IO.FileInfo fileinfo = new System.IO.FileInfo(imagePathFileName);

				// The extension is compared in lowercase, so ".BMP" selects bmp, and ".png" still
				// selects jpg although the file name is kept.
				string sextension = fileinfo.Extension.ToLower();
				if(sextension == ".bmp")
					SetParam(ParamID.GrabToFileFormat, GrabImageFormat.GrabImageFormat_bmp);
				else
					SetParam(ParamID.GrabToFileFormat, GrabImageFormat.GrabImageFormat_jpg);

				// Grabbing switches to renderer mode, and the decoder mode set in Init is not
				// restored.
				SetParam(ParamID.GrabToFileMode, GrabMode.GRABMODE_VideoRenderer);
				if(SetParam(ParamID.GrabToFile, imagePathFileName)!= eMMRetCode.NoError)
				{
					if(DebugOutput.IsEnabledGeneral)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
							csClassName, "GrabPicture()", "Can't grab image " + imagePathFileName);
					return eMMRetCode.ErrGarlezaErr;
				}
				return eMMRetCode.NoError;
			}

			return eMMRetCode.ErrNotInitialized;
		}

		private void ShowFilters()
		{
			string sFilter = "";
			bool bRegOK = false;
			object RegObject = null;
			// The count comes from the player, and each index below it is passed as the value
			// argument when reading FilterGuid.
			int iFiltersCount = (int)GetParam(ParamID.FiltersCount);
			for(int iLoop = 0; iLoop < iFiltersCount; iLoop++)
			{
				bRegOK = false;
				object obj = m_oPlayerConfig.GetParamValue(ref m_ClsID[(int)ParamID.FilterGuid], iLoop);
				string guid = obj.ToString();

                // The filter GUID is looked up under CLSID in HKEY_CLASSES_ROOT, and the default
                // value of that key is used as the filter's display name.
                Microsoft.Win32.RegistryKey RegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey ("CLSID\\" + guid, false);
                if (RegKey != null) 
				{
					RegObject = RegKey.GetValue("");
					bRegOK = true;
				}

				sFilter  += bRegOK ? RegObject.ToString() : "unknown or Garleza Filter";
				sFilter += " - " + obj.ToString() + "\r\n";

			}
			// The list is copied to the clipboard and also shown in a message box.
			System.Windows.Forms.Clipboard.SetText(sFilter);
			System.Windows.Forms.MessageBox.Show(sFilter, "Filter names");
		}

		#endregion

		#region Interop methods
		private object GetParam(ParamID parameter)
		{
			if(m_oPlayerConfig != null)
			{
				// Rejects values outside 0 to m_ClsID.Length-1, which covers integers cast to
				// ParamID.
				if(parameter < ParamID.InputString || parameter > (ParamID)(m_ClsID.Length-1))
				{
					if(DebugOutput.IsEnabledGeneral)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
							csClassName, "GetParam()", "Invalid parameter");
					return null;
				}
				// Plain reads pass null as the extra argument. ShowFilters uses the same call with
				// an index.
				return m_oPlayerConfig.GetParamValue(ref m_ClsID[(int)(parameter)], null);
			}

			if(DebugOutput.IsEnabledGeneral)
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
					csClassName, "GetParam()", "Garleza component not initialized");
			// Callers that cast the result to a value type throw on this null, and their own catch
			// blocks handle it.
			return null;
		}

		private eMMRetCode SetParam(ParamID parameter, object value)
		{
			if(m_oPlayerConfig != null)
			{
				if(parameter < ParamID.InputString || parameter > (ParamID)(m_ClsID.Length-1))
				{
					if(DebugOutput.IsEnabledGeneral)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
							csClassName, "SetParam()", "Invalid parameter");
					return eMMRetCode.ErrInvalidParameter;
				}

				// A false result from the player becomes ErrGarlezaErr, which is logged only when
				// WriteToLocalLog is enabled.
				if(!m_oPlayerConfig.SetParamValue(ref m_ClsID[(int)parameter], value))
				{
					if(DebugOutput.IsEnabledGeneral && (m_lDebugflags & DebugOutput.DebMsgTypes.WriteToLocalLog) != 0)
						DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
							csClassName, "SetParam()", "Garleza return false");
					return eMMRetCode.ErrGarlezaErr;
				}
			}
			else
			{
				if(DebugOutput.IsEnabledGeneral)
					DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Error,
						csClassName, "SetParam()", "Garleza component not initialized");
				return eMMRetCode.ErrNotInitialized;
			}

			return eMMRetCode.NoError;
		}
		#endregion
        
		#region Callback method
		/// <summary>
		/// Callback-Funktion, die vom Garleza-Player aufgerufen wird
		/// </summary>
		/// <param name="guidList">Liste der GUID's</param>
		/// <param name="valueList">Liste der Eigenschaftswerte</param>
		private void ModuleCallbackNotifyEvent(ArrayList guidList, ArrayList valueList)
		{
			// guidList and valueList are parallel, so the value for the GUID at index iLoop sits
			// at the same index.
			for(int iLoop=0; iLoop<guidList.Count; iLoop++)
			{
				// Only ShowGraphEvent entries are handled. Notifications with any other GUID are
				// ignored.
				if(((Guid)guidList[iLoop]).Equals(m_ClsID[(int)ParamID.ShowGraphEvent]))
				{
					int guiEventCode = (int)valueList[iLoop];

					// The state is read fresh for each notification and is what the StateChange
					// event reports.
					int iCurState = (int)GetParam(ParamID.GraphState);
					
					//SLOW_DOWN: keep position updated while in manual mode
					if(m_bManualPlaying) 
					{
						// Elapsed milliseconds since the last step. For example, from a stored
						// 10000 to a current 10200, the elapsed time is 200.
						int iElapsed = (Environment.TickCount & Int32.MaxValue) - m_iLastManualPosTime;
						m_iLastManualPosTime = Environment.TickCount & Int32.MaxValue;
						// A gap of 500 ms or more only refreshes the timestamp. This also covers
						// the first step after the stored time has gone stale.
						if(iElapsed < 500)//catch leaps of the clock
						{
							// With 200 ms elapsed at rate 0.02, the position advances by 200 ×
							// 0.001 × 0.02 = 0.004. A negative rate moves it backwards.
							double dPos = ((double)GetValue(eVPFuncID.GetDStreamPos)) + iElapsed*(0.001)*m_dPlaybackRate;
							
							// When stepping reaches zero or below, manual mode ends and the player
							// is stopped instead of moved.
							if(dPos <= 0)
							{
								m_bManualPlaying = false;
								SetParam(ParamID.Stop, ePlayMode.Sync);
							} 
							else 
							{
								// RUNNING is reported while the stepped position is applied.
								iCurState = (int)eVPGraphState.RUNNING;
								SetParam(ParamID.Position, dPos);
							}
						}
					}
				

					if(guiEventCode == (int)GraphEventEx.StateChanged)
					{
						if(StateChange != null)
							StateChange((eVPGraphState)iCurState);
						if(DebugOutput.IsEnabledGeneral && (m_lDebugflagsCls & eDebugFlags.GraphState) != 0)
							DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
							csClassName, "CallbackNotifyEvent()", "State changed: " + ((eVPGraphState)iCurState).ToString());
					}
					else if(guiEventCode == (int)GraphEventEx.Idle)
					{
						if(Idle != null)
						{
							// For example, a position of 120.4 with a stored duration of 120 is
							// reported as 120.
							double IdlePos =Convert.ToDouble(GetParam(ParamID.Position));
							if(IdlePos > m_dStreamDuration)
								IdlePos = m_dStreamDuration;
							Idle(IdlePos);
						}
					}
					else if(guiEventCode == (int)GraphEventEx.Completed)
					{
						// The player is stopped on completion, but listeners receive the state
						// that was read before this stop.
						SetParam(ParamID.Stop, ePlayMode.Sync);
						if(StateChange != null)
							StateChange((eVPGraphState)iCurState);
						if(DebugOutput.IsEnabledGeneral && (m_lDebugflagsCls & eDebugFlags.GraphState) != 0)
							DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.WriteToLocalLog,
							csClassName, "CallbackNotifyEvent()", "Completed");
					}
				}
			}
		}
		#endregion
	}
}
