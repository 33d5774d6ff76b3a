/*
 * Bridges .NET event subscription to a COM connection point. Each add_ method creates a sink
 * helper for one of the control's outgoing events, registers it with the connection point through
 * Advise, and keeps it in a shared list with the returned cookie and the caller's delegate. Each
 * remove_ method searches that list for the helper holding an equal delegate, unregisters it with
 * Unadvise and drops it. Init finds the connection point lazily, on the first add after
 * construction or after the last helper was removed, and it is released again once the list would
 * become empty. Every add and remove locks on the instance, so the list, the connection point and
 * the cookies change together.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;
namespace VPECTRLLib
{
    	[ClassInterface( ClassInterfaceType.None )]	
	internal sealed partial class IVpeControlEvent_EventProvider : VPECTRLLib.IVpeControlEvent_Event, IDisposable
	{		
		/// <summary>
		/// Subscribes a handler by giving it a sink helper of its own. Adding the same delegate
		/// twice produces two helpers with two cookies, and each needs its own remove call.
		/// </summary>
		public void add_AfterDestroyWindow( VPECTRLLib.IVpeControlEvent_AfterDestroyWindowEventHandler handler )
		{
			// Entered before the try, so Exit in the finally block only runs for a lock actually
			// taken. The lock on this instance serializes every add and remove in the class.
			System.Threading.Monitor.Enter( this );
			try
			{			
				// The connection point is null both before the first subscription and after the
				// last helper has been removed, so this lazily creates it, or creates it again,
				// together with the helper list.
				if( m_ConnectionPoint == null )
                    Init();
				
				// A new helper per handler, rather than one shared sink, lets each subscription be
				// unadvised on its own by its cookie.
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				// If Advise throws, the helper is never added to the list, so no cookie is left
				// behind; the connection point found by Init stays set with its list unchanged.
				m_ConnectionPoint.Advise( helper, out Cookie );
				// Stored on the helper because remove_AfterDestroyWindow needs this cookie later
				// to unadvise exactly this sink.
				helper.m_dwCookie = Cookie;
				// Only this event's delegate field is set on the helper. The removal search reads
				// this field alone, so a helper created for another event never matches here.
				helper.m_AfterDestroyWindowDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes the first helper whose AfterDestroyWindow delegate equals the handler.
		/// Delegate equality compares target and method, so a new delegate built from the same
		/// method and object still matches. A handler never added, a null handler, or a call before
		/// any add changes nothing.
		/// </summary>
		public void remove_AfterDestroyWindow( VPECTRLLib.IVpeControlEvent_AfterDestroyWindowEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				// The list is null before Init has ever run and after the last helper was
				// released; in both cases there is nothing to remove.
				if( m_aEventSinkHelpers != null )
				{
					// Count is read before any removal and the loop breaks right after RemoveAt,
					// so the stale bound never indexes past the shrunken list.
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						// The null check skips helpers created by the other add_ methods, whose
						// AfterDestroyWindow field stays unset.
						if( helper.m_AfterDestroyWindowDelegate != null && helper.m_AfterDestroyWindowDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							// Unadvise with the stored cookie detaches just this sink; the other
							// helpers stay advised on the same connection point.
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							// Count holds the size before RemoveAt, so Count <= 1 means the list
							// is now empty. Example: with three helpers and a match at index 1,
							// Count is 3, two helpers remain and the connection point is kept;
							// with one helper, Count is 1 and everything is released.
							if( Count <= 1 )
							{
								// Releasing the runtime callable wrapper and nulling both fields
								// returns the provider to its starting state, so the next add_
								// call runs Init again.
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							// Only the first match is removed, so a handler added twice must be
							// removed twice.
							break;
						}
					}
				}
			}
			finally
			{ 
				// Releasing in finally keeps an exception from Unadvise or ReleaseComObject from
				// leaving the instance locked.
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Follows the same lock, lazy Init, Advise, record and append sequence as
		/// add_AfterDestroyWindow, storing the handler in the helper's DoHelp field.
		/// </summary>
		public void add_DoHelp( VPECTRLLib.IVpeControlEvent_DoHelpEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				// The cookie Advise returns belongs to this one sink registration; remove_DoHelp
				// later hands it to Unadvise.
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_DoHelpDelegate = handler;

				// The list is the only record of the helper kept here, and removal finds helpers
				// only through it.
				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Matches only helpers whose DoHelp field holds an equal delegate. The same method
		/// subscribed to another event through a separate add is unaffected.
		/// </summary>
		public void remove_DoHelp( VPECTRLLib.IVpeControlEvent_DoHelpEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_DoHelpDelegate != null && helper.m_DoHelpDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							// Because the size is taken before removal, one helper at entry means
							// none after, which triggers the release below.
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a RequestPrint handler. Each call advises one more sink on the shared
		/// connection point, which serves helpers of every event type at once.
		/// </summary>
		public void add_RequestPrint( VPECTRLLib.IVpeControlEvent_RequestPrintEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				// Advise runs under the lock, so concurrent adds cannot interleave between finding
				// the connection point and registering the sink.
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_RequestPrintDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Walks the helpers in insertion order, so when the same RequestPrint delegate was added
		/// more than once, the earliest subscription is the one unadvised.
		/// </summary>
		public void remove_RequestPrint( VPECTRLLib.IVpeControlEvent_RequestPrintEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_RequestPrintDelegate != null && helper.m_RequestPrintDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								// After this release, m_ConnectionPoint must not be used until
								// Init has run again; every add_ method checks it for null first.
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Registers a BeforePrintNewPage handler through its own sink. The helper list grows by
		/// one on each call, whatever subscriptions already exist.
		/// </summary>
		public void add_BeforePrintNewPage( VPECTRLLib.IVpeControlEvent_BeforePrintNewPageEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_BeforePrintNewPageDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Removes at most one BeforePrintNewPage subscription per call, unadvising it and
		/// releasing the connection point if it was the last helper of any event type.
		/// </summary>
		public void remove_BeforePrintNewPage( VPECTRLLib.IVpeControlEvent_BeforePrintNewPageEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_BeforePrintNewPageDelegate != null && helper.m_BeforePrintNewPageDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							// The release threshold counts helpers of every event, not just this
							// one. With one BeforePrintNewPage helper and one DoHelp helper
							// present, Count is 2 and the connection point survives this removal.
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterCloseWindow handler. When called after the last helper was released,
		/// Init runs again, and a fresh connection point and empty list replace the nulled fields.
		/// </summary>
		public void add_AfterCloseWindow( VPECTRLLib.IVpeControlEvent_AfterCloseWindowEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterCloseWindowDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterCloseWindow handler. If the list exists but holds no matching
		/// helper, the loop runs to Count and nothing is unadvised or released.
		/// </summary>
		public void remove_AfterCloseWindow( VPECTRLLib.IVpeControlEvent_AfterCloseWindowEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterCloseWindowDelegate != null && helper.m_AfterCloseWindowDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								// The add_ methods test the connection point and the remove_
								// methods test the list, so both fields are cleared together.
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a DoObjectClicked handler by the shared add sequence; the helper carries only
		/// this delegate and its cookie.
		/// </summary>
		public void add_DoObjectClicked( VPECTRLLib.IVpeControlEvent_DoObjectClickedEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_DoObjectClickedDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes the first DoObjectClicked helper with an equal delegate, unadvising its
		/// cookie before the emptiness check.
		/// </summary>
		public void remove_DoObjectClicked( VPECTRLLib.IVpeControlEvent_DoObjectClickedEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_DoObjectClickedDelegate != null && helper.m_DoObjectClickedDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterAutoPageBreak handler. Init runs inside the lock, so two threads
		/// adding the first handlers at once still share a single connection point.
		/// </summary>
		public void add_AfterAutoPageBreak( VPECTRLLib.IVpeControlEvent_AfterAutoPageBreakEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterAutoPageBreakDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		public void remove_AfterAutoPageBreak( VPECTRLLib.IVpeControlEvent_AfterAutoPageBreakEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterAutoPageBreakDelegate != null && helper.m_AfterAutoPageBreakDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							// Unadvise runs while the lock is held, so an add_ on another thread
							// cannot use the connection point between this Unadvise and its
							// release below.
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a DoUDOPaint handler through a dedicated sink whose cookie is recorded for
		/// removal.
		/// </summary>
		public void add_DoUDOPaint( VPECTRLLib.IVpeControlEvent_DoUDOPaintEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_DoUDOPaintDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one DoUDOPaint handler. With helpers A, B and C and B matching, B is
		/// removed and unadvised; Count is 3, so the connection point is kept and A and C stay
		/// advised.
		/// </summary>
		public void remove_DoUDOPaint( VPECTRLLib.IVpeControlEvent_DoUDOPaintEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_DoUDOPaintDelegate != null && helper.m_DoUDOPaintDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a BeforeMail handler. The helper is appended at the end of the list, which
		/// sets the order the removals search in.
		/// </summary>
		public void add_BeforeMail( VPECTRLLib.IVpeControlEvent_BeforeMailEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_BeforeMailDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes the earliest BeforeMail helper whose delegate equals the handler.
		/// </summary>
		public void remove_BeforeMail( VPECTRLLib.IVpeControlEvent_BeforeMailEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_BeforeMailDelegate != null && helper.m_BeforeMailDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								// A Count of 1 here means the removed BeforeMail helper was the
								// only subscription of any kind, so the connection point is
								// released.
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterMail handler by the shared add sequence.
		/// </summary>
		public void add_AfterMail( VPECTRLLib.IVpeControlEvent_AfterMailEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterMailDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterMail handler. A call made while the list is null only takes and
		/// releases the lock.
		/// </summary>
		public void remove_AfterMail( VPECTRLLib.IVpeControlEvent_AfterMailEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterMailDelegate != null && helper.m_AfterMailDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a DoPrintDevData handler. An exception from Init or Advise reaches the caller
		/// after the finally block releases the lock.
		/// </summary>
		public void add_DoPrintDevData( VPECTRLLib.IVpeControlEvent_DoPrintDevDataEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_DoPrintDevDataDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one DoPrintDevData helper matched by delegate equality, not by reference
		/// identity.
		/// </summary>
		public void remove_DoPrintDevData( VPECTRLLib.IVpeControlEvent_DoPrintDevDataEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_DoPrintDevDataDelegate != null && helper.m_DoPrintDevDataDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a RequestClose handler with its own sink and cookie.
		/// </summary>
		public void add_RequestClose( VPECTRLLib.IVpeControlEvent_RequestCloseEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_RequestCloseDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one RequestClose handler. The break after removal also skips any later
		/// helper holding the same delegate.
		/// </summary>
		public void remove_RequestClose( VPECTRLLib.IVpeControlEvent_RequestCloseEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_RequestCloseDelegate != null && helper.m_RequestCloseDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterControlEnter handler by the shared add sequence.
		/// </summary>
		public void add_AfterControlEnter( VPECTRLLib.IVpeControlEvent_AfterControlEnterEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterControlEnterDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterControlEnter handler, releasing the connection point when it was
		/// the last helper.
		/// </summary>
		public void remove_AfterControlEnter( VPECTRLLib.IVpeControlEvent_AfterControlEnterEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterControlEnterDelegate != null && helper.m_AfterControlEnterDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes a RequestControlExit handler. The new helper's other delegate fields are left
		/// unset, so only remove_RequestControlExit can find it.
		/// </summary>
		public void add_RequestControlExit( VPECTRLLib.IVpeControlEvent_RequestControlExitEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_RequestControlExitDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one RequestControlExit handler by the shared search, unadvise and release
		/// steps.
		/// </summary>
		public void remove_RequestControlExit( VPECTRLLib.IVpeControlEvent_RequestControlExitEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_RequestControlExitDelegate != null && helper.m_RequestControlExitDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterControlExit handler by the shared add sequence.
		/// </summary>
		public void add_AfterControlExit( VPECTRLLib.IVpeControlEvent_AfterControlExitEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterControlExitDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterControlExit handler. A delegate subscribed only to a different
		/// event is not found here, so the list is left unchanged.
		/// </summary>
		public void remove_AfterControlExit( VPECTRLLib.IVpeControlEvent_AfterControlExitEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterControlExitDelegate != null && helper.m_AfterControlExitDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterControlChange handler by the shared add sequence.
		/// </summary>
		public void add_AfterControlChange( VPECTRLLib.IVpeControlEvent_AfterControlChangeEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterControlChangeDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterControlChange handler and unadvises its cookie.
		/// </summary>
		public void remove_AfterControlChange( VPECTRLLib.IVpeControlEvent_AfterControlChangeEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterControlChangeDelegate != null && helper.m_AfterControlChangeDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Subscribes an AfterFieldChange handler by the shared add sequence.
		/// </summary>
		public void add_AfterFieldChange( VPECTRLLib.IVpeControlEvent_AfterFieldChangeEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{			
				if( m_ConnectionPoint == null )
                    Init();
				
				VPECTRLLib.IVpeControlEvent_SinkHelper helper = new VPECTRLLib.IVpeControlEvent_SinkHelper();
				
				int Cookie = 0;
				m_ConnectionPoint.Advise( helper, out Cookie );
				helper.m_dwCookie = Cookie;
				helper.m_AfterFieldChangeDelegate = handler;

				m_aEventSinkHelpers.Add( helper );
			}
			finally
			{
				System.Threading.Monitor.Exit( this );
			}
		}
		
		/// <summary>
		/// Unsubscribes one AfterFieldChange handler, releasing the connection point when no helper
		/// of any event remains.
		/// </summary>
		public void remove_AfterFieldChange( VPECTRLLib.IVpeControlEvent_AfterFieldChangeEventHandler handler )
		{
			System.Threading.Monitor.Enter( this );
			try
			{
				if( m_aEventSinkHelpers != null )
				{
					int Count = m_aEventSinkHelpers.Count;
					for( int i = 0; i < Count; i++ )
					{
						VPECTRLLib.IVpeControlEvent_SinkHelper helper = ( VPECTRLLib.IVpeControlEvent_SinkHelper )m_aEventSinkHelpers[i];
						if( helper.m_AfterFieldChangeDelegate != null && helper.m_AfterFieldChangeDelegate.Equals( handler ) )
						{
							m_aEventSinkHelpers.RemoveAt( i );
							m_ConnectionPoint.Unadvise( helper.m_dwCookie );
							if( Count <= 1 )
							{
								Marshal.ReleaseComObject( m_ConnectionPoint );
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{ 
				System.Threading.Monitor.Exit( this ); 
			}
		}

		/// <summary>
		/// Looks up, on the container given to the constructor, the connection point for the event
		/// interface named by the Guid, then starts an empty helper list. It is called only under
		/// the lock, from an add_ method that found the connection point null.
		/// </summary>
		private void Init()
		{
			IConnectionPoint cp = null;
			// The Guid is the interface identifier that FindConnectionPoint searches the container
			// for.
			Guid g = new Guid( 0x478cbecf, 0xb53a, 0x46bb, 0xb9, 0x17, 0x62, 0x46, 0x0e, 0xf4, 0xf1, 0x95 );
			// If the container has no connection point for that identifier, the call throws before
			// either field is assigned, so both stay null and the next add_ tries again.
			m_ConnectionPointContainer.FindConnectionPoint( ref g, out cp );
			m_ConnectionPoint = cp as IConnectionPoint;
			// A new list on each Init; any earlier list was nulled when the previous connection
			// point was released.
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Stores the connection point container and does nothing else with it yet. The cast throws
		/// InvalidCastException here if the object does not implement IConnectionPointContainer,
		/// and no connection point is looked up until the first add_ call.
		/// </summary>
		public IVpeControlEvent_EventProvider( object ConnectionPointContainer )
		{
			m_ConnectionPointContainer = (IConnectionPointContainer)ConnectionPointContainer;
		}
		
		/// <summary>
		/// Runs the class's Finalize teardown directly, then GC.SuppressFinalize stops the garbage
		/// collector from running the finalizer again for this instance.
		/// </summary>
		public void Dispose()
		{
			Finalize();

			GC.SuppressFinalize( this );
		}
	}
}
