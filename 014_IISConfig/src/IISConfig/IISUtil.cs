using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Linq;
using System.ServiceProcess;
using System.Xml;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Net;

namespace IISConfig
{
    /// <summary>
    /// A class containing methods that can be used to manage and configure settings for combinations
    /// IIS, ASP.NET And Dot Net 2.0.
    /// </summary>
    internal class IISUtil
    {
        static string W3SvcName = "W3SVC";

        /// <summary>
        /// Bit values written to metabase properties: the access flags go into AccessFlags and the
        /// auth flags into AuthFlags, so the value 1 means different things depending on the
        /// property. For example, read plus script is 0x201, and NT plus anonymous is 5.
        /// </summary>
        private static class MetabaseFlags
        {
            public const int MD_ACCESS_READ = 0x00000001;
            public const int MD_ACCESS_WRITE = 0x00000002;
            public const int MD_ACCESS_SCRIPT = 0x00000200;
            public const int MD_AUTH_ANONYMOUS = 0x00000001;
            public const int MD_AUTH_NT = 0x00000004;
        }

        #region Virtual Dir Management

        /// <summary>
        /// Empty site or directory names return false without touching the metabase. Any failure
        /// from DirectoryEntry.Exists, such as an unreachable server, is also reported as false, so
        /// callers cannot tell a missing directory from an unreadable one.
        /// </summary>
        public static bool WebVirDirExists(string serverName, string siteId, string virDirName)
        {
            bool exists;
            if ((string.IsNullOrEmpty(siteId)) || (string.IsNullOrEmpty(virDirName)))
                return false;

            try 
            {
                exists = DirectoryEntry.Exists("IIS://" + serverName + "/" + W3SvcName + "/" + siteId + "/ROOT/" + virDirName);
            }
            catch
            {
                exists = false;
            }

            return exists;
        }

        /// <summary>
        /// Gets a collection of web sites that are configured for a machine
        /// </summary>
        public static System.Collections.Generic.IEnumerable<IISWebSite> GetWebSites(string ServerName)
        {
            // Only children whose schema class is IIsWebServer are treated as sites. Sites that
            // GetWebSite cannot read come back as null and are left out without notice, so the
            // list can be shorter than the number of configured sites.
            var list = new List<IISWebSite>();

            using (var de = new DirectoryEntry("IIS://" + ServerName + "/w3svc"))
            {
                foreach (DirectoryEntry dirEntry in de.Children)
                {
                    try
                    {
                        if (dirEntry.SchemaClassName == "IIsWebServer")
                        {
                            var site = GetWebSite(ServerName, dirEntry);
                            if (site != null)
                            {
                                list.Add(site);
                            }
                        }
                    }
                    finally
                    {
                        // Each child entry is closed in finally, so its handle is released even
                        // when reading it throws and the exception leaves the loop.
                        dirEntry.Close();
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Builds one IISWebSite from a site node; any exception while reading properties or
        /// parsing the binding yields null instead of propagating.
        /// </summary>
        private static IISWebSite GetWebSite(string ServerName, DirectoryEntry siteEntry)
        {
            try
            {
                var siteId = siteEntry.Name;

                var description = siteEntry.Properties["ServerComment"];
                if (description == null)
                    return null;

                // A site without a ServerComment value makes ToString throw, so that site is
                // dropped through the catch.
                var descVal = description.Value.ToString();

                // The protocol decides which binding list is read. A site counts as HTTPS only
                // when SSL is both configured and required on its ROOT; otherwise its plain
                // ServerBindings are used, even if SSL is available.
                var protocol = IsSSLRequiredForWebSite(ServerName, siteEntry) ? WebProtocol.HTTPS : WebProtocol.HTTP;

                var ip = IPAddress.Loopback;

                var bindingsKey = protocol == WebProtocol.HTTPS ? "SecureBindings" : "ServerBindings";

                var binding = siteEntry.Properties[bindingsKey];
                if (binding == null)
                    return null;

                // Bindings have the form IP:port:host, so ":8080:" splits into "", "8080", "",
                // giving port 8080. Fewer than two parts means there is no port, and the site is
                // skipped. A non-numeric or out-of-range port makes ushort.Parse throw, which the
                // catch turns into null.
                string[] bindingParts = binding.Value.ToString().Split(':');
                if (bindingParts.Length < 2)
                    return null;

                var port = ushort.Parse(bindingParts[1]);
                
                // HTTPS sites keep the loopback address. For HTTP the first field is parsed, and
                // IPAddress.TryParse sets ip to null when it fails, as it does for the empty first
                // field of ":80:", so the site is then built with a null address.
                if (protocol != WebProtocol.HTTPS)
                {
                    IPAddress.TryParse(bindingParts[0], out ip);
                }

                return new IISWebSite(siteId, descVal, ip, protocol, port);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns a display string instead of throwing: any exception, including the appcmd lookup
        /// not finding the site, becomes "Error Getting Site Status".
        /// </summary>
        public static string GetWebSiteStatus(string ServerName, string siteId)
        {
            string status = string.Empty;
            int siteStatus;

            try
            {
                // On Windows major version 6 or later the status comes from appcmd.exe instead of
                // the metabase Status property.
                if (Environment.OSVersion.Version.Major >= 6 && W3SvcName == "W3SVC")
                {
                    return GetIIS7WebSiteStatus(siteId);
                }

                using (DirectoryEntry de = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteId))
                {
                    // InvokeGet returns the status code boxed; the switch maps codes 1 to 7 to
                    // names and gives "Unknown" for anything else.
                    siteStatus = (int)de.InvokeGet("Status");
                }

                switch (siteStatus)
                {
                    case 1:
                        status = "Starting";
                        break;
                    case 2:
                        status = "Running";
                        break;
                    case 3:
                        status = "Stopping";
                        break;
                    case 4:
                        status = "Stopped";
                        break;
                    case 5:
                        status = "Pausing";
                        break;
                    case 6:
                        status = "Paused";
                        break;
                    case 7:
                        status = "Continuing";
                        break;
                    default:
                        status = "Unknown";
                        break;
                }
            }
            catch (Exception)
            {
                status = "Error Getting Site Status";
            }

            return status;
        }

        /// <summary>
        /// This method is needed because WMI is not installed by default on Server 2008 R2 (according to Microsoft http://support.microsoft.com/kb/980512).
        /// Because of this, getting the site status using the DirectoryEntry above will fail.
        /// </summary>
        //es-mx: soporte extra para IIS7
        public static string GetIIS7WebSiteStatus(string siteID)
        {
            // Runs appcmd.exe from the system InetSrv folder with no window and captured output,
            // and waits at most five seconds before reading its XML.
            var proc = new Process();
            proc.StartInfo.CreateNoWindow = true;
            proc.StartInfo.UseShellExecute = false;
            proc.StartInfo.RedirectStandardOutput = true;
            proc.StartInfo.FileName = Environment.GetEnvironmentVariable("WINDIR") + @"\System32\InetSrv\appcmd.exe";
            proc.StartInfo.Arguments = "list sites /xml";
            proc.Start();
            proc.WaitForExit(5000);

            var siteDoc = new XmlDocument();
            // With no resolver, loading the tool's output does not fetch external DTDs or
            // entities.
            siteDoc.XmlResolver = null;
            siteDoc.Load(proc.StandardOutput);

            // Each SITE element carries SITE.ID and state attributes, and the first one whose ID
            // equals siteID decides the result. "Started" maps to "Running"; any other state, for
            // example "Stopped", gives "Service Running, Site Stopped". If no site matches, the
            // method throws, and GetWebSiteStatus reports that as its error string.
            XmlNodeList siteNodes = siteDoc.SelectNodes("//SITE");
            foreach (XmlElement siteElement in siteNodes)
            {
                if (siteElement.Attributes["SITE.ID"].Value == siteID)
                {
                    return siteElement.Attributes["state"].Value == "Started" ? "Running" : "Service Running, Site " + siteElement.Attributes["state"].Value;
                }
            }
            throw new System.ApplicationException("Unable to retrieve site status using appcmd.exe");
        }

        public static void StartWebSite(string ServerName, string siteId)
        {
            // The installed check runs first, and the || skips the running check when it fails, so
            // the running check is only made for a service that exists.
            try
            {
                // Bug 1558304 - before starting IIS, check if the service is installed and started
                if ((!OtherUtil.ServiceIsInstalled(W3SvcName)) || (!OtherUtil.ServiceIsRunning(W3SvcName)))
                {
                    throw new System.InvalidOperationException("The site cannot be started because the IIS \"" + W3SvcName + "\" service is not installed or is not running.");
                }

                using (DirectoryEntry de = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteId))
                {
                    // Start is called through ADSI's late-bound Invoke, which wraps errors raised
                    // by the metabase in a reflection exception, hence the unwrapping below.
                    de.Invoke("Start", new object[] { });
                }
            }
            catch (Exception e)
            {
                // Rethrows the inner exception when there is one, so callers see the underlying
                // IIS or COM error instead of the invocation wrapper; the service check's
                // InvalidOperationException has no inner exception and is rethrown as is.
                if (e.InnerException != null)
                {
                    throw e.InnerException;
                }
                else
                {
                    throw e;
                }
            }
        }

        /// <summary>
        /// SSL required for a site if SSL is enabled, and require is checked
        /// </summary>
        static bool IsSSLRequiredForWebSite(string ServerName, DirectoryEntry siteEntry)
        {
            bool sslRequired;
            try
            {

                sslRequired = false;

                // The requirement is checked only after IsSSLEnabledForWebSite finds a certificate
                // store name, and the flag itself is read from the site's ROOT node, not from the
                // site node.
                if (IsSSLEnabledForWebSite(siteEntry))
                {
                    using (DirectoryEntry subEntry = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteEntry.Name + "/ROOT"))
                    {
                        int accessSSLFlags = Convert.ToInt32(subEntry.Properties["AccessSSLFlags"].Value);
                        // Tests the bit with value 8: flags 9 give 9 & 8 = 8, so SSL is required,
                        // while flags 1 give 0. A missing value converts to 0, and any exception
                        // returns false, so the site is then treated as HTTP.
                        if (((accessSSLFlags) & 8) > 0)
                        {
                            sslRequired = true;
                        }
                    }
                }

                return sslRequired;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// SSL is enabled if the "SSLStoreName" property exists and is not empty
        /// </summary>
        static bool IsSSLEnabledForWebSite(DirectoryEntry siteEntry)
        {
            try
            {
                // A missing value makes ToString throw, which the catch turns into false; a store
                // name made only of whitespace also counts as not enabled.
                return (siteEntry.Properties["SSLStoreName"].Value.ToString().Trim().Length > 0);
            }
            catch
            {
                return false;
            }
        }


        /// <summary>
        /// Deletes a given virtual directory from a website in IIS
        /// </summary>
        public static void DeleteWebVirDir(string ServerName, string siteID, string virDirName)
        {
            DirectoryEntry root;
            DirectoryEntry virDir;

            // Find throws when no IISWebVirtualDir of that name exists, so deleting a directory
            // that is not there raises an exception instead of doing nothing. CommitChanges on the
            // parent persists the removal.
            root = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteID + "/ROOT");
            virDir = root.Children.Find(virDirName, "IISWebVirtualDir");
            root.Children.Remove(virDir);
            root.CommitChanges();
            root.Close();
        }

        static public void SaveWebVirDir(string ServerName, string siteID, string virDirName, string targetDirectory, WebAuthenticationType authType, bool configureAppPoolAsNet40)
        {
            // Existence is recorded before GetChildEntry can create the entry, because it later
            // decides whether AppCreate runs and whether a separate application pool is set up;
            // checked after the save, it would report the new directory as existing.
            bool virDirDidNotExistBeforeSave = !WebVirDirExists(ServerName, siteID, virDirName);

            DirectoryEntry root;
            DirectoryEntry subEntry;
            DirectoryEntry virDir;
            using (root = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteID + "/ROOT"))
            {
                // add a virtual directory under the root site
                using (subEntry = GetChildEntry(root, virDirName, "IISWebVirtualDir"))
                {
                    // Sets read plus script (0x201) and puts the physical path into the first slot
                    // of Path.
                    subEntry.Properties["AccessFlags"][0] = MetabaseFlags.MD_ACCESS_READ | MetabaseFlags.MD_ACCESS_SCRIPT;
                    subEntry.Properties["Path"].Insert(0, targetDirectory);
                    subEntry.CommitChanges();
                    root.CommitChanges();

                    // make it an application
                    if (virDirDidNotExistBeforeSave)
                    {
                        // AppCreate with true makes the directory an in-process application. It
                        // runs only for directories that did not exist before, so saving an
                        // existing one again leaves its application settings alone.
                        subEntry.Invoke("AppCreate", new object[] { true });
                    }
                }
            }

            // change authentication
            try
            {
                // Reopened by its full path after the earlier entries are disposed. Windows
                // authentication sets AuthFlags to 4 (NT only); any other type gives 4 | 1 = 5,
                // which is NT plus anonymous. Failures are rethrown wrapped, with the directory
                // name in the message.
                using (virDir = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteID + "/ROOT/" + virDirName))
                {

                    virDir.Properties["AuthFlags"].Value = authType == WebAuthenticationType.WindowsAuthentication ? MetabaseFlags.MD_AUTH_NT : MetabaseFlags.MD_AUTH_NT | MetabaseFlags.MD_AUTH_ANONYMOUS;
                    virDir.CommitChanges();
                }
            }
            catch (Exception ex)
            {
                throw new System.ApplicationException("Unable to set virtual directory '" + virDirName + "' authentication type to Windows Authentication.", ex);
            }

            // bug 1579094 - for Vista and greater (IIS7), make sure new virtual directory has it's own app pool properly configured
            if (virDirDidNotExistBeforeSave && Environment.OSVersion.Version.Major >= 6)
            {
                // On Windows 6 and later a new directory gets a pool named after it, for example
                // "Reports" becomes "ReportsAppPool", created by the batch file that
                // ConfigureAppPool picks for the requested .NET version.
                string appPoolName = virDirName + "AppPool";
                ConfigureAppPool(appPoolName, virDirName, configureAppPoolAsNet40);
            }
        }

        /// <summary>
        /// Returns the existing child when Find succeeds. Find throws when the child is absent, and
        /// the catch then adds a new child, which exists in the metabase only after the caller
        /// commits it. Any Find failure, not only a missing entry, leads to an Add.
        /// </summary>
        static DirectoryEntry GetChildEntry(DirectoryEntry parent, string name, string schemaClassName)
        {
            try
            {
                return parent.Children.Find(name, schemaClassName);
            }
            catch
            {
                return parent.Children.Add(name, schemaClassName);
            }
        }

        #endregion

        #region 2.0

        /// <summary>
        /// Determines if a virtual directory has ASP.Net script mapping for the given .NET version
        /// </summary>
        public static bool IsAspNetRegisteredWithVirDir(string ServerName, string siteId, string virDirName, string dotNetVersionPrefix)
        {
            // Matches only script maps that start with ".aspx" and contain "v" plus the prefix;
            // for example
            // ".aspx,C:\Windows\Microsoft.NET\Framework\v2.0.50727\aspnet_isapi.dll,..." matches
            // prefix "2.0". The test is a substring search, so prefix "2" would also match that
            // path.
            using (DirectoryEntry siteEntry = new DirectoryEntry("IIS://" + ServerName + "/" + W3SvcName + "/" + siteId + "/ROOT/" + virDirName))
            {
                foreach (string script in siteEntry.Properties["ScriptMaps"])
                {
                    if (script.StartsWith(".aspx") && script.IndexOf("v" + dotNetVersionPrefix) != -1)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Execute aspnet_regiis.exe to register ASP.NET with IIS
        /// </summary>
        /// <param name="dotNetVersionPrefix">.NET TargetFramework version prefix, e.g. '2.0' or '4.0'</param>
        public static void RegisterAspNetWithIIS(string dotNetVersionPrefix)
        {
            // GetDotNetDirectory returns an empty string when it finds neither the install root
            // nor a matching v-prefixed folder, and that is turned into an exception before any
            // process starts.
            string dotNetDirectory = OtherUtil.GetDotNetDirectory(dotNetVersionPrefix);

            if (String.IsNullOrEmpty(dotNetDirectory))
                throw new System.ApplicationException("Unable to locate the .NET installation folder.  The .NET Framework must be installed and configured properly.");
            
            using (Process p = new Process())
            {
                p.StartInfo.FileName = dotNetDirectory + @"\aspnet_regiis.exe";
                p.StartInfo.Arguments = "-ir -enable";
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                // Blocks until aspnet_regiis exits, with no timeout.
                p.Start();
                p.WaitForExit();
            }
        }

        /// <summary>
        /// Execute aspnet_regiis.exe to register ASP.NET with a virtual directory
        /// </summary>
        /// <param name="dotNetVersionPrefix">.NET TargetFramework version prefix, e.g. '2.0' or '4.0'</param>
        public static void RegisterAspNetWithVirDir(string siteId, string virDirName, string dotNetVersionPrefix)
        {
            string dotNetDirectory = OtherUtil.GetDotNetDirectory(dotNetVersionPrefix);

            if (String.IsNullOrEmpty(dotNetDirectory))
                throw new System.ApplicationException("Unable to locate the .NET installation folder.  The .NET Framework must be installed and configured properly.");

            using (Process p = new Process())
            {
                p.StartInfo.FileName = dotNetDirectory + @"\aspnet_regiis.exe";
                p.StartInfo.Arguments = "-s \"" + (W3SvcName + "/" + siteId + "/ROOT/" + virDirName).Replace("\"", "") + "\"";
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                p.Start();
                p.WaitForExit();
            }
        }

        #endregion 2.0

        #region options

        /// <summary>
        /// Null options means there is nothing to do. Keys other than the two checked below are
        /// ignored, and each value is a list of paths under the virtual directory.
        /// </summary>
        public static void SetWebPermissions(string siteId, string virDir, WebAuthenticationType authType,
                    Dictionary<string, List<string>> options)
        {
            if (options == null)
                return;

            // anonymous access to specified web paths
            // only needed with Windows authentication, where anonymous access is otherwise turned off
            if (authType == WebAuthenticationType.WindowsAuthentication && (options.ContainsKey("WebPathsForAnonymousAccess")))
            {
                // Anonymous exceptions are added only under Windows authentication, because for
                // any other type SaveWebVirDir already allows anonymous access to the whole
                // directory.
                GrantWebPathsAnonymousAccess(siteId, virDir, options["WebPathsForAnonymousAccess"]);
            }
            // grant web read access to specified web paths
            if (options.ContainsKey("WebFoldersForReadAccess"))
            {
                GrantWebFoldersReadAccess(siteId, virDir, options["WebFoldersForReadAccess"]);
            }
        }

        /// <summary>
        /// The path always targets localhost, whatever server the directory was saved on; each web
        /// path is handled as a file entry under the virtual directory.
        /// </summary>
        private static void GrantWebPathsAnonymousAccess(string siteId, string virDir, IEnumerable<string> webPaths)
        {
            foreach (var webPath in webPaths)
            {
                SetAnonymousAccessForWebFile("IIS://localhost/W3SVC/" + siteId + "/ROOT/" + virDir, webPath);
            }
            
        }

        private static void GrantWebFoldersReadAccess(string siteId, string virDir, IEnumerable<string> webFolders)
        {
            foreach (string value in webFolders)
            {
                SetReadOnlyForWebDir("IIS://localhost/W3SVC/" + siteId + "/ROOT/" + virDir, value);
            }
        }

        /// <summary>
        /// Enable anonymous access for given web file
        /// </summary>
        static void SetAnonymousAccessForWebFile(string relativePath, string webFileName)
        {
            DirectoryEntry folder = null;
            // Tries the existing entry first. Setting or committing on a path with no metabase
            // node throws, and the catch then creates an IIsWebFile child under the parent,
            // commits it so the node exists, and only then sets and commits AuthFlags (NT plus
            // anonymous, 5).
            try
            {
                folder = new DirectoryEntry(relativePath + "/" + webFileName);
                folder.Properties["AuthFlags"].Value = MetabaseFlags.MD_AUTH_NT | MetabaseFlags.MD_AUTH_ANONYMOUS;
                folder.CommitChanges();
            }
            catch
            {
                folder = new DirectoryEntry(relativePath);
                folder = folder.Children.Add(webFileName, "IIsWebFile");
                folder.CommitChanges();
                folder.Properties["AuthFlags"].Value = MetabaseFlags.MD_AUTH_NT | MetabaseFlags.MD_AUTH_ANONYMOUS;
                folder.CommitChanges();
            }
            finally
            {
                // Closes whichever entry was assigned last; an exception thrown inside the catch
                // block still propagates after this runs.
                if (folder != null)
                {
                    folder.Close();
                }
            }

        }

        /// <summary>
        /// Set read only access for given web folder
        /// </summary>
        static void SetReadOnlyForWebDir(string relativeParentPath, string webDir)
        {
            // create virtual directory if doesn't exist
            using (DirectoryEntry parentFolder = new DirectoryEntry(relativeParentPath))
            {
                // The first pass only makes sure an IIsWebDirectory node exists and commits a
                // newly added one. The second pass reopens it by path and sets AccessFlags to read
                // only (1), which replaces any script or write bits instead of adding to them.
                using (DirectoryEntry folder = GetChildEntry(parentFolder, webDir, "IIsWebDirectory"))
                {
                    folder.CommitChanges();
                }
            }

            // set read only permissions
            using (DirectoryEntry folder = new DirectoryEntry(relativeParentPath + "/" + webDir))
            {
                folder.Properties["AccessFlags"][0] = MetabaseFlags.MD_ACCESS_READ;
                folder.CommitChanges();
            }
        }

        #endregion options

        #region win auth

        /// <summary>
        /// Indicates whether IIS 7.0+ supports windows authentication
        /// </summary>
        public static bool IsWindowsAuthSupported()
        {
            bool isWinAuthSupported = false;
            // Before Windows 6 the answer is yes; from version 6 on it depends on the product
            // edition, and only Home Premium is excluded.
            if (Environment.OSVersion.Version.Major < 6)
            {
                // all IIS 6.0+ versions support windows auth
                isWinAuthSupported = true;
            }
            else
            {
                // IIS 7.0+ versions support win auth as long as the OS is not "Windows 7 Home Premium"
                isWinAuthSupported = IIS7UtilIsWindowsAuthSupported();
            }

            return isWinAuthSupported;

        }


        /// <summary>
        /// Values reported by GetProductInfo; this class compares only Home Premium, Home Basic and
        /// its N variant, Home Server and Starter.
        /// </summary>
        internal enum ProductEdition : uint
        {
            PRODUCT_BUSINESS = 0x00000006,
            PRODUCT_BUSINESS_N = 0x00000010,
            PRODUCT_CLUSTER_SERVER = 0x00000012,
            PRODUCT_DATACENTER_SERVER = 0x00000008,
            PRODUCT_DATACENTER_SERVER_CORE = 0x0000000C,
            PRODUCT_ENTERPRISE = 0x00000004,
            PRODUCT_ENTERPRISE_SERVER = 0x0000000A,
            PRODUCT_ENTERPRISE_SERVER_CORE = 0x0000000E,
            PRODUCT_ENTERPRISE_SERVER_IA64 = 0x0000000F,
            PRODUCT_HOME_BASIC = 0x00000002,
            PRODUCT_HOME_BASIC_N = 0x00000005,
            PRODUCT_HOME_PREMIUM = 0x00000003,
            PRODUCT_HOME_SERVER = 0x00000013,
            PRODUCT_SERVER_FOR_SMALLBUSINESS = 0x00000018,
            PRODUCT_SMALLBUSINESS_SERVER = 0x00000009,
            PRODUCT_SMALLBUSINESS_SERVER_PREMIUM = 0x00000019,
            PRODUCT_STANDARD_SERVER = 0x00000007,
            PRODUCT_STANDARD_SERVER_CORE = 0x0000000D,
            PRODUCT_STARTER = 0x0000000B,
            PRODUCT_STORAGE_ENTERPRISE_SERVER = 0x00000017,
            PRODUCT_STORAGE_EXPRESS_SERVER = 0x00000014,
            PRODUCT_STORAGE_STANDARD_SERVER = 0x00000015,
            PRODUCT_STORAGE_WORKGROUP_SERVER = 0x00000016,
            PRODUCT_UNDEFINED = 0x00000000,
            PRODUCT_ULTIMATE = 0x00000001,
            PRODUCT_WEB_SERVER = 0x00000011
        }

        /// <summary>
        /// Kernel32 call that writes the Windows product type into edition for the given OS and
        /// service pack version numbers.
        /// </summary>
        [DllImport("Kernel32.dll")]
        internal static extern bool GetProductInfo(
                int osMajorVersion,
                int osMinorVersion,
                int spMajorVersion,
                int spMinorVersion,
                out ProductEdition edition);

        public static bool IIS7UtilIsWindowsAuthSupported()
        {
            // Any edition except Home Premium counts as supporting Windows authentication,
            // including PRODUCT_UNDEFINED.
            return GetProductEdition() != IISUtil.ProductEdition.PRODUCT_HOME_PREMIUM;
        }

        /// <summary>
        /// Create application pool using .bat file.
        /// </summary>
        public static void ConfigureAppPool(string appPoolName, string virDirName, bool useDotNet40)
        {
            // Runs one of two batch files from the application's base directory, chosen by
            // useDotNet40, passes the pool name and directory name as space-separated arguments,
            // and waits for it with no timeout.
            using (Process p = new Process())
            {
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                string filename = useDotNet40 ? "CreateAppPool_DotNet40.bat" : "CreateAppPool_DotNet20.bat";
                p.StartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory + filename;
                p.StartInfo.Arguments = appPoolName + " " + virDirName;
                p.Start();
                p.WaitForExit();
            }
        }

        static ProductEdition GetProductEdition()
        {
            ProductEdition edition;
            // Passes version 6.0 with no service pack instead of the running OS's own numbers, and
            // returns whatever edition the call wrote to the out parameter.
            GetProductInfo(6, 0, 0, 0, out edition);
            return edition;
        }

        #region already used

        /// <summary>
        /// Requires:
        /// - version Vista or greater
        /// - Home Basic, Home Server and Starter editions cannot be used
        ///
        /// This method is relevant only to IIS 7.0 as it does not check for IIS 6.0 server roles
        /// </summary>
        public static bool IsValidOSEdition()
        {
            var version = Environment.OSVersion;

            // this will check for Vista or 2008 or greater
            if (version.Version.Major < 6)
            {
                return false;
            }

            // Editions in the list below are rejected; every other value, including
            // PRODUCT_UNDEFINED and unlisted ones, is accepted.
            var edition = GetProductEdition();

            switch (edition)
            {
                case ProductEdition.PRODUCT_HOME_BASIC:
                case ProductEdition.PRODUCT_HOME_BASIC_N:
                case ProductEdition.PRODUCT_HOME_SERVER:
                case ProductEdition.PRODUCT_STARTER:
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Both the InetStp key and the W3SVC service key must exist, and InetStp must hold a
        /// MajorVersion value, whatever its content.
        /// </summary>
        public static bool IsIISInstalled()
        {
            // look for IIS main key directory (exists on all OSs)
            if (!OtherUtil.DoesHKLMRegistryKeyExist(@"SOFTWARE\MICROSOFT\InetStp")
                || !OtherUtil.DoesHKLMRegistryKeyExist(@"SYSTEM\CurrentControlSet\Services\W3SVC")
                )
            {
                return false;
            }

            // verify IIS installation
            if (null == OtherUtil.GetHKLMValue(@"SOFTWARE\MICROSOFT\InetStp", "MajorVersion"))
            {
                return false;
            }
            return true;
        }

        public static bool CanConfigureIIS
        {
            get
            {
                // The major-version test repeats the one inside IsValidOSEdition, so this property
                // gives the same result as IsValidOSEdition().
                return ((Environment.OSVersion.Version.Major >= 6) && IsValidOSEdition());
            }
        }

        public static bool IsIISConfigured()
        {
            bool isIISConfigured = false;
            // Before Windows 6 only the three feature values in HasIIS6 are checked. Later
            // versions also require the service and ASP.NET, and Windows authentication where the
            // edition supports it.
            if (Environment.OSVersion.Version.Major < 6)
            {
                // IIS 6.0 detected
                isIISConfigured = IISUtil.HasIIS6();
            }
            else
            {
                // IIS 7.0+ detected
                isIISConfigured = IISUtil.IsIIS7Configured;
            }

            return isIISConfigured;
        }

        /// <summary>
        /// A feature counts as enabled when its value exists under Components in either the native
        /// or the Wow6432Node branch. The value's content is not examined, so a value of 0 still
        /// counts.
        /// </summary>
        public static bool IsIISFeatureEnabled(string featureName)
        {
            // look in 32 and 64 bit registry branches for IIS Features enabled in IIS7/
            // WARNING this requires the registry redirector key does not get disabled!
            bool isEnabled = (null != OtherUtil.GetHKLMValue(@"SOFTWARE\Microsoft\InetStp\Components", featureName));
            if (!isEnabled)
            {
                isEnabled = (null != OtherUtil.GetHKLMValue(@"SOFTWARE\Wow6432Node\Microsoft\InetStp\Components", featureName));
            }
            return isEnabled;
        }

        public static bool HasIIS6()
        {
            // Used to detect IIS 6 on older systems, and also required by IsIIS7Configured on
            // Windows 6 and later.
            return (IsIISFeatureEnabled("Metabase") && IsIISFeatureEnabled("LegacyScripts")
                    && IsIISFeatureEnabled("WMICompatibility"));
        }

        #endregion

        public static bool IsIIS7Configured
        {
            get
            {
                // Windows authentication is required only where IsWindowsAuthSupported says the
                // edition can have it; on Home Premium, for example, the last clause is true
                // without the feature.
                return HasIIS7 && HasAspNet && HasIIS6()
                    && (!IsWindowsAuthSupported() || HasWindowsAuthentication);
            }
        }

        public static bool HasIIS7
        {
            get
            {
                try
                {
                    // Reading Status forces a lookup of the service, and a missing service throws
                    // InvalidOperationException, which gives false. Other exceptions propagate to
                    // the caller.
                    using (var serviceController = new ServiceController())
                    {
                        serviceController.ServiceName = W3SvcName;
                        // This will throw an InvalidOperationException if IIS7 Service doesn't exist
                        var retValue = serviceController.Status;
                        serviceController.Close();
                        return true;
                    }
                }
                catch (InvalidOperationException)
                {
                    return false;
                }
            }
        }

        public static bool HasAspNet
        {
            get
            {
                bool hasAspNet = IsIISFeatureEnabled("ASPNET") || IsIISFeatureEnabled("ASPNET45");
                // On Windows 6.x server or domain controller products, the extensibility features
                // must also be present: ASPNET needs NetFxExtensibility and ASPNET45 needs
                // NetFxExtensibility45, each checked only if its ASP.NET feature is there. For
                // example, ASPNET present without NetFxExtensibility gives false even when
                // ASPNET45 is fully set up. Workstations and other major versions skip these
                // checks.
                if (hasAspNet && (Environment.OSVersion.Version.Major == 6) && (Environment.OSVersion.ProductType() != OSProductType.Workstation))
                {
                    // On server 2008 (vista) only "ASPNET" becomes enabled when the main "ASPNET" feature is enabled.
                    if (IsIISFeatureEnabled("ASPNET"))
                    {
                        hasAspNet = IsIISFeatureEnabled("NetFxExtensibility");
                    }

                    // bug 1559071 - check for .NET 4
                    if (hasAspNet && IsIISFeatureEnabled("ASPNET45"))
                    {
                        hasAspNet = IsIISFeatureEnabled("NetFxExtensibility45");
                    }
                }

                return hasAspNet;
            }
        }

        public static bool HasWindowsAuthentication
        {
            get
            {
                // Same registry lookup as for the other features, under the name
                // WindowsAuthentication.
                return IsIISFeatureEnabled("WindowsAuthentication");
            }
        }
        #endregion

    }

}
