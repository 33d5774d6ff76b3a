/*
 * Declares native imports for critical sections, handle closing and memory freeing, plus helpers
 * for the native module callback. The lock helpers enter and leave a critical section inside each
 * ModuleCallback, which ModuleCallbackNotify uses to guard its queued notifications.
 */
using System.Runtime.CompilerServices;
using System.Security;

internal static partial class Module
{
	[System.Runtime.InteropServices.DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* criticalSection);

	[System.Runtime.InteropServices.DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* criticalSection);

	[System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "free")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void delete(void* pointer);

	[System.Runtime.InteropServices.DllImport("kernel32")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int CloseHandle(void* handle);

	/// <summary>
	/// QueryInterface, AddRef and Release each return zero without touching their arguments, so no
	/// reference count is kept.
	/// </summary>
	public static unsafe int ModuleCallbackQueryInterface(Garleza.ModuleCallback* callback, _GUID* riid, void** ppvObject)
	{
		return 0;
	}

	public static unsafe uint ModuleCallbackAddRef(Garleza.ModuleCallback* callback)
	{
		return 0u;
	}

	public static unsafe uint ModuleCallbackRelease(Garleza.ModuleCallback* callback)
	{
		return 0u;
	}

	public static unsafe void ModuleCallbackLock(Garleza.ModuleCallback* callback)
	{
		// The critical section sits 8 bytes into the ModuleCallback; Lock and Unlock must use that
		// same offset and be called in pairs.
		EnterCriticalSection((_RTL_CRITICAL_SECTION*)((byte*)callback + 8));
	}

	public static unsafe void ModuleCallbackUnlock(Garleza.ModuleCallback* callback)
	{
		LeaveCriticalSection((_RTL_CRITICAL_SECTION*)((byte*)callback + 8));
	}
}
