/*
 * Runs as a Windows service that keeps a timer, background worker threads and an IPC listener
 * alive, and answers named actions sent over IPC. OnStart sets up tracing, the timer and the
 * feature-gated worker threads, then hands the slower setup to OnInitialize on a separate thread.
 * Each timer tick checks that the IPC listener is running, restarts worker threads that have ended
 * or overrun, and starts the job logs manager again. IPC requests go through one dispatcher that
 * builds a status and a list of strings for the sender. The static monitor port recorded from
 * incoming requests lets other code call back to the last registering sender through
 * IpcCallMonitor. OnStop sets a shutdown flag, stops the timer and waits briefly for the worker
 * threads before stopping the printing components and the listener.
 */
using System;
using System.ServiceProcess;
using PSVCore;
using PSVCore.PSVAgent;
using IpcMessageResponse = PSVCore2.Remoting.IpcMessageResponse;
using IpcSender = PSVCore2.Remoting.IpcSender;
using IpcListener = PSVCore2.Remoting.IpcListener;
using IpcMessageReceivedEventArgs = PSVCore2.Remoting.IpcMessageReceivedEventArgs;

namespace PSVAgent4s
{
    public class Agent4Service : ServiceBase
    {
        /// <summary>
        /// Callback shape used by GetDirUserDataFromPsvServer to adjust each user record before it
        /// is saved.
        /// </summary>
        public delegate void DirUserSetupDelegate(string source, PSVCore.Printing.DirUserInfo dui);
        /// <summary>
        /// Assigned through the out parameter of SpManager.Start in OnInitialize; until then it is
        /// null and IpcSpPrint replies "Currently not available".
        /// </summary>
        PSVCore.Printing.AuthDeviceListener.ProcessDelegate ProcessEvent;
        /// <summary>
        /// Static, so HasMonitor and IpcCallMonitor can use it without an instance; holds the
        /// listening port of the sender that most recently registered.
        /// </summary>
        static string MonitorIpcPort;
        /// <summary>
        /// Set by OnStop; the IPC handler checks it before dispatching any action.
        /// </summary>
        bool _IsShuttingDown;
        /// <summary>
        /// Created only by CreateJobLogsManager, so it stays null until job logs are started or
        /// applied; several callers test it for null.
        /// </summary>
        JobLogsManager jlman;

        public Agent4Service()
        {
            InitializeComponent();
        }

        public void w(string s)
        {
            TraceUtil.LogMessage(s);
        }

        #region IPC Handling

        void AssignIpcHandler()
        {
            IpcListener.MessageReceived += IpcListener_MessageReceived;
        }

        /// <summary>
        /// Called at initialization and on every timer tick; the listener is started only when it
        /// reports no listening port name.
        /// </summary>
        void EnsureStartIpcListener()
        {
                        
            TraceUtil.TryLog(() =>
                {
                    if (PSVAgentConfig.Local.DEBUG) 
                        TraceUtil.LogMessage("EnsureStartIpcListener");
                    
                    if (string.IsNullOrEmpty(IpcListener.ListeningPortName))
                        IpcListener.Start("PSVAgent4s", TimeSpan.FromSeconds(10));
                    
                });
        }

        /// <summary>
        /// The whole request is wrapped so that any exception from an action becomes a "FAILED"
        /// status with an "Error: " line. In every other case e.Response carries "OK" plus whatever
        /// the action added to the list.
        /// </summary>
        void IpcListener_MessageReceived(object sender, IpcMessageReceivedEventArgs e)
        {
            TraceUtil.TryLog(() =>
                {
                    var resp_action = new System.Collections.Generic.List<string>();
                    string status = "OK";

                    try
                    {
                        TraceUtil.LogMessage("Action Request: " + e.Action);
                        // During shutdown the lambda returns here before e.Response is assigned,
                        // so this handler sets no response.
                        if (_IsShuttingDown) return;
                        // Every request registers its sender as the monitor, so the last process
                        // to send any action receives IpcCallMonitor calls.
                        RegisterMonitor(e, true);

                        switch(e.Action) 
                        {
                            case "Test URL":
                                TestURL();
                                break;

                            case "Save Config":
                                ClearConfigCache();
                                break;

                            case "Get & Send Data":
                                SendData(resp_action);
                                break;

                            case "RegisterMonitor":
                                // The earlier automatic call has already set the port; this second
                                // call uses the first message value, so "true" keeps it and
                                // anything else clears it again.
                                RegisterMonitor(e, false);
                                break;

#region Job Logs

                            case "JobLogsApply":
                                ClearConfigCache();
                                // The config cache is cleared first so the restarted manager sees
                                // the newly saved settings.
                                resp_action.Add(JobLogsRestart());
                                break;
                        
                            case "JobLogsStart":
                                resp_action.Add(JobLogsStart());
                                break;

                            case "JobLogsStop":
                                resp_action.Add(JobLogsStop());
                                break;

                            case "JobLogsFilePath":
                                 resp_action.Add(PSVAgentConfig.Local.JobLogsFile);
                                 break;

                            case "GetMonitoredPorts":
                                GetMonitoredPorts(resp_action);
                                break;
                        
                            case "GetVarVals":
                                GetVarVals(e, resp_action);
                                break;

                            case "JobLogsStatus":
                                resp_action.Add(JobLogsStatus());
                                break;
#endregion 

#region SecurePrint

                            case "SecurePrintAddresses":
                            IpcSpAddresses(e.Message, resp_action);
                            break;

                            case "SecurePrintPrint":
                            IpcSpPrint(e.Message, resp_action);
                            break;

                            case "SecurePrintStatus":
                            IpcSpStatus(e.Message, resp_action);
                            break;

                            case "SpListPrintJobs":
                            IpcSpActiveJobs(e.Message, resp_action);
                            break;

                            case "SpCancelPrintJob":
                            IpcSpCancelJob(e.Message, resp_action);
                            break;
                        
                            case "JobLogsManager":
                            // Forwards only the first message string; the manager's returned text
                            // becomes the single response line.
                            resp_action.Add(jlman.ProcessAction(e.Message[0]));
                            break;
#endregion

#region Card
                            
                            case "UpdateDirUsers":
                            UpdateDirUsers(e.Message, resp_action);
                            break;

                            case "ReadCardID":
                            ReadCardID(e.Message, resp_action);
                            break;
#endregion
                            default:
                            // An unknown action is thrown rather than ignored so the sender gets a
                            // "FAILED" status and the action name in the error text.
                            throw new ApplicationException("Unknown Action: " + e.Action);
                        }
                    }
                    catch (Exception er)
                    {
                        TraceUtil.LogError(er);
                        status = "FAILED";
                        resp_action.Add("Error: " + er.Message);
                    }

                    e.Response = new IpcMessageResponse(status, resp_action.ToArray());
                });
        }

        void IpcSpActiveJobs(string[] p, System.Collections.Generic.List<string> response)
        {
            response.Add(PSVCore.Printing.PrintFilesDb.GetPrintFilesXml());
        }

        void IpcSpCancelJob(string[] p, System.Collections.Generic.List<string> response)
        {
            // The first message value must be a numeric print file id; int.Parse throws on
            // anything else and the dispatcher reports it as "FAILED".
            string pfid = p[0];
            PSVCore.Printing.PrintFilesDb.CancelPrintFile(int.Parse(pfid));
            response.Add("OK");
        }

        void ReadCardID(string[] message, System.Collections.Generic.List<string> response)
        {
            if (PSVAgentConfig.Local.DEBUG) TraceUtil.LogMessage("IPC ReadCardID");

            // Looks up the address of the CardReader element whose signUp attribute is "true".
            var devUri = PSVCore.Printing.SpConfigXml.GetElementAttr("CardReader",
                "signUp", "true", "address");

            if (devUri == null)
                throw new ApplicationException("CardReader for signUp is not configured");
            
            // If no read is logged for that device, nothing is added and the sender gets "OK" with
            // an empty list.
            var latest = PSVCore.Printing.SpAuthLog.GetLatest(devUri, true);
            if (latest != null) response.Add(latest.authId);
        }

        void UpdateDirUsers(string[] message, System.Collections.Generic.List<string> response)
        {
            // A null or empty message gives a null user name, which is passed on to the server
            // request unchanged.
            var s = message != null && message.Length > 0 ? message[0] : null;
            if (PSVAgentConfig.Local.DEBUG) TraceUtil.LogMessage("IPC UpdateDirUsers " +  s);
            GetDirUserDataFromPsvServer(s, null, null);
        }

        void IpcSpPrint(string[] p, System.Collections.Generic.List<string> response)
        {
            // Expects at least two message values: the auth id first, then the device address.
            string authId = p[0];
            string address = p[1];

            string resp_txt = "Secure Print is not running";
            
            TraceUtil.LogMessage("IPC SP Print: " + address + " : " + authId);

            if (ProcessEvent != null)
            {
                // Sends the request as a SecurePrint device event and returns the message text of
                // the result.
                var r = ProcessEvent(PSVCore.Printing.AuthDevice.DeviceType.SecurePrint, authId, address);
                resp_txt = r.message;
            }
            else
            resp_txt = "Currently not available";

            response.Add(resp_txt);
        }

        void IpcSpAddresses(string[] p, System.Collections.Generic.List<string> response)
        {
            // A null device list returns with nothing added; otherwise each device becomes one
            // line such as "address, model".
            var devs = PSVCore.Printing.SpManager.GetPrintDeviceList(true, true);
            if (devs == null) return;

            foreach (var d in devs) response.Add(string.Format("{0}, {1}", d.address, d.model));
        }

        void IpcSpStatus(string[] p, System.Collections.Generic.List<string> response)
        {
            TraceUtil.LogMessage("IPC SP Status");
            var x = PSVCore.Printing.SpManager.GetStatusXml();
            response.Add(x.OuterXml);
        }

        void GetMonitoredPorts(System.Collections.Generic.List<string> response)
        {
            // With no job logs manager the response stays empty rather than failing.
            if(jlman != null)
            foreach (var p in jlman.EnumPorts())
            {
                response.Add(p.Key + "," + p.Value);
            }
        }

        void GetVarVals(IpcMessageReceivedEventArgs e, System.Collections.Generic.List<string> response)
        {
            // The first message value names the port; an empty value is rejected before the
            // manager is asked.
            string port = e.Message[0];
            if (string.IsNullOrEmpty(port)) 
                throw new ApplicationException("Port?");

            var nv = jlman.GetName2Value(port);

            // The port line always comes first, so the sender gets at least one line even when the
            // port has no values.
            response.Add("Port,"+port);
            if (nv != null)
            {
                    foreach (var p in nv)
                    {
                        // Leaves out any value that is exactly a question mark wrapped in double
                        // quotes.
                        if(p.Value != "\"?\"")
                          response.Add(p.Key + "," + p.Value);
                    }
            }
        }

        /// <summary>
        /// With auto set, any sender that has a listening port becomes the monitor; with auto
        /// clear, only a first message value of "true" (case-insensitive) keeps it, and any other
        /// value clears the monitor.
        /// </summary>
        void RegisterMonitor(IpcMessageReceivedEventArgs e, bool auto)
        {
            TraceUtil.TryLog(() =>
                {
                    string port = e.SenderListeningPortName;
                    TraceUtil.LogMessage("RegisterMonitor Called " + port + " : " + (e.Message == null ? null : string.Join(",", e.Message)));
                    
                    // Senders that give no listening port leave the current monitor unchanged.
                    if (string.IsNullOrEmpty(port))
                        return;

                    bool monitor = auto || (string.Compare(e.Message[0], "true", true) == 0);
                
                    if (monitor)
                        MonitorIpcPort = port;
                    else
                        MonitorIpcPort = null;

                    // When a monitor is registered, device statuses are requested again so the new
                    // monitor can be sent current state.
                    if (monitor && jlman != null)
                        jlman.RequestDeviceStatuses();

                });
        }

        public static bool HasMonitor
        {
            get 
            {
                return !string.IsNullOrEmpty(MonitorIpcPort);
            }
        }

        public static IpcMessageResponse IpcCallMonitor(string action, params string[] message)
        {
            // Sends to whatever port was last registered and waits up to 60 seconds for the reply.
            return  IpcSender.SendMessage(MonitorIpcPort, action, message, null, TimeSpan.FromSeconds(60));
        }

        #endregion

        #region Start, Initialize and Stop

        /// <summary>
        /// Created with the instance; its interval is set from configuration in SetTimerInterval
        /// before it first runs.
        /// </summary>
        System.Timers.Timer _AgentTimer = new System.Timers.Timer();

        protected override void OnStart(string[] args)
        {
            TraceUtil.TryLog(() =>
                {
                    TraceUtil.LogName = "Agent";
                    // The log file goes in the install folder with any trailing backslash removed;
                    // a null install location gives "\AgentLog.txt".
                    TraceUtil.EnableTrace(string.Format(@"{0}\AgentLog.txt", (PSVAgentConfig.Local.InstallLocation ?? string.Empty).RemoveTrailing('\\')), 10000000);
                    TraceUtil.LogMessage(string.Format("Starting windows service..."));

                    EditionOption.Current = new PSVCore.PSVAgent.PSVAgentEditionOption();

                    // With AutoReset set the timer keeps firing, and each handler run also starts
                    // it again in its finally block.
                    _AgentTimer.Elapsed += AgentTimer_Elapsed;
                    _AgentTimer.AutoReset = true;

                    SetTimerInterval();


                    if (Features.IsFeatureSupported("SD"))
                    {
                        // MinValue makes the first scheduled run look long overdue to
                        // StartThread's run-time check.
                        _LastScheduledSendDataRun = DateTime.MinValue;
                        _ScheduledSendDataThread = StartThread(_ScheduledSendDataThread, ScheduledSendDataThread_Start, _LastScheduledSendDataRun, TimeSpan.FromMinutes(5));
                    }

                    if (Features.IsFeatureSupported("PP"))
                    {
                        _printFileMgr = new PSVCore.Printing.PrintFileManager();
                        _LastScheduledSpProcessingStarted = DateTime.MinValue;
                        _ScheduledSpProcesingThread = StartThread(_ScheduledSpProcesingThread, ScheduledSpProcessingThread_Start, _LastScheduledSpProcessingStarted, TimeSpan.FromMinutes(5));
                    }


                    AssignIpcHandler();

                    // The rest of the setup runs on its own thread so OnStart returns without
                    // waiting for the listener, job logs, SNMP polling and event log changes.
                    new System.Threading.Thread(OnInitialize).Start();
                 });
        }

        /// <summary>
        /// Configuration gives the interval in minutes; for example 15 minutes becomes 15 * 60 *
        /// 1000 = 900000 ms. Stopping and starting again resets the countdown so the new interval
        /// applies from now.
        /// </summary>
        void SetTimerInterval()
        {
            uint interval = PSVAgentConfig.Local.Interval;

            TraceUtil.LogMessage("Timer Interval: " + interval + " min.");

            _AgentTimer.Interval = (int)(interval * 60 * 1000);
            _AgentTimer.Stop();
            _AgentTimer.Start();
        }

        // RAISED by AgentTimer periodically
        void AgentTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                if (PSVAgentConfig.Local.DEBUG)
                    TraceUtil.LogMessage("AgentTimer_Elapsed");

                // Checked on every tick so the listener starts again if it no longer reports a
                // port name.
                EnsureStartIpcListener();
                
                // The last-run time is passed by value, so StartThread judges overrun against the
                // time when the previous run finished.
                if (Features.IsFeatureSupported("SD"))
                    _ScheduledSendDataThread = StartThread(_ScheduledSendDataThread, ScheduledSendDataThread_Start, _LastScheduledSendDataRun, TimeSpan.FromMinutes(5));

                if (Features.IsFeatureSupported("PP"))
                    _ScheduledSpProcesingThread = StartThread(_ScheduledSpProcesingThread, ScheduledSpProcessingThread_Start, _LastScheduledSpProcessingStarted, TimeSpan.FromMinutes(5));

                if (jlman != null) 
                    jlman.BeginStart();
            }
            
            catch (Exception er)
            {
                TraceUtil.LogError(er);
            }

            finally
            {
                _AgentTimer.Start();
            }
         }

        /// <summary>
        /// Runs once on a separate thread started by OnStart; the order matters because
        /// HttpListenStart needs the manager that JobLogsStart creates.
        /// </summary>
        protected void OnInitialize()
        {
            TraceUtil.TryLog(() =>
                {
                    EnsureStartIpcListener();

                    if (Features.IsFeatureSupported("JL") || Features.IsFeatureSupported("STS"))
                    {
                        JobLogsStart();
                        // The HTTP listener is started only when enabled and a URL is set; if job
                        // logs are not configured, no manager exists and the returned refusal text
                        // is logged.
                        if (PSVAgentConfig.Local.InterfaceEnableListenHttp && PSVAgentConfig.Local.InterfaceHttpListenUrl.Length > 0)
                            TraceUtil.LogMessage(HttpListenStart(PSVAgentConfig.Local.InterfaceHttpListenUrl));
                    }

                    if (Features.IsFeatureSupported("PP"))
                    {
                        var pdInfo = GetPrintDevicesInfo();
                        // SpManager supplies the handler used later by IpcSpPrint through the out
                        // parameter.
                        PSVCore.Printing.SpManager.Start(null, pdInfo, out this.ProcessEvent);
                    }

                    EnableWindowsPrintEventLogging();

                });
        }

        /// <summary>
        /// Any failure is traced and also written to the service's event log with its stack trace.
        /// </summary>
        void EnableWindowsPrintEventLogging()
        {
            try
            {
                bool enableLogs = PSVAgentConfig.Local.EnableWindowsLogs;
                TraceUtil.InstanceLogTrace("EnableWindowsPrintEventLogging: " + enableLogs);

                if (enableLogs && PQDPSetup.EnableWinJobLog())
                    EventLog.WriteEntry("Enabled Logging Windows Print Events");

                // The overflow policy is set on the System log first, then on the Application log,
                // so that when either log is full, older entries are overwritten as needed.
                EventLog.Log = "System";
                EventLog.ModifyOverflowPolicy(System.Diagnostics.OverflowAction.OverwriteAsNeeded, 0);
                EventLog.Source = "PSVAgent";
                EventLog.Log = "Application";
                EventLog.ModifyOverflowPolicy(System.Diagnostics.OverflowAction.OverwriteAsNeeded, 0);

                TraceUtil.InstanceLogTrace("EnableWindowsPrintEventLogging Completed");
            }
            catch (Exception er)
            {
                TraceUtil.InstanceLogTrace(er);
                EventLog.WriteEntry("Error while enabling print event logging: " + er.Message + " " + er.StackTrace);
            }
        }

        DateTime _LastScheduledSendDataRun;
        DateTime _LastScheduledSpProcessingStarted;
        System.Threading.Thread _ScheduledSendDataThread;
        System.Threading.Thread _ScheduledSpProcesingThread;

        /// <summary>
        /// Starts a new background thread when there is none, the old one has finished, or more
        /// than maxRunTime has passed since lastThreadStartTime; an overrunning thread is aborted
        /// first. For example, with a five-minute limit and a time six minutes old, a live thread
        /// is replaced. The possibly new thread is returned so callers can store it.
        /// </summary>
        System.Threading.Thread StartThread(System.Threading.Thread thread, System.Threading.ThreadStart threadStart, DateTime lastThreadStartTime, TimeSpan maxRunTime)
        {
            TraceUtil.TryLog(() =>
                          {
                              if (thread == null || !thread.IsAlive || DateTime.Now.Subtract(lastThreadStartTime) > maxRunTime)
                              {
                                  if (thread != null && thread.IsAlive)
                                      thread.Abort();

                                  thread = new System.Threading.Thread(threadStart);
                                  thread.IsBackground = true;
                                  thread.Start();
                              }
                          });

            return thread;
        }

        void ScheduledSendDataThread_Start()
        {
            TraceUtil.TryLog(() =>
                {
                    // Passing null sends the data without collecting progress lines for an IPC
                    // response.
                    SendData(null);
                    // Updated only after SendData returns normally, so a failed run leaves the
                    // older time for the next overrun check.
                    _LastScheduledSendDataRun = DateTime.Now;
                });
        }

        void ScheduledSpProcessingThread_Start()
        {
            // Check for Users 

            TraceUtil.TryLog(() =>
                {
                    // Builds a timestamp with unpadded year, month and day and two-digit hour and
                    // minute; on the first run, from DateTime.MinValue, it is "1-1-1 00:00".
                    string str_LastStartedProcessDt = string.Format("{0}-{1}-{2} {3:D2}:{4:D2}", _LastScheduledSpProcessingStarted.Year, _LastScheduledSpProcessingStarted.Month, _LastScheduledSpProcessingStarted.Day, _LastScheduledSpProcessingStarted.Hour, _LastScheduledSpProcessingStarted.Minute);

                    // The time is moved forward only when the server fetch succeeds, so a failed
                    // fetch asks again for everything since the same point.
                    if (GetDirUserDataFromPsvServer(null, str_LastStartedProcessDt, null))
                        _LastScheduledSpProcessingStarted = DateTime.Now;
                });


            TraceUtil.TryLog(() => PSVCore.Printing.SpConfigXml.UpdatePrintDevicesFromServer());

            // Old unprinted files are deleted only outside DEBUG mode, and only when the print
            // file manager was created in OnStart.
            if (!PSVAgentConfig.Local.DEBUG && _printFileMgr != null)
                TraceUtil.TryLog(() => this.RunPrintFileMgr());

            TraceUtil.TryLog(() =>
                {
                    // Devices are polled again on each run so SpManager gets current device
                    // information.
                    var pdInfo = GetPrintDevicesInfo();
                    PSVCore.Printing.SpManager.PrintDeviceInfo = pdInfo;
                });
        }

        void RunPrintFileMgr()
        {
             // Delete Old Files (Not Printed)
            uint pp_keep_files_hours = PSVAgentConfig.Local.SpKeepFiles;
            // Converts hours to seconds before passing the value on; for example, 24 hours gives
            // 86400.
            _printFileMgr.DeleteUnprintedFiles(3600 * (int)pp_keep_files_hours);
        }

        protected override void OnStop()
        {
            TraceUtil.TryLog(() =>
                {
                    TraceUtil.LogMessage("Stopping Windows Service...");
                
                    // Set before anything else stops, so IPC requests arriving during shutdown are
                    // not dispatched.
                    _IsShuttingDown = true;
                    _AgentTimer.Enabled = false;

                    // Each worker thread gets one second to finish before WaitStopThread aborts
                    // it.
                    WaitStopThread(_ScheduledSendDataThread, TimeSpan.FromSeconds(1));
                    WaitStopThread(_ScheduledSpProcesingThread, TimeSpan.FromSeconds(1));

                    if (Features.IsFeatureSupported("PP"))
                    {
                        PSVCore.Printing.SpManager.Stop();
                    
                        if (_printFileMgr != null)
                        _printFileMgr.Stop();
                    }
                    
                    IpcListener.Stop();
                });
        }

        void WaitStopThread(System.Threading.Thread thread, TimeSpan timeout)
        {
            TraceUtil.TryLog(() =>
            {
                // Join returns false when the timeout passes first, and only then is the thread
                // aborted.
                if (thread != null && thread.IsAlive && !thread.Join(timeout))
                    thread.Abort();
            });
        }

        #endregion

        #region Data

        /// <summary>
        /// When called from IPC, the response list is added as a second log target so every message
        /// from PjlDataUtil also goes back to the sender.
        /// </summary>
        void SendData(System.Collections.Generic.List<string> response)
        {
            TraceUtil.LogMessage("Get & Send Data Started...");

            PjlDataUtil util = new PjlDataUtil();
            util.debug = PSVAgentConfig.Local.DEBUG;
            util.wEvent += TraceUtil.LogMessage;
            if (response != null) util.wEvent += response.Add;

            util.PrepareAndSendData();
        }

        #endregion

        #region Config
        /// <summary>
        /// Takes the interval and server URL before clearing the cache and compares them
        /// afterwards, so the timer is reset only when the interval has changed.
        /// </summary>
        void ClearConfigCache()
        {
            var org_iv = PSVAgentConfig.Local.Interval;
            var org_serverUrl = PSVAgentConfig.Local.ServerUrl;

            ((CachedConfig)PSVAgentConfig.Local).ClearCache();

            if (org_iv != PSVAgentConfig.Local.Interval)
            {
                SetTimerInterval(); 
            }

            if (org_serverUrl != PSVAgentConfig.Local.ServerUrl)
            {
                TraceUtil.LogMessage("Server URL: " + PSVAgentConfig.Local.ServerUrl);
            }

        }

        void TestURL()
        {
        }
    
        #endregion

        #region Users

        /// <summary>
        /// Throws when no server URL is set; after that, it returns false if the fetch or the
        /// database fails. Each user is adjusted by the optional delegate, given a creation time if
        /// it has none, and saved. A user that fails to save is logged and skipped without changing
        /// the result.
        /// </summary>
        public static bool GetDirUserDataFromPsvServer(string sUserName, string sUpdatedSince, DirUserSetupDelegate SetupDelegate)
        {
            if (string.IsNullOrEmpty(PSVAgentConfig.Local.ServerUrl)) 
                throw new ApplicationException("Server URL is not configured");

            try
            {
                TraceUtil.LogMessage("Getting DirUsers " + sUserName + " from Server... ");
                using (var db = EditionOption.NewPsvDatabase())
                {
                    // A null user name and null since-time are passed through to the server
                    // request unchanged.
                    var users = PSVCore.Printing.DirUserInfo.Http.GetFromServer(sUserName, sUpdatedSince);
                    foreach (var u in users)
                    {
                        try
                        {
                            if (SetupDelegate != null) SetupDelegate("Server", u);
                            if (!u.Created.HasValue) u.Created = DateTime.Now;
                            PSVCore.Printing.DirUserInfo.Db.Save(db, u);
                           
                        }
                        catch (Exception er)
                        {
                            TraceUtil.LogError(er);
                        }
                    }
                
                }
     
                TraceUtil.LogMessage("Getting DirUsers Done.");
                return true;
            }
            catch (Exception er)
            {
                TraceUtil.LogError(er);
                return false;
            }

        }

        #endregion

        #region Print Devices

        /// <summary>
        /// Polls every configured print device by address and wraps the poll results for SpManager.
        /// </summary>
        public static PSVCore.Printing.SPPrintDeviceInfo GetPrintDevicesInfo()
        {
            var addresses = new System.Collections.Generic.List<string>();
            foreach (var dev in PSVCore.Printing.SpConfigXml.EnumPrintDevices()) 
                addresses.Add(dev.address);

            var snmpDev = SnmpMgrUtil.PollPrintDevices(addresses, 0);
            return new PSVCore.Printing.SPPrintDeviceInfo(snmpDev);
        }
        #endregion

        #region Job Logs
        /// <summary>
        /// Returns a status text for the IPC response. An existing manager is told to stop before a
        /// new one replaces it, so only the newest manager is started.
        /// </summary>
        string JobLogsStart()
        {
            TraceUtil.LogMessage("Starting Job Logs: Configured? " + JobLogsManager.IsConfigured());
            
            if (!JobLogsManager.IsConfigured())
                return "Not Configured";

            if (jlman != null) jlman.BeginStoping();
            CreateJobLogsManager();
            jlman.BeginStart();
            return "Starting...";
        }

        /// <summary>
        /// The HTTP listener is stopped together with job logs, since HttpListenStart needs a
        /// running manager.
        /// </summary>
        string JobLogsStop()
        {
            if (jlman == null)
                return "Not started.";

            HttpListenStop();
            jlman.BeginStoping();
            return "Stopping...";
        }

        /// <summary>
        /// Creates a manager if none exists, so "JobLogsApply" works even before job logs were
        /// started.
        /// </summary>
        string JobLogsRestart()
        {
            if(jlman == null) CreateJobLogsManager();
            jlman.BeginRestart();
            return "Applying...";
        }

        void CreateJobLogsManager()
        {
            jlman = new JobLogsManager();
            jlman.wEvent += TraceUtil.LogMessage;
            jlman.bDebug = PSVAgentConfig.Local.DEBUG;
        }

        string JobLogsStatus()
        {
            if (jlman != null)
                return jlman.GetStatus(null);

            return "Not started";
        }
        #endregion

        #region Web Interface
        HttpListen _HttpServer;

        /// <summary>
        /// The HTTP server runs on a background thread with the URL as its start argument, and is
        /// given a reset event that starts unsignaled.
        /// </summary>
        string HttpListenStart(string url)
        {
            if (jlman != null)
            {
                var stopEvent = new System.Threading.ManualResetEvent(false);
                _HttpServer = new HttpListen(stopEvent);
                _HttpServer.ProcessWebRequest += HttpJobLogs.RequestResponse;
                var t = new System.Threading.Thread(_HttpServer.Start) { IsBackground = true };
                t.Start(url);
                return "HTTP Listener started at: " + url;
            }

            return "Cannot start HTTP Listener. JobLogsManager is not running.";
        }

        /// <summary>
        /// Clears the field after stopping, so a later HttpListenStop reports "HTTP Listener Not
        /// started."
        /// </summary>
        string HttpListenStop()
        {
            if (_HttpServer == null)
                return "HTTP Listener Not started.";

            _HttpServer.Stop();
            _HttpServer = null;
            return "Stopping HTTP Listener";
        }

        #endregion

        /// <summary>
        /// Designer-style container released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets the name under which the service is registered.
        /// </summary>
        private void InitializeComponent()
        { 
            this.components = new System.ComponentModel.Container();
            this.ServiceName = "PrintSuperVision Agent";
        }

        /// <summary>
        /// Created in OnStart only when feature "PP" is supported; otherwise it stays null and the
        /// cleanup and stop paths skip it.
        /// </summary>
        private PSVCore.Printing.PrintFileManager _printFileMgr;
    }
}
