/*
 * Declares managed views of two COM dual interfaces. One is a template whose named fields are
 * grouped by a data-source prefix. The other is a template page with size, orientation, bin and
 * margin settings. No code runs here: the runtime wraps the COM object and forwards each call
 * through the matching vtable slot or DispId. Casting a COM object to one of these interfaces
 * makes the runtime query the object for that Guid, and the cast fails if the object does not
 * implement it.
 */
namespace VPECTRLLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    /// <summary>
    /// TypeLibType 4288 combines the Dual, NonExtensible and Dispatchable flags, so callers can
    /// reach the interface through its vtable or through IDispatch. Vtable calls follow declaration
    /// order, so members must not be added, removed or reordered unless the type library changes
    /// the same way.
    /// </summary>
    [ComImport()]
    [Guid("9C97BEBD-D880-4617-A96D-25E7AA6AFCBE")]
    [TypeLibType(4288)]
    public interface ITVPETemplate
    {
        
        /// <summary>
        /// There is only a getter, and TypeLibFunc 1024 marks it non-browsable. ITVPETemplatePage
        /// reuses DispId 1, which works because DispIds are scoped to each interface.
        /// </summary>
        [DispId(1)]
        int ObjectHandle
        {
            [DispId(1)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// Both arguments are marshaled in one direction only, as BSTRs. The returned BSTR is
        /// converted to a managed string and freed by the marshaler. Without PreserveSig, a failing
        /// HRESULT becomes a COMException, not a return value.
        /// </summary>
        [DispId(1001)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string GetFieldAsString([In()] [MarshalAs(UnmanagedType.BStr)] string DataSourcePrefix, [In()] [MarshalAs(UnmanagedType.BStr)] string FieldName);
        
        /// <summary>
        /// The int result is the method's retval output, not the HRESULT. The runtime checks the
        /// HRESULT itself and throws on failure. The COM object defines what the value means.
        /// </summary>
        [DispId(1002)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int SetFieldAsString([In()] [MarshalAs(UnmanagedType.BStr)] string DataSourcePrefix, [In()] [MarshalAs(UnmanagedType.BStr)] string FieldName, [In()] [MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(1003)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int GetFieldAsInteger([In()] [MarshalAs(UnmanagedType.BStr)] string DataSourcePrefix, [In()] [MarshalAs(UnmanagedType.BStr)] string FieldName);
        
        [DispId(1004)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int SetFieldAsInteger([In()] [MarshalAs(UnmanagedType.BStr)] string DataSourcePrefix, [In()] [MarshalAs(UnmanagedType.BStr)] string FieldName, [In()] int Value);
        
        /// <summary>
        /// Write-only, since there is no getter: reading this property from managed code is a
        /// compile error.
        /// </summary>
        [DispId(1005)]
        int Master
        {
            [DispId(1005)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// Read-only, with no setter, so only the COM object changes this count.
        /// </summary>
        [DispId(1006)]
        int DataSourceCount
        {
            [DispId(1006)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(1009)]
        int PageCount
        {
            [DispId(1009)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// Takes no arguments and returns nothing to managed code; any failure reaches the caller
        /// as an exception translated from the HRESULT.
        /// </summary>
        [DispId(1011)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ClearFields();
    }
    
    /// <summary>
    /// Uses the same flags as ITVPETemplate, so the same rule about keeping member order holds for
    /// this vtable.
    /// </summary>
    [ComImport()]
    [Guid("9E977CE1-1777-4BCA-8652-A5DDFAB00B57")]
    [TypeLibType(4288)]
    public interface ITVPETemplatePage
    {
        
        [DispId(1)]
        int ObjectHandle
        {
            [DispId(1)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// Each getter and setter pair shares one DispId, as IDispatch property get and put do. The
        /// int passes through by value, with no unit conversion on the managed side.
        /// </summary>
        [DispId(1000)]
        int PageWidth
        {
            [DispId(1000)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1000)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(1001)]
        int PageHeight
        {
            [DispId(1001)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1001)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// Orientation is a plain int with no enum declared here, so the COM object decides which
        /// values are valid.
        /// </summary>
        [DispId(1002)]
        int Orientation
        {
            [DispId(1002)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1002)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(1003)]
        int PaperBin
        {
            [DispId(1003)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1003)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// The four margin properties follow the same get and set pattern, with consecutive DispIds
        /// from 1004 to 1007.
        /// </summary>
        [DispId(1004)]
        int nLeftMargin
        {
            [DispId(1004)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1004)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(1005)]
        int nRightMargin
        {
            [DispId(1005)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1005)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(1006)]
        int nTopMargin
        {
            [DispId(1006)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1006)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(1007)]
        int nBottomMargin
        {
            [DispId(1007)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1007)]
            [TypeLibFunc(1024)]
            [param: In()]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// Only a getter exists, so managed code can read the object count but cannot assign it.
        /// </summary>
        [DispId(1008)]
        int VpeObjectCount
        {
            [DispId(1008)]
            [TypeLibFunc(1024)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
