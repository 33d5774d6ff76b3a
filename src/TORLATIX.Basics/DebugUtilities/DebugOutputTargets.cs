/*
 * Routes debug messages through one shared DebugOutput instance, created on the first static call,
 * and formats each one into a single line for the debug monitor mailslot or an attached debugger.
 * The static Write methods create that instance if needed, check the message type against the mask
 * built in ReadSettings, and call WriteMessage. WriteMessage repeats the check unless a forced
 * write is in progress, then assembles prefix, tags and text in the reused StringBuilder and sends
 * the line to the chosen target.
 */
namespace TORLATIX.DebugUtilities
{
  using System;
  using TORLATIX.Basics;
  using System.Diagnostics;

  public partial class DebugOutput
  {
    /// <summary>
    /// An empty ms_sAppName makes the lazily created instance fall back to
    /// TORLATIXDefs.RunningAppName.
    /// </summary>
    private static DebugOutput ms_MyOutputInstance = null;
    private static string ms_sAppName = "";
    /// <summary>
    /// True only for the duration of one WriteModuleMessage call, so that WriteMessage skips its
    /// type filter.
    /// </summary>
    private static bool ms_bForceWriteNextMessage = false;


    #region PUBLIC CLASS METHODS

    /// <summary>
    /// The class is passed as Unknown, and since MessageEnabled ignores the class, only the type
    /// mask decides.
    /// </summary>
    public static void WriteTypedMessage( DebMsgTypes MsgType, string ClassName, string ProcName, string Message, uint Indent = 0 )
    {
      if( ms_MyOutputInstance == null )
      {
        ms_MyOutputInstance = new DebugOutput( ms_sAppName.Length > 0 ? ms_sAppName : TORLATIXDefs.RunningAppName );
      }

      if( ms_MyOutputInstance.MessageEnabled( MsgType, DebMsgClasses.Unknown ) )
      {
        ms_MyOutputInstance.WriteMessage( MsgType, DebMsgClasses.Unknown, ClassName, ProcName, Message, Indent );
      }
    }

    public static void WriteTCMessage( DebMsgTypes MsgType, DebMsgClasses MsgClass, string ClassName, string ProcName, string Message, uint Indent )
    {
      if( ms_MyOutputInstance == null )
      {
        ms_MyOutputInstance = new DebugOutput( ms_sAppName.Length > 0 ? ms_sAppName : TORLATIXDefs.RunningAppName );
      }

      if( ms_MyOutputInstance.MessageEnabled( MsgType, MsgClass ) )
      {
        ms_MyOutputInstance.WriteMessage( MsgType, MsgClass, ClassName, ProcName, Message, Indent );
      }
    }

    public static void WriteModuleMessage( DebMsgTypes MsgType, DebMsgClasses MsgClass, string ClassName, string ProcName, string Message, uint Indent )
    {
      if( ms_MyOutputInstance == null )
      {
        ms_MyOutputInstance = new DebugOutput( ms_sAppName.Length > 0 ? ms_sAppName : TORLATIXDefs.RunningAppName );
      }

      // Forces this one message past the type mask; the flag is reset right after the write.
      ms_bForceWriteNextMessage = true;
      ms_MyOutputInstance.WriteMessage( MsgType, MsgClass, ClassName, ProcName, Message, Indent );
      ms_bForceWriteNextMessage = false;
    }

    public static bool IsEnabledGeneral
    {
      get
      {
        return true;
      }
    }

    public static uint GetModuleFlags( string ModuleName, bool StandardFlags )
    {
      if( ms_MyOutputInstance == null )
      {
        ms_MyOutputInstance = new DebugOutput( ms_sAppName.Length > 0 ? ms_sAppName : TORLATIXDefs.RunningAppName );
      }

      return ms_MyOutputInstance.GetModuleFlags_( ModuleName, StandardFlags );
    }


    #endregion


    #region INSTANCE METHODS (ACCESS TO OBJECTS)

    private static int ms_iLastObjectNo = 0;

    #endregion


    #region PUBLIC METHODS

    public int GetUniqueObjectNo()
    {
      // The counter is static, so numbers are unique across all instances in the process and start
      // at 1.
      return ++ms_iLastObjectNo;
    }

    public bool MessageEnabled( DebMsgTypes MsgType, DebMsgClasses MsgClass )
    {
      // MsgClass is not used. E.g. at level 1 the mask is
      // Error|Exception|InfoImportant|InfoNotBlockable = 0x5018, so Warn (0x4) gives 0 and is
      // filtered out.
      return ( ( (uint)MsgType & m_uiCommonOutputFlags ) != 0 );
    }

    public void WriteMessage( DebMsgTypes MsgType, DebMsgClasses MsgClass, string ClassName, string ProcName, string Message, uint Indent )
    {
      if( !ms_bForceWriteNextMessage && ( ( (uint)MsgType & m_uiCommonOutputFlags ) == 0 ) ) return;

      // Clearing the shared builder starts a fresh line, e.g. "App.Cls.Proc(): CSY LT03, Error:
      // text", where the app name and the class tag appear only when enabled.
      sb_wm.Length = 0;

      // add app name
      if( m_bWriteAppName )
      {
        sb_wm.Append( m_sAppName );
        sb_wm.Append( "." );
      }


      // add class and procedure name
      sb_wm.Append( ClassName );
      sb_wm.Append( "." );
      sb_wm.Append( ProcName );
      sb_wm.Append( "(): " );


      // add CL (class) tag info
      if( m_bWriteClassInfo )
      {
        switch( MsgClass )
        {
          case DebMsgClasses.VideoLive:
            sb_wm.Append( "CVL " );
            break;

          case DebMsgClasses.VideoPlayback:
            sb_wm.Append( "CVP " );
            break;

          case DebMsgClasses.System:
            sb_wm.Append( "CSY " );
            break;

          case DebMsgClasses.DatabaseCommon:
            sb_wm.Append( "CDC " );
            break;

          case DebMsgClasses.Panel:
            sb_wm.Append( "CPA " );
            break;

          case DebMsgClasses.VCR:
            sb_wm.Append( "CVR " );
            break;

          case DebMsgClasses.Templates:
            sb_wm.Append( "CTE " );
            break;

          case DebMsgClasses.OSD:
            sb_wm.Append( "CDE " );
            break;

          case DebMsgClasses.Observations:
            sb_wm.Append( "COB " );
            break;

          case DebMsgClasses.Sections:
            sb_wm.Append( "CSE " );
            break;

          case DebMsgClasses.Undefined:
            sb_wm.Append( "CUD " );
            break;

          case DebMsgClasses.Languages:
            sb_wm.Append( "CLG " );
            break;
          
          // VideoGrabber and Unknown have no tag of their own and get CXX.
          default:
            sb_wm.Append( "CXX " );
            break;
        }
      }


      // get type specific message tag
      switch( MsgType )
      {
        case DebMsgTypes.NoType:
          sb_wm.Append( "LT00, No type: " );
          break;

        case DebMsgTypes.Info:
          sb_wm.Append( "LT01, Info: " );
          break;

        case DebMsgTypes.Warn:
          sb_wm.Append( "LT02, Warning: " );
          break;

        case DebMsgTypes.Error:
          sb_wm.Append( "LT03, Error: " );
          break;

        case DebMsgTypes.Exception:
          sb_wm.Append( "LT04 ***, Exception: " );
          break;

        case DebMsgTypes.LngKeyMissing:
          sb_wm.Append( "LT05: Language key missing: " );
          break;

        case DebMsgTypes.DebugInfo:
          sb_wm.Append( "LT06, DebugInfo: " );
          break;

        case DebMsgTypes.ObjectLifeCycle:
          sb_wm.Append( "LT07, Object lifecycle: " );
          break;

        case DebMsgTypes.FunctionExecute:
          sb_wm.Append( "LT08, Function execute: " );
          break;

        case DebMsgTypes.Init:
          sb_wm.Append( "LT09: Init: " );
          break;

        case DebMsgTypes.Event:
          sb_wm.Append( "LT10, Event: " );
          break;

        case DebMsgTypes.Performance:
          sb_wm.Append( "LT11, Performance: " );
          break;

        case DebMsgTypes.InfoImportant:
          sb_wm.Append( "LT12, Important info: " );
          break;

        case DebMsgTypes.InfoSystem:
          sb_wm.Append( "LT13, System info: " );
          break;

        case DebMsgTypes.InfoNotBlockable:
          sb_wm.Append( "LT98, Info: " );
          break;

        // Combined flags such as Error|Warn, and WriteToLocalLog, match no case and get LT99.
        default:
          sb_wm.Append( "LT99, Unknown type: " );
          break;
      }


      // add log message
      sb_wm.Append( Message );

      // output to appropriate target
      if( !m_bSendToDebuggerLog )
      {   // to debug monitor
        // Indent travels as the third byte of the monitor message; the debugger branch drops it
        // and adds no line break of its own.
        DebugMonIf.SendText( sb_wm.ToString(), Indent );
      }
      else
      {        
        Debugger.Log( 0, null, sb_wm.ToString() );
      }
    }

    public uint GetModuleFlags_( string ModuleName, bool StandardFlags )
    {
      // Returns All when the enable-all option for the requested flag kind is set; otherwise the
      // module's flags come from the settings file.
      if( ( StandardFlags && m_bEnableAllModuleFlags ) || ( !StandardFlags && m_bEnableAllModuleFlags_Cls ) ) return (uint)DebugOutput.DebMsgTypes.All;

      return m_Settings.GetSetSettingModule(ModuleName, false, 0, StandardFlags);
    }

    #endregion
  }
}
