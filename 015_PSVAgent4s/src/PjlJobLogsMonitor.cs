/*
 * Runs one background thread per printer port that talks PJL to the device. The thread keeps the
 * device's name/value settings and status current and collects job accounting logs into a CSV file
 * and, when enabled, an HTTP XML post. RunThread chooses between two loops. MonitorNetworkPrinter
 * opens a fresh PJLcomm per batch and polls an SNMP counter. MonitorLocalPrinter keeps one PJLcomm
 * open and reads continuously. Other threads feed work through AddPjlRequest into a lock-guarded
 * queue that the monitor thread drains, and every device response goes through ProcessPjlResponse,
 * which updates dName2Value, status, the state machine sm and, on the first usable pass, job
 * accounting in the device.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Text;
using System.Threading;
using System.ServiceProcess;
using System.Diagnostics;
using System.Xml;
using WinIoLibNet;
using PSVAgent4s.PjlLogs;

namespace PSVAgent4s
{
    /// <summary>
    /// Fields are shared between the monitor thread and callers of the public methods; only the
    /// request queue and the callback map are guarded by locks.
    /// </summary>
    class PjlJobLogsMonitor
    {
        /// <summary>
        /// Prefix of the ECHO line appended by PjlRequestWithCallback; the full echo text,
        /// including its timestamp and sequence number, is the key into PjlEcho2Callback.
        /// </summary>
        const string pjlEchoCallback = "@PJL ECHO CALLBACK ";
        /// <summary>
        /// Queue marker, not real PJL: GetAllPjlRequests turns it into the exitLoop flag instead of
        /// sending it, which ends the network loop or clears active in the local loop.
        /// </summary>
        const string pjlExitLoop = "##EXIT_LOOP##";
        /// <summary>
        /// Owning manager, used for logging (w, wd), duplicate serial detection, the excluded
        /// serial list and publishing status and device properties.
        /// </summary>
        private JobLogsManager jlman;

        /// <summary>
        /// One pending callback request, created by PjlRequestWithCallback and consumed at most
        /// once by CallPjlCallback when its echo text comes back.
        /// </summary>
        class PjlCallback
        {
            public string pjlRequest;
            public string pjlEcho;
            public PjlReceivedDelegate callback;
            public object context;
        }
        /// <summary>
        /// Invoked on the monitor thread, while the callback lock is held, with the context object
        /// given to PjlRequestWithCallback.
        /// </summary>
        public delegate void PjlReceivedDelegate(object context);

        /// <summary>
        /// Its type selects the network or local loop; its level decides whether job logs are
        /// collected or only status, and ConfigJobAcctInDevice may lower that level.
        /// </summary>
        private MonitoredPort monPort;

        /// <summary>
        /// Set once ConfigJobAcctInDevice gets past its null checks; until then every
        /// ProcessPjlResponse call on a StatusAndJobLogs port tries the configuration again.
        /// </summary>
        private bool bJobAccountingConfigured = false;

        /// <summary>
        /// Filled from the INFO ID response with quotes and the "OKI " prefix removed; null until
        /// the first such response.
        /// </summary>
        string model;
        string serialNum;

        /// <summary>
        /// Last time ReduceJobLogDict pruned dJobLogId2Dt; MinValue makes the first new log trigger
        /// a prune.
        /// </summary>
        DateTime dJobLogId2Dt_timeLastReduced = DateTime.MinValue;
        /// <summary>
        /// Maps the key "LogId.PartId.JobStartTime" to the time it was first seen; created lazily
        /// by IsDuplicateJobLog.
        /// </summary>
        Dictionary<string, DateTime> dJobLogId2Dt;

        #region public properties & methods
        /// <summary>
        /// Loop flag for RunThread and both monitor loops; cleared by BeginStop from another
        /// thread, by the exit marker, or when the error limit trips on an unreachable local
        /// device.
        /// </summary>
        bool active;
        /// <summary>
        /// Running only while RunThread is looping; AddPjlRequest drops requests in any other
        /// state.
        /// </summary>
        public States State = States.NotRunning;

        public string Address
        {
            get
            {
                return monPort.portAddress;
            }
        }

        public string Model
        {
            get
            {
                return model;
            }
        }

        /// <summary>
        /// Assigned from the DINQUIRE PRINTERSERIALNUMBER response. The value is stored before the
        /// checks run, and either exception unwinds through ProcessPjlResponse and the monitor
        /// method into RunThread, which then stops looping.
        /// </summary>
        public string SerialNum
        {
            get
            {
                return serialNum;
            }
            set
            {
                serialNum = value;
                // The manager returns the other monitor already reporting this serial number, or
                // null; that monitor's address goes into the exception.
                PjlJobLogsMonitor pjlMon = jlman.IsDuplicateSerialNum(this);
                if (pjlMon != null)
                {
                    throw new MultipleConnectionsException(pjlMon.Address);
                }
                else if (jlman.ExcludedSNs.ContainsKey(serialNum))
                {
                    // State is marked Excluded before the exception leaves the setter; RunThread
                    // catches it and ends its loop.
                    State = States.Excluded;
                    throw new ExcludedSerialNumberException(serialNum);
                }
            }
        }

        /// <summary>
        /// OKIJOBACCOUNTSYSTEM as last reported by the device, or null if it was never reported.
        /// </summary>
        public string Accounting
        {
            get
            {
                return VarValN("OKIJOBACCOUNTSYSTEM");
            }
        }

        public enum States
        {
            NotRunning,
            Running,
            Excluded
        }

        /// <summary>
        /// Uses device values already saved in dName2Value to claim the device for this server and
        /// switch on job accounting. It returns early without setting the flag until both values
        /// have been reported, so it is retried after the next response. Its requests are queued
        /// rather than written directly, so they go out on the next send.
        /// </summary>
        private void ConfigJobAcctInDevice()
        {
            string account = VarValN("OKIJOBACCOUNTSYSTEM");
            string serverId = VarValN("OKIJOBACCOUNTSERVERID");
            if (account == null ||
                serverId == null)
            {
                return;
            }

            string myServerId = PSVCore.PSVAgent.PSVAgentConfig.Local.ServerID;

            // An empty or "0" server ID is treated as unclaimed, so this agent writes its own ID
            // into the device.
            if (serverId == "" ||
                serverId == "0")
            {
                AddPjlRequest(PjlJobLogs.PjlSet("OKIJOBACCOUNTSERVERID", myServerId));
            }
            else if (serverId != myServerId)
            {
                // A different server ID is accepted only on a Console port with status monitoring
                // enabled; any other port throws, and RunThread catches that to stop this monitor.
                if (monPort.type != WinIoLibNetPortType.Console ||
                    !JobLogsManager.IsStatusMonitoringEnabled())
                {
                    throw new ManagedByAnotherAccountingToolException(serverId);
                }
                PSVCore.TraceUtil.LogMessage("Device at: " + monPort.portAddress + " is managed by some other accounting tool");
                // Drops job log collection but keeps status, so later PjlInit and
                // MonitorLocalPrinter calls skip job log requests for this port.
                if (monPort.level == MonitoredPort.Levels.StatusAndJobLogs)
                {
                    monPort.level = MonitoredPort.Levels.Status;
                }
            }

            // Any value other than exactly "ON" queues the usage report disable followed by the
            // accounting enable; this also runs after the foreign-ID Console case above.
            if (account != "ON")
            {
                jlman.w(Address + " " + model + " Enabling Job Accounting...");
                #region build pjl request
                AddPjlRequest(PjlJobLogs.pjlUsageReportDisable);

                // now enable job logs collections
                AddPjlRequest(PjlJobLogs.PjlSet("OKIJOBACCOUNTSYSTEM", "ON"));
                #endregion
            }

            // Marked configured once the requests are queued; later responses do not re-check the
            // device's values.
            bJobAccountingConfigured = true;
        }

        /// <summary>
        /// Opens a short-lived connection, requests every job log in one batch and processes the
        /// answer. It returns true only when ProcessPjlResponse wrote new CSV lines. The Request
        /// event and dtLastJobsRequested restart the interval measured by RemainingJobLogInterval.
        /// </summary>
        private bool GetAndProcessJobLogsForNetworkDevice(string address)
        {
            bool bJobLogsFound = false;

            using (PJLcomm pjlComm = new PJLcomm(address))
            {
                // Get the job logs using PJL, one at a time

                #region build pjl request
                /*
                 * Note that there is an issue with PJL when INFO ID does not return as the 
                 * first response, and this seems to occur when the printer is in lowpower mode.
                 * If this happens it can cause an exception here and SmPjlInit fails,
                 * causing the driver to give up trying to get the job logs.
                 */
                jlman.wd(Address + " Requesting job logs...");
                // The INFO ID first and the timestamped ECHO last bracket the request, so
                // WriteRead ends on a known response.
                string request = "@PJL INFO ID\r\n" + // extra request for troubleshooting
                    PjlJobLogs.PjlGetAllJobLogs() +
                    "@PJL ECHO " + DateTime.Now; // use this to guarantee last is a response

                string pjlResponse = pjlComm.WriteRead(request);
                // Tells the state machine that a request went out; sm later decides through
                // NeedToSendRequest when another one is due.
                sm.ProcessEvent(StateMachine.SmEvents.Request);
                dtLastJobsRequested = DateTime.Now;
                #endregion
                
                bJobLogsFound = ProcessPjlResponse(pjlComm, pjlResponse);
                // The delete is sent only when new CSV lines were produced, so a response holding
                // only duplicates leaves the logs on the device.
                if (bJobLogsFound)
                {
                    // After processing the response, tell printer to delete job logs
                    pjlComm.Write("@PJL OKIJOBACCOUNTLOGDELETE LOGNUM=ALL");

                }
            }
            return bJobLogsFound;
        }

        /// <summary>
        /// Parse the individual JobLogs into CSV format for writing to the file or web
        /// </summary>
        /// <param name="sb">StringBuilder to append logs to</param>
        /// <param name="pjl1">Pjl response value containing 1 or more job logs</param>
        /// <param name="bSendJobLogsData">Also post the job logs as XML</param>
        /// <returns>Number of job logs appended to sb</returns>
        private int ProcessJobLogs(StringBuilder sb, PjlUtil.PjlResponse pjl1, bool bSendJobLogsData)
        {
            jlman.wd(Address + " Processing Job Logs...");
            // One collection time shared by every log in this response, in local time formatted as
            // yyyy-MM-ddTHH:mm:ss with no offset.
            string now = DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss");
            int numNewLogs = 0;

            // The XML document exists only when posting is enabled; AppendJobLog2XML and the post
            // below are guarded by the same flag.
            XmlDocument xd = null;
            if (bSendJobLogsData)
            {
                xd = new XmlDocument();
                xd.LoadXml("<data/>");
            }
            
            // Parse splits one PJL value that may hold several logs into one dictionary per log.
            List<Dictionary<string, string>> jls = PjlJobLogs.Parse(pjl1.Value);
            foreach (Dictionary<string, string> jl in jls)
            {
                // Logs already seen within the last 15 minutes are skipped and not counted, so a
                // re-sent log produces no CSV line and no XML element.
                if (IsDuplicateJobLog(jl))
                {
                    continue;
                }
                if (jl.ContainsKey("PageDetail"))
                {
                    // Commas inside PageDetail become semicolons to keep its internal separators;
                    // Append2CSV would otherwise turn them into spaces.
                    jl["PageDetail"] = jl["PageDetail"].Replace(",", ";");
                }
                if (jlman.bDebug)
                {
                    foreach (KeyValuePair<string, string> kvp in jl)
                    {
                        jlman.wd("* " + kvp.Key + " = " + kvp.Value);
                    }
                }
                Append2CSV(sb, Address, now, jl);
                if (bSendJobLogsData)
                {
                    AppendJobLog2XML(xd, Address, now, jl);
                }
                numNewLogs++;
            }

            // Posts only when at least one new log was added, so a response holding only
            // duplicates sends nothing.
            if (numNewLogs > 0 && bSendJobLogsData)
            {
                string url = PSVCore.PSVAgent.PSVAgentConfig.Local.InterfaceHttpPostUrl;
                string data = xd.OuterXml;
                // The whole XML is URL-encoded as the single form field xmldata.
                string postdata = "xmldata=" + System.Web.HttpUtility.UrlEncode(data);
                Interface.SendHttpPost(url, postdata);
            }
            return numNewLogs;
        }

        /// <summary>
        /// Returns true only for a log whose key is already in dJobLogId2Dt; a new key is recorded
        /// with the current time and false is returned. A log lacking LogId or PartId returns false
        /// without anything being recorded.
        /// </summary>
        private bool IsDuplicateJobLog(Dictionary<string, string> jobLog)
        {
            bool bHasLogId = jobLog.ContainsKey("LogId");
            bool bHasPartId = jobLog.ContainsKey("PartId");
            bool bHasJobStartTime = jobLog.ContainsKey("JobStartTime");
            if (jobLog == null ||
                !bHasLogId || !bHasPartId)
            {
                if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
                {
                    PSVCore.TraceUtil.LogMessage("==== Incomplete Log? " + Address + 
                        " logId: " + bHasLogId +
                        " partId: " + bHasPartId);
                }
                return false; // do not process incomplete job logs
            }

            if (dJobLogId2Dt == null)
            {
                dJobLogId2Dt = new Dictionary<string, DateTime>();
            }

            // JobStartTime is part of the key when present; if it is missing that part of the key
            // is left empty, since only LogId and PartId are required above.
            string id = jobLog["LogId"] + "." + jobLog["PartId"] + "." + (bHasJobStartTime ? jobLog["JobStartTime"] : "");

            // For example, LogId 12, PartId 1 and JobStartTime T give the key "12.1.T"; without
            // JobStartTime the key is "12.1.".
            if (dJobLogId2Dt.ContainsKey(id))
            {
                if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
                {
                    PSVCore.TraceUtil.LogMessage("==== Duplicate Log: " + Address + " : " + id);
                }
                return true;
            }
            if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
            {
                PSVCore.TraceUtil.LogMessage("==== New Log: " + Address + " : " + id);
            }
            // The entry is recorded before pruning, so the id just added is under 15 minutes old
            // and survives ReduceJobLogDict.
            dJobLogId2Dt[id] = DateTime.Now;
            
            // periodically remove older job logs
            if (DateTime.Now.Subtract(dJobLogId2Dt_timeLastReduced).TotalMinutes > 15)
            {
                if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
                {
                    PSVCore.TraceUtil.LogMessage("ReduceJobLogDict()");
                }
                // Pruning runs at most once per 15 minutes and only on the path for new logs;
                // duplicates never trigger it.
                ReduceJobLogDict();
                dJobLogId2Dt_timeLastReduced = DateTime.Now;
            }
            return false;
        }

        /// <summary>
        /// Rebuilds the dictionary, keeping only entries younger than 15 minutes. For example, an
        /// id first seen 20 minutes ago is dropped, so the same log arriving again later counts as
        /// new.
        /// </summary>
        private void ReduceJobLogDict()
        {
            Dictionary<string, DateTime> newDict = new Dictionary<string, DateTime>();
            DateTime dtNow = DateTime.Now;
            foreach (KeyValuePair<string, DateTime> kvp in dJobLogId2Dt)
            {
                if (dtNow.Subtract(kvp.Value).TotalMinutes < 15)
                {
                    newDict[kvp.Key] = kvp.Value;
                }
            }
            dJobLogId2Dt = newDict;
        }

        /// <summary>
        /// Writes one CSV row in the column order of CreateJobLogFile's header: collected time,
        /// address, model (saved under ID), serial number, each PjlJobLogs.fields value, then
        /// OKIPAGECOUNT. The device-level columns come from dName2Value, so they hold whatever the
        /// device last reported.
        /// </summary>
        private void Append2CSV(StringBuilder sb, string address, string collected, Dictionary<string, string> jl)
        {
            sb.Append(collected);
            sb.Append("," + address);
            sb.Append("," + PjlJobLogs.ValN(dName2Value, "ID"));
            sb.Append("," + PjlJobLogs.ValN(dName2Value, "PRINTERSERIALNUMBER"));
            string val;
            foreach (string name in PjlJobLogs.fields)
            {
                val = PjlJobLogs.ValN(jl, name);
                if (val != null)
                {
                    // Commas in job log values become spaces to keep the column count; a missing
                    // field gives an empty column, because concatenating null adds nothing.
                    val = val.Replace(',', ' ');
                }
                sb.Append("," + val);
            }
            sb.Append("," + PjlJobLogs.ValN(dName2Value, "OKIPAGECOUNT"));
            sb.Append("\r\n");

        }

        /// <summary>
        /// Adds one JobLog element under the data root, carrying the same values as the CSV row as
        /// attributes; fields missing from the log are left out rather than written empty.
        /// </summary>
        private void AppendJobLog2XML(XmlDocument xd, string address, string collected, Dictionary<string, string> jl)
        {
            XmlElement xe = xd.CreateElement("JobLog");
            xd.DocumentElement.AppendChild(xe);
            xe.SetAttribute("Collected", collected);
            xe.SetAttribute("Address", address);
            xe.SetAttribute("Model", PjlJobLogs.ValN(dName2Value, "ID"));
            xe.SetAttribute("SerialNumber", PjlJobLogs.ValN(dName2Value, "PRINTERSERIALNUMBER"));
            string val;
            foreach (string name in PjlJobLogs.fields)
            {
                val = PjlJobLogs.ValN(jl, name);
                if (val != null)
                {
                    xe.SetAttribute(name, val);
                }
            }
            xe.SetAttribute("PageCount", PjlJobLogs.ValN(dName2Value, "OKIPAGECOUNT"));
        }


        /// <summary>
        /// Static, so it can run before any monitor exists. It throws when no file is configured
        /// and writes the header only when the file does not exist, leaving an existing file
        /// untouched.
        /// </summary>
        public static void CreateJobLogFile()
        {
            string jobLogsFile = PSVCore.PSVAgent.PSVAgentConfig.Local.JobLogsFile;
            if (string.IsNullOrEmpty(jobLogsFile))
            {
                throw new ApplicationException("Job Logs file is not configured.");
            }
            if (!System.IO.File.Exists(jobLogsFile))
            {
                // make sure directory in config file exists
                int i = jobLogsFile.LastIndexOf('\\');
                // Only backslash separators are searched; a path with no backslash, or with one
                // only at index 0, skips directory creation.
                if (i > 0)
                {
                    string dir = jobLogsFile.Substring(0, i);
                    if (!System.IO.Directory.Exists(dir))
                    {
                        System.IO.Directory.CreateDirectory(dir);
                    }
                }
                // The header columns follow Append2CSV's order, and the last column holds
                // OKIPAGECOUNT.
                System.IO.File.WriteAllText(jobLogsFile, "Collected,Address,Model,SerialNumber," + 
                    PjlJobLogs.fields.Join(",") + ",DevicePageCount\r\n");
            }
        }

        /// <summary>
        /// Appends rows that already end in CRLF; the debug copy trims the trailing line break.
        /// </summary>
        private void AppendJobLogFile(string csvJobLogs)
        {
            jlman.wd(csvJobLogs.TrimEnd('\r', '\n'));
            System.IO.File.AppendAllText(PSVCore.PSVAgent.PSVAgentConfig.Local.JobLogsFile, csvJobLogs);
        }
        #endregion public properties & methods

        #region public constructor

        /// <summary>
        /// Monitor the device looking for new job logs.
        /// </summary>
        /// <param name="jlman">Job logs manager</param>
        /// <param name="monPort">Port of the device</param>
        public PjlJobLogsMonitor(JobLogsManager jlman, MonitoredPort monPort)
        {
            // Only Console, Network and Usb ports are accepted; any other type throws before any
            // field is set.
            if (monPort.type != WinIoLibNetPortType.Console &&
                monPort.type != WinIoLibNetPortType.Network &&
                monPort.type != WinIoLibNetPortType.Usb)
            {
                throw new ApplicationException("Port " + monPort.portAddress + " type not supported: " + monPort.type);
            }

            this.monPort = monPort;
            this.jlman = jlman;
            // RunThread tolerates this many caught errors before checking whether the device is
            // still reachable; errorLimit is readonly, so it can only be set here.
            errorLimit = 25;
            
            PSVCore.TraceUtil.LogMessage(Address + " PJL Monitor: " + monPort.level);
        }
        #endregion public constructor

        #region start & stop the monitoring thread

        Thread t;
        public Exception lastError = null;
        ManualResetEvent stopCompletedEvent;

        /// <summary>
        /// Runs RunThread on a background thread. The one-second sleep gives RunThread time to set
        /// State to Running, because AddPjlRequest ignores requests until then.
        /// </summary>
        public void StartThread()
        {
            t = new Thread(RunThread);
            t.IsBackground = true;
            t.Start();
            Thread.Sleep(1000); // give thread time to initialize
        }

        /// <summary>
        /// Current connection. For network ports each batch in
        /// SendRequestsAndProcessResponsesFromNetwork replaces it; for local ports
        /// MonitorLocalPrinter keeps it for the whole run. BeginStop clears its keepReading from
        /// another thread.
        /// </summary>
        PJLcomm pjlComm;
        /// <summary>
        /// Created by MonitorNetworkPrinter; BeginStop sets it to break the network loop's timed
        /// wait.
        /// </summary>
        AutoResetEvent stopWaiting;
        /// <summary>
        /// Manual reset: it stays set until GetAllPjlRequests empties the queue, so a request added
        /// during the network wait wakes WaitAny at once.
        /// </summary>
        ManualResetEvent checkQueue; // signals there are more job logs to be requested
        /// <summary>
        /// Outer loop that restarts the per-port monitor after failures. Duplicate serial, excluded
        /// serial and foreign accounting exceptions end the loop at once. Any other exception
        /// reports the device with code "-100", waits five seconds and is counted. After more than
        /// errorLimit errors, network ports always continue and local ports continue only if the
        /// device answers a ping; the count then starts again from zero.
        /// </summary>
        private void RunThread()
        {
            try
            {
                int errorCount = 0;

                active = true;
                State = States.Running;
                // Created before either monitor method runs, since both of them and
                // AddPjlRequestInternal wait on or set it.
                checkQueue = new ManualResetEvent(false);
                while (active)
                {
                    try
                    {
                        jlman.w("PJL Monitoring Started: " + Address);
                        if (monPort.type == WinIoLibNetPortType.Network)
                        {
                            MonitorNetworkPrinter();
                        }
                        else
                        {
                            MonitorLocalPrinter();
                        }
                        // A monitor method returns normally after a stop request or the exit
                        // marker; the event BeginStop supplied, if any, tells the stopper the loop
                        // has wound down.
                        if (stopCompletedEvent != null)
                        {
                            stopCompletedEvent.Set();
                        }
                        jlman.w("PJL Monitoring Stopped: " + Address);
                    }
                    catch (MultipleConnectionsException e2)
                    {
                        jlman.w("Info: Multiple connections to same device, Model:" + Model + " Ports: " + e2.otherPort + " and " + Address);
                        this.lastError = e2;
                        break;
                    }
                    catch (ExcludedSerialNumberException e2)
                    {
                        jlman.w("Warning: Excluded Serial Number");
                        this.lastError = e2;
                        break;
                    }
                    catch (ManagedByAnotherAccountingToolException e2)
                    {
                        jlman.w("Warning: Managed By Another Accounting Tool, Model: " + Model + " Port: " + Address + " Other Server ID: " + e2.otherServerId);
                        this.lastError = e2;
                        break;
                    }
                    catch (Exception ex)
                    {
                        // pjlComm is assigned only inside the monitor methods and may not exist
                        // yet, so the port type is taken from monPort.
                        if (monPort.type != WinIoLibNetPortType.Network ||
                            jlman.bReportNetDeviceStatus)
                        {
                            // The exception message is passed as the display text; network devices
                            // are reported only when bReportNetDeviceStatus is set.
                            jlman.UpdateDeviceStatus(Address, model, "FALSE", ex.Message, "-100");
                        }
                        jlman.w("Error: " + ex);
                        this.lastError = ex;
                        ++errorCount;
                        Thread.Sleep(5000);
                    }

                    // exit the loop if we can't contact the device
                    if (errorCount > errorLimit)
                    {
                        jlman.w("Error count exceeded");
                        // Network ports never stop because of errors; local ports stop only when
                        // the address cannot be pinged.
                        active = (monPort.type == WinIoLibNetPortType.Network || LocalPorts.CanPingDevice(Address));
                        if (!active)
                        {
                            jlman.w("Device not responding");
                        }
                        errorCount = 0; // keeping checking regardless
                    }
                }
                State = States.NotRunning;
                jlman.w("PJL Monitoring Stopped: " + Address);
                // The manager receives the final NotRunning state once the loop has exited.
                jlman.UpdateStatus(this);
            }
            catch (Exception e)
            {
                PSVCore.TraceUtil.LogError(e);
            }
            finally
            {
                // Only a local port connection is disposed here; network connections are scoped by
                // their own using blocks.
                if (checkQueue != null) checkQueue.Close();
                if (pjlComm != null && pjlComm.IsLocalPort)
                {
                    pjlComm.Dispose();
                }
            }
        }

        /// <summary>
        /// Non-blocking stop called from another thread. It clears active, ends a read in progress
        /// through keepReading and wakes the network wait. RunThread sets the supplied event when
        /// the monitor method returns.
        /// </summary>
        public void BeginStop(ManualResetEvent stopCompletedEvent)
        {
            this.stopCompletedEvent = stopCompletedEvent;
            active = false;
            if (pjlComm != null)
            {
                pjlComm.keepReading = false;
            }
            if (stopWaiting != null)
            {
                stopWaiting.Set();
            }
        }
        #endregion start & stop the monitoring thread

        // Returns true if its time to get the job logs
        bool JobLogIntervalHasExpired()
        {
            // True once JobLogsIntervalSeconds have passed since the last request; a new monitor
            // starts with dtLastJobsRequested at MinValue.
            return RemainingJobLogInterval <= 0;
        }

        #region network printer thread
        /// <summary>
        /// Seconds left before the next scheduled job log request, never below zero. For example,
        /// an interval of 300 with the last request 120 seconds ago gives 180.
        /// </summary>
        public int RemainingJobLogInterval
        {
            get
            {
                return Math.Max((int)PSVCore.PSVAgent.PSVAgentConfig.Local.JobLogsIntervalSeconds - (int)(DateTime.Now.Subtract(dtLastJobsRequested).TotalSeconds), 0);
            }
        }

        /// <summary>
        /// Set whenever printing or a job end is detected.
        /// </summary>
        DateTime dtLastJobDetected = DateTime.MinValue;
        /// <summary>
        /// Time of the last job log request; RemainingJobLogInterval counts from it.
        /// </summary>
        DateTime dtLastJobsRequested = DateTime.MinValue;
        /// <summary>
        /// Time the last PJL response was processed; passed to SaveDeviceProperties.
        /// </summary>
        public DateTime dtLastUpdate = DateTime.MinValue;
        /// <summary>
        /// Time new job logs were last received.
        /// </summary>
        DateTime dtLastJobsReceived = DateTime.MinValue;
        /// <summary>
        /// Each pass sends any queued PJL over a fresh connection, reads an SNMP counter, waits,
        /// and asks the state machine whether to fetch job logs. A counter change after the first
        /// reading counts as printing, while the first reading and an expired interval feed Timer
        /// events. The wait ends early when checkQueue is set and the method returns when
        /// stopWaiting is set. When the SNMP read returns null the rest of the pass is skipped.
        /// </summary>
        private void MonitorNetworkPrinter()
        {
            // Zero means no counter has been read yet, so the first pass skips the wait and takes
            // the Timer branch.
            int lastPages = 0;
            WaitHandle[] watchEvents = new WaitHandle[2];
            using (SnmpMgrUtil su = new SnmpMgrUtil())
            {
                // The initial request carries no USTATUS job or device flags and no USB offline
                // inquiry; queuing it makes the first pass send it.
                string request = PjlInit(false, false, false);
                AddPjlRequest(request);
                stopWaiting = new AutoResetEvent(false);
                // WaitAny index 0 is the stop event and index 1 the queue event; the result is
                // compared with 0 below, so this order matters.
                watchEvents[0] = stopWaiting;
                watchEvents[1] = checkQueue;

                bool DEBUG = PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG;

                while (active)
                {
                    if (DEBUG) { PSVCore.TraceUtil.LogMessage("MonitorNetworkPrinter top of loop state = " + sm.state); }
                    // Even it not time to collect jobs, we will send PJL requests in the
                    // queue because these requests can be used to reset the device.
                    bool exitLoop = pjlRequests.Count > 0 && SendRequestsAndProcessResponsesFromNetwork();
                    // exitLoop is true when we need to exit and reset the device.  The reason for
                    // this is that we don't want to continue to use the device if some Job Logs
                    // are not collected.

                    if (exitLoop)
                    {
                        break;
                    }

                    // The value read here is what the loop compares between passes; null skips the
                    // rest of the pass.
                    int? pageCount = su.GetIntN(Address, "1.3.6.1.4.1.2001.1.1.1.1.100.1.1.1.3.1");
                    if (pageCount != null)
                    {
                        jlman.wd(DateTime.Now + " " + Address + " Page Count: " + pageCount);
                        if (lastPages != 0)
                        {
                            // The wait is the shorter of the remaining interval and
                            // JobLogsSnmpSeconds. For example, 200 seconds remaining with a
                            // 30-second SNMP setting gives a 30-second wait.
                            int nWaitSec = RemainingJobLogInterval;
                            if (nWaitSec > PSVCore.PSVAgent.PSVAgentConfig.Local.JobLogsSnmpSeconds)
                            {
                                // A job will not be detected if it completes in less that
                                // "network job logs wait seconds" and these lines of code
                                // will cause job detection to occur after
                                // "network job logs snmp seconds".
                                nWaitSec = (int)PSVCore.PSVAgent.PSVAgentConfig.Local.JobLogsSnmpSeconds;
                            }
                            jlman.wd("network wait seconds: " + nWaitSec);
                            if (DEBUG) { PSVCore.TraceUtil.LogMessage("network wait seconds: " + nWaitSec); }

                            // Returns 0 for stopWaiting, 1 for checkQueue, or WaitTimeout on
                            // expiry, and anything but 0 continues; the counter compared below is
                            // the one read before the wait.
                            int wait = WaitHandle.WaitAny(watchEvents, nWaitSec * 1000, false);
                            if (wait == 0) // watchEvents[0] - stopWaiting
                            {
                                return;
                            }
                            // else watchEvents[1] - checkQueue.
                            // In this case we need to log status and get new job logs.
                        }

                        if (pageCount != lastPages)
                        {
                            if (lastPages != 0)
                            {
                                jlman.wd("printing detected");
                                dtLastJobDetected = DateTime.Now;
                                sm.ProcessEvent(StateMachine.SmEvents.Detect);
                            }
                            else
                            {
                                // The first reading is treated as a timer tick, so a new monitor
                                // can fetch logs right away.
                                sm.ProcessEvent(StateMachine.SmEvents.Timer);
                            }
                        }
                        if (JobLogIntervalHasExpired())
                        {
                            sm.ProcessEvent(StateMachine.SmEvents.Timer);
                        }
                        if (DEBUG) { PSVCore.TraceUtil.LogMessage("ShouldGetJobLogs() = " + sm.NeedToSendRequest()); }
                        if (sm.NeedToSendRequest())
                        {   
                            bool bGotJobLogs = GetAndProcessJobLogsForNetworkDevice(Address);
                            jlman.wd("job logs processed: " + bGotJobLogs);

                            // This only initialises dtLastJobsReceived on the first pass; after
                            // that ProcessPjlResponse updates it whenever new logs arrive.
                            if (bGotJobLogs || lastPages == 0)
                            {
                                dtLastJobsReceived = (lastPages == 0 && dtLastJobsReceived == DateTime.MinValue) ? DateTime.Now : dtLastJobsReceived;
                            }
                        }

                        // Stored after processing, so the next pass compares against it.
                        lastPages = pageCount == null ? lastPages : (int)pageCount;
                    }
                }
            }
        }

        /// <summary>
        /// Drains the queue over one connection opened for this call. The while loop also picks up
        /// requests queued while the previous batch was in flight, and the returned flag is the one
        /// reported for the last batch taken.
        /// </summary>
        private bool SendRequestsAndProcessResponsesFromNetwork()
        {
            bool exitLoop = false;
            // The using block assigns the pjlComm field, so BeginStop can reach the connection; it
            // is disposed when the batch ends.
            using (pjlComm = new PJLcomm(Address))
            {
                while (pjlRequests.Count > 0)
                {
                    string request = PjlRequestsFromQueue(out exitLoop);
                    jlman.wd(Address + " " + model + " PJL request:\r\n" + request);

                    string pjlResponse = pjlComm.WriteRead(request);
                    ProcessPjlResponse(pjlComm, pjlResponse);
                }
            }
            return exitLoop;
        }

        /// <summary>
        /// Wraps the queued commands between INFO ID and a timestamped ECHO, like the other request
        /// builders; GetAllPjlRequests empties the queue.
        /// </summary>
        private string PjlRequestsFromQueue(out bool exitLoop)
        {
            string request = "@PJL INFO ID\r\n";
            request += GetAllPjlRequests(out exitLoop);
            request += "@PJL ECHO " + DateTime.Now; // use this to guarantee last is a response
            return request;
        }
        #endregion network printer thread

        #region local printer thread

        /// <summary>
        /// Builds the first request sent to a device. It asks for identity, the variables from
        /// PjlGetVars, unsolicited and current status, and optionally the USB offline inquiry. It
        /// then adds either job log enablement plus accounting info, or only device USTATUS,
        /// depending on monPort.level. The network path passes false for every flag and the local
        /// path passes true.
        /// </summary>
        string PjlInit(bool ustatusJob, bool ustatusDevice, bool addUsbOfflineRcv)
        {
            StringBuilder request = new StringBuilder();

            // extra request for troubleshooting
            request.Append("@PJL INFO ID\r\n");

            // request vars cause testing
            request.Append(PSVCore.Assistant.PjlGetVars());

            // Request ustatus DEVICE now so we don't miss anything. We
            // want to wait until we read the response before closing the
            // connection.
            request.Append("@PJL INFO USTATUS\r\n");

            // Unfortunately we need to request various status vars to
            // support SNMP status for USB connections. See the PSV
            // requirements pdf.
            request.Append("@PJL INFO STATUS\r\n");
            request.Append("@PJL INFO OKISTATUS\r\n");

            if (addUsbOfflineRcv)
            {
                request.Append("@PJL INQUIRE OKIUSBOFFLINERCV\r\n");
            }

            // The level is read at call time, so a port lowered to Status by ConfigJobAcctInDevice
            // gets only device USTATUS.
            if (monPort.level == MonitoredPort.Levels.StatusAndJobLogs)
            {
                request.Append(PjlJobLogs.PjlEnableJobLogs(ustatusJob, ustatusDevice));
                request.Append(PjlJobLogs.PjlGetJobAcctInfo());
            }
            else
            {
                request.Append(PjlJobLogs.PjlUstatus("DEVICE", "ON"));
            }
            request.Append("@PJL ECHO " + DateTime.Now); // use this to guarantee last is a response	
            return request.ToString();
        }

        /// <summary>
        /// Sets the default and reboots the printer, which is why EnableUsbOfflineRcv sleeps
        /// afterwards.
        /// </summary>
        private string PjlUsbOfflineRcvEnable()
        {
            return
                "@PJL DEFAULT OKIUSBOFFLINERCV = ENABLE\r\n" +
                "@PJL okisystem reboot=NORMAL\r\n";
        }

        /// <summary>
        /// Entry point for queuing PJL from any thread. Empty input and calls made while the
        /// monitor is not Running are dropped without notice, and the actual queuing runs through
        /// TryLog.
        /// </summary>
        public void AddPjlRequest(string pjl)
        {
            if (string.IsNullOrEmpty(pjl) ||
                this.State != States.Running)
            {
                return;
            }

            PSVCore.TraceUtil.TryLog(new PSVCore.PsvCoreBase.NoArgDelegate(() =>
            {
                AddPjlRequestInternal(pjl);
            }));
        }

        /// <summary>
        /// Pending PJL lines; written under _PjlRequestQueueLock and drained by GetAllPjlRequests,
        /// while the monitor loops read Count without the lock to decide whether to send.
        /// </summary>
        List<string> pjlRequests = new List<string>();
        object _PjlRequestQueueLock = new object();
        /// <summary>
        /// Splits the input on CRLF and queues each non-empty line not already pending, so
        /// identical lines collapse; two INFO STATUS requests before a send become one line. Lines
        /// separated only by LF stay as one entry. It then signals checkQueue to wake the network
        /// wait.
        /// </summary>
        void AddPjlRequestInternal(string pjl)
        {
            lock (_PjlRequestQueueLock)
            {
                foreach (string cmd in System.Text.RegularExpressions.Regex.Split(
                    pjl, @"\r\n"))
                {
                    if (!string.IsNullOrEmpty(cmd) && 
                        !FindInList(pjlRequests, cmd))
                    {
                        pjlRequests.Add(cmd);
                    }
                }
                // Sets the event only if it is not already signalled.
                if (!checkQueue.WaitOne(0, false))
                {
                    checkQueue.Set(); // indicate request is pending
                }
            }
        }

        /// <summary>
        /// Exact, case-sensitive linear comparison against every pending line.
        /// </summary>
        private static bool FindInList(List<string> pjlRequests, string pjl)
        {
            foreach (string p in pjlRequests)
            {
                if (p == pjl)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Joins all queued lines into one CRLF-terminated string, clears the queue and resets
        /// checkQueue. It returns null when only the marker or empty entries were queued. The exit
        /// marker is reported through exitLoop and not sent, while the other lines of the same
        /// batch are still returned.
        /// </summary>
        private string GetAllPjlRequests(out bool exitLoop)
        {
            string pjl = null;
            exitLoop = false;
            try
            {
                lock (_PjlRequestQueueLock)
                {
                    foreach (string cmd in pjlRequests)
                    {
                        if (string.IsNullOrEmpty(cmd))
                        {
                            continue;
                        }
                        if (cmd == pjlExitLoop)
                        {
                            exitLoop = true;
                        }
                        else
                        {
                            // requests from OKIPosManager use \n only
                            pjl += cmd + (cmd.EndsWith("\r\n") ? null : "\r\n");
                        }
                    }
                    pjlRequests.Clear();
                }
                checkQueue.Reset();
            }
            catch (Exception e)
            {
                PSVCore.TraceUtil.LogError(e);
            }
            return pjl;
        }

        /// <summary>
        /// Queues an INFO STATUS request; the answer is handled by the status branch of
        /// ProcessPjlResponse.
        /// </summary>
        public void RequestDeviceStatus()
        {
            AddPjlRequest("@PJL INFO STATUS");
        }
        #region instance variables not thread safe
        /// <summary>
        /// Last status accepted by ProcessPjlResponse; OkayToWriteToDevice reads it for local
        /// ports.
        /// </summary>
        PjlUtil.PjlResponse.StatusInfo _mostRecentStatus;
        readonly int errorLimit;
        #endregion instance variables not thread safe

        /// <summary>
        /// Allows writing unless a local port's last status is not online and the device is not
        /// known to accept data while offline. Network ports, and ports with no status yet, always
        /// allow writing. For example, Online "FALSE" with OKIUSBOFFLINERCV at DISABLE blocks
        /// writing, while ENABLE or a value never reported allows it.
        /// </summary>
        bool OkayToWriteToDevice()
        {
            bool b = true;
            if (monPort.type != WinIoLibNetPortType.Network &&
                _mostRecentStatus != null)
            {
                if (string.IsNullOrEmpty(_mostRecentStatus.Online) || string.Compare(_mostRecentStatus.Online, "TRUE", true) != 0)
                {
                    // could be not 'good' if this isn't a reliably returned PJL value
                    switch (this.UsbOfflineRcv)
                    {
                            // items that allow us to reliably write a device ...
                        case UsbOfflineRcvSupport.Enabled:
                        case UsbOfflineRcvSupport.NotKnown:
                            break;
                        default:
                            b = false;
                            break;
                    }
                }
            }
            return b;
        }

        /// <summary>
        /// Writes through the given connection, gated by OkayToWriteToDevice when asked, and
        /// returns whether the data was written.
        /// </summary>
        bool WriteToDevice(PJLcomm comm, string data, bool bCheckStatusFirst)
        {
            bool bOkToWrite = bCheckStatusFirst ? OkayToWriteToDevice() : true;
            if (bOkToWrite)
            {
                jlman.wd(Address + " " + model + " Writing:\r\n" + data);
                comm.Write(data);
            }
            else
            {
                jlman.wd(Address + " " + model + " device not ready for writing");
            }
            return bOkToWrite;
        }

        object _PjlEcho2CalbackLock = new object();
        /// <summary>
        /// Incremented atomically, so echo keys made within the same DateTime.Now text stay
        /// distinct.
        /// </summary>
        int _PjlCallbackSeq;
        Dictionary<string, PjlCallback> _PjlEcho2Callback;
        /// <summary>
        /// Created lazily; use it only under _PjlEcho2CalbackLock.
        /// </summary>
        private Dictionary<string, PjlCallback> PjlEcho2Callback
        {
            get
            {
                if (_PjlEcho2Callback == null)
                {
                    _PjlEcho2Callback = new Dictionary<string, PjlCallback>();
                }
                return _PjlEcho2Callback;
            }
        }

        public void PjlRequestWithCallback(string pjlRequest, PjlReceivedDelegate callback, object context)
        {
            // The echo text doubles as the lookup key, so a sequence number is appended to keep
            // requests made within the same DateTime.Now text apart in the dictionary.
            string ts = pjlEchoCallback + DateTime.Now + " " + Interlocked.Increment(ref _PjlCallbackSeq);
            PjlCallback callbackInfo = new PjlCallback
            {
                pjlEcho = ts,
                context = context,
                callback = callback,
                pjlRequest = pjlRequest
            };

            lock (_PjlEcho2CalbackLock)
            {
                // Registered before queuing, so the entry exists before any reply can arrive.
                PjlEcho2Callback[ts] = callbackInfo;
            }
            if (!pjlRequest.EndsWith("\r\n"))
            {
                pjlRequest += "\r\n";
            }
            ts += "\r\n";
            pjlRequest += ts; // @PJL ECHO CALLBACK
            AddPjlRequest(pjlRequest);
        }
 
        /// <summary>
        /// Looks up, removes and invokes the callback for an echo text, so each callback fires at
        /// most once and unknown echoes are ignored. The callback runs while the lock is held, and
        /// any exception it throws is logged rather than passed on, so response processing
        /// continues.
        /// </summary>
        private void CallPjlCallback(string pjlEcho)
        {
            try
            {
                PjlCallback callbackInfo;
                lock (_PjlEcho2CalbackLock)
                {
                    if (PjlEcho2Callback.ContainsKey(pjlEcho))
                    {
                        callbackInfo = PjlEcho2Callback[pjlEcho];
                        PjlEcho2Callback.Remove(pjlEcho);
                        callbackInfo.callback(callbackInfo.context);
                    }
                }
            }
            catch (Exception e)
            {
                PSVCore.TraceUtil.LogError(e);
            }
        }

        /// <summary>
        /// Keeps one connection open for the whole run. It first makes sure USB offline receive is
        /// enabled, which may reboot the device, then sends the init request and loops about once
        /// per second. Each pass may queue a job log request when the state machine asks and the
        /// level allows, writes queued PJL when OkayToWriteToDevice permits, and then reads and
        /// processes whatever the device sent. When new logs were written it asks the device to
        /// delete its logs.
        /// </summary>
        private void MonitorLocalPrinter()
        {
            if (pjlComm != null)
            {
                pjlComm.Dispose();
            }
            pjlComm = new PJLcomm(Address);
            // A one-second read timeout keeps each pass short; EnableUsbOfflineRcv raises it for a
            // while and then restores it.
            pjlComm.iMaxWaitSec = 1;

            if (active)
            {
                EnableUsbOfflineRcv(pjlComm, 60);
                string request = PjlInit(true, true, true);
                // The init request bypasses the status check.
                WriteToDevice(pjlComm, request, false);
            }
            while (active)
            {
                if (JobLogIntervalHasExpired())
                {
                    sm.ProcessEvent(StateMachine.SmEvents.Timer);
                }

                // comm error handling can cause some job logs not to be received, so just in case
                if (sm.NeedToSendRequest() &&
                    monPort.level == MonitoredPort.Levels.StatusAndJobLogs)
                {
                    string pjlGetJobLogs = PjlJobLogs.PjlGetAllJobLogs();
                    AddPjlRequest(pjlGetJobLogs);
                    dtLastJobsRequested = DateTime.Now;
                    sm.ProcessEvent(StateMachine.SmEvents.Request);
                }

                // Queued requests stay pending while the device is not writable and are tried
                // again on the next pass.
                if (pjlRequests.Count > 0)
                {
                    if (OkayToWriteToDevice())
                    {
                        bool exitLoop;
                        string pjl = PjlRequestsFromQueue(out exitLoop);
                        // The exit marker clears active, but the rest of the batch is still
                        // written and the following read still runs before the loop ends.
                        if (exitLoop)
                        {
                            active = false; //  exit loop
                        }
                        string msg = "PJL request from: " + model + " @ " + Address + "\r\n" + pjl;
                        jlman.wd(msg);
                        if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
                        {
                            PSVCore.TraceUtil.LogMessage(msg);
                        }
                        // We may wish to block until we read..., and discard any extraneous 
                        // status responses because it can confuse the port manager.
                        pjlComm.Write(pjl);
                    }
                }

                jlman.w("Read: " + Address);
                try
                {
                    string pjlResponse = pjlComm.Read();
                    if (!string.IsNullOrEmpty(pjlResponse) &&
                        ProcessPjlResponse(pjlComm, pjlResponse))
                    {
                        // A true result means new CSV lines were written, so the device is asked
                        // to delete its logs.
                        WriteToDevice(pjlComm, PjlJobLogs.PjlDeleteLogsWithWrapper(), false);
                    }
                }
                catch (Exception ex)
                {
                    jlman.w("Local Port " + Address + " Read Error: " + ex.Message);
                    // Rethrown so RunThread counts the error and restarts the monitor, which
                    // disposes the connection and opens a new one.
                    throw ex;
                }
                Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Asks for OKIUSBOFFLINERCV and, if the answer is DISABLE, sends the enable-and-reboot
        /// commands and then sleeps maxWaitSeconds for the restart. It waits up to maxWaitSeconds
        /// for the answer, reading with a 10-second timeout, and any other answer ends the wait
        /// with no change. The original read timeout is restored, and the result is true only when
        /// the enable was sent.
        /// </summary>
        private bool EnableUsbOfflineRcv(PJLcomm comm, int maxWaitSeconds)
        {
            bool bWaitingForResponse = true;
            bool bEnabledNow = false;
            // Get ready to read INQUIRE OKIUSBOFFLINERCV
            string request = "@PJL INQUIRE OKIUSBOFFLINERCV\r\n@PJL ECHO " + DateTime.Now; // use this to not block forever
            int saveMaxWait = comm.iMaxWaitSec;
            DateTime dtStart = DateTime.Now;
            comm.Write(request);
            comm.iMaxWaitSec = 10;

            jlman.wd("Checking OKIUSBOFFLINERCV support: " + Address);
            while (bWaitingForResponse)
            {
                // Reads up to the ECHO line, so each read ends at the response boundary or at the
                // timeout.
                string pjlResponse = comm.Read("@PJL ECHO");
                if (!string.IsNullOrEmpty(pjlResponse))
                {
                    foreach (PjlUtil.PjlResponse pjl in PjlUtil.GetPjlResponses(pjlResponse))
                    {
                        if (pjl.Command == "INQUIRE" &&
                            pjl.Name == "OKIUSBOFFLINERCV")
                        {
                            if (pjl.Value == "DISABLE")
                            {
                                jlman.wd("Enabling OKIUSBOFFLINERCV support: " + Address);
                                request = PjlUsbOfflineRcvEnable();
                                comm.Write(request);
                                bEnabledNow = true;
                            }
                            bWaitingForResponse = false;
                        }
                    }
                }

                if (bWaitingForResponse)
                {
                    // Stops waiting once maxWaitSeconds have passed without the INQUIRE answer;
                    // because each read can take up to 10 seconds, the total can exceed the limit
                    // by about that much.
                    bWaitingForResponse = DateTime.Now.Subtract(dtStart).TotalSeconds < maxWaitSeconds;
                }
            }
            if (bEnabledNow)
            {
                jlman.wd("Allowing time for printer to restart: " + Address);
                // Sleeps the full maxWaitSeconds so the reboot finishes before PjlInit is written.
                Thread.Sleep(maxWaitSeconds * 1000); // printer will restart
            }
            comm.iMaxWaitSec = saveMaxWait;
            return bEnabledNow;
        }

        // Yet another name/value coding ... simply remember all name/value pairs from the device
        object _Name2Value;
        /// <summary>
        /// Map of every DINQUIRE, INQUIRE and ID value plus status codes and displays, created on
        /// first use and read by VarValN, UsbOfflineRcv, Append2CSV and AppendJobLog2XML.
        /// </summary>
        public Dictionary<string, string> dName2Value
        {
            get
            {
                if (_Name2Value == null)
                {
                    _Name2Value = new Dictionary<string, string>();
                }
                return _Name2Value as Dictionary<string, string>;
            }
        }
        /// <summary>
        /// Returns null when the name was never reported, which keeps an absent value apart from an
        /// empty one.
        /// </summary>
        public string VarValN(string name)
        {
            if (!dName2Value.ContainsKey(name))
            {
                return null;
            }
            return dName2Value[name];
        }

        /// <summary>
        /// Stores the value and forwards it to the manager only when it changed, so repeated
        /// identical answers cause no writes; a value of "?" in quotes is stored locally but not
        /// forwarded.
        /// </summary>
        void SaveNameValue(string name, string value)
        {
            if (!dName2Value.ContainsKey(name) || dName2Value[name] != value)
            {
                dName2Value[name] = value;
                if (value != "\"?\"") // if not queryable
                {
                    jlman.SaveDeviceProperties(dtLastUpdate,
                        Address, name, value);
                }
            }
        }

        /// <summary>
        /// For Ascii printers, until they start supporting "OKIUSBOFFLINERCV = ENABLE"
        /// we need to send the job to the printer hoping the printer is already online
        /// and that the port manager hasn't set the printer to offline via ustatus.
        /// </summary>
        public enum UsbOfflineRcvSupport
        {
            Enabled,
            Disabled,
            NotSupported,
            NotKnown
        }

        /// <summary>
        /// We will not write to the device if a job print may have to wait (in the port
        /// manager's spooler) for the device to come back online (usbOfflineRcv).  This
        /// probably could come back with ustatusOffline, so other devices will not need
        /// go offline when this device goes offline, and the job doesn't have to wait.
        /// If NotKnown, the OKIUSBOFFLINERCV was not supported when we monitored the
        /// device.
        /// </summary>
        public UsbOfflineRcvSupport UsbOfflineRcv
        {
            // Maps the last OKIUSBOFFLINERCV answer case-insensitively: ENABLE and DISABLE map
            // directly, anything containing "?" is NotSupported, and a missing, empty or other
            // value is NotKnown.
            get
            {
                UsbOfflineRcvSupport usbSupport = UsbOfflineRcvSupport.NotKnown;
                string varVal = VarValN("OKIUSBOFFLINERCV");
                if (!string.IsNullOrEmpty(varVal))
                {
                    if (string.Compare(varVal, "ENABLE", true) == 0)
                    {
                        usbSupport = UsbOfflineRcvSupport.Enabled;
                    }
                    else if (string.Compare(varVal, "DISABLE", true) == 0)
                    {
                        usbSupport = UsbOfflineRcvSupport.Disabled;
                    }
                    else if (varVal.Contains("?")) // OKI PrescribeFx does this
                    {
                        usbSupport = UsbOfflineRcvSupport.NotSupported;
                    }
                }

                return usbSupport;
            }
        }

        /// <summary>
        /// Both monitor paths feed it Detect, Timer, Request and Receive events, and
        /// NeedToSendRequest decides when job logs are fetched.
        /// </summary>
        StateMachine sm = new StateMachine();

        /// <summary>
        /// Process a PJL response, publish status, and log job logs
        /// </summary>
        /// <param name="pjlComm">Connection to the printer</param>
        /// <param name="pjlResponse">responses from printer</param>
        /// <returns>True if Job Logs processed</returns>
        public bool ProcessPjlResponse(PJLcomm pjlComm, string pjlResponse)
        {
            if (string.IsNullOrEmpty(pjlResponse))
            {
                return false;
            }
            string msg = "PJL response from: " + model + " @ " + Address + "\r\n" + pjlResponse;
            jlman.wd(msg);
            if (PSVCore.PSVAgent.PSVAgentConfig.Local.DEBUG)
            {
                PSVCore.TraceUtil.LogMessage(msg);
            }

            // Every non-empty response counts as an update and pushes this monitor's state to the
            // manager before any parsing.
            dtLastUpdate = DateTime.Now;
            jlman.UpdateStatus(this);
            StringBuilder sbJobLogs = null;
            bool bSendJobLogsData = PSVCore.PSVAgent.PSVAgentConfig.Local.InterfaceSendJobLogs;
            // Each parsed response takes at most one of the branches below; the status block after
            // them applies whichever branch ran.
            foreach (PjlUtil.PjlResponse pjl1 in PjlUtil.GetPjlResponses(pjlResponse))
            {
                if (pjl1.Command == "ECHO" &&
                    pjl1.Name.StartsWith("CALLBACK"))
                {
                    // The echoed name is rebuilt into the same "@PJL ECHO CALLBACK <time> <n>" key
                    // that PjlRequestWithCallback stored, so only an exact text match fires the
                    // callback.
                    CallPjlCallback("@PJL ECHO " + pjl1.Name);
                }
                else if (pjlComm.IsLocalPort && 
                    pjl1.IsJobEnd)
                {
                    // Job ends count only on local ports; network ports detect printing through
                    // the SNMP counter instead.
                    jlman.wd("Job End Detected");

                    dtLastJobDetected = DateTime.Now;
                    sm.ProcessEvent(StateMachine.SmEvents.Detect);
                }
                else if (pjl1.Command == "DINQUIRE")
                {
                    // The serial number also goes through the SerialNum setter, whose checks can
                    // throw and abandon the rest of this response.
                    SaveNameValue(pjl1.Name, pjl1.Value);
                    if (pjl1.Name == "PRINTERSERIALNUMBER")
                    {
                        SerialNum = pjl1.Value;
                    }
                }
                else if (pjl1.Command == "INQUIRE")
                {
                    SaveNameValue(pjl1.Name, pjl1.Value);
                }
                else if (pjl1.Command == "INFO" && pjl1.Name == "ID")
                {
                    // For example, a value of "OKI XYZ" in quotes is stored as XYZ.
                    model = pjl1.Value.Replace("\"", "").Replace("OKI ", "");
                    SaveNameValue("ID", model); // hack so web page can display Model
                }
                else if (pjl1.IsJobLog)
                {
                    if (sbJobLogs == null)
                    {
                        sbJobLogs = new StringBuilder();
                    }

                    // Returns the number of non-duplicate logs, and only those refresh
                    // dtLastJobsReceived and send Receive.
                    int numLinesAdded = ProcessJobLogs(sbJobLogs, pjl1, bSendJobLogsData);
                    if (numLinesAdded > 0)
                    {
                        dtLastJobsReceived = DateTime.Now;
                        sm.ProcessEvent(StateMachine.SmEvents.Receive);
                    }
                }
                if (pjl1.Status != null)
                {
                    // pjlComm.portType selects the path, so network status is published, and
                    // _mostRecentStatus updated, only when the manager enables network status
                    // reporting.
                    if (pjlComm.portType != WinIoLibNetPortType.Network ||
                        jlman.bReportNetDeviceStatus)
                    {
                        string state = string.Join(";", pjl1.Status.Displays.ToArray());
                        string code = string.Join(";", pjl1.Status.Codes.ToArray());
                        jlman.UpdateDeviceStatus(Address, model, pjl1.Status.Online, state, code);

                        _mostRecentStatus = pjl1.Status;
                    }

                    if (monPort.type == WinIoLibNetPortType.Console &&
                        JobLogsManager.IsStatusMonitoringEnabled())
                    {
                        PSVCore.TraceUtil.TryLog(() =>
                            {
                                PjlStatusMonitor.ProcessPjlStatus(monPort.portAddress, pjl1);
                            });
                    }
                    // Codes and displays are saved joined with semicolons for every port type.
                    SaveNameValue("_Status_Codes", string.Join(";", pjl1.Status.Codes.ToArray()));
                    SaveNameValue("_Status_Displays", string.Join(";", pjl1.Status.Displays.ToArray()));
                }
            }

            // Runs after the loop, so values from this response are already saved; it queues
            // requests rather than writing them.
            if (monPort.level == MonitoredPort.Levels.StatusAndJobLogs &&
                !bJobAccountingConfigured)
            {
                ConfigJobAcctInDevice();
            }

            // The CSV is appended once per response, after all lines are handled, and true tells
            // callers to request log deletion.
            if (sbJobLogs != null &&
                sbJobLogs.Length > 0)
            {
                string csvJobLogs = sbJobLogs.ToString();
                AppendJobLogFile(csvJobLogs);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Queues the job log disable and then the exit marker; GetAllPjlRequests sends the disable
        /// and reports the marker, so the loop ends after that batch.
        /// </summary>
        public void StopJobsLogging()
        {
            string pjlStopLogging = PjlJobLogs.PjlDisableJobLogs(true);
            AddPjlRequest(pjlStopLogging);
            AddPjlRequest(pjlExitLoop);
        }
        #endregion local printer thread

        #region exceptions
        /// <summary>
        /// Carries the other monitor's address, which RunThread logs before stopping.
        /// </summary>
        public class MultipleConnectionsException : ApplicationException
        {
            public string otherPort;
            public MultipleConnectionsException(string otherPort) :
                base("Multiple connections to same device, other port: " + otherPort)
            {
                this.otherPort = otherPort;
            }
        }

        /// <summary>
        /// Carries the server ID found in the device, which RunThread logs before stopping.
        /// </summary>
        public class ManagedByAnotherAccountingToolException : ApplicationException
        {
            public string otherServerId;
            public ManagedByAnotherAccountingToolException(string otherServerId) :
                base("Managed by another accounting tool, other Server ID: " + otherServerId)
            {
                this.otherServerId = otherServerId;
            }
        }

        /// <summary>
        /// Raised by the SerialNum setter for serial numbers in the manager's exclusion list.
        /// </summary>
        public class ExcludedSerialNumberException : ApplicationException
        {
            public ExcludedSerialNumberException(string serialNumber) :
                base("Excluded Serial Number: " + serialNumber)
            {
            }
        }

        #endregion exceptions

        public enum PrinterStatus
        {
            /// <summary>
            /// Printer is online
            /// </summary>
            Ready,
            /// <summary>
            /// Printer is offline
            /// </summary>
            NotReady,
            /// <summary>
            /// Printer online status is not being monitored
            /// </summary>
            NotKnown
        }
    }
}
