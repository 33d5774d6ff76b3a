/*
 * Defines an abstract contract for module settings addressed by parameter Guid, covering values,
 * defaults, commit and decline, notification registration and registry persistence, plus an
 * internal implementation that wraps a native IModuleConfig pointer. Bool results are marshalled
 * as one-byte values (U1). The implicit conversion lets the wrapper stand in wherever the raw
 * native pointer is needed, as ModuleCallbackNotify.SetMC does when storing it in the native
 * callback.
 */
namespace Garleza
{
	using System;
	using System.Collections;
	using System.Runtime.InteropServices;
	using Microsoft.Win32;

	public abstract class ModuleConfig : IDisposable
	{
		public abstract void Dispose();
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool SetParamValue(ref Guid paramID, object value);
		public abstract object GetParamValue(ref Guid paramID, object inValue);
		public abstract ParamConfig GetParamConfig(ref Guid paramID);
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool IsParamSupported(ref Guid paramID);
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool SetDefState();
		public abstract ArrayList EnumParams();
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool CommitChanges();
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool DeclineChanges();
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool RegisterForNotifies(ModuleCallbackNotify pModuleCallback);
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool UnRegisterFromNotifies(ModuleCallbackNotify pModuleCallback);
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool SaveToRegistry(RegistryKey keyRoot, string keyName, [MarshalAs(UnmanagedType.U1)] bool preferReadable);
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool LoadFromRegistry(RegistryKey keyRoot, string keyName, [MarshalAs(UnmanagedType.U1)] bool preferReadable);
	}

	internal partial class InternalModuleConfig : ModuleConfig
	{
		/// <summary>
		/// Returns the wrapped pointer as is, with no check; a null imc throws
		/// NullReferenceException.
		/// </summary>
		public static unsafe implicit operator IModuleConfig*(InternalModuleConfig imc)
		{
			return imc.m_pModuleConfig;
		}

		private unsafe IModuleConfig* m_pModuleConfig;
		private bool bDisposed;
	}
}
