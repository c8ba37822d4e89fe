using System;
using System.Linq;
using WinIoLibNet;
using Xunit;

// 016_WinIoLibNet: local ports through the native port stand-in (stubs/native, USB001 = the PJL printer
// stand-in on 127.0.0.1:9101) and the network printer stand-in on 127.0.0.1:9100.
// The library runs in its own application domain, not shadow copied, so that libwinstub.so is found beside it.
[Collection("PSVAgent")]
public class Part016Tests
{
    static readonly Part016Library Library = (Part016Library)AppDomain.CreateDomain("WinIoLibNet", null,
            new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/" })
        .CreateInstanceAndUnwrap(typeof(Part016Library).Assembly.FullName, typeof(Part016Library).FullName);

    public Part016Tests()
    {
        Part015Tests.StandIns();
    }

    [Fact]
    public void DiscoveryFindsUsbDeviceAndItsId_UnknownPortHasNone() { Library.Discovery(); }

    [Fact]
    public void WriteReadOverTcpAndLocalPort_WriteToMissingPortFails() { Library.WriteRead(); }

    [Fact]
    public void ParsesStatusJobEndAndJobLogs_TextThatIsNoPjlGivesNothing() { Library.Parsing(); }
}

public class Part016Library : MarshalByRefObject
{
    public void Discovery()
    {
        Assert.Contains("USB001", LocalPorts.Discover(WinIoLibNetPortType.USB));
        var d = LocalPorts.GetPjlDevices((int)WinIoLibNetPortType.USB).Single(x => x.port == "USB001");
        Assert.Equal("C332", d.Model);
        Assert.True(d.IsVELROTRO && d.HasPJL);

        var none = new DeviceID("USB009");
        Assert.Null(none.response);
        Assert.False(none.HasPJL);
        Assert.False(LocalPorts.CanPingDevice("USB009"));
    }

    public void WriteRead()
    {
        using (var net = new PJLcomm("127.0.0.1"))
        {
            Assert.Equal(WinIoLibNetPortType.Network, net.portType);
            string s = net.WriteRead("@PJL INFO ID\r\n@PJL DINQUIRE PRINTERSERIALNUMBER\r\n@PJL ECHO j2");
            var r = PjlUtil.GetPjlResponses(s).ToList();
            Assert.Equal("\"C332\"", r.Single(x => x.Command == "INFO" && x.Name == "ID").Value);
            Assert.Equal("\"NETSN0001\"", r.Single(x => x.Name == "PRINTERSERIALNUMBER").Value);
            Assert.Equal("j2", r.Last().Name);
        }
        using (var usb = new PJLcomm("USB001"))
        {
            Assert.True(usb.IsLocalPort);
            string s = usb.WriteRead("@PJL DINQUIRE PRINTERSERIALNUMBER\r\n@PJL ECHO j2usb");
            Assert.Contains("\"USBSN0001\"", s);
        }
        using (var missing = new PJLcomm("USB009"))
            Assert.Throws<ApplicationException>(() => missing.Write("@PJL INFO ID"));
    }

    public void Parsing()
    {
        var r = PjlUtil.GetPjlResponses("\u001b%-12345X@PJL USTATUS DEVICE\r\nCODE=40021\r\nDISPLAY=\"COVER OPEN\"\r\nONLINE=FALSE\r\n\f"
            + "@PJL USTATUS JOB\r\nEND\r\nNAME=\"a\"\r\n\f@PJL OKIJOBACCOUNTLOGUPLOAD LOGNUM=ALL\r\nLogId=4\tPartId=1\tJobStartTime=2026/01/02 03:04:05\tPageDetail=A4,Simplex,2\r\n\f").ToList();
        Assert.Equal(3, r.Count);
        Assert.True(r[0].IsStatus());
        Assert.Equal(new[] { "40021" }, r[0].Status.Codes);
        Assert.Equal("FALSE", r[0].Status.Online);
        Assert.True(r[1].IsJobEnd);
        Assert.True(r[2].IsJobLog);
        var log = PjlJobLogs.Parse(r[2].Value).Single();
        Assert.Equal("2026-01-02T03:04:05", log["JobStartTime"]);
        Assert.Equal("A4,Simplex,2", log["PageDetail"]);

        Assert.Empty(PjlUtil.GetPjlResponses("READY\r\n\f"));
    }
}
