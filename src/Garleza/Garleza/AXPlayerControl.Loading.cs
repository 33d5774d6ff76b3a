namespace Garleza
{
	using System;

	public partial class AXPlayerControl
	{
		/// <summary>
		/// Loads the player engine from its DLL and creates a player; null when the file can't be
		/// loaded or makes no player.
		/// </summary>
		public static unsafe AXPlayerControl LoadFromFile(string fileName)
		{
			void* hModule = Module.LoadLibraryA(fileName);
			if (hModule == null)
				return null;
			var create = (delegate* unmanaged[Stdcall]<IModuleConfig**, int>)Module.GetProcAddress(hModule, "CreateModuleConfig");
			IModuleConfig* pControl = null;
			if (create == null || create(&pControl) < 0)
				return null;
			AXPlayerControl control = new AXPlayerControl();
			control.m_pControl = pControl;
			return control;
		}

		/// <summary>
		/// The player's configuration, holding its own reference to the player.
		/// </summary>
		public unsafe ModuleConfig GetPlayerConfigInterface()
		{
			m_pControl->AddRef();
			return new InternalModuleConfig(m_pControl);
		}

		public unsafe void Dispose()
		{
			if (!bDisposed)
			{
				m_pControl->Release();
				m_pControl = null;
				bDisposed = true;
			}
		}
	}
}
