namespace VPECTRLLib
{
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	
	
	/// <summary>
	/// Dispatch interface for _VpeControlEvent Interface
	/// </summary>
	[ComImport()]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("478CBECF-B53A-46BB-B917-62460EF4F195")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface IVpeControlEvent
	{
		
		/// <summary>
		/// The control calls these events by dispatch number, not by name, so each DispId must stay
		/// as it is; renaming a method is harmless, but renumbering sends events to the wrong
		/// handler.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AfterDestroyWindow();
		
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DoHelp();
		
		/// <summary>
		/// Action is the print step the control proposes; the handler writes its chosen action back
		/// through ResultingAction.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void RequestPrint([In()] int Action, ref int ResultingAction);
		
		/// <summary>
		/// Called once per page before that page prints; the value written to ResultingAction goes
		/// back to the control.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void BeforePrintNewPage([In()] int page, ref int ResultingAction);
		
		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AfterCloseWindow();
		
		[DispId(6)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DoObjectClicked([In()] int ObjectID);
		
		[DispId(7)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AfterAutoPageBreak();
		
		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DoUDOPaint();
		
		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void BeforeMail();
		
		[DispId(10)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AfterMail([In()] int Result);
		
		[DispId(11)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DoPrintDevData([In()] int page, ref int ResultingAction);
		
		/// <summary>
		/// CanClose is written back to the control, which uses it to decide whether its window may
		/// close.
		/// </summary>
		[DispId(12)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void RequestClose(ref bool CanClose);
	}
	
	/// <summary>
	/// Dispatch-only event sink for _VpeControlEvent
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed partial class IVpeControlEvent_SinkHelper : IVpeControlEvent
	{
		
		/// <summary>
		/// Each method forwards one event to its registered delegate. With no delegate registered,
		/// the event is silently dropped.
		/// </summary>
		public void AfterDestroyWindow()
		{
			if (m_AfterDestroyWindowDelegate != null) m_AfterDestroyWindowDelegate();
		}
		
		public void DoHelp()
		{
			if (m_DoHelpDelegate != null) m_DoHelpDelegate();
		}
		
		/// <summary>
		/// With no handler registered, ResultingAction stays at whatever value the control passed in, so the
		/// control gets its own proposed action back. A registered handler must assign ResultingAction, because
		/// the delegate takes it as an out parameter.
		/// </summary>
		public void RequestPrint(int Action, ref int ResultingAction)
		{
			if (m_RequestPrintDelegate != null) m_RequestPrintDelegate(Action, out ResultingAction);
		}
		
		/// <summary>
		/// Same rule as RequestPrint: with no handler, the page action the control passed in goes
		/// back unchanged.
		/// </summary>
		public void BeforePrintNewPage(int page, ref int ResultingAction)
		{
			if (m_BeforePrintNewPageDelegate != null) m_BeforePrintNewPageDelegate(page, out ResultingAction);
		}
		
		public void AfterCloseWindow()
		{
			if (m_AfterCloseWindowDelegate != null) m_AfterCloseWindowDelegate();
		}
		
		public void DoObjectClicked(int ObjectID)
		{
			if (m_DoObjectClickedDelegate != null) m_DoObjectClickedDelegate(ObjectID);
		}
		
		public void AfterAutoPageBreak()
		{
			if (m_AfterAutoPageBreakDelegate != null) m_AfterAutoPageBreakDelegate();
		}
		
		public void DoUDOPaint()
		{
			if (m_DoUDOPaintDelegate != null) m_DoUDOPaintDelegate();
		}
		
		public void BeforeMail()
		{
			if (m_BeforeMailDelegate != null) m_BeforeMailDelegate();
		}
		
		public void AfterMail(int Result)
		{
			if (m_AfterMailDelegate != null) m_AfterMailDelegate(Result);
		}
		
		/// <summary>
		/// With no handler, ResultingAction goes back to the control with the value it came in with.
		/// </summary>
		public void DoPrintDevData(int page, ref int ResultingAction)
		{
			if (m_DoPrintDevDataDelegate != null) m_DoPrintDevDataDelegate(page, out ResultingAction);
		}
		
		/// <summary>
		/// With no handler, CanClose keeps the value the control supplied, so the close decision is left
		/// to the control.
		/// </summary>
		public void RequestClose(ref bool CanClose)
		{
			if (m_RequestCloseDelegate != null) m_RequestCloseDelegate(out CanClose);
		}
		
		public void AfterControlEnter(TVPEObject Obj)
		{
			if (m_AfterControlEnterDelegate != null) m_AfterControlEnterDelegate(Obj);
		}
		
		/// <summary>
		/// With no handler, CanExit keeps the value the caller passed, and the exit decision is left
		/// unchanged.
		/// </summary>
		public void RequestControlExit(TVPEObject Obj, ref bool CanExit)
		{
			if (m_RequestControlExitDelegate != null) m_RequestControlExitDelegate(Obj, out CanExit);
		}
		
		public void AfterControlExit(TVPEObject Obj)
		{
			if (m_AfterControlExitDelegate != null) m_AfterControlExitDelegate(Obj);
		}
		
		public void AfterControlChange(TVPEObject Obj)
		{
			if (m_AfterControlChangeDelegate != null) m_AfterControlChangeDelegate(Obj);
		}
		
		public void AfterFieldChange(TVPEField Field)
		{
			if (m_AfterFieldChangeDelegate != null) m_AfterFieldChangeDelegate(Field);
		}
		
		/// <summary>
		/// Only code in this assembly can create the sink, so application code cannot build one
		/// directly.
		/// </summary>
		internal IVpeControlEvent_SinkHelper()
		{
			// A cookie of zero means no connection is recorded yet.
			m_dwCookie = 0;
			// All handlers start as null, so every event is a no-op until a handler is assigned.
			m_AfterDestroyWindowDelegate = null;
			m_DoHelpDelegate = null;
			m_RequestPrintDelegate = null;
			m_BeforePrintNewPageDelegate = null;
			m_AfterCloseWindowDelegate = null;
			m_DoObjectClickedDelegate = null;
			m_AfterAutoPageBreakDelegate = null;
			m_DoUDOPaintDelegate = null;
			m_BeforeMailDelegate = null;
			m_AfterMailDelegate = null;
			m_DoPrintDevDataDelegate = null;
			m_RequestCloseDelegate = null;
			m_AfterControlEnterDelegate = null;
			m_RequestControlExitDelegate = null;
			m_AfterControlExitDelegate = null;
			m_AfterControlChangeDelegate = null;
			m_AfterFieldChangeDelegate = null;
		}
	}
	
	/// <summary>
	/// _VpeControlEvent Method AfterDestroyWindow for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_AfterDestroyWindowEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method DoHelp for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_DoHelpEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method RequestPrint for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_RequestPrintEventHandler([In()] int Action, out int ResultingAction);
	
	/// <summary>
	/// _VpeControlEvent Method BeforePrintNewPage for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_BeforePrintNewPageEventHandler([In()] int page, out int ResultingAction);
	
	/// <summary>
	/// _VpeControlEvent Method AfterCloseWindow for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_AfterCloseWindowEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method DoObjectClicked for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_DoObjectClickedEventHandler([In()] int ObjectID);
	
	/// <summary>
	/// _VpeControlEvent Method AfterAutoPageBreak for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_AfterAutoPageBreakEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method DoUDOPaint for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_DoUDOPaintEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method BeforeMail for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_BeforeMailEventHandler();
	
	/// <summary>
	/// _VpeControlEvent Method AfterMail for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_AfterMailEventHandler([In()] int Result);
	
	/// <summary>
	/// _VpeControlEvent Method DoPrintDevData for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_DoPrintDevDataEventHandler([In()] int page, out int ResultingAction);
	
	/// <summary>
	/// _VpeControlEvent Method RequestClose for Event sink
	/// </summary>
	[ComVisible(false)]
	public delegate void IVpeControlEvent_RequestCloseEventHandler(out bool CanClose);
}
