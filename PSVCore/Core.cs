using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Xml;

namespace PSVCore
{
	/// <summary>
	/// Base of the agent's workers: a message event and a debug switch.
	/// </summary>
	public class PsvCoreBase
	{
		public delegate void wDelegate(string s);
		public delegate void NoArgDelegate();

		public event wDelegate wEvent;
		public bool bDebug;

		public void w(string s)
		{
			if (wEvent != null) wEvent(s);
		}

		public void wd(string s)
		{
			if (bDebug) w(s);
		}

		public void wError(Exception ex)
		{
			w("Error: " + ex.Message);
		}
	}

	/// <summary>
	/// Timestamped log file of a program, restarted when it grows past its size limit.
	/// </summary>
	public static class TraceUtil
	{
		public static string LogName;
		static string _file;
		static int _maxBytes;
		static readonly object _lock = new object();

		public static void EnableTrace(string file, int maxBytes)
		{
			_file = file;
			_maxBytes = maxBytes;
		}

		public static void LogMessage(string s)
		{
			if (_file == null) return;
			lock (_lock)
			{
				try
				{
					var fi = new FileInfo(_file);
					if (fi.Exists && fi.Length > _maxBytes) fi.Delete();
					File.AppendAllText(_file, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + (LogName != null ? " [" + LogName + "] " : " ") + s + "\r\n");
				}
				catch
				{
				}
			}
		}

		public static void LogError(Exception ex)
		{
			LogMessage("Error: " + ex.Message + "\r\n" + ex.StackTrace);
		}

		public static void TryLog(PsvCoreBase.NoArgDelegate code)
		{
			try
			{
				code();
			}
			catch (Exception ex)
			{
				LogError(ex);
			}
		}

		public static void InstanceLogTrace(string s)
		{
			LogMessage(s);
		}

		public static void InstanceLogTrace(Exception ex)
		{
			LogError(ex);
		}
	}

	public static class StringExtensions
	{
		public static string RemoveTrailing(this string s, char c)
		{
			return s.TrimEnd(c);
		}

		public static string Left(this string s, int length)
		{
			return s.Length <= length ? s : s.Substring(0, length);
		}
	}

	public static class DateTimeUtil
	{
		public static string NowDateTime()
		{
			return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
		}

		static long _lastName;

		/// <summary>
		/// The current time as a file name, unique within the process.
		/// </summary>
		public static string NowDateTimeName()
		{
			long ticks = DateTime.Now.Ticks, last;
			do
			{
				last = Interlocked.Read(ref _lastName);
				if (ticks <= last) ticks = last + 1;
			} while (Interlocked.CompareExchange(ref _lastName, ticks, last) != last);
			return new DateTime(ticks).ToString("yyyyMMdd_HHmmss_fffffff");
		}
	}

	/// <summary>
	/// Settings read once and kept until ClearCache.
	/// </summary>
	public abstract class CachedConfig
	{
		Dictionary<string, string> _values;
		protected readonly object _lock = new object();

		protected abstract Dictionary<string, string> Load();
		protected abstract void Store(Dictionary<string, string> values);

		public void ClearCache()
		{
			lock (_lock) _values = null;
		}

		protected string Get(string name)
		{
			lock (_lock)
			{
				if (_values == null) _values = Load();
				string v;
				return _values.TryGetValue(name, out v) ? v : null;
			}
		}

		protected void Set(string name, string value)
		{
			lock (_lock)
			{
				if (_values == null) _values = Load();
				_values[name] = value;
				Store(_values);
			}
		}
	}

	public static class XmlUtil
	{
		/// <summary>
		/// One tile per element of the document, its attributes as lines.
		/// </summary>
		public static string Xml2HtmlTiles(string xml)
		{
			var xd = new XmlDocument();
			xd.LoadXml(xml);
			var sb = new StringBuilder();
			foreach (XmlElement xe in xd.SelectNodes("//*"))
			{
				sb.Append("<div class='tile'><b>" + System.Net.WebUtility.HtmlEncode(xe.Name) + "</b>");
				foreach (XmlAttribute a in xe.Attributes)
					sb.Append("<br/>" + System.Net.WebUtility.HtmlEncode(a.Name) + ": " + System.Net.WebUtility.HtmlEncode(a.Value));
				sb.Append("</div>\r\n");
			}
			return sb.ToString();
		}
	}

	/// <summary>
	/// Calls onLine for each line added to a file while Enabled.
	/// </summary>
	public class LogFileWatcher
	{
		readonly string file;
		readonly PsvCoreBase.wDelegate onLine;
		Timer timer;
		long position;

		public LogFileWatcher(string file, PsvCoreBase.wDelegate onLine)
		{
			this.file = file;
			this.onLine = onLine;
		}

		public bool Enabled
		{
			get { return timer != null; }
			set
			{
				if (value == Enabled) return;
				if (value)
				{
					position = File.Exists(file) ? new FileInfo(file).Length : 0;
					timer = new Timer(_ => Poll(), null, 500, 500);
				}
				else
				{
					timer.Dispose();
					timer = null;
				}
			}
		}

		void Poll()
		{
			lock (this)
			{
				if (!File.Exists(file)) return;
				using (var fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
				{
					if (fs.Length < position) position = 0;
					fs.Seek(position, SeekOrigin.Begin);
					var text = new StreamReader(fs).ReadToEnd();
					int end = text.LastIndexOf('\n');
					if (end < 0) return;
					position += Encoding.UTF8.GetByteCount(text.Substring(0, end + 1));
					foreach (var line in text.Substring(0, end).Split('\n'))
						onLine(line.TrimEnd('\r'));
				}
			}
		}
	}

	/// <summary>
	/// The device variables the agent reads over PJL, and the requests built from them.
	/// </summary>
	public static class Assistant
	{
		public const string pjlStatisticInfo = "INFO OKISTATISTIC";
		public const string pjlStatisticSystem = "DINQUIRE OKISTATISTICSYSTEM";

		public class Var
		{
			public int key;
			public string pjl;
			public string title;
			public string oid;

			public Var(int key, string pjl, string title, string oid)
			{
				this.key = key;
				this.pjl = pjl;
				this.title = title;
				this.oid = oid;
			}
		}

		public static readonly IEnumerable<Var> VarList = new List<Var>
		{
			new Var(1, "ID", "Model", "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0"),
			new Var(194, "PRINTERSERIALNUMBER", "Serial Number", null),
			new Var(2640, "OKIDATETIME", "Date and Time", null),
			new Var(597, "OKIPAGECOUNT", "Page Count", "1.3.6.1.4.1.2001.1.1.1.1.100.1.1.1.3.1"),
			new Var(300, "_STATUS_CODES_", "Status Codes", null),
			new Var(301, "_STATUS_DISPLAY_", "Status Display", null),
		};

		/// <summary>
		/// The request for every variable: INFO for the model and the status markers, DINQUIRE for the rest.
		/// </summary>
		public static string AssistantPJLs()
		{
			return "@PJL INFO ID\r\n@PJL INFO OKISTATUS\r\n@PJL INFO STATUS\r\n" + PjlGetVars() + "@PJL " + pjlStatisticSystem + "\r\n";
		}

		public static string PjlGetVars()
		{
			return PjlVars.Request(PjlVars.Names("\r\n"), "\r\n");
		}
	}

	public static class PjlVars
	{
		public static string Names(string sep)
		{
			return string.Join(sep, Assistant.VarList.Where(v => v.key != 1 && !v.pjl.StartsWith("_")).Select(v => v.pjl));
		}

		public static string Request(string names, string sep)
		{
			var sb = new StringBuilder();
			foreach (var n in names.Split(new[] { sep }, StringSplitOptions.RemoveEmptyEntries))
				sb.Append("@PJL DINQUIRE " + n.Trim() + "\r\n");
			return sb.ToString();
		}
	}
}
