// Stand-in for Aurigma's COM activation library (Aurigma.Com), with the one call part 008's loader makes:
// SaveBufferToFile writes the buffer's bytes to the file (an empty file for no buffer).
using System.IO;

namespace Aurigma.Com
{
    public static class Activator
    {
        public static void SaveBufferToFile(string fileName, object buffer)
        {
            File.WriteAllBytes(fileName, (byte[])buffer ?? new byte[0]);
        }
    }
}
