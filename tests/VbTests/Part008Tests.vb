Imports System.IO
Imports System.Xml

''' <summary>
''' 008_ObveNex, Samsung direct accounting: the auditor CSV that a Samsung M4080FX leaves under
''' PJA\Samsung Direct Accounting\AuditorLog\&lt;serial&gt; becomes billing records and a zip in Envio.
''' </summary>
<Collection("PJA services")>
Public Class Part008Tests
    Private ReadOnly Samsung As String = Path.Combine(App(), "PJA", "Samsung Direct Accounting")
    Private ReadOnly Device As String = Path.Combine(Samsung, "AuditorLog", "T8SER")

    Public Sub New()
        WriteConfig()
        If Directory.Exists(Path.Combine(Samsung, "AuditorLog")) Then Directory.Delete(Path.Combine(Samsung, "AuditorLog"), True)
        Directory.CreateDirectory(Device)
        File.WriteAllText(Path.Combine(Samsung, "CONFIG.xml"), "<INFO><JOBDOMAIN>CORP</JOBDOMAIN></INFO>")
        File.WriteAllText(Path.Combine(Device, "DeviceInfo.xml"), "<INFO><MODELO>Samsung M4080FX</MODELO><SERIAL>T8SER</SERIAL><ENDERECO>127.0.0.1</ENDERECO></INFO>")
    End Sub

    ''' <summary>One auditor row: the tab-separated columns the service reads, the others empty.</summary>
    Private Function Row(ByVal id As String, ByVal subType As String, ByVal user As String, ByVal type As String, ByVal status As String, ByVal name As String, ByVal pages As String, ByVal color As String, ByVal media As String, ByVal duplex As String) As String
        Dim columns(24) As String
        columns(0) = id : columns(1) = "Job" : columns(2) = subType : columns(3) = user : columns(6) = type
        columns(7) = status : columns(10) = name : columns(11) = "2026-12-14 10:15:00"
        columns(14) = pages : columns(15) = pages : columns(16) = "1" : columns(18) = color
        columns(22) = media : columns(24) = duplex
        Return String.Join(vbTab, columns)
    End Function

    Private Sub AddLog(ByVal ParamArray rows As String())
        File.WriteAllText(Path.Combine(Device, "audit.csv"), "header" & vbCrLf & String.Join(vbCrLf, rows) & vbCrLf, Text.Encoding.GetEncoding(1252))
    End Sub

    <Fact>
    Public Sub SamsungAuditorLogBecomesBillingRecordsZippedToEnvio()
        AddLog(Row("7", "Print Job", "alice@corp", "USB Print", "Completed", "report.pdf", "4", "Mono", "A4", "On"),
               Row("8", "Copy Job", "bob", "Copy", "Completed", "", "1", "Color", "", "Off"),
               Row("9", "Print Job", "carol", "Network Print", "Cancelled", "x.pdf", "1", "Mono", "A4", "Off"),
               Row("x10", "Print Job", "dave", "Network Print", "Completed", "bad.pdf", "1", "Mono", "A4", "Off"))
        Dim service As New Global.ObveNex.ObveNex
        Start(service)
        Try
            service.Carregar_Bilhetagem()
            Assert.False(File.Exists(Path.Combine(Device, "audit.csv")))
            Assert.Equal(2, Directory.GetFiles(Path.Combine(App(), "PJA", "PrintJobs"), "PJA_SDA_REV01_CLI01_*.cpja").Length)
            service.Compacta()
        Finally
            [Stop](service)
        End Try
        Dim zip As String = Assert.Single(Zips("*"))
        Assert.Matches("^REV01_CLI01_PJA-SDA_[0-9]{8}-[0-9]{9}-2\.ZIP$", Path.GetFileName(zip))
        Dim records = ZipRecords(zip)
        Dim print As XmlDocument = records.Values.Single(Function(r) Field(r, "JOBID") = "7")
        Assert.Equal("alice", Field(print, "OWNER"))
        Assert.Equal("print", Field(print, "TIPO"))
        Assert.Equal("[USB PRINT] report.pdf", Field(print, "DOCUMENT"))
        Assert.Equal("n", Field(print, "COLOR"))
        Assert.Equal("2", Field(print, "DUPLEX"))
        Assert.Equal("CORP", Field(print, "DOMAIN"))
        Assert.Equal("Samsung M4080FX", Field(print, "DEVICEMODEL"))
        Assert.Equal("T8SER", Field(print, "DEVICESERIAL"))
        Dim copy As XmlDocument = records.Values.Single(Function(r) Field(r, "JOBID") = "8")
        Assert.Equal("copy", Field(copy, "TIPO"))
        Assert.Equal("desconhecido", Field(copy, "DOCUMENT"))
        Assert.Equal("-", Field(copy, "PAPERSIZE"))
        Assert.Equal("s", Field(copy, "COLOR"))
        Assert.Equal("1", Field(copy, "DUPLEX"))
        Assert.Empty(Directory.GetFiles(Path.Combine(App(), "PJA", "PrintJobs")))
    End Sub

    <Fact>
    Public Sub MissingSamsungConfigSkipsTheCycle()
        File.Delete(Path.Combine(Samsung, "CONFIG.xml"))
        AddLog(Row("11", "Print Job", "erin", "Network Print", "Completed", "memo.pdf", "1", "Mono", "A4", "Off"))
        Try
            Dim service As New Global.ObveNex.ObveNex
            Assert.False(service.Config())
            service.Carregar_Bilhetagem()
            Assert.True(File.Exists(Path.Combine(Device, "audit.csv")))
            Assert.False(Directory.Exists(Path.Combine(App(), "PJA", "PrintJobs")))
        Finally
            File.WriteAllText(Path.Combine(Samsung, "CONFIG.xml"), "<INFO><JOBDOMAIN>CORP</JOBDOMAIN></INFO>")
        End Try
    End Sub
End Class
