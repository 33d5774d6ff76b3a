/*
 * Loads the debug output options of this DebugOutput instance from its SettingsDebug object and
 * turns the configured output level into the bit mask of message types that WriteMessage lets
 * through. The constructor calls ReadSettings right after creating m_Settings, so the options are
 * fixed for the life of the instance.
 */
namespace TORLATIX.DebugUtilities
{
  using System;
  using TORLATIX.Basics;

  public partial class DebugOutput
  {
    #region MEMBERS

    private TORLATIX.Basics.SettingsDebug m_Settings;

    private bool m_bSendToDebuggerLog;
    private bool m_bWriteAppName;
    private bool m_bWriteClassInfo;
    private bool m_bEnableAllModuleFlags;
    private bool m_bEnableAllModuleFlags_Cls;
    /// <summary>
    /// Bit mask of DebMsgTypes values; a message is written only if its type shares a bit with this
    /// mask, unless the write is forced.
    /// </summary>
    private uint m_uiCommonOutputFlags;

    #endregion


    #region METHODS

    private void ReadSettings()
    {
      // read behavioural options from the settings file
      m_bSendToDebuggerLog = (bool)m_Settings.GetSetSetting(SettingsDebug.bSettings.SendToDebuggerLog, false, null);
      m_bWriteAppName = (bool)m_Settings.GetSetSetting(SettingsDebug.bSettings.WriteAppName, false, null);
      m_bWriteClassInfo = (bool)m_Settings.GetSetSetting(SettingsDebug.bSettings.WriteClassInfo, false, null);
      m_bEnableAllModuleFlags = (bool)m_Settings.GetSetSetting(SettingsDebug.bSettings.EnableAllModuleFlags, false, null);
      m_bEnableAllModuleFlags_Cls = (bool)m_Settings.GetSetSetting(SettingsDebug.bSettings.EnableAllModuleFlags_Cls, false, null);

      // Level 0 silences everything except InfoNotBlockable, -1 enables every type, levels 1 to 3
      // add types step by step, and any other value uses the level 2 set.
      switch( (int)m_Settings.GetSetSetting(SettingsDebug.bSettings.OutputLevel, false, null) )
      {
        case 0:
          m_uiCommonOutputFlags = (uint)DebugOutput.DebMsgTypes.None;
          break;

        case -1:
          m_uiCommonOutputFlags = (uint)DebugOutput.DebMsgTypes.All;
          break;

        case 1:
          m_uiCommonOutputFlags = (uint)( DebugOutput.DebMsgTypes.Error | DebugOutput.DebMsgTypes.Exception | DebugOutput.DebMsgTypes.InfoImportant );
          break;

        case 2:
          m_uiCommonOutputFlags = (uint)( DebugOutput.DebMsgTypes.Error | DebugOutput.DebMsgTypes.Exception |
                                  DebugOutput.DebMsgTypes.InfoImportant | DebugOutput.DebMsgTypes.InfoSystem );
          break;

        case 3:
          m_uiCommonOutputFlags = (uint)( DebugOutput.DebMsgTypes.Error | DebugOutput.DebMsgTypes.Exception | DebugOutput.DebMsgTypes.LngKeyMissing |
                                  DebugOutput.DebMsgTypes.InfoImportant | DebugOutput.DebMsgTypes.InfoSystem );
          break;

        default:
          m_uiCommonOutputFlags = (uint)( DebugOutput.DebMsgTypes.Error | DebugOutput.DebMsgTypes.Exception |
                                  DebugOutput.DebMsgTypes.InfoImportant | DebugOutput.DebMsgTypes.InfoSystem );
          break;
      }

      // InfoNotBlockable is always added, so the message below is written even at level 0.
      m_uiCommonOutputFlags |= (uint)DebugOutput.DebMsgTypes.InfoNotBlockable;

      WriteMessage(DebugOutput.DebMsgTypes.InfoNotBlockable, DebugOutput.DebMsgClasses.System, csClassName,
                   "ReadSettings", "Setting file: " + m_Settings.ToString(), 0);
    }

    #endregion
  }
}
