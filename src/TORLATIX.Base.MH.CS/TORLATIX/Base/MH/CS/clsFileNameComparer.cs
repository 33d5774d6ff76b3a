namespace TORLATIX.Base.MH.CS
{
	using System.Collections;
	using System.IO;

	/// <summary>
	/// Orders files by their language name: the file name before the last '_', upper-cased, in the
	/// order that Array.BinarySearch uses on those names.
	/// </summary>
	public class clsFileNameComparer : IComparer
	{
		public int Compare(object a, object b)
		{
			return Comparer.Default.Compare(LanguageName((FileInfo)a), LanguageName((FileInfo)b));
		}

		private static string LanguageName(FileInfo file)
		{
			int pos = file.Name.LastIndexOf('_');
			return (pos < 0 ? file.Name : file.Name.Substring(0, pos)).ToUpper();
		}
	}
}
