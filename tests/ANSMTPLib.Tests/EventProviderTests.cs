// The event providers of ANSMTPLib, over the stand-in SMTP component sending to a small SMTP sink
// that the tests run on a loopback port.
namespace ANSMTPLib.Tests
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Net;
	using System.Net.Sockets;
	using System.Runtime.InteropServices;
	using System.Threading;
	using ANSMTP;
	using Xunit;

	public class EventProviderTests
	{
		/// <summary>
		/// The static initializer runs once for the class, so every test sends to the same listener
		/// on one port.
		/// </summary>
		static readonly int SinkPort = StartSink();

		// Accepts any mail: 220, 250 to every command, 354 for DATA, 221 for QUIT.
		static int StartSink()
		{
			// Port 0 lets the system choose a free loopback port. StartSink reads the chosen port
			// back at the end and returns it.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			// The thread is a background thread, so it does not keep the test process alive. It
			// serves one connection at a time, forever.
			new Thread(delegate() {
				while (true) using (TcpClient c = listener.AcceptTcpClient())
				{
					StreamReader r = new StreamReader(c.GetStream());
					StreamWriter w = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
					w.WriteLine("220 sink");
					bool data = false; string line;
					while ((line = r.ReadLine()) != null)
					{
						// In DATA mode each line is message text and gets no reply, until a lone
						// "." ends it with 250.
						if (data) { if (line == ".") { data = false; w.WriteLine("250 ok"); } continue; }
						string cmd = line.ToUpperInvariant();
						// Commands are upper-cased before matching. EHLO, MAIL, RCPT or any other
						// command therefore gets 250.
						if (cmd.StartsWith("DATA")) { data = true; w.WriteLine("354 go on"); }
						else if (cmd.StartsWith("QUIT")) { w.WriteLine("221 bye"); break; }
						else w.WriteLine("250 ok");
					}
				}
			}) { IsBackground = true }.Start();
			return ((IPEndPoint)listener.LocalEndpoint).Port;
		}

		/// <summary>
		/// ServerAddr points at the loopback sink, so Deliver never reads ANSMTP_RELAY.
		/// Asynchronous stays 0, so SendMail raises every event before it returns.
		/// </summary>
		static Smtp Mail(int port)
		{
			Smtp m = new Smtp();
			m.FromAddr = "optout@example.test";
			m.ServerAddr = "127.0.0.1:" + port;
			m.AddRecipient("list@example.test", "list@example.test", 0);
			return m;
		}

		[Fact]
		public void AnEventReachesEveryHandlerAddedForIt()
		{
			Smtp m = Mail(SinkPort);
			_IMassSenderEvents_Event mass = new _IMassSenderEvents_EventProvider(m);
			List<string> got = new List<string>();
			mass.OnSent += delegate(int lRet, string ErrDesc) { got.Add("first " + lRet); };
			mass.OnSent += delegate(int lRet, string ErrDesc) { got.Add("second " + lRet); };
			// The send is synchronous, so both handlers have run in the order they were added by
			// the time SendMail returns.
			Assert.Equal(0, m.SendMail());
			Assert.Equal(new[] { "first 0", "second 0" }, got);
		}

		[Fact]
		public void AHandlerAddedForOneEventGetsNoOtherEvent()
		{
			Smtp m = Mail(SinkPort);
			_IEventThreadObjEvents_Event events = new _IEventThreadObjEvents_EventProvider(m);
			int connected = 0, closed = 0;
			events.OnConnected += delegate() { connected++; };
			events.OnClosed += delegate() { closed++; };
			// The return value is not checked here. The counts show that OnConnected and OnClosed
			// each arrive exactly once.
			m.SendMail();
			Assert.Equal(1, connected);
			Assert.Equal(1, closed);
		}

		[Fact]
		public void ARemovedHandlerGetsNoMoreEvents()
		{
			Smtp m = Mail(SinkPort);
			_IEventThreadObjEvents_Event events = new _IEventThreadObjEvents_EventProvider(m);
			int removed = 0, kept = 0;
			_IEventThreadObjEvents_OnSendingEventHandler h = delegate() { removed++; };
			events.OnSending += h;
			events.OnSending += delegate() { kept++; };
			// Another OnSending handler stays attached after this removal, so the last-handler
			// removal path is never taken.
			events.OnSending -= h;   // not the last one: see the README on Mono
			m.SendMail();
			Assert.Equal(0, removed);
			Assert.Equal(1, kept);
		}

		[Fact]
		public void RemovingAHandlerNeverAddedChangesNothing()
		{
			Smtp m = Mail(SinkPort);
			_IEventThreadObjEvents_Event events = new _IEventThreadObjEvents_EventProvider(m);
			int kept = 0;
			// Each anonymous delegate here is a fresh one added nowhere. The test expects neither
			// removal to throw or to detach the handler that was added.
			events.OnClosed -= delegate() { };   // nothing added yet
			events.OnClosed += delegate() { kept++; };
			events.OnClosed -= delegate() { };   // one added, but not this one
			m.SendMail();
			Assert.Equal(1, kept);
		}

		class NoConnectionPoints : UCOMIConnectionPointContainer
		{
			public void FindConnectionPoint(ref Guid riid, out UCOMIConnectionPoint ppCP)
			{ throw new COMException("No such connection point", unchecked((int)0x80040200)); }
			public void EnumConnectionPoints(out UCOMIEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
		}

		[Fact]
		public void AContainerWithoutTheConnectionPointMakesTheFirstAddThrow()
		{
			// Constructing the provider succeeds. The assertion expects only the first += to
			// throw, when the provider asks the container for its connection point.
			_IMassSenderEvents_Event mass = new _IMassSenderEvents_EventProvider(new NoConnectionPoints());
			Assert.Throws<COMException>(() => mass.OnSent += delegate(int lRet, string ErrDesc) { });
		}
	}
}
