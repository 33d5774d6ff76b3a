/*
 * Reads and writes typed values in a Windows .ini file through the kernel32 private-profile calls.
 * Each OpenDocument overload, and each constructor that forwards to one, turns its arguments into
 * a root path and a sub path and passes them to BuildDocumentPath. BuildDocumentPath resolves the
 * full .ini path, records whether its folder exists, and sets m_bNoDocument and LocalError. The
 * Get accessors read raw text with GetPrivateProfileStringA, parse it, and fall back to the
 * caller's default. The write accessors create the folder on demand and format values so that the
 * readers can parse them back. Static fields set through SetGlobalParameters are shared by every
 * instance.
 */
namespace TORLATIX.Basics
{
  using System;
  using System.Runtime.InteropServices;
  using System.Windows.Forms;
  using System.Text;
  using System.IO;

  public class TORLATIXSettings
  {
    #region CONSTANTS

    private const string csClassName = "TORLATIXSettings";

    #endregion


    #region PUBLIC ENUMS

    /// <summary>
    /// Numbering starts at 1, so a zero or out-of-range value matches no case in OpenDocument and
    /// leaves both paths empty, which BuildDocumentPath then treats as an unset root.
    /// </summary>
    public enum eSELocations
    {
      DefaultW8 = 1,
      DefaultMisc,
      AllUsersW8,
      AllUsersMisc,
      CurrUserW8,
      CurrUserMisc,
      AppDir,
      AppDirSettings
    }


    #endregion


    #region FIELDS

    /// <summary>
    /// Set to 1 by a failure in path building, folder creation or CreateDocument, and back to 0
    /// only when BuildDocumentPath succeeds; failures are reported here rather than thrown.
    /// </summary>
    public int LocalError;

    #endregion


    #region MEMBERS

    /// <summary>
    /// Per-instance request from the AppDir locations to root the document in the application base
    /// directory; BuildDocumentPath clears it once it has used it for a relative root.
    /// </summary>
    private bool instDocumentsInApplicationDir;
    private static bool ms_bSettingsConfigRead = false;

    #endregion


    #region DLL IMPORTS

    /// <summary>
    /// Copies the value of Section/Key into the buffer and returns the number of characters copied,
    /// without the terminator; a missing key copies lpDefault instead, and a value longer than the
    /// buffer is truncated.
    /// </summary>
    [DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileStringA", CharSet = CharSet.Ansi)]
    private static extern int GetPrivateProfileStringA(string lpApplicationName, string lpKeyName,
                                                       string lpDefault, StringBuilder lpReturnedString,
                                                       int nSize, string lpFileName);

    [DllImport("kernel32.dll", EntryPoint = "WritePrivateProfileStringA", CharSet = CharSet.Ansi)]
    private static extern int WritePrivateProfileStringA(string lpApplicationName, string lpKeyName, string lpString, string lpFileName);

    #endregion


    #region GLOBAL FIELDS

    /// <summary>
    /// Root used by BuildDocumentPath whenever the caller passes an empty root.
    /// </summary>
    private static string ms_sConfigPath = "";

    /// <summary>
    /// True once the folder holding the .ini file is known to exist; while it is false the write
    /// accessors call VerifyDocumentPath first.
    /// </summary>
    private bool m_bDocumentPathVerified = false;
    /// <summary>
    /// While true, every read returns the caller's default, every write is skipped and
    /// CreateDocument returns false.
    /// </summary>
    private bool m_bNoDocument = false;

    private static string ms_AppPath = "";

    private static string ms_AppSubPath = "";

    /// <summary>
    /// Static counterpart of instDocumentsInApplicationDir that applies to all instances; path
    /// building reads it but does not clear it.
    /// </summary>
    private static bool ms_DocumentsInApplicationDir = false;

    /// <summary>
    /// Full path of the .ini file including the ".ini" extension added by BuildDocumentPath; empty
    /// until a path has been built.
    /// </summary>
    private string m_sDocumentPath = "";

    public static string AppPath
    {
      get
      {
        return ms_AppPath;
      }
      set
      {
        ms_AppPath = value;
      }
    }

    public static string AppSubPath
    {
      get
      {
        return ms_AppSubPath;
      }
      set
      {
        ms_AppSubPath = value;
      }
    }

    public static bool DocumentsInApplicationDir
    {
      get
      {
        return ms_DocumentsInApplicationDir;
      }
      set
      {
        ms_DocumentsInApplicationDir = value;
      }
    }

    public bool HasDocument
    {
      get
      {
        return !m_bNoDocument;
      }
    }

    public bool DocumentExists
    {
      get
      {
        // Checks the disk on every call, so it turns true only after CreateDocument or a first
        // write has made the file.
        return File.Exists( m_sDocumentPath );
      }
    }

    public string DocumentPath
    {
      get
      {
        return m_sDocumentPath;
      }
    }

    #endregion


    #region CONSTRUCTORS

    #region PUBLIC CONSTRUCTORS

    /// <summary>
    /// No path is built, so every accessor works on the caller's defaults until an OpenDocument
    /// call succeeds.
    /// </summary>
    public TORLATIXSettings()
    {
      m_bNoDocument = true;
    }

    public TORLATIXSettings( string mDocument )
    {
      OpenDocument( mDocument );
    }

    public TORLATIXSettings( string mAppName, string mDocument )
    {
      OpenDocument( mAppName, mDocument );
    }

    public TORLATIXSettings( TORLATIXSettings.eSELocations Location, string mDocument )
    {
      OpenDocument( Location, mDocument );
    }

    public TORLATIXSettings( string mAppPath, string mAppSubPath, string mDocument )
    {
      OpenDocument( mAppPath, mAppSubPath, mDocument );
    }

    #endregion

    #endregion


    #region METHODS

    #region PUBLIC METHODS

    /// <summary>
    /// These static values are read when a document is opened, so they must be set before the
    /// instances that rely on them open their documents; paths already built are not updated.
    /// </summary>
    public static void SetGlobalParameters( string mAppPath, string mAppSubPath, bool mDocumentsInApplicationDir )
    {
      ms_AppPath = mAppPath;
      ms_AppSubPath = mAppSubPath;
      ms_DocumentsInApplicationDir = mDocumentsInApplicationDir;
    }

    /// <summary>
    /// Uses the static AppPath and AppSubPath from SetGlobalParameters as root and sub path for the
    /// given document name.
    /// </summary>
    public void OpenDocument( string mDocument )
    {
      string AppPath, AppSubPath, Document;

      AppPath = ms_AppPath;
      AppSubPath = ms_AppSubPath;
      Document = mDocument;
      BuildDocumentPath( AppPath, AppSubPath, Document );
    }

    /// <summary>
    /// An empty app name selects the shared misc-settings folder; otherwise the root becomes
    /// CompanyName, mAppName and SettingsSubFolder joined, which, if relative, is later placed
    /// under the application directory or the common data path.
    /// </summary>
    public void OpenDocument( string mAppName, string mDocument )
    {
      if( mAppName.Length == 0 )
      {
        BuildDocumentPath( TORLATIXDefs.AppDataPathMiscSettings, "", mDocument );
      }
      else
      {
        BuildDocumentPath( Path.Combine( TORLATIXDefs.CompanyName, mAppName, TORLATIXDefs.SettingsSubFolder ),
                           "", mDocument );
      }
    }

    /// <summary>
    /// Default and AllUsers variants share one folder as root, CurrUser variants use that folder as
    /// the sub path under AbsUserDataPath, and the AppDir variants leave the root empty and set the
    /// per-instance flag so the application base directory becomes the base.
    /// </summary>
    public void OpenDocument( TORLATIXSettings.eSELocations Location, string mDocument )
    {
      string sRootPath, sSubPath, Document;

      sRootPath = sSubPath = "";
      Document = mDocument;

      switch( Location )
      {
        case eSELocations.DefaultW8:
        case eSELocations.AllUsersW8:
          sRootPath = TORLATIXDefs.AppDataPathW8Settings;
          break;

        case eSELocations.DefaultMisc:
        case eSELocations.AllUsersMisc:
          sRootPath = TORLATIXDefs.AppDataPathMiscSettings;
          break;

        case eSELocations.CurrUserW8:
          sRootPath = TORLATIXDefs.AbsUserDataPath;
          sSubPath = TORLATIXDefs.AppDataPathW8Settings;
          break;

        case eSELocations.CurrUserMisc:
          sRootPath = TORLATIXDefs.AbsUserDataPath;
          sSubPath = TORLATIXDefs.AppDataPathMiscSettings;
          break;

        // The root stays empty: BuildDocumentPath first substitutes ms_sConfigPath, and with the
        // flag set an empty root is no longer an error.
        case eSELocations.AppDir:
          instDocumentsInApplicationDir = true;
          break;

        case eSELocations.AppDirSettings:
          instDocumentsInApplicationDir = true;
          sSubPath = TORLATIXDefs.SettingsSubFolder;
          break;
      }
      BuildDocumentPath( sRootPath, sSubPath, Document );
    }

    /// <summary>
    /// Passes the caller's root and sub path through unchanged; a rooted root is used as is, a
    /// relative one is placed under a base folder.
    /// </summary>
    public void OpenDocument( string mAppPath, string mAppSubPath, string mDocument )
    {
      string AppPath, AppSubPath, Document;

      AppPath = mAppPath;
      AppSubPath = mAppSubPath;
      Document = mDocument;

      BuildDocumentPath( AppPath, AppSubPath, Document );
    }

    // creates an empty file if the document does not exist
    public bool CreateDocument()
    {
      // Returns true when the file already existed or was created empty; any exception while
      // creating the folder or the file marks the document unusable and returns false.
      if( m_bNoDocument ) return false;

      try
      {
        VerifyDocumentPath();

        if( !File.Exists( m_sDocumentPath ) )
        {
          FileStream fsFile;
          fsFile = File.Create( m_sDocumentPath );
          // Closing the stream releases the handle that File.Create leaves open, so the profile
          // calls can open the file afterwards.
          fsFile.Close();
        }
      }
      catch
      {
        LocalError = 1;
        m_bNoDocument = true;
        return false;
      }

      return true;
    }

    #region READ ACCESSORS

    public string GetSettingString( string Section, string Key, string DefValue )
    {
      if( m_bNoDocument ) return DefValue;

      int         ret;
      StringBuilder buf = new StringBuilder(256);

      // DefValue is handed to the API here, so a missing key returns DefValue itself; only when
      // both the key and DefValue are missing or empty does ret become 0, and then "" is returned.
      ret = GetPrivateProfileStringA(Section, Key, DefValue, buf, buf.Capacity, m_sDocumentPath);

      if( ret > 0 )
      {
        string sOut = buf.ToString(0, ret);
        // Strips every leading and trailing double quote, undoing the quotes WriteSetting adds: a
        // stored "abc" in quotes reads back as abc, and a value that really ends in a quote loses
        // it.
        sOut = sOut.Trim( new char[] { '"' });
        return sOut;
      }
      else
      {
        // errors will result in returning an empty string
        return "";
      }
    }

    public int GetSettingInt( string Section, string Key, int DefValue )
    {
      if( m_bNoDocument ) return DefValue;

      int         ret;
      StringBuilder buf = new StringBuilder(256);
      int out_value;

      // An empty lpDefault makes a missing key return 0 characters, which leads to DefValue.
      ret = GetPrivateProfileStringA(Section, Key, "", buf, buf.Capacity, m_sDocumentPath);

      if( ret > 0 )
      {
        // Decimal text is tried first; e.g. "42" returns 42.
        if( int.TryParse( buf.ToString(0, ret), out out_value ) )
        {   // successfully read as integer
          return out_value;
        }
        else
        {
          out_value = DefValue;
          try
          {   // cast assuming this is hex
            // Base-16 conversion accepts an optional 0x prefix, so text from WriteSettingHexInt
            // reads back: "0x1F" gives 31 and "0xFFFFFFFF" gives -1, while text that is neither
            // decimal nor hex leaves DefValue.
            out_value = Convert.ToInt32( buf.ToString( 0, ret ), 16 );
          }
          catch
          {   // do nothing, report default value
          }
          return out_value;
        }
      }
      else
      {   // errors will result in DefValue
        return DefValue;
      }
    }

    public double GetSettingFloat( string Section, string Key, double DefValue )
    {
      if( m_bNoDocument ) return DefValue;

      int         ret;
      StringBuilder buf = new StringBuilder(256);
      double      out_value;

      ret = GetPrivateProfileStringA(Section, Key, "", buf, buf.Capacity, m_sDocumentPath);

      if( ret > 0 )
      {
        string sDouble = buf.ToString(0, ret);
        // The raw text passes through TORLATIXBasics.ReplaceDecimalSeparator before
        // double.TryParse, which parses with the current culture; unparsable text yields DefValue.
        sDouble = TORLATIXBasics.ReplaceDecimalSeparator( sDouble );

        if( double.TryParse( sDouble, out out_value ) )
        {   // successfully read as double
          return out_value;
        }
        else
        {
          return DefValue;
        }
      }
      else
      {   // errors will result in DefValue
        return DefValue;
      }
    }

    public bool GetSettingBool( string Section, string Key, bool DefValue )
    {
      if( m_bNoDocument ) return DefValue;

      int         ret;
      StringBuilder buf = new StringBuilder(256);
      int out_value;

      ret = GetPrivateProfileStringA(Section, Key, "", buf, buf.Capacity, m_sDocumentPath);

      if( ret > 0 )
      {
        // Only integer text counts: "0" is false, any other integer such as "1" or "-5" is true,
        // and words such as "true" fall back to DefValue; this matches the 1 or 0 that
        // WriteSetting stores.
        if( int.TryParse( buf.ToString(0, ret), out out_value ) )
        {   // successfully parsed as integer, evaluate zero vs. non-zero
          return out_value == 0 ? false : true;
        }
        else
        {   // not successfully parsed as integer
          return DefValue;
        }
      }
      else
      {   // errors will result in DefValue
        return DefValue;
      }
    }

    public object GetSetting( string Section, string Key, object DefValue )
    {
      if( m_bNoDocument ) return DefValue;

      int         ret;
      StringBuilder buf = new StringBuilder(256);

      ret = GetPrivateProfileStringA(Section, Key, "", buf, buf.Capacity, m_sDocumentPath);

      if( ret > 0 )
      {
        // The runtime type of DefValue selects the parse, so DefValue must not be null once a
        // value is found; bool, string, int, uint and double follow the typed getters, and any
        // other type returns DefValue unchanged.
        Type typeofValue = DefValue.GetType();

        // boolean can be shortened, as they are stored as decimals
        if( typeofValue == typeof( bool ) )
        {
          int out_value;
          if( int.TryParse( buf.ToString(0, ret), out out_value ) )
          {   // successfully parsed as integer, evaluate zero vs. non-zero
            return out_value == 0 ? false : true;
          }
          else
          {   // not successfully parsed as integer
            return DefValue;
          }
        }
        else if( typeofValue == typeof( string ) )
        {   // remove leading and trailing "
          string sOut = buf.ToString(0, ret);
          sOut = sOut.Trim( new char[] { '"' });
          return sOut;
        }
        else if( typeofValue == typeof( int ) )
        {
          int out_value;
          if( int.TryParse( buf.ToString(0, ret), out out_value ) )
          {   // successfully read as integer
            return out_value;
          }
          else
          {
            // Unboxing cast that is valid because DefValue was just found to be a boxed int.
            out_value = (int)DefValue;
            try
            {   // cast assuming this is hex
              out_value = Convert.ToInt32( buf.ToString( 0, ret ), 16 );
            }
            catch
            {   // do nothing, report default value
            }
            return out_value;
          }
        }
        else if( typeofValue == typeof( uint ) )
        {
          uint out_value;
          if( uint.TryParse( buf.ToString(0, ret), out out_value ) )
          {   // successfully read as integer
            return out_value;
          }
          else
          {
            out_value = (uint)DefValue;
            try
            {
              // Same hex fallback for unsigned values: "0xFFFFFFFF" fails uint.TryParse but
              // converts to 4294967295.
              out_value = Convert.ToUInt32( buf.ToString( 0, ret ), 16 );
            }
            catch
            {   // do nothing, report default value
            }
            return out_value;
          }
        }
        else if( typeofValue == typeof( double ) )
        {
          double out_value;
          string sDouble = buf.ToString(0, ret);
          sDouble = TORLATIXBasics.ReplaceDecimalSeparator( sDouble );

          if( double.TryParse( sDouble, out out_value ) )
          {   // successfully read as double
            return out_value;
          }
          else
          {   // not successfully parsed as double
            return DefValue;
          }
        }
        else
        {
          return DefValue;
        }
      }
      else
      {   // errors will result in DefValue
        return DefValue;
      }
    }

    #endregion


    #region WRITE ACCESSORS

    public void WriteSetting( string Section, string Key, object Value )
    {
      StringBuilder buf = new StringBuilder(256);

      if( m_bNoDocument ) return;
      // Creates the folder before the write when BuildDocumentPath did not find it.
      if( !m_bDocumentPathVerified ) VerifyDocumentPath();

      // Booleans are stored as 1 or 0 and strings are wrapped in double quotes so that the readers
      // parse them back; other values are written with ToString, which for double follows the
      // current culture.
      if( Value.GetType() == typeof( bool ) )
      {
        Value = (bool)Value == true ? 1 : 0;
      }
      else if( Value.GetType() == typeof( string ) )
      {
        Value = "\"" + Value + "\"";
      }

      WritePrivateProfileStringA( Section, Key, Value.ToString(), m_sDocumentPath );
    }

    public void WriteSettingHexInt( string Section, string Key, int Value )
    {
      StringBuilder buf = new StringBuilder(256);

      if( m_bNoDocument ) return;
      if( !m_bDocumentPathVerified ) VerifyDocumentPath();

      // Writes e.g. 255 as "0xFF" and -1 as "0xFFFFFFFF"; the hex fallback in GetSettingInt and
      // GetSetting reads these back.
      WritePrivateProfileStringA( Section, Key, string.Format( "0x{0:X}", Value ), m_sDocumentPath );
    }

    #endregion

    #endregion


    #region PRIVATE METHODS

    private void VerifyDocumentPath()
    {
      try
      {
        // Creates the parent folder of the .ini file when it is missing; failing to resolve or
        // create it marks the document unusable.
        if( !Directory.Exists( Directory.GetParent( m_sDocumentPath ).FullName ) )
        {
          Directory.CreateDirectory( Directory.GetParent( m_sDocumentPath ).FullName );
          m_bDocumentPathVerified = true;
        }
      }
      catch
      {
        LocalError = 1;
        m_bNoDocument = true;
      }
    }

    private void BuildDocumentPath( string mAppPath, string mAppSubPath, string mDocument )
    {
      // An empty root falls back to ms_sConfigPath; if the root is still empty and neither
      // application-directory flag is set, or the document name is empty, the instance is marked
      // as having no document.
      if( !ms_bSettingsConfigRead )
      {
        ms_bSettingsConfigRead = true;
      }

      if( mAppPath.Length == 0 )
      {
        mAppPath = ms_sConfigPath;
      }

      if( mAppPath.Length == 0 && !instDocumentsInApplicationDir && !ms_DocumentsInApplicationDir
          || mDocument.Length == 0 )
      {
        LocalError = 1;
        m_bNoDocument = true;
        return;
      }

      try
      {
        // is it a rooted path?
        if( Path.IsPathRooted( mAppPath ) )
        {
          m_sDocumentPath = "";
        }
        else if( instDocumentsInApplicationDir || ms_DocumentsInApplicationDir )
        {
          m_sDocumentPath = AppDomain.CurrentDomain.BaseDirectory;
          // The per-instance flag is used up here, so a later OpenDocument on the same instance
          // needs an AppDir location again to get the same base.
          instDocumentsInApplicationDir = false;
        }
        else
        {
          m_sDocumentPath = TORLATIXDefs.AbsCommonDataPath;
        }

        m_sDocumentPath = Path.Combine( m_sDocumentPath, mAppPath );

        if( mAppSubPath.Length != 0 )
        {
          m_sDocumentPath = Path.Combine( m_sDocumentPath, mAppSubPath );
        }

        // Records whether the folder exists so the write accessors know to create it first.
        if( !Directory.Exists( m_sDocumentPath ) )
        {
          m_bDocumentPathVerified = false;
        }
        else
        {
          m_bDocumentPathVerified = true;
        }

        m_sDocumentPath = Path.Combine( m_sDocumentPath, mDocument + ".ini" );

        // if the document already exists, update the attribute so that it can be altered in all cases
        if( File.Exists( m_sDocumentPath ) )
        {
          // Resets attributes such as read-only so that later writes to an existing file can
          // succeed.
          File.SetAttributes( m_sDocumentPath, FileAttributes.Normal );
        }

        LocalError = 0;
        m_bNoDocument = false;
      }
      catch
      {
        LocalError = 1;
        m_bNoDocument = true;
      }
    }

    #endregion

    #endregion
  }
}
