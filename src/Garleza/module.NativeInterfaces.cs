// The rest of Module: the native types of the player engine's interfaces (IModuleConfig, IParamConfig),
// the native callback object the engine notifies (ModuleCallback), its construction and destruction, and
// the kernel32 and VARIANT helpers they use.
using System;
using System.Runtime.InteropServices;
using System.Security;

[StructLayout(LayoutKind.Sequential)]
internal struct _GUID
{
	public uint Data1;
	public ushort Data2;
	public ushort Data3;
	public ulong Data4;
}

/// <summary>
/// Mirrors the Win32 CRITICAL_SECTION. InitializeCriticalSection sets it up in place, so once it is
/// initialized it must stay at the same address and must not be copied.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct _RTL_CRITICAL_SECTION
{
	public IntPtr DebugInfo;
	public int LockCount;
	public int RecursionCount;
	public IntPtr OwningThread;
	public IntPtr LockSemaphore;
	public UIntPtr SpinCount;
}

/// <summary>
/// The engine's configuration interface (COM style: a table of functions, HRESULT results, values as
/// VARIANTs).
/// </summary>
internal unsafe struct IModuleConfig
{
	/// <summary>
	/// Points to the engine's function table. Slots 0 to 2 are the IUnknown methods, and every slot
	/// index below must match the engine's order exactly.
	/// </summary>
	public void** lpVtbl;

	public int QueryInterface(_GUID* riid, void** ppvObject)
	{
		// The struct's own address is passed as the native this pointer. These methods therefore
		// work only when called through a pointer to the engine's object, never on a copy of the
		// struct.
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, _GUID*, void**, int>)lpVtbl[0])(self, riid, ppvObject);
	}

	public uint AddRef()
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, uint>)lpVtbl[1])(self);
	}

	/// <summary>
	/// Returns the count the engine reports after decrementing, not an HRESULT.
	/// </summary>
	public uint Release()
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, uint>)lpVtbl[2])(self);
	}

	public int SetParamValue(_GUID* paramID, void* value)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, _GUID*, void*, int>)lpVtbl[3])(self, paramID, value);
	}

	public int GetParamValue(_GUID* paramID, void* inValue, void* value)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, _GUID*, void*, void*, int>)lpVtbl[4])(self, paramID, inValue, value);
	}

	/// <summary>
	/// On success the engine writes an interface pointer, which the caller must Release when done.
	/// </summary>
	public int GetParamConfig(_GUID* paramID, IParamConfig** ppParamConfig)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, _GUID*, IParamConfig**, int>)lpVtbl[5])(self, paramID, ppParamConfig);
	}

	public int IsParamSupported(_GUID* paramID)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, _GUID*, int>)lpVtbl[6])(self, paramID);
	}

	public int SetDefState()
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, int>)lpVtbl[7])(self);
	}

	public int EnumParams(int* count, _GUID* paramIDs)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, int*, _GUID*, int>)lpVtbl[8])(self, count, paramIDs);
	}

	public int CommitChanges()
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, int>)lpVtbl[9])(self);
	}

	public int DeclineChanges()
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, int>)lpVtbl[10])(self);
	}

	/// <summary>
	/// The engine receives the native ModuleCallback, whose first field is its function table.
	/// ModuleCallbackConstructor must therefore run on it before it is registered.
	/// </summary>
	public int RegisterForNotifies(Garleza.ModuleCallback* callback)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, Garleza.ModuleCallback*, int>)lpVtbl[11])(self, callback);
	}

	/// <summary>
	/// Unregistering before ModuleCallbackDestructor keeps the engine from calling Notify after the
	/// owner handle has been freed.
	/// </summary>
	public int UnRegisterFromNotifies(Garleza.ModuleCallback* callback)
	{
		fixed (IModuleConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IModuleConfig*, Garleza.ModuleCallback*, int>)lpVtbl[12])(self, callback);
	}
}

/// <summary>
/// One parameter of the engine's configuration; strings are BSTRs the caller frees.
/// </summary>
internal unsafe struct IParamConfig
{
	/// <summary>
	/// Uses the same slot convention as IModuleConfig: IUnknown in slots 0 to 2, then the parameter
	/// methods in table order.
	/// </summary>
	public void** lpVtbl;

	public int QueryInterface(_GUID* riid, void** ppvObject)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, _GUID*, void**, int>)lpVtbl[0])(self, riid, ppvObject);
	}

	public uint AddRef()
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, uint>)lpVtbl[1])(self);
	}

	public uint Release()
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, uint>)lpVtbl[2])(self);
	}

	public int SetValue(void* value, int commit)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, void*, int, int>)lpVtbl[3])(self, value, commit);
	}

	public int GetValue(void* value, int committed)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, void*, int, int>)lpVtbl[4])(self, value, committed);
	}

	public int SetVisible(int visible)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, int, int>)lpVtbl[5])(self, visible);
	}

	public int IsVisible()
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, int>)lpVtbl[6])(self);
	}

	public int GetParamID(_GUID* paramID)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, _GUID*, int>)lpVtbl[7])(self, paramID);
	}

	/// <summary>
	/// Writes a BSTR that the caller frees, for example through BstrToString.
	/// </summary>
	public int GetName(IntPtr* name)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, IntPtr*, int>)lpVtbl[8])(self, name);
	}

	public int IsReadOnly()
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, int>)lpVtbl[9])(self);
	}

	public int GetDefValue(void* value)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, void*, int>)lpVtbl[10])(self, value);
	}

	public int GetValidRange(void* minValue, void* maxValue, void* delta)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, void*, void*, void*, int>)lpVtbl[11])(self, minValue, maxValue, delta);
	}

	public int EnumValidValues(int* count, void* values, IntPtr* names)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, int*, void*, IntPtr*, int>)lpVtbl[12])(self, count, values, names);
	}

	public int ValueToMeaning(void* value, IntPtr* meaning)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, void*, IntPtr*, int>)lpVtbl[13])(self, value, meaning);
	}

	/// <summary>
	/// The meaning BSTR is passed by value, so the caller keeps ownership of it.
	/// </summary>
	public int MeaningToValue(IntPtr meaning, void* value)
	{
		fixed (IParamConfig* self = &this)
			return ((delegate* unmanaged[Stdcall]<IParamConfig*, IntPtr, void*, int>)lpVtbl[14])(self, meaning, value);
	}
}

namespace Garleza
{
	/// <summary>
	/// The native callback object handed to the engine: its table holds QueryInterface, AddRef, Release
	/// and Notify(paramID, value); the critical section sits eight bytes in.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal unsafe struct ModuleCallback
	{
		/// <summary>
		/// Must stay the first field, so a ModuleCallback* is also a pointer to its function table,
		/// as the engine expects.
		/// </summary>
		public void** lpVtbl;
		/// <summary>
		/// Comes directly after lpVtbl. ModuleCallbackConstructor initializes it and
		/// ModuleCallbackDestructor deletes it.
		/// </summary>
		public _RTL_CRITICAL_SECTION CriticalSection;
		/// <summary>
		/// The constructor leaves this null.
		/// </summary>
		public IModuleConfig* pModuleConfig;
		/// <summary>GCHandle of the ModuleCallbackNotify that receives the notifications.</summary>
		public IntPtr hOwner;
	}
}

internal static partial class Module
{
	/// <summary>Size of a VARIANT.</summary>
	public const int VariantSize = 24;

	/// <summary>
	/// SuppressUnmanagedCodeSecurity skips the per-call security stack walk for these imports.
	/// </summary>
	[DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* criticalSection);

	[DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* criticalSection);

	/// <summary>
	/// Returns an event handle, or null on failure.
	/// </summary>
	[DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* CreateEventW(void* attributes, int manualReset, int initialState, char* name);

	[DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int SetEvent(void* handle);

	/// <summary>
	/// Returns the wait result code. A milliseconds value of 0xFFFFFFFF waits without a time limit.
	/// </summary>
	[DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe uint WaitForSingleObject(void* handle, uint milliseconds);

	/// <summary>
	/// CharSet.Ansi marshals the name as an ANSI string. The result is a module handle, or null on
	/// failure.
	/// </summary>
	[DllImport("kernel32", CharSet = CharSet.Ansi)]
	public static extern unsafe void* LoadLibraryA(string fileName);

	[DllImport("kernel32", CharSet = CharSet.Ansi)]
	public static extern unsafe void* GetProcAddress(void* module, string procName);

	/// <summary>
	/// Signatures of the native slots. The first parameter is the callback itself, acting as the
	/// native this pointer.
	/// </summary>
	private unsafe delegate int QueryInterfaceProc(Garleza.ModuleCallback* callback, _GUID* riid, void** ppvObject);
	private unsafe delegate uint RefCountProc(Garleza.ModuleCallback* callback);
	private unsafe delegate void NotifyProc(Garleza.ModuleCallback* callback, _GUID* paramID, void* value);

	/// <summary>
	/// The callback table and the delegates behind it live as long as the process, since the engine
	/// calls through them.
	/// </summary>
	private static readonly unsafe Delegate[] s_CallbackProcs = {
		new QueryInterfaceProc(ModuleCallbackQueryInterface), new RefCountProc(ModuleCallbackAddRef),
		new RefCountProc(ModuleCallbackRelease), new NotifyProc(ModuleCallbackOnNotify) };
	/// <summary>
	/// Static initializers run in textual order, so s_CallbackProcs is already filled when this
	/// runs. Moving this field above that array would hand MakeCallbackVtbl a null array.
	/// </summary>
	private static readonly IntPtr s_pCallbackVtbl = MakeCallbackVtbl();

	private static IntPtr MakeCallbackVtbl()
	{
		// Allocates one pointer-sized slot per delegate, in array order: QueryInterface, AddRef,
		// Release, Notify. This memory is never freed, since the table lives as long as the
		// process.
		IntPtr vtbl = Marshal.AllocHGlobal(IntPtr.Size * s_CallbackProcs.Length);
		for (int i = 0; i < s_CallbackProcs.Length; i++)
			Marshal.WriteIntPtr(vtbl, i * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(s_CallbackProcs[i]));
		return vtbl;
	}

	/// <summary>
	/// Sets up a callback in place, in memory the caller supplies. It must run before the callback
	/// is registered, and ModuleCallbackDestructor must run exactly once for each call.
	/// </summary>
	public static unsafe void ModuleCallbackConstructor(Garleza.ModuleCallback* callback, Garleza.ModuleCallbackNotify owner)
	{
		callback->lpVtbl = (void**)s_pCallbackVtbl;
		InitializeCriticalSection(&callback->CriticalSection);
		callback->pModuleConfig = null;
		// A normal GCHandle keeps the owner reachable while only native code refers to it. The
		// handle is stored as an IntPtr so the struct itself holds no managed reference.
		callback->hOwner = GCHandle.ToIntPtr(GCHandle.Alloc(owner));
	}

	public static unsafe void ModuleCallbackDestructor(Garleza.ModuleCallback* callback)
	{
		// After this, the critical section and the owner handle are gone, so the engine must no
		// longer use the callback. pModuleConfig is not touched here.
		DeleteCriticalSection(&callback->CriticalSection);
		GCHandle.FromIntPtr(callback->hOwner).Free();
	}

	/// <summary>
	/// Called by the engine on its own thread; the value stays the engine's.
	/// </summary>
	public static unsafe void ModuleCallbackOnNotify(Garleza.ModuleCallback* callback, _GUID* paramID, void* value)
	{
		// Resolves the owner through the handle stored by the constructor. This cannot succeed
		// once the destructor has freed that handle.
		Garleza.ModuleCallbackNotify owner = (Garleza.ModuleCallbackNotify)GCHandle.FromIntPtr(callback->hOwner).Target;
		// GetObjectForNativeVariant copies the value into a managed object and leaves the VARIANT
		// as it is. The parameter ID is read as a System.Guid, which has the same 16-byte layout
		// as _GUID.
		owner.Post(*(Guid*)paramID, Marshal.GetObjectForNativeVariant((IntPtr)value));
	}

	/// <summary>
	/// Frees what a VARIANT owns (a BSTR) and empties it, as VariantClear does.
	/// </summary>
	public static unsafe void VariantClear(void* variant)
	{
		// 8 is VT_BSTR, and the BSTR pointer sits in the data part, 8 bytes into the VARIANT. Only
		// a BSTR is freed; for any other type, just the tag is set to VT_EMPTY (0).
		if (*(ushort*)variant == 8)
			Marshal.FreeBSTR(*(IntPtr*)((byte*)variant + 8));
		*(ushort*)variant = 0;
	}

	/// <summary>
	/// The object a VARIANT holds; the VARIANT is cleared.
	/// </summary>
	public static unsafe object VariantToObject(void* variant)
	{
		// The object is built before the clear, because clearing frees the BSTR that the
		// conversion reads.
		object value = Marshal.GetObjectForNativeVariant((IntPtr)variant);
		VariantClear(variant);
		return value;
	}

	/// <summary>
	/// The text of a BSTR, which is freed.
	/// </summary>
	public static string BstrToString(IntPtr bstr)
	{
		// The text is copied into a managed string before FreeBSTR releases the native memory.
		string text = Marshal.PtrToStringBSTR(bstr);
		Marshal.FreeBSTR(bstr);
		return text;
	}
}
