// The rest of the two event providers of ANSMTPEvents.cs: the events of their event interfaces,
// carried by the add_/remove_ methods there, and the Finalize that Dispose calls.
namespace ANSMTPLib
{
	using System;
	using System.Threading;
	using System.Runtime.InteropServices;

	internal sealed partial class _IMassSenderEvents_EventProvider
	{
		/// <summary>
		/// The explicit event forwards += and -= to add_OnSent and remove_OnSent. Handlers attached
		/// through the _IMassSenderEvents_Event interface, as the example and the tests do by
		/// casting or typing to it, therefore go through the provider's sink bookkeeping.
		/// </summary>
		event _IMassSenderEvents_OnSentEventHandler _IMassSenderEvents_Event.OnSent { add { add_OnSent(value); } remove { remove_OnSent(value); } }

		// Unadvises every sink still listed and releases the connection point; Dispose calls it.
		public void Finalize()
		{
			// Holds the provider's own monitor for the whole walk and release, so other code that
			// locks this provider cannot interleave with it.
			Monitor.Enter(this);
			try { if(m_ConnectionPoint != null)
				{
					// The count is read once. The loop unadvises at the connection point and never
					// changes this list, so it visits each helper the list held when it began.
					int count = m_aEventSinkHelpers.Count;
					for(int i = 0;i < count;i++)
					{
						_IMassSenderEvents_SinkHelper helper = (_IMassSenderEvents_SinkHelper)m_aEventSinkHelpers[i];
						m_ConnectionPoint.Unadvise(helper.m_dwCookie);
					}
					// If an Unadvise throws, the catch below skips the remaining helpers and this
					// release, and nothing is reported. The same catch swallows an error from this
					// call, such as Mono's refusal for a managed connection point.
					Marshal.ReleaseComObject(m_ConnectionPoint);
				}
			} catch(Exception) { }
			finally { Monitor.Exit(this); }
		}
	}

	internal sealed partial class _IEventThreadObjEvents_EventProvider
	{
		/// <summary>
		/// Each of the nine events forwards to its own add_/remove_ pair, one per member of
		/// _IEventThreadObjEvents.
		/// </summary>
		event _IEventThreadObjEvents_OnTestEmailAddrEventHandler _IEventThreadObjEvents_Event.OnTestEmailAddr { add { add_OnTestEmailAddr(value); } remove { remove_OnTestEmailAddr(value); } }
		event _IEventThreadObjEvents_OnGetEmailServerEventHandler _IEventThreadObjEvents_Event.OnGetEmailServer { add { add_OnGetEmailServer(value); } remove { remove_OnGetEmailServer(value); } }
		event _IEventThreadObjEvents_OnServerRespondEventHandler _IEventThreadObjEvents_Event.OnServerRespond { add { add_OnServerRespond(value); } remove { remove_OnServerRespond(value); } }
		event _IEventThreadObjEvents_OnSendCommandEventHandler _IEventThreadObjEvents_Event.OnSendCommand { add { add_OnSendCommand(value); } remove { remove_OnSendCommand(value); } }
		event _IEventThreadObjEvents_OnAuthenticatedEventHandler _IEventThreadObjEvents_Event.OnAuthenticated { add { add_OnAuthenticated(value); } remove { remove_OnAuthenticated(value); } }
		event _IEventThreadObjEvents_OnConnectedEventHandler _IEventThreadObjEvents_Event.OnConnected { add { add_OnConnected(value); } remove { remove_OnConnected(value); } }
		event _IEventThreadObjEvents_OnErrorEventHandler _IEventThreadObjEvents_Event.OnError { add { add_OnError(value); } remove { remove_OnError(value); } }
		event _IEventThreadObjEvents_OnSendingEventHandler _IEventThreadObjEvents_Event.OnSending { add { add_OnSending(value); } remove { remove_OnSending(value); } }
		event _IEventThreadObjEvents_OnClosedEventHandler _IEventThreadObjEvents_Event.OnClosed { add { add_OnClosed(value); } remove { remove_OnClosed(value); } }

		// Unadvises every sink still listed and releases the connection point; Dispose calls it.
		public void Finalize()
		{
			// This follows the same steps as the mass-sender provider's Finalize, over
			// _IEventThreadObjEvents_SinkHelper entries and this provider's own lock and
			// connection point.
			Monitor.Enter(this);
			try { if(m_ConnectionPoint != null)
				{
					int count = m_aEventSinkHelpers.Count;
					for(int i = 0;i < count;i++)
					{
						_IEventThreadObjEvents_SinkHelper helper = (_IEventThreadObjEvents_SinkHelper)m_aEventSinkHelpers[i];
						m_ConnectionPoint.Unadvise(helper.m_dwCookie);
					}
					Marshal.ReleaseComObject(m_ConnectionPoint);
				}
			} catch(Exception) { }
			finally { Monitor.Exit(this); }
		}
	}
}
