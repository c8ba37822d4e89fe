/*
 * Partial class of the setup form that holds its communication code and its diagnostic button
 * handlers. It talks to the running Windows service over IPC, either with plain action strings or
 * with XML requests. It checks and saves the interface settings (HTTP POST URL, TCP address and
 * port, HTTP listen URL) to the local agent config, then restarts the service. It also runs
 * interactive tests for PJL connections, SNMP get, walk and traps, an HTTP listener, card readers
 * and auth-device discovery. Shared form fields link the handlers: pjlComm is the current PJL
 * connection, jlman the job-logs manager, crl the active card-reader monitor and t1 the latest
 * background thread. Handlers that may run off the UI thread update controls through Invoke or
 * BeginInvoke.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using PSVCore;
using System.Diagnostics;

using Microsoft.Win32;
using PSVCore.ArcSupport;
using PSVCore.Pq;
using PSVCore.PSVAgent;
using WinIoLibNet;
using System.Web;
using System.ComponentModel.Design;
using System.ServiceProcess;
using System.Threading;
using System.Net;
using System.Net.NetworkInformation;
using PSVAgent4s;
using System.Collections.Concurrent;
using nsoftware.IPWorksSSNMP;
using System.Text.RegularExpressions;
using PSVCore.Monitor;
using System.Xml;
using System.Configuration.Install;
using PSVCore.Printing;
using PSVCore.Botsai;

namespace PSVAgent4s
{
    partial class Agent4SetupForm
    {
        /// <summary>
        /// Disables the given control while the IPC call blocks for up to 60 seconds, then
        /// re-enables it in finally, even when the call fails. Any exception is logged and turns
        /// into a null result, so callers get null both on failure and on a reply with no message
        /// lines.
        /// </summary>
        private string SendIpcMessage(string action, Control control)
        {
            try
            {
                ChangeControlEnabled(control, false);
                w(action + " ... ");
                DateTime t1 = DateTime.Now;
                string s = CallIpc(action);
                // Elapsed time is logged only in debug mode, measured from just before the call.
                if (debug) w("Total time: " + DateTime.Now.Subtract(t1));
                return s;
            }
            catch (Exception e)
            {
                TraceUtil.LogError(e);
                w("Error: calling service failed; Make sure that service is running.");
                return null;
            }
            finally
            {
                ChangeControlEnabled(control, true);
            }
        }

        /// <summary>
        /// Sends an argument-less action to the "PSVAgent4s" IPC endpoint. A non-OK status is only
        /// logged, not thrown, so any message lines in that reply are still returned. A missing
        /// response throws, and SendIpcMessage(action, control) catches it.
        /// </summary>
        private string CallIpc(string action)
        {
            PSVCore2.Remoting.IpcMessageResponse ipcResponse = PSVCore2.Remoting.IpcSender.SendMessage("PSVAgent4s", action, null, null, TimeSpan.FromSeconds(60));
            if (ipcResponse == null) throw new Exception("No response from service");
            if (ipcResponse.Status != "OK") w(action + ": " + ipcResponse.Status);
            string s = null;
            // Joins the reply lines with CRLF; s starts as null so no separator comes before the
            // first line. For example, ["a","b"] becomes "a\r\nb", and a reply with no Message
            // array gives null.
            if (ipcResponse.Message != null) foreach (string ss in ipcResponse.Message) { if (s != null) s += "\r\n"; s += ss; }
            return s;
        }

        /// <summary>
        /// Stricter variant: it passes the message as a single argument, throws on a missing reply
        /// or any status other than "OK", and returns only the first reply line. Nothing is caught
        /// here, so exceptions reach the caller.
        /// </summary>
        private string SendIpcMessage(string action, string message)
        {
            PSVCore2.Remoting.IpcMessageResponse ipcResponse = PSVCore2.Remoting.IpcSender.SendMessage("PSVAgent4s", action, new string[] { message }, null, TimeSpan.FromSeconds(60));
            if (ipcResponse == null) throw new Exception("No response from service");
            if (ipcResponse.Status != "OK") throw new Exception(ipcResponse.Status);
            return ipcResponse.Message[0];
        }

        /// <summary>
        /// Builds a request as one empty root element named after module, carrying an action
        /// attribute plus one attribute per args entry. For example, module "M", action "A" and
        /// args {x:"1"} give &lt;M action="A" x="1" /&gt;. module must be a valid XML name or
        /// LoadXml throws. An args key named "action" overwrites the action attribute.
        /// </summary>
        private XmlDocument MakeXmlMessage(string module, string action, Dictionary<string,string> args)
        {
            XmlDocument xd = new XmlDocument();
            xd.LoadXml("<" + module + "/>");
            xd.DocumentElement.SetAttribute("action", action);
            if (args != null) foreach (var kv in args) xd.DocumentElement.SetAttribute(kv.Key, kv.Value);
            return xd;
        }

        /// <summary>
        /// The root element name serves as the IPC action and the whole XML text as its argument.
        /// The reply must be well-formed XML, otherwise LoadXml throws.
        /// </summary>
        private XmlDocument SendIpcMessageXml(XmlDocument xdRequest)
        {
            string s = SendIpcMessage(xdRequest.DocumentElement.Name, xdRequest.OuterXml);
            XmlDocument xd = new XmlDocument();
            xd.LoadXml(s);
            return xd;
        }

        /// <summary>
        /// Applies the job-logs settings in the service, then refreshes the status once per second
        /// for 15 seconds. It blocks for about that long, so it would freeze the form if run on the
        /// UI thread. Errors are only logged; JobLogsDone and re-enabling the button happen in
        /// finally, whatever the outcome.
        /// </summary>
        private void JobLogsApplyIpcThread()
        {
            try
            {
                ChangeControlEnabled(btnJobLogsApply, false);
                CallIpc("JobLogsApply");
                for (int i = 0; i < 15; i++)
                {
                    Thread.Sleep(1000);
                    RefreshJobLogsStatus();
                }
            }
            catch (Exception e) { w("Error: " + e.Message); }
            finally
            {
                JobLogsDone();
                ChangeControlEnabled(btnJobLogsApply, true);
            }
        }

        private void btnInterfaceSendHttpTest_Click(object sender, EventArgs e)
        {
            // Control values are read before TryCatch runs the body.
            string http_url = txtInterfaceSendHttpURL.Text;
            bool bSendUsbStatus = chbInterfaceUsbStatus.Checked;
            TryCatch("Sending test data to: " + http_url,
            () =>
            {
                // The test body is form-encoded: a sender tag, the current time and an empty
                // <PSVAgent/> XML, with each value URL-encoded.
                string post = "from=PSVAgent&dateTime=" + HttpUtility.UrlEncode(DateTime.Now.ToString()) + "&xmldata=" + HttpUtility.UrlEncode("<PSVAgent/>");
                string s = Interface.SendHttpPost(http_url, post);
                w("Response: " + s);
                // Saving happens only after SendHttpPost returns, so a send that throws saves
                // nothing. The URL is still checked by IsUrlOkay; the USB status flag is saved
                // without any check.
                if (SaveInterfaceHttp(http_url)) w("HTTP POST URL: Saved."); else w("HTTP POST URL: Not Saved - URL format error.");
                PSVAgentConfig.Local.InterfaceSendUsbStatus = bSendUsbStatus; w("USB Status: Saved.");
            },
            true, btnInterfaceSendHttpTest);
        }

        private void btnInterfaceSendTcpTest_Click(object sender, EventArgs e)
        {
            string ip = txtInterfaceSendTcpAddress.Text.Trim();
            string port = txtInterfaceSendTcpPort.Text;
            TryCatch("Sending test data to: " + ip + ":" + port,
            () =>
            {
                // A non-numeric port makes int.Parse throw before anything is sent or saved.
                int iport = int.Parse(port);
                // When the port equals the PJL TCP port, a PJL INFO ID request wrapped in escape
                // sequences is sent so the printer answers. Any other port gets the <PSVAgent/>
                // placeholder.
                string post = (iport == PJLcomm.TcpPort) ? "\u001B%-12345X@PJL INFO ID\r\n\u001B%-12345X" : "<PSVAgent/>";
                string s = Interface.SendTcp(post, ip, iport);
                w("Response: " + s);
                if (SaveInterfaceTcp(ip, port)) { w("TCP Address: Saved."); w("Port: Saved."); }
                else w("TCP Address and Port: Not Saved - format error.");
            },
            true, btnInterfaceSendHttpTest);
        }

        /// <summary>
        /// Saves each interface setting on its own, so a rejected URL or TCP pair does not stop the
        /// others from being saved. The listen-enabled flag is saved even when the listen URL is
        /// rejected. It then warns when sending is enabled with no destination, and ends by
        /// restarting the Windows service.
        /// </summary>
        private void SaveHttpOptions()
        {
            // Only the POST URL is trimmed here, so a URL made only of spaces counts as blank in
            // the warning check below.
            string http_url = txtInterfaceSendHttpURL.Text.Trim();
            string ip = txtInterfaceSendTcpAddress.Text;
            string port = txtInterfaceSendTcpPort.Text;
            string http_listen_url = txtInterfaceHttpListenUrl.Text;
            bool bSendJobLogs = chbInterfaceSendJobLogs.Checked;
            bool bSendUsbStatus = chbInterfaceUsbStatus.Checked;

            if (SaveInterfaceHttp(http_url)) w("HTTP POST URL: Saved."); else w("HTTP POST URL: Not Saved - URL format error.");
            if (SaveInterfaceTcp(ip, port)) { w("TCP Address: Saved."); w("Port: Saved."); }
            else w("TCP Address and Port: Not Saved - format error.");
            PSVAgentConfig.Local.InterfaceSendJobLogs = bSendJobLogs; w("Job Logs: Saved.");
            PSVAgentConfig.Local.InterfaceSendUsbStatus = bSendUsbStatus; w("USB Status: Saved.");

            if (SaveInterfaceHttpListen(http_listen_url)) w("HTTP Listen URL: Saved."); else w("HTTP Listen URL: Not Saved - URL format error");
            PSVAgentConfig.Local.InterfaceEnableListenHttp = chbInterfaceHttpListen.Checked;
            w("HTTP Listen URL Enabled: Saved.");

            if (bSendJobLogs || bSendUsbStatus)
            {
                if (http_url.Length == 0 && ip.Length==0) w("WARNING: Job Logs/USB Status enabled but HTTP POST URL and TCP Send Address are blank.");
            }

            RestartWindowsService();
        }

        private bool IsUrlOkay(string url, bool bAllowEmpty)
        {
            bool b = false;
            if (string.IsNullOrEmpty(url)) b = bAllowEmpty;
            else
            {
                string HTTP = "http://";
                string u = url.Trim();
                if (u.IndexOf(HTTP, 0, StringComparison.CurrentCultureIgnoreCase) == 0 && u.Length > HTTP.Length) b = true;
            }
            return b;
        }

        private bool SaveInterfaceHttp(string url)
        {
            // On rejection the stored URL is left unchanged; on acceptance null is stored as "".
            if (IsUrlOkay(url, true))
            {
                PSVAgentConfig.Local.InterfaceHttpPostUrl = url == null ? "" : url.Trim();
                return true;
            }
            return false;
        }

        private bool SaveInterfaceHttpListen(string url)
        {
            // Same rule as SaveInterfaceHttp, applied to the listener URL.
            if (IsUrlOkay(url, true))
            {
                PSVAgentConfig.Local.InterfaceHttpListenUrl = url == null ? "" : url.Trim();
                return true;
            }
            return false;
        }

        private bool SaveInterfaceTcp(string sIPAddress, string sPort)
        {
            // Both fields blank clears the TCP target: address "" and port 0. If only one is
            // blank, parsing fails below and false is returned.
            if (string.IsNullOrEmpty(sIPAddress) && string.IsNullOrEmpty(sPort))
            {
                PSVAgentConfig.Local.InterfaceTcpAddress = "";
                PSVAgentConfig.Local.InterfaceTcpPort = 0;
                return true;
            }
            IPAddress ip;
            int i;
            // The address must parse as an IPAddress. The port is checked only by int.TryParse.
            // The address is stored as given, not as the parsed form.
            if (IPAddress.TryParse(sIPAddress, out ip) && int.TryParse(sPort, out i))
            {
                PSVAgentConfig.Local.InterfaceTcpAddress = sIPAddress;
                PSVAgentConfig.Local.InterfaceTcpPort = i;
                return true;
            }
            return false;
        }

        private void btnInterfaceListenHttpTest_Click(object sender, EventArgs e)
        {
            // Toggles a local HTTP listener. It needs jlman, so Job Logs Monitoring must have been
            // started first. Starting runs HttpListen on a background thread with the URL as its
            // argument and opens the URL with the default handler. Stopping nulls _HttpServer, so
            // the next click builds a fresh listener.
            TryCatch(() =>
            {
                if (jlman == null)
                {
                    w("Must start Job Logs Monitoring");
                    return;
                }
                if (_HttpServer == null)
                {
                    _HttpServer = new HttpListen(new ManualResetEvent(false));
                    _HttpServer.ProcessWebRequest += new HttpListen.ProcessRequestDelegate(ProcessHttpRequest);
                    string url = txtInterfaceHttpListenUrl.Text;
                    new Thread(new ParameterizedThreadStart(_HttpServer.Start)) { IsBackground = true }.Start(url);
                    w("HTTP Listener started at: " + url);
                    btnInterfaceListenHttpTest.Text = "Stop";
                    Process.Start(url);
                }
                else
                {
                    _HttpServer.Stop();
                    _HttpServer = null;
                    w("HTTP Listener stopped.");
                    btnInterfaceListenHttpTest.Text = "Start";
                }
            });
        }

        /// <summary>
        /// Each incoming request is answered by HttpJobLogs.RequestResponse. Exceptions go to
        /// TryCatch for each request, so one failure does not end the listener.
        /// </summary>
        void ProcessHttpRequest(HttpListenerContext context)
        {
            TryCatch(() => { HttpJobLogs.RequestResponse(context); });
        }

        private void btnInterfaceHttpListenerTest_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                Process.Start(txtInterfaceHttpListenUrl.Text);
            });
        }

        private void btnPjlConnect_Click(object sender, EventArgs e)
        {
            // Pre-fills the request box with the job-logs PJL request before connecting to the
            // port selected in the combo box.
            txtPjlRequest.Text = PjlJobLogs.PjlGetJobLogs();
            PjlConnect(cbUsbPorts.Text);
        }

        /// <summary>
        /// A blank address shows a prompt and changes nothing. Otherwise any existing connection is
        /// closed before a new PJLcomm replaces pjlComm. Its log output is forwarded to w, and the
        /// continuous-read flag is copied from the checkbox.
        /// </summary>
        private void PjlConnect(string pjlAddress)
        {
            if (string.IsNullOrEmpty(pjlAddress)) { MessageBox.Show("USB port or IP Address?"); return; }
            PjlClose();
            w("PJL Connect: " + pjlAddress);
            pjlComm = new PJLcomm(pjlAddress);
            pjlComm.wEvent += w;
            pjlComm.keepReading = chkUsbContinous.Checked;
        }

        private void PjlClose()
        {
            // Does nothing when no connection was ever made.
            if (pjlComm == null) return;
            w("PJL Close: " + pjlComm.Address);
            pjlComm.Dispose();
        }

        /// <summary>
        /// Each call overwrites t1; threads started earlier keep running. IsBackground means they
        /// do not keep the process alive on exit.
        /// </summary>
        private void StartBackgroundThread(ThreadStart method)
        {
            t1 = new Thread(method);
            t1.IsBackground = true;
            t1.Start();
        }

        private void chkUsbThread_CheckedChanged(object sender, EventArgs e)
        {
            // Updates the continuous-read flag on the live connection so a running read loop sees
            // the checkbox change.
            if (pjlComm != null) pjlComm.keepReading = chkUsbContinous.Checked;
        }

        private void btnPjlRead_Click(object sender, EventArgs e)
        {
            // Responses from the background reading loop arrive through ResponseEvent and go to
            // ProcessReadingResponse.
            if (!PjlConnected()) return;
            pjlComm.keepReading = chkUsbContinous.Checked;
            pjlComm.ResponseEvent += ProcessReadingResponse;
            StartBackgroundThread(PjlReadingThread);
        }

        private void PjlReadingThread()
        {
            TryCatch(() =>
                {
                    pjlComm.Reading();
                });
        }

        private void btnPjlWrite_Click(object sender, EventArgs e)
        {
            if (!PjlConnected()) return;

            // The write goes into the active reading session; any reply comes back through the
            // reading thread's ResponseEvent, not from this call.
            string pjlRequest = txtPjlRequest.Text;
            w("PJL Write Request: " + pjlComm.Address);
            pjlComm.ReadingWriteRequest(pjlRequest);
        }

        private void ProcessReadingResponse()
        {
            // Drains every response queued on the connection and parses each one.
            foreach (string s in pjlComm.GetReadingResponses()) ProcessPjlResponse(s);
        }

        /// <summary>
        /// Process PJL response string.  PJL response may contain multiple PJLs.
        /// </summary>
        /// <param name="pjlResponse">The complete response string</param>
        public void ProcessPjlResponse(string pjlResponse)
        {
            w("PJL Response: ");
            w(pjlResponse);
            Dictionary<string, string> dDinquires = new Dictionary<string, string>();

            // Parsing runs only when parsePjl is set; otherwise the raw response is just logged
            // above.
            if (parsePjl)
            {
                foreach (PjlUtil.PjlResponse r in PjlUtil.GetPjlResponses(pjlResponse))
                {
                    w("---------");
                    w("PJL:#" + r.PJL + "#");
                    w("command:#" + r.Command + "#");
                    w("name:#" + r.Name + "#");
                    w("value:#" + r.Value + "#");
                    // When a job-end status arrives, the job logs are requested at once on the
                    // same shared connection, and their reply arrives later as another response.
                    if (r.IsJobEnd)
                    {
                        w("#### USTATUS JOB END detected... requesting job logs");
                        pjlComm.ReadingWriteRequest(PjlJobLogs.PjlGetJobLogs());
                    }
                    else if (r.Command == "DINQUIRE")
                    {
                        dDinquires[r.Name] = r.Value;
                    }
                    else if (r.Command == "INFO" && r.Name == "ID")
                    {
                        // Quotes are removed from the INFO ID value, so "\"ABC\"" is stored as
                        // ABC.
                        dDinquires["ID"] = r.Value.Replace("\"", "");
                    }


                    // Status details take priority; the job-log text is logged only for responses
                    // that carry no status.
                    if (r.Status != null)
                    {
                        w("STATUS Online: " + r.Status.Online);
                        w("STATUS Codes: " + string.Join("; ", r.Status.Codes.ToArray()));
                        w("STATUS Displays: " + string.Join("; ", r.Status.Displays.ToArray()));
                    }
                    else if (r.IsJobLog)
                    {
                        w("Job Logs: \r\n" + r.Value);
                    }
                }
            }
        }

        private bool PjlConnected()
        {
            if (pjlComm == null) { w("PJL Not Connected!"); return false; }
            return true;
        }

        private void btnPjlClose_Click(object sender, EventArgs e)
        {
            if (!PjlConnected()) return;
            PjlClose();
        }

        /// <summary>
        /// Carries the request text from the button handlers to PjlWriteReadTest on the background
        /// thread; it must be set before StartBackgroundThread is called.
        /// </summary>
        string pjlRequest = "";

        private void btnPjlWriteRead_Click(object sender, EventArgs e)
        {
            if (!PjlConnected()) return;

            // An echo-time line is added to the request, and the connection is then rebuilt on the
            // selected port, which replaces the one the guard just checked.
            pjlRequest = PjlUtil.AddEchoTime(txtPjlRequest.Text);
            PjlConnect(cbUsbPorts.Text);
            StartBackgroundThread(PjlWriteReadTest);
        }

        /// <summary>
        /// A synchronous write followed by a read on the background thread; the full reply is
        /// parsed the same way as reading-loop responses.
        /// </summary>
        private void PjlWriteReadTest()
        {
            w("PJL Write, Read: " + pjlComm.Address);
            w(pjlRequest);
            string s = pjlComm.WriteRead(pjlRequest);
            ProcessPjlResponse(s);
        }

        private void btnPjlVars_Click(object sender, EventArgs e)
        {
            if (!PjlConnected()) return;
            // Builds one request line per known PJL variable name, joined with CRLF, then adds an
            // ECHO with the current time. Unlike the write-read button, it keeps the existing
            // connection.
            pjlRequest = PjlVars.Request(PjlVars.Names("\r\n"), "\r\n");
            pjlRequest += "@PJL ECHO " + DateTime.Now;
            StartBackgroundThread(PjlWriteReadTest);
        }

        private void btnUsbDiscovery_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
                {
                    UsbDiscovery();
                });
        }

        private void btnJobLogsStart_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                // Nothing starts when job logs are not configured. Otherwise the buttons are
                // swapped before jlman is created, with its log and status-XML events wired to
                // this form and debug output on.
                if (!JobLogsManager.IsConfigured()) { w("Not configured."); return; }
                btnJobLogsStart.Enabled = false;
                btnJobLogsStop.Enabled = true;

                jlman = new JobLogsManager();
                jlman.wEvent += w;
                jlman.statusEventXml += UpdateJobLogsStatusXml;
                jlman.bDebug = true;
                jlman.BeginStart();
            }, true);
        }

        private void btnJobLogsStop_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                // Relies on jlman from a previous Start; the Stop button is enabled only by that
                // handler.
                btnJobLogsStart.Enabled = true;
                btnJobLogsStop.Enabled = false;
                jlman.BeginStoping();
            }, true);
        }

        private void UpdateJobLogsStatusXml(string s)
        {
            TryCatch(() =>
            {
                // Status events come from jlman's thread, so the method calls itself again on the
                // UI thread through Invoke and returns. Only that second call parses the XML and
                // renders device status.
                if (lblJobLogsStatus.InvokeRequired)
                {
                    this.Invoke(new OneStrArgDelegate(UpdateJobLogsStatusXml), s);
                    return;
                }
                XmlDocument xd = new XmlDocument();
                xd.LoadXml(s);
                ShowJobLogsDevicesStatus(xd);
            });
        }


        private void TurnOffJobLogging(string port)
        {
            string sn = null;
            // A temporary PJL connection on the given port sends the disable-job-logging request
            // and logs the reply. The using block disposes the connection even if WriteRead
            // throws.
            using (PJLcomm pjl = new PJLcomm(port))
            {
                string result = pjl.WriteRead(PjlJobLogs.PjlDisableJobLogs(true));
                w(result);
            }

            w("Job Logging is turned off on print device with Serial Number: " + sn);
            // Refreshes the excluded-serial-numbers box from config.
            txtJobLogsExcludeSNs.Text = PSVAgentConfig.Local.JobLogsExcludeSNs;
        }


        private void SnmpDiscovery()
        {
            using (SnmpMgrUtil snmp = new SnmpMgrUtil())
            {
                Dictionary<string, Dictionary<string, string>> d = snmp.GetAsync(new string[] { "255.255.255.255" }, new string[] { "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0" }, 3);
                foreach (var v in d) w(v.Key + " : " + v.Value);
            }
        }

        private void btnSnmpGetTest_Click(object sender, EventArgs e)
        {
            List<string> oids = new List<string>();
            string soids = txtSnmpOids.Text;
            // An empty OID box is filled with every OID from Assistant.VarList, and those are
            // queried. Otherwise each CRLF-separated line is one OID; Regex.Split keeps empty
            // pieces, so a trailing newline adds an empty entry.
            if (string.IsNullOrEmpty(soids))
            {
                foreach (Assistant.Var v in Assistant.VarList) if (!string.IsNullOrEmpty(v.oid)) oids.Add(v.oid);
                txtSnmpOids.Text = string.Join("\r\n", oids.ToArray());
            }

            else
            {
                foreach (string soid in Regex.Split(soids, "\r\n")) oids.Add(soid);
            }
            
            using (SnmpMgrUtil snmp = new SnmpMgrUtil())
            {
                // GetSync returns one Response, and only that one is logged.
                SnmpMgrUtil.Response r = snmp.GetSync(txtSnmpManAddress.Text, oids);
                w(r.oid + " : " + r.value + " : " + r.status + " : " + r.error);
            }
        }

        private void cmdSendTrap_Click(object sender, EventArgs e)
        {
            // The SNMP version follows the checked radio button and is set before Reset.
            if (rbV1.Checked) snmpagent1.SNMPVersion = SnmpagentSNMPVersions.snmpverV1;
            else if (rbV2c.Checked) snmpagent1.SNMPVersion = SnmpagentSNMPVersions.snmpverV2c;
            else if (rbV3.Checked) snmpagent1.SNMPVersion = SnmpagentSNMPVersions.snmpverV3;
            snmpagent1.Reset();

            // An SNMPv3 trap with a user name is sent as a secure trap. The algorithm arguments
            // are the combo indices plus one, so the first entry maps to 1. That path returns
            // without sending the plain trap below.
            if (rbV3.Checked && txtTrapUser.Text.Length > 0)
            {
                snmpagent1.SendSecureTrap(txtRemHost.Text, cbTrapOID.Text, txtTrapUser.Text, cboAuthAlg.SelectedIndex + 1, txtTrapAPassword.Text, cboEncAlg.SelectedIndex + 1, txtTrapEPassword.Text);
                return;
            }

            string host = txtRemHost.Text;
            string trapOid = "1.2.3.4.5.6.7";
            w("Send SNMP Trap to: " + host + " Trap OID: " + trapOid);
            string values = txtSnmpTrapAgentValues.Text;
            foreach (string line in values.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // Each line must be "oid=value" with a non-empty OID; lines with no '=' or
                // starting with '=' are skipped. The value is everything after the first '=', so
                // "1.3.6=a=b" sends OID "1.3.6" with value "a=b", as ASCII octets.
                int i = line.IndexOf("=");
                if (i > 0)
                {
                    string oid = line.Substring(0, i);
                    string value = line.Substring(i + 1);
                    w("Send SNMP Trap Value OID: " + oid + " Value: " + value + ".");
                    snmpagent1.Objects.Add(new SNMPObject(oid, Encoding.ASCII.GetBytes(value), SNMPObjectTypes.otOctetString));
                }
            }
            snmpagent1.SendTrap(host, trapOid);
        }

        private void snmptrapmgr1_OnTrap(object sender, SnmptrapmgrTrapEventArgs e)
        {
            // Logs the sender and trap OID, then every object the trap manager holds for this
            // trap.
            w("Received SNMP trap from: " + e.SourceAddress + " TrapOID: " + e.TrapOID);
            foreach (SNMPObject o in snmptrapmgr1.Objects)
                w("Received SNMP trap value: " + o.Oid + " = " + o.Value);
        }

        private void btnSnmpTrapMgrListen_Click(object sender, EventArgs e)
        {
            w("Listen for SNMP traps on port: " + snmptrapmgr1.LocalPort + " SNMP version: " + snmpagent1.SNMPVersion);
            // Only IPWorks exceptions are caught here. Code 10048 gets a port-in-use message
            // naming the local port; other codes are logged with their message.
            try
            {
                snmptrapmgr1.Active = true;
                w("Trap Manager is now Active ...");
            }
            catch (IPWorksSSNMPException ex)
            {
                if (ex.Code == 10048) w("Error: The component is unable to bind to port " + snmptrapmgr1.LocalPort.ToString() + ", you probably already have a trap manager listening there.  Stop the other trap manager or use a different port for this demo.");
                else w("Error: " + ex.Code.ToString() + ": " + ex.Message);
            }
        }


        void SnmpVersion()
        {
        }

        private void btnSnmpWalk_Click(object sender, EventArgs e)
        {
            using (SnmpMgrUtil snmp = new SnmpMgrUtil())
            {
                // Walks from the OID typed in the box, passing 7 to WalkSync, and logs each
                // response.
                foreach (SnmpMgrUtil.Response r in snmp.WalkSync(txtSnmpManAddress.Text, txtSnmpManOID.Text, 7))
                    w(r.oid + " : " + r.value + " : " + r.status + " : " + r.error);
            }
        }

        private void TestCardReader()
        {
            // The button text holds the toggle state. Stopping ends the monitor, clears crl and
            // starts the Windows service again. Starting stops the service, then tests the typed
            // address.
            if (btnCardReaderTest.Text == "Stop" && crl != null)
            {
                crl.Stop();
                btnCardReaderTest.Text = "Test";
                w("Test Stopped.");
                crl = null;
                StartWindowsService();
            }
            else
            {
                StopWindowsService();
                string address = cbSpAuthDevAddress.Text.Trim();
                if (string.IsNullOrEmpty(address)) { w("Address?"); return; }
                TestAuthDevice(address);
                btnCardReaderTest.Text = "Stop";
            }
        }

        void TestAuthDevice(string address)
        {
            // ENTROUTE and HID_IP devices get a NetCardReaderMonitor; every other type gets a
            // NetworkKeypadMonitor. Card IDs go to ProcessCardIdEvent and log lines to w.
            AuthDevice.DeviceType type = AuthDevice.Name2Type(cbSpAuthDeviceType.Text);
            w("Testing " + AuthDevice.Name(type) + " at: " + address);
            if (type == AuthDevice.DeviceType.ENTROUTE || type == AuthDevice.DeviceType.HID_IP)
            {
                crl = new NetCardReaderMonitor(type);
            }
            else
            {
                crl = new NetworkKeypadMonitor();
            }
            crl.ProcessEvent += ProcessCardIdEvent;
            crl.wEvent += w;
            crl.address = address;
            // For a network keypad, the matching NetKeyPad config element set up the monitor. If
            // that lookup or setup throws, the port falls back to 41; if no element is found,
            // nothing extra is set.
            if (type == AuthDevice.DeviceType.NETWORK_KEYPAD)
            {
                try
                {
                    var e = SpConfigXml.GetElement("NetKeyPad", "address", address);
                    if (e != null) SpManager.InitNetworkKeypadInstance((NetworkKeypadMonitor)crl, e);
                }
                catch(Exception) { crl.port = 41; }
            }
            crl.Start();
        }

        /// <summary>
        /// Shows the scanned ID in two controls through the thread-safe SetControlText. Every scan
        /// is answered with OK and a greeting built from the ID.
        /// </summary>
        public AuthDeviceListener.AuthResult ProcessCardIdEvent(AuthDevice.DeviceType type, string received, string address)
        {
            w(type + " received: " + received + " address: " + address);
            SetControlText(txtSpCardID, received);
            SetControlText(lblSpCardID, "Scanned Card ID: " + received);
            return new AuthDeviceListener.AuthResult() { status = AuthDeviceListener.AuthResult.AuthStatus.OK, message = "Hello, " + received };
        }

        private string SetControlText(Control c, string s)
        {
            // When called off the UI thread it runs itself again through Invoke and returns that
            // call's result. Either way the caller gets the previous text. Refresh forces an
            // immediate repaint.
            if (c.InvokeRequired) return (string)this.Invoke(new SetControlTextDelegate(SetControlText), c, s);
            string old = c.Text;
            c.Text = s;
            c.Refresh();
            return old;
        }

        /// <summary>
        /// Keeps a comma-separated list. An empty serial is ignored and the first one becomes the
        /// whole list. Later ones are added only if not already found as a case-insensitive
        /// substring. For example, adding "cd2" to "AB1,CD2" leaves it unchanged, and "EF3" gives
        /// "AB1,CD2,EF3".
        /// </summary>
        private void AddExcludedSN(string sn)
        {
            if (string.IsNullOrEmpty(sn)) return;
            if (string.IsNullOrEmpty(PSVAgentConfig.Local.JobLogsExcludeSNs)) { PSVAgentConfig.Local.JobLogsExcludeSNs = sn; return; }
            if (PSVAgentConfig.Local.JobLogsExcludeSNs.IndexOf(sn, StringComparison.InvariantCultureIgnoreCase) < 0)
                PSVAgentConfig.Local.JobLogsExcludeSNs += ',' + sn;
        }

        private void EnableWinJobLogging()
        {
            // Reads the current logging flags. If job logging is off, it ORs in the JobLogs flag
            // and writes the value back, so other flag bits are kept.
            uint ui = PQDPSetup.GetLogging("");
            if (PQDPSetup.IsLoggingEnabled(ui)) MessageBox.Show("Already Enabled");
            else
            {
                ui = ui | (uint)PQDPSetup.Flag.JobLogs;
                PQDPSetup.SetLogging("", ui);
                MessageBox.Show("Enabled");
            }
        }

#region newArcotAuthDev
        private void SpFindCardReader()
        {
            // A delay of -1 means the value was invalid and has already been reported.
            int iMsec = ReadSpDelayMsec();
            if (iMsec < 0) return;
            AuthDevice.DeviceType type = AuthDevice.Name2Type(cbSpAuthDeviceType.Text);
            string subnet = txtSpSubnet.Text;
            string sfrom = txtSpFromAddr.Text;
            string sto = txtSpToAddr.Text;
            if (string.IsNullOrEmpty(subnet)) { w("Subnet?"); return; }
            int ifrom;
            // The from-address must be 1–254. The to-address must be from-address up to 254, so
            // from 10 to 5 is rejected.
            if (!int.TryParse(sfrom, out ifrom) || ifrom < 1 || ifrom > 254) { w("From Address?"); return; }
            int ito;
            if (!int.TryParse(sto, out ito) || ito < ifrom || ito > 254) { w("To Address?"); return; }
            cbSpAuthDevAddress.Items.Clear();
            AuthDeviceFinder f = new AuthDeviceFinder();
            f.wEvent += w;
            f.delayMiliSec = iMsec;
            AuthDeviceFinder.AddressFoundDelegate d = new AuthDeviceFinder.AddressFoundDelegate(AddressFound);
            // Each device found is reported to AddressFound.
            f.FindAuthDevices(subnet, ifrom, ito, type, d);
        }

        private int ReadSpDelayMsec()
        {
            int v;
            // Returns -1 as the error value; 0 is a valid delay.
            if (!int.TryParse(txtSpDelayMs.Text, out v) || v < 0) { w("Error: 'Delay ms' must be a non-negative number"); return -1; }
            return v;
        }

        private void AddressFound(string address, AuthDevice.DeviceType type, int port)
        {
            string addr = address.Replace(":" + port, "");
            string stype = AuthDevice.Name(type);
            w("Found: " + stype + " @ " + addr);
            System.Xml.XmlDocument xd = SpConfigXml.xd;
            string se = stype + " address=\"" + addr + "\"";
            // Adds an XML comment template to the SP config and saves it, unless text for that
            // type and address is found past the start of the document.
            if (xd.OuterXml.IndexOf(se) <= 0)
            {
                xd.DocumentElement.AppendChild(xd.CreateComment(se + " printDeviceAddresses=\"\""));
                SpConfigXml.Save();
            }
            // Results can arrive off the UI thread; BeginInvoke queues the combo update without
            // waiting for it.
            if (cbSpAuthDevAddress.InvokeRequired)
            {
                AddAuthDeviceAddressDelegate d = new AddAuthDeviceAddressDelegate(AddAuthDeviceAddress);
                cbSpAuthDevAddress.BeginInvoke(d, addr);
            }
            else AddAuthDeviceAddress(addr);
        }

        private void AddAuthDeviceAddress(string addr)
        {
            cbSpAuthDevAddress.Items.Add(addr);
            // The first address added is selected automatically, so the test button has a target.
            if (cbSpAuthDevAddress.Items.Count == 1) cbSpAuthDevAddress.SelectedIndex = 0;
        }
#endregion newArcotAuthDev

        void wDirUserInfo(string source, DirUserInfo dui)
        {
            // Lookups that find no user are counted too; details are logged only in debug mode.
            countUsers++;
            if (debug) w("\r\nDirUser from " + source + ": " + (
                dui == null ? "Not Found" :
                    " UserName: " + dui.UserName +
                    " Name: " + dui.Name + " UserGroup: " + dui.UserGroups + " Email: " + dui.Email +
                    " AccountId: " + dui.AccountId + " PrintId: " + dui.PrintId + " CardId: " + dui.CardId));
        }

        private void UpdateCbSpPrintDevices()
        {
            // The list shows "address : model" entries from the PrintDevice config items, sorted
            // by address.
            SortedDictionary<string, string> sd = SpConfigXml.GetSortedItems("PrintDevice", "address", "model");
            PopulateListBox(lbSpPrintDevices, sd);
        }

        private void UpdateCbPqDeviceModels()
        {
            // The combo shows only model names (showValue false) and leaves its text empty
            // (showText false).
            SortedDictionary<string, string> sd = SpConfigXml.GetSortedItems("PrintDevice", "model", "address");
            PopulateComboBox(cbPqDeviceModel, sd, false, false);
        }

        private static void PopulateComboBox(ComboBox cb, SortedDictionary<string, string> sd, bool showValue, bool showText)
        {
            // Items and text are cleared first, so with showText the first added entry becomes the
            // displayed text.
            cb.Items.Clear();
            cb.Text = null;

            foreach (System.Collections.Generic.KeyValuePair<string, string> kvp in sd)
            {
                string s = kvp.Key + (showValue ? " : " + kvp.Value : null);
                cb.Items.Add(s);
                if (showText && string.IsNullOrEmpty(cb.Text)) cb.Text = s;
            }
            cb.Refresh();
        }

        private static void PopulateListBox(ListBox lb, SortedDictionary<string, string> sd)
        {
            lb.Items.Clear();
            foreach (KeyValuePair<string, string> kvp in sd)
                lb.Items.Add(kvp.Key + " : " + kvp.Value);
            lb.Refresh();
        }
    }
}
