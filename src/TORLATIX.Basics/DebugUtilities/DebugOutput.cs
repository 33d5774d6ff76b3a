namespace TORLATIX.DebugUtilities
{
  using System;
  using System.Text;
  using TORLATIX.Basics;


  // notes on logging/debugging:
  // - log messages are covered by a common mechanism supporting debug classes, e.g. to enable VL-only, VP-only
  //   messages or common messages or everything

  public partial class DebugOutput
  {
    #region CONSTANTS

    private const string csClassName = "DebugOutput";

    #endregion

    #region MEMBERS

    private string m_sAppName = "";

    private System.Text.StringBuilder sb_wm = new System.Text.StringBuilder( 300 );

    #endregion


    #region CONSTRUCTORS

    public DebugOutput( string appName )
    {
      if( appName.Length > 0 )
      {
        m_sAppName = appName;
      }
      else
      {
        m_sAppName = TORLATIXDefs.RunningAppName;
      }

      m_Settings = new SettingsDebug( m_sAppName );
      ReadSettings();
    }

    #endregion


    #region ENUMS

    /// <summary>
    /// The message class only selects the tag printed with the message. Filtering in MessageEnabled
    /// ignores it.
    /// </summary>
    public enum DebMsgClasses : uint
    {
      VideoLive = 0,
      VideoPlayback,
      System,
      DatabaseCommon,
      Panel,
      VCR,
      Templates,
      OSD,
      Observations,
      Sections,
      Undefined,
      Languages,
      VideoGrabber,

      Unknown = 9999
    }
    /// <summary>
    /// Bit flags matched against the output mask. All sets every bit, so any type passes. Messages
    /// are tagged by exact value, so a combined value gets the "unknown type" tag.
    /// </summary>
    public enum DebMsgTypes : uint
    {
      All = 0xFFFFFFFF,
      None = 0,
      NoType = 0x00000001,
      Info = 0x00000002,
      Warn = 0x00000004,
      Error = 0x00000008,
      Exception = 0x00000010,
      LngKeyMissing = 0x00000020,
      DebugInfo = 0x00000040,
      ObjectLifeCycle = 0x00000080,
      FunctionExecute = 0x00000100,
      Init = 0x00000200,
      Event = 0x00000400,
      Performance = 0x00000800,
      InfoImportant = 0x00001000,
      InfoSystem = 0x00002000,
      InfoNotBlockable = 0x00004000,
      WriteToLocalLog = 0x00008000,

      // the names that the callers of later versions use for the types above
      ERROR = Error,
      Errors = Error,
      FUNCTION_BOUNDARIES = FunctionExecute,
      DATA_DUMP = DebugInfo
    }

    #endregion
  }
}
