// Part of the DirectShowLib stand-in, compiled into part 005: shadows System.Runtime.InteropServices.Marshal
// for the code of TORLATIX.Multimedia.Video. The stand-in's filters, pins and graph are managed objects, not
// COM wrappers, and Mono's ReleaseComObject refuses them; releasing one here drops a reference to it, and
// the last one closes it (a graph stops and closes its video window). Every other call goes to the framework's Marshal.
using System;
using System.Runtime.InteropServices;
using M = System.Runtime.InteropServices.Marshal;

namespace TORLATIX.Multimedia.Video
{
    internal static class Marshal
    {
        public static int ReleaseComObject(object o)
        {
            if (M.IsComObject(o)) return M.ReleaseComObject(o);
            IDisposable d = o as IDisposable;
            if (d != null) d.Dispose();
            return 0;
        }
        public static IntPtr AllocCoTaskMem(int cb) { return M.AllocCoTaskMem(cb); }
        public static void FreeCoTaskMem(IntPtr ptr) { M.FreeCoTaskMem(ptr); }
        public static IntPtr AllocHGlobal(int cb) { return M.AllocHGlobal(cb); }
        public static void FreeHGlobal(IntPtr hglobal) { M.FreeHGlobal(hglobal); }
        public static void Copy(IntPtr source, byte[] destination, int startIndex, int length) { M.Copy(source, destination, startIndex, length); }
        public static void PtrToStructure(IntPtr ptr, object structure) { M.PtrToStructure(ptr, structure); }
        public static object PtrToStructure(IntPtr ptr, Type structureType) { return M.PtrToStructure(ptr, structureType); }
        public static void StructureToPtr(object structure, IntPtr ptr, bool fDeleteOld) { M.StructureToPtr(structure, ptr, fDeleteOld); }
        public static int SizeOf(Type t) { return M.SizeOf(t); }
    }
}
