namespace VPECTRLLib
{
	using System.Collections;
	using System.Runtime.InteropServices;
	using System.Runtime.InteropServices.ComTypes;

	/// <summary>The coclass interfaces that the control's events hand over.</summary>
	public interface TVPEObject : ITVPEObject
	{
	}

	public interface TVPEField : ITVPEField
	{
	}

	public delegate void IVpeControlEvent_AfterControlEnterEventHandler([In()] TVPEObject Obj);

	public delegate void IVpeControlEvent_RequestControlExitEventHandler([In()] TVPEObject Obj, out bool CanExit);

	public delegate void IVpeControlEvent_AfterControlExitEventHandler([In()] TVPEObject Obj);

	public delegate void IVpeControlEvent_AfterControlChangeEventHandler([In()] TVPEObject Obj);

	public delegate void IVpeControlEvent_AfterFieldChangeEventHandler([In()] TVPEField Field);

	/// <summary>The event interface that the event provider implements through its add_ and remove_ methods.</summary>
	public interface IVpeControlEvent_Event
	{
	}

	public sealed partial class IVpeControlEvent_SinkHelper
	{
		public int m_dwCookie;
		public IVpeControlEvent_AfterDestroyWindowEventHandler m_AfterDestroyWindowDelegate;
		public IVpeControlEvent_DoHelpEventHandler m_DoHelpDelegate;
		public IVpeControlEvent_RequestPrintEventHandler m_RequestPrintDelegate;
		public IVpeControlEvent_BeforePrintNewPageEventHandler m_BeforePrintNewPageDelegate;
		public IVpeControlEvent_AfterCloseWindowEventHandler m_AfterCloseWindowDelegate;
		public IVpeControlEvent_DoObjectClickedEventHandler m_DoObjectClickedDelegate;
		public IVpeControlEvent_AfterAutoPageBreakEventHandler m_AfterAutoPageBreakDelegate;
		public IVpeControlEvent_DoUDOPaintEventHandler m_DoUDOPaintDelegate;
		public IVpeControlEvent_BeforeMailEventHandler m_BeforeMailDelegate;
		public IVpeControlEvent_AfterMailEventHandler m_AfterMailDelegate;
		public IVpeControlEvent_DoPrintDevDataEventHandler m_DoPrintDevDataDelegate;
		public IVpeControlEvent_RequestCloseEventHandler m_RequestCloseDelegate;
		public IVpeControlEvent_AfterControlEnterEventHandler m_AfterControlEnterDelegate;
		public IVpeControlEvent_RequestControlExitEventHandler m_RequestControlExitDelegate;
		public IVpeControlEvent_AfterControlExitEventHandler m_AfterControlExitDelegate;
		public IVpeControlEvent_AfterControlChangeEventHandler m_AfterControlChangeDelegate;
		public IVpeControlEvent_AfterFieldChangeEventHandler m_AfterFieldChangeDelegate;
	}

	internal sealed partial class IVpeControlEvent_EventProvider
	{
		private IConnectionPointContainer m_ConnectionPointContainer;
		private IConnectionPoint m_ConnectionPoint;
		private ArrayList m_aEventSinkHelpers;

		/// <summary>Unadvises every sink still connected and releases the connection point.</summary>
		public void Finalize()
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint != null)
				{
					foreach (IVpeControlEvent_SinkHelper helper in m_aEventSinkHelpers)
						m_ConnectionPoint.Unadvise(helper.m_dwCookie);
					Marshal.ReleaseComObject(m_ConnectionPoint);
					m_ConnectionPoint = null;
					m_aEventSinkHelpers = null;
				}
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}
	}
}
