namespace Garleza
{
	using System;
	using System.Collections;
	using System.Runtime.InteropServices;
	using Microsoft.Win32;

	internal partial class InternalModuleConfig
	{
		/// <summary>
		/// Takes over one reference to the native configuration; Dispose releases it.
		/// </summary>
		public unsafe InternalModuleConfig(IModuleConfig* pModuleConfig)
		{
			m_pModuleConfig = pModuleConfig;
		}

		public override unsafe void Dispose()
		{
			if (!bDisposed)
			{
				m_pModuleConfig->Release();
				m_pModuleConfig = null;
				bDisposed = true;
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetParamValue(ref Guid paramID, object value)
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			// A window handle goes as the integer it is (Mono would wrap an IntPtr as VT_DISPATCH).
			Marshal.GetNativeVariantForObject(value is IntPtr ? (object)((IntPtr)value).ToInt32() : value, (IntPtr)variant);
			fixed (Guid* pID = &paramID)
			{
				int hr = m_pModuleConfig->SetParamValue((_GUID*)pID, variant);
				Module.VariantClear(variant);
				return hr >= 0;
			}
		}

		/// <summary>
		/// inValue qualifies the request (an index for list parameters); null when the engine fails.
		/// </summary>
		public override unsafe object GetParamValue(ref Guid paramID, object inValue)
		{
			byte* variantIn = stackalloc byte[Module.VariantSize];
			byte* variantOut = stackalloc byte[Module.VariantSize];
			Marshal.GetNativeVariantForObject(inValue, (IntPtr)variantIn);
			fixed (Guid* pID = &paramID)
			{
				int hr = m_pModuleConfig->GetParamValue((_GUID*)pID, variantIn, variantOut);
				Module.VariantClear(variantIn);
				return hr < 0 ? null : Module.VariantToObject(variantOut);
			}
		}

		public override unsafe ParamConfig GetParamConfig(ref Guid paramID)
		{
			IParamConfig* pParamConfig = null;
			fixed (Guid* pID = &paramID)
				if (m_pModuleConfig->GetParamConfig((_GUID*)pID, &pParamConfig) < 0 || pParamConfig == null)
					return null;
			return new InternalParamConfig(pParamConfig);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool IsParamSupported(ref Guid paramID)
		{
			fixed (Guid* pID = &paramID)
				return m_pModuleConfig->IsParamSupported((_GUID*)pID) == 0;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetDefState()
		{
			return m_pModuleConfig->SetDefState() >= 0;
		}

		/// <summary>
		/// The GUIDs of all parameters.
		/// </summary>
		public override unsafe ArrayList EnumParams()
		{
			int count = 0;
			if (m_pModuleConfig->EnumParams(&count, null) < 0)
				return null;
			Guid[] paramIDs = new Guid[count];
			fixed (Guid* pIDs = paramIDs)
				m_pModuleConfig->EnumParams(&count, (_GUID*)pIDs);
			return new ArrayList(paramIDs);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool CommitChanges()
		{
			return m_pModuleConfig->CommitChanges() >= 0;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool DeclineChanges()
		{
			return m_pModuleConfig->DeclineChanges() >= 0;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool RegisterForNotifies(ModuleCallbackNotify pModuleCallback)
		{
			return m_pModuleConfig->RegisterForNotifies((ModuleCallback*)(void*)pModuleCallback) >= 0;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool UnRegisterFromNotifies(ModuleCallbackNotify pModuleCallback)
		{
			return m_pModuleConfig->UnRegisterFromNotifies((ModuleCallback*)(void*)pModuleCallback) >= 0;
		}

		/// <summary>
		/// Writes every parameter's value under keyRoot\keyName, named by its GUID: as text when
		/// preferReadable, else as the value itself.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool SaveToRegistry(RegistryKey keyRoot, string keyName, [MarshalAs(UnmanagedType.U1)] bool preferReadable)
		{
			using (RegistryKey key = keyRoot.CreateSubKey(keyName))
				foreach (Guid paramID in EnumParams())
				{
					Guid id = paramID;
					object value = GetParamValue(ref id, null);
					if (value != null)
						key.SetValue(id.ToString("B"), preferReadable ? Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture) : value);
				}
			return true;
		}

		/// <summary>
		/// Sets every parameter found under keyRoot\keyName, converted to the type of its current
		/// value when it was saved as text.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool LoadFromRegistry(RegistryKey keyRoot, string keyName, [MarshalAs(UnmanagedType.U1)] bool preferReadable)
		{
			using (RegistryKey key = keyRoot.OpenSubKey(keyName))
			{
				if (key == null)
					return false;
				bool ok = true;
				foreach (string name in key.GetValueNames())
				{
					Guid id = new Guid(name);
					object value = key.GetValue(name), current = GetParamValue(ref id, null);
					if (preferReadable && current != null)
						value = Convert.ChangeType(value, current.GetType(), System.Globalization.CultureInfo.InvariantCulture);
					ok &= SetParamValue(ref id, value);
				}
				return ok;
			}
		}
	}
}
