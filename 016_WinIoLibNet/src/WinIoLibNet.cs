using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace WinIoLibNet
{
	public static class StringListExtensions
	{
		public static string Join(this IEnumerable<string> list, string sep)
		{
			return string.Join(sep, list);
		}
	}

	/// <summary>
	/// Base with a message event for the PJL classes.
	/// </summary>
	public class WBase
	{
		public delegate void wDelegate(string s);
		public event wDelegate wEvent;
		public bool debug;

		protected void w(string s)
		{
			if (wEvent != null) wEvent(s);
		}
	}

	/// <summary>
	/// The IEEE-1284 device ID of a local port, parsed from its KEY:value; pairs.
	/// </summary>
	public class DeviceID
	{
		public string port;
		public string response;
		public Dictionary<string, string> parsed = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		public string Model, Manufacturer;
		public bool HasPJL, IsVELROTRO;

		public DeviceID(string port)
		{
			this.port = port;
			WinIoLib.QueryDeviceID(port, out response);
			if (response == null) return;
			foreach (string pair in response.Split(';'))
			{
				int i = pair.IndexOf(':');
				if (i > 0) parsed[pair.Substring(0, i).Trim()] = pair.Substring(i + 1).Trim();
			}
			Manufacturer = Val("MFG", "MANUFACTURER");
			Model = Val("MDL", "MODEL");
			string cmd = Val("CMD", "COMMAND SET") ?? "";
			HasPJL = cmd.Split(',').Any(c => string.Compare(c.Trim(), "PJL", true) == 0);
			IsVELROTRO = Manufacturer != null && Manufacturer.IndexOf("VELROTRO", StringComparison.OrdinalIgnoreCase) >= 0;
		}

		string Val(string key, string longKey)
		{
			string v;
			return parsed.TryGetValue(key, out v) || parsed.TryGetValue(longKey, out v) ? v : null;
		}
	}

	public partial class LocalPorts
	{
		/// <summary>
		/// The devices present on local ports of that type.
		/// </summary>
		public static IEnumerable<string> Discover(WinIoLibNetPortType type)
		{
			return WinIoLib.DiscoverPorts(type);
		}

		public static IEnumerable<string> Discover(int flags)
		{
			return Discover((WinIoLibNetPortType)flags);
		}

		/// <summary>
		/// The spooler's ports of that type (the ports that have a device).
		/// </summary>
		public static IEnumerable<string> GetPorts(WinIoLibNetPortType type)
		{
			return WinIoLib.DiscoverPorts(type);
		}

		public static IEnumerable<string> GetPorts(int flags)
		{
			return GetPorts((WinIoLibNetPortType)flags);
		}

		/// <summary>
		/// True while the port's device answers its device-ID query.
		/// </summary>
		public static bool CanPingDevice(string port)
		{
			string id;
			return WinIoLib.QueryDeviceID(port, out id) == WinIoLibNetFxStatus.Success && id != null;
		}
	}

	/// <summary>
	/// A PJL connection: an IP address or host name goes over TCP 9100, a local port name (USB001, LPT1) through WinIoLib.
	/// </summary>
	public partial class PJLcomm : WBase, IDisposable
	{
		public const string UEL = "\u001b%-12345X";
		public const int TcpPort = 9100;

		public string Address;
		public int iMaxWaitSec = 10;
		public WinIoLibNetPortType portType;
		public bool keepReading;
		public bool IsLocalPort;
		public event Action ResponseEvent;

		Queue<string> queuedParts = new Queue<string>();
		TcpClient tcp;
		readonly StringBuilder pending = new StringBuilder();

		public PJLcomm(string address)
		{
			Address = address;
			Match m = Regex.Match(address, @"^(USB|LPT|COM)\d+$", RegexOptions.IgnoreCase);
			IsLocalPort = m.Success;
			portType = !m.Success ? WinIoLibNetPortType.TCP
				: m.Groups[1].Value.ToUpper() == "LPT" ? WinIoLibNetPortType.LPT
				: m.Groups[1].Value.ToUpper() == "COM" ? WinIoLibNetPortType.COM : WinIoLibNetPortType.USB;
		}

		NetworkStream Stream
		{
			get
			{
				if (tcp == null)
				{
					tcp = new TcpClient();
					tcp.Connect(Address, TcpPort);
				}
				return tcp.GetStream();
			}
		}

		/// <summary>
		/// Writes PJL lines, framed in UEL unless the text is framed already.
		/// </summary>
		public void Write(string pjl)
		{
			string data = pjl.StartsWith(UEL) ? pjl : UEL + "@PJL\r\n" + pjl + (pjl.EndsWith("\r\n") ? "" : "\r\n") + UEL;
			if (debug) w("PJL write " + Address + ":\r\n" + pjl);
			byte[] b = Encoding.ASCII.GetBytes(data);
			if (IsLocalPort)
			{
				WinIoLibNetFxStatus st = WinIoLib.WritePortWithRetry(Address, portType, b, b.Length, 3000, 500);
				if (st != WinIoLibNetFxStatus.Success)
					throw new ApplicationException("Write to " + Address + " failed: " + st);
			}
			else
				Stream.Write(b, 0, b.Length);
		}

		/// <summary>
		/// Bytes that arrive within the wait, or null.
		/// </summary>
		string ReadChunk(int waitMs)
		{
			byte[] buf = new byte[8192];
			int n;
			if (IsLocalPort)
			{
				WinIoLibNetFxStatus st = WinIoLib.ReadPort(Address, buf, (uint)buf.Length, out n, (uint)waitMs, portType);
				if (st != WinIoLibNetFxStatus.Success && st != WinIoLibNetFxStatus.Timeout)
					throw new ApplicationException("Read from " + Address + " failed: " + st);
			}
			else
			{
				NetworkStream s = Stream;
				tcp.Client.Poll(waitMs * 1000, SelectMode.SelectRead);
				if (!s.DataAvailable)
				{
					if (tcp.Client.Poll(0, SelectMode.SelectRead) && tcp.Available == 0)
						throw new ApplicationException("Connection to " + Address + " closed");
					return null;
				}
				n = s.Read(buf, 0, buf.Length);
			}
			return n > 0 ? Encoding.ASCII.GetString(buf, 0, n) : null;
		}

		/// <summary>
		/// Reads until the text holds the marker (and the answer's form feed), or until the wait is over.
		/// Without a marker it returns once complete answers have arrived and the port goes quiet.
		/// </summary>
		public string Read(string untilMarker)
		{
			DateTime deadline = DateTime.Now.AddSeconds(iMaxWaitSec);
			while (DateTime.Now < deadline)
			{
				string chunk = ReadChunk(untilMarker == null && pending.Length > 0 ? 200 : 100);
				if (chunk != null)
				{
					pending.Append(chunk);
					continue;
				}
				string text = pending.ToString();
				if (text.Length == 0) continue;
				if (untilMarker == null ? text.TrimEnd().EndsWith("\f") : HasAnswer(text, untilMarker))
					break;
			}
			string result = pending.ToString();
			pending.Length = 0;
			if (debug && result.Length > 0) w("PJL read " + Address + ":\r\n" + result);
			return result;
		}

		static bool HasAnswer(string text, string marker)
		{
			int i = text.LastIndexOf(marker);
			return i >= 0 && text.IndexOf('\f', i) > 0;
		}

		public string Read()
		{
			return Read(null);
		}

		/// <summary>
		/// Writes the request and reads up to the answer of its last ECHO (the requests end with one).
		/// </summary>
		public string WriteRead(string pjl)
		{
			Write(pjl);
			Match m = Regex.Match(pjl, @"@PJL ECHO[^\r\n]*", RegexOptions.RightToLeft);
			return Read(m.Success ? m.Value.TrimEnd() : null);
		}

		/// <summary>
		/// Reads while keepReading, queueing each answer and raising ResponseEvent.
		/// </summary>
		public void Reading()
		{
			do
			{
				string s = Read();
				if (string.IsNullOrEmpty(s)) continue;
				lock (queuedParts)
					foreach (string part in PjlUtil.SplitPjlResponses(s)) queuedParts.Enqueue(part);
				if (ResponseEvent != null) ResponseEvent();
			} while (keepReading);
		}

		public void ReadingWriteRequest(string pjl)
		{
			Write(pjl);
		}

		public IEnumerable<string> GetReadingResponses()
		{
			lock (queuedParts) return QueuedParts().ToList();
		}

		public void Dispose()
		{
			keepReading = false;
			if (tcp != null) tcp.Close();
			tcp = null;
		}
	}

	public partial class PjlUtil
	{
		/// <summary>
		/// One PJL answer: its header "@PJL COMMAND NAME" and the lines up to the form feed.
		/// </summary>
		public class PjlResponse
		{
			public class StatusInfo
			{
				public string Online;
				public List<string> Codes = new List<string>();
				public List<string> Displays = new List<string>();
			}

			public string PJL, Command, Name, Value;
			public bool IsJobEnd, IsJobLog;
			public StatusInfo Status;

			public PjlResponse(string oneAnswer)
			{
				PJL = oneAnswer;
				string[] lines = oneAnswer.Replace("\f", "").Split(new[] { "\r\n", "\n" }, StringSplitOptions.None);
				Match m = Regex.Match(lines[0], @"^@PJL\s+(\S+)\s*(.*)$");
				if (!m.Success) return;
				Command = m.Groups[1].Value.ToUpper();
				string rest = m.Groups[2].Value.Trim();
				List<string> body = lines.Skip(1).Select(l => l.Trim()).Where(l => l.Length > 0).ToList();
				Value = string.Join("\r\n", body);
				if (Command == "ECHO")
					Name = rest;
				else
				{
					int sp = rest.IndexOfAny(new[] { ' ', '=' });
					Name = sp < 0 ? rest : rest.Substring(0, sp);
				}
				IsJobEnd = Command == "USTATUS" && Name == "JOB" && body.Any(l => l.StartsWith("END"));
				IsJobLog = Command == "OKIJOBACCOUNTLOGUPLOAD";
				if (body.Any(l => l.StartsWith("CODE")))
				{
					Status = new StatusInfo();
					foreach (string l in body)
					{
						int eq = l.IndexOf('=');
						if (eq < 0) continue;
						string k = l.Substring(0, eq).Trim(), v = l.Substring(eq + 1).Trim();
						if (k.StartsWith("CODE")) Status.Codes.Add(v);
						else if (k.StartsWith("DISPLAY")) Status.Displays.Add(v.Trim('"'));
						else if (k == "ONLINE") Status.Online = v;
					}
				}
			}

			public bool IsStatus()
			{
				return Status != null;
			}
		}

		/// <summary>
		/// Splits a device's text into answers: each starts at an @PJL line, and a form feed ends one.
		/// </summary>
		public static IEnumerable<string> SplitPjlResponses(string s)
		{
			var parts = new List<string>();
			var cur = new StringBuilder();
			foreach (string raw in s.Replace(PJLcomm.UEL, "\n").Replace("\f", "\f\n").Split('\n'))
			{
				string line = raw.TrimEnd('\r');
				if (line.StartsWith("@PJL") && cur.Length > 0)
				{
					parts.Add(cur.ToString());
					cur.Length = 0;
				}
				if (line.Length > 0) cur.Append(line + (line.EndsWith("\f") ? "" : "\r\n"));
				if (line.EndsWith("\f"))
				{
					parts.Add(cur.ToString());
					cur.Length = 0;
				}
			}
			if (cur.Length > 0) parts.Add(cur.ToString());
			return parts.Select(p => p.Trim()).Where(p => p.Length > 0).ToList();
		}

		/// <summary>
		/// NAME=value pairs of a line, separated by ';'.
		/// </summary>
		public static Dictionary<string, string> Parse2Dict(string s)
		{
			var d = new Dictionary<string, string>();
			foreach (string pair in s.Split(';'))
			{
				int i = pair.IndexOf('=');
				if (i > 0) d[pair.Substring(0, i).Trim()] = pair.Substring(i + 1).Trim();
			}
			return d;
		}

		public static string AddEchoTime(string pjl)
		{
			return pjl.TrimEnd() + "\r\n@PJL ECHO " + DateTime.Now;
		}
	}

	/// <summary>
	/// The device's job-account log: requests, and its records (one per line, TAB-separated Name=value fields).
	/// </summary>
	public partial class PjlJobLogs
	{
		public static List<string> fields = new List<string>
		{
			"LogId", "PartId", "JobStartTime", "JobEndTime", "UserName", "ComputerName", "JobName", "Pages", "Copies", "ColorMode", "PageDetail", "Result"
		};

		public static string pjlUsageReportDisable = "@PJL DEFAULT OKISTATISTICSYSTEM=OFF\r\n";

		public static string ValN(Dictionary<string, string> d, string name)
		{
			string v;
			return d != null && name != null && d.TryGetValue(name, out v) ? v : null;
		}

		/// <summary>
		/// A date as yyyy-MM-ddTHH:mm:ss; null stays null and text that is no date stays as it is.
		/// </summary>
		public static string DtNs(string s)
		{
			DateTime dt;
			if (s == null) return null;
			return DateTime.TryParse(s.Replace('/', '-'), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out dt)
				? dt.ToString("yyyy-MM-dd'T'HH:mm:ss") : s;
		}

		public static List<Dictionary<string, string>> Parse(string value)
		{
			var list = new List<Dictionary<string, string>>();
			if (string.IsNullOrEmpty(value)) return list;
			foreach (string line in value.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
			{
				var d = new Dictionary<string, string>();
				foreach (string f in line.Split('\t'))
				{
					int i = f.IndexOf('=');
					if (i > 0 && fields.Contains(f.Substring(0, i))) d[f.Substring(0, i)] = f.Substring(i + 1);
				}
				if (d.Count == 0) continue;
				if (d.ContainsKey("JobStartTime")) d["JobStartTime"] = DtNs(d["JobStartTime"]);
				if (d.ContainsKey("JobEndTime")) d["JobEndTime"] = DtNs(d["JobEndTime"]);
				list.Add(d);
			}
			return list;
		}

		public static string PjlGetJobLogs()
		{
			return "@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM=NEW\r\n";
		}

		public static string PjlGetAllJobLogs()
		{
			return "@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM=ALL\r\n";
		}

		public static string PjlDeleteLogsWithWrapper()
		{
			return PJLcomm.UEL + "@PJL\r\n@PJL OKIJOBACCOUNTLOGDELETE LOGNUM=ALL\r\n" + PJLcomm.UEL;
		}

		public static string PjlDisableJobLogs(bool ustatusOff)
		{
			return PjlSet("OKIJOBACCOUNTSYSTEM", "OFF") + (ustatusOff ? PjlSetUstatus(false, false, 0) : "");
		}

		public static string PjlEnableJobLogs(bool ustatusJob, bool ustatusDevice)
		{
			return PjlSet("OKIJOBACCOUNTSYSTEM", "ON") + PjlSetUstatus(ustatusJob, ustatusDevice, 0);
		}

		public static string PjlGetJobAcctInfo()
		{
			return "@PJL DINQUIRE OKIJOBACCOUNTSYSTEM\r\n@PJL DINQUIRE OKIJOBACCOUNTSERVERID\r\n@PJL DINQUIRE PRINTERSERIALNUMBER\r\n";
		}

		public static string PjlSet(string name, string value)
		{
			return "@PJL DEFAULT " + name + "=" + value + "\r\n";
		}

		public static string PjlUstatus(string what, string onOff)
		{
			return "@PJL USTATUS " + what + "=" + onOff + "\r\n";
		}

		public static string PjlSetOkiTime()
		{
			return PjlSet("OKIDATETIME", "\"" + DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + "\"");
		}

		public static string PjlSetUstatus(bool job, bool device, int timedSeconds)
		{
			return PjlUstatus("JOB", job ? "ON" : "OFF") + PjlUstatus("DEVICE", device ? "ON" : "OFF")
				+ PjlUstatus("TIMED", timedSeconds.ToString());
		}
	}
}
