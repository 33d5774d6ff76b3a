/*
 * Bridges notifications from a native module callback to a managed event. Post appends a
 * Guid/value pair to two parallel lists under the callback's lock and signals an event. A
 * background worker swaps the lists out under the same lock and raises ModuleNotify outside it, so
 * handlers never hold up Post. Dispose stops the worker before freeing the event handle and the
 * native callback.
 */
#region Using directives

using System;
using System.Threading;
using System.Collections;
using System.Runtime.InteropServices;

#endregion

namespace Garleza
{
	public class ModuleCallbackNotify : IDisposable
	{
		public virtual event ModuleNotifyEventHandler ModuleNotify;
		public delegate void ModuleNotifyEventHandler(ArrayList guids, ArrayList values);

		/// <summary>
		/// Makes the native callback for the engine and starts the worker thread, which raises
		/// ModuleNotify with the notifications gathered since it last woke.
		/// </summary>
		public unsafe ModuleCallbackNotify()
		{
			m_pModuleCallback = (ModuleCallback*)Marshal.AllocHGlobal(sizeof(ModuleCallback));
			Module.ModuleCallbackConstructor(m_pModuleCallback, this);
			// Auto-reset and initially unsignaled: each successful wait consumes the signal, so
			// several Posts before one wake are delivered as a single batch.
			m_hCallbackEvent = Module.CreateEventW(null, 0, 0, null);
			workerThread = new Thread(ThreadProc);
			workerThread.IsBackground = true;
			workerThread.Start();
		}

		/// <summary>
		/// Queues one notification; called on the engine's thread.
		/// </summary>
		internal unsafe void Post(Guid guid, object value)
		{
			Module.ModuleCallbackLock(m_pModuleCallback);
			m_Guids.Add(guid);
			m_Values.Add(value);
			Module.ModuleCallbackUnlock(m_pModuleCallback);
			Module.SetEvent(m_hCallbackEvent);
		}

		private unsafe void ThreadProc()
		{
			while (!bStopThreadProc)
			{
				// Zero means the event was signaled; on a 100 ms timeout the loop rechecks
				// bStopThreadProc.
				if (Module.WaitForSingleObject(m_hCallbackEvent, 100) != 0)
					continue;
				Module.ModuleCallbackLock(m_pModuleCallback);
				// Swapping in fresh lists keeps the lock short and gives handlers lists that Post
				// no longer writes to.
				ArrayList guids = m_Guids, values = m_Values;
				m_Guids = new ArrayList();
				m_Values = new ArrayList();
				Module.ModuleCallbackUnlock(m_pModuleCallback);
				// A wake with nothing queued, or no subscriber, raises nothing; without a
				// subscriber the batch is discarded.
				if (ModuleNotify != null && guids.Count > 0)
					ModuleNotify(guids, values);
			}
		}

		public virtual unsafe void Dispose()
		{
			if (!bDisposed)
			{
				if (workerThread != null)
				{
					// Join waits for the worker to leave its loop before the event handle and
					// callback it uses are released.
					bStopThreadProc = true;
					workerThread.Join();
				}
				Module.CloseHandle(m_hCallbackEvent);
				if (m_pModuleCallback != null)
				{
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
				// The cast relies on InternalModuleConfig's implicit conversion to store its
				// native pointer; any other ModuleConfig subclass throws InvalidCastException.
				m_pModuleCallback->pModuleConfig = (InternalModuleConfig)mc;
			}
		}

		/// <summary>
		/// Exposes the native callback as a raw pointer, which is null after Dispose.
		/// </summary>
		public static unsafe implicit operator void*(ModuleCallbackNotify callbackNotify)
		{
			return callbackNotify.m_pModuleCallback;
		}

		private unsafe ModuleCallback* m_pModuleCallback;
		private Thread workerThread;
		private unsafe void* m_hCallbackEvent;
		private bool bDisposed;
		private bool bStopThreadProc;
		private ArrayList m_Guids = new ArrayList();
		private ArrayList m_Values = new ArrayList();
	}
}
