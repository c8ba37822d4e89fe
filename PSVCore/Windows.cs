using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Text;
using System.Xml;
using PSVCore.PSVAgent;

namespace PSVCore.Windows
{
	/// <summary>
	/// Stand-in for the Windows print spooler (queues, ports, drivers, printer status) on machines without one:
	/// Spooler.xml in the install folder, with Port(name, address, port), Queue(name, port, driver, share,
	/// location, comment, status) and Driver(name) elements.
	/// </summary>
	public static class SpoolerStore
	{
		static readonly object _lock = new object();

		public static string FilePath { get { return Path.Combine(PSVAgentConfig.Local.InstallLocation, "Spooler.xml"); } }

		static XmlDocument Load()
		{
			var xd = new XmlDocument();
			if (File.Exists(FilePath)) xd.Load(FilePath);
			else xd.LoadXml("<Spooler/>");
			return xd;
		}

		public static List<Dictionary<string, string>> Items(string elem)
		{
			lock (_lock)
			{
				var list = new List<Dictionary<string, string>>();
				foreach (XmlElement xe in Load().DocumentElement.SelectNodes(elem))
					list.Add(xe.Attributes.Cast<XmlAttribute>().ToDictionary(a => a.Name, a => a.Value));
				return list;
			}
		}

		public static void Save(string elem, string name, Dictionary<string, string> values)
		{
			lock (_lock)
			{
				var xd = Load();
				XmlElement xe = xd.DocumentElement.SelectNodes(elem).Cast<XmlElement>().FirstOrDefault(e => e.GetAttribute("name") == name);
				if (xe == null)
				{
					xe = (XmlElement)xd.DocumentElement.AppendChild(xd.CreateElement(elem));
					xe.SetAttribute("name", name);
				}
				foreach (var kv in values) xe.SetAttribute(kv.Key, kv.Value ?? "");
				xd.Save(FilePath);
			}
		}
	}

	public static class WMIutil
	{
		/// <summary>
		/// The MAC address of the first working network card that is not the loopback, as XX-XX-XX-XX-XX-XX.
		/// </summary>
		public static string GetMACAddress()
		{
			foreach (var nic in NetworkInterface.GetAllNetworkInterfaces())
			{
				if (nic.OperationalStatus != OperationalStatus.Up || nic.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
				byte[] b = nic.GetPhysicalAddress().GetAddressBytes();
				if (b.Length == 6) return string.Join("-", b.Select(x => x.ToString("X2")));
			}
			return null;
		}
	}

	public static class ZipUtil
	{
		public static string GzCompressUtf8Base64(string s)
		{
			using (var ms = new MemoryStream())
			{
				using (var gz = new GZipStream(ms, CompressionMode.Compress))
				{
					byte[] b = Encoding.UTF8.GetBytes(s);
					gz.Write(b, 0, b.Length);
				}
				return Convert.ToBase64String(ms.ToArray());
			}
		}
	}

	public static class WinPrintQueues
	{
		public static void AddPrintQueuesToXml(XmlDocument xd)
		{
			foreach (var pq in PQDPSetup.EnumPrintQueues(null))
			{
				var xe = (XmlElement)xd.DocumentElement.AppendChild(xd.CreateElement("PrintQueue"));
				xe.SetAttribute("Name", pq.name);
				xe.SetAttribute("Port", pq.port);
				xe.SetAttribute("Address", pq.address);
				xe.SetAttribute("Driver", pq.driver);
			}
		}
	}

	/// <summary>
	/// PJL status codes (PJL Technical Reference code groups) mapped to Win32 PRINTER_STATUS_* flags.
	/// </summary>
	public static class StatusCodes
	{
		const uint PAUSED = 0x1, ERROR = 0x2, PAPER_JAM = 0x8, PAPER_OUT = 0x10, PAPER_PROBLEM = 0x40, OFFLINE = 0x80,
			BUSY = 0x200, PRINTING = 0x400, OUTPUT_BIN_FULL = 0x800, WARMING_UP = 0x10000, TONER_LOW = 0x20000,
			NO_TONER = 0x40000, USER_INTERVENTION = 0x100000, DOOR_OPEN = 0x400000, POWER_SAVE = 0x1000000;

		static KeyValuePair<string, uint>? Map(string code)
		{
			int c;
			if (!int.TryParse(code, out c)) return null;
			int g = c / 1000;
			if (c == 10001 || c == 10002) return null; // ready (online / offline is the ONLINE value)
			if (c == 10003) return new KeyValuePair<string, uint>("WARMING_UP", WARMING_UP);
			if (c == 10006 || c == 10014) return new KeyValuePair<string, uint>("TONER_LOW", TONER_LOW);
			if (c == 10023) return new KeyValuePair<string, uint>("PRINTING", PRINTING);
			if (c == 10024 || c == 10005) return new KeyValuePair<string, uint>("BUSY", BUSY);
			if (c == 10011 || c == 10013) return new KeyValuePair<string, uint>("POWER_SAVE", POWER_SAVE);
			if (g == 11) return new KeyValuePair<string, uint>("PAPER_OUT", PAPER_OUT);
			if (g == 30 || g == 32 || g == 35) return new KeyValuePair<string, uint>("USER_INTERVENTION", USER_INTERVENTION);
			if (g == 40) return new KeyValuePair<string, uint>("ERROR", ERROR);
			if (g == 41) return new KeyValuePair<string, uint>("PAPER_PROBLEM", PAPER_PROBLEM);
			if (g == 42) return new KeyValuePair<string, uint>("PAPER_JAM", PAPER_JAM);
			if (g == 43) return new KeyValuePair<string, uint>("OUTPUT_BIN_FULL", OUTPUT_BIN_FULL);
			if (c == 40021) return new KeyValuePair<string, uint>("DOOR_OPEN", DOOR_OPEN);
			if (g == 44) return new KeyValuePair<string, uint>("PAPER_JAM", PAPER_JAM);
			if (g == 50) return new KeyValuePair<string, uint>("ERROR", ERROR);
			if (g == 10 && c >= 10400 && c < 10500) return new KeyValuePair<string, uint>("NO_TONER", NO_TONER);
			return null;
		}

		public static List<string> FilterPjlCodes(List<string> codes)
		{
			return codes.Where(c => Map(c) != null).ToList();
		}

		public static uint MapPjl2WinCodes(List<string> codes, List<string> namesOut)
		{
			uint status = 0;
			foreach (var c in codes)
			{
				var m = Map(c);
				if (m == null) continue;
				status |= m.Value.Value;
				if (!namesOut.Contains(m.Value.Key)) namesOut.Add(m.Value.Key);
			}
			return status;
		}
	}

	public static class WinSpoolUtil
	{
		public static void SetPrinterStatus(string printer, uint status)
		{
			SpoolerStore.Save("Queue", printer, new Dictionary<string, string> { { "status", status.ToString() } });
		}
	}

	public static class PJLCommands
	{
		public static string PjlSet(string name, string value)
		{
			return "@PJL DEFAULT " + name + "=" + value + "\r\n";
		}

		public static string PjlGetJA()
		{
			return "@PJL DINQUIRE OKIJOBACCOUNTSYSTEM\r\n@PJL DINQUIRE OKIACCOUNTLOG\r\n";
		}
	}

	public static class PJLParser
	{
		public class PjlDictionary : Dictionary<string, Dictionary<string, string>> { }

		/// <summary>
		/// One entry per answer, keyed by its header ("DINQUIRE NAME", "INFO STATUS"...). A NAME=VALUE line is kept
		/// under NAME (a repeated name numbered: DISPLAY, DISPLAY2); other lines under the header itself. The
		/// usage report keeps its whole body under "_".
		/// </summary>
		public static PjlDictionary ParseMultiplePJLCommands(string response, bool trimQuotes)
		{
			var d = new PjlDictionary();
			string header = null;
			foreach (string raw in response.Replace("\f", "\n").Split('\n'))
			{
				string line = raw.TrimEnd('\r');
				if (line.StartsWith("\u001b%-12345X")) line = line.Substring(9);
				if (line.StartsWith("@PJL "))
				{
					header = line.Substring(5).Trim();
					string h = header;
					int eq = h.IndexOf('=');
					if (h.StartsWith("ECHO ")) { header = null; continue; }
					if (eq > 0 && !h.StartsWith("INFO "))
					{
						header = h.Substring(0, eq).Trim();
						Add(d, header, header, h.Substring(eq + 1).Trim());
						continue;
					}
					if (!d.ContainsKey(header)) d[header] = new Dictionary<string, string>();
					continue;
				}
				if (header == null || line.Length == 0) continue;
				if (header == Assistant.pjlStatisticInfo)
				{
					string body;
					d[header]["_"] = d[header].TryGetValue("_", out body) ? body + "\r\n" + line : line;
					continue;
				}
				int i = line.IndexOf('=');
				if (i > 0) Add(d, header, line.Substring(0, i).Trim(), line.Substring(i + 1).Trim());
				else Add(d, header, header, line.Trim());
			}
			return d;
		}

		static void Add(PjlDictionary d, string header, string name, string value)
		{
			if (!d.ContainsKey(header)) d[header] = new Dictionary<string, string>();
			var inner = d[header];
			string key = name;
			for (int n = 2; inner.ContainsKey(key); n++) key = name + n;
			inner[key] = value;
		}
	}
}

namespace PSVCore
{
	/// <summary>
	/// The spooler's queues, drivers, print-event logging (Windows.SpoolerStore on machines without a spooler).
	/// </summary>
	public static class PQDPSetup
	{
		public enum Flag : uint { JobLogs = 0x1 }

		public class PrintQueue
		{
			public string name, port, address, model, driver;
		}

		/// <summary>
		/// Turns on the spooler's print-event log; true when it changed it. There is no such log here.
		/// </summary>
		public static bool EnableWinJobLog()
		{
			return false;
		}

		public static uint GetLogging(string server)
		{
			return 0;
		}

		public static bool IsLoggingEnabled(uint flags)
		{
			return (flags & (uint)Flag.JobLogs) != 0;
		}

		public static void SetLogging(string server, uint flags)
		{
			throw new NotSupportedException("The print-event log is not available here.");
		}

		public static IDictionary<string, string> LocalVelrotroDrivers()
		{
			return PSVCore.Windows.SpoolerStore.Items("Driver").ToDictionary(d => d["name"], d => d["name"]);
		}

		public static PrintQueue[] EnumPrintQueues(string[] modelsOrNull)
		{
			var ports = PSVCore.Windows.SpoolerStore.Items("Port").ToDictionary(p => p["name"]);
			var list = new List<PrintQueue>();
			foreach (var q in PSVCore.Windows.SpoolerStore.Items("Queue"))
			{
				string port, driver;
				q.TryGetValue("port", out port);
				q.TryGetValue("driver", out driver);
				Dictionary<string, string> p;
				var pq = new PrintQueue { name = q["name"], port = port ?? "", driver = driver ?? "", model = driver ?? "" };
				if (port != null && ports.TryGetValue(port, out p)) p.TryGetValue("address", out pq.address);
				if (modelsOrNull == null || modelsOrNull.Any(m => pq.model.IndexOf(m, StringComparison.OrdinalIgnoreCase) >= 0))
					list.Add(pq);
			}
			return list.ToArray();
		}

		/// <summary>
		/// The queues on network ports, keyed "IP Address" and "Printer Driver".
		/// </summary>
		public static IEnumerable<Dictionary<string, string>> EnumNetworkPrinters(IEnumerable<string> models)
		{
			foreach (var pq in EnumPrintQueues(null))
				if (!string.IsNullOrEmpty(pq.address))
					yield return new Dictionary<string, string> { { "IP Address", pq.address }, { "Printer Driver", pq.driver } };
		}
	}

	public static class WinServiceUtil
	{
		public static string GetStatus(string name)
		{
			try
			{
				using (var sc = new ServiceController(name)) return sc.Status.ToString();
			}
			catch (Exception ex)
			{
				return "Not available: " + ex.Message;
			}
		}

		public static void StartService(string name)
		{
			using (var sc = new ServiceController(name)) sc.Start();
		}

		public static void StopService(string name)
		{
			using (var sc = new ServiceController(name)) sc.Stop();
		}
	}

	/// <summary>
	/// advapi32 service-configuration calls, used by the installer on Windows.
	/// </summary>
	public static class SvcAPI
	{
		public enum ServiceControlManagerType : int { SC_MANAGER_CONNECT = 0x1, SC_MANAGER_ALL_ACCESS = 0xF003F }
		public enum ACCESS_TYPE : int { SERVICE_ALL_ACCESS = 0xF01FF }
		public enum InfoLevel : int { SERVICE_CONFIG_DESCRIPTION = 1, SERVICE_CONFIG_FAILURE_ACTIONS = 2 }
		public enum SC_ACTION_TYPE : int { SC_ACTION_NONE = 0, SC_ACTION_RESTART = 1, SC_ACTION_REBOOT = 2, SC_ACTION_RUN_COMMAND = 3 }

		[StructLayout(LayoutKind.Sequential)]
		public struct SC_ACTION
		{
			public SC_ACTION_TYPE SCActionType;
			public int Delay;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SERVICE_FAILURE_ACTIONS
		{
			public int dwResetPeriod;
			[MarshalAs(UnmanagedType.LPStr)] public string lpRebootmsg;
			[MarshalAs(UnmanagedType.LPStr)] public string lpCommand;
			public int cActions;
			public int lpsaActions;
		}

		[DllImport("advapi32.dll")] public static extern int OpenSCManagerA(string machine, string database, ServiceControlManagerType access);
		[DllImport("advapi32.dll")] public static extern int LockServiceDatabase(int hSCManager);
		[DllImport("advapi32.dll")] public static extern bool UnlockServiceDatabase(int hLock);
		[DllImport("advapi32.dll")] public static extern int OpenServiceA(int hSCManager, string name, ACCESS_TYPE access);
		[DllImport("kernel32.dll", EntryPoint = "RtlMoveMemory")] public static extern void CopyMemory(IntPtr dest, SC_ACTION[] src, int size);
		[DllImport("advapi32.dll")] public static extern bool ChangeServiceConfig2A(int hService, InfoLevel level, ref SERVICE_FAILURE_ACTIONS info);
		[DllImport("advapi32.dll")] public static extern bool CloseServiceHandle(int handle);
	}

	public static class InteractiveService
	{
		/// <summary>
		/// Lets the service interact with the desktop (the Type value of its registry key gets 0x100).
		/// </summary>
		public static void MakeServiceInteractive(string serviceName)
		{
			using (var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\" + serviceName, true))
			{
				if (key == null) return;
				key.SetValue("Type", (int)key.GetValue("Type", 0x10) | 0x100);
			}
		}
	}
}
