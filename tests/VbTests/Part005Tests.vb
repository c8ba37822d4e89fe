Imports System.IO
Imports System.Xml

''' <summary>
''' 005_LanroVio, Brother direct accounting: CSV job logs under PJA\Brother Direct Accounting\PrinterLog
''' become billing records (007's MakeBillingFile) and a zip in Envio.
''' </summary>
<Collection("PJA services")>
Public Class Part005Tests
    Private ReadOnly Brother As String = Path.Combine(App(), "PJA", "Brother Direct Accounting")

    Public Sub New()
        WriteConfig()
        For Each folder As String In {"Base", "PrinterLog"}
            If Directory.Exists(Path.Combine(Brother, folder)) Then Directory.Delete(Path.Combine(Brother, folder), True)
            Directory.CreateDirectory(Path.Combine(Brother, folder))
        Next
        File.WriteAllText(Path.Combine(Brother, "CONFIG.xml"), "<INFO><DOMINIO>WORKGROUP</DOMINIO></INFO>")
    End Sub

    Private Sub AddDevice(ByVal file As String, ByVal serial As String, ByVal host As String)
        IO.File.WriteAllText(Path.Combine(Brother, "Base", file & ".xml"), "<INFO><MODELO>Brother HL-L8360CDW</MODELO><SERIAL>" & serial & "</SERIAL><HOST>" & host & "</HOST><ENDERECO>127.0.0.1</ENDERECO><COR>s</COR></INFO>")
    End Sub

    Private Sub AddLog(ByVal name As String, ByVal ParamArray lines As String())
        File.WriteAllText(Path.Combine(Brother, "PrinterLog", name & ".csv"), "Job No.,Job Type,User,Device,Date,Time,Printed Pages,Color Pages" & vbCrLf & String.Join(vbCrLf, lines) & vbCrLf)
    End Sub

    Private Function ByJob(ByVal records As Dictionary(Of String, XmlDocument), ByVal job As String) As XmlDocument
        Return records.Values.Single(Function(r) Field(r, "JOBID") = job)
    End Function

    <Fact>
    Public Sub BrotherLogBecomesBillingRecordsZippedToEnvio()
        AddDevice("T5BRN", "T5SER", "T5BRN")
        AddLog("T5BRN", "101,Print(Network),""alice"",PC-01,2026-12-14,10:15:00,3,1",
                        "102,Copy,,-,2026-12-14,10:20:00,2,0",
                        "103,Print(USB),""bob"",PC-02,2026-12-14,10:25:00,0,0",
                        "104,Print(USB),""carol"",PC-03,2026-12-14,10:30:00,many,0")
        Dim service As New Global.LanroVio.Service1
        Start(service)
        Try
            ' The first cycle runs 13.6 s after the start.
            Assert.True(WaitFor(Function() Zips("REV01_CLI01_PJA-BDA_*.ZIP").Length > 0, 30))
        Finally
            [Stop](service)
        End Try
        Dim zip As String = Assert.Single(Zips("*"))
        Assert.Matches("^REV01_CLI01_PJA-BDA_[0-9]{8}-[0-9]{9}-2\.ZIP$", Path.GetFileName(zip))
        Dim records = ZipRecords(zip)
        Assert.Equal(2, records.Count)
        Assert.All(records.Keys, Sub(name) Assert.StartsWith("PJA_BDA_REV01_CLI01_", name))
        Dim print As XmlDocument = ByJob(records, "101")
        Assert.Equal("print", Field(print, "TIPO"))
        Assert.Equal("alice", Field(print, "DOCUMENT"))
        Assert.Equal("1", Field(print, "COLORPAGES"))
        Assert.Equal("2", Field(print, "MONOPAGES"))
        Assert.Equal("s", Field(print, "COLOR"))
        Assert.Equal("2026-12-14 10:15:00", Field(print, "TIMESUBMITTED"))
        Assert.Equal("Brother HL-L8360CDW", Field(print, "DEVICEMODEL"))
        Assert.Equal("T5SER", Field(print, "DEVICESERIAL"))
        Assert.Equal("127.0.0.1", Field(print, "DEVICEADDRESS"))
        Assert.Equal("WORKGROUP", Field(print, "DOMAIN"))
        Dim copy As XmlDocument = ByJob(records, "102")
        Assert.Equal("copy", Field(copy, "TIPO"))
        Assert.Equal("Copy", Field(copy, "DOCUMENT"))
        Assert.Equal("Desconhecido", Field(copy, "OWNER"))
        Assert.Equal("n", Field(copy, "COLOR"))
        Assert.Empty(Directory.GetFiles(Path.Combine(App(), "PJA", "PrintJobs")))
        Assert.Single(Directory.GetFiles(Path.Combine(Brother, "PrinterLog", "Proc"), "T5BRN.*.ok"))
        Dim device As New XmlDocument
        device.Load(Path.Combine(Brother, "Base", "T5SER.xml"))
        Assert.Equal("T5BRN", device.SelectSingleNode("INFO/HOST").InnerText)
        Assert.NotEqual("", device.SelectSingleNode("INFO/LEITURA").InnerText)
    End Sub

    <Fact>
    Public Sub UnreadableDeviceRecordSkipsItsLogAndTheOthersAreBilledByHost()
        File.WriteAllText(Path.Combine(Brother, "Base", "T5BAD.xml"), "<INFO><MODELO>broken")
        AddDevice("T5SER2", "T5SER2", "T5HOST")
        AddLog("T5BAD", "201,Print(Network),""dave"",PC-04,2026-12-14,11:00:00,1,0")
        AddLog("T5HOST", "202,USB Direct,""erin"",PC-05,2026-12-14,11:05:00,4,0")
        Dim service As New Global.LanroVio.Service1
        Assert.Equal("ERRO,ERRO,ERRO,ERRO,ERRO", service.GetInfo("T5BAD"))
        service.Exec()
        Dim records = ZipRecords(Assert.Single(Zips("*")))
        Dim record As XmlDocument = Assert.Single(records.Values)
        Assert.Equal("202", Field(record, "JOBID"))
        Assert.Equal("T5SER2", Field(record, "DEVICESERIAL"))
        Assert.Single(Directory.GetFiles(Path.Combine(Brother, "PrinterLog", "Proc"), "T5BAD.*.csv"))
    End Sub

    <Fact>
    Public Sub MissingBrotherConfigSkipsTheCycle()
        File.Delete(Path.Combine(Brother, "CONFIG.xml"))
        AddDevice("T5BRN", "T5SER", "T5BRN")
        AddLog("T5BRN", "301,Print(Network),""frank"",PC-06,2026-12-14,12:00:00,1,0")
        Try
            Call New Global.LanroVio.Service1().Exec()
            Assert.True(File.Exists(Path.Combine(Brother, "PrinterLog", "T5BRN.csv")))
            Assert.Empty(Zips("*"))
        Finally
            File.WriteAllText(Path.Combine(Brother, "CONFIG.xml"), "<INFO><DOMINIO>WORKGROUP</DOMINIO></INFO>")
        End Try
    End Sub
End Class
