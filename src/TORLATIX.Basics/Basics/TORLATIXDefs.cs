using System;
using System.Collections.Generic;
using System.IO;

namespace TORLATIX.Basics {
  /// <summary>
  /// global lib and definition filea, (.net version)
  /// </summary>
  public class TORLATIXDefs {
    private const string csCompanyName = "TORLATIX";
    private const string csValvaRia8 = "ValvaRia8";
    private const string csSettingsSubFolder = "ini";
    private const string csMiscSubFolder = "Misc";
    
    public static string CompanyName {
      get {
        return csCompanyName;
      }
    }

    public static string AppDataPathW8 {
      get {
        // These are relative paths, for example "TORLATIX\ValvaRia8"; combine them with
        // AbsCommonDataPath or AbsUserDataPath to get a full path.
        return Path.Combine(csCompanyName, csValvaRia8);
      }
    }

    public static string AppDataPathW8Settings {
      get {
        return Path.Combine(csCompanyName, csValvaRia8, csSettingsSubFolder);
      }
    }

    public static string AppDataPathMiscSettings {
      get {
        return Path.Combine(csCompanyName, csMiscSubFolder, csSettingsSubFolder);
      }
    }

    /// <summary>
    /// SpecialFolder Data Settings
    /// </summary>
    public static string SettingsSubFolder {
      get {
        return csSettingsSubFolder;
      }
    }

    /// <summary>
    /// OSTool_ALLUSERSPROFILE
    /// </summary>
    public static string AbsCommonDataPath {
      get {
        return Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
      }
    }

    /// <summary>
    /// OSTool_ALLUSERSPROFILE
    /// </summary>
    public static string AbsCommonCompanyDataPath {
      get {
        // This is the machine-wide data folder shared by all users, as opposed to
        // AbsUserCompanyDataPath, which is per roaming user.
        return Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), csCompanyName);
      }
    }

    /// <summary>
    /// OSTool_USERPROFILE
    /// </summary>
    public static string AbsUserDataPath {
      get {
        return Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
      }
    }

    /// <summary>
    /// OSTool_USERPROFILE
    /// </summary>
    public static string AbsUserCompanyDataPath {
      get {
        return Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), csCompanyName);
      }
    }

    /// <summary>
    /// Return the process name which is runnning
    /// </summary>
    public static string RunningAppName {
      get {
        // Get the default application name
        try {
          string name = AppDomain.CurrentDomain.SetupInformation.ApplicationName ?? AppDomain.CurrentDomain.FriendlyName;
          // The name is cut at its first dot, so "My.App.exe" gives "My"; a name starting with a
          // dot keeps the dot.
          int namepos = name.IndexOf('.');
          if (namepos > 0) {
            name = name.Remove(namepos);
          }
          return name;
        } catch (Exception e) {
          // On failure the text returned starts with "unknown: " and contains the full exception,
          // so do not use it as a file or key name.
          return "unknown: "+e.ToString();
        }
      }
    }
  } //class TORLATIXDefs
} //namespace TORLATIX.Basics
