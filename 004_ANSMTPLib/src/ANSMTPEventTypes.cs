// The event types of the SMTP component's interop library that ANSMTPEvents.cs uses: the source
// interfaces (with the interface IDs the providers ask the container for), the event interfaces
// and their delegates, and the sink helpers that the connection points call.
namespace ANSMTPLib
{
	using System;
	using System.Runtime.InteropServices;

	// Source interface of the mass sender.
	[Guid("B13281CF-8778-4C98-AE23-ABBA4637A33D")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _IMassSenderEvents
	{
		[DispId(1)] void OnSent(int lRet, string ErrDesc);
	}

	// Source interface of the component's worker.
	[Guid("A5F6C90C-ABE4-4C57-A421-8C5A202AA9F8")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _IEventThreadObjEvents
	{
		[DispId(1)] void OnTestEmailAddr(string EmailAddr);
		[DispId(2)] void OnGetEmailServer(string EmailServer);
		[DispId(3)] void OnServerRespond(string Response);
		[DispId(4)] void OnSendCommand(string Command);
		[DispId(5)] void OnAuthenticated();
		[DispId(6)] void OnConnected();
		[DispId(7)] void OnError(int lError, string ErrDescription);
		[DispId(8)] void OnSending();
		[DispId(9)] void OnClosed();
	}

	/// <summary>
	/// Each delegate matches its interface method parameter for parameter, so a sink helper passes
	/// the arguments straight through.
	/// </summary>
	public delegate void _IMassSenderEvents_OnSentEventHandler(int lRet, string ErrDesc);

	public delegate void _IEventThreadObjEvents_OnTestEmailAddrEventHandler(string EmailAddr);
	public delegate void _IEventThreadObjEvents_OnGetEmailServerEventHandler(string EmailServer);
	public delegate void _IEventThreadObjEvents_OnServerRespondEventHandler(string Response);
	public delegate void _IEventThreadObjEvents_OnSendCommandEventHandler(string Command);
	public delegate void _IEventThreadObjEvents_OnAuthenticatedEventHandler();
	public delegate void _IEventThreadObjEvents_OnConnectedEventHandler();
	public delegate void _IEventThreadObjEvents_OnErrorEventHandler(int lError, string ErrDescription);
	public delegate void _IEventThreadObjEvents_OnSendingEventHandler();
	public delegate void _IEventThreadObjEvents_OnClosedEventHandler();

	/// <summary>
	/// ComEventInterface pairs the source interface with the provider type that implements the
	/// event interface. The example and the tests build that provider explicitly over the
	/// component.
	/// </summary>
	[ComEventInterface(typeof(_IMassSenderEvents), typeof(_IMassSenderEvents_EventProvider))]
	[ComVisible(false)]
	public interface _IMassSenderEvents_Event
	{
		event _IMassSenderEvents_OnSentEventHandler OnSent;
	}

	/// <summary>
	/// This pairs the worker's source interface with its provider in the same way as the
	/// mass-sender pair above.
	/// </summary>
	[ComEventInterface(typeof(_IEventThreadObjEvents), typeof(_IEventThreadObjEvents_EventProvider))]
	[ComVisible(false)]
	public interface _IEventThreadObjEvents_Event
	{
		event _IEventThreadObjEvents_OnTestEmailAddrEventHandler OnTestEmailAddr;
		event _IEventThreadObjEvents_OnGetEmailServerEventHandler OnGetEmailServer;
		event _IEventThreadObjEvents_OnServerRespondEventHandler OnServerRespond;
		event _IEventThreadObjEvents_OnSendCommandEventHandler OnSendCommand;
		event _IEventThreadObjEvents_OnAuthenticatedEventHandler OnAuthenticated;
		event _IEventThreadObjEvents_OnConnectedEventHandler OnConnected;
		event _IEventThreadObjEvents_OnErrorEventHandler OnError;
		event _IEventThreadObjEvents_OnSendingEventHandler OnSending;
		event _IEventThreadObjEvents_OnClosedEventHandler OnClosed;
	}

	// The sink a provider advises for each handler: it calls its delegate when one is set.
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class _IMassSenderEvents_SinkHelper : _IMassSenderEvents
	{
		public int m_dwCookie;
		/// <summary>
		/// This stays null until a handler is stored. OnSent checks it, so a call to a helper
		/// without a handler does nothing.
		/// </summary>
		public _IMassSenderEvents_OnSentEventHandler m_OnSentDelegate;

		/// <summary>
		/// The constructor is internal, so only this library can create helpers to advise.
		/// </summary>
		internal _IMassSenderEvents_SinkHelper() { }

		public void OnSent(int lRet, string ErrDesc) { if(m_OnSentDelegate != null) m_OnSentDelegate(lRet, ErrDesc); }
	}

	[ClassInterface(ClassInterfaceType.None)]
	public sealed class _IEventThreadObjEvents_SinkHelper : _IEventThreadObjEvents
	{
		/// <summary>
		/// This is the cookie for this helper's connection to the worker's connection point.
		/// </summary>
		public int m_dwCookie;
		/// <summary>
		/// Each event has its own delegate field. A helper with only m_OnClosedDelegate set runs
		/// its handler on OnClosed and ignores OnConnected, whose field is still null.
		/// </summary>
		public _IEventThreadObjEvents_OnTestEmailAddrEventHandler m_OnTestEmailAddrDelegate;
		public _IEventThreadObjEvents_OnGetEmailServerEventHandler m_OnGetEmailServerDelegate;
		public _IEventThreadObjEvents_OnServerRespondEventHandler m_OnServerRespondDelegate;
		public _IEventThreadObjEvents_OnSendCommandEventHandler m_OnSendCommandDelegate;
		public _IEventThreadObjEvents_OnAuthenticatedEventHandler m_OnAuthenticatedDelegate;
		public _IEventThreadObjEvents_OnConnectedEventHandler m_OnConnectedDelegate;
		public _IEventThreadObjEvents_OnErrorEventHandler m_OnErrorDelegate;
		public _IEventThreadObjEvents_OnSendingEventHandler m_OnSendingDelegate;
		public _IEventThreadObjEvents_OnClosedEventHandler m_OnClosedDelegate;

		internal _IEventThreadObjEvents_SinkHelper() { }

		/// <summary>
		/// Each method reads only its own field and invokes it when set. A null field makes the
		/// call a no-op rather than an error.
		/// </summary>
		public void OnTestEmailAddr(string EmailAddr) { if(m_OnTestEmailAddrDelegate != null) m_OnTestEmailAddrDelegate(EmailAddr); }
		public void OnGetEmailServer(string EmailServer) { if(m_OnGetEmailServerDelegate != null) m_OnGetEmailServerDelegate(EmailServer); }
		public void OnServerRespond(string Response) { if(m_OnServerRespondDelegate != null) m_OnServerRespondDelegate(Response); }
		public void OnSendCommand(string Command) { if(m_OnSendCommandDelegate != null) m_OnSendCommandDelegate(Command); }
		public void OnAuthenticated() { if(m_OnAuthenticatedDelegate != null) m_OnAuthenticatedDelegate(); }
		public void OnConnected() { if(m_OnConnectedDelegate != null) m_OnConnectedDelegate(); }
		public void OnError(int lError, string ErrDescription) { if(m_OnErrorDelegate != null) m_OnErrorDelegate(lError, ErrDescription); }
		public void OnSending() { if(m_OnSendingDelegate != null) m_OnSendingDelegate(); }
		public void OnClosed() { if(m_OnClosedDelegate != null) m_OnClosedDelegate(); }
	}
}
