using System;
using System.Text;
using System.ServiceProcess;
using System.Runtime.InteropServices;
using System.IO;
using System.Threading;
using System.Diagnostics;
using Microsoft.Win32;

namespace IISConfig
{
    public enum WebServerType
    {
        EWS = 1,
        IIS = 2
    }

    public enum WebProtocol
    {
        HTTP = 1,
        HTTPS = 2
    }
    /// <summary>
    /// Enum types used to specify which type of authentication
    /// to use when creating a new application.
    /// </summary>
    public enum WebAuthenticationType
    {
        /// <summary>
        /// Values equal the metabase auth flags for NT and anonymous.
        /// </summary>
        WindowsAuthentication = 4,
        Anonymous = 1
    }

    /// <summary>
    /// General helper functions to faciliate common operations.
    /// </summary>
    internal class OtherUtil
    {

        #region General Helpers

        public static string GetDotNetDirectory(string dotNetVersionPrefix)
        {
            string directory = "";
            try
            {
                Microsoft.Win32.RegistryKey netKey = Microsoft.Win32.Registry.LocalMachine;
                netKey = netKey.OpenSubKey(@"SOFTWARE\Microsoft\.NETFramework");
                string runtimeLocation = (string)netKey.GetValue("InstallRoot", null);
                if (runtimeLocation != null)
                {
                    DirectoryInfo installDir = new DirectoryInfo(runtimeLocation);

                    // loop to find the first .NET directory with a given prefix
                    DirectoryInfo[] dirs = installDir.GetDirectories();
                    // Stops at the first directory whose name starts with the prefix, in the order
                    // GetDirectories returns, so "2.0" matches "v2.0.50727".
                    for (int i = 0; ((directory.Length == 0) && (i < dirs.Length)); ++i)
                    {
                        if (dirs[i].Name.IndexOf("v" + dotNetVersionPrefix) == 0)
                        {
                            // Assumes InstallRoot ends with a backslash, as the framework writes
                            // it.
                            directory = runtimeLocation + dirs[i].Name;
                        }
                    }
                }
            }
            catch
            {

            }

            return directory;
        }

        /// <summary>
        /// Determines if a given registry key exists
        /// </summary>
        public static bool DoesHKLMRegistryKeyExist(string subkey)
        {
            bool exists = false;
            Microsoft.Win32.RegistryKey lmKey = Microsoft.Win32.Registry.LocalMachine;
            Microsoft.Win32.RegistryKey key = lmKey.OpenSubKey(subkey);
            if (key != null)
            {
                key.Close();
                exists = true;
            }
            return exists;
        }

        /// <summary>
        /// Gets the value of a specified registry key
        /// </summary>
        public static string GetHKLMValue(string subkey, string name)
        {
            // Null means the key or value is missing; callers test for null, and an empty string
            // still counts as present.
            string value = null;
            Microsoft.Win32.RegistryKey lmKey = Microsoft.Win32.Registry.LocalMachine;
            Microsoft.Win32.RegistryKey key = lmKey.OpenSubKey(subkey);

            if (key != null)
            {
                object val = key.GetValue(name);
                if (val != null)
                {
                    value = val.ToString();
                }
                key.Close();
            }

            return value;
        }

        /// <summary>
        /// Sets the value of a given registry key
        /// </summary>
        public static bool SetHKLMValue(string subkey, string name, string value)
        {
            bool status = true;

            try
            {
                Microsoft.Win32.RegistryKey lmKey = Microsoft.Win32.Registry.LocalMachine;
                Microsoft.Win32.RegistryKey key = lmKey.OpenSubKey(subkey, true);

                // A missing key is left alone and still reported as success.
                if (key != null)
                {
                    key.SetValue(name, value, RegistryValueKind.String);
                    key.Close();
                }
            }
            catch (Exception)
            {
                status = false;
            }

            return status;
        }
        public static bool ServiceIsInstalled(string serviceName)
        {
            foreach (ServiceController s in ServiceController.GetServices())
            {
                if (s.ServiceName == serviceName)
                {
                    return true;
                }
            }
            return false;
        }

        public static bool ServiceIsRunning(string serviceName)
        {
            bool isRunning = false;
            // Throws InvalidOperationException if the service does not exist, so check
            // ServiceIsInstalled first.
            ServiceController parentSvcCntrlr = new ServiceController(serviceName);
            isRunning = parentSvcCntrlr.Status == ServiceControllerStatus.Running;
            parentSvcCntrlr.Close();

            return isRunning;
        }
        /// <summary>
        /// Grants the given user full control of the target directory using xcacls.exe.
        /// </summary>
        /// <param name="exeDirectory">Directory in which xcacls.exe is located</param>
        /// <param name="userName">identity of the user (aspnet machine account, wwwuser, etc)</param>
        /// <param name="directory">target directory for permissions</param>
        /// <param name="recursive">modify permissions recursively on the target directory</param>
        public static void SetPermissions(string exeDirectory, string userName, string directory, bool recursive)
        {
            if (directory == null)
            {
                return;
            }

            if (!Directory.Exists(directory))
            {
                return;
            }

            // Create the process
            using (Process proc = new Process())
            {

                // The executable file that should be invoked
                proc.StartInfo.FileName = exeDirectory + "xcacls.exe";
                // Shell execute is on so the window style below applies; the argument string must
                // then be passed unchanged to xcacls.
                proc.StartInfo.UseShellExecute = true;

                // no need to brunch calls or anything as the xcacls.exe will gracefully
                // fail in the event the recursive flag is provided and the destination is
                // not a directory.
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("\"{0}\" ", directory);
                // /E edits rather than replaces the ACL, /G grants full control (F), /T recurses,
                // and /Y skips the confirm prompt; for example "C:\site" /T /E /C /G "NETWORK
                // SERVICE":F /Y.
                sb.AppendFormat("{0} /E /C /G \"{1}\":F /Y", recursive ? "/T" : "", userName);
                proc.StartInfo.Arguments = sb.ToString();

                // This tells the xcacls.exe not to display a screen.
                proc.StartInfo.CreateNoWindow = true;

                proc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;

                proc.Start();

                // Polls every half second with no timeout, so a hung xcacls blocks the caller
                // indefinitely.
                while (!proc.HasExited)
                {
                    Thread.Sleep(500);
                }

            }
        }

        /// <summary>
        /// Given a security identifier (SID) this function looks up the security account name
        /// </summary>
        /// <param name="sid">Security Identifier to Lookup</param>
        /// <returns>Account name in the form domain\name</returns>
        public static string GetName(string sid)
        {
            IntPtr pSid = IntPtr.Zero;
            int cbName = 0;
            int cbReferencedDomainName = 0;
            int peUse;
            StringBuilder sbReferencedDomainName = new StringBuilder();
            int error = 0;
            StringBuilder sbName = new StringBuilder();

            // Convert the standard security identifier value to a safe array (or something
            bool convResult = ConvertStringSidToSid(sid, ref pSid);

            if (!convResult)
            {
                error = Marshal.GetLastWin32Error();
                // The pointer from ConvertStringSidToSid is LocalAlloc memory, which FreeHGlobal
                // releases.
                Marshal.FreeHGlobal(pSid);
                throw new ApplicationException(String.Format("Win32 Error {0}", error));
            }

            // The first call is meant to fail and only report the buffer sizes needed for the name
            // and domain.
            bool retVal = LookupAccountSid(null, pSid, sbName, ref cbName, sbReferencedDomainName, ref cbReferencedDomainName, out peUse);

            sbReferencedDomainName = new StringBuilder(cbReferencedDomainName);
            sbName = new StringBuilder(cbName);

            // Cball the second time to get the real user information
            retVal = LookupAccountSid(null, pSid, sbName, ref cbName, sbReferencedDomainName, ref cbReferencedDomainName, out peUse);

            if (!retVal)
            {
                error = Marshal.GetLastWin32Error();
                Marshal.FreeHGlobal(pSid);
                throw new ApplicationException(String.Format("Win32 Error {0}", error));
            }

            Marshal.FreeHGlobal(pSid);

            // For example a SID of the built-in network service returns "NT AUTHORITY\NETWORK
            // SERVICE".
            return (sbReferencedDomainName.ToString() + @"\" + sbName.ToString());
        }

        #endregion

        #region win32

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        static extern bool LookupAccountSid(
                 [MarshalAs(UnmanagedType.LPTStr), In]string systemName,
                 IntPtr sid,
                 [MarshalAs(UnmanagedType.LPTStr), Out]StringBuilder name,
                 ref int cbName,
                 StringBuilder referencedDomainName,
                 ref int cbReferencedDomainName,
                 out int use);

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        static extern bool ConvertStringSidToSid(
            [MarshalAs(UnmanagedType.LPTStr), In]string pStringSid,
            ref IntPtr sid);

        #endregion
    }

}
