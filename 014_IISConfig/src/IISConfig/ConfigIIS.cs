using System;
using System.Diagnostics;

namespace DirectoryServices
{
    /// <summary>
    /// Starts the IIS feature install and reports its end.
    /// </summary>
    public static class ConfigIIS
    {
        public enum PackageType
        {
            Unknown
        }

        /// <summary>
        /// Starts the batch file beside the executable that installs the IIS features for the .NET
        /// version in use, and returns at once; onExited is called when it ends.
        /// </summary>
        public static void ConfigureIIS(PackageType packageType, string baseDir, EventHandler onExited, bool useNet45)
        {
            Process p = new Process();
            p.StartInfo.FileName = baseDir + (useNet45 ? "ConfigIIS_DotNet45.bat" : "ConfigIIS_DotNet20.bat");
            p.StartInfo.CreateNoWindow = true;
            p.StartInfo.UseShellExecute = false;
            p.EnableRaisingEvents = true;
            p.Exited += onExited;
            p.Start();
        }
    }
}
