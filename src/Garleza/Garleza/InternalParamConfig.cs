/*
 * Declares the per-parameter contract: staged or committed values, visibility, read-only state,
 * defaults, valid values and conversion between values and their text meanings.
 * InternalParamConfig implements it over a native IParamConfig pointer passed to its constructor.
 */
namespace Garleza
{
	using System;
	using System.Runtime.InteropServices;
	using System.Collections;

	public abstract class ParamConfig
	{
		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool SetValue(object value, [MarshalAs(UnmanagedType.U1)] bool commit);

		public abstract object GetValue([MarshalAs(UnmanagedType.U1)] bool commited);

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool SetVisible([MarshalAs(UnmanagedType.U1)] bool visible);

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool IsVisible();

		/// <summary>
		/// The Guid comes back by reference rather than as a copy.
		/// </summary>
		public abstract ref Guid GetParamID();

		public abstract string GetName();

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool IsReadOnly();

		public abstract object GetDefValue();

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool GetValidRange(object minValue, object maxValue, object delta);

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool EnumValidValues(ref int validValuesAmount, ArrayList validValues, ArrayList valueNames);

		public abstract string ValueToMeaning(object value);

		public abstract object MeaningToValue(string meaning);
	}

	internal partial class InternalParamConfig : ParamConfig
	{
		/// <summary>
		/// Stores the pointer as given; null is not rejected here.
		/// </summary>
		public unsafe InternalParamConfig(IParamConfig* pParamConfig)
		{
			m_pParamConfig = pParamConfig;
		}

		/// <summary>
		/// Always reports failure and leaves minValue, maxValue and delta untouched, so no range
		/// can be learned through this wrapper.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool GetValidRange(object minValue, object maxValue, object delta)
		{
			return false;
		}

		private unsafe IParamConfig* m_pParamConfig;
	}
}
