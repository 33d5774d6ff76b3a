namespace TORLATIX.Base.MH.CS
{
	using System.Runtime.InteropServices;
	using System.Text;

	/// <summary>
	/// INI file access through kernel32's private profile functions.
	/// </summary>
	public static class clsWinAPI
	{
		[DllImport("kernel32", CharSet = CharSet.Auto)]
		private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder value, int size, string file);

		[DllImport("kernel32", CharSet = CharSet.Auto)]
		private static extern int WritePrivateProfileString(string section, string key, string value, string file);

		public static string GetINIString(string file, string section, string key, string def)
		{
			StringBuilder value = new StringBuilder(2048);
			GetPrivateProfileString(section, key, def, value, value.Capacity, file);
			return value.ToString();
		}

		public static void SetINIString(string file, string section, string key, string value)
		{
			WritePrivateProfileString(section, key, value, file);
		}
	}
}
