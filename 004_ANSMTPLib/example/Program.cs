// Example: does what the runtime does for a COM event. It creates the SMTP component by its ProgId
// (the stand-in in dist/), puts the library's event providers over it, adds handlers, sends one
// mail asynchronously as AltaVel does (ServerAddr empty: the relay in ANSMTP_RELAY) and prints the
// events that reach the handlers.
namespace ANSMTPExample
{
	using System;
	using System.Threading;
	using ANSMTPLib;
	using Microsoft.VisualBasic;

	static class Program
	{
		static int Main()
		{
			object smtp = Interaction.CreateObject("ANSMTP.Smtp");
			_IMassSenderEvents_EventProvider mass = new _IMassSenderEvents_EventProvider(smtp);
			_IEventThreadObjEvents_EventProvider events = new _IEventThreadObjEvents_EventProvider(smtp);
			ManualResetEvent done = new ManualResetEvent(false);
			bool failed = false;

			_IEventThreadObjEvents_OnConnectedEventHandler onConnected = delegate() { Console.WriteLine("OnConnected"); };
			((_IEventThreadObjEvents_Event)events).OnConnected += onConnected;
			((_IEventThreadObjEvents_Event)events).OnSending += delegate() { Console.WriteLine("OnSending"); };
			((_IMassSenderEvents_Event)mass).OnSent += delegate(int lRet, string ErrDesc) { Console.WriteLine("OnSent " + lRet); };
			((_IEventThreadObjEvents_Event)events).OnClosed += delegate() { Console.WriteLine("OnClosed"); done.Set(); };
			((_IEventThreadObjEvents_Event)events).OnError += delegate(int lError, string ErrDescription)
				{ Console.WriteLine("OnError " + lError + " " + ErrDescription); failed = true; done.Set(); };

			dynamic m = smtp;
			m.Reset();
			m.FromAddr = "optout@example.test";
			m.ServerAddr = "";
			m.Subject = "REMOVE";
			m.BodyText = "REMOVE";
			m.AddRecipient("list@example.test", "list@example.test", 0);
			m.Asynchronous = 1;
			Console.WriteLine("SendMail returned " + m.SendMail());
			if (!done.WaitOne(30000)) { Console.WriteLine("no event within 30 s"); failed = true; }

			// Removing the last handler of a provider calls Marshal.ReleaseComObject on the connection
			// point, which Mono refuses for a managed component: this removes one that is not the last.
			((_IEventThreadObjEvents_Event)events).OnConnected -= onConnected;
			Console.WriteLine("removed the OnConnected handler");
			// Dispose unadvises the rest (its release error is swallowed).
			events.Dispose();
			mass.Dispose();
			return failed ? 1 : 0;
		}
	}
}
