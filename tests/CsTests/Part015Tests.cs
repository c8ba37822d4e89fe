using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;
using PSVCore2.Remoting;
using Xunit;

// 015_PSVAgent4s: the service as its README command starts it (mono-service PSVAgent4s.exe), each test with its
// own install folder and settings, against the stand-ins: PJL printers (stubs/PjlPrinter: network 127.0.0.1:9100,
// USB001 = 127.0.0.1:9101), snmpd, PostgreSQL and the PSV server (stubs/PsvServer, 127.0.0.1:8090).
[Collection("PSVAgent")]
public class Part015Tests
{
    internal static readonly string Root = FindRoot();
    const string Server = "http://127.0.0.1:8090";
    const string ServerData = "/tmp/psvserver";

    static string FindRoot()
    {
        var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
        while (!File.Exists(Path.Combine(d.FullName, "PrinterFleet.slnx"))) d = d.Parent;
        return d.FullName;
    }

    internal static void StandIns()
    {
        foreach (var s in new[] { "PjlPrinter/start.sh", "PsvServer/start.sh", "postgres/start.sh", "snmpd/start.sh" })
            Run("bash", Path.Combine(Root, "stubs", s));
    }

    static void Run(string file, string args)
    {
        using (var p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
            p.WaitForExit(120000);
    }

    /// <summary>
    /// The service in its own install folder (a copy of the build output) with the given settings, started by
    /// mono-service; Dispose stops it (SIGTERM, as the service manager does).
    /// </summary>
    sealed class Agent : IDisposable
    {
        public readonly string Dir, Id;

        public Agent(string name, string settings, string spooler = "<Spooler/>", string spConfig = null)
        {
            StandIns();
            string cfg = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name;
            string build = Path.Combine(Root, "015_PSVAgent4s", "src", "bin", cfg, "net48");
            Dir = Path.Combine(Path.GetTempPath(), "psvagent-tests", name);
            if (Directory.Exists(Dir)) Directory.Delete(Dir, true);
            Directory.CreateDirectory(Dir);
            foreach (var f in Directory.GetFiles(build).Where(f => new[] { ".exe", ".dll", ".config", ".so" }.Contains(Path.GetExtension(f))))
                File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)));
            File.WriteAllText(Path.Combine(Dir, "PSVAgentConfig.xml"), "<PSVAgentConfig><ServerUrl>" + Server + "</ServerUrl>" + settings + "</PSVAgentConfig>");
            File.WriteAllText(Path.Combine(Dir, "Spooler.xml"), spooler);
            if (spConfig != null) File.WriteAllText(Path.Combine(Dir, "SpConfig.xml"), spConfig);
            var psi = new ProcessStartInfo("mono-service", "-l:" + Path.Combine(Dir, "service.lock") + " -d:" + Dir + " " + Path.Combine(Dir, "PSVAgent4s.exe")) { UseShellExecute = false };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            psi.EnvironmentVariables["COMPUTERNAME"] = Id = name + "-" + Guid.NewGuid().ToString("N");
            Process.Start(psi).WaitForExit(10000);
            Until(() => { try { return Ipc("JobLogsStatus").Status == "OK"; } catch (Exception) { return false; } }, 30);
        }

        public string Log { get { return ReadShared(Path.Combine(Dir, "AgentLog.txt")); } }

        public IpcMessageResponse Ipc(string action, params string[] message)
        {
            return IpcSender.SendMessage("PSVAgent4s", action, message, null, TimeSpan.FromSeconds(60));
        }

        public void Dispose()
        {
            // mono-service detaches: wait until the agent itself is gone, with its IPC port.
            string pid = File.ReadAllText(Path.Combine(Dir, "service.lock")).Trim();
            Run("kill", "-TERM " + pid);
            Until(() => !Directory.Exists("/proc/" + pid), 30);
        }
    }

    internal static string ReadShared(string file)
    {
        if (!File.Exists(file)) return "";
        using (var fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
            return new StreamReader(fs).ReadToEnd();
    }

    internal static void Until(Func<bool> done, int seconds)
    {
        for (var end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(250))
            if (done()) return;
        Assert.True(done(), "timed out");
    }

    /// <summary>A print job (PJL header + text pages) sent raw to a printer port.</summary>
    internal static void Print(int port, string user, string jobName, int pages)
    {
        string job = "\u001b%-12345X@PJL\r\n@PJL SET USERNAME=\"" + user + "\"\r\n@PJL JOB NAME=\"" + jobName + "\"\r\n@PJL ENTER LANGUAGE=PCL\r\n"
            + string.Concat(Enumerable.Range(1, pages).Select(i => "page " + i + "\f")) + "\u001b%-12345X";
        using (var c = new TcpClient("127.0.0.1", port))
            c.GetStream().Write(Encoding.ASCII.GetBytes(job), 0, job.Length);
    }

    [Fact]
    public void ServiceStartsLogsAndAnswersIpc_UnknownActionFails()
    {
        using (var agent = new Agent("j1", "<JobLogsFile>/tmp/j1.csv</JobLogsFile>"))
        {
            Assert.Contains("Starting windows service...", agent.Log);

            var r = agent.Ipc("JobLogsFilePath");
            Assert.Equal("OK", r.Status);
            Assert.Equal("/tmp/j1.csv", r.Message[0]);
            Assert.Equal("Not started", agent.Ipc("JobLogsStatus").Message[0]);

            r = agent.Ipc("Send Everything");
            Assert.Equal("FAILED", r.Status);
            Assert.Equal("Error: Unknown Action: Send Everything", r.Message[0]);
        }
    }

    [Fact]
    public void SendData_PostsUsbPrinterValuesToServer_WithoutServerUrlTheFileStays()
    {
        using (var agent = new Agent("j3", "<Features>SD</Features><EnableDeviceLogs>true</EnableDeviceLogs>",
            "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>"))
        {
            Func<string[]> sent = () => Directory.GetFiles(Path.Combine(ServerData, "agentdata")).Select(File.ReadAllText).Where(x => x.Contains("ComputerName=\"" + agent.Id + "\"")).ToArray();
            Until(() => sent().Length > 0, 30);
            var xd = new XmlDocument();
            xd.LoadXml(sent()[0]);
            var printer = (XmlElement)xd.SelectSingleNode("/data/PjlPrinter[@Port='USB001']");
            Assert.Equal("USBSN0001", printer.GetAttribute("K194"));
            Assert.Equal("\"C332\"", printer.GetAttribute("K1"));
            Assert.NotNull(xd.SelectSingleNode("/data/PrintQueue[@Name='C332 USB']"));
            Until(() => Directory.GetFiles(Path.Combine(agent.Dir, "send")).Length == 0, 10);

            // Asked again over IPC: only changed values and the serial/date go in the second package; with a
            // "sent" folder each package is kept there and posted once.
            Directory.CreateDirectory(Path.Combine(agent.Dir, "sent"));
            Assert.Equal("OK", agent.Ipc("Get & Send Data").Status);
            Assert.Equal("OK", agent.Ipc("Get & Send Data").Status);
            Assert.Equal(2, Directory.GetFiles(Path.Combine(agent.Dir, "sent"), "*.xml").Length);
            Assert.Empty(Directory.GetFiles(Path.Combine(agent.Dir, "send")));
            Assert.Equal(3, sent().Length);
        }
        using (var agent = new Agent("j3b", "<Features>SD</Features><ServerUrl></ServerUrl>"))
        {
            Until(() => agent.Log.Contains("Info: Server URL is missing!"), 30);
            Assert.Single(Directory.GetFiles(Path.Combine(agent.Dir, "send"), "*.xml"));
        }
    }

    [Fact]
    public void JobLogs_PrintedJobBecomesCsvRowAndPost_ExcludedSerialIsNotMonitored()
    {
        string job = "j5-" + Guid.NewGuid().ToString("N");
        // The device's log starts empty: the agent deletes all logs after its start-up upload, and a job printed
        // between the two would be lost with them.
        byte[] delete = Encoding.ASCII.GetBytes("@PJL OKIJOBACCOUNTLOGDELETE LOGNUM=ALL\r\n");
        using (var c = new TcpClient("127.0.0.1", 9101))
            c.GetStream().Write(delete, 0, delete.Length);
        using (var agent = new Agent("j5", "<Features>JL</Features><JobLogsModels>C332</JobLogsModels><JobLogsIntervalSeconds>300</JobLogsIntervalSeconds>"
            + "<JobLogsFile>" + Path.GetTempPath() + "psvagent-tests/j5/joblogs.csv</JobLogsFile><ServerID>7</ServerID>"
            + "<InterfaceSendJobLogs>true</InterfaceSendJobLogs><InterfaceHttpPostUrl>" + Server + "/joblogs</InterfaceHttpPostUrl>"))
        {
            string csv = Path.Combine(agent.Dir, "joblogs.csv");
            Until(() => agent.Log.Contains("Read: USB001"), 60);
            Print(9101, "alice", job, 3);
            Until(() => ReadShared(csv).Contains(job), 60);
            var lines = ReadShared(csv).Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            Assert.StartsWith("Collected,Address,Model,SerialNumber,LogId,PartId,JobStartTime", lines[0]);
            string row = lines.Single(l => l.Contains(job));
            Assert.Contains(",USB001,C332,\"USBSN0001\",", row);
            Assert.Contains(",alice,", row);
            Assert.Contains(",A4;Simplex;3,", row);
            Until(() => Directory.GetFiles(Path.Combine(ServerData, "posts")).Any(f => File.ReadAllText(f).Contains(job)), 30);

            // Applied settings restart monitoring: the printer is read again and a later job is logged too.
            agent.Ipc("JobLogsApply");
            Until(() => { int i = agent.Log.LastIndexOf("Stop Jobs Logs: Done"); return i >= 0 && agent.Log.IndexOf("Read: USB001", i) > 0; }, 60);
            Print(9101, "bob", job + "-2", 1);
            Until(() => ReadShared(csv).Contains(job + "-2"), 60);

            var status = agent.Ipc("JobLogsManager", "<JobLogsManager action='JobLogsStatusXml'/>");
            Assert.Contains("Port=\"USB001\"", status.Message[0]);
            agent.Ipc("JobLogsStop");
        }
        using (var agent = new Agent("j5b", "<Features>JL</Features><JobLogsModels>C332</JobLogsModels><JobLogsIntervalSeconds>300</JobLogsIntervalSeconds>"
            + "<JobLogsFile>" + Path.GetTempPath() + "psvagent-tests/j5b/joblogs.csv</JobLogsFile><JobLogsExcludeSNs>\"USBSN0001\"</JobLogsExcludeSNs>"))
        {
            Until(() => agent.Log.Contains("Warning: Excluded Serial Number"), 60);
            Until(() => agent.Ipc("JobLogsManager", "<JobLogsManager action='JobLogsStatusXml'/>").Message[0]
                .Contains("Port=\"USB001\" Model=\"C332\" SerialNum=\"&quot;USBSN0001&quot;\""), 30);
            Assert.Contains("LastError=\"Excluded Serial Number: &quot;USBSN0001&quot;\"", agent.Ipc("JobLogsManager", "<JobLogsManager action='JobLogsStatusXml'/>").Message[0]);
            Assert.DoesNotContain(",USB001,", ReadShared(Path.Combine(agent.Dir, "joblogs.csv")));
        }
    }

    [Fact]
    public void StatusMonitor_PrinterStatusGoesToQueueAndLog_OtherPortsQueueUntouched()
    {
        using (var agent = new Agent("j6", "<Features>STS</Features><StatusWin32>true</StatusWin32><StatusLogFile>" + Path.GetTempPath() + "psvagent-tests/j6/status.log</StatusLogFile>",
            "<Spooler><Port name='USB001'/><Port name='LPT1'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/><Queue name='Old LPT' port='LPT1' driver='X'/></Spooler>"))
        {
            string log = Path.Combine(agent.Dir, "status.log");
            Until(() => agent.Log.Contains("Read: USB001"), 60);
            Print(9101, "bob", "j6", 1);
            Until(() => ReadShared(log).Contains("|USB001|C332|10023|PRINTING"), 60);
            Until(() => ReadShared(log).Contains("|USB001|C332|10001|READY"), 30);
            var spooler = ReadShared(Path.Combine(agent.Dir, "Spooler.xml"));
            Assert.Contains("<Queue name=\"C332 USB\" port=\"USB001\" driver=\"C332 PCL\" status=\"", spooler);
            Assert.Contains("<Queue name=\"Old LPT\" port=\"LPT1\" driver=\"X\" />", spooler);
            agent.Ipc("JobLogsStop");
        }
    }

    [Fact]
    public void HttpListener_ListsPortsAndValues_UnknownPortHasNoValues()
    {
        using (var agent = new Agent("j7", "<Features>STS</Features><StatusWin32>true</StatusWin32><InterfaceEnableListenHttp>true</InterfaceEnableListenHttp>"
            + "<InterfaceHttpListenUrl>http://127.0.0.1:8091/joblogs/</InterfaceHttpListenUrl>",
            "<Spooler><Port name='USB001'/><Queue name='C332 USB' port='USB001' driver='C332 PCL'/></Spooler>"))
        {
            Until(() => agent.Log.Contains("HTTP Listener started at"), 30);
            using (var wc = new WebClient())
            {
                Until(() => wc.DownloadString("http://127.0.0.1:8091/joblogs/").Contains("USB001,C332"), 60);
                Until(() => wc.DownloadString("http://127.0.0.1:8091/joblogs/vars?port=USB001").Contains("PRINTERSERIALNUMBER,\"USBSN0001\""), 30);
                Assert.Equal("Port,USB009\r\n", wc.DownloadString("http://127.0.0.1:8091/joblogs/vars?port=USB009"));
            }
            agent.Ipc("JobLogsStop");
        }
    }

    [Fact]
    public void SecurePrint_HeldJobIsListedPrintedAndCanceled_UnknownUserPrintsNothing_CardReadPrints()
    {
        string user = "u" + Guid.NewGuid().ToString("N").Substring(0, 8);
        string spConfig = "<SpConfig><PrintListener address='127.0.0.1' port='9210' protocol='hold' model='C332' actions='hold'/>"
            + "<PrintDevice address='127.0.0.1' model='C332' macAddress=''/><CardReader address='127.0.0.1:9211' printDeviceAddresses='127.0.0.1'/></SpConfig>";
        PSVCore.EditionOption.Current = new PSVCore.PSVAgent.PSVAgentEditionOption();
        PSVCore.PSVAgent.AgentDB.CreateOrUpdateDb();
        using (var db = PSVCore.EditionOption.NewPsvDatabase())
            PSVCore.Printing.DirUserInfo.Db.Save(db, new PSVCore.Printing.DirUserInfo { UserName = user, CardId = "card-" + user });
        var reader = new TcpListener(IPAddress.Loopback, 9211);
        reader.Start();
        using (var agent = new Agent("j8", "<Features>PP</Features><SpKeepFiles>24</SpKeepFiles>", "<Spooler/>", spConfig))
        {
            Until(() => agent.Log.Contains("SP listening: 127.0.0.1:9210"), 30);
            Print(9210, user, "j8", 2);
            Until(() => agent.Ipc("SpListPrintJobs").Message[0].Contains(user), 30);

            // 001's order: user, then printer.
            var r = agent.Ipc("SecurePrintPrint", user, "127.0.0.1");
            Assert.Equal("1 job(s) printed to 127.0.0.1", r.Message[0]);
            Assert.DoesNotContain(user, agent.Ipc("SpListPrintJobs").Message[0]);

            Print(9210, user, "j8b", 1);
            Until(() => agent.Ipc("SpListPrintJobs").Message[0].Contains(user), 30);
            var xd = new XmlDocument();
            xd.LoadXml(agent.Ipc("SpListPrintJobs").Message[0]);
            string id = ((XmlElement)xd.SelectSingleNode("//PrintFile[@UserName='" + user + "']")).GetAttribute("Id");
            Assert.Equal("OK", agent.Ipc("SpCancelPrintJob", id).Message[0]);
            Assert.DoesNotContain(user, agent.Ipc("SpListPrintJobs").Message[0]);

            Assert.Equal("0 job(s) printed to 127.0.0.1", agent.Ipc("SecurePrintPrint", "nobody-" + user, "127.0.0.1").Message[0]);
            Assert.Contains("127.0.0.1, C332", agent.Ipc("SecurePrintAddresses").Message);

            // A card read at the reader configured as ip:port prints the user's job to that reader's printer.
            Print(9210, user, "j8c", 1);
            Until(() => agent.Ipc("SpListPrintJobs").Message[0].Contains(user), 30);
            Until(() => reader.Pending(), 30);
            using (var c = reader.AcceptTcpClient())
            {
                byte[] card = Encoding.ASCII.GetBytes("card-" + user + "\r\n");
                c.GetStream().Write(card, 0, card.Length);
                c.GetStream().ReadTimeout = 30000;
                Assert.Equal("1 job(s) printed to 127.0.0.1", new StreamReader(c.GetStream()).ReadLine());
            }
            reader.Stop();
        }
    }
}
