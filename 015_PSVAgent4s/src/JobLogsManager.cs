/*
 * Finds USB and network printers whose model is in the configured list, keeps one
 * PjlJobLogsMonitor per port address, and reports their state as text, XML, IPC calls, HTTP posts
 * and a properties file. The constructor registers three of its methods with HttpJobLogs and reads
 * the two feature flags once. BeginStart runs StartThread on a background thread. StartThread
 * walks FindMatchingPorts, reuses or creates monitors, and then swaps in a new address-to-monitor
 * map. Stoping, Restart and the query methods all read that shared map, and some of them take
 * dLock while they enumerate it.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.IO;
using System.Web;
using System.Xml;

using PSVCore;
using WinIoLibNet;
using PSVAgent = PSVCore.PSVAgent;

namespace PSVAgent4s
{
    class JobLogsManager : PsvCoreBase
    {
        //  Yipee!    If I've counted right, time stamps will wrap in the year 10000.
        const string dtFormat = "yyyy-MM-dd'T'HH:mm:ss";

        /// <summary>
        /// Both flags are read once in the constructor, so configuration changes made later are not
        /// seen by the discovery code that tests them.
        /// </summary>
        bool JobLogsEnabled;
        bool StatusMonitoringEnabled;
        /// <summary>
        /// Used as a case-insensitive set of model names filled from the configuration. Every value
        /// is 0, and only the keys are looked up.
        /// </summary>
        Dictionary<string, int> _Models;
        /// <summary>
        /// A case-insensitive set of serial numbers. Entries from the configuration hold 0, and
        /// entries added by StopJobsLogging hold 1.
        /// </summary>
        Dictionary<string, int> _ExcludedSNs;

        /// <summary>
        /// Holds the most recent background thread, whether it is starting, stopping or restarting.
        /// BeginStart checks whether it is alive, while BeginStoping and BeginRestart simply
        /// overwrite it.
        /// </summary>
        Thread t;

        public DateTime dtStarted;
        public Exception lastError;
        public wDelegate statusEvent;
        public wDelegate statusEventXml;
        internal bool bReportNetDeviceStatus;

        /// <summary>
        /// Maps a port address to its monitor. StartThread replaces the whole map rather than
        /// editing it.
        /// </summary>
        Dictionary<String, PjlJobLogsMonitor> dAddress2Monitor = new Dictionary<string, PjlJobLogsMonitor>();
        Object dLock = new Object();

        public JobLogsManager()
        {
            // Registers EnumPorts, GetProperties and PjlRequestWithCallback, so the HTTP side can
            // list ports, read properties and send PJL requests through this instance.
            AssigneHttpProcessingDelegates();

            JobLogsEnabled = IsJobLoggingEnabled();
            StatusMonitoringEnabled = IsStatusMonitoringEnabled();

            TraceUtil.LogMessage("PJL Mananger started. Monitoring Status: " + StatusMonitoringEnabled + " JobLogs: " + JobLogsEnabled);
        }

        public static bool IsJobLoggingEnabled()
        {
            // Job logging needs the "JL" feature, a log file, a model list and a nonzero interval.
            // If any one is missing, it is off.
            return PSVAgent.Features.IsFeatureSupported("JL") && !String.IsNullOrEmpty(PSVAgent.PSVAgentConfig.Local.JobLogsFile)
                && !String.IsNullOrEmpty(PSVAgent.PSVAgentConfig.Local.JobLogsModels)
                && PSVAgent.PSVAgentConfig.Local.JobLogsIntervalSeconds != 0;
        }

        public static bool IsStatusMonitoringEnabled()
        {
            // Status monitoring needs the "STS" feature plus either Win32 status or a status log
            // file.
            return PSVAgent.Features.IsFeatureSupported("STS") && (PSVAgent.PSVAgentConfig.Local.StatusWin32 || !String.IsNullOrEmpty(PSVAgent.PSVAgentConfig.Local.StatusLogFile));
        }

        public static bool IsConfigured()
        {
            return IsJobLoggingEnabled() || IsStatusMonitoringEnabled();
        }

        void AssigneHttpProcessingDelegates()
        {
            HttpJobLogs.EnumPortsDelegate = EnumPorts;
            HttpJobLogs.VarValsDelegate = GetProperties;
            HttpJobLogs.UpdatePropertiesDelegate = PjlRequestWithCallback;
        }
        /// <summary>
        /// Built once on first read. For example, a configured list of "M1, m2" gives the keys "M1"
        /// and "m2", and because the comparer ignores case, a lookup of "M2" matches.
        /// </summary>
        Dictionary<string, int> Models
        {
            get
            {
                if (_Models == null)
                {
                    _Models = new Dictionary<string, int>(StringComparer.InvariantCultureIgnoreCase);
                    if (!String.IsNullOrEmpty(PSVAgent.PSVAgentConfig.Local.JobLogsModels))
                        foreach (string s in PSVAgent.PSVAgentConfig.Local.JobLogsModels.Split(','))
                            _Models[s.Trim()] = 0;
                }
                return _Models;
            }
        }

        /// <summary>
        /// Unlike Models, this getter rereads the configuration on every call and writes each
        /// configured serial with value 0. A configured serial that StopJobsLogging had set to 1 is
        /// therefore reset to 0. Entries are only ever added, never removed.
        /// </summary>
        public Dictionary<string, int> ExcludedSNs
        {
            get 
            {
                if (_ExcludedSNs == null)
                    _ExcludedSNs = new Dictionary<string, int>(StringComparer.InvariantCultureIgnoreCase);
                if(PSVAgent.PSVAgentConfig.Local.JobLogsExcludeSNs != null)
                    foreach(string s in PSVAgent.PSVAgentConfig.Local.JobLogsExcludeSNs.Split(','))
                        _ExcludedSNs[s.Trim()] = 0;
                return _ExcludedSNs; 
            }
        }

        /// <summary>
        /// Discovery is lazy and runs only as the caller enumerates. USB ports are always scanned,
        /// and network addresses only when job logging is on.
        /// </summary>
        public IEnumerable<MonitoredPort> FindMatchingPorts()
        {
            foreach (MonitoredPort port in FindMatchingUsbPorts(Models))
                yield return port;

            if (JobLogsEnabled)
                foreach (MonitoredPort port in FindMatchingNetAddreses(Models))
                    yield return port;
        }

        /// <summary>
        /// For each USB port there are three outcomes. A model in dModels gives level
        /// StatusAndJobLogs. Any other model is kept at the default level, but only when status
        /// monitoring is on. Otherwise the port is skipped.
        /// </summary>
        public IEnumerable<MonitoredPort> FindMatchingUsbPorts(Dictionary<string, int> dModels)
        {
            wd("USB Discovery");
            foreach (string p in WinIoLibNet.LocalPorts.Discover(WinIoLibNetPortType.Usb))
            {
                MonitoredPort port = new MonitoredPort() { portAddress = p };
                try
                {
                    DeviceID dev = new DeviceID(p);
                    wd(p + " : " + dev.Model + " : " + dev.Manufacturer + " PJL:" + dev.HasPJL);

                    // Only devices that report both IsVELROTRO and HasPJL are candidates at all.
                    if (!dev.IsVELROTRO || !dev.HasPJL)
                        continue;

                    port.deviceModel = dev.Model;

                    if (JobLogsEnabled)
                    {
                        //  Select ports for job logging AND/OR status collection
                        string m = dev.Model.ToUpper();
                        // The model is upper-cased before the lookup, so a dModels argument whose
                        // comparer is case-sensitive must hold upper-case keys.
                        if (!String.IsNullOrEmpty(m) && dModels.ContainsKey(m))
                            port.level = MonitoredPort.Levels.StatusAndJobLogs;
                        else
                            if (!StatusMonitoringEnabled)
                                continue;
                    }
                    else
                    {
                        if (!StatusMonitoringEnabled)
                            continue;
                    }
                }
                catch (Exception ex)
                {
                    // An exception on one port is logged and that port is skipped, so the
                    // remaining ports are still discovered.
                    wError(ex);
                    continue;
                }

                // The yield sits outside the try because C# does not allow yield return inside a
                // try block that has a catch clause.
                TraceUtil.LogMessage("Detected Port: " + port.portAddress + " Monitoring Level: " + port.level);

                // This checks the configuration again instead of using the cached
                // StatusMonitoringEnabled field.
                if (IsStatusMonitoringEnabled())
                    PjlStatusMonitor.SetDeviceModel(port.portAddress, port.deviceModel);

                yield return port;
            }

        }

        /// <summary>
        /// Applies the same VELROTRO and PJL filter with no model match and no exception handling.
        /// An error on any port ends the enumeration.
        /// </summary>
        public static IEnumerable<DeviceID> FindUsbOkiPjlDevices()
        {
            foreach (string p in WinIoLibNet.LocalPorts.Discover(WinIoLibNetPortType.Usb))
            {
                DeviceID dev = new DeviceID(p);
                if (dev.IsVELROTRO && dev.HasPJL)
                    yield return dev;
            }
        }

        /// <summary>
        /// The driver name from PQDPSetup is only logged. The model name read over SNMP for the
        /// single OID decides the match, upper-cased, and each match yields a UsbNetPrint port at
        /// the default level.
        /// </summary>
        public IEnumerable<MonitoredPort> FindMatchingNetAddreses(Dictionary<string, int> dModels)
        {
            List<string> SelectedPrinters = new List<string>();
            foreach (Dictionary<String, String> dInfo in PQDPSetup.EnumNetworkPrinters(dModels.Keys))
            {
                String sAddress = dInfo["IP Address"];
                String sModel = dInfo["Printer Driver"];
                SelectedPrinters.Add(sAddress);
                w("Job Logs try: " + sAddress + " : " + sModel);
            }

            Dictionary<string, Dictionary<string, string>> addr2SNMPvals;
            // The using block sits inside an iterator, so the SNMP manager is disposed when
            // enumeration finishes or when the caller's foreach exits early.
            using (SnmpMgrUtil mgr = new SnmpMgrUtil())
            {
                mgr.wEvent += new wDelegate(w);
                addr2SNMPvals = mgr.GetAsync(SelectedPrinters, new string[] { "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0" }, 3);
                foreach (KeyValuePair<string, Dictionary<string, string>> kv in addr2SNMPvals)
                {
                    String address = kv.Key;
                    String sModelName = SnmpMgrUtil.GetVal(kv.Value, "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0");
                    if (!String.IsNullOrEmpty(sModelName) && dModels.ContainsKey(sModelName.ToUpper()))
                        yield return new MonitoredPort() { type = WinIoLibNetPortType.UsbNetPrint, portAddress = address };
                    else
                        w("Job Logs model not match: " + address + " : " + sModelName);
                }
            }
        }

        public void BeginStart()
        {
            // Throws when neither feature is configured, so callers can test IsConfigured first.
            if (!IsConfigured())
                throw new ApplicationException("Not configured.");
            // A second call while the previous thread is still alive does nothing.
            if (t == null || !t.IsAlive)
            {
                t = new Thread(StartThread);
                t.IsBackground = true;
                t.Start();
            }
        }

        public IEnumerable<KeyValuePair<string, string>> EnumPorts()
        {
            // Copies address and model pairs under the lock, so callers can enumerate the result
            // without holding dLock.
            List<KeyValuePair<string, string>> ports = new List<KeyValuePair<string, string>>();
            lock (dLock)
            {
                foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
                {
                    ports.Add(new KeyValuePair<string, string>(jlm.Address, jlm.Model));
                }
            }
            return ports;
        }

        public Dictionary<string, string> GetName2Value(string port)
        {
            // Returns null for an unknown port. A known port returns the monitor's own dictionary,
            // not a copy.
            if (!dAddress2Monitor.ContainsKey(port))
                return null;
            return dAddress2Monitor[port].dName2Value;
        }

        public IEnumerable<KeyValuePair<string, string>> GetProperties(string port)
        {
            if (dAddress2Monitor.ContainsKey(port))
                foreach (KeyValuePair<string, string> kv in dAddress2Monitor[port].dName2Value)
                {
                    // Skips any value that is exactly a question mark in double quotes. An unknown
                    // port yields nothing.
                    if (kv.Value != "\"?\"")
                        yield return kv;
                }
        }

        private void StartThread()
        {
            try
            {
                // A fresh map is built so that monitors for ports not discovered this time drop
                // out when it is swapped in. This method does not stop their threads.
                Dictionary<string, PjlJobLogsMonitor> new_dAddress2Monitor = new Dictionary<string, PjlJobLogsMonitor>();
                dtStarted = DateTime.Now;
                w("Starting Monitoring... ");
                if (JobLogsEnabled)
                {
                    PjlJobLogsMonitor.CreateJobLogFile();
                    w("Job Logs Models: " + PSVAgent.PSVAgentConfig.Local.JobLogsModels);
                }
                // Publishes the status once before discovery starts, with no monitor marked.
                UpdateStatus(null);

                foreach (MonitoredPort port in FindMatchingPorts())
                {
                    PjlJobLogsMonitor jlm = null;
                    //  already started?
                    bool bStartThread = false;
                    // A USB port's existing monitor is always reused, even when stopped; a network
                    // monitor that is NotRunning is replaced by a fresh one so its thread is started again.
                    if (dAddress2Monitor.ContainsKey(port.portAddress))
                    {
                        // A UsbNetPrint port, which comes from network discovery, keeps its
                        // existing monitor. Any other port gets a new monitor when the existing
                        // one is NotRunning.
                        if (port.type == WinIoLibNetPortType.UsbNetPrint)
                            jlm = dAddress2Monitor[port.portAddress];
                        else
                            jlm = dAddress2Monitor[port.portAddress].State == PjlJobLogsMonitor.States.NotRunning ? null : dAddress2Monitor[port.portAddress];
                    }
                    if (jlm == null)
                    {
                        jlm = new PjlJobLogsMonitor(this, port);
                        bStartThread = true;
                    }

                    lock (dLock)
                    {
                        // Only the new map is written here. Readers keep seeing the old map until
                        // the swap below.
                        new_dAddress2Monitor[port.portAddress] = jlm;
                    }

                    //  If this port is already being monitored, there is no need
                    //  to start it again.
                    if (bStartThread)
                    {
                        w("Start Monitoring: " + port.portAddress + " level: " + port.level);
                        jlm.StartThread();
                    }
                }
                // A single reference assignment makes all the discovered monitors visible at once.
                // If an exception occurs before this line, the old map stays in place.
                dAddress2Monitor = new_dAddress2Monitor;
                w("Starting Monitoring Done.");
            }
            catch (Exception ex)
            {
                // Errors are logged and kept in lastError, and GetStatusXml reports that error's
                // message.
                TraceUtil.LogError(ex);
                lastError = ex;
            }
        }

        public void BeginStoping()
        {
            if (dAddress2Monitor == null)
                return;
            // Starts unconditionally and replaces t, even if a start thread is still running.
            t = new Thread(Stoping);
            t.IsBackground = true;
            t.Start();
        }

        public void Stoping()
        {
            w("Stop Job Logs...");
            // Each monitor gets its own event through BeginStop, and the loop index fills the
            // array.
            ManualResetEvent[] done = new ManualResetEvent[dAddress2Monitor.Count];
            int n_done = 0;
            foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
            {
                w("Stop Jobs Logs: " + jlm.Address);
                ManualResetEvent mre = new ManualResetEvent(false);
                done[n_done] = mre;
                jlm.BeginStop(mre);
                n_done++;
            }

            // WaitHandle.WaitAll throws on an empty array, so the wait and the "Stopped." event
            // happen only when at least one monitor existed.
            if (n_done > 0)
            {
                // The timeout equals the job-log interval. For example, an interval of 30 seconds
                // waits up to 30000 ms, then logs "Timeout" and carries on.
                Boolean b = WaitHandle.WaitAll(done, (int)PSVAgent.PSVAgentConfig.Local.JobLogsIntervalSeconds * 1000);
                w("Stop Jobs Logs: " + (b ? "Done" : "Timeout"));
                if (statusEvent != null)
                    statusEvent("Stopped.");
            }
        }

        public void RequestDeviceStatuses()
        {
            // Forwards the request to every monitor without taking dLock.
            foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
            {
                jlm.RequestDeviceStatus();
            }
        }

        /// <summary>
        /// For example, two monitors on ports A and B, with B passed as jlm1 and only B updated,
        /// give "Monitoring: A(M1 ), B(M2*12:30:05)". A monitor whose dtLastUpdate is MinValue
        /// shows no time.
        /// </summary>
        public string GetStatus(PjlJobLogsMonitor jlm1)
        {
            if (dAddress2Monitor != null)
            {
                string sStatus = "Monitoring: ";
                int iprt = 0;
                foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
                {
                    if (iprt > 0)
                        sStatus += ", ";
                    sStatus += jlm.Address + "(" + jlm.Model + (jlm == jlm1 ? "*" : " ") + (jlm.dtLastUpdate != DateTime.MinValue ? jlm.dtLastUpdate.ToString("HH:mm:ss") : null) + ")";

                    iprt++;
                }
                return sStatus;
            }
            else
                return "Not Running";
        }

        public XmlDocument GetStatusXml()
        {
            XmlDocument xd = new XmlDocument();
            // The Fields element gives a display caption for each attribute that a Device element
            // may carry.
            xd.LoadXml("<JobLogsStatus><Fields Port='Port Address' Model='Model Name' SerialNum='Serial Number' LastUpdate='Last Update' Accounting='Job Logging' MonitoringState='Monitoring' LastError='Last Error'/></JobLogsStatus>");
            // Started uses dtFormat, while each device's LastUpdate below uses DateTime's default
            // ToString.
            xd.DocumentElement.SetAttribute("Started", dtStarted.ToString(dtFormat));
            xd.DocumentElement.SetAttribute("Models", PSVAgent.PSVAgentConfig.Local.JobLogsModels);
            xd.DocumentElement.SetAttribute("IntervalSeconds", PSVAgent.PSVAgentConfig.Local.JobLogsIntervalSeconds.ToString());
            xd.DocumentElement.SetAttribute("ServerID", PSVAgent.PSVAgentConfig.Local.ServerID);

            if (lastError != null)
                xd.DocumentElement.SetAttribute("LastError", lastError.Message);

            lock (dLock)
            {
                foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
                {
                    // A newline whitespace node before each Device puts every device on its own
                    // line in the output.
                    xd.DocumentElement.AppendChild(xd.CreateWhitespace("\r\n"));
                    XmlElement xe = xd.CreateElement("Device");
                    xd.DocumentElement.AppendChild(xe);
                    xe.SetAttribute("Port", jlm.Address);
                    xe.SetAttribute("Model", jlm.Model);
                    // SerialNum, Accounting and LastError are left out when null, rather than
                    // written as empty.
                    if (jlm.SerialNum != null)
                        xe.SetAttribute("SerialNum", jlm.SerialNum);
                    xe.SetAttribute("LastUpdate", jlm.dtLastUpdate.ToString());
                    if (jlm.Accounting != null)
                        xe.SetAttribute("Accounting", jlm.Accounting);
                    xe.SetAttribute("MonitoringState", jlm.State.ToString());
                    if (jlm.lastError != null)
                        xe.SetAttribute("LastError", jlm.lastError.Message);
                }
            }
            return xd;
        }

        public string StopJobsLogging(string port)
        {
            // Returns null for an unknown port. Otherwise it returns the serial, which can itself
            // be null, after the monitor is set to Excluded.
            if (!dAddress2Monitor.ContainsKey(port))
                return null;

            PjlJobLogsMonitor jlm = dAddress2Monitor[port];
            string sn = jlm.SerialNum;
            jlm.StopJobsLogging();
            jlm.State = PjlJobLogsMonitor.States.Excluded;
            // Adds the serial with value 1 to the in-memory exclusion set; a serial not yet read
            // is not added.
            if (sn != null)
                ExcludedSNs[sn] = 1;
            return sn;
        }

        public string ProcessAction(string request)
        {
            XmlDocument xdRequest = new XmlDocument();
            // A malformed request makes LoadXml throw. Only the root element's action attribute,
            // and for StopJobsLogging its port attribute, are read.
            xdRequest.LoadXml(request);
            XmlElement xe = xdRequest.DocumentElement;
            string action = xe.GetAttribute("action");
            switch (action)
            {
                case "StopJobsLogging":
                    XmlDocument xdResponse = new XmlDocument();
                    xdResponse.LoadXml("<JobLogsManager/>");
                    string SerialNumber = StopJobsLogging(xe.GetAttribute("port"));
                    xdResponse.DocumentElement.SetAttribute("actionResponse", action);
                    xdResponse.DocumentElement.SetAttribute("SerialNumber", SerialNumber);
                    return xdResponse.OuterXml;
                case "JobLogsStatusXml":
                    return GetStatusXml().OuterXml;
            }
            // Any action other than the two cases reaches this throw.
            throw new ApplicationException("Unknown Job Logs Action: " + action);
        }

        /// <summary>
        /// Sends the text status to statusEvent and the IPC monitor, and the XML status to
        /// statusEventXml. Exceptions are logged and not rethrown, so a failing listener does not
        /// reach the monitor that called this method.
        /// </summary>
        public void UpdateStatus(PjlJobLogsMonitor jlm1)
        {
            try
            {
                if (statusEvent != null)
                    statusEvent(GetStatus(jlm1));
                if (statusEventXml != null)
                    statusEventXml(GetStatusXml().OuterXml);
                if (Agent4Service.HasMonitor)
                {
                    string s = GetStatus(jlm1);
                    Agent4Service.IpcCallMonitor("ServiceStatus", new string[] { s });
                }
            }
            catch (Exception ex)
            {
                TraceUtil.LogError(ex);
            }
        }


        //   On device status change, update status.
        //
        //   if configured for Inferface listen for status messages and post status changes to URL.
        // 
        public void UpdateDeviceStatus(string port, string model, string online, string displays, string codes)
        {
            try
            {
                // Taken once, so the IPC call and the HTTP post carry the same culture-formatted
                // timestamp.
                string dts = DateTime.Now.ToString();
                if (Agent4Service.HasMonitor)
                {
                    Agent4Service.IpcCallMonitor("DeviceStatus", new string[] { dts, port, model, online, displays, codes });
                }
                // The HTTP post goes out only when USB status sending is on and a URL is set.
                if (PSVAgent.PSVAgentConfig.Local.InterfaceSendUsbStatus)
                {
                    string url = PSVAgent.PSVAgentConfig.Local.InterfaceHttpPostUrl;
                    if (!string.IsNullOrEmpty(url))
                    {
                        HttpSendStatus(url, dts, port, model, online, displays, codes);
                    }
                }
            }
            catch (Exception ex)
            {
                TraceUtil.LogError(ex);
            }
        }

        private string Enc(string s)    // URLEncode
        {
            // Null and empty values are passed through unchanged, and the string concatenation in
            // HttpSendStatus turns a null into an empty parameter value.
            return (string.IsNullOrEmpty(s) ? s : HttpUtility.UrlEncode(s));
        }

        private void HttpSendStatus(string url, string dts, string port, string model, string online, string displays, string codes)
        {
            // Builds form parameters. For example, a port of "USB 1" is encoded as "USB+1", giving
            // "&port=USB+1".
            string param = "type=Status&date=" + Enc(dts) + "&port=" + Enc(port) + "&model=" + Enc(model)
                + "&online=" + Enc(online) + "&displays=" + Enc(displays) + "&codes=" + Enc(codes);
            Interface.SendHttpPost(url, param);
        }

        public void SaveDeviceProperties(DateTime dt, string port, string name, string value)
        {
            try
            {
                // Appends one comma-separated line: a timestamp in dtFormat, then the port, name
                // and value. Values are written without quoting.
                File.AppendAllText(PropertiesFilePath(), dt.ToString(dtFormat) + "," + port + "," + name + "," + value + "\r\n");
            }
            catch
            {
            }
        }

        private string PropertiesFilePath()
        {
            string LogDir = PSVAgent.PSVAgentConfig.Local.InstallLocation;
            // The file lives in the install folder, with a backslash joining the folder and the
            // file name.
            return LogDir + @"\Properties.txt";
        }

        /// <summary>
        /// Runs on the caller's thread. It stops synchronously first, then clears the map so every
        /// discovered port gets a new monitor, then discovers again.
        /// </summary>
        void Restart()
        {
            if (dAddress2Monitor != null)
                Stoping();
            dAddress2Monitor = new Dictionary<string, PjlJobLogsMonitor>();
            StartThread();
        }

        public void BeginRestart()
        {
            // Unlike BeginStart, this does not check whether a thread is already running.
            t = new Thread(Restart);
            t.IsBackground = true;
            t.Start();
        }

        internal PjlJobLogsMonitor IsDuplicateSerialNum(PjlJobLogsMonitor jlm1)
        {
            lock (dLock)
            {
                foreach (PjlJobLogsMonitor jlm in dAddress2Monitor.Values)
                {
                    // Matches any other monitor with an equal serial. String == treats two null
                    // serials as equal, so two monitors whose serials are not yet read match each
                    // other.
                    if (jlm != jlm1 && jlm.SerialNum == jlm1.SerialNum)
                        return jlm;
                }
            }
            return null;
        }

        /// <summary>
        /// Describes the same signature as PjlRequestWithCallback.
        /// </summary>
        public delegate void PjlRequestDelegate(string address, string pjlRequest, PjlJobLogsMonitor.PjlReceivedDelegate callback, Object context);
        public void PjlRequestWithCallback(string address, string pjlRequest, PjlJobLogsMonitor.PjlReceivedDelegate callback, Object context)
        {
            // An unknown address returns silently and the callback is never called.
            if (!dAddress2Monitor.ContainsKey(address))
                return;
            PjlJobLogsMonitor jlm = dAddress2Monitor[address];
            jlm.PjlRequestWithCallback(pjlRequest, callback, context);
        }

    }
}
