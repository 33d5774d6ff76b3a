using System;
using System.Runtime.InteropServices;

namespace TORLATIX.Multimedia.Video
{
	/// <summary>
	/// Return codes of the multimedia classes' functions.
	/// </summary>
	[ComVisible(true)]
	public enum eMMRetCode : int
	{
		NoError,
		ErrNotInitialized,
		ErrInvalidParameter,
		ErrUnknownFunction,
		ErrException,
		ErrInitDriver,
		ErrBuildGraph,
		ErrGarlezaErr,
		ErrUnspecified
	}

	public delegate void StateChangeEvent(VideoPlayback.eVPGraphState State);
	public delegate void IdleEvent(double Position);

	/// <summary>
	/// The COM interface of VideoPlayback.
	/// </summary>
	[ComVisible(true)]
	public interface IVideoPlayback
	{
		void Dispose();
		void GetAppVersion(out Int32 Major, out Int32 Minor, out Int32 Revision);
		string GetAppPathAndName();
		void PresetGarlezaPath(string PathToGarleza);
		void InitTORLATIXBasics(string Inipath);
		eMMRetCode ExecuteFunction(VideoPlayback.eVPFuncID FuncID, string Parameters);
		object GetValue(VideoPlayback.eVPFuncID FuncID);
		void SetValue(VideoPlayback.eVPFuncID FuncID, object value);
	}

	/// <summary>
	/// The events VideoPlayback raises to COM clients.
	/// </summary>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IVideoPlaybackEvents
	{
		void StateChange(VideoPlayback.eVPGraphState State);
		void Idle(double Position);
	}
}
