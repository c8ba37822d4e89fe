using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;
using PSVCore.PSVAgent;

namespace PSVCore.Printing
{
	public static class PrintFilesDb
	{
		public static readonly DbTable PrintFilesTable = new DbTable("PrintFiles",
			new DbField("Id", "serial PRIMARY KEY"),
			new DbField("UserName", "varchar(255)"),
			new DbField("FileName", "varchar(1024)"),
			new DbField("P_ID", "varchar(255)"),
			new DbField("Received", "timestamp"),
			new DbField("Status", "varchar(50)"),
			new DbField("PrintedToAddress", "varchar(255)"),
			new DbField("Printed", "timestamp"),
			new DbField("ComputerName", "varchar(255)"));

		public static void CancelPrintFile(int id)
		{
			using (var db = EditionOption.NewPsvDatabase())
				db.Execute("UPDATE PrintFiles SET Status = 'Canceled' WHERE Id = @id", new Dictionary<string, object> { { "id", id } });
		}

		/// <summary>
		/// The jobs still waiting, one PrintFile element each.
		/// </summary>
		public static string GetPrintFilesXml()
		{
			var xd = new XmlDocument();
			xd.LoadXml("<PrintFiles/>");
			using (var db = EditionOption.NewPsvDatabase())
			{
				db.DotSql.Select.All.From.Tbl("PrintFiles").Where.AddSql(" COALESCE(Status, '') = ''").OrderBy.Fld("Id").GetReader();
				while (db.Read())
				{
					var xe = (XmlElement)xd.DocumentElement.AppendChild(xd.CreateElement("PrintFile"));
					foreach (var f in PrintFilesTable.Fields)
						xe.SetAttribute(f.name, db.ReadStrE(f.name));
				}
			}
			return xd.OuterXml;
		}

		internal static int Insert(PsvDatabase db, string user, string fileName, string pId, string computer)
		{
			using (var cmd = db.Command("INSERT INTO PrintFiles (UserName, FileName, P_ID, Received, Status, ComputerName) VALUES (@u, @f, @p, @r, '', @c) RETURNING Id",
				new Dictionary<string, object> { { "u", user }, { "f", fileName }, { "p", pId }, { "r", DateTime.Now }, { "c", computer } }))
				return Convert.ToInt32(cmd.ExecuteScalar());
		}
	}

	public class DirUserInfo
	{
		public enum Statuses { Active, Inactive }

		public string UserName, Name, UserGroups, Email, AccountId, PrintId, CardId;
		public DateTime? Created, LastUpdated;
		public Statuses Status;

		public static readonly DbTable Table = new DbTable("DirUserInfo",
			new DbField("UserName", "varchar(255) PRIMARY KEY"),
			new DbField("Name", "varchar(255)"),
			new DbField("AccountId", "varchar(255)"),
			new DbField("PrintId", "varchar(255)"),
			new DbField("CardId", "varchar(255)"),
			new DbField("Email", "varchar(255)"),
			new DbField("UserGroups", "varchar(255)"),
			new DbField("Status", "int DEFAULT 0"),
			new DbField("Created", "timestamp"),
			new DbField("LastUpdated", "timestamp"));

		public static class Db
		{
			public static DirUserInfo Select(PsvDatabase db, string field, string value)
			{
				if (!Table.Fields.Any(f => string.Compare(f.name, field, true) == 0))
					throw new ArgumentException("No DirUserInfo field " + field);
				db.DotSql.Select.All.From.Tbl("DirUserInfo").Where.Fld(field).EQ.Val(value).GetReader();
				if (!db.Read()) return null;
				var u = new DirUserInfo
				{
					UserName = db.ReadStrN("UserName"), Name = db.ReadStrN("Name"), AccountId = db.ReadStrN("AccountId"),
					PrintId = db.ReadStrN("PrintId"), CardId = db.ReadStrN("CardId"), Email = db.ReadStrN("Email"),
					UserGroups = db.ReadStrN("UserGroups"), Status = (Statuses)db.ReadInt0("Status"),
				};
				DateTime dt;
				if (DateTime.TryParse(db.ReadStrN("Created"), out dt)) u.Created = dt;
				if (DateTime.TryParse(db.ReadStrN("LastUpdated"), out dt)) u.LastUpdated = dt;
				db.CloseReader();
				return u;
			}

			static Dictionary<string, object> Values(DirUserInfo u)
			{
				return new Dictionary<string, object>
				{
					{ "UserName", u.UserName }, { "Name", u.Name }, { "AccountId", u.AccountId }, { "PrintId", u.PrintId },
					{ "CardId", u.CardId }, { "Email", u.Email }, { "UserGroups", u.UserGroups }, { "Status", (int)u.Status },
					{ "Created", (object)u.Created ?? DBNull.Value }, { "LastUpdated", (object)u.LastUpdated ?? DBNull.Value },
				};
			}

			public static void Insert(PsvDatabase db, DirUserInfo u)
			{
				var v = Values(u);
				db.Execute("INSERT INTO DirUserInfo (" + string.Join(", ", v.Keys) + ") VALUES (" + string.Join(", ", v.Keys.Select(k => "@" + k)) + ")", v);
			}

			public static void Update(PsvDatabase db, DirUserInfo u)
			{
				var v = Values(u);
				db.Execute("UPDATE DirUserInfo SET " + string.Join(", ", v.Keys.Where(k => k != "UserName").Select(k => k + " = @" + k)) + " WHERE UserName = @UserName", v);
			}

			public static void Save(PsvDatabase db, DirUserInfo u)
			{
				if (Select(db, "UserName", u.UserName) == null) Insert(db, u);
				else Update(db, u);
			}

			public static void SaveCardIdAndStatus(PsvDatabase db, string user, string cardId, bool inactive)
			{
				db.Execute("UPDATE DirUserInfo SET CardId = @c, Status = @s, LastUpdated = @t WHERE UserName = @u",
					new Dictionary<string, object> { { "c", cardId }, { "s", inactive ? 1 : 0 }, { "t", DateTime.Now }, { "u", user } });
			}
		}

		/// <summary>
		/// Users from the PSV server: ServerUrl/DirUsers.aspx answers DirUserInfo elements with the fields as attributes.
		/// </summary>
		public static class Http
		{
			public static IEnumerable<DirUserInfo> GetFromServer(string userOrNull, string updatedSinceOrNull)
			{
				string url = PSVAgentConfig.Local.ServerUrl.TrimEnd('/') + "/DirUsers.aspx?user=" + Uri.EscapeDataString(userOrNull ?? "")
					+ "&since=" + Uri.EscapeDataString(updatedSinceOrNull ?? "");
				var xd = new XmlDocument();
				using (var wc = new WebClient()) xd.LoadXml(wc.DownloadString(url));
				var list = new List<DirUserInfo>();
				foreach (XmlElement xe in xd.DocumentElement.SelectNodes("DirUserInfo"))
				{
					list.Add(new DirUserInfo
					{
						UserName = xe.GetAttribute("UserName"), Name = xe.GetAttribute("Name"), AccountId = xe.GetAttribute("AccountId"),
						PrintId = xe.GetAttribute("PrintId"), CardId = xe.GetAttribute("CardId"), Email = xe.GetAttribute("Email"),
						UserGroups = xe.GetAttribute("UserGroups"), LastUpdated = DateTime.Now,
						Status = xe.GetAttribute("Status") == "1" ? Statuses.Inactive : Statuses.Active,
					});
				}
				return list;
			}
		}
	}

	public class AuthDevice
	{
		public enum DeviceType { SecurePrint, Naprox, SSP, Numonix, G85_SA, ENTROUTE, HID_IP, NETWORK_KEYPAD }

		public static string Name(DeviceType type)
		{
			return type.ToString();
		}

		public static DeviceType Name2Type(string name)
		{
			return (DeviceType)Enum.Parse(typeof(DeviceType), name, true);
		}

		public static string AuthTypeName2XmlElementName(string name)
		{
			DeviceType t;
			if (!Enum.TryParse(name, true, out t) || t == DeviceType.SecurePrint) return null;
			return t == DeviceType.NETWORK_KEYPAD ? "NetKeyPad" : "CardReader";
		}

		/// <summary>
		/// The TCP port a device of this type reports IDs on.
		/// </summary>
		public static int DefaultPort(DeviceType type)
		{
			return type == DeviceType.NETWORK_KEYPAD ? 41 : 2101;
		}
	}

	/// <summary>
	/// Reads IDs from a network auth device (one per line over TCP) and answers each with the result's message.
	/// </summary>
	public class AuthDeviceListener
	{
		public class AuthResult
		{
			public enum AuthStatus { OK, Failed, NotFound }
			public AuthStatus status;
			public string message;
		}

		public delegate AuthResult ProcessDelegate(AuthDevice.DeviceType type, string received, string address);
		public event ProcessDelegate ProcessEvent;
		public event PsvCoreBase.wDelegate wEvent;
		public string address;
		public int port;
		protected AuthDevice.DeviceType type;
		volatile bool running;
		TcpClient client;
		Thread thread;

		protected AuthDeviceListener(AuthDevice.DeviceType type)
		{
			this.type = type;
			port = AuthDevice.DefaultPort(type);
		}

		void w(string s)
		{
			if (wEvent != null) wEvent(s);
		}

		public void Start()
		{
			running = true;
			thread = new Thread(Run) { IsBackground = true };
			thread.Start();
		}

		public void Stop()
		{
			running = false;
			if (client != null) client.Close();
		}

		void Run()
		{
			string host = address;
			int p = port;
			int colon = address.LastIndexOf(':');
			if (colon > 0) { host = address.Substring(0, colon); p = int.Parse(address.Substring(colon + 1)); }
			while (running)
			{
				try
				{
					using (client = new TcpClient(host, p))
					{
						w(AuthDevice.Name(type) + " connected: " + host + ":" + p);
						var stream = client.GetStream();
						var reader = new StreamReader(stream, Encoding.ASCII);
						string line;
						while (running && (line = reader.ReadLine()) != null)
						{
							line = line.Trim();
							if (line.Length == 0) continue;
							w(AuthDevice.Name(type) + " @ " + host + " read: " + line);
							AuthResult r = ProcessEvent != null ? ProcessEvent(type, line, address) : null;
							byte[] answer = Encoding.ASCII.GetBytes((r != null ? r.message : "") + "\r\n");
							stream.Write(answer, 0, answer.Length);
						}
					}
				}
				catch (Exception ex)
				{
					if (running) w("Error: " + AuthDevice.Name(type) + " @ " + host + ":" + p + " " + ex.Message);
				}
				for (int i = 0; running && i < 50; i++) Thread.Sleep(100);
			}
		}
	}

	public class NetCardReaderMonitor : AuthDeviceListener
	{
		public NetCardReaderMonitor(AuthDevice.DeviceType type) : base(type) { }
	}

	public class NetworkKeypadMonitor : AuthDeviceListener
	{
		public NetworkKeypadMonitor() : base(AuthDevice.DeviceType.NETWORK_KEYPAD) { }
	}

	/// <summary>
	/// Tries each address of a range on the device type's port and reports those that accept a connection.
	/// </summary>
	public class AuthDeviceFinder
	{
		public delegate void AddressFoundDelegate(string address, AuthDevice.DeviceType type, int port);
		public event PsvCoreBase.wDelegate wEvent;
		public int delayMiliSec = 200;

		public void FindAuthDevices(string subnet, int from, int to, AuthDevice.DeviceType type, AddressFoundDelegate found)
		{
			int port = AuthDevice.DefaultPort(type);
			for (int i = from; i <= to; i++)
			{
				string ip = subnet + i;
				if (wEvent != null) wEvent("Trying " + ip + ":" + port);
				using (var c = new TcpClient())
				{
					try
					{
						if (c.ConnectAsync(ip, port).Wait(delayMiliSec) && c.Connected)
							found(ip + ":" + port, type, port);
					}
					catch (Exception)
					{
					}
				}
			}
		}
	}

	public class SpAuthLog
	{
		public string deviceAddress;
		public string authId;
		public DateTime time;

		static readonly Dictionary<string, SpAuthLog> latest = new Dictionary<string, SpAuthLog>();

		internal static void Add(string deviceAddress, string authId)
		{
			lock (latest) latest[deviceAddress] = new SpAuthLog { deviceAddress = deviceAddress, authId = authId, time = DateTime.Now };
		}

		/// <summary>
		/// The last ID the device read, or null; remove takes it away once read.
		/// </summary>
		public static SpAuthLog GetLatest(string deviceAddress, bool remove)
		{
			lock (latest)
			{
				SpAuthLog l;
				if (!latest.TryGetValue(deviceAddress, out l)) return null;
				if (remove) latest.Remove(deviceAddress);
				return l;
			}
		}
	}

	/// <summary>
	/// The secure-print configuration file SpConfig.xml in the install folder.
	/// </summary>
	public static class SpConfigXml
	{
		public class PrintDevice
		{
			public string address, model, macAddress;
		}

		public class PrintListener
		{
			public string address, port, protocol, model, actions;
		}

		public class ControlPanel
		{
			public string address;
		}

		public static string XmlFilePath { get { return Path.Combine(PSVAgentConfig.Local.InstallLocation, "SpConfig.xml"); } }
		public static string BackupFilePath { get { return XmlFilePath + ".bak"; } }

		static XmlDocument _xd;
		public static XmlDocument xd
		{
			get
			{
				if (_xd == null) Load();
				return _xd;
			}
		}

		public static void Load()
		{
			var d = new XmlDocument();
			if (File.Exists(XmlFilePath)) d.Load(XmlFilePath);
			else d.LoadXml("<SpConfig/>");
			_xd = d;
		}

		public static void Save()
		{
			xd.Save(XmlFilePath);
		}

		public static void Backup()
		{
			if (File.Exists(XmlFilePath)) File.Copy(XmlFilePath, BackupFilePath, true);
		}

		public static void Restore()
		{
			File.Copy(BackupFilePath, XmlFilePath, true);
			Load();
		}

		public static XmlElement GetElement(string elem, string attr, string value)
		{
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes(elem))
				if (xe.GetAttribute(attr) == value) return xe;
			return null;
		}

		public static XmlElement GetElementIgnoreCase(string elem, string attr, string value)
		{
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes(elem))
				if (string.Compare(xe.GetAttribute(attr), value, true) == 0) return xe;
			return null;
		}

		public static string GetElementAttr(string elem, string attr, string value, string returnAttr)
		{
			var xe = GetElement(elem, attr, value);
			return xe == null ? null : xe.GetAttribute(returnAttr);
		}

		public static SortedDictionary<string, string> GetSortedItems(string elem, string keyAttr, string valueAttr)
		{
			var sd = new SortedDictionary<string, string>();
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes(elem))
				sd[xe.GetAttribute(keyAttr)] = xe.GetAttribute(valueAttr);
			return sd;
		}

		static XmlElement GetOrAdd(string elem, string attr, string value)
		{
			var xe = GetElement(elem, attr, value);
			if (xe == null)
			{
				xe = (XmlElement)xd.DocumentElement.AppendChild(xd.CreateElement(elem));
				xe.SetAttribute(attr, value);
			}
			return xe;
		}

		public static string AssignPrintDeviceToAuthDevice(string typeName, string authAddress, string printAddress)
		{
			string elem = AuthDevice.AuthTypeName2XmlElementName(typeName);
			if (elem == null) throw new ApplicationException("Not an auth device type: " + typeName);
			var xe = GetOrAdd(elem, "address", authAddress);
			var list = xe.GetAttribute("printDeviceAddresses").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToList();
			if (!list.Contains(printAddress)) list.Add(printAddress);
			xe.SetAttribute("printDeviceAddresses", string.Join(",", list));
			Save();
			return elem + " " + authAddress + " printDeviceAddresses: " + xe.GetAttribute("printDeviceAddresses");
		}

		public static int GetMaxPrintListenerPort(string ip)
		{
			int max = 9100;
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes("PrintListener"))
			{
				int p;
				if (xe.GetAttribute("address") == ip && int.TryParse(xe.GetAttribute("port"), out p) && p > max) max = p;
			}
			return max;
		}

		public static void SavePrintListener(string address, string port, string protocol, string model)
		{
			XmlElement xe = null;
			foreach (XmlElement e in xd.DocumentElement.SelectNodes("PrintListener"))
				if (e.GetAttribute("address") == address && e.GetAttribute("port") == port) xe = e;
			if (xe == null) xe = (XmlElement)xd.DocumentElement.AppendChild(xd.CreateElement("PrintListener"));
			xe.SetAttribute("address", address);
			xe.SetAttribute("port", port);
			xe.SetAttribute("protocol", protocol);
			xe.SetAttribute("model", model);
			if (!xe.HasAttribute("actions")) xe.SetAttribute("actions", protocol);
			Save();
		}

		public static void UpdatePrintDevice(PrintDevice pd)
		{
			var xe = GetOrAdd("PrintDevice", "address", pd.address);
			xe.SetAttribute("model", pd.model);
			xe.SetAttribute("macAddress", pd.macAddress);
		}

		/// <summary>
		/// Print devices from the PSV server: ServerUrl/PrintDevices.aspx answers PrintDevice elements.
		/// </summary>
		public static string UpdatePrintDevicesFromServer()
		{
			string url = PSVAgentConfig.Local.ServerUrl.TrimEnd('/') + "/PrintDevices.aspx";
			var sxd = new XmlDocument();
			using (var wc = new WebClient()) sxd.LoadXml(wc.DownloadString(url));
			int n = 0;
			foreach (XmlElement xe in sxd.DocumentElement.SelectNodes("PrintDevice"))
			{
				UpdatePrintDevice(new PrintDevice { address = xe.GetAttribute("address"), model = xe.GetAttribute("model"), macAddress = xe.GetAttribute("macAddress") });
				n++;
			}
			Save();
			return n + " print devices from the server.";
		}

		public static IEnumerable<PrintDevice> EnumPrintDevices()
		{
			return EnumPrintDevices(null);
		}

		public static IEnumerable<PrintDevice> EnumPrintDevices(string model)
		{
			var list = new List<PrintDevice>();
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes("PrintDevice"))
				if (model == null || string.Compare(xe.GetAttribute("model"), model, true) == 0)
					list.Add(new PrintDevice { address = xe.GetAttribute("address"), model = xe.GetAttribute("model"), macAddress = xe.GetAttribute("macAddress") });
			return list;
		}

		public static PrintListener GetPrintListener(string address, string port)
		{
			foreach (XmlElement xe in xd.DocumentElement.SelectNodes("PrintListener"))
				if (xe.GetAttribute("address") == address && xe.GetAttribute("port") == port)
					return new PrintListener { address = address, port = port, protocol = xe.GetAttribute("protocol"), model = xe.GetAttribute("model"), actions = xe.GetAttribute("actions") };
			return null;
		}

		public static ControlPanel GetControlPanel(string address)
		{
			var xe = GetElement("ControlPanel", "address", address);
			return xe == null ? null : new ControlPanel { address = address };
		}
	}

	/// <summary>
	/// Print devices found by polling, by address.
	/// </summary>
	public class SPPrintDeviceInfo
	{
		public readonly Dictionary<string, SpConfigXml.PrintDevice> devices;

		public SPPrintDeviceInfo(Dictionary<string, SpConfigXml.PrintDevice> devices)
		{
			this.devices = devices;
		}
	}

	/// <summary>
	/// Secure printing: jobs sent to the "hold" print listeners wait as files and PrintFiles rows until their
	/// user authenticates at a device; they are then sent raw to the printer (TCP 9100).
	/// </summary>
	public static class SpManager
	{
		static readonly List<TcpListener> listeners = new List<TcpListener>();
		static readonly List<AuthDeviceListener> authDevices = new List<AuthDeviceListener>();
		static PsvCoreBase.wDelegate log;
		static DateTime started;
		static int jobsHeld, jobsPrinted;

		public static SPPrintDeviceInfo PrintDeviceInfo { get; set; }

		static void w(string s)
		{
			TraceUtil.LogMessage(s);
			if (log != null) log(s);
		}

		public static string SpoolFolder { get { return Path.Combine(PSVAgentConfig.Local.InstallLocation, "spool"); } }

		public static void Start(PsvCoreBase.wDelegate logOrNull, SPPrintDeviceInfo infoOrNull, out AuthDeviceListener.ProcessDelegate processEvent)
		{
			Stop();
			log = logOrNull;
			PrintDeviceInfo = infoOrNull;
			started = DateTime.Now;
			processEvent = Process;
			SpConfigXml.Load();
			foreach (XmlElement xe in SpConfigXml.xd.DocumentElement.SelectNodes("PrintListener"))
			{
				if (xe.GetAttribute("protocol") != "hold") continue;
				var l = new TcpListener(IPAddress.Parse(xe.GetAttribute("address")), int.Parse(xe.GetAttribute("port")));
				l.Start();
				listeners.Add(l);
				string model = xe.GetAttribute("model");
				new Thread(() => Accept(l, model)) { IsBackground = true }.Start();
				w("SP listening: " + l.LocalEndpoint);
			}
			foreach (XmlElement xe in SpConfigXml.xd.DocumentElement.SelectNodes("CardReader"))
			{
				var t = xe.HasAttribute("type") ? AuthDevice.Name2Type(xe.GetAttribute("type")) : AuthDevice.DeviceType.ENTROUTE;
				StartAuthDevice(new NetCardReaderMonitor(t) { address = xe.GetAttribute("address") });
			}
			foreach (XmlElement xe in SpConfigXml.xd.DocumentElement.SelectNodes("NetKeyPad"))
			{
				var k = new NetworkKeypadMonitor();
				InitNetworkKeypadInstance(k, xe);
				StartAuthDevice(k);
			}
		}

		static void StartAuthDevice(AuthDeviceListener l)
		{
			l.ProcessEvent += Process;
			l.wEvent += w;
			l.Start();
			authDevices.Add(l);
		}

		public static void InitNetworkKeypadInstance(NetworkKeypadMonitor monitor, XmlElement xe)
		{
			monitor.address = xe.GetAttribute("address");
			monitor.port = int.Parse(xe.GetAttribute("port"));
		}

		public static void Stop()
		{
			foreach (var l in listeners) l.Stop();
			listeners.Clear();
			foreach (var a in authDevices) a.Stop();
			authDevices.Clear();
		}

		static void Accept(TcpListener l, string model)
		{
			while (true)
			{
				TcpClient c;
				try { c = l.AcceptTcpClient(); }
				catch (Exception) { return; }
				TraceUtil.TryLog(() => Hold(c, l.LocalEndpoint.ToString()));
			}
		}

		/// <summary>
		/// Keeps one job: its bytes in the spool folder, and a waiting PrintFiles row for the user that the job's
		/// PJL names (@PJL SET USERNAME or @PJL JOB ... USER).
		/// </summary>
		static void Hold(TcpClient c, string listener)
		{
			byte[] data;
			string computer = ((IPEndPoint)c.Client.RemoteEndPoint).Address.ToString();
			using (c)
			using (var ms = new MemoryStream())
			{
				c.GetStream().CopyTo(ms);
				data = ms.ToArray();
			}
			string head = Encoding.ASCII.GetString(data, 0, Math.Min(data.Length, 4096));
			var m = Regex.Match(head, "@PJL (?:SET USERNAME|SET JOBATTR=\"@USER|JOB[^\\r\\n]*USER)\\s*=\\s*\"?([^\"\\r\\n]+)", RegexOptions.IgnoreCase);
			string user = m.Success ? m.Groups[1].Value.Trim() : "";
			Directory.CreateDirectory(SpoolFolder);
			string file = Path.Combine(SpoolFolder, DateTimeUtil.NowDateTimeName() + ".prn");
			File.WriteAllBytes(file, data);
			using (var db = EditionOption.NewPsvDatabase())
			{
				int id = PrintFilesDb.Insert(db, user, file, listener, computer);
				w("SP job held: " + id + " user: " + user + " bytes: " + data.Length);
			}
			Interlocked.Increment(ref jobsHeld);
		}

		/// <summary>
		/// An ID read at a device (SecurePrint: the user name at that printer; a card: CardId or PrintId): the user's
		/// waiting jobs go to the printers of that device.
		/// </summary>
		static AuthDeviceListener.AuthResult Process(AuthDevice.DeviceType type, string received, string address)
		{
			try
			{
				SpAuthLog.Add(address, received);
				var printers = new List<string>();
				string user;
				using (var db = EditionOption.NewPsvDatabase())
				{
					DirUserInfo dui;
					if (type == AuthDevice.DeviceType.SecurePrint)
					{
						user = received;
						printers.Add(address);
					}
					else
					{
						dui = DirUserInfo.Db.Select(db, "CardId", received) ?? DirUserInfo.Db.Select(db, "PrintId", received);
						if (dui == null || dui.Status != DirUserInfo.Statuses.Active)
							return new AuthDeviceListener.AuthResult { status = AuthDeviceListener.AuthResult.AuthStatus.NotFound, message = "Unknown card: " + received };
						user = dui.UserName;
						string elem = type == AuthDevice.DeviceType.NETWORK_KEYPAD ? "NetKeyPad" : "CardReader";
						string pdas = SpConfigXml.GetElementAttr(elem, "address", address, "printDeviceAddresses") ?? "";
						printers.AddRange(pdas.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
					}
					if (printers.Count == 0)
						return new AuthDeviceListener.AuthResult { status = AuthDeviceListener.AuthResult.AuthStatus.Failed, message = "No printer assigned to " + address };

					var jobs = new List<KeyValuePair<int, string>>();
					db.DotSql.Select.All.From.Tbl("PrintFiles").Where.Fld("UserName").EQ.Val(user).And.AddSql(" COALESCE(Status, '') = ''").OrderBy.Fld("Id").GetReader();
					while (db.Read()) jobs.Add(new KeyValuePair<int, string>(db.ReadInt0("Id"), db.ReadStrN("FileName")));
					db.CloseReader();

					string printer = printers[0];
					foreach (var job in jobs)
					{
						using (var c = new TcpClient(printer, 9100))
						{
							byte[] data = File.ReadAllBytes(job.Value);
							c.GetStream().Write(data, 0, data.Length);
						}
						db.Execute("UPDATE PrintFiles SET Status = 'Printed', Printed = @t, PrintedToAddress = @a WHERE Id = @id",
							new Dictionary<string, object> { { "t", DateTime.Now }, { "a", printer }, { "id", job.Key } });
						File.Delete(job.Value);
						Interlocked.Increment(ref jobsPrinted);
					}
					w("SP " + AuthDevice.Name(type) + " " + user + ": " + jobs.Count + " job(s) to " + printer);
					return new AuthDeviceListener.AuthResult { status = AuthDeviceListener.AuthResult.AuthStatus.OK, message = jobs.Count + " job(s) printed to " + printer };
				}
			}
			catch (Exception ex)
			{
				TraceUtil.LogError(ex);
				return new AuthDeviceListener.AuthResult { status = AuthDeviceListener.AuthResult.AuthStatus.Failed, message = "Error: " + ex.Message };
			}
		}

		/// <summary>
		/// The print devices of the configuration; with onlyPolled (and a poll done), only those that answered it.
		/// </summary>
		public static IEnumerable<SpConfigXml.PrintDevice> GetPrintDeviceList(bool onlyPolled, bool withModel)
		{
			var info = PrintDeviceInfo;
			var list = onlyPolled && info != null ? info.devices.Values.ToList() : SpConfigXml.EnumPrintDevices().ToList();
			return withModel ? list.Where(d => !string.IsNullOrEmpty(d.model)).ToList() : list;
		}

		public static XmlDocument GetStatusXml()
		{
			var xd = new XmlDocument();
			xd.LoadXml("<SecurePrint/>");
			var root = xd.DocumentElement;
			root.SetAttribute("Started", started == DateTime.MinValue ? "" : started.ToString("yyyy-MM-dd'T'HH:mm:ss"));
			root.SetAttribute("JobsHeld", jobsHeld.ToString());
			root.SetAttribute("JobsPrinted", jobsPrinted.ToString());
			foreach (var l in listeners)
				((XmlElement)root.AppendChild(xd.CreateElement("PrintListener"))).SetAttribute("endpoint", l.LocalEndpoint.ToString());
			foreach (var a in authDevices)
			{
				var xe = (XmlElement)root.AppendChild(xd.CreateElement("AuthDevice"));
				xe.SetAttribute("address", a.address);
				xe.SetAttribute("port", a.port.ToString());
			}
			foreach (var d in GetPrintDeviceList(false, false))
			{
				var xe = (XmlElement)root.AppendChild(xd.CreateElement("PrintDevice"));
				xe.SetAttribute("address", d.address);
				xe.SetAttribute("model", d.model);
			}
			return xd;
		}
	}

	public class PrintFileManager
	{
		volatile bool stopped;

		/// <summary>
		/// Removes the jobs that waited longer than the given seconds, and their files.
		/// </summary>
		public void DeleteUnprintedFiles(int seconds)
		{
			using (var db = EditionOption.NewPsvDatabase())
			{
				var old = new List<KeyValuePair<int, string>>();
				db.DotSql.Select.All.From.Tbl("PrintFiles").Where.AddSql(" COALESCE(Status, '') = '' AND Received < now() - make_interval(secs => " + seconds + ")").GetReader();
				while (db.Read()) old.Add(new KeyValuePair<int, string>(db.ReadInt0("Id"), db.ReadStrN("FileName")));
				db.CloseReader();
				foreach (var f in old)
				{
					if (stopped) return;
					if (File.Exists(f.Value)) File.Delete(f.Value);
					db.Execute("UPDATE PrintFiles SET Status = 'Deleted' WHERE Id = @id", new Dictionary<string, object> { { "id", f.Key } });
				}
			}
		}

		public void Stop()
		{
			stopped = true;
		}
	}

	/// <summary>
	/// Windows spooler writes: ports and queues. They go to the spooler store (Windows.SpoolerStore).
	/// </summary>
	public static class WinPrint
	{
		public static string SaveWinPrintPort(string name, string address, string port)
		{
			PSVCore.Windows.SpoolerStore.Save("Port", name, new Dictionary<string, string> { { "address", address }, { "port", port } });
			return "Port saved: " + name + " = " + address + ":" + port;
		}

		public static string AddWinPrintQueue(string queue, string driver, string port)
		{
			PSVCore.Windows.SpoolerStore.Save("Queue", queue, new Dictionary<string, string> { { "driver", driver }, { "port", port } });
			return "Queue added: " + queue + " (" + driver + ") on " + port;
		}

		public static string ConfigWinPrintQueue(string queue, string share, string port, string location, string comment)
		{
			PSVCore.Windows.SpoolerStore.Save("Queue", queue, new Dictionary<string, string> { { "share", share }, { "port", port }, { "location", location }, { "comment", comment } });
			return "Queue configured: " + queue + " share: " + share;
		}
	}
}
