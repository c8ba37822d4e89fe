// Stand-in for the PrintSuperVision server that 015 sends agent data to and pulls users and print devices from,
// and for the receiver of its interface posts. An HTTP server on http://127.0.0.1:<port>/ that keeps what it
// receives in its data folder and answers from that folder:
//   any URL with ?mode=test          -> "OK"
//   POST AgentData.aspx              -> body (Base64 of gzip of the XML) decoded into agentdata/<n>.xml; answers
//                                       agent-response.xml (settings for the agent) or "<response/>"
//   GET  DirUsers.aspx?user=&since=  -> DirUsers.xml (DirUserInfo elements), only the named user when given
//   GET  PrintDevices.aspx           -> PrintDevices.xml (PrintDevice elements)
//   POST anything else               -> body kept in posts/<n>.txt, answers "OK"
// Usage: PsvServer.exe <port> <data folder>
using System;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;

namespace PsvServer
{
	static class Program
	{
		static string data;
		static int n;

		static void Main(string[] args)
		{
			data = args[1];
			Directory.CreateDirectory(Path.Combine(data, "agentdata"));
			Directory.CreateDirectory(Path.Combine(data, "posts"));
			var l = new HttpListener();
			l.Prefixes.Add("http://127.0.0.1:" + args[0] + "/");
			l.Start();
			Console.WriteLine("PSV server stand-in on 127.0.0.1:" + args[0] + ", data in " + data);
			while (true)
			{
				var c = l.GetContext();
				ThreadPool.QueueUserWorkItem(_ => Serve(c));
			}
		}

		static string Read(string name, string otherwise)
		{
			string f = Path.Combine(data, name);
			return File.Exists(f) ? File.ReadAllText(f) : otherwise;
		}

		static void Serve(HttpListenerContext c)
		{
			string answer;
			try
			{
				string body = new StreamReader(c.Request.InputStream, Encoding.UTF8).ReadToEnd();
				string page = Path.GetFileName(c.Request.Url.AbsolutePath).ToLower();
				int id = Interlocked.Increment(ref n);
				if (c.Request.QueryString["mode"] == "test")
					answer = "OK";
				else if (page == "agentdata.aspx")
				{
					using (var gz = new GZipStream(new MemoryStream(Convert.FromBase64String(body)), CompressionMode.Decompress))
						File.WriteAllText(Path.Combine(data, "agentdata", DateTime.Now.Ticks + "-" + id + ".xml"), new StreamReader(gz, Encoding.UTF8).ReadToEnd());
					answer = Read("agent-response.xml", "<response/>");
				}
				else if (page == "dirusers.aspx")
				{
					var xd = new XmlDocument();
					xd.LoadXml(Read("DirUsers.xml", "<DirUsers/>"));
					string user = c.Request.QueryString["user"];
					if (!string.IsNullOrEmpty(user))
						foreach (XmlElement xe in xd.DocumentElement.SelectNodes("DirUserInfo"))
							if (string.Compare(xe.GetAttribute("UserName"), user, true) != 0) xd.DocumentElement.RemoveChild(xe);
					answer = xd.OuterXml;
				}
				else if (page == "printdevices.aspx")
					answer = Read("PrintDevices.xml", "<PrintDevices/>");
				else
				{
					File.WriteAllText(Path.Combine(data, "posts", DateTime.Now.Ticks + "-" + id + ".txt"), c.Request.Url.PathAndQuery + "\n" + body);
					answer = "OK";
				}
			}
			catch (Exception ex)
			{
				c.Response.StatusCode = 500;
				answer = ex.Message;
			}
			byte[] b = Encoding.UTF8.GetBytes(answer);
			c.Response.ContentLength64 = b.Length;
			c.Response.OutputStream.Write(b, 0, b.Length);
			c.Response.Close();
		}
	}
}
