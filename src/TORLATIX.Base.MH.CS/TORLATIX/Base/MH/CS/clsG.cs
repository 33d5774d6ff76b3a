namespace TORLATIX.Base.MH.CS
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// General helpers: the operating system and error messages.
	/// </summary>
	public static class clsG
	{
		public enum enmOS
		{
			Unknown,
			Windows2000,
			WindowsXP,
			WindowsVista,
			Windows7,
			Unix,
		}

		public static enmOS GetOSVersion()
		{
			OperatingSystem os = Environment.OSVersion;
			if (os.Platform != PlatformID.Win32NT)
				return os.Platform == PlatformID.Unix ? enmOS.Unix : enmOS.Unknown;
			if (os.Version.Major == 5)
				return os.Version.Minor == 0 ? enmOS.Windows2000 : enmOS.WindowsXP;
			if (os.Version.Major == 6)
				return os.Version.Minor == 0 ? enmOS.WindowsVista : enmOS.Windows7;
			return enmOS.Unknown;
		}

		public static void ErrMsg(string message)
		{
			MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}
}
