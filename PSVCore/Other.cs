using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.DirectoryServices;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Text;
using System.Xml;

namespace PSVCore.Web
{
	public static class HTTPUtil
	{
		/// <summary>
		/// POSTs the body and returns the answer's body.
		/// </summary>
		public static string PostData(string url, string contentType, string body, int? timeoutSeconds, NameValueCollection headers)
		{
			var req = (HttpWebRequest)WebRequest.Create(url);
			req.Method = "POST";
			req.ContentType = contentType;
			if (timeoutSeconds.HasValue) req.Timeout = req.ReadWriteTimeout = timeoutSeconds.Value * 1000;
			if (headers != null) req.Headers.Add(headers);
			byte[] b = Encoding.UTF8.GetBytes(body ?? "");
			req.ContentLength = b.Length;
			using (var s = req.GetRequestStream()) s.Write(b, 0, b.Length);
			using (var resp = req.GetResponse())
			using (var r = new StreamReader(resp.GetResponseStream()))
				return r.ReadToEnd();
		}
	}
}

namespace PSVCore.Network
{
	public static class Util
	{
		/// <summary>
		/// The first three octets and a dot of the first working IPv4 address that is not the loopback.
		/// </summary>
		public static string LocalSubnet()
		{
			foreach (var nic in NetworkInterface.GetAllNetworkInterfaces())
			{
				if (nic.OperationalStatus != OperationalStatus.Up || nic.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
				foreach (var a in nic.GetIPProperties().UnicastAddresses)
					if (a.Address.AddressFamily == AddressFamily.InterNetwork)
					{
						string ip = a.Address.ToString();
						return ip.Substring(0, ip.LastIndexOf('.') + 1);
					}
			}
			return "127.0.0.";
		}
	}
}

namespace PSVCore.ActiveDirectory
{
	public class ADUser
	{
		public string UserName, DisplayName, Email;
		public bool isDisabled;
		public string[] UserGroups;
	}

	public static class ADUtil
	{
		/// <summary>
		/// Every user of the directory at the LdapPath setting.
		/// </summary>
		public static IEnumerable<ADUser> GetUsers()
		{
			using (var root = new DirectoryEntry(PSVCore.PSVAgent.PSVAgentConfig.Local.LdapPath))
			using (var ds = new DirectorySearcher(root, "(|(objectClass=user)(objectClass=inetOrgPerson))"))
			{
				var list = new List<ADUser>();
				foreach (SearchResult r in ds.FindAll())
				{
					var p = r.Properties;
					Func<string, string> first = n => p.Contains(n) && p[n].Count > 0 ? Convert.ToString(p[n][0]) : null;
					int uac;
					int.TryParse(first("userAccountControl"), out uac);
					list.Add(new ADUser
					{
						UserName = first("sAMAccountName") ?? first("uid"),
						DisplayName = first("displayName") ?? first("cn"),
						Email = first("mail"),
						isDisabled = (uac & 2) != 0,
						UserGroups = p.Contains("memberOf") ? p["memberOf"].Cast<object>().Select(Convert.ToString).ToArray() : new string[0],
					});
				}
				return list;
			}
		}
	}
}

namespace OKIPSVInterface
{
	public static class Util
	{
		static readonly Dictionary<string, FileStream> held = new Dictionary<string, FileStream>();

		/// <summary>
		/// False when another process holds the name (a locked file in the temp folder).
		/// </summary>
		public static bool IsFirstInstance(string name, bool activateExisting)
		{
			var fs = new FileStream(Path.Combine(Path.GetTempPath(), name + ".lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
			try
			{
				fs.Lock(0, 1);
				held[name] = fs;
				return true;
			}
			catch (IOException)
			{
				fs.Dispose();
				return false;
			}
		}
	}
}

namespace OKIPSVInterface.Data
{
	static class NamespaceMarker { }
}

namespace PSV.Common.Accounting
{
	/// <summary>
	/// Print jobs from the Windows PrintService event log; there is no such log here, so none are listed.
	/// </summary>
	public static class WinJobLogs
	{
		public static string[] aWinJobLogColumnName = { "Time", "Document", "User", "Computer", "Printer", "Port", "Bytes", "Pages" };

		public static IEnumerable<IList<string>> EnumPrintJobs(string server)
		{
			return new List<IList<string>>();
		}

		public static void AddJobLogs(XmlDocument xd)
		{
			var xe = xd.CreateElement("WinJobLogs");
			xd.DocumentElement.AppendChild(xe);
			foreach (var job in EnumPrintJobs(""))
			{
				var j = (XmlElement)xe.AppendChild(xd.CreateElement("Job"));
				for (int i = 0; i < job.Count && i < aWinJobLogColumnName.Length; i++) j.SetAttribute(aWinJobLogColumnName[i], job[i]);
			}
		}
	}
}

namespace PSVCore.Installer { static class NamespaceMarker { } }
namespace PSVCore.ArcSupport { static class NamespaceMarker { } }
namespace PSVCore.Pq { static class NamespaceMarker { } }
namespace PSVCore.Monitor { static class NamespaceMarker { } }
namespace PSVCore.Botsai { static class NamespaceMarker { } }
namespace PSVCore.PsvWebApi { static class NamespaceMarker { } }
