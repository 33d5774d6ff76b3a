/*
 * Translates the text of Windows Forms controls from INI-style .lng files, one file per language.
 * The constructor sorts the files by name and keeps their paths beside uppercased language names
 * taken from the file names. Translate finds the chosen name by binary search and walks the form's
 * control tree and tool strip items. Each item's text is looked up under its dotted control path.
 * A static table maps the language names to culture codes.
 */
namespace TORLATIX.Base.MH.CS
{
	using System;
	using System.Collections;
	using System.IO;
	using System.Windows.Forms;

	public class clsTranslator
	{
		/// <summary>
		/// Declared but not read by the code shown.
		/// </summary>
		private const int MAXTRANS = 2000;
		private string[] m_sLngFile;
		private string[] m_sLngValvaRia;
		private int m_iCurLng;
		private string m_sCurLng;
		private bool m_bDebug = false;

		/// <summary>
		/// Errors are reported through clsG.ErrMsg, and construction goes on; with no .lng files
		/// the name and path arrays stay null.
		/// </summary>
		public clsTranslator( DirectoryInfo lngDir )
		{
			if (!lngDir.Exists)
				clsG.ErrMsg("clsTranslator.New: Directory with lng files does not exist: \n" + lngDir.FullName);
			m_oTransList = new System.Collections.ArrayList();
			GenerateISOHashtable();
			// Counts all .lng files, so a later skipped file leaves a null slot at the end of both
			// arrays.
			int cnt = lngDir.GetFiles("*.lng").Length;
			if (cnt > 0)
			{
				ArrayList alTemp = new ArrayList();
				alTemp.AddRange(lngDir.GetFiles("*.lng"));
				// Translate uses BinarySearch on m_sLngValvaRia, which relies on this sorted order.
				alTemp.Sort(new clsFileNameComparer());
				m_sLngFile = new string[cnt];
				m_sLngValvaRia = new string[cnt];
				FileInfo[] files = (FileInfo[]) alTemp.ToArray(typeof(FileInfo));
				int i = 0;
				foreach (FileInfo aFile in files)
				{
					if (aFile.Exists)
					{
						m_sLngFile[i] = aFile.FullName;
						// Remove extension ".lng" and underscore "_"
						m_sLngValvaRia[i] = aFile.Name.Substring(0, aFile.Name.LastIndexOf("_")).ToUpper();
						// The result is discarded: the call only reports a name that is missing
						// from the culture table.
						GetISOLng(m_sLngValvaRia[i]);
						i++;
					}
				}
			}
			else
			{
				clsG.ErrMsg("clsTranslator.New: No lng files found.");
			}
		}

		/// <summary>
		/// The language is matched trimmed and uppercased against the sorted names; an unknown name
		/// leaves the form untouched. The form's own name is the root of every lookup path.
		/// </summary>
		public void Translate(Form frm, string language, bool bDebugOut)
		{
			m_sCurLng = language.Trim().ToUpper();
			m_iCurLng = Array.BinarySearch(m_sLngValvaRia, m_sCurLng);
			m_bDebug = bDebugOut;
			if (m_iCurLng < 0) return;
			TranslateCtrlRec(frm, frm.Name);
		}

		/// <summary>
		/// Takes the first two letters of the culture code: GERMANY maps to de-DE and gives de, and
		/// an unknown name falls back to en-US and gives en.
		/// </summary>
		public string GetISOBaseLanguage(string sCurValvaRiaLng){
			string sISOLng = GetISOLng(sCurValvaRiaLng).Substring(0, 2);
			return sISOLng;
		}

		public string[] GetValvaRiaLanguages(){
			return m_sLngValvaRia;
		}

		/// <summary>
		/// Builds dotted paths such as frmMain.grpBox.btnOk, recursing into child controls and, for
		/// tool strips, into their items. An empty translation keeps the current text.
		/// </summary>
		void TranslateCtrlRec(Control ctrl, string ctrlName)
		{
			string sTrans = GetTranslation(ctrlName);
			if (!String.IsNullOrEmpty(sTrans))
			{
				ctrl.Text = sTrans;
			}
			foreach (Control item in ctrl.Controls)
			{
				TranslateCtrlRec(item, ctrlName + "." + item.Name);
			}
			if (ctrl is ToolStrip) 
			{
				foreach (ToolStripItem item in ((ToolStrip) ctrl).Items)
				{
					TranslateToolStripItemRec(item, ctrlName + "." + item.Name);
				}
			}
		}

		/// <summary>
		/// Separators are skipped; a translation sets both the text and the tooltip, and drop-down
		/// items recurse into their sub-items.
		/// </summary>
		void TranslateToolStripItemRec(ToolStripItem item, string itemName) 
		{
			if (item is ToolStripSeparator) return;
			
			string sTrans = GetTranslation(itemName);
			if (!String.IsNullOrEmpty(sTrans))
			{
				item.Text = sTrans;
				item.ToolTipText = sTrans;
			}

			if (!(item is ToolStripDropDownItem)) return;
			
			foreach (ToolStripItem subItem in ((ToolStripDropDownItem) item).DropDownItems)
			{
				TranslateToolStripItemRec(subItem, itemName + "." + subItem.Name);
			}
		}

		/// <summary>
		/// Unknown names are reported and mapped to en-US.
		/// </summary>
		string GetISOLng(string sCurValvaRiaLng)
		{
			if (clsTranslator.m_oIsoCode.ContainsKey(sCurValvaRiaLng))
			{
				return (string) m_oIsoCode[sCurValvaRiaLng];
			}
			else
			{
				clsG.ErrMsg("clsTranslator.New: ISO Language not found for: " + sCurValvaRiaLng);
				return "en-US";
			}
		}

		/// <summary>
		/// The section is the text before the first dot and the key is everything after it, so
		/// frmMain.grpBox.btnOk reads key grpBox.btnOk in section frmMain. A name without a dot is
		/// used as both section and key, and a missing entry gives an empty string.
		/// </summary>
		string GetTranslation(string sSectionAndKey)
		{
			string sTrans = null;
			int iSepIdx = sSectionAndKey.IndexOf(".");
			string section = null;
			string key = null;
			if (iSepIdx == -1)
			{
				section = sSectionAndKey;
				key = sSectionAndKey;
			}
			else
			{
				section = sSectionAndKey.Substring(0, iSepIdx);
				key = sSectionAndKey.Substring(iSepIdx + 1);
			}
			sTrans = clsWinAPI.GetINIString(m_sLngFile[m_iCurLng], section, key, "");
			return sTrans;
		}

		/// <summary>
		/// Shared by all instances and filled once, by the first constructor.
		/// </summary>
		static System.Collections.Hashtable m_oIsoCode;
		System.Collections.ArrayList m_oTransList;
		
		/// <summary>
		/// Builds the table only when it does not exist yet, so later instances reuse it.
		/// </summary>
		void GenerateISOHashtable()
		{
			if (m_oIsoCode == null)
			{
				m_oIsoCode = new System.Collections.Hashtable();
				m_oIsoCode.Add("AUSTRALIA", "en-AU");
				m_oIsoCode.Add("AUSTRIA", "de-AT");
				m_oIsoCode.Add("BAHRAIN_EN", "en-BH");
				m_oIsoCode.Add("BELGIUM_FR", "fr-BE");
				m_oIsoCode.Add("BELGIUM_GE", "de-BE");
				m_oIsoCode.Add("BELGIUM_NL", "nl-BE");
				m_oIsoCode.Add("BRASIL", "pt-BR");
				m_oIsoCode.Add("CANADA_EN", "en-CA");
				m_oIsoCode.Add("CANADA_FR", "fr-CA");
				m_oIsoCode.Add("CHINA_SIMPL", "zh-CHS");
				m_oIsoCode.Add("CHINA_TRAD", "zh-CHT");
				m_oIsoCode.Add("CROATIA", "hr-HR");
				m_oIsoCode.Add("CZECH_REP", "cs-CZ");
				m_oIsoCode.Add("DENMARK", "da-DK");
				m_oIsoCode.Add("EGYPT_EN", "en-EG");
				m_oIsoCode.Add("ESTONIA", "fi-EE");
				m_oIsoCode.Add("FINLAND", "fi-FI");
				m_oIsoCode.Add("FRANCE", "fr-FR");
				m_oIsoCode.Add("GERMANY", "de-DE");
				m_oIsoCode.Add("GREECE", "el-GR");
				m_oIsoCode.Add("HUNGARY", "hu-HU");
				m_oIsoCode.Add("ICELAND", "is-IS");
				m_oIsoCode.Add("IRELAND", "en-IE");
				m_oIsoCode.Add("ITALY", "it-IT");
				m_oIsoCode.Add("KUWAIT_EN", "en-KW");
				m_oIsoCode.Add("MALAYSIA", "ms-My");
				m_oIsoCode.Add("NETHERLANDS", "nl-NL");
				m_oIsoCode.Add("NEW_ZEALAND", "en-NZ");
				m_oIsoCode.Add("NORWAY", "nn-NO");
				m_oIsoCode.Add("OMAN_EN", "en-OM");
				m_oIsoCode.Add("POLAND", "pl-PL");
				m_oIsoCode.Add("PORTUGAL", "pt-PT");
				m_oIsoCode.Add("QATAR_EN", "en-QA");
				m_oIsoCode.Add("ROMANIA", "ro_RO");
				m_oIsoCode.Add("RUSSIA", "ru-RU");
				m_oIsoCode.Add("SAUDIARABIA_EN", "en-SA");
				m_oIsoCode.Add("SINGAPORE", "zh-SG");
				m_oIsoCode.Add("SLOVAKIA", "sk-SK");
				m_oIsoCode.Add("SLOVENIA", "sl-SI");
				m_oIsoCode.Add("SOUTHAFRICA", "en-GB");
				m_oIsoCode.Add("SPAIN", "es-ES");
				m_oIsoCode.Add("SRILANKA", "en-SR");
				m_oIsoCode.Add("SUISSE_FR", "fr-CH");
				m_oIsoCode.Add("SUISSE_GE", "de-CH");
				m_oIsoCode.Add("SUISSE_IT", "it-CH");
				m_oIsoCode.Add("SWEDEN", "sv-SE");
				m_oIsoCode.Add("TURKEY", "tr-Tr");
				m_oIsoCode.Add("UAE_EN", "en-AE");
				m_oIsoCode.Add("UK", "en-GB");
				m_oIsoCode.Add("USA", "en-US");
			}
		}
	}
}
