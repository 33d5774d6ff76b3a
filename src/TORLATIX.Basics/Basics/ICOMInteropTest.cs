using System.Runtime.InteropServices;

namespace TORLATIX.Basics {
  /// <summary>
  /// The COM interface of the test object clsCOMInteropTest: the version and the path of this assembly.
  /// </summary>
  [ComVisible(true)]
  public interface ICOMInteropTest {
    void GetAppVersion(out int Major, out int Minor, out int Revision);

    string GetAppPathAndName();
  }
}
