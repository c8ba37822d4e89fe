/*
 * Registers the agent as an automatically started LocalSystem service. After installation, it uses
 * Win32 service-control calls to set failure actions: three restarts, each after an 18000 ms
 * delay, with the failure count reset after 86400 seconds. It also makes the service interactive.
 */
using System;
using System.ComponentModel;
using System.Configuration.Install;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using PSVCore;
using PSVCore.PSVAgent;

namespace PSVAgent4s
{
    [RunInstaller(true)]
    public partial class ProjectInstaller : Installer
    {
        /// <summary>
        /// Used as both the service name and the display name, and to open the service after
        /// install.
        /// </summary>
        public const string ServiceName = "PrintSuperVision Agent";

        public ProjectInstaller()
        {
            InitializeComponent();
        }

        private void serviceInstaller1_AfterInstall(object sender, InstallEventArgs e)
        {
            int hscm = 0, hLock = 0, hservice = 0;
            SvcAPI.SERVICE_FAILURE_ACTIONS serviceFailureActions;
            SvcAPI.SC_ACTION[] saActions = new SvcAPI.SC_ACTION[3];
            IntPtr pScActions = new IntPtr();

            // Any exception in this block is caught and ignored, so installation still completes,
            // just without the failure actions.
            try
            {
                // Get a handle to the SCM database. 
                hscm = SvcAPI.OpenSCManagerA(null, null, SvcAPI.ServiceControlManagerType.SC_MANAGER_ALL_ACCESS);

                // Lock the SCM Database
                hLock = SvcAPI.LockServiceDatabase(hscm);
                
                // Open a handle to the service. 
                hservice = SvcAPI.OpenServiceA(hscm, ServiceName, SvcAPI.ACCESS_TYPE.SERVICE_ALL_ACCESS);

                // Failure actions are configured only when the service handle was obtained.
                if (hservice >= 1)
                {
                    // Fill in the SERVICE_FAILURE_ACTIONS structure.
                    serviceFailureActions.dwResetPeriod = 86400;
                    serviceFailureActions.lpRebootmsg = "";
                    serviceFailureActions.lpCommand = "";
                    // The count must match the number of SC_ACTION entries copied into unmanaged
                    // memory below.
                    serviceFailureActions.cActions = saActions.Length;
                                     
                    saActions[0].Delay = 18000;
                    saActions[0].SCActionType = SvcAPI.SC_ACTION_TYPE.SC_ACTION_RESTART;
                    saActions[1].Delay = 18000;
                    saActions[1].SCActionType = SvcAPI.SC_ACTION_TYPE.SC_ACTION_RESTART;
                    saActions[2].Delay = 18000;
                    saActions[2].SCActionType = SvcAPI.SC_ACTION_TYPE.SC_ACTION_RESTART;
                  
                    // The native call needs the action array in unmanaged memory, so it is
                    // allocated for three structures, filled from the managed array, and its
                    // address is stored as a 32-bit integer.
                    pScActions = Marshal.AllocHGlobal(Marshal.SizeOf(default(SvcAPI.SC_ACTION)) * 3);
                    SvcAPI.CopyMemory(pScActions, saActions, Marshal.SizeOf(default(SvcAPI.SC_ACTION)) * 3);
                    serviceFailureActions.lpsaActions = pScActions.ToInt32();

                    SvcAPI.ChangeServiceConfig2A(
                        hservice,                 // handle to service
                        SvcAPI.InfoLevel.SERVICE_CONFIG_FAILURE_ACTIONS,  // information level
                        ref serviceFailureActions);      // new data

                    InteractiveService.MakeServiceInteractive(ProjectInstaller.ServiceName);
                }
            }
            catch
            {
            }
            finally
            {
                // Resources are released in reverse order: the service handle, then the database
                // lock, then the manager handle. FreeHGlobal is a no-op if no buffer was
                // allocated.
                Marshal.FreeHGlobal(pScActions);
                // Centralized cleanup for all allocated resources.
                if (hservice > 0)
                    SvcAPI.CloseServiceHandle(hservice);
                
                if (hLock > 0)
                    SvcAPI.UnlockServiceDatabase(hLock);

                if (hscm != 0)
                    SvcAPI.CloseServiceHandle(hscm);

            }
        }
    }
}
