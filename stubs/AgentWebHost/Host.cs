// Stand-in for IIS as the host of 001_AgentWeb's pages (Debian's xsp4 does not start on Mono 6.8): serves an
// ASP.NET site folder through Mono's System.Web on http://127.0.0.1:<port>/, "/" being default.aspx.
// Usage: MONO_IOMAP=all mono AgentWebHost.exe <site folder> [port, default 8080]
// Identity (registered in the site's web.config) stands in for IIS's Windows authentication.
using System;
using System.IO;
using System.Net;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace AgentWebHost
{
    public class Host : MarshalByRefObject
    {
        static void Main(string[] args)
        {
            string site = Path.GetFullPath(args[0]);
            string prefix = "http://127.0.0.1:" + (args.Length > 1 ? args[1] : "8080") + "/";
            // ASP.NET makes this class in the site's own domain, which loads it from the site's bin folder.
            File.Copy(typeof(Host).Assembly.Location, Path.Combine(site, "bin", "AgentWebHost.exe"), true);
            var host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", site);
            host.Listen(prefix);
            Console.WriteLine("Serving " + site + " on " + prefix);
            Thread.Sleep(Timeout.Infinite);
        }

        public void Listen(string prefix)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add(prefix);
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    HttpListenerContext context = listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => HttpRuntime.ProcessRequest(new Request(context)));
                }
            }).Start();
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }

    /// <summary>IIS's Windows authentication: a request with a Basic user (DOMAIN\user; its password was Windows' to
    /// check) gives the pages that identity; one without stays anonymous.</summary>
    public class Identity : IHttpModule
    {
        public void Init(HttpApplication app)
        {
            app.AuthenticateRequest += (sender, e) =>
            {
                string auth = app.Request.Headers["Authorization"];
                if (auth != null && auth.StartsWith("Basic "))
                    app.Context.User = new GenericPrincipal(new GenericIdentity(
                        Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6))).Split(':')[0], "Negotiate"), new string[0]);
            };
        }

        public void Dispose() { }
    }

    /// <summary>One request: verb, headers and body in, status, headers and body out.</summary>
    class Request : SimpleWorkerRequest
    {
        readonly HttpListenerContext context;

        public Request(HttpListenerContext context)
            : base(Page(context.Request.Url.AbsolutePath), context.Request.Url.Query.TrimStart('?'), TextWriter.Null)
        {
            this.context = context;
        }

        static string Page(string path)
        {
            path = Uri.UnescapeDataString(path.TrimStart('/'));
            return path == "" ? "default.aspx" : path;
        }

        public override string GetHttpVerbName() { return context.Request.HttpMethod; }
        public override string GetKnownRequestHeader(int index) { return context.Request.Headers[GetKnownRequestHeaderName(index)]; }
        public override string GetUnknownRequestHeader(string name) { return context.Request.Headers[name]; }
        public override string GetRemoteAddress() { return context.Request.RemoteEndPoint.Address.ToString(); }
        public override int GetLocalPort() { return context.Request.LocalEndPoint.Port; }
        public override bool IsEntireEntityBodyIsPreloaded() { return false; }
        public override int ReadEntityBody(byte[] buffer, int size) { return context.Request.InputStream.Read(buffer, 0, size); }

        public override void SendStatus(int statusCode, string statusDescription)
        {
            context.Response.StatusCode = statusCode;
            context.Response.StatusDescription = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            // The listener writes the length and framing itself.
            if (name == "Content-Type")
                context.Response.ContentType = value;
            else if (name != "Content-Length" && name != "Transfer-Encoding" && name != "Connection" && name != "Keep-Alive")
                context.Response.AppendHeader(name, value);
        }

        public override void SendResponseFromMemory(byte[] data, int length)
        {
            context.Response.OutputStream.Write(data, 0, length);
        }

        public override void EndOfRequest()
        {
            context.Response.Close();
        }
    }
}
