using System.Net;
using IISConfig;

namespace DirectoryServices
{
    /// <summary>
    /// A web site of a web server: its id, its description and the binding it answers on.
    /// </summary>
    public class WebSite
    {
        public WebSite(string id, string description, IPAddress ip, WebProtocol protocol, ushort port)
        {
            Id = id;
            Description = description;
            IP = ip;
            Protocol = protocol;
            Port = port;
        }

        public string Id { get; private set; }

        public string Description { get; private set; }

        public IPAddress IP { get; private set; }

        public WebProtocol Protocol { get; private set; }

        public ushort Port { get; private set; }
    }

    /// <summary>
    /// What the Configure Web Site worker thread is handed.
    /// </summary>
    public class ConfigWebSiteParameters
    {
        public IISWebSite site;
        public string virDir;
        public string targetDir;
        public WebAuthenticationType authType;
        public string dotNetVersionPrefix;
    }
}

namespace IISConfig
{
    /// <summary>
    /// A web site of IIS, read from the metabase.
    /// </summary>
    public class IISWebSite : DirectoryServices.WebSite
    {
        public IISWebSite(string siteId, string description, IPAddress ip, WebProtocol protocol, ushort port)
            : base(siteId, description, ip, protocol, port)
        {
        }
    }
}
