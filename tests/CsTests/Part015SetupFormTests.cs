using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

// 015_PSVAgent4s setup form: `PSVAgent4s.exe setup` (Program.Main) in its own install folder, a copy of the build
// output loaded in an AppDomain of its own (InstallLocation = that folder), its buttons clicked on their tabs.
// Against the stand-ins of Part015Tests. Run with MONO_IOMAP=all under xvfb-run.
[Collection("PSVAgent")]
public class Part015SetupFormTests
{
    const string AllFeatures = "<Features>SD,PP,JL,STS</Features><DEBUG>true</DEBUG>";

    /// <summary>An install folder: a copy of the build output with the given settings, spooler and SpConfig.xml.</summary>
    static string Install(string name, string settings, string spooler = "<Spooler/>", string spConfig = null)
    {
        Part015Tests.StandIns();
        string cfg = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name;
        string build = Path.Combine(Part015Tests.Root, "015_PSVAgent4s", "src", "bin", cfg, "net48");
        string dir = Path.Combine(Path.GetTempPath(), "psvagent-tests", "form-" + name);
        if (Directory.Exists(dir)) Directory.Delete(dir, true);
        Directory.CreateDirectory(dir);
        foreach (var f in Directory.GetFiles(build, "*", SearchOption.AllDirectories))
        {
            Directory.CreateDirectory(Path.GetDirectoryName(dir + f.Substring(build.Length)));
            File.Copy(f, dir + f.Substring(build.Length));
        }
        File.Copy(typeof(Part015SetupForm).Assembly.Location, Path.Combine(dir, Path.GetFileName(typeof(Part015SetupForm).Assembly.Location)));
        File.WriteAllText(Path.Combine(dir, "PSVAgentConfig.xml"), "<PSVAgentConfig>" + settings + "</PSVAgentConfig>");
        File.WriteAllText(Path.Combine(dir, "Spooler.xml"), spooler);
        if (spConfig != null) File.WriteAllText(Path.Combine(dir, "SpConfig.xml"), spConfig);
        return dir;
    }

    /// <summary>`PSVAgent4s.exe setup` in the install folder.</summary>
    static Part015SetupForm Open(string dir)
    {
        var domain = AppDomain.CreateDomain(Path.GetFileName(dir), null, new AppDomainSetup { ApplicationBase = dir + "/", ConfigurationFile = Path.Combine(dir, "PSVAgent4s.exe.config") });
        var form = (Part015SetupForm)domain.CreateInstanceAndUnwrap(typeof(Part015SetupForm).Assembly.FullName, typeof(Part015SetupForm).FullName);
        form.Start();
        return form;
    }

    static Part015SetupForm Open(string name, string settings, string spooler = "<Spooler/>", string spConfig = null)
    {
        return Open(Install(name, settings, spooler, spConfig));
    }

    /// <summary>The service of the same install folder, under mono-service, answering IPC.</summary>
    sealed class Service : IDisposable
    {
        readonly string lockFile;

        public Service(string dir, string computerName = null)
        {
            lockFile = Path.Combine(dir, "service.lock");
            // An agent still stopping (another test's) holds the IPC port until it is gone.
            Part015Tests.Until(() => !Processes("PSVAgent4s.exe").Any(), 30);
            var psi = new ProcessStartInfo("mono-service", "-l:" + lockFile + " -d:" + dir + " " + Path.Combine(dir, "PSVAgent4s.exe")) { UseShellExecute = false };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (computerName != null) psi.EnvironmentVariables["COMPUTERNAME"] = computerName;
            Process.Start(psi).WaitForExit(10000);
            try
            {
                Part015Tests.Until(() => { try { return PSVCore2.Remoting.IpcSender.SendMessage("PSVAgent4s", "JobLogsStatus", null, null, TimeSpan.FromSeconds(10)).Status == "OK"; } catch (Exception) { return false; } }, 30);
            }
            catch (Exception)
            {
                Dispose();
                throw;
            }
        }

        /// <summary>Stops it as the service manager does (SIGTERM) and waits until it is gone, with its IPC port.</summary>
        public void Dispose()
        {
            string pid = File.ReadAllText(lockFile).Trim();
            Process.Start("kill", "-TERM " + pid).WaitForExit();
            Part015Tests.Until(() => !Directory.Exists("/proc/" + pid), 30);
        }
    }

    static string Read(string file) { return Part015Tests.ReadShared(file); }

    /// <summary>The ids of the running processes whose command line holds the given text.</summary>
    static List<string> Processes(string commandLinePart)
    {
        return Directory.GetDirectories("/proc").Where(p => { try { return File.ReadAllText(p + "/cmdline").Contains(commandLinePart); } catch (Exception) { return false; } })
            .Select(Path.GetFileName).ToList();
    }

    static void Until(Part015SetupForm form, Func<bool> done, int seconds)
    {
        for (var end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(250))
            if (done()) return;
        Assert.True(done(), "timed out; the form shows:\r\n" + form.Output);
    }

    [Fact]
    public void Start_ShowsSettings_TabsByFeatureAndDebug_StsForcesQueueStatus()
    {
        using (var form = Open("j9", "<Features>SD</Features><Interval>15</Interval><ServerUrl>http://127.0.0.1:8090</ServerUrl>"))
        {
            Assert.Equal(new[] { "tabService", "tabOptions", "tabAbout" }, form.Tabs());
            Assert.Equal("15", form.Text("txtInterval"));
            Assert.Equal("http://127.0.0.1:8090", form.Text("txtURL"));
            Assert.Equal("USB Agent Setup", form.Text("TitleLabel"));
            Assert.EndsWith("  USB", form.Text("lblVersion"));
        }
        using (var form = Open("j9b", AllFeatures))
        {
            Assert.Equal(new[] { "tabService", "tabOptions", "tabStatus", "tabJobLogs", "tabInterface", "tabSecurePrint", "tabPrintQueues", "tabDatabase",
                "tabAbout", "tabPJL", "tabSNMP", "tabWinJobLogs", "tabFeatures", "tabUsers", "tabWeb" }, form.Tabs());
            Assert.Equal("Print Agent Setup", form.Text("TitleLabel"));
            Assert.Contains("<StatusWin32>true</StatusWin32>", Read(Path.Combine(form.Dir, "PSVAgentConfig.xml")));
            // The restart's failure is logged in the setup log.
            Assert.Contains("The method or operation is not implemented.", Read(Path.Combine(form.Dir, "AgentSetupLog.txt")));
        }
    }

    [Fact]
    public void ServiceTab_StatusStartStopShowAndArchiveLog()
    {
        using (var form = Open("j10", AllFeatures))
        {
            // The service controller's error path.
            Assert.Equal("Not available: The method or operation is not implemented.", form.Text("lblServiceStatus"));

            form.Click("btnServiceStart");
            Assert.Contains("Starting Windows Service...\r\nError: The method or operation is not implemented.", form.Output);
            form.Click("btnServiceStop");
            Assert.Contains("Stopping Windows Service...", form.Output);

            File.WriteAllText(Path.Combine(form.Dir, "AgentLog.txt"), "line one of the agent log\r\n");
            form.Click("btnShowServiceLog");
            Assert.Contains("AgentLog.txt ===\r\nline one of the agent log", form.Output);

            form.Click("btnArchiveServiceLog");
            string archived = Directory.GetFiles(Path.Combine(form.Dir, "logs")).Single();
            Assert.StartsWith("PSVAgentLog_", Path.GetFileName(archived));
            Assert.Equal("line one of the agent log\r\n", File.ReadAllText(archived));
            Assert.False(File.Exists(Path.Combine(form.Dir, "AgentLog.txt")));
        }
    }

    [Fact]
    public void OptionsTab_SaveRejectsBadIntervalThenSaves_TestUrlSavesOnlyOnOK()
    {
        using (var form = Open("j11", AllFeatures + "<Interval>5</Interval>"))
        {
            string config = Path.Combine(form.Dir, "PSVAgentConfig.xml");
            form.SetText("txtInterval", "0");
            form.Click("btnSaveConfig");
            Assert.Contains("Error: Interval must be a number greater than 0", form.Output);
            Assert.Contains("<Interval>5</Interval>", Read(config));

            form.SetText("txtInterval", "7");
            form.SetText("txtSpKeepFiles", "12");
            form.SetText("txtURL", " http://127.0.0.1:8090/psv/");
            form.SetText("txtAdmins", "boss,admin");
            form.Click("btnSaveConfig");
            string saved = Read(config);
            Assert.Contains("<Interval>7</Interval>", saved);
            Assert.Contains("<SpKeepFiles>12</SpKeepFiles>", saved);
            Assert.Contains("<ServerUrl>http://127.0.0.1:8090/psv</ServerUrl>", saved);
            Assert.Contains("<SP_Admins>boss,admin</SP_Admins>", saved);

            form.SetText("txtURL", "http://127.0.0.1:1/psv");
            form.Click("btnTestUrl");
            Until(form, () => form.Output.Contains("Tesing connection to: http://127.0.0.1:1/psv ...\r\nError: "), 30);
            Assert.Contains("<ServerUrl>http://127.0.0.1:8090/psv</ServerUrl>", Read(config));

            form.SetText("txtURL", "http://127.0.0.1:8090/");
            form.Click("btnTestUrl");
            Until(form, () => form.Output.Contains("Response: OK"), 30);
            Until(form, () => Read(config).Contains("<ServerUrl>http://127.0.0.1:8090</ServerUrl>"), 30);
        }
    }

    [Fact]
    public void OptionsTab_SendDataThroughTheService_UsersAndPrintDevicesFromServer()
    {
        string id = "form-j11b-" + Guid.NewGuid().ToString("N");
        string dir = Install("j11b", AllFeatures + "<ServerUrl>http://127.0.0.1:8090</ServerUrl><EnableDeviceLogs>true</EnableDeviceLogs>",
            "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>");
        Func<int> packages = () => Directory.GetFiles("/tmp/psvserver/agentdata").Count(f => File.ReadAllText(f).Contains("ComputerName=\"" + id + "\""));
        File.WriteAllText("/tmp/psvserver/DirUsers.xml", "<DirUsers><DirUserInfo UserName='j11user1' Name='J11 One' CardId='1101'/><DirUserInfo UserName='j11user2' Name='J11 Two'/></DirUsers>");
        File.WriteAllText("/tmp/psvserver/PrintDevices.xml", "<PrintDevices><PrintDevice address='10.9.8.7' model='C911' macAddress='00-11-22-33-44-55'/></PrintDevices>");
        using (var service = new Service(dir, id))
        using (var form = Open(dir))
        {
            Until(form, () => packages() > 0, 60);
            int before = packages();
            form.Click("btnSendData");
            Until(form, () => form.Output.Contains("Get & Send Data ... ") && packages() > before, 60);
            Assert.DoesNotContain("calling service failed", form.Output);

            form.Click("btnSpDirUserInfo");
            Assert.Contains("DirUser from Server:  UserName: j11user1 Name: J11 One", form.Output);
            Assert.Contains("Done. Total Users: 2", form.Output);

            form.Click("btnGetPrintDevices");
            Assert.Contains("Done. 1 print devices from the server.", form.Output);
            Assert.Contains("10.9.8.7 : C911", form.Items("lbSpPrintDevices"));
        }
    }

    [Fact]
    public void StatusTab_UsbStatusSetsQueueStatus_SaveOptionsWritesLogMarkerOnce()
    {
        using (var form = Open("j12", AllFeatures, "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>"))
        {
            form.Click("btnStatusUsbDevices");
            string o = form.Output;
            Assert.Contains("Port: USB001 : C332\r\n   Print Queue: C332 USB   Driver: C332 PCL", o);
            Assert.Contains("* PJL Status Codes: 10001\r\nSetting Print Queues Status...", o);
            Assert.Contains("<Queue name=\"C332 USB\" port=\"USB001\" driver=\"C332 PCL\" status=\"", Read(Path.Combine(form.Dir, "Spooler.xml")));

            string log = Path.Combine(form.Dir, "status.log");
            form.SetText("txtStatusLogFile", log);
            form.Click("btnStatusSaveOptions");
            Assert.StartsWith("; Log Configured: ", Read(log));
            Assert.Contains("<StatusLogFile>" + log + "</StatusLogFile>", Read(Path.Combine(form.Dir, "PSVAgentConfig.xml")));
            form.Click("btnStatusSaveOptions");
            Assert.EndsWith("No changes.\r\n", form.Output);
        }
    }

    [Fact]
    public void JobLogsTab_ApplyStatusViewWatch_StopLoggingTurnsTheDeviceOff()
    {
        // JL alone: with SD on, the send-data thread reads USB001 beside the job-logs monitor and can take its answers.
        string dir = Install("j13", "<Features>JL</Features><DEBUG>true</DEBUG><JobLogsModels>C332</JobLogsModels><JobLogsIntervalSeconds>300</JobLogsIntervalSeconds><JobLogsFile>" + Path.Combine(Path.GetTempPath(), "psvagent-tests", "form-j13", "service.csv") + "</JobLogsFile>",
            "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>");
        string csv = Path.Combine(dir, "joblogs.csv");
        using (var service = new Service(dir))
        using (var form = Open(dir))
        {
            string config = Path.Combine(dir, "PSVAgentConfig.xml");
            form.SetText("txtJobLogsInterval", "-1");
            form.Click("btnJobLogsApply");
            Assert.Contains("Interval Seconds must be an non-negative integer! Not saved.", form.Output);
            form.SetText("txtJobLogsInterval", "240");
            form.SetText("txtJobLogsFile", csv);
            form.Click("btnJobLogsApply");
            Assert.Contains("Job Logs Config Saved.\r\nSaved. Please restart Service.", form.Output);
            Assert.Contains("<JobLogsIntervalSeconds>240</JobLogsIntervalSeconds>", Read(config));
            Assert.Contains("<JobLogsFile>" + csv + "</JobLogsFile>", Read(config));

            // The status grid, from the service's job logs manager over IPC.
            Until(form, () => { form.Click("btnJobLogsStatus"); return form.Items("lvJobLogsDevices").Any(i => i.StartsWith("USB001 | C332")); }, 60);

            File.WriteAllText(csv, "Collected,Address,Model\r\n");
            form.Click("btnJobLogsView");
            Assert.Contains("> View: " + csv + "\r\nCollected,Address,Model", form.Output);
            form.Check("chkJobLogsWatch", true);
            File.AppendAllText(csv, "2026-01-01,USB001,C332\r\n");
            Until(form, () => form.Output.Contains("JobLog: 2026-01-01,USB001,C332"), 30);
            form.Check("chkJobLogsWatch", false);

            Assert.Equal("ON", Pjl(9100, "OKIJOBACCOUNTSYSTEM", "ON"));
            form.SetText("txtJobLogsAddress", "127.0.0.1");
            form.Click("btnJobLogsStopLogs");
            Assert.Contains("Turning Off Job Logging on: 127.0.0.1", form.Output);
            Assert.Equal("OFF", Pjl(9100, "OKIJOBACCOUNTSYSTEM", null));
        }
    }

    /// <summary>Sets (value given) or reads a PJL variable of the stand-in printer on a TCP port.</summary>
    static string Pjl(int port, string name, string value)
    {
        using (var c = new System.Net.Sockets.TcpClient("127.0.0.1", port))
        {
            var s = c.GetStream();
            string req = "\u001b%-12345X@PJL\r\n" + (value != null ? "@PJL DEFAULT " + name + "=" + value + "\r\n" : "") + "@PJL DINQUIRE " + name + "\r\n\u001b%-12345X";
            s.Write(System.Text.Encoding.ASCII.GetBytes(req), 0, req.Length);
            var buf = new byte[4096];
            string resp = "";
            c.ReceiveTimeout = 5000;
            while (!resp.Contains("\f")) resp += System.Text.Encoding.ASCII.GetString(buf, 0, s.Read(buf, 0, buf.Length));
            return resp.Substring(resp.IndexOf("\r\n") + 2).Trim('\r', '\n', '\f', ' ');
        }
    }

    [Fact]
    public void InterfaceTab_SaveRejectsBadUrl_TestPostAndTcp()
    {
        using (var form = Open("j14", AllFeatures))
        {
            string config = Path.Combine(form.Dir, "PSVAgentConfig.xml");
            form.SetText("txtInterfaceSendHttpURL", "ftp://127.0.0.1/x");
            form.SetText("txtInterfaceSendTcpAddress", "127.0.0.1");
            form.SetText("txtInterfaceSendTcpPort", "9100");
            form.SetText("txtInterfaceHttpListenUrl", "http://127.0.0.1:8094/joblogs/");
            form.Check("chbInterfaceSendJobLogs", true);
            form.Click("btnInterfaceSave");
            Assert.Contains("HTTP POST URL: Not Saved - URL format error.\r\nTCP Address: Saved.", form.Output);
            string saved = Read(config);
            Assert.DoesNotContain("ftp:", saved);
            Assert.Contains("<InterfaceTcpPort>9100</InterfaceTcpPort>", saved);
            Assert.Contains("<InterfaceSendJobLogs>true</InterfaceSendJobLogs>", saved);
            Assert.Contains("<InterfaceHttpListenUrl>http://127.0.0.1:8094/joblogs/</InterfaceHttpListenUrl>", saved);

            string url = "http://127.0.0.1:8090/j14-" + Guid.NewGuid().ToString("N");
            form.SetText("txtInterfaceSendHttpURL", url);
            form.Click("btnInterfaceSendHttpTest");
            Assert.Contains("Response: OK\r\nHTTP POST URL: Saved.", form.Output);
            string post = Directory.GetFiles("/tmp/psvserver/posts").Select(File.ReadAllText).Single(t => t.StartsWith(new Uri(url).AbsolutePath));
            Assert.Contains("from=PSVAgent&dateTime=", post);
            Assert.EndsWith("&xmldata=%3cPSVAgent%2f%3e", post.Trim());
            Assert.Contains("<InterfaceHttpPostUrl>" + url + "</InterfaceHttpPostUrl>", Read(config));

            form.Click("btnInterfaceSendTcpTest");
            Assert.Contains("Sending test data to: 127.0.0.1:9100\r\nResponse: @PJL INFO ID", form.Output);
            Assert.Contains("C332", form.Output);
        }
    }

    [Fact]
    public void InterfaceTab_InFormListenerServesTheFormsJobLogs()
    {
        string dir = Install("j14l", AllFeatures + "<JobLogsModels>C332</JobLogsModels><JobLogsIntervalSeconds>300</JobLogsIntervalSeconds><JobLogsFile>"
            + Path.Combine(Path.GetTempPath(), "psvagent-tests", "form-j14l", "joblogs.csv") + "</JobLogsFile>",
            "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>");
        using (var form = Open(dir))
        {
            form.SetText("txtInterfaceHttpListenUrl", "http://127.0.0.1:8095/form/");
            form.Click("btnInterfaceListenHttpTest");
            Assert.EndsWith("Must start Job Logs Monitoring\r\n", form.Output);

            form.Click("btnJobLogsStart");
            form.Click("btnInterfaceListenHttpTest");
            Assert.Contains("HTTP Listener started at: http://127.0.0.1:8095/form/", form.Output);
            Assert.Equal("Stop", form.Text("btnInterfaceListenHttpTest"));
            using (var wc = new System.Net.WebClient())
                Until(form, () => { try { return wc.DownloadString("http://127.0.0.1:8095/form/").Contains("USB001,C332"); } catch (System.Net.WebException) { return false; } }, 60);
            form.Click("btnInterfaceListenHttpTest");
            Assert.Contains("HTTP Listener stopped.", form.Output);
            form.Click("btnJobLogsStop");
        }
    }

    [Fact]
    public void SecurePrintTab_FindPrintersAndReaders_AssignTestViewRestore()
    {
        var reader = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 2101);
        reader.Start();
        try
        {
            using (var form = Open("j15", AllFeatures, "<Spooler/>", "<SpConfig/>"))
            {
                string sp = Path.Combine(form.Dir, "SpConfig.xml");
                form.SetText("txtSpSubnet", "127.0.0");
                form.SetText("txtSpFromAddr", "1");
                form.SetText("txtSpToAddr", "1");
                form.Click("btnSpFindPrintDevices");
                Assert.Contains("127.0.0.1 : C332 : ", form.Output);
                Assert.Contains("<PrintDevice address=\"127.0.0.1\" model=\"C332\"", Read(sp));
                Assert.Equal(new[] { "127.0.0.1 : C332" }, form.Items("lbSpPrintDevices"));

                form.SetText("txtSpSubnet", "127.0.0.");
                form.Click("btnSpFindCRs");
                Assert.Contains("Found: Naprox @ 127.0.0.1", form.Output);
                Assert.Contains("<!--Naprox address=\"127.0.0.1\" printDeviceAddresses=\"\"-->", Read(sp));
                Assert.Equal("127.0.0.1", form.Text("cbSpAuthDevAddress"));
                reader.AcceptTcpClient().Close();

                form.Select("lbSpPrintDevices", 0);
                form.Click("btnSpAssign");
                Assert.Contains("CardReader 127.0.0.1 printDeviceAddresses: 127.0.0.1", form.Output);
                Assert.Equal("Assigned Printers:\r\n127.0.0.1", form.Text("lblAssignedPrinters"));

                // Testing a reader: the ID it reads is shown and answered.
                form.SetText("cbSpAuthDevAddress", "127.0.0.1:2101");
                form.Click("btnCardReaderTest");
                using (var device = reader.AcceptTcpClient())
                {
                    var s = device.GetStream();
                    s.Write(System.Text.Encoding.ASCII.GetBytes("CARD-1501\r\n"), 0, 11);
                    Assert.Equal("Hello, CARD-1501", new StreamReader(s).ReadLine());
                }
                Until(form, () => form.Text("txtSpCardID") == "CARD-1501", 10);
                form.Click("btnCardReaderTest");
                Assert.Contains("Test Stopped.", form.Output);

                form.Click("btnSpEditConfig");
                Assert.True(File.Exists(sp + ".bak"));
                File.WriteAllText(sp, "<SpConfig/>");
                form.Click("btnSpReadConfig");
                Assert.Empty(form.Items("lbSpPrintDevices"));
                form.Click("btnSpRestore");
                Assert.Contains("<PrintDevice address=\"127.0.0.1\"", Read(sp));
            }
        }
        finally
        {
            reader.Stop();
        }
    }

    [Fact]
    public void SecurePrintStatusFromTheService_PrintQueueMadeWithListener()
    {
        string dir = Install("j16", AllFeatures, "<Spooler><Driver name='C332 PCL6 (x64)'/></Spooler>",
            "<SpConfig><PrintDevice address='127.0.0.1' model='C332' macAddress='00-11-22-33-44-55'/></SpConfig>");
        using (var service = new Service(dir))
        using (var form = Open(dir))
        {
            form.Click("btnSpServiceStatus");
            Assert.Contains("Secure Print Service Status: ", form.Output);
            Assert.DoesNotContain("Error", form.Output.Substring(form.Output.IndexOf("Secure Print Service Status")));

            form.SetText("cbWinPrintDriver", "C332 PCL6 (x64)");
            Assert.Equal("C332 PCL6 (x64) SP", form.Text("txtWinPrintQueueName"));
            Assert.Equal("C332_PCL6_x64_SP", form.Text("txtWinPrintShareName"));
            form.Check("chkSpQueuesAdvanced", true);
            form.SetText("txtWinPrintPortAddress", "127.0.0.1");
            form.SetText("txtWinPrintPortNumber", "9216");
            form.SetText("cbPqDeviceModel", "C332");
            form.Click("btnCreateSpQueue");
            Assert.EndsWith("Done.\r\n", form.Output);
            string spooler = Read(Path.Combine(dir, "Spooler.xml"));
            Assert.Contains("<Port name=\"127.0.0.1:9216\" address=\"127.0.0.1\" port=\"9216\"", spooler);
            Assert.Contains("<Queue name=\"C332 PCL6 (x64) SP\" driver=\"C332 PCL6 (x64)\" port=\"127.0.0.1:9216\" share=\"C332_PCL6_x64_SP\"", spooler);
            Assert.Contains("<PrintListener address=\"127.0.0.1\" port=\"9216\" protocol=\"hold\" model=\"C332\"", Read(Path.Combine(dir, "SpConfig.xml")));
        }
    }

    [Fact]
    public void DatabaseAndUsersTabs_GridsSearch_CardIdSaved()
    {
        string user = "j17" + Guid.NewGuid().ToString("N").Substring(0, 8);
        using (var form = Open("j17", AllFeatures))
        {
            using (var db = new Npgsql.NpgsqlConnection("Host=127.0.0.1;Username=psvagent;Password=psvagent;Database=psvagent"))
            {
                db.Open();
                using (var cmd = new Npgsql.NpgsqlCommand("INSERT INTO PrintFiles (UserName, FileName, Status) VALUES (@u, 'a.prn', ''), (@u, 'b.prn', '');"
                    + " INSERT INTO DirUserInfo (UserName, Name, UserGroups, Status) VALUES (@u, 'J17 User', 'Printing', 0)", db))
                {
                    cmd.Parameters.AddWithValue("u", user);
                    cmd.ExecuteNonQuery();
                }
            }
            form.SetText("txtFilesSearch", user);
            form.Click("btnDbPrintFiles");
            Assert.Equal(2, form.GridRows("dataGridView1"));

            form.SetText("txtUsersSearch", "J17 User");
            form.Click("btnDbDirUserInfo");
            Assert.True(form.GridRows("dgvUsers") >= 1);
            form.SetText("txtUsersSearch", user);
            form.Click("btnDbDirUserInfo");
            Assert.Equal(1, form.GridRows("dgvUsers"));

            form.SetText("txtSpUsername", user);
            form.SetText("txtSpCardID", "CARD-1701");
            form.Check("chkUserInactive", true);
            form.Click("btnSpSaveUserCardID");
            using (var db = new Npgsql.NpgsqlConnection("Host=127.0.0.1;Username=psvagent;Password=psvagent;Database=psvagent"))
            {
                db.Open();
                using (var cmd = new Npgsql.NpgsqlCommand("SELECT CardId || '/' || Status FROM DirUserInfo WHERE UserName = @u", db))
                {
                    cmd.Parameters.AddWithValue("u", user);
                    Assert.Equal("CARD-1701/1", cmd.ExecuteScalar());
                }
            }
        }
    }

    [Fact]
    public void PjlAndWinJobLogsTabs_DiscoveryDeviceIdViewConsoleAndEvents()
    {
        using (var form = Open("j19", AllFeatures))
        {
            form.Click("btnUsbDiscovery");
            Assert.Contains("USB001", form.Items("cbUsbPorts"));
            form.SetText("cbUsbPorts", "USB001");
            form.Click("btnPrintersDeviceID");
            Assert.Contains("IsVelrotro: True Model: C332 HasPJL: True", form.Output);

            form.Check("chkUsbParsePjl", true);
            form.Click("btnPrinterView");
            Until(form, () => form.Items("lvPrinterData").Any(i => i.Contains("USBSN0001")), 30);

            form.Click("btnPjlVars");
            Assert.Contains("PJL Not Connected!", form.Output);
            form.Click("btnPjlConnect");
            Assert.Contains("PJL Connect: USB001", form.Output);
            form.SetText("txtPjlRequest", "@PJL INFO ID");
            form.Click("btnPjlWriteRead");
            Until(form, () => form.Output.Contains("name:#ID#\r\nvalue:#\"C332\"#"), 30);
            form.Click("btnPjlClose");
            Assert.Contains("PJL Close: USB001", form.Output);

            form.Click("btnWinJobLogs_List");
            Assert.EndsWith("Windows Print Events\r\n", form.Output);
        }
    }

    [Fact]
    public void SnmpTab_GetWalkAndTrapRoundTrip()
    {
        using (var form = Open("j19s", AllFeatures))
        {
            form.SetText("txtSnmpManAddress", "127.0.0.1");
            form.SetText("txtSnmpOids", "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0");
            form.Click("btnSnmpGetTest");
            Assert.Contains("1.3.6.1.4.1.2001.1.1.1.1.1.3530.0 : C332 : 0 : ", form.Output);

            form.SetText("txtSnmpManOID", "1.3.6.1.2.1.1");
            form.Click("btnSnmpWalk");
            Assert.Contains("1.3.6.1.2.1.1.5.0 : LP-100 : 0 : ", form.Output);

            form.Click("btnSnmpTrapMgrListen");
            Assert.Contains("Trap Manager is now Active ...", form.Output);
            form.SetText("txtRemHost", "127.0.0.1");
            form.SetText("txtSnmpTrapAgentValues", "1.3.6.1.4.1.2001.9.1=paper out\r\n=skipped");
            form.Click("cmdSendTrap");
            Until(form, () => form.Output.Contains("Received SNMP trap value: 1.3.6.1.4.1.2001.9.1 = paper out"), 10);
            Assert.Contains("Received SNMP trap from: 127.0.0.1 TrapOID: 1.2.3.4.5.6.7", form.Output);
        }
    }

    [Fact]
    public void WebTab_WebConfigIIS_StartsIISToolOfTheInstallFolder()
    {
        using (var form = Open("j18", AllFeatures))
        {
            // IIS/IISTool.exe of the install folder is started and keeps running (its window open), not ended at once.
            string exe = form.Dir + "/IIS/IISTool.exe";
            form.Click("btnWebConfigIIS");
            Thread.Sleep(5000);
            var tool = Processes(exe);
            foreach (var pid in tool) Process.Start("kill", pid).WaitForExit();
            Assert.NotEmpty(tool);
        }
    }

    [Fact]
    public void UsersTab_DirectoryUsersReadThenImported()
    {
        Process.Start("bash", Path.Combine(Part015Tests.Root, "stubs", "slapd", "start.sh")).WaitForExit();
        using (var form = Open("j17ad", AllFeatures + "<LdapPath>LDAP://127.0.0.1:3389/ou=Users,dc=example,dc=com</LdapPath>"))
        {
            form.SetText("txtUsersSearch", "souza");
            form.ClickAndAnswer("btnUsersDirectory", "Yes");
            Until(form, () => form.Output.Contains("=== Completed Read Users from Active Directory Total: "), 60);
            Assert.Contains(". msouza : Maria Souza : Active :  : msouza@example.com .", form.Output);
            Assert.Contains(" Match: 1", form.Output);

            form.Check("chkUsersImport", true);
            form.ClickAndAnswer("btnUsersDirectory", "Yes");
            Until(form, () => form.Output.Contains("=== Completed Read and Import  Users from Active Directory"), 60);
            Assert.Contains(" ==> ", form.Output);
            form.Click("btnDbDirUserInfo");
            Assert.Equal(1, form.GridRows("dgvUsers"));
        }
    }
}

/// <summary>
/// The setup form as Program.Main shows it, in the AppDomain of its install folder; each call runs on its UI thread.
/// </summary>
public class Part015SetupForm : MarshalByRefObject, IDisposable
{
    Form form;
    Thread ui;

    public string Dir { get { return AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'); } }

    public override object InitializeLifetimeService() { return null; }

    public void Start()
    {
        Type program = Type.GetType("PSVAgent4s.Program, PSVAgent4s");
        ui = new Thread(() => program.GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { new[] { "setup" } }));
        ui.SetApartmentState(ApartmentState.STA);
        ui.IsBackground = true;
        ui.Start();
        Until(() => (form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "Agent4SetupForm")) != null && form.InvokeRequired);
        // Mono runs Load inside the handle's creation; the form's thread is known once both are done.
        Until(() => Output.Contains("Windows Service Status: "));
    }

    void Until(Func<bool> done, int seconds = 60)
    {
        for (var end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(200))
            if (done()) return;
        if (!done()) throw new TimeoutException("timed out; output:\r\n" + (form == null ? "" : Output));
    }

    T OnUi<T>(Func<T> f) { return (T)form.Invoke(f); }

    object Field(string name)
    {
        var fi = form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
        if (fi == null) throw new ArgumentException("no field " + name);
        return fi.GetValue(form);
    }

    Control Reach(string name)
    {
        var c = (Control)Field(name);
        // The tab pages (and nested tab pages) that hold the control are brought to front.
        for (Control p = c; p != null; p = p.Parent)
        {
            var tp = p as TabPage;
            if (tp == null) continue;
            var tc = tp.Parent as TabControl;
            if (tc == null) throw new InvalidOperationException(name + ": its tab " + tp.Name + " is not on the form");
            tc.SelectedTab = tp;
        }
        if (!c.Visible || !c.Enabled) throw new InvalidOperationException(name + " cannot be used");
        return c;
    }

    public string Output { get { return Text("txtW"); } }

    public string[] Tabs() { return OnUi(() => ((TabControl)Field("tabPages")).TabPages.Cast<TabPage>().Select(t => t.Name).ToArray()); }

    public string Text(string name) { return OnUi(() => ((Control)Field(name)).Text); }

    public void SetText(string name, string text) { OnUi(() => Reach(name).Text = text); }

    public void Check(string name, bool value) { OnUi(() => ((CheckBox)Reach(name)).Checked = value); }

    /// <summary>The items of a list box, combo box or list view (list view cells joined by " | ").</summary>
    public string[] Items(string name)
    {
        return OnUi(() =>
        {
            object c = Field(name);
            var lv = c as ListView;
            if (lv != null) return lv.Items.Cast<ListViewItem>().Select(i => string.Join(" | ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(si => si.Text))).ToArray();
            var items = c is ListBox ? (System.Collections.IList)((ListBox)c).Items : ((ComboBox)c).Items;
            return items.Cast<object>().Select(o => o.ToString()).ToArray();
        });
    }

    public void Select(string name, int index) { OnUi(() => ((ListBox)Reach(name)).SelectedIndex = index); }

    public int GridRows(string name) { return OnUi(() => ((DataGridView)Field(name)).Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow)); }

    /// <summary>Clicks a button whose handler asks first, and answers the message box.</summary>
    public void ClickAndAnswer(string name, string answer)
    {
        OnUi(() => form.BeginInvoke(new Action(() => Click(name))));
        Form box = null;
        Until(() => (box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form && f.InvokeRequired)) != null, 10);
        box.Invoke(new Action(() => box.Controls.OfType<Button>().Single(b => b.Text.Replace("&", "") == answer).PerformClick()));
    }

    /// <summary>Clicks, and returns once the handler has returned.</summary>
    public void Click(string name)
    {
        OnUi(() =>
        {
            var c = Reach(name);
            typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(c, new object[] { EventArgs.Empty });
            return 0;
        });
    }

    public void Dispose()
    {
        File.WriteAllText(Path.Combine(Dir, "form-output.txt"), Output);
        OnUi(() => { form.Close(); return 0; });
        ui.Join(10000);
    }
}
