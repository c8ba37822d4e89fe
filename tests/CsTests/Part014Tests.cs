using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using IISConfig;
using Microsoft.Win32;
using Xunit;

// 014_IISConfig: IISTool's Form1 against the IIS stand-in (stubs/IIS, stubs/bin, stubs/native).
// Run with MONO_IOMAP=all under xvfb-run.
public class Part014Tests
{
    // The tool runs as in its own process: from the build folder (BaseDirectory ending in "/", not shadow
    // copied, so its config, .bat files and libwinstub.so are found beside it).
    static readonly Part014Tool Tool = (Part014Tool)AppDomain.CreateDomain("IISTool", null,
            new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/" })
        .CreateInstanceAndUnwrap(typeof(Part014Tool).Assembly.FullName, typeof(Part014Tool).FullName);

    [Fact]
    public void StartShowsStatusAndSites_CommandLineFillsTheFields() { Tool.Run(nameof(StartShowsStatusAndSites_CommandLineFillsTheFields)); }

    [Fact]
    public void ConfigureIIS_InstallsAndReloads() { Tool.Run(nameof(ConfigureIIS_InstallsAndReloads)); }

    [Fact]
    public void ConfigureWebSite_CreatesVirtualDirectoryGrantsFoldersAndStartsSite() { Tool.Run(nameof(ConfigureWebSite_CreatesVirtualDirectoryGrantsFoldersAndStartsSite)); }

    [Fact]
    public void BlankFieldsOrMissingDotNet_ShowTheMessage() { Tool.Run(nameof(BlankFieldsOrMissingDotNet_ShowTheMessage)); }

    [Fact]
    public void Browse_PutsTheChosenFolderInTheWebDir() { Tool.Run(nameof(Browse_PutsTheChosenFolderInTheWebDir)); }
}

public class Part014Tool : MarshalByRefObject
{
    // Runs a job in the tool's domain; the test's exceptions come back as text.
    public void Run(string job)
    {
        try
        {
            GetType().GetMethod(job).Invoke(this, null);
        }
        catch (TargetInvocationException e)
        {
            throw new Exception(e.InnerException.ToString());
        }
    }

    static readonly string Root = FindRoot(AppDomain.CurrentDomain.BaseDirectory);
    static readonly string Temp = Path.Combine(Path.GetTempPath(), "Part014Tests");
    static readonly string Metabase = Path.Combine(Temp, "Windows", "System32", "InetSrv", "MetaBase.xml");
    static readonly string StubLog = Path.Combine(Temp, "stubs-bin.log");

    static Part014Tool()
    {
        if (Directory.Exists(Temp))
            Directory.Delete(Temp, true);
        Directory.CreateDirectory(Temp);
        // The stand-in Windows folder, the stand-in programs' log, and a registry of the test's own.
        Environment.SetEnvironmentVariable("WINDIR", Path.Combine(Temp, "Windows"));
        Environment.SetEnvironmentVariable("STUB_BIN_LOG", StubLog);
        if (Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") == null)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Temp, "registry"));
        Execute("/bin/sh", Path.Combine(Root, "stubs", "IIS", "setup.sh"));
    }

    static string FindRoot(string dir)
    {
        return File.Exists(Path.Combine(dir, "PrinterFleet.slnx")) ? dir : FindRoot(Path.GetDirectoryName(dir.TrimEnd('/')));
    }

    static void Execute(string file, string args = "")
    {
        using (var p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
            p.WaitForExit();
    }

    // IIS as the feature install leaves it (ConfigIIS_DotNet45.bat beside the exe), or absent.
    static void SetIIS(bool installed)
    {
        Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Microsoft\InetStp", false);
        Registry.LocalMachine.DeleteSubKeyTree(@"SYSTEM\CurrentControlSet\Services\W3SVC", false);
        File.Delete(Metabase);
        File.Delete(StubLog);
        if (installed)
            Execute(AppDomain.CurrentDomain.BaseDirectory + "ConfigIIS_DotNet45.bat");
    }

    static Form1 Start()
    {
        var form = new Form1();
        form.Show();
        Application.DoEvents();
        return form;
    }

    static T Get<T>(Form form, string name) where T : Control
    {
        return (T)form.Controls.Find(name, true).Single();
    }

    static IEnumerable<Control> All(Control parent)
    {
        return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
    }

    static void CommandLine(Form1 form, params string[] args)
    {
        typeof(Form1).GetMethod("ProcessCommandLine", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(form, new object[] { new[] { "IISTool.exe" }.Concat(args).ToArray() });
    }

    // A click as the button raises it (also where the OS check leaves it disabled).
    static void Click(Form form, string button)
    {
        typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(Get<Button>(form, button), new object[] { EventArgs.Empty });
    }

    static string WaitForMessage(Form form, string text)
    {
        var messages = Get<TextBox>(form, "txbMessages");
        var watch = Stopwatch.StartNew();
        while (!messages.Text.Contains(text) && watch.Elapsed < TimeSpan.FromSeconds(60))
            Application.DoEvents();
        Application.DoEvents();
        return messages.Text;
    }

    static XmlElement MetabaseKey(string location)
    {
        var doc = new XmlDocument();
        doc.Load(Metabase);
        return doc.DocumentElement.ChildNodes.OfType<XmlElement>().Single(e => e.GetAttribute("Location") == location);
    }

    public void StartShowsStatusAndSites_CommandLineFillsTheFields()
    {
        SetIIS(true);
        File.WriteAllText(Metabase, File.ReadAllText(Metabase).Replace("</MetaBase>",
            "<IIsWebServer Location=\"/LM/W3SVC/2\" ServerComment=\"Agent Site\" ServerBindings=\"127.0.0.1:8080:\" ServerState=\"2\" /></MetaBase>"));
        using (var form = Start())
        {
            Assert.Equal("IIS is installed - IIS is configured", Get<Label>(form, "lblIISStatus").Text);
            Assert.True(Get<Button>(form, "btnConfigureWebSite").Enabled);
            Assert.False(Get<Button>(form, "btnConfigure").Enabled);
            var sites = Get<ComboBox>(form, "cbIISWebSite");
            Assert.Equal(new[] { "Default Web Site", "Agent Site" }, sites.Items.Cast<IISWebSite>().Select(s => s.Description));
            Assert.Equal(8080, sites.Items.Cast<IISWebSite>().Last().Port);

            CommandLine(form, "/iissite:agent site", "/virtdir:AuPrint", "/webdir:/srv/www", "/auth:app");
            Assert.Equal("Agent Site", ((IISWebSite)sites.SelectedItem).Description);
            Assert.Equal("AuPrint", Get<TextBox>(form, "txbVirtualDir").Text);
            Assert.Equal("/srv/www", Get<TextBox>(form, "txbWebSiteDir").Text);
            Assert.Equal("Application Authentication", Get<ComboBox>(form, "cbAuthentication").Text);
        }
    }

    public void ConfigureIIS_InstallsAndReloads()
    {
        SetIIS(false);
        using (var form = Start())
        {
            Assert.Equal("IIS is not installed", Get<Label>(form, "lblIISStatus").Text);
            Assert.Empty(Get<ComboBox>(form, "cbIISWebSite").Items);

            Click(form, "btnConfigure");
            string messages = WaitForMessage(form, "IIS Configuration finished");

            Assert.Contains(".NET prefix = 4", messages);
            Assert.Contains("IIS Configuration finished", messages);
            Assert.Equal("IIS is installed - IIS is configured", Get<Label>(form, "lblIISStatus").Text);
            Assert.Equal("Default Web Site", ((IISWebSite)Get<ComboBox>(form, "cbIISWebSite").SelectedItem).Description);
        }
    }

    public void ConfigureWebSite_CreatesVirtualDirectoryGrantsFoldersAndStartsSite()
    {
        SetIIS(true);
        string folder = AppDomain.CurrentDomain.BaseDirectory + "Part014Folder";
        Directory.CreateDirectory(Path.Combine(folder, "sub"));
        string webDir = Path.Combine(Temp, "www");
        using (var form = Start())
        {
            CommandLine(form, "/virtdir:AuPrint", "/webdir:" + webDir, "/folder:Part014Folder", "/auth:app");
            Click(form, "btnConfigureWebSite");
            string messages = WaitForMessage(form, "Web site configuration finished");

            Assert.Contains("Starting web site \"Default Web Site\"", messages);
            Assert.Contains("Web site configuration finished", messages);
            XmlElement vdir = MetabaseKey("/LM/W3SVC/1/ROOT/AuPrint");
            Assert.Equal(webDir, vdir.GetAttribute("Path"));
            Assert.Equal("513", vdir.GetAttribute("AccessFlags"));
            Assert.Equal("5", vdir.GetAttribute("AuthFlags"));
            Assert.Equal("AuPrintAppPool", vdir.GetAttribute("AppPoolId"));
            Assert.StartsWith(".aspx,", vdir.GetAttribute("ScriptMaps"));
            Assert.Contains("v4.0", vdir.GetAttribute("ScriptMaps"));
            Assert.Equal("2", MetabaseKey("/LM/W3SVC/1").GetAttribute("ServerState"));
            Assert.Contains("xcacls.exe " + folder + " /T /E /C /G \\Everyone:F /Y", File.ReadAllText(StubLog));

            // A second run replaces the virtual directory; Windows authentication alone is then set.
            Get<ComboBox>(form, "cbAuthentication").SelectedIndex = 0;
            Click(form, "btnConfigureWebSite");
            messages = WaitForMessage(form, "Web site configuration finished");
            Assert.Equal("4", MetabaseKey("/LM/W3SVC/1/ROOT/AuPrint").GetAttribute("AuthFlags"));
            Assert.DoesNotContain("Starting web site \"", messages);
        }
    }

    public void BlankFieldsOrMissingDotNet_ShowTheMessage()
    {
        SetIIS(true);
        using (var form = Start())
        {
            Click(form, "btnConfigureWebSite");
            Assert.Contains("Web Site, Virtual Directory, and Web Site Directory cannot be blank.", Get<TextBox>(form, "txbMessages").Text);

            CommandLine(form, "/virtdir:AuPrint", "/webdir:" + Temp);
            using (RegistryKey net = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\.NETFramework", true))
            {
                string installRoot = (string)net.GetValue("InstallRoot");
                net.SetValue("InstallRoot", Path.Combine(Temp, "none") + "/");
                try
                {
                    Click(form, "btnConfigureWebSite");
                    Assert.Contains("Unable to locate the .NET installation folder.", WaitForMessage(form, "Unable to locate"));
                }
                finally
                {
                    net.SetValue("InstallRoot", installRoot);
                }
            }
        }
    }

    public void Browse_PutsTheChosenFolderInTheWebDir()
    {
        SetIIS(true);
        using (var form = Start())
        {
            var timer = new Timer { Interval = 500 };
            timer.Tick += (s, e) =>
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form);
                if (dialog == null)
                    return;
                timer.Stop();
                var tree = All(dialog).OfType<TreeView>().First();
                tree.SelectedNode = tree.Nodes[0]; // the desktop
                All(dialog).OfType<Button>().First(b => b.Text == "OK").PerformClick();
            };
            timer.Start();
            Click(form, "btnWebSiteBrowse");
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Get<TextBox>(form, "txbWebSiteDir").Text);
        }
    }
}
