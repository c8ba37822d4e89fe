using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using PSVCore;
using PSVCore.Printing;
using PSVCore.PSVAgent;
using Xunit;

// 001_AgentWeb: the pages as the host serves them (stubs/AgentWebHost, a copy of the site whose InstallLocation is
// the agent's folder), against PostgreSQL and the 015 service (mono-service, IPC PSVAgent4s) that prints to the
// stand-in printer stubs/PjlPrinter on 127.0.0.1:9100.
[Collection("PSVAgent")]
public class Part001Tests : IClassFixture<Part001Tests.Site>
{
    public class Site : IDisposable
    {
        static readonly string Root = FindRoot(new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory));
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "Part001Tests", "www");
        public readonly string Install = Path.Combine(Path.GetTempPath(), "Part001Tests", "agent");
        public readonly string Url;
        public readonly Dictionary<string, int> Jobs = new Dictionary<string, int>();
        readonly Process host;

        static string FindRoot(DirectoryInfo d)
        {
            return File.Exists(Path.Combine(d.FullName, "PrinterFleet.slnx")) ? d.FullName : FindRoot(d.Parent);
        }

        static Process Start(string file, string args)
        {
            var psi = new ProcessStartInfo(file, args) { UseShellExecute = false };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(psi);
        }

        public Site()
        {
            foreach (var s in new[] { "postgres/start.sh", "PjlPrinter/start.sh" })
                Start("sh", Path.Combine(Root, "stubs", s)).WaitForExit(120000);
            if (Directory.Exists(Path.GetDirectoryName(Dir)))
                Directory.Delete(Path.GetDirectoryName(Dir), true);
            Directory.CreateDirectory(Install);
            EditionOption.Current = new PSVAgentEditionOption();
            AgentDB.CreateOrUpdateDb();
            using (var db = EditionOption.NewPsvDatabase())
            {
                db.Execute("DELETE FROM PrintFiles WHERE UserName LIKE 'p001%'", null);
                db.Execute("DELETE FROM DirUserInfo WHERE UserName LIKE 'p001%' OR UserName LIKE '_p001%'", null);
                foreach (var u in new[] { "p001alice:Alice Test:Active", "p001bob:Bob Test:Active", "p001carol:Carol Test:Active",
                    "p001dave:Dave Test:Inactive", "p001admin:Admin Test:Active", "_p001hidden:Hidden:Active" })
                {
                    var f = u.Split(':');
                    DirUserInfo.Db.Insert(db, new DirUserInfo { UserName = f[0], Name = f[1], AccountId = "1234",
                        Status = (DirUserInfo.Statuses)Enum.Parse(typeof(DirUserInfo.Statuses), f[2]) });
                }
                // name: user, hours ago, status
                foreach (var j in new[] { "old:p001alice:3:", "new:p001alice:1:", "done:p001alice:2:Printed", "bob:p001bob:1:",
                    "cancel:p001alice:4:", "print:p001carol:1:" })
                {
                    var f = j.Split(':');
                    string file = Path.Combine(Install, f[0] + ".prn");
                    File.WriteAllText(file, "job " + f[0] + "\f");
                    db.Execute("INSERT INTO PrintFiles (UserName, FileName, Received, Status) VALUES (@u, @f, @r, @s)", new Dictionary<string, object> {
                        { "u", f[1] }, { "f", file }, { "r", DateTime.Now.AddHours(-int.Parse(f[2])) }, { "s", f[3] } });
                    db.DotSql.Select.Fld("Id").From.Tbl("PrintFiles").Where.Fld("FileName").EQ.Val(file).GetReader();
                    db.Read();
                    Jobs[f[0]] = db.ReadInt0("Id");
                }
            }

            // The agent: the service's build in its own folder, secure printing on, one print device.
            string build = Path.Combine(Root, "015_PSVAgent4s", "src", "bin", new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48");
            foreach (var f in Directory.GetFiles(build))
                File.Copy(f, Path.Combine(Install, Path.GetFileName(f)));
            File.WriteAllText(Path.Combine(Install, "PSVAgentConfig.xml"), "<PSVAgentConfig><Features>PP</Features><SP_Admins>p001boss,p001admin</SP_Admins></PSVAgentConfig>");
            File.WriteAllText(Path.Combine(Install, "SpConfig.xml"), "<SpConfig><PrintDevice address=\"127.0.0.1\" model=\"C332\" /></SpConfig>");
            Start("mono-service", "-l:" + Path.Combine(Install, "service.lock") + " -d:" + Install + " " + Path.Combine(Install, "PSVAgent4s.exe"));

            // The site: the markup, web.config (InstallLocation = the agent) and bin of 001_AgentWeb/src.
            string src = Path.Combine(Root, "001_AgentWeb", "src");
            Directory.CreateDirectory(Path.Combine(Dir, "bin"));
            foreach (var f in Directory.GetFiles(src, "*.as*x").Concat(Directory.GetFiles(Path.Combine(src, "bin"))))
                File.Copy(f, f.Replace(src, Dir));
            File.WriteAllText(Path.Combine(Dir, "web.config"), File.ReadAllText(Path.Combine(src, "web.config"))
                .Replace("key=\"InstallLocation\" value=\"\"", "key=\"InstallLocation\" value=\"" + Install + "\""));
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            Url = "http://127.0.0.1:" + port + "/";
            host = Start("mono", Path.Combine(Root, "stubs", "AgentWebHost", "bin", new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48", "AgentWebHost.exe") + " " + Dir + " " + port);
            for (int i = 0; i < 60 && !new Client(this).Get("default.aspx?action=status").Contains("SecurePrint"); i++)
                Thread.Sleep(1000);
        }

        public void Dispose()
        {
            host.Kill();
            Start("kill", "-TERM " + File.ReadAllText(Path.Combine(Install, "service.lock")).Trim()).WaitForExit();
        }
    }

    /// <summary>A browser: one session cookie, and the Windows user (DOMAIN\user) if one is given.</summary>
    class Client
    {
        readonly HttpClient http;

        public Client(Site site, string windowsUser = null)
        {
            http = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { BaseAddress = new Uri(site.Url) };
            if (windowsUser != null)
                http.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(windowsUser + ":x")));
        }

        public string Get(string page)
        {
            try
            {
                return http.GetStringAsync(page).Result;
            }
            catch (AggregateException)
            {
                return "";
            }
        }

        public string Post(string page, params string[] fields)
        {
            var form = new FormUrlEncodedContent(fields.Select(f => new KeyValuePair<string, string>(f.Split('=')[0], f.Split('=')[1])));
            return http.PostAsync(page, form).Result.Content.ReadAsStringAsync().Result;
        }

        public string Post(string page, HttpContent content)
        {
            return http.PostAsync(page, content).Result.Content.ReadAsStringAsync().Result;
        }

        public string Login(string user, string accountId = "1234")
        {
            return Post("default.aspx", "username=" + user, "accountId=" + accountId, "cmdLogin=Login");
        }
    }

    readonly Site site;

    public Part001Tests(Site site)
    {
        this.site = site;
    }

    static string Status(int id)
    {
        using (var db = EditionOption.NewPsvDatabase())
        {
            db.DotSql.Select.Fld("Status").From.Tbl("PrintFiles").Where.Fld("Id").EQ.Int(id).GetReader();
            db.Read();
            return db.ReadStrN("Status");
        }
    }

    [Fact]
    public void StartAndLogin_WelcomesTheUserWithTheirJobs_LogoutEndsIt()
    {
        var client = new Client(site);
        Assert.Contains("<h3>Login</h3>", client.Get(""));
        Assert.Contains("AgentWeb started; version: ", File.ReadAllText(Path.Combine(site.Install, "AgentWebLog.txt")));

        string page = client.Login("p001alice");
        Assert.Contains("Welcome p001alice (Alice Test)", page);
        Assert.Contains("<b>p001alice</b> Print Files", page);
        Assert.Contains("<b>p001alice</b> Print Files", client.Get("default.aspx"));

        Assert.Contains("<h3>Login</h3>", client.Get("default.aspx?action=logout"));
        Assert.Contains("<h3>Login</h3>", client.Get("default.aspx"));
    }

    [Fact]
    public void WrongAccountIdOrInactiveUser_LoginFails()
    {
        var client = new Client(site);
        string page = client.Login("p001alice", "4321");
        Assert.Contains("Login failed.", page);
        Assert.DoesNotContain("Print Files", page);
        Assert.Contains("Login failed.", client.Login("p001dave"));
        Assert.Contains("<h3>Login</h3>", client.Get("default.aspx"));
    }

    [Fact]
    public void WindowsUser_WithARowSeesTheirJobs_WithoutOneIsNotAuthorized()
    {
        var alice = new Client(site, @"CORP\p001alice");
        string page = alice.Get("default.aspx");
        Assert.Contains("<li><a href=default.aspx?action=users", page);
        Assert.Contains("<b>p001alice</b> Print Files", page);
        Assert.Contains("action=cancel&id=" + site.Jobs["new"], page);

        page = alice.Get("jqm.aspx?action=listNew");
        Assert.Contains("<span class='ui-title'>Alice Test (p001alice)</span>", page);
        Assert.Contains("<h3>Test</h3>" + site.Jobs["new"] + " | ", page);
        Assert.DoesNotContain("<h3>Test</h3>" + site.Jobs["done"] + " | ", page);
        Assert.Contains("<h3>Test</h3>" + site.Jobs["done"] + " | ", alice.Get("jqm.aspx?action=listAll"));
        Assert.Contains("<b>SecurePrint</b><br/>Started: ", alice.Get("jqm.aspx?action=status"));
        Assert.Contains("<li>Carol Test<br>p001carol</li>", alice.Get("jqm.aspx?action=users"));
        Assert.Contains("Welcome: Alice Test (CORP\\p001alice)", alice.Get("jqm.aspx?action=info"));

        var nobody = new Client(site, @"CORP\p001nobody");
        Assert.Contains("Unauthorized user: p001nobody", nobody.Get("default.aspx"));
        page = nobody.Get("jqm.aspx?action=users");
        Assert.Contains("Not Authorized:  (p001nobody)", page);
        Assert.DoesNotContain("Carol Test", page);
    }

    [Fact]
    public void JobList_NewestFirstWaitingOnly_AllWithStatus_OtherUsersForAdminsOnly()
    {
        var client = new Client(site);
        client.Login("p001alice");
        string page = client.Get("default.aspx?action=files");
        int iNew = page.IndexOf("<td>" + site.Jobs["new"] + "</td>"), iOld = page.IndexOf("<td>" + site.Jobs["old"] + "</td>");
        Assert.True(iNew > 0 && iOld > iNew);
        Assert.DoesNotContain("<td>" + site.Jobs["done"] + "</td>", page);
        Assert.Contains("action=cancel&id=" + site.Jobs["new"], page);

        page = client.Get("default.aspx?action=files&fileStatus=all");
        Assert.Contains("<th>Status</th>", page);
        Assert.Contains("<td>" + site.Jobs["done"] + "</td>", page);
        Assert.Contains("<td>Printed</td>", page);

        Assert.Contains("<b>p001alice</b> Print Files", client.Get("default.aspx?action=files&diruser=p001bob"));
        var admin = new Client(site);
        admin.Login("p001admin");
        page = admin.Get("default.aspx?action=files&diruser=p001bob");
        Assert.Contains("<b>p001bob</b> Print Files", page);
        Assert.Contains("<td>" + site.Jobs["bob"] + "</td>", page);
        Assert.Contains("Total: 1", page);
    }

    [Fact]
    public void JobList_OfAnAdminsOtherUser_ShowsTheNameEncoded()
    {
        var admin = new Client(site);
        admin.Login("p001admin");
        string page = admin.Get("default.aspx?action=files&diruser=p001+R%26D");
        Assert.Contains("<b>p001 R&amp;D</b> Print Files", page);
        Assert.Contains("href=default.aspx?action=files&diruser=p001+R%26D>New</a>", page);
    }

    [Fact]
    public void Cancel_TakesTheJobOffTheNewList()
    {
        var client = new Client(site);
        client.Login("p001alice");
        int id = site.Jobs["cancel"];
        string page = client.Get("default.aspx?action=cancel&id=" + id);
        Assert.Contains("canceling job: " + id, page);
        Assert.DoesNotContain("<td>" + id + "</td>", page);
        Assert.Equal("Canceled", Status(id));
    }

    [Fact]
    public void Cancel_OfAnotherUsersJob_LeavesIt()
    {
        var client = new Client(site);
        client.Login("p001carol");
        int id = site.Jobs["bob"];
        Assert.DoesNotContain("canceling job: ", client.Get("default.aspx?action=cancel&id=" + id));
        Assert.Equal("", Status(id));
    }

    [Fact]
    public void PrintForm_ListsThePrinters_PrintSendsTheJobsThroughTheService()
    {
        var client = new Client(site);
        client.Login("p001carol");
        Assert.Contains("<option value=127.0.0.1>127.0.0.1, C332</option>", client.Get("default.aspx?action=newFiles"));

        string page = client.Post("default.aspx", "username=p001carol", "address=127.0.0.1", "cmdPrint=Print");
        Assert.Contains("p001carol printing to: 127.0.0.1", page);
        Assert.Contains("Status: <br>1 job(s) printed to 127.0.0.1", page);
        Assert.Equal("Printed", Status(site.Jobs["print"]));
    }

    [Fact]
    public void Print_ShowsTheAddressEncoded()
    {
        var client = new Client(site);
        client.Login("p001admin");
        string page = client.Post("default.aspx", "username=p001admin", "address=Lobby A&B", "cmdPrint=Print");
        Assert.Contains("p001admin printing to: Lobby A&amp;B", page);
        Assert.Contains("Status: <br>0 job(s) printed to Lobby A&amp;B", page);
    }

    [Fact]
    public void Status_ShowsTheServiceStatus()
    {
        string page = new Client(site).Get("default.aspx?action=status");
        Assert.Contains("<h3>Service Status</h3>", page);
        Assert.Contains("<b>SecurePrint</b><br/>Started: " + DateTime.Now.Year, page);
    }

    [Fact]
    public void Users_ListedByLetterWithoutHiddenOnes()
    {
        string page = new Client(site).Get("default.aspx?action=users");
        Assert.Contains("<li data-role=list-divider>P</li>", page);
        Assert.Contains("<a href='default.aspx?action=files&diruser=p001carol'><div class=w1>p001carol</div><div class=w2>Carol Test</div></a>", page);
        Assert.DoesNotContain("_p001hidden", page);
    }

    [Fact]
    public void Info_WelcomesTheWindowsUser_ShowsTheVersion()
    {
        string page = new Client(site, @"CORP\p001alice").Get("default.aspx?action=info");
        Assert.Contains("Welcome: Alice Test (CORP\\p001alice)", page);
        Assert.Contains("<h2>VELROTRO AuPrint Agent</h2><p>Version: " + typeof(PSVAgentConfig).Assembly.GetName().Version, page);
        Assert.Contains("&copy; " + DateTime.Now.Year, page);
    }

    [Fact]
    public void Upload_SavesTheFileInTheTempUploadFolder_NotInTheSite()
    {
        var client = new Client(site);
        string saved = Path.Combine(Path.GetTempPath(), "upload", "p001upload.prn");
        if (File.Exists(saved)) File.Delete(saved);
        Assert.Contains("<input type='file' name='printfile'>", client.Get("upload.aspx"));
        var form = new MultipartFormDataContent();
        form.Add(new ByteArrayContent(new byte[] { 1, 2, 3, 10, 13 }), "printfile", "p001upload.prn");
        form.Add(new StringContent("Send"), "cmdUpload");
        string page = client.Post("upload.aspx", form);
        Assert.Contains("Received file: p001upload.prn size: 5", page);
        Assert.Contains("saved to: " + saved, page);
        Assert.Equal(new byte[] { 1, 2, 3, 10, 13 }, File.ReadAllBytes(saved));
        Assert.False(File.Exists(Path.Combine(site.Dir, "p001upload.prn")));
    }
}
