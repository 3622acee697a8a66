// Stands in for the SMTP COM component "ANSMTP.Smtp": the members the product calls, a real send
// through System.Net.Mail, and the connection points of its two source interfaces (ANSMTPLib).
namespace ANSMTP
{
	using System;
	using System.Collections.Generic;
	using System.Net;
	using System.Net.Mail;
	using System.Runtime.InteropServices;
	using System.Threading;
	using ANSMTPLib;

	[ComVisible(true)]
	[ProgId("ANSMTP.Smtp")]
	public class Smtp : UCOMIConnectionPointContainer
	{
		// With ServerAddr empty the component delivers by itself; here it hands the mail to the relay
		// that this environment variable names, as host:port (e.g. 127.0.0.1:2525).
		public const string RelaySetting = "ANSMTP_RELAY";

		public string RegisterKey { get; set; } = "";
		public string SSL_registerkey { get; set; } = "";
		public string FromAddr { get; set; } = "";
		public string ServerAddr { get; set; } = "";
		public string Subject { get; set; } = "";
		public string BodyText { get; set; } = "";
		public string UserName { get; set; } = "";
		public string Password { get; set; } = "";
		public int Asynchronous { get; set; } = 0;
		private List<string[]> m_Recipients = new List<string[]>();

		private ConnectionPoint m_MassSender;
		private ConnectionPoint m_EventThread;

		public Smtp()
		{
			m_MassSender = new ConnectionPoint(this, typeof(_IMassSenderEvents).GUID);
			m_EventThread = new ConnectionPoint(this, typeof(_IEventThreadObjEvents).GUID);
		}

		public void Reset()
		{
			FromAddr = ""; ServerAddr = ""; Subject = ""; BodyText = ""; UserName = ""; Password = "";
			Asynchronous = 0;
			m_Recipients.Clear();
		}

		// RecipientType: 0 To, 1 Cc, 2 Bcc.
		public int AddRecipient(string Name, string Addr, int RecipientType)
		{
			m_Recipients.Add(new string[] { Name, Addr, RecipientType.ToString() });
			return 0;
		}

		// Returns 0 when sent (or, with Asynchronous = 1, when the send has started), -1 when it failed;
		// the error itself goes to OnError.
		public int SendMail()
		{
			string server = ServerAddr != "" ? ServerAddr : Environment.GetEnvironmentVariable(RelaySetting);
			MailMessage msg = null;
			try
			{
				msg = new MailMessage();
				msg.From = new MailAddress(FromAddr);
				foreach (string[] r in m_Recipients)
				{
					MailAddress a = new MailAddress(r[1], r[0]);
					if (r[2] == "1") msg.CC.Add(a); else if (r[2] == "2") msg.Bcc.Add(a); else msg.To.Add(a);
				}
				msg.Subject = Subject;
				msg.Body = BodyText;
			}
			catch (Exception ex)
			{
				return Failed(ex.Message);
			}
			NetworkCredential login = UserName != "" ? new NetworkCredential(UserName, Password) : null;
			if (Asynchronous == 1)
			{
				new Thread(delegate() { Deliver(msg, server, login); }).Start();
				return 0;
			}
			return Deliver(msg, server, login);
		}

		private int Deliver(MailMessage msg, string server, NetworkCredential login)
		{
			if (string.IsNullOrEmpty(server)) return Failed("No server: set ServerAddr or " + RelaySetting);
			try
			{
				string host = server; int port = 25;
				int colon = server.LastIndexOf(':');
				if (colon > 0) { host = server.Substring(0, colon); port = int.Parse(server.Substring(colon + 1)); }
				using (SmtpClient client = new SmtpClient(host, port))
				{
					if (login != null) client.Credentials = login;
					client.Send(msg);
				}
			}
			catch (Exception ex)
			{
				return Failed(ex.GetBaseException().Message);
			}
			// System.Net.Mail connects, sends and closes in one call: the steps are told when it returns.
			foreach (_IEventThreadObjEvents s in m_EventThread.Sinks()) s.OnConnected();
			if (login != null) foreach (_IEventThreadObjEvents s in m_EventThread.Sinks()) s.OnAuthenticated();
			foreach (_IEventThreadObjEvents s in m_EventThread.Sinks()) s.OnSending();
			foreach (_IMassSenderEvents s in m_MassSender.Sinks()) s.OnSent(0, "");
			foreach (_IEventThreadObjEvents s in m_EventThread.Sinks()) s.OnClosed();
			return 0;
		}

		private int Failed(string description)
		{
			foreach (_IEventThreadObjEvents s in m_EventThread.Sinks()) s.OnError(-1, description);
			return -1;
		}

		public void FindConnectionPoint(ref Guid riid, out UCOMIConnectionPoint ppCP)
		{
			if (riid == m_MassSender.IID) ppCP = m_MassSender;
			else if (riid == m_EventThread.IID) ppCP = m_EventThread;
			else throw new COMException("No such connection point", unchecked((int)0x80040200)); // CONNECT_E_NOCONNECTION
		}

		public void EnumConnectionPoints(out UCOMIEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
	}

	// One connection point: the sinks advised for one source interface, by cookie.
	public class ConnectionPoint : UCOMIConnectionPoint
	{
		public readonly Guid IID;
		private UCOMIConnectionPointContainer m_Container;
		private SortedDictionary<int, object> m_Sinks = new SortedDictionary<int, object>();
		private int m_NextCookie = 0;

		public ConnectionPoint(UCOMIConnectionPointContainer container, Guid iid) { m_Container = container; IID = iid; }

		public object[] Sinks()
		{
			lock (m_Sinks) { object[] a = new object[m_Sinks.Count]; m_Sinks.Values.CopyTo(a, 0); return a; }
		}

		public void Advise(object pUnkSink, out int pdwCookie)
		{
			lock (m_Sinks) { pdwCookie = ++m_NextCookie; m_Sinks.Add(pdwCookie, pUnkSink); }
		}

		public void Unadvise(int dwCookie)
		{
			lock (m_Sinks) { m_Sinks.Remove(dwCookie); }
		}

		public void GetConnectionInterface(out Guid pIID) { pIID = IID; }
		public void GetConnectionPointContainer(out UCOMIConnectionPointContainer ppCPC) { ppCPC = m_Container; }
		public void EnumConnections(out UCOMIEnumConnections ppEnum) { throw new NotImplementedException(); }
	}
}
