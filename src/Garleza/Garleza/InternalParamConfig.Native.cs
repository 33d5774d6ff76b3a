/*
 * Wraps a native parameter configuration behind managed methods. Each call marshals its arguments
 * into stack-allocated VARIANT buffers or a BSTR and calls through m_pParamConfig. A negative
 * HRESULT becomes false, or null for values and strings. VARIANTs built from managed values are
 * cleared after the call. IsVisible and IsReadOnly count only an exact 0 as true, so any other
 * code, success or failure, reads as false.
 */
namespace Garleza
{
	using System;
	using System.Collections;
	using System.Runtime.InteropServices;

	internal partial class InternalParamConfig
	{
		/// <summary>
		/// Filled by GetParamID. The returned reference points into this field, so a later call
		/// changes what callers hold.
		/// </summary>
		private Guid m_ParamID;

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetValue(object value, [MarshalAs(UnmanagedType.U1)] bool commit)
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			Marshal.GetNativeVariantForObject(value, (IntPtr)variant);
			int hr = m_pParamConfig->SetValue(variant, commit ? 1 : 0);
			Module.VariantClear(variant);
			return hr >= 0;
		}

		public override unsafe object GetValue([MarshalAs(UnmanagedType.U1)] bool commited)
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			return m_pParamConfig->GetValue(variant, commited ? 1 : 0) < 0 ? null : Module.VariantToObject(variant);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetVisible([MarshalAs(UnmanagedType.U1)] bool visible)
		{
			return m_pParamConfig->SetVisible(visible ? 1 : 0) >= 0;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool IsVisible()
		{
			return m_pParamConfig->IsVisible() == 0;
		}

		public override unsafe ref Guid GetParamID()
		{
			// fixed pins the field while the native call writes the ID into it.
			fixed (Guid* pID = &m_ParamID)
				m_pParamConfig->GetParamID((_GUID*)pID);
			return ref m_ParamID;
		}

		public override unsafe string GetName()
		{
			IntPtr name;
			return m_pParamConfig->GetName(&name) < 0 ? null : Module.BstrToString(name);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool IsReadOnly()
		{
			return m_pParamConfig->IsReadOnly() == 0;
		}

		public override unsafe object GetDefValue()
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			return m_pParamConfig->GetDefValue(variant) < 0 ? null : Module.VariantToObject(variant);
		}

		/// <summary>
		/// Fills the lists with the values the parameter takes and their names.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool EnumValidValues(ref int validValuesAmount, ArrayList validValues, ArrayList valueNames)
		{
			int count = 0;
			// Two calls: the first, with null buffers, gets the count; the second fills buffers of
			// that size. A count of 3 gives 3*VariantSize bytes and 3 name pointers on the stack.
			if (m_pParamConfig->EnumValidValues(&count, null, null) < 0)
				return false;
			byte* values = stackalloc byte[Module.VariantSize * count];
			IntPtr* names = stackalloc IntPtr[count];
			if (m_pParamConfig->EnumValidValues(&count, values, names) < 0)
				return false;
			for (int i = 0; i < count; i++)
			{
				validValues.Add(Module.VariantToObject(values + i * Module.VariantSize));
				valueNames.Add(Module.BstrToString(names[i]));
			}
			// The lists are appended to, not cleared, and validValuesAmount is set only when both
			// calls succeed.
			validValuesAmount = count;
			return true;
		}

		public override unsafe string ValueToMeaning(object value)
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			IntPtr meaning;
			Marshal.GetNativeVariantForObject(value, (IntPtr)variant);
			int hr = m_pParamConfig->ValueToMeaning(variant, &meaning);
			Module.VariantClear(variant);
			return hr < 0 ? null : Module.BstrToString(meaning);
		}

		public override unsafe object MeaningToValue(string meaning)
		{
			byte* variant = stackalloc byte[Module.VariantSize];
			// The BSTR is freed right after the native call, whatever its result.
			IntPtr bstr = Marshal.StringToBSTR(meaning);
			int hr = m_pParamConfig->MeaningToValue(bstr, variant);
			Marshal.FreeBSTR(bstr);
			return hr < 0 ? null : Module.VariantToObject(variant);
		}
	}
}
