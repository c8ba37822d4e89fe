/*
 * Entry point. With no arguments, the program runs Agent4Service under the service control
 * manager. "uninst" launches uninst.exe; "setup" starts a trace log in the install folder, sets
 * the edition option and shows the setup form modally. Any other argument does nothing.
 */
using System;
using System.Diagnostics;
using System.ServiceProcess;
using System.Windows.Forms;
using OKIPSVInterface;
using PSVCore;
using PSVCore.PSVAgent;

namespace PSVAgent4s
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            if (args.Length == 0)
            {
                ServiceBase[] ServicesToRun = { new Agent4Service() };
                ServiceBase.Run(ServicesToRun);
            }
            else
            {
                // The argument is matched case-insensitively.
                string arg0 = args[0].ToLower();
                if (arg0 == "uninst")
                {
                    Process.Start("uninst.exe");
                }
                else if (arg0 == "setup")
                {
                    // RemoveTrailing keeps the path from getting a double backslash, and a null
                    // install location yields a relative log file name.
                    TraceUtil.EnableTrace((PSVAgentConfig.Local.InstallLocation ?? string.Empty).RemoveTrailing('\\') + @"\AgentSetupLog.txt", 10000000);
                    EditionOption.Current = new PSVAgentEditionOption();
                    // Setup exits at once if another setup instance already holds the
                    // "PSVAgent4sSetup" name.
                    if (!OKIPSVInterface.Util.IsFirstInstance("PSVAgent4sSetup", true))
                        return;
                    Application.EnableVisualStyles();
                    Application.SetCompatibleTextRenderingDefault(false);
                    new Agent4SetupForm().ShowDialog();
                }
            }
        }
    }
}
