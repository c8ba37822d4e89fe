// Stand-in for a PJL printer (the device 015/016 talk to on TCP 9100 and, through the native port stand-in,
// on USB). It listens on 127.0.0.1:<port> and answers the PJL it is sent from its own state: INFO ID /
// STATUS / USTATUS / OKISTATUS, INQUIRE / DINQUIRE, DEFAULT / SET, USTATUS on/off, ECHO, and the job-account
// log (OKIJOBACCOUNTLOGUPLOAD LOGNUM=ALL|NEW, OKIJOBACCOUNTLOGDELETE). Anything that is not PJL is a print job:
// it counts its pages (form feeds), adds a log record (TAB-separated Name=value fields, one per line) and
// raises USTATUS DEVICE / JOB messages to the connections that turned them on.
// Usage: PjlPrinter.exe <port> <model> <serial> [<page count>]
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace PjlPrinter
{
	class Printer
	{
		const string UEL = "\u001b%-12345X";
		readonly object state = new object();
		readonly Dictionary<string, string> vars = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		readonly List<string> logs = new List<string>();
		readonly List<Connection> connections = new List<Connection>();
		int nextLogId = 1, uploaded;
		string code = "10001", display = "READY";
		readonly string model;

		public Printer(string model, string serial, int pages)
		{
			this.model = model;
			vars["PRINTERSERIALNUMBER"] = "\"" + serial + "\"";
			vars["OKIPAGECOUNT"] = pages.ToString();
			vars["OKIJOBACCOUNTSYSTEM"] = "OFF";
			vars["OKIJOBACCOUNTSERVERID"] = "0";
			vars["OKIUSBOFFLINERCV"] = "ENABLE";
			vars["OKIDATETIME"] = "\"" + DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + "\"";
		}

		class Connection
		{
			public Socket socket;
			public bool ustatusDevice, ustatusJob;
			public string user, jobName, computer;
			public void Send(string s)
			{
				lock (this) try { socket.Send(Encoding.ASCII.GetBytes(s)); } catch (Exception) { }
			}
		}

		public void Listen(int port)
		{
			var l = new TcpListener(IPAddress.Loopback, port);
			l.Start();
			Console.WriteLine("PJL printer " + model + " on 127.0.0.1:" + port);
			while (true)
			{
				var s = l.AcceptSocket();
				var c = new Connection { socket = s, computer = ((IPEndPoint)s.RemoteEndPoint).Address.ToString() };
				new Thread(() => Serve(c)) { IsBackground = true }.Start();
			}
		}

		void Serve(Connection c)
		{
			lock (state) connections.Add(c);
			var buf = new StringBuilder();
			bool data = false;
			var job = new StringBuilder();
			var b = new byte[65536];
			try
			{
				int n;
				while ((n = c.socket.Receive(b)) > 0)
				{
					buf.Append(Encoding.GetEncoding(28591).GetString(b, 0, n));
					Process(c, buf, ref data, job, false);
				}
			}
			catch (Exception) { }
			Process(c, buf, ref data, job, true);
			lock (state) connections.Remove(c);
			c.socket.Close();
		}

		void Process(Connection c, StringBuilder buf, ref bool data, StringBuilder job, bool closed)
		{
			while (buf.Length > 0)
			{
				string s = buf.ToString();
				if (data)
				{
					int u = s.IndexOf(UEL);
					if (u < 0 && !closed) return;
					job.Append(u < 0 ? s : s.Substring(0, u));
					buf.Remove(0, u < 0 ? s.Length : u);
					data = false;
					Print(c, job.ToString());
					job.Length = 0;
					continue;
				}
				if (char.IsWhiteSpace(s[0])) { buf.Remove(0, 1); continue; }
				if (s.StartsWith(UEL)) { buf.Remove(0, UEL.Length); continue; }
				if ((UEL.StartsWith(s) || "@PJL".StartsWith(s)) && !closed) return;
				if (!s.StartsWith("@PJL")) { data = true; continue; }
				int nl = s.IndexOf('\n');
				int uel = s.IndexOf(UEL);
				int end = nl < 0 ? uel : uel < 0 ? nl : Math.Min(nl, uel);
				if (end < 0 && !closed) return;
				string line = (end < 0 ? s : s.Substring(0, end)).Trim();
				buf.Remove(0, end < 0 ? s.Length : (end == nl ? nl + 1 : end));
				if (line.Length > 0 && Command(c, line)) data = true;
			}
		}

		/// <summary>One PJL line; true when it enters a printer language (job data follows).</summary>
		bool Command(Connection c, string line)
		{
			Match m = Regex.Match(line, @"^@PJL\s*(\S*)\s*(.*)$");
			if (!m.Success) return false;
			string cmd = m.Groups[1].Value.ToUpper(), rest = m.Groups[2].Value.Trim();
			string name = rest.Split(' ', '=')[0].ToUpper();
			string value = rest.Contains("=") ? rest.Substring(rest.IndexOf('=') + 1).Trim() : "";
			lock (state)
			{
				switch (cmd)
				{
					case "ENTER":
						return true;
					case "JOB":
						var jm = Regex.Match(rest, "NAME\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
						if (jm.Success) c.jobName = jm.Groups[1].Value;
						break;
					case "SET":
					case "DEFAULT":
						if (name == "USERNAME") c.user = value.Trim('"');
						else if (name.Length > 0) vars[name] = value;
						break;
					case "USTATUS":
						if (name == "DEVICE") c.ustatusDevice = value.ToUpper() == "ON";
						else if (name == "JOB") c.ustatusJob = value.ToUpper() == "ON";
						break;
					case "ECHO":
						c.Send("@PJL ECHO " + rest + "\r\n\f");
						break;
					case "INFO":
						c.Send("@PJL INFO " + name + "\r\n" + Info(c, name) + "\f");
						break;
					case "INQUIRE":
					case "DINQUIRE":
						string v;
						c.Send("@PJL " + cmd + " " + name + "\r\n" + (vars.TryGetValue(name, out v) ? v : "\"?\"") + "\r\n\f");
						break;
					case "OKIJOBACCOUNTLOGUPLOAD":
						var send = value.ToUpper() == "NEW" ? logs.Skip(uploaded).ToList() : logs;
						uploaded = logs.Count;
						c.Send("@PJL OKIJOBACCOUNTLOGUPLOAD " + rest + "\r\n" + string.Concat(send.Select(r => r + "\r\n")) + "\f");
						break;
					case "OKIJOBACCOUNTLOGDELETE":
						logs.Clear();
						uploaded = 0;
						break;
				}
			}
			return false;
		}

		string Status()
		{
			return "CODE=" + code + "\r\nDISPLAY=\"" + display + "\"\r\nONLINE=TRUE\r\n";
		}

		string Info(Connection c, string name)
		{
			switch (name)
			{
				case "ID": return "\"" + model + "\"\r\n";
				case "STATUS": return Status();
				case "OKISTATUS": return code + "\r\n";
				case "USTATUS": return "DEVICE=" + (c.ustatusDevice ? "ON" : "OFF") + "\r\nJOB=" + (c.ustatusJob ? "ON" : "OFF") + "\r\n";
				default: return "\"?\"\r\n";
			}
		}

		void SetStatus(string newCode, string newDisplay)
		{
			code = newCode;
			display = newDisplay;
			foreach (var o in connections.Where(x => x.ustatusDevice))
				o.Send("@PJL USTATUS DEVICE\r\n" + Status() + "\f");
		}

		/// <summary>A print job: its pages go on the page count and into a new log record.</summary>
		void Print(Connection c, string job)
		{
			int pages = Math.Max(1, job.TrimEnd().Split('\f').Length - (job.TrimEnd().EndsWith("\f") ? 1 : 0));
			lock (state)
			{
				DateTime start = DateTime.Now;
				SetStatus("10023", "PRINTING");
				vars["OKIPAGECOUNT"] = (int.Parse(vars["OKIPAGECOUNT"]) + pages).ToString();
				int id = nextLogId++;
				logs.Add(string.Join("\t", new[]
				{
					"LogId=" + id, "PartId=1", "JobStartTime=" + start.ToString("yyyy/MM/dd HH:mm:ss"),
					"JobEndTime=" + DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), "UserName=" + (c.user ?? ""),
					"ComputerName=" + c.computer, "JobName=" + (c.jobName ?? ""), "Pages=" + pages, "Copies=1",
					"ColorMode=Mono", "PageDetail=A4,Simplex," + pages, "Result=OK",
				}));
				Console.WriteLine("printed job " + id + ": " + pages + " page(s), user " + c.user);
				foreach (var o in connections.Where(x => x.ustatusJob))
					o.Send("@PJL USTATUS JOB\r\nEND\r\nNAME=\"" + (c.jobName ?? "") + "\"\r\nPAGES=" + pages + "\r\n\f");
				SetStatus("10001", "READY");
			}
			c.user = c.jobName = null;
		}

		static void Main(string[] args)
		{
			new Printer(args[1], args[2], args.Length > 3 ? int.Parse(args[3]) : 1000).Listen(int.Parse(args[0]));
		}
	}
}
