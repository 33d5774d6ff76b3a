#region Using directives

using System;
using System.Threading;
using System.Collections;

#endregion

namespace Garleza
{
	public class ModuleCallbackNotify : IDisposable
	{
		public virtual event ModuleNotifyEventHandler ModuleNotify;
		public delegate void ModuleNotifyEventHandler(ArrayList guids, ArrayList values);

		public virtual unsafe void Dispose()
		{
			// Repeated calls do nothing after the first.
			if (!bDisposed)
			{
				if (workerThread != null)
				{
					// The worker thread must have exited before the event handle and callback it
					// uses are freed.
					bStopThreadProc = true;
					workerThread.Join();
				}
				Module.CloseHandle(m_hCallbackEvent);
				if (m_pModuleCallback != null)
				{
					// Native teardown runs the destructor before freeing memory, then clears the
					// field so the operator void* yields null.
					ModuleCallback* callback = m_pModuleCallback;
					Module.ModuleCallbackDestructor(callback);
					Module.delete(callback);
					m_pModuleCallback = null;
				}
				bDisposed = true;
			}
		}

		public unsafe void SetMC(ModuleConfig mc)
		{
			if (m_pModuleCallback != null && mc != null)
			{
				// Casts to the concrete type to get the native pointer; any other ModuleConfig
				// subtype throws.
				m_pModuleCallback->pModuleConfig = (InternalModuleConfig)mc;
			}
		}

		public static unsafe implicit operator void*(ModuleCallbackNotify callbackNotify)
		{
			return callbackNotify.m_pModuleCallback;
		}

		private unsafe ModuleCallback* m_pModuleCallback;
		private Thread workerThread;
		private unsafe void* m_hCallbackEvent;
		private bool bDisposed;
		private bool bStopThreadProc;
	}
}
