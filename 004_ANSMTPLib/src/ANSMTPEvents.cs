/*
 * Bridges COM connection-point events to .NET delegates for two event sources, one with a single
 * sent event and one with eight events covering connection, commands, server replies,
 * authentication, sending, errors and closing. Each provider keeps the connection-point container
 * it was built with and finds its connection point lazily, when the first handler is added. Every
 * added handler gets its own sink helper, which is advised to the connection point and keeps the
 * returned cookie. Removing a handler finds the first helper holding an equal delegate and
 * unadvises its cookie. When that was the last helper, the connection point is released, so the
 * next add starts over. Add and remove lock on the provider instance, so the helper list and
 * connection point change on one thread at a time.
 */
namespace ANSMTPLib
{
	using System;
	using System.Threading;
	using System.Runtime.InteropServices;
	using System.Collections;

	internal sealed partial class _IMassSenderEvents_EventProvider : _IMassSenderEvents_Event, IDisposable
	{
		// Link to container
		private UCOMIConnectionPointContainer	m_ConnectionPointContainer = null;
		// List of sink helpers
		private ArrayList	m_aEventSinkHelpers = null;
		// Connection point
		private UCOMIConnectionPoint	m_ConnectionPoint = null;
		// Init
		private void Init()
		{
			// Builds the id of the outgoing event interface from a fixed 16-byte array, the length
			// the Guid(byte[]) constructor requires; the container uses this id to pick the
			// connection point.
			Guid IID_Events = new Guid(new byte[]{0xCF, 0x81, 0x32, 0xB1, 0x78, 0x87, 0x98, 0x4C, 0xAE, 0x23, 0xAB, 0xBA, 0x46, 0x37, 0xA3, 0x3D});
			// This lookup must come before any Advise call; if it throws, the list below is never
			// created, and the exception leaves through the caller's finally block, which still
			// releases the lock.
			m_ConnectionPointContainer.FindConnectionPoint(ref IID_Events, out m_ConnectionPoint);
			// A fresh list pairs with the fresh connection point; the list is null whenever no
			// connection point is held, and the remove methods rely on that.
			m_aEventSinkHelpers = new ArrayList();
		}
		// Advise
		public void add_OnSent(_IMassSenderEvents_OnSentEventHandler handler)
		{
			// Locking on the provider keeps concurrent add and remove calls from interleaving the
			// lazy Init, the Advise and the list update.
			Monitor.Enter(this);
			// The connection point is looked up on the first add, and again on the first add after
			// the last handler was removed, because removal nulls it.
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IMassSenderEvents_SinkHelper helper = new _IMassSenderEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// Each call advises a new helper with its own cookie, so adding the same delegate
				// twice attaches two sinks and it must be removed twice.
				m_ConnectionPoint.Advise(helper, out cookie);
				// The cookie stays on the helper because Unadvise needs it later to detach exactly
				// this sink.
				helper.m_dwCookie = cookie;
				helper.m_OnSentDelegate = handler;
				// Reached only after Advise returns, so every helper in the list has been advised
				// and has a cookie.
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnSent(_IMassSenderEvents_OnSentEventHandler handler)
		{
			Monitor.Enter(this);
			// A null list means no handler is attached, either because none was ever added or
			// because the last one was removed, so there is nothing to unadvise.
			try { if(m_aEventSinkHelpers == null) return;
				// Count is read before the removal below, so it still includes the helper about to
				// go; that is why the last-sink test compares it with one.
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IMassSenderEvents_SinkHelper iterator = (_IMassSenderEvents_SinkHelper )m_aEventSinkHelpers[i];
					// Matches by delegate equality. A handler that is not found leaves everything
					// unchanged, and each call removes at most the first match.
					if(iterator.m_OnSentDelegate != null && iterator.m_OnSentDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						// Detaches the sink using the cookie stored when it was advised.
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Example: with two handlers attached, count is 2, so removing one keeps
						// the connection point. Removing the other then sees count 1, which
						// releases the point and resets both fields to null.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							// With the connection point nulled, the next add runs Init again and
							// gets a new one from the container.
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						// Leaving after the first match stops the loop from indexing past the
						// shortened list, since count still holds the old size.
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Constructor
		public _IMassSenderEvents_EventProvider(object objConnectionPointContainer)
		{
			// Only stores the container, and the cast throws InvalidCastException if the object
			// does not implement the container interface. No connection point is looked up until a
			// handler is added.
			m_ConnectionPointContainer = (UCOMIConnectionPointContainer)objConnectionPointContainer;
		}

		#region IDisposable Members

		/// <summary>
		/// Runs the finalization logic directly, then tells the garbage collector to skip this
		/// object's finalizer so that cleanup does not run a second time.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion
	}

	internal sealed partial class _IEventThreadObjEvents_EventProvider : _IEventThreadObjEvents_Event, IDisposable
	{
		// Link to container
		private UCOMIConnectionPointContainer	m_ConnectionPointContainer = null;
		// List of sink helpers
		private ArrayList	m_aEventSinkHelpers = null;
		// Connection point
		private UCOMIConnectionPoint	m_ConnectionPoint = null;
		// Init
		private void Init()
		{
			// Uses the same scheme as the sent-event provider but with this source's own 16-byte
			// interface id, so its sinks go to a separate connection point.
			Guid IID_Events = new Guid(new byte[]{0x0C, 0xC9, 0xF6, 0xA5, 0xE4, 0xAB, 0x57, 0x4C, 0xA4, 0x21, 0x8C, 0x5A, 0x20, 0x2A, 0xA9, 0xF8});
			m_ConnectionPointContainer.FindConnectionPoint(ref IID_Events, out m_ConnectionPoint);
			// One list holds the helpers of all eight events, whichever event they were added for.
			m_aEventSinkHelpers = new ArrayList();
		}
		// Advise
		public void add_OnTestEmailAddr(_IEventThreadObjEvents_OnTestEmailAddrEventHandler handler)
		{
			Monitor.Enter(this);
			// All eight events share this connection point, so whichever event gets a handler
			// first triggers Init.
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// A helper has a slot for every event, but only the one set below is filled, so
				// each helper serves one handler of one event.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnTestEmailAddrDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnTestEmailAddr(_IEventThreadObjEvents_OnTestEmailAddrEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					// Helpers added for other events are skipped, because their slot for this
					// event is null.
					if(iterator.m_OnTestEmailAddrDelegate != null && iterator.m_OnTestEmailAddrDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Count covers helpers of all events. For example, with one
						// OnTestEmailAddr handler and one OnError handler, count is 2, so removing
						// the first keeps the point open for the OnError sink.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnGetEmailServer(_IEventThreadObjEvents_OnGetEmailServerEventHandler handler)
		{
			Monitor.Enter(this);
			// Like the other adds, this reuses the shared connection point if any event already
			// has a handler.
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnGetEmailServerDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnGetEmailServer(_IEventThreadObjEvents_OnGetEmailServerEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					// Only helpers created by add_OnGetEmailServer have this slot filled, so the
					// search ignores handlers of the other seven events.
					if(iterator.m_OnGetEmailServerDelegate != null && iterator.m_OnGetEmailServerDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnServerRespond(_IEventThreadObjEvents_OnServerRespondEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// The cookie returned here identifies this OnServerRespond sink alone, even when
				// the same delegate is also attached to another event.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnServerRespondDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnServerRespond(_IEventThreadObjEvents_OnServerRespondEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnServerRespondDelegate != null && iterator.m_OnServerRespondDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// The connection point is released only when this removal empties the
						// shared list, counting handlers of every event.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnSendCommand(_IEventThreadObjEvents_OnSendCommandEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// Advises a new sink for each OnSendCommand handler; nothing checks whether the
				// handler is already attached.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnSendCommandDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnSendCommand(_IEventThreadObjEvents_OnSendCommandEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					// Delegate equality decides the match, so removal needs a delegate equal to
					// the one passed to add_OnSendCommand.
					if(iterator.m_OnSendCommandDelegate != null && iterator.m_OnSendCommandDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnAuthenticated(_IEventThreadObjEvents_OnAuthenticatedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// Like every add, this attaches a new sink per call; the cookie comes from this
				// Advise.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnAuthenticatedDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnAuthenticated(_IEventThreadObjEvents_OnAuthenticatedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnAuthenticatedDelegate != null && iterator.m_OnAuthenticatedDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Uses the same last-sink rule as the other removes: count is the shared
						// list's size before RemoveAt.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnConnected(_IEventThreadObjEvents_OnConnectedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// A handler added here is stored only in the OnConnected slot of its helper.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnConnectedDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnConnected(_IEventThreadObjEvents_OnConnectedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnConnectedDelegate != null && iterator.m_OnConnectedDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Releasing here also resets the helper list, so a later add of any event
						// calls Init first.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnError(_IEventThreadObjEvents_OnErrorEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// If Advise throws, the helper is dropped and the list is unchanged.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnErrorDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnError(_IEventThreadObjEvents_OnErrorEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnErrorDelegate != null && iterator.m_OnErrorDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// If this was the only handler of any event, the connection point is
						// released and both fields are nulled.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnSending(_IEventThreadObjEvents_OnSendingEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// Each OnSending handler costs one advised sink on the shared connection point.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnSendingDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnSending(_IEventThreadObjEvents_OnSendingEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnSendingDelegate != null && iterator.m_OnSendingDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Only the first helper whose OnSending slot equals the handler is
						// removed; any duplicates stay attached.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Advise
		public void add_OnClosed(_IEventThreadObjEvents_OnClosedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_ConnectionPoint == null) Init();
				// Create sink
				_IEventThreadObjEvents_SinkHelper helper = new _IEventThreadObjEvents_SinkHelper();
				// Advise
				int cookie = 0;
				// The OnClosed handler is stored on its helper only after Advise has returned a
				// cookie.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnClosedDelegate = handler;
				m_aEventSinkHelpers.Add(helper);
			} finally { Monitor.Exit(this); }
		}
		// Unadvise
		public void remove_OnClosed(_IEventThreadObjEvents_OnClosedEventHandler handler)
		{
			Monitor.Enter(this);
			try { if(m_aEventSinkHelpers == null) return;
				int	count = m_aEventSinkHelpers.Count;
				for(int i = 0;i < count;i++)
				{
					_IEventThreadObjEvents_SinkHelper iterator = (_IEventThreadObjEvents_SinkHelper )m_aEventSinkHelpers[i];
					if(iterator.m_OnClosedDelegate != null && iterator.m_OnClosedDelegate.Equals(handler) == true)
					{
						// Unadvise from connection point
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(iterator.m_dwCookie);
						// Same last-sink rule as above; after release, a later add of any event
						// starts from Init.
						if(count <= 1)
						{
							// It was last sink then release connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			} finally { Monitor.Exit(this); }
		}
		// Constructor
		public _IEventThreadObjEvents_EventProvider(object objConnectionPointContainer)
		{
			// As in the other provider, only the container is kept here; both the connection point
			// and the helper list stay null until an add runs.
			m_ConnectionPointContainer = (UCOMIConnectionPointContainer)objConnectionPointContainer;
		}

		#region IDisposable Members

		/// <summary>
		/// Runs the finalization logic directly, then suppresses the finalizer so the same cleanup
		/// is not repeated during collection.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion
	}
}
