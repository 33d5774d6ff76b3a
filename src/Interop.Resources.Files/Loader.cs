/*
 * Writes the FileContent1 bytes to a DLL in a fixed temp subfolder and stores its path in
 * FileName1; the Loaded flag makes later calls skip this.
 */
namespace Interop.Resources.Files
{
  public class Loader
  {
    internal static bool Loaded;
    public static string FileName1;
    internal static byte[] FileContent1;

    public static void Load()
    {
      if (!Interop.Resources.Files.Loader.Loaded)
      {
        string tempPath = global::System.IO.Path.GetTempPath() + "51F30921-085B-45A0-AF2D-9DA580453C86" + global::System.IO.Path.DirectorySeparatorChar;
        // Reuses the folder if it already exists.
        global::System.IO.Directory.CreateDirectory(tempPath);
        Interop.Resources.Files.Loader.FileName1 = tempPath + "MIRAVELBiPanoView.dll";
        Aurigma.Com.Activator.SaveBufferToFile(Interop.Resources.Files.Loader.FileName1, (object) Interop.Resources.Files.Loader.FileContent1);
        // Set after the save, so if the save throws, a later call tries again.
        Interop.Resources.Files.Loader.Loaded = true;
      }
    }
  }
}
