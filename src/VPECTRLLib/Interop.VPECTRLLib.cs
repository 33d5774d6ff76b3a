#pragma warning disable 1591

namespace VPECTRLLib
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///The ITVPEDataSource interface.
    ///</summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4288)))]
    [System.Runtime.InteropServices.GuidAttribute("CEAC3F4C-5400-49CD-880A-F4FD08B9043E")]
    public interface ITVPEDataSource
    {
        
        /// <summary>
        /// ObjectHandle uses dispatch ID 1 on both interfaces, while the other members start at
        /// 1000. Late-bound callers choose a member by this number, so it must keep matching the
        /// type library.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1)))]
        int ObjectHandle
        {
            // The getter repeats the property's dispatch ID. InternalCall marks the body as
            // supplied by the runtime, which forwards the call to the COM object.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// Because the interface carries no InterfaceType attribute, the runtime treats it as dual.
        /// Early-bound calls then go through vtable slots in declaration order, so inserting or
        /// reordering members would send calls to the wrong native method.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1000)))]
        string FileName
        {
            // The returned BSTR is copied into a managed string, and the runtime frees the native
            // BSTR after the copy.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1000)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// Read-only here: only a getter is declared, so the interop layer exposes no way to set
        /// it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1001)))]
        string Prefix
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1001)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1002)))]
        string Description
        {
            // TypeLibFunc flag 1024 is FNonBrowsable in TypeLibFuncFlags, and the same value is
            // set on every accessor in both interfaces.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1002)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// FieldCount comes back as a plain 32-bit int with no marshaling attribute, unlike the
        /// string members.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1003)))]
        int FieldCount
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1003)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }
    
    /// <summary>
    ///The ITVPEField interface.
    ///</summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4288)))]
    [System.Runtime.InteropServices.GuidAttribute("B1C1BC26-BE57-4005-AFE5-D59356547F92")]
    public interface ITVPEField
    {
        
        /// <summary>
        /// TypeLibType 4288 is 4096 + 128 + 64, which in TypeLibTypeFlags means FDispatchable,
        /// FNonExtensible and FDual; ITVPEDataSource carries the same flags.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1)))]
        int ObjectHandle
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1000)))]
        string AsString
        {
            // Reading AsString marshals a BSTR back into a managed string, like the string getters
            // on ITVPEDataSource.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1000)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The setter passes the managed string in as a BSTR, which the runtime builds for the
            // call; [In] means nothing is copied back to the caller.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1000)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [param: System.Runtime.InteropServices.In]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// AsInteger reads and writes the same field through an int, so a field can be reached
        /// either as text or as a number.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1001)))]
        int AsInteger
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1001)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The value goes in by value as a 32-bit int, so no marshaling attribute is needed on
            // the parameter.
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1001)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [param: System.Runtime.InteropServices.In]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Name and Description are read-only; only AsString and AsInteger declare setters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1002)))]
        string Name
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1002)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(((int)(1003)))]
        string Description
        {
            [System.Runtime.InteropServices.DispIdAttribute(((int)(1003)))]
            [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(1024)))]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }
}
