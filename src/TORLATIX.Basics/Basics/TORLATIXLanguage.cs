using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.IO;
using System.Windows.Forms;
using System.Text;
using TORLATIX.DebugUtilities;

namespace TORLATIX.Basics
{
	/// <summary>
	/// Summary description for TORLATIXLanguage.
	/// </summary>
	public class TORLATIXLanguage
	{
		#region Public enumerations

		/// <summary>
		/// Defines constants for all supported languages
		/// </summary>
		public enum eLanguages {lng_None = 999999, lngAUSTRALIA = 0, lngAUSTRIA, lngBAHRAIN, lngBELGIUM_FR, lngBELGIUM_GE, lngBELGIUM_NL, lngBRASIL, lngCANADA_EN, 
				lngCANADA_FR, lngCHINA_SIMPL, lngCHINA_TRAD, lngCROATIA, lngCZECH_REP, lngDENMARK, lngESTONIA, lngFINLAND, lngFRANCE, lngGERMANY, lngGREECE, 
				lngHUNGARY, lngICELAND, lngIRELAND, lngITALY, lngKUWAIT, lngMALAYSIA, lngNETHERLANDS, lngNEW_ZEALAND, lngNORWAY, lngOMAN, lngPOLAND, lngPORTUGAL, 
				lngQATAR, lngROMANIA, lngRUSSIA, lngSAUDIARABIA, lngSINGAPORE, lngSLOVAKIA, lngSLOVENIA, lngSOUTHAFRICA, lngSPAIN, lngSRILANKA, lngSUISSE_FR, 
				lngSUISSE_GE, lngSUISSE_IT, lngSWEDEN, lngTURKEY, lngUAE, lngUK, lngUSA}

		/// <summary>
		/// Defines constants for debug flags
		/// </summary>
		private enum eDebugFlags: uint {None = (UInt32)0, DebugLngFileLoading = (UInt32)0x1, All = (UInt32)0xffffffff}

		private enum eLngFileMode {AppOther = 1, AppValvaRia8 = 2, AppScanEx = 3};

		#endregion

		#region Public struct defintition
		
		/// <summary>
		/// Defines the structure for a new language
		/// </summary>
		public struct ISOLanguage
		{
			public string sValvaRiaName;
			public string sISOName;
			public eLanguages cLngConst;

			internal ISOLanguage (string ValvaRiaName, string ISOName, eLanguages LngConst)
			{
				sValvaRiaName = ValvaRiaName;
				sISOName = ISOName;
				cLngConst = LngConst;
			}
		}

		/// <summary>
		/// Delegate for the event "LanguageChange"
		/// </summary>
		public delegate void LanguageChangeEvent(eLanguages NewLanguage);

		#endregion

		#region Declaration section

		/*
		 * Definition of constants:
		 */
		private const string csClassName = "TORLATIXLanguage";
		private const string csSectionKeySep = "|";
		private const string csNewLineMark1 = "{BR}";
		private const string csNewLineMark2 = "<br>";

		/// <summary>
		/// Internal handler for event "LanguageChange"
		/// </summary>
		private LanguageChangeEvent	m_eLanguageChange;

		/// <summary>
		/// Currently activated language
		/// </summary>
		private eLanguages m_CurrentLanguage = eLanguages.lng_None;
		/// <summary>
		/// Defines in which way language files are stored within the BaseDir
		/// </summary>
		private eLngFileMode m_LngFileMode = eLngFileMode.AppOther;
		/// <summary>
		/// The application name
		/// </summary>
		private string m_sAppName;
		/// <summary>
		/// Points to the basic directory which contains all language files
		/// </summary>
		private DirectoryInfo m_oBaseDir;
		/// <summary>
		/// Points to the basic directory which contains all language files as string
		/// </summary>
		private string m_sBasePath;
		/// <summary>
		/// Delimiter for lng file parsing
		/// </summary>
		private char [] Delimiter = {'='};
		/// <summary>
		/// Stores for each language the key and the corresponding value
		/// </summary>
		private Hashtable m_oElementList = new Hashtable();
		/// <summary>
		/// Stores information for each language depending upon the ISO convention
		/// </summary>
		private Hashtable m_oIsoCode = new Hashtable();
		/// <summary>
		/// Defines the mark char for a new line in a ressource file (see m_sNewLineMark)
		/// </summary>
		private char m_cMarkStart = '{';
		/// <summary>
		/// Defines the mark for a new line in a ressource file: "{BR}" (BR stands for break)
		/// </summary>
		private string m_sNewLineMark = csNewLineMark1;


		private TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes 	m_Debugflags;
		private eDebugFlags	m_DebugflagsCls;

		#endregion

		#region Native ini file access

		[DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileStringW", CharSet = CharSet.Unicode)]
		private static extern int GetPrivateProfileStringW(string lpApplicationName, string lpKeyName, string lpDefault, StringBuilder lpReturnedString, int nSize, string lpFileName);

		[DllImport("kernel32.dll", EntryPoint = "WritePrivateProfileStringW", CharSet = CharSet.Unicode)]
		private static extern int WritePrivateProfileStringW(string lpApplicationName, string lpKeyName, string lpString, string lpFileName);

		[DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileSectionNames", CharSet = CharSet.Unicode)]
		private static extern int GetPrivateProfileSectionNames(byte[] lpReturnedString, int nSize, string lpFileName);

		[DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileSection", CharSet = CharSet.Unicode)]
		private static extern int GetPrivateProfileSection(string lpApplicationName, byte[] lpReturnedString, int nSize, string lpFileName);

		#endregion

		#region Events

		/// <summary>
		/// Raised after a new language has been activated
		/// </summary>
		public event LanguageChangeEvent LanguageChange
		{
			// Synchronized locks on this instance, so adding and removing handlers from several
			// threads do not lose each other's changes.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				m_eLanguageChange += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				m_eLanguageChange -= value;
			}
		}

		#endregion
		
		#region Consturctor/Destructor
		public TORLATIXLanguage(string BaseDir, string AppName)
		{
			bool bNoLngFilenameFound = false;
			int iLngFileCount;
            /*
			 * First step: Set the internal debug flags
			 */
			m_Debugflags = (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes)TORLATIX.DebugUtilities.DebugOutput.GetModuleFlags(csClassName, true);
			m_DebugflagsCls = (eDebugFlags)DebugOutput.GetModuleFlags(csClassName, false);
			/*
			 * create the ISO language hash table
			 */
			GenerateISOHashtable();

			/*
			 * Keep values, which are necessary to change language files
			 */
			m_sAppName = AppName;
			m_oBaseDir = new DirectoryInfo (BaseDir);
			m_sBasePath = BaseDir;
			// When the folder is missing, no mode is detected. Later lookups then look in a folder
			// that does not exist and simply find no files.
			if (m_oBaseDir.Exists)
			{	/*
				 * Find out which filenaming convention we do use: 
				 * If we are able to find any .lng file in the base dir where name contains the application name 
				 * we assume, that all lng files are stored within basedir
				 */
				iLngFileCount = m_oBaseDir.GetFiles ("*_"+AppName+".lng").Length;
				if (iLngFileCount > 0)
				{	/*
					 * Application specific language files in base dir found
					 */
					m_LngFileMode = eLngFileMode.AppScanEx;
					bNoLngFilenameFound = true;
				}
                if ((m_Debugflags & TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo) != 0)
				    DebugOutput.WriteModuleMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, csClassName, csClassName, "Found language files in "+BaseDir+": "+iLngFileCount.ToString(), 0);
			}
			else
			{
				DebugOutput.WriteTCMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Warn, DebugOutput.DebMsgClasses.Languages, csClassName, csClassName, "Folder does not exist: "+BaseDir, 0);
			}
			if (!bNoLngFilenameFound)
			{	/*
				 * Check for filenaming convention 2: Each language has its own directory and a filename containing 
				 *											$LanguageName_$AppName.lng
				 */
				iLngFileCount = 0; string sFileName;
				// This counts only the languages listed in m_oIsoCode, so files for other names
				// are ignored. The "NoLanguage" entry is probed as well.
				foreach( DictionaryEntry iref in m_oIsoCode )
				{
					sFileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)iref.Value).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)iref.Value).sValvaRiaName+"_"+ m_sAppName +".lng");
					if (System.IO.File.Exists (sFileName))
						iLngFileCount++;
				}
				if (iLngFileCount > 0)
				{	/*
					 * we found at least some matching file names (filenaming convention 2)
					 */
					m_LngFileMode = eLngFileMode.AppOther;
					bNoLngFilenameFound = true;
				}
                if ((m_Debugflags & TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo) != 0)
				    DebugOutput.WriteModuleMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, csClassName, csClassName, "Found language files in "+BaseDir+"\\<Language>: "+iLngFileCount.ToString(), 0);
			}
			if (!bNoLngFilenameFound)
			{
				// The third layout ($Lng\$Lng.lng, with no application name) is only tried when
				// the application name is exactly "ValvaRia8".
				if ( AppName == "ValvaRia8" )
				{	/*
					 * Application name defines ValvaRia 8.x
					 * Check for filenaming convention 3: each language has its own directory and the filename containing 
					 *											$LanguageName.lng
					 */
					iLngFileCount = 0; string sFileName;
					foreach( DictionaryEntry iref in m_oIsoCode )
					{
						sFileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)iref.Value).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)iref.Value).sValvaRiaName+".lng");
						if (System.IO.File.Exists (sFileName))
							iLngFileCount++;
					}
					if (iLngFileCount > 0)
					{	/*
						 * we found at least some matching file names (filenaming convention 3)
						 */
						m_LngFileMode = eLngFileMode.AppValvaRia8;
						bNoLngFilenameFound = true;
					}
                    if ((m_Debugflags & TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo) != 0)
					    DebugOutput.WriteModuleMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, csClassName, csClassName, "Found language files in "+BaseDir+"\\<Language> (ValvaRia8): "+iLngFileCount.ToString(), 0);
				}
			}
			if (!bNoLngFilenameFound)
			{	/*
				 * Apparently we didn't find any matching language files, when looking into BaseDir and look for any 
				 * possible language filename convention
				 */
				DebugOutput.WriteTCMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Warn, DebugOutput.DebMsgClasses.Languages, csClassName, csClassName, "No matching language files found in "+BaseDir+" for "+AppName, 0);
			}
		}
		
		#endregion

		#region Public methods

		/// <summary>
		/// Returns a list of all available languages
		/// </summary>
		/// <returns>ISOLanguages</returns>
		public ISOLanguage [] GetAvailableLanguages ()
		{
			ArrayList list		= new ArrayList();
			string FileName;

			switch ( m_LngFileMode)
			{
				case eLngFileMode.AppScanEx:	/*
												 * Language filenames have the structure: $LngName_$AppName.lng 
												 * and are stored within BaseDir
												 * We need to determine the language by searching for $LanguageName_$AppName.lng
												 * within BaseDir for  all languages supported by TORLATIX.Basics
												 */
					foreach( DictionaryEntry item in m_oIsoCode )
					{
						FileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)item.Value).sValvaRiaName+"_"+m_sAppName+".lng");
						
						if (System.IO.File.Exists (FileName))
						{	/*
							 * Found a lng file - add this language to the list of available languages
							 */
							list.Add ((ISOLanguage)item.Value);
						}
					}
					break;
				case eLngFileMode.AppOther :	/*
												 * Language filenames have the structure: $BasePath\$LngName\$LngName_$AppName.lng
												 * Determine the available languages by checking whether the file
												 * $BasePath\$LngName\$LngName_$AppName.lng exists
												 */
					foreach( DictionaryEntry item in m_oIsoCode )
					{
						FileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)item.Value).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)item.Value).sValvaRiaName+"_"+ m_sAppName +".lng");
						if (System.IO.File.Exists (FileName))
						{	/*
							 * Found a lng file - add this language to the list of available languages
							 */
							list.Add ((ISOLanguage)item.Value);
						}
					}
					break;
				case eLngFileMode.AppValvaRia8:	/*
												 * Language filenames have the structure: $BasePath\$LngName\$LngName.lng
												 * Determine the available languages by checking whether the file
												 * $BasePath\$LngName\$LngName.lng exists
												 */
					foreach( DictionaryEntry item in m_oIsoCode )
					{
						FileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)item.Value).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)item.Value).sValvaRiaName+".lng");
						/*
						 * This might be one of the folders that is named as a language, but isn't a language directory;
						 * therefore we need to check whether file $LngName\$LngName.lng exists
						 */
						if (System.IO.File.Exists (FileName))
						{	/*
							 * Found a lng file - add this language to the list of available languages
							 */
							list.Add ((ISOLanguage)item.Value);
						}
					}
					break;
			}
			// The order follows the Hashtable's enumeration, not the enum. An empty array is
			// returned when no file exists.
			ISOLanguage [] oLng = new ISOLanguage [list.Count];
			for (int i=0; i<list.Count; i++)
				oLng[i] = (ISOLanguage) list[i];

			return (oLng);
		}

		/// <summary>
		/// Returns a list of all supported languages
		/// No check for existing language files is done
		/// </summary>
		/// <returns>ISOLanguage[]</returns>
		public ISOLanguage [] GetSupportedLanguages ()
		{
			// The array is sized from the table, so it includes the lng_None entry. The order
			// follows the Hashtable's enumeration, not the enum order.
			ISOLanguage [] oLng = new ISOLanguage[m_oIsoCode.Count];
			int	iCount = 0;

			foreach( DictionaryEntry item in m_oIsoCode )
			{
				oLng[iCount++] = (ISOLanguage) item.Value;
			}
			return (oLng);
		}

		/// <summary>
		/// Set's a new language
		/// </summary>
		/// <param name="NewLanguage"></param>
		public bool SetNewLanguage (eLanguages NewLanguage)
		{
			string FileName = "";
			bool bError = true;
			
			switch ( m_LngFileMode)
			{
				// If NewLanguage has no entry in m_oIsoCode, the cast of null to the struct
				// throws. This also applies to the other cases here and to the GetISO methods.
				case eLngFileMode.AppScanEx:	FileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)m_oIsoCode[NewLanguage]).sValvaRiaName+"_"+ m_sAppName +".lng");
												break;
				case eLngFileMode.AppOther :
					FileName = System.IO.Path.Combine( m_oBaseDir.FullName, ((ISOLanguage)m_oIsoCode[NewLanguage]).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)m_oIsoCode[NewLanguage]).sValvaRiaName+"_"+ m_sAppName +".lng");
					break;
				case eLngFileMode.AppValvaRia8:
					FileName = System.IO.Path.Combine(m_oBaseDir.FullName, ((ISOLanguage)m_oIsoCode[NewLanguage]).sValvaRiaName+Path.DirectorySeparatorChar+((ISOLanguage)m_oIsoCode[NewLanguage]).sValvaRiaName+".lng");
					break;
			}
			// The current language is only changed, and listeners are only notified, when the file
			// exists. A failed call leaves the old state alone, except that ReadLanguageFile has
			// already cleared the table once the file exists.
			if (OpenLanguageFile (FileName))
			{
				m_CurrentLanguage = NewLanguage;
				bError = false;
				// The handler is invoked on the calling thread while the new table is already
				// loaded, so listeners can translate right away.
				if (m_eLanguageChange != null)
					m_eLanguageChange (NewLanguage);
			}
			return (!bError);
		}

		/// <summary>
		/// Returns current language
		/// </summary>
		/// <returns>the current language as eLanguages</returns>
		public eLanguages GetCurrentLanguage ()
		{
			return (m_CurrentLanguage);
		}

		/// <summary>
		/// Returns the ISO name of the language defined by the eLanguages constant
		/// </summary>
		/// <param name="Language">ID for the language</param>
		/// <returns>ISO name of the language</returns>
		public string GetISOLanguage (eLanguages Language)
		{
			return (((ISOLanguage)m_oIsoCode[Language]).sISOName);
		}

		/// <summary>
		/// Returns the ISO base name of the language defined by the eLanguages constant
		/// </summary>
		/// <param name="Language"></param>
		/// <returns></returns>
		public string GetISOBaseLanguage(eLanguages Language)
		{
			// This takes the first two characters of the ISO name, for example "de-AT" gives "de".
			// Every entry in the table has at least two characters.
			return (((ISOLanguage)m_oIsoCode[Language]).sISOName.Substring(0, 2));
		}

		/// <summary>
		/// Opens a given language file
		/// </summary>
		/// <param name="FileName">full qualified strings</param>
		/// <returns>true if OK</returns>
		public bool OpenLanguageFile (string FileName)
		{
			if ( File.Exists (FileName) )
			{
				ReadLanguageFile (FileName);
				return (true);
			}
			else
				return (false);
		}

		/// <summary>
		/// Translates the given element - the translation is taken from the .lng file
		/// </summary>
		/// <param name="Section">the section where the element is located</param>
		/// <param name="Key">key for the translation</param>
		/// <param name="DefaultTranslation">Default translation in case no entru in the .lng file could be found</param>
		/// <returns>translated string</returns>
		public string Translate(string Section, string Key, string DefaultTranslation)
		{
			bool bSuccess;
			string sTranslation;
			sTranslation = GetFromList (Section, Key, out bSuccess);
			if ( bSuccess )
				return(sTranslation);
			else
				return (DefaultTranslation);
		}

		/// <summary>
		/// Translates the given element - the translation is taken from the .lng file
		/// This function uses string formatation mainly like the well known sprintf function used within 
		/// programming environment like Delphi. Defaulttranslation contains place holder for the parameter
		/// hand over via "...". See .Net help for syntax.
		/// </summary>
		/// <param name="Section">the section where the element is located</param>
		/// <param name="Key">key for the translation</param>
		/// <param name="DefaultTranslation">Default translation in case no entru in the .lng file could be found</param>
		/// <returns>translated string</returns>
		public string Translate(string Section, string Key, string DefaultTranslation, params object[] args)
		{
			bool bSuccess = false;
			string sTranslation;
			object[] oArg;
			
			sTranslation = GetFromList (Section, Key, out bSuccess);
			if ( !bSuccess )
				sTranslation = DefaultTranslation;
			try
			{
				// Slot 0 is left null and the caller's arguments start at index 1, so the format
				// placeholders begin at {1}. For example, "File {1} of {2}" with args (3, 7) gives
				// "File 3 of 7". If a placeholder is missing an argument, the format call throws
				// and the unformatted text is returned.
				oArg = new object[args.Length+1];
				args.CopyTo(oArg, 1);
				sTranslation = String.Format (sTranslation, oArg);
			}
			catch
			{
				DebugOutput.WriteTCMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Error, DebugOutput.DebMsgClasses.Languages, csClassName, "Translate", "Not enough parameters specified: ["+Section+"]."+Key, 0);
			}
			return (sTranslation);
		}

		/// <summary>
		/// Translate all elements of the given form - the comptete form is searched for controlls, identified by Name, 
		/// which do have a translation
		/// </summary>
		/// <param name="frm"></param>
		public void TranslateForm (Form frm)
		{
			TranslateCtrlRec (frm, frm.Name);
		}

		/// <summary>
		/// Translate all elements of the given form - the comptete form is searched for controlls, identified by Name, 
		/// wich do have a translation - be avare that you need to have the .lng file for the
		/// specified language loaded by calling OpenLanguageFile before you call this function.
		/// </summary>
		/// <param name="frm"></param>
		/// <param name="lng"></param>
		public void TranslateForm (Form frm, eLanguages lng)
		{
			// lng is not used. The text comes from whichever file was last loaded.
			TranslateForm (frm);
		}

		#endregion

		#region Private functions
        
		#region Language file reading

		/// <summary>
		/// Reads the language file and stores all information in internal structure
		/// </summary>
		/// <param name="sFileName">Language file</param>
		private void ReadLanguageFile (string sFileName)
		{
			int				iSize, j;
			// The buffer is 200000 bytes, which holds 100000 UTF-16 characters. That is why both
			// profile calls pass 100000 as their size.
			byte[]			buffer	= new byte[200000];
			string []		sSections;
			string []		sKeys;
			string []		sParts;

			DebugOutput.WriteTCMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Info, DebugOutput.DebMsgClasses.Languages, csClassName, "ReadLanguageFile", "Processing file: "+ sFileName, 0);
			// The old table is cleared before parsing, so if the new file has no sections, every
			// lookup falls back to defaults. Nothing from the previous language is kept.
			m_oElementList.Clear();
			
			/* Get the section names of the file */
			iSize = GetPrivateProfileSectionNames(buffer, 100000, sFileName);
		
			if(iSize > 0)
			{	/*
				 * Found at least a value 
				 */
				/*
				 * Get the section names:*/
				string strTemp = System.Text.Encoding.Unicode.GetString(buffer, 0, iSize*2);
				// The count from GetPrivateProfileSectionNames is in characters, so the byte
				// length is iSize*2. The list is NUL-separated with a double NUL at the end, so
				// trimming NULs first keeps empty names out of the split.
				sSections = strTemp.Trim((char)'\0').Split((char)'\0');			
				for(j=0;j < sSections.GetLength(0);j++)
				{
					if((m_DebugflagsCls & eDebugFlags.DebugLngFileLoading) != 0)
						DebugOutput.WriteModuleMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages,csClassName, "ReadLanguageFile","New section: "+sSections [j] , 0);
					
					/* Get the keys from the section given*/
					iSize = GetPrivateProfileSection(sSections[j], buffer, 100000, sFileName);
					// With a 100000-character buffer, GetPrivateProfileSection returns nSize-2
					// (99998) when a section does not fit, so this value is taken to mean the
					// section was truncated. Its keys up to that point are still loaded below.
					if (iSize == 99998)
					{	/*
						 * Too small buffer - the section has been truncated
						 */
						DebugOutput.WriteTCMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Error, DebugOutput.DebMsgClasses.Languages, csClassName, "ReadLanguageFile", "buffer is too small for section: "+ sSections[j], 0);
					}
					if(iSize > 0)
					{
						/* 
						 * Parse the Section:
						 */
						strTemp = System.Text.Encoding.Unicode.GetString(buffer, 0, iSize*2);
						sKeys	= strTemp.Trim((char)'\0').Split((char)'\0');

						for(int i=0;i<sKeys.GetLength(0);i++) /*now add key and value into language table*/
						{
							if((m_DebugflagsCls & eDebugFlags.DebugLngFileLoading) != 0)
								DebugOutput.WriteModuleMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages,csClassName, "ReadLanguageFile","New value: "+sKeys[i], 0);
							// Splitting at the first '=' only (limit 2) keeps any later '=' inside
							// the value. A line with no '=' gives a single part, so sParts[1]
							// throws and is logged by the catch below.
							sParts = sKeys[i].Split (Delimiter, 2);
							try
							{	/*
								 * the Hashtable 'm_oElementList will have one entry for each language element
								 *		$Section|$ElementName --> $ValueName
								 */
								m_oElementList.Add (sSections[j]+csSectionKeySep+sParts[0], sParts[1].Trim('"'));
							}
							catch (Exception ex)
							{
								DebugOutput.WriteTCMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Exception, DebugOutput.DebMsgClasses.Languages, csClassName, "ReadLanguageFile", ex.Message, 0);
							}
						}
					}
				}
			}
			else
			{
				DebugOutput.WriteTCMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Error, DebugOutput.DebMsgClasses.Languages, csClassName, "ReadLanguageFile", "The file has no sections: "+ sFileName, 0);
			}
		}

		/// <summary>
		/// Get a translation out of the hash table
		/// </summary>
		/// <param name="Section">the section</param>
		/// <param name="Key"></param>
		/// <param name="Success"></param>
		/// <returns></returns>
		private string GetFromList (string Section, string Key, out bool Success)
		{
			string sReturn;

			try
			{	/*
				 * Load the overall translation
				 */
				Success = true;
				sReturn = (string) m_oElementList[Section+csSectionKeySep+Key];
				// A missing key returns a visible "???[Section].Key" text with Success=false.
				// Callers with a default, such as Translate, discard this text and use their
				// default.
				if ( sReturn == null )
				{
					Success = false;
					sReturn = "???["+Section+"]."+Key;
					DebugOutput.WriteTCMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.LngKeyMissing, DebugOutput.DebMsgClasses.Languages, csClassName, "GetFromList", "Key: "+sReturn , 0);
				}
				
				// The cheap check for '{' comes first, so the substring search for "{BR}" only
				// runs on strings that can contain it. Each "{BR}" is then replaced with
				// Environment.NewLine.
				if ( ( sReturn.IndexOf(m_cMarkStart) >= 0 ) && ( sReturn.IndexOf (m_sNewLineMark) >= 0) )
				{	/*
					 * Found potentiell new line mark, now apply replacing
					 */
					sReturn = sReturn.Replace (m_sNewLineMark, System.Environment.NewLine);
				}
			}
			catch
			{
				Success = false;
				sReturn = "??? ["+Section+"]."+Key;

				DebugOutput.WriteTCMessage (TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.Exception, DebugOutput.DebMsgClasses.Languages, csClassName, "GetFromList", "Can't access language key: "+ sReturn, 0);
			}
			return (sReturn);
		}

		/// <summary>
		/// Regenerate the hashtable for the ISO language - 
		/// keep in mind: SetLanguage cann only handle the languages defined in this table
		/// </summary>
		private void GenerateISOHashtable()
		{
			m_oIsoCode.Clear();
			m_oIsoCode.Add (eLanguages.lng_None,     new ISOLanguage ("NoLanguage",	"en-US",	eLanguages.lng_None));
			m_oIsoCode.Add (eLanguages.lngAUSTRALIA,   new ISOLanguage ("AUSTRALIA",	"en-AU",	eLanguages.lngAUSTRALIA));
			m_oIsoCode.Add (eLanguages.lngAUSTRIA,     new ISOLanguage ("AUSTRIA",		"de-AT",	eLanguages.lngAUSTRIA));
			m_oIsoCode.Add (eLanguages.lngBAHRAIN,     new ISOLanguage ("BAHRAIN",		"en-BH",	eLanguages.lngBAHRAIN));
			m_oIsoCode.Add (eLanguages.lngBELGIUM_FR,  new ISOLanguage ("BELGIUM_FR",	"fr-BE",	eLanguages.lngBELGIUM_FR));
			m_oIsoCode.Add (eLanguages.lngBELGIUM_GE,  new ISOLanguage ("BELGIUM_GE",	"de-BE",	eLanguages.lngBELGIUM_GE));
			m_oIsoCode.Add (eLanguages.lngBELGIUM_NL,  new ISOLanguage ("BELGIUM_NL",	"nl-BE",	eLanguages.lngBELGIUM_NL));
			m_oIsoCode.Add (eLanguages.lngBRASIL,      new ISOLanguage ("BRASIL",		"pt-BR",	eLanguages.lngBRASIL));
			m_oIsoCode.Add (eLanguages.lngCANADA_EN,   new ISOLanguage ("CANADA_EN",	"en-CA",	eLanguages.lngCANADA_EN));
			m_oIsoCode.Add (eLanguages.lngCANADA_FR,   new ISOLanguage ("CANADA_FR",	"fr-CA",	eLanguages.lngCANADA_FR));
			m_oIsoCode.Add (eLanguages.lngCHINA_SIMPL, new ISOLanguage ("CHINA_SIMPL",	"zh-CHS",	eLanguages.lngCHINA_SIMPL));
			m_oIsoCode.Add (eLanguages.lngCHINA_TRAD,  new ISOLanguage ("CHINA_TRAD",	"zh-CHT",	eLanguages.lngCHINA_TRAD));
			m_oIsoCode.Add (eLanguages.lngCROATIA,     new ISOLanguage ("CROATIA",		"hr-HR",	eLanguages.lngCROATIA));
			m_oIsoCode.Add (eLanguages.lngCZECH_REP,   new ISOLanguage ("CZECH_REP",	"cs-CZ",	eLanguages.lngCZECH_REP));
			m_oIsoCode.Add (eLanguages.lngDENMARK,     new ISOLanguage ("DENMARK",		"da-DK",	eLanguages.lngDENMARK));
			m_oIsoCode.Add (eLanguages.lngESTONIA,     new ISOLanguage ("ESTONIA",		"fi-EE",	eLanguages.lngESTONIA));
			m_oIsoCode.Add (eLanguages.lngFINLAND,     new ISOLanguage ("FINLAND",		"fi-FI",	eLanguages.lngFINLAND));
			m_oIsoCode.Add (eLanguages.lngFRANCE,      new ISOLanguage ("FRANCE",		"fr-FR",	eLanguages.lngFRANCE));
			m_oIsoCode.Add (eLanguages.lngGERMANY,     new ISOLanguage ("GERMANY",		"de-DE",	eLanguages.lngGERMANY));
			m_oIsoCode.Add (eLanguages.lngGREECE,      new ISOLanguage ("GREECE",		"el-GR",	eLanguages.lngGREECE));
			m_oIsoCode.Add (eLanguages.lngHUNGARY,     new ISOLanguage ("HUNGARY",		"hu-HU",	eLanguages.lngHUNGARY));
			m_oIsoCode.Add (eLanguages.lngICELAND,     new ISOLanguage ("ICELAND",		"is-IS",	eLanguages.lngICELAND));
			m_oIsoCode.Add (eLanguages.lngIRELAND,     new ISOLanguage ("IRELAND",		"en-IE",	eLanguages.lngIRELAND));
			m_oIsoCode.Add (eLanguages.lngITALY,       new ISOLanguage ("ITALY",		"it-IT",	eLanguages.lngITALY));
			m_oIsoCode.Add (eLanguages.lngKUWAIT,      new ISOLanguage ("KUWAIT",		"en-KW",	eLanguages.lngKUWAIT));
			m_oIsoCode.Add (eLanguages.lngMALAYSIA,    new ISOLanguage ("MALAYSIA",		"ms-My",	eLanguages.lngMALAYSIA));
			m_oIsoCode.Add (eLanguages.lngNETHERLANDS, new ISOLanguage ("NETHERLANDS",	"nl-NL",	eLanguages.lngNETHERLANDS));
			m_oIsoCode.Add (eLanguages.lngNEW_ZEALAND, new ISOLanguage ("NEW_ZEALAND",	"en-NZ",	eLanguages.lngNEW_ZEALAND));
			m_oIsoCode.Add (eLanguages.lngNORWAY,      new ISOLanguage ("NORWAY",		"nn-NO",	eLanguages.lngNORWAY));
			m_oIsoCode.Add (eLanguages.lngOMAN,        new ISOLanguage ("OMAN",			"en-OM",	eLanguages.lngOMAN));
			m_oIsoCode.Add (eLanguages.lngPOLAND,      new ISOLanguage ("POLAND",		"pl-PL",	eLanguages.lngPOLAND));
			m_oIsoCode.Add (eLanguages.lngPORTUGAL,    new ISOLanguage ("PORTUGAL",		"pt-PT",	eLanguages.lngPORTUGAL));
			m_oIsoCode.Add (eLanguages.lngQATAR,       new ISOLanguage ("QATAR",		"en-QA",	eLanguages.lngQATAR));
			// The ISO strings are kept exactly as listed, so GetISOLanguage returns them
			// unchanged.
			m_oIsoCode.Add (eLanguages.lngROMANIA,     new ISOLanguage ("ROMANIA",		"ro-RO",	eLanguages.lngROMANIA));
			m_oIsoCode.Add (eLanguages.lngRUSSIA,      new ISOLanguage ("RUSSIA",		"ru-RU",	eLanguages.lngRUSSIA));
			m_oIsoCode.Add (eLanguages.lngSAUDIARABIA, new ISOLanguage ("SAUDIARABIA",	"en-SA",	eLanguages.lngSAUDIARABIA));
			m_oIsoCode.Add (eLanguages.lngSINGAPORE,   new ISOLanguage ("SINGAPORE",	"zh-SG",	eLanguages.lngSINGAPORE));
			m_oIsoCode.Add (eLanguages.lngSLOVAKIA,    new ISOLanguage ("SLOVAKIA",		"sk-SK",	eLanguages.lngSLOVAKIA));
			m_oIsoCode.Add (eLanguages.lngSLOVENIA,    new ISOLanguage ("SLOVENIA",		"sl-SI",	eLanguages.lngSLOVENIA));
			m_oIsoCode.Add (eLanguages.lngSOUTHAFRICA, new ISOLanguage ("SOUTHAFRICA",	"en-GB",	eLanguages.lngSOUTHAFRICA));
			m_oIsoCode.Add (eLanguages.lngSPAIN,       new ISOLanguage ("SPAIN",		"es-ES",	eLanguages.lngSPAIN));
			m_oIsoCode.Add (eLanguages.lngSRILANKA,    new ISOLanguage ("SRILANKA",		"en-SR",	eLanguages.lngSRILANKA));
			m_oIsoCode.Add (eLanguages.lngSUISSE_FR,   new ISOLanguage ("SUISSE_FR",	"fr-CH",	eLanguages.lngSUISSE_FR));
			m_oIsoCode.Add (eLanguages.lngSUISSE_GE,   new ISOLanguage ("SUISSE_GE",	"de-CH",	eLanguages.lngSUISSE_GE));
			m_oIsoCode.Add (eLanguages.lngSUISSE_IT,   new ISOLanguage ("SUISSE_IT",	"it-CH",	eLanguages.lngSUISSE_IT));
			m_oIsoCode.Add (eLanguages.lngSWEDEN,      new ISOLanguage ("SWEDEN",		"sv-SE",	eLanguages.lngSWEDEN));
			m_oIsoCode.Add (eLanguages.lngTURKEY,      new ISOLanguage ("TURKEY",		"tr-Tr",	eLanguages.lngTURKEY));
			m_oIsoCode.Add (eLanguages.lngUAE,         new ISOLanguage ("UAE",			"en-AE",	eLanguages.lngUAE));
			m_oIsoCode.Add (eLanguages.lngUK,		   new ISOLanguage ("UK",			"en-GB",	eLanguages.lngUK));
			m_oIsoCode.Add (eLanguages.lngUSA,         new ISOLanguage ("USA",			"en-US",	eLanguages.lngUSA));
		}

		#endregion
        

		#region .lng based Helper class for Control handling

        /// <summary>
        ///  
        /// Recursive function to translate all controls of a form
        /// This function calls itself as soon as a Childcontrol is found. Name is the name of the control in code;
        /// It is used as hierarchical index
        /// 
        /// </summary>
        /// <param name="ctrl"></param>
        private void TranslateCtrlRec(Control ctrl, string ctrlName)
        {
            string sOut = "";
            // The lookup name is the dot path from the form, for example "MainForm.panel1.btnOk".
            // GetTranslation splits it into section "MainForm" and key "panel1.btnOk".
            sOut = GetTranslation(ctrlName);
            // If the translation is not empty - set it
            if (sOut != "")
            {
                // An empty translation, or a missing key (the default is ""), keeps the designer
                // text. So a .lng file cannot set a control's text to empty.
                ctrl.Text = sOut;
            }

            if ((m_Debugflags & TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo) != 0)
                DebugOutput.WriteModuleMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, csClassName, "TranslateCtrlRec", ctrlName + " = " + sOut, 0);
            foreach (Control childCtrl in ctrl.Controls)
            {
                TranslateCtrlRec(childCtrl, ctrlName+"."+childCtrl.Name);
            }
            // Items of a ToolStrip are not in Controls, so they are walked separately using the
            // same dotted naming.
            if(ctrl is ToolStrip)
            {
                foreach(ToolStripItem item in ((ToolStrip)ctrl).Items )
                    TranslateToolStripItemRec(item, ctrlName + "." + item.Name);
            }
        }

        /// <summary>
        /// 
        /// Translate the tool strip item - a special type of control that has the .Items member
        /// 
        /// </summary>
        /// <param name="item"></param>
        /// <param name="itemName"></param>

        private void TranslateToolStripItemRec(ToolStripItem item, string itemName)
        {
            // Separator
            if (item.GetType() == typeof(ToolStripSeparator))
                return;
            string sOut = "";
            sOut = GetTranslation(itemName);
            // If the translation is not empty - set it
            if (sOut != "")
            {
                item.Text = sOut;
            }

            if ((m_Debugflags & TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo) != 0)
                DebugOutput.WriteModuleMessage(TORLATIX.DebugUtilities.DebugOutput.DebMsgTypes.DebugInfo, DebugOutput.DebMsgClasses.Languages, csClassName, "TranslateToolStripItemRec", itemName + " = " + sOut, 0);
            if (item is ToolStripDropDownItem)
            {
                foreach (ToolStripItem childctrl in ((ToolStripDropDownItem)item).DropDownItems)
                {
                    TranslateToolStripItemRec(childctrl, itemName + "." + childctrl.Name);
                }
            }
        }
        /// <summary>
        ///  Return from the resource file the specified string
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        private string GetTranslation(string name) {
            string sPrefix;
            string sSuffix;
            // Translate our name into the prefix
            int iDot = name.IndexOf('.');
            // A name without a dot, such as the form itself, uses its own name as both the section
            // and the key, for example [MainForm] MainForm=Title.
            if (iDot == -1)
            {
                sPrefix = name;
                sSuffix = name;
            }
            else
            {
                sPrefix = name.Substring(0, iDot);
                // Only the first dot splits the name, so deeper levels stay in the key, for
                // example "a.b.c" gives section "a" and key "b.c".
                sSuffix = name.Substring(iDot + 1);
            }
            return Translate(sPrefix, sSuffix, "");
        }
        #endregion

		#endregion
    }
}
