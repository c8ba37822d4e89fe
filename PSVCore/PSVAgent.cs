using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Reflection;
using System.Xml;

namespace PSVCore.PSVAgent
{
	/// <summary>
	/// The agent edition: its database is PostgreSQL, named by the DbConnectionString setting.
	/// </summary>
	public class PSVAgentEditionOption : EditionOption
	{
		protected override string ConnectionString
		{
			get { return PSVAgentConfig.Local.DbConnectionString; }
		}
	}

	public static class Features
	{
		/// <summary>
		/// True when the code is listed in the comma-separated Features setting.
		/// </summary>
		public static bool IsFeatureSupported(string code)
		{
			string features = PSVAgentConfig.Local.Features;
			if (string.IsNullOrEmpty(features)) return false;
			foreach (string f in features.Split(','))
				if (string.Compare(f.Trim(), code, true) == 0) return true;
			return false;
		}
	}

	public static class AgentDB
	{
		/// <summary>
		/// Creates the agent's tables and their missing columns.
		/// </summary>
		public static void CreateOrUpdateDb()
		{
			using (var db = EditionOption.NewPsvDatabase())
			{
				PSVCore.Printing.DirUserInfo.Table.CreateOrUpdate(db);
				PSVCore.Printing.PrintFilesDb.PrintFilesTable.CreateOrUpdate(db);
			}
		}
	}

	/// <summary>
	/// The agent's settings, kept in PSVAgentConfig.xml in the install folder (one element per setting),
	/// written at once by each setter.
	/// </summary>
	public class PSVAgentConfig : CachedConfig
	{
		static readonly PSVAgentConfig _local = new PSVAgentConfig();
		public static PSVAgentConfig Local { get { return _local; } }

		public string FilePath { get { return Path.Combine(InstallLocation, "PSVAgentConfig.xml"); } }

		protected override Dictionary<string, string> Load()
		{
			var d = new Dictionary<string, string>();
			if (File.Exists(FilePath))
			{
				var xd = new XmlDocument();
				xd.Load(FilePath);
				foreach (XmlNode n in xd.DocumentElement.ChildNodes)
					if (n is XmlElement) d[n.Name] = n.InnerText;
			}
			return d;
		}

		protected override void Store(Dictionary<string, string> values)
		{
			var xd = new XmlDocument();
			xd.LoadXml("<PSVAgentConfig/>");
			foreach (var kv in values)
				xd.DocumentElement.AppendChild(xd.CreateElement(kv.Key)).InnerText = kv.Value ?? "";
			xd.Save(FilePath);
		}

		bool B(string name) { return string.Compare(Get(name), "true", true) == 0; }
		void B(string name, bool value) { Set(name, value ? "true" : "false"); }
		uint U(string name, uint def) { uint u; return uint.TryParse(Get(name), out u) ? u : def; }
		string S(string name, string def) { return Get(name) ?? def; }

		public string InstallLocation
		{
			get
			{
				string s = ConfigurationManager.AppSettings["InstallLocation"];
				return !string.IsNullOrEmpty(s) ? s : AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
			}
		}

		public string DisplayVersion { get { return typeof(PSVAgentConfig).Assembly.GetName().Version.ToString(); } }

		public string DbConnectionString { get { return S("DbConnectionString", "Host=127.0.0.1;Username=psvagent;Password=psvagent;Database=psvagent"); } }
		public string LdapPath { get { return S("LdapPath", "LDAP://127.0.0.1"); } }

		public bool DEBUG { get { return B("DEBUG"); } }
		public bool NoJA { get { return B("NoJA"); } }
		public bool EnableDeviceLogs { get { return B("EnableDeviceLogs"); } set { B("EnableDeviceLogs", value); } }
		public bool EnableWindowsLogs { get { return B("EnableWindowsLogs"); } set { B("EnableWindowsLogs", value); } }
		public bool InterfaceEnableListenHttp { get { return B("InterfaceEnableListenHttp"); } set { B("InterfaceEnableListenHttp", value); } }
		public bool InterfaceSendJobLogs { get { return B("InterfaceSendJobLogs"); } set { B("InterfaceSendJobLogs", value); } }
		public bool InterfaceSendUsbStatus { get { return B("InterfaceSendUsbStatus"); } set { B("InterfaceSendUsbStatus", value); } }
		public bool SpAuth2Server { get { return B("SpAuth2Server"); } set { B("SpAuth2Server", value); } }
		public bool StatusWin32 { get { return B("StatusWin32"); } set { B("StatusWin32", value); } }

		public string Features { get { return S("Features", ""); } }
		public string ServerID { get { return S("ServerID", ""); } }
		public string InterfaceHttpListenUrl { get { return S("InterfaceHttpListenUrl", ""); } set { Set("InterfaceHttpListenUrl", value); } }
		public string InterfaceHttpPostUrl { get { return S("InterfaceHttpPostUrl", ""); } set { Set("InterfaceHttpPostUrl", value); } }
		public string InterfaceTcpAddress { get { return S("InterfaceTcpAddress", ""); } set { Set("InterfaceTcpAddress", value); } }
		public string JobLogsExcludeSNs { get { return S("JobLogsExcludeSNs", ""); } set { Set("JobLogsExcludeSNs", value); } }
		public string JobLogsFile { get { return S("JobLogsFile", ""); } set { Set("JobLogsFile", value); } }
		public string JobLogsModels { get { return S("JobLogsModels", ""); } set { Set("JobLogsModels", value); } }
		public string SP_Admins { get { return S("SP_Admins", ""); } set { Set("SP_Admins", value); } }
		public string ServerUrl { get { return S("ServerUrl", ""); } set { Set("ServerUrl", value); } }
		public string StatusLogFile { get { return S("StatusLogFile", ""); } set { Set("StatusLogFile", value); } }

		public int InterfaceTcpPort { get { return (int)U("InterfaceTcpPort", 0); } set { Set("InterfaceTcpPort", value.ToString()); } }
		public uint Interval { get { return U("Interval", 60); } set { Set("Interval", value.ToString()); } }
		public uint JobLogsIntervalSeconds { get { return U("JobLogsIntervalSeconds", 0); } set { Set("JobLogsIntervalSeconds", value.ToString()); } }
		public uint JobLogsSnmpSeconds { get { return U("JobLogsSnmpSeconds", 30); } }
		public uint SpKeepFiles { get { return U("SpKeepFiles", 24); } set { Set("SpKeepFiles", value.ToString()); } }
	}
}
