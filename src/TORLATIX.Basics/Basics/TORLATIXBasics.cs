using System;
using System.Text;
using System.Reflection;
using System.IO;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Security;

namespace TORLATIX.Basics {
  using TORLATIX.DebugUtilities;
  using DebugOutput = TORLATIX.DebugUtilities.DebugOutput;

  #region test_out_of_process_COM
  /// <summary>
  /// The GUID is the COM class identity that clients bind to, so changing it breaks every client
  /// registered against the old one.
  /// </summary>
  [GuidAttribute("AB28B88E-F098-4708-9085-926BC81A71E8")]
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  public class clsCOMInteropTest : ICOMInteropTest {
    #region ICOMInteropTest Members

    public void GetAppVersion(out int Major, out int Minor, out int Revision) {
      Version myVersion = Assembly.GetExecutingAssembly().GetName().Version;
      Major = myVersion.Major;
      Minor = myVersion.Minor;
      Revision = myVersion.Revision;
    }

    public string GetAppPathAndName() {
      // CodeBase is a URI with forward slashes, so the returned path keeps forward slashes and any
      // escaped characters such as %20. A rooted Unix path keeps its leading "/".
      string sName = Assembly.GetExecutingAssembly().GetName().CodeBase;
      sName = sName.Replace(@"file:///", Path.DirectorySeparatorChar == '/' ? "/" : "");
      return sName;
    }

    #endregion
  }
  #endregion


  /// <summary>
  /// Diese Klasse wird verwendet um die einstellbaren Settings f?r die DebugOutput-Klasse zu laden bzw. zu speichern
  /// </summary>
  internal class SettingsDebug {
    #region enums
    /// <summary>
    /// Enums der Settings mit Bool-Werten
    /// </summary>
    public enum bSettings: int {
      /// <summary>
      /// Boolscher Parameter gibt an, ob ?bergebene Meldungen auch an den DebuggerLog-Connector weitergegeben werden sollen
      /// </summary>
      SendToDebuggerLog = 1,
      /// <summary>
      /// Boolscher Parameter gibt an, ob der Name der jeweiligen .exe dem Modulnamen vorangestellt werden soll
      /// </summary>
      WriteAppName,
      /// <summary>
      /// Boolscher Parameter gibt an, ob die Klasse an die Meldungen geh?ngt werden soll
      /// </summary>
      WriteClassInfo,
      /// <summary>
      /// Gibt das int-Level an, welches zu Debuggen ist. Bereich 0..5.
      /// </summary>
      OutputLevel,
      /// <summary>
      /// Boolscher Parameter gibt an, ob globale Modulflags gesetzt sind
      /// </summary>
      EnableAllModuleFlags,
      /// <summary>
      /// Boolscher Parameter gibt an, ob klassenspezifische Modulflags gesetzt sind
      /// </summary>
      EnableAllModuleFlags_Cls
    } //enum bSettings
    /// <summary>
    /// Enums der Settings mit double-Werten
    /// </summary>
    public enum dSettings: int { 
      dbl1 = 1
    } //enum dSettings
    /// <summary>
    /// Enums der Settings mit int-Werten
    /// </summary>
    public enum iSettings: int { 
      test2 = 1, DEF 
    } //enum iSettings
    /// <summary>
    /// Enums der Settings mit String-Werten
    /// </summary>
    public enum sSettings: int { 
      test1 = 1, ABC 
    } //enum sSettings
    #endregion

    #region privates
    private const string csDocumentName = "DebugSettings";

    /// <summary>
    /// Instanz von TORLATIXSettings
    /// </summary>
    private TORLATIXSettings m_Settings;
    #endregion

    #region Initialize
    /// <summary>
    /// Konstruktor speziell f?r DebugOutput
    /// </summary>
    /// <param name="AppName">F?r den Dateinamen erforderlicher AppName</param>
    public SettingsDebug(string AppName) {
      // The open attempts below run in order and stop at the first location where the document
      // exists, so the first match decides which file DebugOutput uses.
      m_Settings = new TORLATIXSettings();
      m_Settings.OpenDocument(csDocumentName);
      // Falls nicht existent, dann mit AppName probieren
      if (! m_Settings.DocumentExists) {
        // The second attempt passes AppName, so each executable can have its own debug settings
        // before the shared locations are tried.
        m_Settings.OpenDocument(AppName, csDocumentName);
      }
      // Falls nicht existent, dann in Applikationsverzeichnis suchen
      if (!m_Settings.DocumentExists) {
        m_Settings.OpenDocument(TORLATIXSettings.eSELocations.AppDirSettings, csDocumentName);
      }
      // Wenn immer noch nicht existent, dann ganz normal im Programmverzeichnis suchen
      if (!m_Settings.DocumentExists) {
        m_Settings.OpenDocument(TORLATIXSettings.eSELocations.AppDir, csDocumentName);
      }
      // Wenn immer noch nicht existent, dann ganz normal im TORLATIX_Misc_Verzeichnis suchen
      if (!m_Settings.DocumentExists) {
        // DefaultMisc is the last place searched; if no document exists there either, a new one is
        // created.
        m_Settings.OpenDocument(TORLATIXSettings.eSELocations.DefaultMisc, csDocumentName);

        // Falls immer noch nicht existent, dann die Datei neu anlegen
        if (!m_Settings.DocumentExists) {
          // The new document is given an Info entry straight away, so it holds content and a later
          // search can find it.
          m_Settings.CreateDocument();
          //Datei anlegen
          m_Settings.WriteSetting("AutoCreate", "Info",
                                  "This file is auto created by 'TORLATIX.Basics.SettingsDebug', " + DateTime.Today.ToShortDateString()); //Datei anlegen
        }
      }
    }
    #endregion

    /// <summary>
    /// Mit dieser Methode k?nnen die boolschen Parameter f?r die DebugOutput-Klasse einerseits gelesen,
    /// andererseits eingestellt und gespeichert werden.
    /// </summary>
    /// <param name="Setting">Welcher Parameter soll abgearbeitet werden?</param>
    /// <param name="SaveValue">Soll der Wert gespeichert werden, dann auf true setzen</param>
    /// <param name="Value">Falls der Wert gespeichert werden soll, wie soll der Wert gespeichert werden?</param>
    /// <returns>Der Wert des Settings, falls kein Fehler auftritt, ansonsten null</returns>
    public object GetSetSetting(bSettings Setting, bool SaveValue, object Value) {
      string sSectionToUse, sKeyToUse;
      object objDefValue = null;

      // Every key lives in the "Global" section, and a default is set only for reads; on a save
      // objDefValue stays null.
      switch (Setting) {
        case bSettings.SendToDebuggerLog:
          sSectionToUse = "Global";
          sKeyToUse = "SendToDebuggerLog";
          if (! SaveValue) {
            objDefValue = false;
          }
          break;
        case bSettings.WriteAppName:
          sSectionToUse = "Global";
          sKeyToUse = "WriteAppName";
          if (! SaveValue) {
            objDefValue = false;
          }
          break;
        case bSettings.WriteClassInfo:
          sSectionToUse = "Global";
          sKeyToUse = "WriteClassInfo";
          if (! SaveValue) {
            objDefValue = false;
          }
          break;
        case bSettings.OutputLevel:
          sSectionToUse = "Global";
          sKeyToUse = "OutputLevel";
          if (! SaveValue) {
            // OutputLevel defaults to the int 1 while the other keys default to bool false, so a
            // caller must cast the returned object according to the setting it asked for.
            objDefValue = 1;
          }
          break;
        case bSettings.EnableAllModuleFlags:
          sSectionToUse = "Global";
          sKeyToUse = "EnableAllModuleFlags";
          if (! SaveValue) {
            objDefValue = false;
          }
          break;
        case bSettings.EnableAllModuleFlags_Cls:
          sSectionToUse = "Global";
          sKeyToUse = "EnableAllModuleFlags_Cls";
          if (! SaveValue) {
            objDefValue = false;
          }
          break;
        default:
          // An unknown enum value, including 0, which bSettings does not define, returns null
          // without reading or writing anything.
          return null; //beendet die Funktion, falls ein falsches Setting angegeben wird
      }
      if (! SaveValue) {
        return m_Settings.GetSetting(sSectionToUse, sKeyToUse, objDefValue);
      } else {
        m_Settings.WriteSetting(sSectionToUse, sKeyToUse, Value);
      }
      // On a save the caller's Value is returned unchanged, not read back from the file.
      return Value;
    } //public object GetSetSetting(bSettings Setting, bool SaveValue, object Value)

    /// <summary>
    /// Mit dieser Methode k?nnen die boolschen Parameter f?r die DebugOutput-Klasse einerseits gelesen,
    /// andererseits eingestellt und gespeichert werden.
    /// </summary>
    /// <param name="MsgClass">Welche Message-Klasse soll abgearbeitet werden?</param>
    /// <param name="SaveValue">Soll der Wert gespeichert werden, dann auf true setzen</param>
    /// <param name="Value">Falls der Wert gespeichert werden soll, wie soll der Wert gespeichert werden?</param>
    /// <returns>Der Wert des Settings, falls kein Fehler auftritt, ansonsten null</returns>
    public DebugOutput.DebMsgTypes GetSetSettingClass(DebugOutput.DebMsgClasses MsgClass, bool SaveValue,
                                                             DebugOutput.DebMsgTypes Value) {
      const string csSection = "ClassFlags"; //Abschnitt der INI-Datei

      string sKeyName;

      // Each key name matches its enum member name; a member that is not listed here is filed
      // under "ClassUnknown", so several such classes share one key.
      switch (MsgClass) {
        case DebugOutput.DebMsgClasses.VideoLive:
          sKeyName = "VideoLive";
          break;
        case DebugOutput.DebMsgClasses.VideoPlayback:
          sKeyName = "VideoPlayback";
          break;
        case DebugOutput.DebMsgClasses.System:
          sKeyName = "System";
          break;
        case DebugOutput.DebMsgClasses.DatabaseCommon:
          sKeyName = "DatabaseCommon";
          break;
        case DebugOutput.DebMsgClasses.Panel:
          sKeyName = "Panel";
          break;
        case DebugOutput.DebMsgClasses.VCR:
          sKeyName = "VCR";
          break;
        case DebugOutput.DebMsgClasses.Templates:
          sKeyName = "Templates";
          break;
        case DebugOutput.DebMsgClasses.OSD:
          sKeyName = "OSD";
          break;
        case DebugOutput.DebMsgClasses.Observations:
          sKeyName = "Observations";
          break;
        case DebugOutput.DebMsgClasses.Sections:
          sKeyName = "Sections";
          break;
        case DebugOutput.DebMsgClasses.Undefined:
          sKeyName = "Undefined";
          break;
        case DebugOutput.DebMsgClasses.Languages:
          sKeyName = "Languages";
          break;
        case DebugOutput.DebMsgClasses.Unknown:
          sKeyName = "Unknown";
          break;
        default:
          sKeyName = "ClassUnknown";
          break;
      }
      if (! SaveValue) {
        // The flags are read as int and reinterpreted through uint, so a stored value with the top
        // bit set, such as 0x80000000, keeps its bits instead of failing.
        return (DebugOutput.DebMsgTypes) (uint) m_Settings.GetSettingInt(csSection, sKeyName, 0);
      }
      // The value is written in hex through a uint-to-int cast, so all 32 flag bits round-trip; a
      // missing key reads back as 0, meaning no types are enabled.
      m_Settings.WriteSettingHexInt(csSection, sKeyName, (int) (uint) Value);
      return Value;
    } //public DebugOutput.DebMsgTypes GetSetSettingClass(DebugOutput.DebMsgClasses MsgClass, bool SaveValue, DebugOutput.DebMsgTypes Value)


    /// <summary>
    /// Mit dieser Methode k?nnen die boolschen Parameter f?r die DebugOutput-Klasse einerseits gelesen,
    /// andererseits eingestellt und gespeichert werden.
    /// </summary>
    /// <param name="ModuleName">Welcher Module-Flag soll abgearbeitet werden?</param>
    /// <param name="SaveValue">Soll der Wert gespeichert werden, dann auf true setzen</param>
    /// <param name="StandardFlags">Gibt an, ob es sich um normale ModuleFlags handelt, oder um
    /// die klassenspezifischen</param>
    /// <param name="Value">Falls der Wert gespeichert werden soll, wie soll der Wert gespeichert werden?</param>
    /// <returns>Der Wert des Settings, falls kein Fehler auftritt, ansonsten null</returns>
    public uint GetSetSettingModule(string ModuleName, bool SaveValue, uint Value, bool StandardFlags) {
      const string csSection = "ModuleFlags"; //Abschnitt der INI-Datei
      string sModuleName;
      if (StandardFlags) {
        sModuleName = ModuleName; //ModuleName wird als Key-Name ?bergeben
      } else {
        // Class-specific flags use the module name with "_Cls" appended, for example "Video"
        // becomes "Video_Cls", in the same ModuleFlags section.
        sModuleName = ModuleName + "_Cls";
      }
      if (! SaveValue) {
        return (uint) m_Settings.GetSettingInt(csSection, sModuleName, 0);
      }
      // Casting uint to int keeps the bit pattern, so 0xFFFFFFFF is stored as the hex of -1 and
      // reads back as 0xFFFFFFFF.
      m_Settings.WriteSettingHexInt(csSection, sModuleName, (int) Value);
      return Value;
    } //public uint GetSetSettingModule(string ModuleName, bool SaveValue, uint Value, bool StandardFlags)


    /// <summary>
    /// Diese Funktion gibt Auskunft ?ber den Speicherort der verwendeten Settings-Datei
    /// </summary>
    /// <returns>Der Dokumentenpfad des verwendeten Dokumentes</returns>
    public override string ToString() {
      // This returns whichever document the constructor finally opened or created, which makes it
      // useful for showing where debug settings come from.
      return m_Settings.DocumentPath;
    }


    #region indexers
    /// <summary>
    /// Indexer f?r String-Settings.
    /// </summary>
    /// <param name="Setting">Welches Setting ausgelesen bzw. gesetzt werden soll</param>
    /// <returns>Geben die String-Werte der Settings zur?ck</returns>
    public string this[sSettings Setting] {
      get {
        const string cSection = "tmp";
        switch (Setting) {
          case sSettings.test1:
            return m_Settings.GetSettingString(cSection, "test1", "undefined");
          case sSettings.ABC:
            return m_Settings.GetSettingString(cSection, "ABC", "undefined");
          default:
            // An undefined enum value returns an empty string, not the "undefined" default used
            // for known keys.
            return string.Empty;
        }
      } //get
      set {
        const string cSection = "tmp";

        switch (Setting) {
          case sSettings.test1:
            m_Settings.WriteSetting(cSection, "test1", value);
            break;
          case sSettings.ABC:
            m_Settings.WriteSetting(cSection, "ABC", value);
            break;
        }
      }
    }


    /// <summary>
    /// Indexer f?r int-Settings. 
    /// </summary>
    /// <param name="Setting">Welches Setting soll gelesen bzw. ausgelesen werden</param>
    /// <returns>Geben die int-Werte der Settings zur?ck</returns>
    public int this[iSettings Setting] {
      get {
        const string cSection = "tmp";

        switch (Setting) {
          case iSettings.test2:
            return m_Settings.GetSettingInt(cSection, "test2", 0);

          case iSettings.DEF:
            return m_Settings.GetSettingInt(cSection, "DEF", 1000);
          //unbekanntes Setting
          default:
            // An unknown setting reads as 0, while DEF falls back to 1000 when its key is missing.
            return 0;
        }
      } //get
      set {
        const string cSection = "tmp";

        switch (Setting) {
          case iSettings.test2:
            // test2 is written through the generic object overload, but DEF is written as hex;
            // both are read back with GetSettingInt.
            m_Settings.WriteSetting(cSection, "test2", (object) value);
            break;
          case iSettings.DEF:
            m_Settings.WriteSettingHexInt(cSection, "DEF", value);
            break;
        }
      }
    }


    /// <summary>
    /// Indexer f?r double-Settings.
    /// </summary>
    /// <param name="Setting">Welches Setting ausgelesen bzw. gesetzt werden soll</param>
    /// <returns>Geben die double-Werte der Settings zur?ck</returns>
    public double this[dSettings Setting] {
      get {
        const string cSection = "tmp";
        if (Setting == dSettings.dbl1) {
          // A missing dbl1 key reads as 1, while any other enum value gives 0.
          return m_Settings.GetSettingFloat(cSection, "dbl1", 1);
        }
        return 0;
      }
      set {
        const string cSection = "tmp";
        if (Setting == dSettings.dbl1) {
          m_Settings.WriteSetting(cSection, "dbl1", (object) value);
        }
      }
    }
    #endregion
  } //internal class SettingsDebug


  /// <summary>
  /// Verschiedene allgemeine Konstanten
  /// </summary>
  public class TORLATIXBasics {
    /// <summary>
    /// Definiert das Verhalten der Methode SearchFile
    /// </summary>
    public enum eBASearchFlags : int {
      /// <summary>
      /// Im Assemblyverzeichnis suchen
      /// </summary>
      AsmPath = 0x1,
      /// <summary>
      /// Im SubOrdner des Assemblyverzeichnisses suchen
      /// </summary>
      AsmSubPath = 0x2,
      /// <summary>
      /// Im Applikationsverzeichnis suchen
      /// </summary>
      AppPath = 0x4,
      /// <summary>
      /// Im SubOrdner des Applikationsverzeichnisses suchen
      /// </summary>
      AppSubPath = 0x8,
      /// <summary>
      /// Im als Suchparameter mit ?bergebenen Verzeichnis suchen
      /// </summary>
      ExtraDir = 0x10,
      /// <summary>
      /// Im SubOrdner des als Suchparameter mit ?bergebenen Verzeichnisses suchen
      /// </summary>
      ExtraSubDir = 0x20,
      /// <summary>
      /// Mit den Suchparameten der Win32-Methode SearchPath suchen 
      /// </summary>
      SearchPath = 0x10000,
      /// <summary>
      /// Im ?bergebenen Verzeichnis, im Assemblyverzeichnis und im Applikationsverzeichnis suchen
      /// </summary>
      SearchAppDir = ExtraDir | AsmPath | AppPath,
      /// <summary>
      /// Im SubOrdner dieser Verzeichnisse suchen
      /// </summary>
      SearchBelowAppPath = ExtraSubDir | AsmSubPath | AppSubPath,
      /// <summary>
      /// Zuletzt auch in allen Unterverzeichnissen der durchsuchten Verzeichnisse suchen
      /// </summary>
      SearchSubDirs = 0x40,
      /// <summary>
      /// SearchSubDirs nur im Assembly- und Applikationsverzeichnis
      /// </summary>
      SubDirsOnlyOnApp = 0x80,
      /// <summary>
      /// Im gemeinsamen TORLATIX-Verzeichnis suchen
      /// </summary>
      SearchInTORLATIXFolder = 0x100,
      /// <summary>
      /// Alle Suchparameter verwenden
      /// </summary>
      All = -1,
      /// <summary>
      /// Alle Suchparameter au?er Searchpath verwenden
      /// </summary>
      AllLocal = ~SearchPath
    }


    /// <summary>
    /// Durchsucht verschiedene Verzeichnisse nach einer Datei 
    /// </summary>
    /// <param name="Filename">Dateiname ohne Pfad</param>
    /// <param name="ExtraDir">Verzeichnis, welches als erstes durchsucht wird. Falls der Parameter SubDir
    /// angegeben wurde, wird in einem Subordner dieses Verzeichnisses gesucht</param>
    /// <param name="AssemblyDir">Pfad des Assemblyverzeichnisses</param>
    /// <param name="SubDir">Name des Unterverzeichnisses in den verschiedenen Paths.</param>
    /// <param name="Flags">Gibt die Flags an, in welchen Verzeichnissen gesucht werden soll.</param>
    /// <param name="FoundDir">Verzeichnis, in welchem die Datei gefunden wurde</param>
    /// <returns>true, wenn die Datei gefunden wurde. Ansonsten false.</returns>
    public static bool SearchFile(string Filename, string ExtraDir, string AssemblyDir, string SubDir,
                                  eBASearchFlags Flags, out string FoundDir) {
      bool bFileFound = false;
      string sFileToFind = "";
      //FoundDir muss folgendes erhalten:
      //    Dir1\Dir2 - also ohne SubDir und ohne Datei

      //-1- Extra-Pfad ?berpr?fen
      if ((Flags & eBASearchFlags.ExtraDir) != 0) //Funktionswert != 0 ?
      {
        //-> Pr?fung erforderlich
        //Verzeichnis?berpr?fung
        sFileToFind = Path.Combine(ExtraDir, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }
      // Each later step runs only while nothing has been found, so the order ExtraDir,
      // ExtraSubDir, AsmPath, AsmSubPath, AppPath, AppSubPath, SearchPath is the search priority.
      if (!bFileFound && ((Flags & eBASearchFlags.ExtraSubDir) != 0)) {
        //-> Pr?fung Subdir erforderlich
        sFileToFind = Path.Combine(ExtraDir, SubDir);
        sFileToFind = Path.Combine(sFileToFind, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }

      //-2- Assembly-Pfad ?berpr?fen
      if (!bFileFound && ((Flags & eBASearchFlags.AsmPath) != 0)) {
        //-> Pr?fung erforderlich
        //Verzeichnis?berpr?fung
        sFileToFind = Path.Combine(AssemblyDir, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }
      if (!bFileFound && ((Flags & eBASearchFlags.AsmSubPath) != 0)) {
        //-> Pr?fung Subdir erforderlich
        sFileToFind = Path.Combine(AssemblyDir, SubDir);
        sFileToFind = Path.Combine(sFileToFind, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }

      //-3- App-Pfad ?berpr?fen
      if (!bFileFound && ((Flags & eBASearchFlags.AppPath) != 0)) {
        //-> Pr?fung erforderlich
        //Verzeichnis?berpr?fung
        sFileToFind = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }
      if (!bFileFound && ((Flags & eBASearchFlags.AppSubPath) != 0)) {
        //-> Pr?fung Subdir erforderlich
        sFileToFind = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, SubDir);
        sFileToFind = Path.Combine(sFileToFind, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }

      //-4- TORLATIX-Verzeichnis
      if (!bFileFound && ((Flags & eBASearchFlags.SearchInTORLATIXFolder) != 0)) {
        sFileToFind = Path.Combine(TORLATIXDefs.AbsCommonCompanyDataPath, Filename);
        if (File.Exists(sFileToFind)) {
          bFileFound = true;
        }
      }

      //-5- Unterverzeichnisse der durchsuchten Verzeichnisse
      if (!bFileFound && ((Flags & eBASearchFlags.SearchSubDirs) != 0)) {
        bool bOnlyApp = (Flags & eBASearchFlags.SubDirsOnlyOnApp) != 0;
        string[] sDirs = { (Flags & eBASearchFlags.ExtraDir) != 0 && !bOnlyApp ? ExtraDir : "",
                           (Flags & eBASearchFlags.AsmPath) != 0 ? AssemblyDir : "",
                           (Flags & eBASearchFlags.AppPath) != 0 ? AppDomain.CurrentDomain.BaseDirectory : "",
                           (Flags & eBASearchFlags.SearchInTORLATIXFolder) != 0 && !bOnlyApp ? TORLATIXDefs.AbsCommonCompanyDataPath : "" };
        foreach (string sDir in sDirs) {
          if (sDir.Length > 0 && Directory.Exists(sDir)) {
            string[] sFound = Directory.GetFiles(sDir, Filename, SearchOption.AllDirectories);
            if (sFound.Length > 0) {
              sFileToFind = sFound[0];
              bFileFound = true;
              break;
            }
          }
        }
      }

      //-3- Suchpfad des Betriebssystems
      if (!bFileFound && ((Flags & eBASearchFlags.SearchPath) != 0)) {
        //-> Pr?fung erforderlich
        //Verzeichnis?berpr?fung mittels Win32 API Call SearchPath
        StringBuilder sb = new StringBuilder(261);
        // 261 is MAX_PATH plus one, enough room for a full path and its terminator; a return of 0
        // means the file was not found.
        if (Win32Com.SearchPath(null, Filename, null, sb.Capacity,
                                sb, null) != 0) {
          sFileToFind = sb.ToString();
          bFileFound = true;
        }
      }

      //Retournieren + Verzeichnis zur?ckgeben
      FoundDir = sFileToFind.Length > 0 ? Path.GetDirectoryName(sFileToFind) : "";
      return bFileFound;
    } //function SearchFile

    #region NumberFormat
    /// <summary>
    /// The separator is cached on first use, so a later change of CurrentCulture, or a call on a
    /// thread with another culture, is not seen.
    /// </summary>
    private static string m_sDecSeparator = "";

    /// <summary>
    /// Ermittelt den systemabh?ngigen Dezimaltrenner
    /// </summary>
    public static string GetDecimalSeperator() {
      return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
    }

    /// <summary>
    /// Ersetzt das Dezimaltrennzeichen durch das richtige
    /// </summary>
    public static string ReplaceDecimalSeparator(string sValue) {
      // An empty cache triggers a lookup; a culture whose separator is empty would cause a lookup
      // on every call.
      if (m_sDecSeparator.Length == 0) {
        m_sDecSeparator = TORLATIXBasics.GetDecimalSeperator();
      }
      if (m_sDecSeparator == ".") {
        // Every comma is replaced, so a value that also holds thousands separators, such as
        // "1,234.5", becomes "1.234.5".
        return sValue.Replace(",", ".");
      }
      if (m_sDecSeparator == ",") {
        return sValue.Replace(".", ",");
      }
      // A separator other than "." or "," leaves the text unchanged.
      return sValue;
    }
    #endregion
  } //public class TORLATIXBasics


  /// <summary>
  /// DLL Win32 Functions
  /// </summary>
  class Win32Com {
    /// <summary>
    /// The SearchPath function searches for a file. Wrapper for native call
    /// http://pinvoke.net/default.aspx/kernel32.SearchPath
    /// </summary>
    [DllImport("kernel32.dll", EntryPoint = "SearchPath", SetLastError = true)]
    internal static extern int SearchPath(string lpPath, string lpFileName, string lpExtension, int nBufferLength,
                                          [Out] StringBuilder lpBuffer, int[] lpFilePart);
  } //class Win32Com
}

public class Win32 {
  // SetWindowPos flags
  public const int SWP_SHOWWINDOW = 0x40;
  public const int SWP_NOSIZE = 0x1;
  public const int SWP_NOMOVE = 0x2;
  public const int SWP_NOZORDER = 0x4;
  public const int SWP_NOACTIVATE = 0x0010;
  /// <summary>
  /// 0x0013 is SWP_NOSIZE | SWP_NOMOVE | SWP_NOACTIVATE, so the window changes only in Z order.
  /// </summary>
  public const int SWP_TOFRONT = 0x0013;
  /// <summary>
  /// Settings for hWndInsertAfter used in SetWindowPos
  /// </summary>
  public const int HWND_TOPMOST = -1;
  public const int HWND_NOTOPMOST = -2;
  public const int HWND_BOTTOM = 0x1;
  public const int HWND_TOP = 0x0;
  // WindowMessages
  public const int WM_COMMAND = 0x111;
  public const int WM_MOUSEDOWN = 0x0201;
  public const int WM_GETTEXT = 0x000D;
  public const int WM_GETTEXTLENGTH = 0x000E;
  // GetWindow() constants
  public const int GW_HWNDFIRST = 0x0000;
  public const int GW_HWNDNEXT = 0x0002;
  public const int GW_CHILD = 0x0005;
  public const int GW_OWNER = 0x0004;
  public const int GW_ENABLEDPOPUP = 0x0006;
  //Button MSGs
  public const int BM_CLICK = 0x00F5;
  // GetSystemMetrics() constants
  public const int SM_CXSCREEN = 0;
  public const int SM_CYSCREEN = 1;

  // Window Styles
  public const uint WS_OVERLAPPED = 0x00000000;
  public const uint WS_POPUP = 0x80000000;
  public const uint WS_CHILD = 0x40000000;
  public const uint WS_MINIMIZE = 0x20000000;
  public const uint WS_VISIBLE = 0x10000000;
  public const uint WS_DISABLED = 0x08000000;
  public const uint WS_CLIPSIBLINGS = 0x04000000;
  public const uint WS_CLIPCHILDREN = 0x02000000;
  public const uint WS_MAXIMIZE = 0x01000000;
  /// <summary>
  /// 0xC00000 is WS_BORDER | WS_DLGFRAME, so testing for a caption must compare against both bits,
  /// not check for any one of them.
  /// </summary>
  public const uint WS_CAPTION = 0xC00000; /* WS_BORDER or WS_DLGFRAME  */
  public const uint WS_BORDER = 0x00800000;
  public const uint WS_DLGFRAME = 0x00400000;
  public const uint WS_VSCROLL = 0x00200000;
  public const uint WS_HSCROLL = 0x00100000;
  public const uint WS_SYSMENU = 0x00080000;
  public const uint WS_THICKFRAME = 0x00040000;
  public const uint WS_GROUP = 0x00020000;
  public const uint WS_TABSTOP = 0x00010000;

  /// <summary>
  /// These share values with WS_GROUP and WS_TABSTOP; which meaning applies depends on whether the
  /// window is a top-level window or a control.
  /// </summary>
  public const uint WS_MINIMIZEBOX = 0x00020000;
  public const uint WS_MAXIMIZEBOX = 0x00010000;

  /// <summary>
  /// You can change the system timer resolution using the timeBeginPeriod and timeEndPeriod functions. Call timeBeginPeriod 
  /// to set the minimum resolution (in milliseconds) that an application or driver can use. Call timeEndPeriod 
  /// to clear a previously set minimum resolution. You must call timeEndPeriod the same number of times as it called timeBeginPeriod 
  /// in order to restore the system to its previous resolution. Use the TIMECAPS structure to determine the minimum and maximum 
  /// resolution supported by the system.
  /// </summary>
  [DllImport("winmm.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.SysUInt)]
  public static extern IntPtr timeBeginPeriod([InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] uint period);

  /// <summary>
  /// GetMonitorInfo reads Size first, so MonitorInformation.Size must be set to the struct's size
  /// before the call.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  public static extern Boolean GetMonitorInfo(IntPtr hWnd, ref MonitorInformation info);

  [SuppressUnmanagedCodeSecurity]
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  public static extern IntPtr MonitorFromWindow(IntPtr hWnd, uint flags);

  /// <summary>
  /// Determines whether a key is up or down at the time the function is called, 
  /// and whether the key was pressed after a previous call to GetAsyncKeyState.
  /// </summary>
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.I2)]
  public static extern short GetAsyncKeyState([InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] uint key);

  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  public static extern IntPtr SetCapture(IntPtr handle);

  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.Bool)]
  public static extern bool ReleaseCapture();

  /// <summary>
  /// Retrieves the time required to invert the caret's pixels.
  /// </summary>
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
  public static extern int GetCaretBlinkTime();

  /// <summary>
  /// Dispatches incoming sent messages, checks the thread message queue for a posted message, 
  /// and retrieves the message (if any exist).
  /// </summary>
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.Bool)]
  public static extern bool PeekMessage(out Message msg, [InAttribute()] IntPtr hWnd,
                                        [InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] uint messageFilterMin,
                                        [InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] uint messageFilterMax,
                                        [InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] uint flags);

  [DllImport("user32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
  // retrieves various system metrics and system configuration settings
  public static extern int GetSystemMetrics([InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int nIndex);

  /// <summary>
  /// With GW_HWNDFIRST and GW_HWNDNEXT this walks the sibling windows at the same level as the
  /// handle it is given.
  /// </summary>
  [DllImport("user32.dll", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.SysUInt)]
    // gets the next window in a sequential order of window handles
    // based on a starting hwnd and a flag in the wCmd param
    public static extern IntPtr GetWindow([InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hwnd,
                                        [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int wCmd);

  /// <summary>
  /// Changes the size, position, and Z order of a child, pop-up, or top-level window. 
  /// These windows are ordered according to their appearance on the screen. 
  /// The topmost window receives the highest rank and is the first window in the Z order.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("user32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
  public static extern int SetWindowPos([InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hwnd,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hWndInsertAfter,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int x,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int y,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int cx,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int cy,
                                  [InAttribute()] [MarshalAsAttribute(UnmanagedType.U4)] int wFlags);

  [SuppressUnmanagedCodeSecurity]
  [DllImport("user32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.SysUInt)]
  public static extern IntPtr GetForegroundWindow();

  /// <summary>
  /// Sends the specified message to a window or windows. The SendMessage function calls the window procedure 
  /// for the specified window and does not return until the window procedure has processed the message.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("user32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.SysUInt)]
  public static extern IntPtr SendMessageA([InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hWnd,
                                     [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int Msg,
                                     [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr wParam,
                                     [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] ref IntPtr lParam);

  /// <summary>
  /// Retrieves the identifier of the thread that created the specified window and, 
  /// optionally, the identifier of the process that created the window.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.U4)]
  public static extern int GetWindowThreadProcessId([InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hWnd,
                                              [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int lpdwProcessId);


  [SuppressUnmanagedCodeSecurity]
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
  public static extern int DrawMenuBar([InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int hWnd);



  [SuppressUnmanagedCodeSecurity]
  [DllImport("User32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.SysUInt)]
    // sends a message to the window and returns the result of its processing
    public static extern IntPtr SendMessage([InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr hwnd,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int wMsg,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int wparam,
                                      [InAttribute(), OutAttribute()] [MarshalAsAttribute(UnmanagedType.LPTStr)] StringBuilder lparam);

  /// <summary>
  /// kernel32.dll provides CreateProcess on desktop Windows.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
    // creates an instance of a .exe that will run
    public static extern int CreateProcess([InAttribute()] [MarshalAsAttribute(UnmanagedType.LPTStr)] string imageName,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.LPTStr)] string cmdLine,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr lpProcessAttributes,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr lpThreadAttributes,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int boolInheritHandles,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.I4)] int dwCreationFlags,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr lpEnvironment,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.SysUInt)] IntPtr lpszCurrentDir,
                                      [InAttribute()] [MarshalAsAttribute(UnmanagedType.LPArray,
                                                                          SizeConst = 128)] byte[] si,
                                      [InAttribute(), OutAttribute()] Win32.ProcessInfo pi);

  /// <summary>
  /// This import targets kernel32.dll; the runtime may overwrite the last error between calls, so
  /// prefer Marshal.GetLastWin32Error after an import declared with SetLastError.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
  [return: MarshalAsAttribute(UnmanagedType.I4)]
    // gets the error code indicating why a function has failed
    public static extern int GetLastError();

  [DllImport("kernel32", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.Bool)]
  public static extern bool QueryPerformanceFrequency(ref long PerformanceFrequency);

  [DllImport("kernel32", CharSet = CharSet.Auto)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAsAttribute(UnmanagedType.Bool)]
  public static extern bool QueryPerformanceCounter(ref long PerformanceCount);


  /// <summary>
  /// Retrieves a string from the specified section in an initialization file.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
  private static extern int GetPrivateProfileString(string lpAppName, string lpKeyName, string lpDefault,
                                             StringBuilder lpReturnedString, int nSize, string lpFileName);

  /// <summary>
  /// Retrieves a string from the specified section in an initialization file.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
  private static extern int GetPrivateProfileStringA([In] string lpApplicationName,
                                             [In] string lpKeyName,
                                             [In] string lpDefault,
                                             [Out] System.Text.StringBuilder lpReturnedString,
                                             [In] int nSize,
                                             [In] string lpFileName);

  /// <summary>
  /// Copies a string into the specified section of an initialization file.
  /// </summary>
  [SuppressUnmanagedCodeSecurity]
  [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
  public static extern int WritePrivateProfileStringA([In] string lpApplicationName,
                                                [In] string lpKeyName,
                                                [In] string lpString,
                                                [In] string lpFileName);

  public static short LoWord(uint l) {
    // The cast gives a signed result, so a low word of 0xFFFF becomes -1.
    return (short) (l & 0xffff);
  }

  public static short HiWord(uint l) {
    // The shift keeps only the top 16 bits, and the cast makes them signed, so 0x80000000 gives
    // -32768.
    return (short) (l >> 0x10);
  }

  /// <summary>
  /// Retrieves a string from the specified section in an initialization file.
  /// </summary>
  public static string GetINIString(string sIniFile, string sSection, string sKey, string sDefault) {
    // The buffer holds 255 characters, and GetPrivateProfileString cuts longer values off without
    // reporting an error.
    var lcx = new StringBuilder(255);
    GetPrivateProfileString(sSection, sKey, sDefault, lcx, lcx.Capacity, sIniFile);
    return lcx.ToString();
  }

  public static bool CreateProc(string ExeName, string CmdLine, Win32.ProcessInfo pi)
  {
    // A ProcessInfo created here stays local, so a caller that passes null cannot see the process
    // or thread handles.
    if (pi == null) {
      pi = new ProcessInfo();
    }
    // The 128-byte zeroed block stands for STARTUPINFO, matching SizeConst = 128 in the import.
    byte[] si = new byte[128];
    int ret;
    ret = CreateProcess(ExeName, CmdLine,IntPtr.Zero, IntPtr.Zero, 0, 0,
        IntPtr.Zero, IntPtr.Zero, si, pi);

    //Fehler aufgetreten?
    if (ret == 0) {
      return false;
    }

    return true;
  }

  /// <summary>
  /// Combines a low and a high word into one 32 bit value
  /// </summary>
  public static uint MakeUInt32(short l, short r) {
    // Masking each half to 16 bits stops a negative short from sign-extending into the other half;
    // MakeUInt32(-1, 1) gives 0x0001FFFF.
    return (uint) ((l & 0xffff) | ((r & 0xffff) << 0x10));
  }

  public static int GetSystemMetricsX() {
    return GetSystemMetrics(SM_CXSCREEN);
  }

  public static int GetSystemMetricsY() {
    return GetSystemMetrics(SM_CYSCREEN);
  }

  /// <summary>
  /// Sets the window to the size of the whole screen
  /// </summary>
  public static void SetWndFullScreen(IntPtr hWnd) {
    // SM_CXSCREEN and SM_CYSCREEN give the size of the primary monitor, so on a multi-monitor
    // system the window covers only that monitor at 0,0.
    SetWindowPos(hWnd, new IntPtr(HWND_TOP), 0, 0, GetSystemMetricsX(), GetSystemMetricsY(), SWP_SHOWWINDOW);
  }

  /// <summary>
  /// Reads the text of a window
  /// </summary>
  public static string GetWindowText(IntPtr WindowHandle) {
    IntPtr length;
    IntPtr lParam = IntPtr.Zero;
    length = SendMessageA(WindowHandle, WM_GETTEXTLENGTH, IntPtr.Zero, ref lParam);
    // One more character is reserved for the terminating null, because WM_GETTEXT copies at most
    // that many characters including the terminator.
    StringBuilder sb = new StringBuilder(length.ToInt32() + 1);
    SendMessage(WindowHandle, WM_GETTEXT, length.ToInt32() + 1, sb);
    return sb.ToString();
  }

  /// <summary>
  /// Searches the windows beginning with hWnd for one whose text contains sTitle
  /// </summary>
  public static IntPtr FindWindowWithTitle(IntPtr hWnd, string sTitle) {
    // ToInt32 throws OverflowException on a 64-bit process if a handle does not fit in 32 bits;
    // the loop ends at the null handle.
    for (IntPtr hCurrent = GetWindow(hWnd, GW_HWNDFIRST); hCurrent.ToInt32() != 0; hCurrent = GetWindow(hCurrent, GW_HWNDNEXT)) {
      string sText = GetWindowText(hCurrent);
      // The match is a case-sensitive, culture-aware substring test, so an empty sTitle matches
      // the first window.
      if (sText.IndexOf(sTitle) >= 0) {
        return hCurrent;
      }
    }
    return IntPtr.Zero;
  }



  /// <summary>
  /// The field order follows the native MSG layout, because PeekMessage fills this struct by
  /// position.
  /// </summary>
  public struct Message {
    public IntPtr hWnd;
    public WindowMessage msg;
    public IntPtr wParam;
    public IntPtr lParam;
    public uint time;
    public System.Drawing.Point p;
  }

  [StructLayout(LayoutKind.Sequential)]
  public class ProcessInfo
  {
    public IntPtr hProcess;
    public IntPtr hThread;
    public int ProcessId;
    public int ThreadId;
  }


  public enum MouseButtons : int {
    Left = 0x0001,
    Right = 0x0002,
    /// <summary>
    /// Middle and Side1 share their values with MK_MBUTTON and MK_XBUTTON1 in wParam, which differ
    /// from the VK_ codes.
    /// </summary>
    Middle = 0x0010,
    Side1 = 0x0020,
    Side2 = 0x0040
  }
  public enum WindowMessage : uint {
    Destroy = 0x0002u,
    Close = 0x0010u,
    Quit = 0x0012u,
    Paint = 0x000F,
    SetCursor = 0x0020u,
    ActivateApplication = 0x001Cu,
    EnterMenuLoop = 0x0211u,
    ExitMenuLoop = 0x0212u,
    NonClientHitTest = 0x0084u,
    PowerBroadcast = 0x0218u,
    SystemCommand = 0x0112u,
    GetMinMax = 0x0024u,
    Sizing = 0x0214u,

    /// <summary>
    /// The WM_KEYDOWN message is posted to the window with the keyboard focus when a nonsystem 
    /// key is pressed. A nonsystem key is a key that is pressed when the ALT key is not pressed.
    /// </summary>
    KeyDown = 0x0100,
    /// <summary>
    /// The WM_KEYUP message is posted to the window with the keyboard focus when a nonsystem 
    /// key is released. A nonsystem key is a key that is pressed when the ALT key is not pressed, 
    /// or a keyboard key that is pressed when a window has the keyboard focus.
    /// </summary>
    KeyUp = 0x0101,
    /// <summary>
    /// The WM_CHAR message is posted to the window with the keyboard focus when the WM_KEYDOWN message is translated by the TranslateMessage function. 
    /// The WM_CHAR message contains the character code of the key that was pressed.
    /// </summary>
    Character = 0x0102,
    /// <summary>
    /// The WM_SYSKEYDOWN message is posted to the window with the keyboard focus when the user presses the F10 key 
    /// (which activates the menu bar) or holds down the ALT key and then presses another key. 
    /// It also occurs when no window currently has the keyboard focus; in this case, the WM_SYSKEYDOWN message is sent to the active window. 
    /// The window that receives the message can distinguish between these two contexts by checking the context code in the lParam parameter.
    /// </summary>
    SystemKeyDown = 0x0104,
    /// <summary>
    /// The WM_SYSKEYUP message is posted to the window with the keyboard focus when the user releases a key that was pressed while the ALT key was held down. 
    /// It also occurs when no window currently has the keyboard focus; in this case, the WM_SYSKEYUP message is sent to the active window. 
    /// The window that receives the message can distinguish between these two contexts by checking the context code in the lParam parameter.
    /// </summary>
    SystemKeyUp = 0x0105,
    /// <summary>
    /// The WM_SYSCHAR message is posted to the window with the keyboard focus when the WM_SYSKEYDOWN message is translated by the TranslateMessage function. 
    /// It specifies the character code of a system character key — that is, a character key that is pressed while the ALT key is down.
    /// </summary>
    SystemCharacter = 0x0106,

    MouseMove = 0x0200,
    LeftButtonDown = 0x0201,
    LeftButtonUp = 0x0202,
    LeftButtonDoubleClick = 0x0203,
    RightButtonDown = 0x0204,
    RightButtonUp = 0x0205,
    RightButtonDoubleClick = 0x0206,
    MiddleButtonDown = 0x0207,
    MiddleButtonUp = 0x0208,
    MiddleButtonDoubleClick = 0x0209,
    MouseWheel = 0x020A,
    XButtonDown = 0x020B,
    XButtonUp = 0x020C,
    XButtonDoubleClick = 0x020D,
    /// <summary>
    /// MouseFirst is 0x0201 here, so MouseMove at 0x0200 falls outside a MouseFirst..MouseLast
    /// range filter.
    /// </summary>
    MouseFirst = 0x0201,
    MouseLast = 0x020D,

    /// <summary>
    /// WM_ENTERSIZEMOVE is sent once to a window after it enters the moving or sizing modal loop. The window enters the moving or sizing modal loop when the user clicks and 
    /// holds the mouse button over the title bar or sizing border.
    /// </summary>
    EnterSizeMove = 0x0231,
    /// <summary>
    /// WM_EXITSIZEMOVE is sent one time to a window, after it has exited the moving or sizing modal loop. The window enters the moving or sizing modal loop when the user clicks and 
    /// holds the mouse button over the title bar or sizing border.
    /// </summary>
    ExitSizeMove = 0x0232,
    
    Size = 0x5,
  }
  public struct MinMaxInformation {
    public System.Drawing.Point reserved;
    public System.Drawing.Point MaxSize;
    public System.Drawing.Point MaxPosition;
    public System.Drawing.Point MinTrackSize;
    public System.Drawing.Point MaxTrackSize;
  }


  /// <summary>
  /// The Windows structure holds RECT values (left, top, right, bottom), while
  /// System.Drawing.Rectangle holds X, Y, Width and Height, so Width and Height come back as the
  /// right and bottom edges.
  /// </summary>
  public struct MonitorInformation {
    public uint Size;
    public System.Drawing.Rectangle MonitorRectangle;
    public System.Drawing.Rectangle WorkRectangle;
    public uint Flags;
  }
}
