Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Xml

''' <summary>
''' 002_TorneRoPja, the library TorneRo.Pja.Samsung, driven as its README example calls it: the
''' device files that 010 writes under &lt;app&gt;\Base, a printer web page on 127.0.0.1.
''' </summary>
<Collection("PJA services")>
Public Class Part002Tests
    Private ReadOnly Samsung As String = Path.Combine(App(), "PJA", "Samsung Direct Accounting")
    Private ReadOnly ErrorLog As String = Path.Combine(App(), "Logs", "Error", "TorneRoPjaSamsung.log")

    Public Sub New()
        If File.Exists(ErrorLog) Then File.Delete(ErrorLog)
    End Sub

    <Fact>
    Public Sub SearchAddsTheM4080FXDevicesToTheSamsungBase()
        Directory.CreateDirectory(Path.Combine(App(), "Base"))
        Dim m4080 As String = Path.Combine(App(), "Base", "127.0.0.21")
        Dim other As String = Path.Combine(App(), "Base", "127.0.0.22")
        File.WriteAllText(m4080, "<INFO><ENDERECO>127.0.0.21</ENDERECO><COM_SNMP>public</COM_SNMP><VER_SNMP>VER.2</VER_SNMP><FABRICANTE>Samsung</FABRICANTE><MODELO>Samsung M4080FX </MODELO><SERIAL>T2SER1 </SERIAL><LEITURA/></INFO>")
        File.WriteAllText(other, "<INFO><ENDERECO>127.0.0.22</ENDERECO><COM_SNMP>public</COM_SNMP><VER_SNMP>VER.2</VER_SNMP><FABRICANTE>Samsung</FABRICANTE><MODELO>Samsung M2020</MODELO><SERIAL>T2SER2</SERIAL><LEITURA/></INFO>")
        If File.Exists(Path.Combine(Samsung, "Base", "T2SER1")) Then File.Delete(Path.Combine(Samsung, "Base", "T2SER1"))
        Try
            Call New TorneRo.Pja.Samsung().SearchSamsungsOnMonitor()
        Finally
            File.Delete(m4080)
            File.Delete(other)
        End Try
        Dim device As New XmlDocument
        device.Load(Path.Combine(Samsung, "Base", "T2SER1"))
        Assert.Equal("127.0.0.21", device.SelectSingleNode("INFO/ENDERECO").InnerText)
        Assert.Equal("Samsung M4080FX", device.SelectSingleNode("INFO/MODELO").InnerText)
        Assert.Equal("CSV", device.SelectSingleNode("INFO/ACCOUNTING_TYPE").InnerText)
        Assert.False(File.Exists(Path.Combine(Samsung, "Base", "T2SER2")))
        Assert.True(Directory.Exists(Path.Combine(Samsung, "SMSNGCSV")))
    End Sub

    <Fact>
    Public Sub AccountingPullAsksThePrinterToPushItsLogAndAFailureIsLogged()
        Dim listener As New HttpListener
        Dim port As Integer = New Random().Next(20000, 30000)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim asked As String = Nothing
        Dim printer As New Thread(Sub()
                                      Dim context As HttpListenerContext = listener.GetContext()
                                      asked = context.Request.RawUrl
                                      context.Response.Close()
                                  End Sub)
        printer.Start()
        Dim library As New TorneRo.Pja.Samsung
        ' A password with "&" and "#" reaches the printer whole, and the values after it too.
        library.GetFileAccounting("127.0.0.1:" & port, "logs", "127.0.0.1", "CORP", "pja", "se&cr#t")
        printer.Join(5000)
        listener.Stop()
        Assert.Equal("/sws.application/systemLog/logconfigurationManualBackup.sws?protocolValue=smb&serverAddrValue=127.0.0.1&serverPortValue=139&anonymousValue=false&loginNameValue=pja&passwordValue=se%26cr%23t&domainValue=CORP&pathValue=logs", asked)
        Assert.False(File.Exists(ErrorLog))

        library.GetFileAccounting("127.0.0.1:" & port, "logs", "127.0.0.1", "CORP", "pja", "secret")
        Assert.Contains("[GetFileAccounting]", File.ReadAllText(ErrorLog))
    End Sub

    <Fact>
    Public Sub BillingFileIsWrittenEncrypted()
        Dim jobs As String = Path.Combine(Samsung, "Jobs")
        If Directory.Exists(jobs) Then Directory.Delete(jobs, True)
        Dim written As Boolean = New TorneRo.Pja.Samsung().CreateBillingFiles("REV01", "CLI01", "SDA", 2, "SRV01", "127.0.0.1", "Linux", "-", "alice", "CORP", "print", 7, "report.pdf", 0, 4, 2, 4, 2, "A4", 0, "n", 2, "2026-12-14 10:15:00", "-", "-", "-", "M4080 FX", "T2 SER1", "127.0.0.21", 600)
        Assert.True(written)
        Dim cpja As String = Assert.Single(Directory.GetFiles(jobs))
        Assert.Matches("PJA_SDA_REV01_CLI01_M4080FXT2SER1[0-9]{17}\.cpja$", cpja)
        Printers.FileCrypto.DecryptFile(cpja, cpja & ".xml", "PjaCrypt")
        Dim record As New XmlDocument
        record.Load(cpja & ".xml")
        Assert.Equal("4", Field(record, "MONOPAGES"))
        Assert.Equal("T2 SER1", Field(record, "DEVICESERIAL"))
        Assert.Equal("600", Field(record, "JOBRESOLUTION"))
        Assert.Equal("REV01", Field(record, "REVENDA"))
    End Sub
End Class
