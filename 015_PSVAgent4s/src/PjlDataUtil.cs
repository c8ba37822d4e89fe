/*
 * Collects PJL data from every USB device that LocalPorts.GetPjlDevices reports, packs it into one
 * XML document, saves it to a "send" folder and posts every pending file there to the server.
 * PrepareAndSendData drives the flow: PackageXmlData adds header attributes and sends one combined
 * PJL request per device. Each response is parsed into Avar values plus a name-to-value
 * dictionary, the device's job-accounting settings are reconciled, and only new or changed values
 * are kept through the static CachedData. SendFiles then posts each saved file, archives or
 * deletes it on success, and applies the server's reply to the local config flags.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Collections.Specialized;
using System.Linq;

using System.Windows.Forms;
using System.Xml;
using PSVCore;
using PSVCore.PSVAgent;
using PSVCore.Windows;
using PSVCore.Web;
using WinIoLibNet;
using LocalPorts = WinIoLibNet.LocalPorts;

namespace PSVAgent4s
{
    public class PjlDataUtil : WBase
    {
        /// <summary>
        /// The field is static, so it is shared by all instances; it is cleared after the first
        /// PackageXmlData, so only the first document in a process carries print queues.
        /// </summary>
        private static bool sendPrintQueues = true; // needs to write PQ to XML only once

        /// <summary>
        /// The document is saved before sending, so a failed post leaves its file in the folder,
        /// and a later call's SendFiles retries every *.xml still there.
        /// </summary>
        public void PrepareAndSendData()
        {
            XmlDocument xd = PackageXmlData();
            if (PSVAgentConfig.Local.EnableWindowsLogs)
            {
                // Windows job logs are added to the same document before it is saved, so they
                // travel in the same file as the PJL data.
                PSV.Common.Accounting.WinJobLogs.AddJobLogs(xd);
            }
            string saveFolder = PSVAgentConfig.Local.InstallLocation + @"\send"; // prepare data file here for sending
            SaveFile(saveFolder, xd);
            SendFiles(saveFolder);
        }
        
        private void SaveFile(string folder, XmlDocument xd)
        {
            if (!Directory.Exists(folder))
                Directory.CreateDirectory(folder);

            string filename = folder + @"\" + DateTimeUtil.NowDateTimeName() + ".xml";
            if (debug)
                w("Save: " + filename + "\r\n" + xd.OuterXml);

            xd.Save(filename);
        }

        private void SendFiles(string folder)
        {
            string url = GetServerUrl();
            // Without a server URL nothing is posted and saved files stay in the send folder until
            // a later call has one.
            if (string.IsNullOrEmpty(url))
            {
                TraceUtil.LogMessage("Info: Server URL is missing!"); 
                return;
            }
            // The archive folder is the sibling path made by replacing "\send" with "\sent"; it is
            // checked once per call, and only if it exists are sent files moved there instead of
            // deleted.
            bool sentFolderExists = Directory.Exists(folder.Replace("\\send", "\\sent"));
            
            string[] files = Directory.GetFiles(folder, "*.xml");
            foreach (string xmlfile in files)
            {
                // Each file gets its own TryLog, so a load or post failure on one file leaves it
                // in place and the loop goes on to the next.
                TraceUtil.TryLog(delegate
                {
                    TraceUtil.LogMessage("Sending: " + xmlfile);
                    XmlDocument xd = new XmlDocument();
                    xd.Load(xmlfile);
                    if (SendXml(url, xd))
                    {
                        if (sentFolderExists)
                            File.Move(xmlfile, folder.Replace("\\send", "\\sent") + @"\" + Path.GetFileName(xmlfile));
                        else
                            File.Delete(xmlfile);
                    }
                });// TryLog catches the error and moves on
            }
        }

        private bool SendXml(string url, XmlDocument xd)
        {
            string sHttpResponse = HttpPostData(url, xd.OuterXml);
            if (debug)
                w("Server Response: " + sHttpResponse);

            // A null or empty reply counts as failure and keeps the file; any non-empty reply
            // counts as success, even if it later fails to parse in ProcessHttpResponse.
            if (string.IsNullOrEmpty(sHttpResponse))
                return false;

            this.ProcessHttpResponse(sHttpResponse);
            return true;
        }

        /// <summary>
        /// One value for the outgoing XML: key becomes the attribute name "K" + key, pjl is the
        /// name it was looked up under, and value is written as is.
        /// </summary>
        public class Avar {
            public int key;
            public string pjl;
            public string title;
            public string value;

            public Avar(int key, string pjl, string title, string value)
            {
                this.key = key;
                this.pjl = pjl;
                this.title = title;
                this.value = value;
            }
        };

        private XmlDocument PackageXmlData()
        {
            XmlDocument xd = new XmlDocument();
            xd.LoadXml("<data/>");

            xd.DocumentElement.SetAttribute("dt", DateTimeUtil.NowDateTime());

            AddXmlHeader(xd);
            string pjlRequest = PreparePjlRequest();

            // Only USB-type ports are queried; the per-device try block logs a failure and moves
            // on, so one bad device does not stop the others.
            foreach (DeviceID deviceID in LocalPorts.GetPjlDevices((int)WinIoLibNetPortType.USB))
            {
                try
                {
                    string usbport = deviceID.port;
                    string pjlResponse = WriteReadPjl(usbport, pjlRequest);
                    
                    TraceUtil.LogMessage("Get data: " + deviceID.Model + " @ " + deviceID.port + " : " +
                                         (pjlResponse == null ? "null" : pjlResponse.Length + " B"));

                    // A device with no reply adds no PjlPrinter element at all.
                    if (string.IsNullOrEmpty(pjlResponse))
                        continue;

                    Dictionary<string, string> dPjl2Value;
                    List<Avar> pjlVars = this.ParsePJL(pjlResponse, out dPjl2Value);

                    // SetJA may open the same port again for a second PJL write after the main
                    // request has been read.
                    SetJA(usbport, dPjl2Value);
                    XmlElement xePjlPrinter = AddPjlVarsToXml(xd, usbport, pjlVars);
                    if (PSVAgentConfig.Local.EnableDeviceLogs)
                    {
                        AddJobLogs(pjlResponse, xePjlPrinter, xd);
                    }
                }
                catch (Exception ex)
                {
                    TraceUtil.LogMessage("Error geting data from: " + deviceID.Model + " @ " +
                     deviceID.port + " : " + ex.Message +
                             (PSVAgentConfig.Local.DEBUG ? "\r\n" + ex.StackTrace : null));
                }
            }

            if (sendPrintQueues)
            {
                WinPrintQueues.AddPrintQueuesToXml(xd);
                sendPrintQueues = false;
            }

            return xd;
        }
        
        /// <summary>
        /// Brings the device's job-accounting switches in line with EnableDeviceLogs. With logs
        /// enabled and both values reported, sys ON and log OFF produce two commands: sys OFF and
        /// log ON. If the log value is missing, only sys is turned ON. With logs disabled,
        /// whichever of the two is ON is turned OFF.
        /// </summary>
        private void SetJA(string usbport, Dictionary<string, string> dPjl2Value)
        {
            // get device JA settings
            string  currentJASys = GetPjlVal(dPjl2Value, "OKIJOBACCOUNTSYSTEM");
            string  currentJALog = GetPjlVal(dPjl2Value, "OKIACCOUNTLOG");

            if (PSVAgentConfig.Local.DEBUG)
                TraceUtil.LogMessage(usbport + " JA PJL sys: " + currentJASys + " log: " + currentJALog);

            // A missing or "?" system value means the device does not report job accounting, so no
            // command is sent.
            if (currentJASys == null)
                return;
            
            // Appending to a null string with += treats it as empty, so this stays null unless at
            // least one PjlSet command is added.
            string setJAOnOff = null;

            if (PSVAgentConfig.Local.EnableDeviceLogs)
            {
                if (currentJALog != null)
                {
                    if (currentJASys == "ON")
                        setJAOnOff += PJLCommands.PjlSet("OKIJOBACCOUNTSYSTEM", "OFF");
                    if (currentJALog == "OFF")
                        setJAOnOff += PJLCommands.PjlSet("OKIACCOUNTLOG", "ON");
                }
                else
                {
                    if (currentJASys == "OFF")
                        setJAOnOff += PJLCommands.PjlSet("OKIJOBACCOUNTSYSTEM", "ON");
                }
            }
            else
            {
                if (currentJASys == "ON")
                    setJAOnOff += PJLCommands.PjlSet("OKIJOBACCOUNTSYSTEM", "OFF");

                if (currentJALog == "ON")
                    setJAOnOff += PJLCommands.PjlSet("OKIACCOUNTLOG", "OFF");
            }

            if (string.IsNullOrEmpty(setJAOnOff))
                return;
            
            // The batch ends with the same kind of ECHO line that PreparePjlRequest appends to the
            // main request.
            setJAOnOff += @"@PJL ECHO " + DateTime.Now;
            WriteReadPjl(usbport, setJAOnOff);
        }

        /// <summary>
        /// Returns null both when the name is absent and when the device answered with the quoted
        /// question mark.
        /// </summary>
        private static string GetPjlVal(Dictionary<string, string> dPjl2Value, string pjlName)
        {
            string value = (dPjl2Value.ContainsKey(pjlName) ? dPjl2Value[pjlName] : null);
            if (value != @"""?""")
                return value;
            return null;
        }

        private static XmlElement AddPjlVarsToXml(XmlDocument xd, string usbport, IEnumerable<Avar> pjlVars)
        {
            // prepare XML response to send - only changed values were are sent
            var xePjlPrinter = xd.CreateElement("PjlPrinter");
            xd.DocumentElement.AppendChild(xePjlPrinter);
            xePjlPrinter.SetAttribute("Port", usbport);
            foreach (Avar pjlVar in pjlVars)
            {
                // IsValueNewOrChanged is evaluated first, so the cache is updated for every value,
                // including 2640 and 194. Those two are written even when unchanged; for example,
                // a serial number equal to last time's still appears as K194.
                if (CachedData.IsValueNewOrChanged(usbport, pjlVar.key, pjlVar.value) ||
                    pjlVar.key == 2640 /* date&time */ ||
                    pjlVar.key == 194 /* serial # */)
                {
                    xePjlPrinter.SetAttribute("K" + pjlVar.key, pjlVar.value);
                }
            }
            return xePjlPrinter;
        }

        private static void AddJobLogs(string pjlResponse, XmlElement xe, XmlDocument xd)
        {
            // extract the dump from the answer
            string jobLogs = ExtractPjlJobLogs(pjlResponse);

            if (jobLogs == null)
                return;

            var job = xd.CreateElement("PjlJobLogs");
            // Logs are nested as a PjlJobLogs child under this device's PjlPrinter element, in its
            // JobLogs attribute.
            xe.AppendChild(job);
            job.SetAttribute("JobLogs", jobLogs);
        }

        /// <summary>
        /// Returns the text from the upload marker up to, but not including, the next form feed.
        /// For "x@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM=2 ...\f" it returns everything from '@' to just
        /// before '\f'. It returns null if either the marker or the form feed is missing.
        /// </summary>
        private static string ExtractPjlJobLogs(string pjlResponse)
        {
            string pjlStatLog = @"@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM";

            int start = pjlResponse.IndexOf(pjlStatLog);
            if (start < 0)
                return null;
            int end = pjlResponse.IndexOf('\u000C', start + pjlStatLog.Length);
            if (end < 0)
                return null;
            return pjlResponse.Substring(start, end - start);
        }

        private static void AddXmlHeader(XmlDocument xd)
        {
            string computerName = System.Environment.GetEnvironmentVariable("COMPUTERNAME");
            xd.DocumentElement.SetAttribute("ComputerName", computerName);
            // The same COMPUTERNAME value is written under both attribute names.
            xd.DocumentElement.SetAttribute("MachineName", computerName);
            
            string macAddress = WMIutil.GetMACAddress();
            xd.DocumentElement.SetAttribute("MACAddress", macAddress);

            // Local time with seven fractional digits and no UTC offset.
            xd.DocumentElement.SetAttribute("LocalTime", System.DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss.fffffff"));
            xd.DocumentElement.SetAttribute("Version", PSVAgentConfig.Local.DisplayVersion);
        }

        /// <summary>
        /// Builds one request string per cycle. NoJA takes precedence over EnableDeviceLogs. With
        /// NoJA, the job-accounting defaults are set off and logs are deleted. With device logs,
        /// the logs are uploaded before the delete in the same request, so their contents come back
        /// before they are cleared.
        /// </summary>
        private static string PreparePjlRequest()
        {
            string pjlRequest = Assistant.AssistantPJLs();
            pjlRequest += PJLCommands.PjlGetJA(); 
            if (PSVAgentConfig.Local.NoJA)
            {
                pjlRequest += "@PJL DEFAULT OKIJOBACCOUNTSYSTEM=OFF\r\n" +
                              "@PJL DEFAULT OKIACCOUNTLOG=OFF\r\n" +
                              "@PJL DEFAULT OKIJOBACCOUNTSERVERID=0\r\n" +
                              "@PJL DEFAULT OKIJOBACCOUNTLOGFULLMODE=LOGOVERWRITE\r\n" +
                              "@PJL OKIJOBACCOUNTLOGDELETE LOGNUM=ALL\r\n";
            }
            else if (PSVAgentConfig.Local.EnableDeviceLogs)
            {
                pjlRequest += "@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM=ALL\r\n" +
                              "@PJL OKIJOBACCOUNTLOGDELETE LOGNUM=ALL\r\n" +
                              PjlJobLogs.PjlSetOkiTime() + PjlJobLogs.PjlSetUstatus(false, false, 0);
            }

            pjlRequest += @"@PJL ECHO " + DateTime.Now;
            return pjlRequest;
        }
        
        private string HttpPostData(string url, string data)
        {
            w("Sending data to server...");
            if (debug)
                w("URL: " + url);

            // The body is UTF-8 text gzipped and then base64-encoded, posted as "text/custom" with
            // an empty header collection.
            string gzipBase64data = ZipUtil.GzCompressUtf8Base64(data);
            NameValueCollection nvc = new NameValueCollection();
            return HTTPUtil.PostData(url, "text/custom", gzipBase64data, 600, nvc);
        }

        private static string GetServerUrl()
        {
            // Trailing slashes are trimmed so the page name joins with exactly one slash; for
            // example, "server/app/" becomes "server/app/AgentData.aspx".
            return PSVAgentConfig.Local.ServerUrl is string serverUrl && serverUrl.Length > 0 ?
                serverUrl.Trim().TrimEnd('/') + "/AgentData.aspx" : null;
        }

        /// <summary>
        /// Each call opens a new PJLcomm for the port, and the using block disposes it before
        /// returning.
        /// </summary>
        public string WriteReadPjl(string port, string pjlRequest)
        {
            using (PJLcomm pjlComm = new PJLcomm(port))
            {
                pjlComm.debug = PSVAgentConfig.Local.DEBUG;
                if (PSVAgentConfig.Local.DEBUG)
                {
                    pjlComm.wEvent += TraceUtil.LogMessage;
                }

                if (!string.IsNullOrEmpty(pjlRequest) && debug)
                    w("PJL Request " + port + ": \r\n" + pjlRequest);

                var dt1 = DateTime.Now;
                string pjlResponse = pjlComm.WriteRead(pjlRequest);

                if (debug)
                    w("PJL Response " + port + ": time=" + (DateTime.Now.Subtract(dt1)) + ", length=" + pjlResponse.Length + "\r\n" + pjlResponse);
                return pjlResponse;
            }
        }

        /// <summary>
        /// Works in two passes. First it flattens the parser output into dPjl2Value; two statistic
        /// commands are handled specially, one stored as "UsageReport" and one emitted directly as
        /// Avar 4471. Then it walks Assistant.VarList, looks up each var's PJL name in the
        /// dictionary, and emits an Avar for every value found that is not "?".
        /// </summary>
        public List<Avar> ParsePJL(string strResponse, out Dictionary<string, string> dPjl2Value)
        {
            List<Avar> pjlVars = new List<Avar>();

            PJLParser.PjlDictionary pjlDictionary = PJLParser.ParseMultiplePJLCommands(strResponse, true);
            dPjl2Value = new Dictionary<string, string>();
            foreach (KeyValuePair<string, Dictionary<string, string>> pjlCmds in pjlDictionary)
            {
                if (debug)
                    w("= " + pjlCmds.Key);
                
                if (pjlCmds.Key == Assistant.pjlStatisticInfo) // INFO STATISTIC with Report
                {
                    if (pjlDictionary.ContainsKey(Assistant.pjlStatisticInfo))
                    {
                        Dictionary<string, string> pjlStatKeyValues = pjlDictionary[Assistant.pjlStatisticInfo];
                        if (pjlStatKeyValues.ContainsKey("_"))
                            dPjl2Value["UsageReport"] = pjlStatKeyValues["_"];
                    }
                }
                else if (pjlCmds.Key == Assistant.pjlStatisticSystem)
                {
                    string valuePjl = Assistant.pjlStatisticSystem;
                    var pjlStatKeyValues = pjlDictionary[valuePjl];
                    if (pjlStatKeyValues.ContainsKey(valuePjl))
                    {
                        pjlVars.Add(new Avar(4471, valuePjl, "Usage Report Enabled", pjlStatKeyValues[valuePjl]));
                    }
                }
                else
                    foreach (KeyValuePair<string, string> pjlValues in pjlCmds.Value)
                    {
                        if (debug)
                            w(" * " + pjlValues.Key + " = " + pjlValues.Value);

                        // Prefixes are stripped, so "DINQUIRE X" and "INFO X" both land under "X",
                        // and the later entry overwrites the earlier one.
                        string key = pjlValues.Key.Replace("DINQUIRE ", "").Replace("INFO ", "");
                        dPjl2Value[key] = pjlValues.Value;
                    }
            }


            foreach (Assistant.Var var in Assistant.VarList)
            {
                if (var.pjl != null && var.pjl.Length > 0)
                {
                    // For example, "OKIREVISION FOO" is looked up as "FOO"; the two placeholder
                    // names are redirected to OKISTATUS and DISPLAY2.
                    string valuePjl = var.pjl.Replace("OKIREVISION ", "");
                    if (valuePjl == "_STATUS_CODES_")
                        valuePjl = "OKISTATUS";
                    else if (valuePjl == "_STATUS_DISPLAY_")
                        valuePjl = "DISPLAY2";

                    string strValue = dPjl2Value.ContainsKey(valuePjl) ? dPjl2Value[valuePjl] : null;
                    if (strValue != null && strValue != @"""?""")
                    {
                        // Key 597 has its '|' separators turned into commas and is emitted under
                        // key 1321; key 194 loses its surrounding quotes.
                        if (var.key == 597)
                            strValue = strValue.Replace("|", ",");

                        else if (var.key == 194) // serial number 
                            strValue = strValue.Trim(new char[] { '"' });
                        int key = var.key;
                        if (var.key == 597)
                            key = 1321;

                        if (debug)
                            w("VAR: " + var.key + ":" + valuePjl + ":" + var.title + ":" + strValue);

                        pjlVars.Add(new Avar(key, valuePjl, var.title, strValue));

                    }
                }
            }
            return pjlVars;
        }

        /// <summary>
        /// Only the exact strings "true" and "false" change a setting; an absent or other value
        /// leaves config untouched. A reply that is not XML is logged by TryLog and otherwise
        /// ignored.
        /// </summary>
        private void ProcessHttpResponse(string sHttpResponse)
        {
            TraceUtil.TryLog(delegate
            {
                XmlDocument xd = new XmlDocument();
                xd.LoadXml(sHttpResponse);

                // Enable Device  Job Logs
                string bDeviceLogs = xd.DocumentElement.GetAttribute("EnableDeviceLogs");
                if (bDeviceLogs == "true" || bDeviceLogs == "false")
                {
                    PSVAgentConfig.Local.EnableDeviceLogs = (bDeviceLogs == "true");
                }
                
                // Enable Windows Job Logs
                string bWinLogs = xd.DocumentElement.GetAttribute("EnableWindowsLogs");
                if (bWinLogs == "true" || bWinLogs == "false")
                {
                    bool winLogsEnabled = (bWinLogs == "true");
                    if (PSVAgentConfig.Local.EnableWindowsLogs != winLogsEnabled)
                    {
                        // Setup is called only when Windows logs switch on; switching off just
                        // stores the flag.
                        if (winLogsEnabled)
                        {
                            PQDPSetup.EnableWinJobLog();
                        }
                        PSVAgentConfig.Local.EnableWindowsLogs = winLogsEnabled;
                    }
                }
            });
        }

        /// <summary>
        /// A process-wide cache of the last value seen, per port and key, that lets AddPjlVarsToXml
        /// send only differences. The dictionary is created lazily on first access.
        /// </summary>
        private class CachedData
        {
            private static SortedDictionary<string, SortedDictionary<int, DtVal>> _port2key2value;

            private CachedData()
            {
            }

            private static SortedDictionary<string, SortedDictionary<int, DtVal>> port2key2value
            {
                get
                {
                    if (_port2key2value == null)
                    {
                        _port2key2value = new SortedDictionary<string, SortedDictionary<int, DtVal>>();
                    }
                    return _port2key2value;
                }
            }

            public static bool IsValueNewOrChanged(string port, int key, string value)
            {
                if (! port2key2value.ContainsKey(port))
                {
                    port2key2value.Add(port, new SortedDictionary<int, DtVal>());
                }
                SortedDictionary<int, DtVal> key2value = port2key2value[port];
                // For example, the first call for a port and key returns true and stores the
                // value; the same value next time returns false; a different value replaces the
                // stored one and returns true.
                if (key2value.ContainsKey(key) && key2value[key].val == value)
                    return false;
                
                key2value[key] = new DtVal { dt = System.DateTime.Now, val = value };
                return true;
            }

            private class DtVal
            {
                public System.DateTime dt;
                public string val;
            }

        }
    }
}
