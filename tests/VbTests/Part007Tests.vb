Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml

''' <summary>
''' 002, 005, 007 and 008 share one App folder (the test output) with its PJA\PrintJobs and Envio
''' folders, so their tests run one at a time, apart from the other parts' tests.
''' </summary>
<CollectionDefinition("PJA services", DisableParallelization:=True)>
Public Class PjaServicesCollection
End Class

''' <summary>
''' The services' App folder, their start and stop as the service host calls them, and the reading
''' of the encrypted billing records they zip.
''' </summary>
Public Module PjaServiceHost
    Public Function App() As String
        Return Path.GetDirectoryName(GetType(Global.SynoNo.SynoNo).Assembly.Location)
    End Function

    ''' <summary>The installation's reseller and customer, written again since other tests change CONFIG.xml.</summary>
    Public Sub WriteConfig()
        File.WriteAllText(Path.Combine(App(), "CONFIG.xml"), "<INFO><REVENDA>REV01</REVENDA><CLIENTE>CLI01</CLIENTE></INFO>")
        File.WriteAllText(Path.Combine(App(), "LogConfig.ini"), "")
        For Each folder As String In {"PJA/PrintJobs", "Envio"}
            If Directory.Exists(Path.Combine(App(), folder)) Then Directory.Delete(Path.Combine(App(), folder), True)
        Next
    End Sub

    Public Sub Start(ByVal service As Object)
        service.GetType().GetMethod("OnStart", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(service, {New String() {}})
    End Sub

    Public Sub [Stop](ByVal service As Object)
        service.GetType().GetMethod("OnStop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(service, Nothing)
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        For i As Integer = 1 To seconds * 4
            If condition() Then Return True
            Thread.Sleep(250)
        Next
        Return condition()
    End Function

    Public Function Zips(ByVal pattern As String) As String()
        Dim envio As String = Path.Combine(App(), "Envio")
        If Not Directory.Exists(envio) Then Return New String() {}
        Return Directory.GetFiles(envio, pattern)
    End Function

    ''' <summary>Each billing record of a zip, decrypted, by entry name.</summary>
    Public Function ZipRecords(ByVal zip As String) As Dictionary(Of String, XmlDocument)
        Dim result As New Dictionary(Of String, XmlDocument)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString)
        Using archive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(zip)
            archive.ExtractAll(folder)
        End Using
        For Each entry As String In Directory.GetFiles(folder)
            Printers.FileCrypto.DecryptFile(entry, entry & ".xml", "PjaCrypt")
            Dim record As New XmlDocument
            record.Load(entry & ".xml")
            result(Path.GetFileName(entry)) = record
        Next
        Directory.Delete(folder, True)
        Return result
    End Function

    Public Function Field(ByVal record As XmlDocument, ByVal name As String) As String
        Return record.SelectSingleNode("PJA/" & name).InnerText
    End Function

    Public Function TraceOf(ByVal title As String) As String
        Dim file As String = Path.Combine(App(), "Log", title & "_Trace.log")
        ' Shared for writing: a read that held the file alone would make the service's append of that moment fail.
        If IO.File.Exists(file) Then
            Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
                Return reader.ReadToEnd()
            End Using
        End If
        Return ""
    End Function
End Module

''' <summary>
''' 007_SynoNo, the print-job accounting service, against the folder spooler stand-in
''' (stubs/PrinterQueueWatch), the SNMP printer stand-in on 127.0.0.1 and stubs/bin/cmd.exe.
''' </summary>
<Collection("PJA services")>
Public Class Part007Tests
    Implements IDisposable

    Private ReadOnly Spool As String = Path.Combine(Path.GetTempPath(), "spool-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("PRINTERQUEUEWATCH_SPOOL", Spool)
        Directory.CreateDirectory(Spool)
        WriteConfig()
        For Each leftover As String In {"PJA/Queue", "PASSIVEMODE"}
            If Directory.Exists(Path.Combine(App(), leftover)) Then Directory.Delete(Path.Combine(App(), leftover), True)
            File.Delete(Path.Combine(App(), leftover))
        Next
        ' cmd.exe (net stop/start) is the stand-in in stubs/bin.
        Dim root As String = App()
        Do Until File.Exists(Path.Combine(root, "stubs/bin/cmd.exe"))
            root = Path.GetDirectoryName(root)
        Loop
        If Not Environment.GetEnvironmentVariable("PATH").Contains(Path.Combine(root, "stubs/bin")) Then
            Environment.SetEnvironmentVariable("PATH", Path.Combine(root, "stubs/bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Spool, True)
        File.Delete(Path.Combine(App(), "PASSIVEMODE"))
    End Sub

    Private Sub AddQueue(ByVal queue As String, ByVal port As String, ByVal monitor As String, Optional ByVal driver As String = "LP-100 PCL6")
        Directory.CreateDirectory(Path.Combine(Spool, "printers"))
        Directory.CreateDirectory(Path.Combine(Spool, "ports"))
        File.WriteAllText(Path.Combine(Spool, "printers", queue & ".xml"), "<Printer><PortName>" & port & "</PortName><DriverName>" & driver & "</DriverName><DefaultDataType>RAW</DefaultDataType><IsLocalPrinter>true</IsLocalPrinter><KeepPrintedDocuments>false</KeepPrintedDocuments></Printer>")
        Dim tcp As String = If(monitor = "TCPMON.DLL", "<HostName>127.0.0.1</HostName><SnmpCommunity>public</SnmpCommunity>", "")
        File.WriteAllText(Path.Combine(Spool, "ports", port & ".xml"), "<Port><MonitorName>" & monitor & "</MonitorName>" & tcp & "</Port>")
    End Sub

    Private Function DropJob(ByVal queue As String, ByVal jobId As Integer, ByVal fields As String) As String
        Dim folder As String = Path.Combine(Spool, "jobs", queue)
        Directory.CreateDirectory(folder)
        Dim job As String = Path.Combine(folder, jobId & ".xml")
        File.WriteAllText(job & ".tmp", "<PrintJob><UserName>alice</UserName><MachineName>\\PC01</MachineName><DataType>RAW</DataType><PaperKind>A4</PaperKind><Submitted>2026-12-14 10:00:00</Submitted>" & fields & "</PrintJob>")
        File.Move(job & ".tmp", job)
        Return job
    End Function

    Private Function QueueRecord(ByVal queue As String, ByVal name As String) As String
        Dim record As New XmlDocument
        record.Load(Path.Combine(App(), "PJA", "Queue", queue & ".xml"))
        Return record.SelectSingleNode("INFO/" & name).InnerText
    End Function

    Private Function KeepOf(ByVal queue As String) As Boolean
        Return New PrinterQueueWatch.PrinterInformation(queue, PrinterQueueWatch.SpoolerApiConstantEnumerations.PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False).KeepPrintedDocuments
    End Function

    <Fact>
    Public Sub JobOnAMonitoredQueueIsBilledEncryptedAndZippedToEnvio()
        AddQueue("T7Net", "IP_127.0.0.1", "TCPMON.DLL")
        AddQueue("T7Lpt", "LPT1:", "Local Monitor")
        Dim service As New Global.SynoNo.SynoNo
        Start(service)
        Try
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(App(), "PJA", "Queue", "T7Lpt.xml")), 12))
            Assert.Equal("YES", QueueRecord("T7Net", "MONITORADA"))
            Assert.Equal("NO", QueueRecord("T7Lpt", "MONITORADA"))

            ' A malformed job is skipped; two jobs dropped together are both billed.
            Dim folder As String = Path.Combine(App(), "PJA", "PrintJobs")
            DropJob("T7Net", 10, "<Document>")
            Dim job As String = DropJob("T7Net", 11, "<Document>report.pdf</Document><Printed>true</Printed><TotalPages>3</TotalPages><PagesPrinted>3</PagesPrinted><Copies>2</Copies><JobSize>2048</JobSize>")
            Dim other As String = DropJob("T7Net", 12, "<Document>memo.pdf</Document><Printed>true</Printed><TotalPages>1</TotalPages>")
            Assert.True(WaitFor(Function() Not File.Exists(job) AndAlso Not File.Exists(other) AndAlso Directory.GetFiles(folder).Length = 0, 20))
            Dim billed As New Dictionary(Of String, XmlDocument)
            For Each zip As String In Zips("REV01_CLI01_PJA_*.ZIP")
                For Each entry In ZipRecords(zip)
                    billed(entry.Key) = entry.Value
                Next
            Next
            Assert.Equal(2, billed.Count)
            Dim name As String = billed.Keys.Single(Function(k) k.StartsWith("PJA_WINSPOOL_REV01_CLI01_T7NET11"))
            Assert.EndsWith(".cpja", name)
            Dim record As XmlDocument = billed(name)
            Assert.Equal("6", Field(record, "MONOPAGES"))
            Assert.Equal("0", Field(record, "COLORPAGES"))
            Assert.Equal("2", Field(record, "COPIES"))
            Assert.Equal("PC01", Field(record, "HOSTPRINTQUEUE"))
            Assert.Equal("127.0.0.1", Field(record, "DEVICEADDRESS"))
            Assert.Equal("2026-12-14 10:00:00", Field(record, "TIMESUBMITTED"))
            Assert.True(KeepOf("T7Net"))

            ' The next monitor pass rewrites the queue record without device data and keeps what the job recorded.
            Dim written As Date = File.GetLastWriteTime(Path.Combine(App(), "PJA", "Queue", "T7Net.xml"))
            Assert.True(WaitFor(Function() File.GetLastWriteTime(Path.Combine(App(), "PJA", "Queue", "T7Net.xml")) > written, 12))
            Assert.Equal("127.0.0.1", QueueRecord("T7Net", "ENDERECO"))
            Assert.Equal("2026-12-14 10:00:00", QueueRecord("T7Net", "DATAHORA"))
        Finally
            [Stop](service)
        End Try
    End Sub

    <Fact>
    Public Sub CompactaZipsTheRecordsButNotTheEmptyOnesAndDeletesThemAll()
        Dim folder As String = Path.Combine(App(), "PJA", "PrintJobs")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "PJA_WINSPOOL_REV01_CLI01_A1.pja"), "<PJA/>")
        File.WriteAllText(Path.Combine(folder, "PJA_WINSPOOL_REV01_CLI01_A2.cpja"), "")
        Call New Global.SynoNo.SynoNo().Compacta()
        Dim zip As String = Assert.Single(Zips("*"))
        Assert.Matches("^REV01_CLI01_PJA_[0-9]{17}2\.ZIP$", Path.GetFileName(zip))
        Using archive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(zip)
            Assert.Equal({"PJA_WINSPOOL_REV01_CLI01_A1.pja"}, archive.EntryFileNames.ToArray())
        End Using
        Assert.Empty(Directory.GetFiles(folder))

        ' A zip that cannot reach Envio leaves the record for the next pass.
        Directory.Delete(Path.Combine(App(), "Envio"), True)
        File.WriteAllText(Path.Combine(App(), "Envio"), "")
        Try
            File.WriteAllText(Path.Combine(folder, "PJA_WINSPOOL_REV01_CLI01_A3.pja"), "<PJA/>")
            Call New Global.SynoNo.SynoNo().Compacta()
            Assert.True(File.Exists(Path.Combine(folder, "PJA_WINSPOOL_REV01_CLI01_A3.pja")))
        Finally
            File.Delete(Path.Combine(App(), "Envio"))
        End Try
    End Sub

    <Fact>
    Public Sub QueueRecordsFollowThePortRulesAndTheSpooler()
        AddQueue("T7Wsd", "WSD-1234", "WSD Port Monitor")
        AddQueue("T7Dot4", "DOT4_007", "USB Monitor")
        AddQueue("T7V6", "fe80::1,9100", "IPv6 Port Monitor")
        AddQueue("T7LocalComma", "LOCALOUT,1", "Local Monitor")
        AddQueue("T7Usb", "USB007", "USB Monitor")
        Directory.CreateDirectory(Path.Combine(App(), "PJA", "Queue"))
        File.WriteAllText(Path.Combine(App(), "PJA", "Queue", "T7Gone.xml"), "<INFO/>")
        Dim accounting As New Global.SynoNo.PrintJobAccounting
        Try
            Assert.True(accounting.Add_Printers_On_Monitor())
            Assert.Equal("YES", QueueRecord("T7Wsd", "MONITORADA"))
            Assert.Equal("YES", QueueRecord("T7Dot4", "MONITORADA"))
            Assert.Equal("YES", QueueRecord("T7V6", "MONITORADA"))
            Assert.Equal("NO", QueueRecord("T7LocalComma", "MONITORADA"))
            Assert.Equal("NO", QueueRecord("T7Usb", "MONITORADA"))
            Assert.Equal("RAW", QueueRecord("T7Usb", "DATATYPE"))

            File.Delete(Path.Combine(Spool, "printers", "T7Usb.xml"))
            AddQueue("T7New", "IP_127.0.0.2", "TCPMON.DLL")
            accounting.NewPrintersOnMonitor()
            accounting.ObsoletePrinters()
            Assert.Equal("YES", QueueRecord("T7New", "MONITORADA"))
            Assert.False(File.Exists(Path.Combine(App(), "PJA", "Queue", "T7Usb.xml")))
            Assert.False(File.Exists(Path.Combine(App(), "PJA", "Queue", "T7Gone.xml")))
            Assert.True(File.Exists(Path.Combine(App(), "PJA", "Queue", "T7Wsd.xml")))
        Finally
            accounting.Release_Resources()
        End Try
    End Sub

    <Fact>
    Public Sub WordJobOnAVirtualPortIsRecountedFromItsSpoolAndCountedOnTheUsbCounter()
        AddQueue("T7Pdf", "DOT4_T7", "Dynamic Print Monitor", "Virtual PDF")
        ' An EMF spool of 6 pages: header, a DEVMODE record, six EMRI_METAFILE records.
        Using spl As New BinaryWriter(File.Create(Path.Combine(Spool, "00012.SPL")))
            spl.Write(&H10000) : spl.Write(16) : spl.Write(0) : spl.Write(0)
            spl.Write(3) : spl.Write(4) : spl.Write(0)
            For page As Integer = 1 To 6
                spl.Write(1) : spl.Write(8) : spl.Write(0L)
            Next
        End Using
        File.WriteAllBytes(Path.Combine(Spool, "00012.SHD"), New Byte(15) {})
        Dim counterKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\DOT4_T7"
        Dim before As Integer = CInt(Microsoft.Win32.Registry.GetValue(counterKey, "Counter", 0))
        Dim accounting As New Global.SynoNo.PrintJobAccounting
        Try
            accounting.Add_Printers_On_Monitor()
            ' Copies 1 as the spooler reports it for Word, 2 pages, printed a moment later.
            Dim job As String = DropJob("T7Pdf", 12, "<Document>Microsoft Word - memo.docx</Document><Printed>false</Printed><Color>true</Color><TotalPages>2</TotalPages><PagesPrinted>2</PagesPrinted><Copies>1</Copies>")
            Thread.Sleep(1500)
            File.WriteAllText(job, File.ReadAllText(job).Replace("<Printed>false", "<Printed>true"))
            Dim folder As String = Path.Combine(App(), "PJA", "PrintJobs")
            Assert.True(WaitFor(Function() Directory.Exists(folder) AndAlso Directory.GetFiles(folder, "PJA_WINSPOOL_REV01_CLI01_T7PDF12*.cpja").Length = 1 AndAlso Not File.Exists(job), 10))
            Dim cpja As String = Directory.GetFiles(folder, "PJA_WINSPOOL_REV01_CLI01_T7PDF12*.cpja")(0)
            Printers.FileCrypto.DecryptFile(cpja, cpja & ".xml", "PjaCrypt")
            Dim record As New XmlDocument
            record.Load(cpja & ".xml")
            Assert.Equal("3", Field(record, "COPIES"))
            Assert.Equal("6", Field(record, "COLORPAGES"))
            Assert.Equal("s", Field(record, "COLOR"))
            Assert.Equal("Virtual PDF", Field(record, "DEVICEMODEL"))
            Assert.Equal(My.Computer.Name.Replace(" ", "") & "_DOT4_T7", Field(record, "DEVICEADDRESS"))
            Assert.Equal(before + 6, CInt(Microsoft.Win32.Registry.GetValue(counterKey, "Counter", 0)))
            Assert.False(File.Exists(Path.Combine(Spool, "00012.SPL")))
        Finally
            accounting.Release_Resources()
        End Try
    End Sub

    <Fact>
    Public Sub JobInErrorIsNeitherBilledNorDeleted()
        AddQueue("T7Err", "IP_127.0.0.3", "TCPMON.DLL")
        Dim accounting As New Global.SynoNo.PrintJobAccounting
        Try
            accounting.Add_Printers_On_Monitor()
            Dim job As String = DropJob("T7Err", 13, "<Document>jammed.pdf</Document><Printed>false</Printed><InError>true</InError><TotalPages>1</TotalPages>")
            Assert.True(WaitFor(Function() TraceOf("T7Err-Error").Contains("jammed.pdf"), 10))
            Assert.True(File.Exists(job))
            Assert.False(Directory.Exists(Path.Combine(App(), "PJA", "PrintJobs")) AndAlso Directory.GetFiles(Path.Combine(App(), "PJA", "PrintJobs"), "*T7ERR13*").Length > 0)
        Finally
            accounting.Release_Resources()
        End Try
    End Sub

    <Fact>
    Public Sub PrinterDataRefreshStoresWhatTheSnmpReadGivesOnTheQueue()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\T7Snmp", False)
        File.Delete(Path.Combine(App(), "Log", "SetPrinterDataRegister_Trace.log"))
        AddQueue("T7Snmp", "IP_127.0.0.1_T7", "TCPMON.DLL")
        Dim stubLog As String = Path.Combine(Spool, "cmd.log")
        Environment.SetEnvironmentVariable("STUB_BIN_LOG", stubLog)
        Dim accounting As New Global.SynoNo.PrintJobAccounting
        accounting.SetPrinterDataRegister()
        Assert.Contains("/c net stop TorneRoMonitorService", File.ReadAllText(stubLog))
        Assert.Contains("/c net start TorneRoSearchService", File.ReadAllText(stubLog))
        ' Under the hidden-string stand-in the read of 127.0.0.1 names no device, so nothing is stored.
        Assert.Contains("Não foi possivel capturar dados do equipamento fisico da fila T7Snmp", TraceOf("SetPrinterDataRegister"))
        Dim extras As New Global.SynoNo.CodigosAuxiliares
        Assert.Equal("", extras.GetModelFromReg("T7Snmp"))
        Assert.Equal("", extras.GetSerialFromReg("T7Snmp"))

        Call New Global.SynoNo.SnmpCom().SetSerialOnReg("T7Snmp", "LP-100", "LP100SN0012345")
        Assert.Equal("LP-100", extras.GetModelFromReg("T7Snmp"))
        Assert.Equal("LP100SN0012345", extras.GetSerialFromReg("T7Snmp"))
        Dim key As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\T7Snmp"
        Assert.StartsWith(Format(Date.Now, "dd/MM/yyyy"), CStr(Microsoft.Win32.Registry.GetValue(key, "TorneRoLastUpdate", "")))
    End Sub

    <Fact>
    Public Sub PassiveModeKeepsPrintedDocumentsAndMonitorsNothing()
        AddQueue("T7Keep", "IP_127.0.0.4", "TCPMON.DLL")
        AddQueue("T7Plain", "LPT2:", "Local Monitor")
        File.WriteAllText(Path.Combine(App(), "PASSIVEMODE"), "")
        Dim service As New Global.SynoNo.SynoNo
        Start(service)
        Try
            Assert.True(WaitFor(Function() KeepOf("T7Keep"), 5))
            Assert.False(KeepOf("T7Plain"))
            Thread.Sleep(6000)
            Assert.False(Directory.Exists(Path.Combine(App(), "PJA", "Queue")))
        Finally
            [Stop](service)
        End Try
    End Sub

    <Fact>
    Public Sub StartAndStopAreTracedAndTheCleanerAndMigrationOnlyLog()
        File.Delete(Path.Combine(App(), "Log", "SynoNo_Trace.log"))
        File.Delete(Path.Combine(App(), "Log", "Migrate_USB_Counters_Trace.log"))
        Dim service As New Global.SynoNo.SynoNo
        Start(service)
        Try
            Assert.True(WaitFor(Function() TraceOf("Migrate_USB_Counters").Contains("Desabilitado!"), 20))
            Assert.Contains("Serviço iniciado de forma controlada", TraceOf("SynoNo"))
            service.GetType().GetMethod("ClearJobs", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(service, {Nothing, Nothing})
            Assert.Contains("Falha ao chamar TorneRoPjaCleaner.exe", TraceOf("SynoNo"))
        Finally
            [Stop](service)
        End Try
        Assert.Contains("Serviço finalizado de forma controlada", TraceOf("SynoNo"))
    End Sub
End Class
