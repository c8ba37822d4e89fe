' Writes one XML billing record per print job into PJA\PrintJobs under the application folder. It
' then passes the file to Printers.FileCrypto to get a .cpja copy and deletes the plain .pja. When
' SpoolCounter is True, the job's printed pages are first added to a per-port counter in HKLM
' under Print\TorneRo\UsbCounter. IncrementoContadador keeps a similar counter on the printer's
' own registry key. The service's Compacta step picks up the PJA_ files left in PrintJobs and zips
' them for sending.
Imports System.Xml
Imports TorneRo

Public Class MakeBillingFile

    ''' <summary>
    ''' Every Catch block in this class writes to this log and carries on instead of rethrowing, so
    ''' callers of CreateBillingFiles see only its Boolean result.
    ''' </summary>
    Private trace As New Debug

#Region "Make Billing File"
    ''' <summary>
    ''' Returns True once the .pja has been written and closed, even if encryption or deletion fails
    ''' afterwards, because that inner Catch only logs. False means the XML itself could not be
    ''' written. OriginalPages is stored as TOTALPAGES, while TotalPageCount is stored as
    ''' PAGESPRINTED and also feeds the USB counter.
    ''' </summary>
    Public Function CreateBillingFiles(ByVal Revenda As String, _
                                       ByVal Cliente As String, _
                                       ByVal OrigemAccounting As String, _
                                       ByVal Confianca As Integer, _
                                       ByVal ServerName As String, _
                                       ByVal ServerAddress As String, _
                                       ByVal ServerOS As String, _
                                       ByVal HostPrintQueue As String, _
                                       ByVal Owner As String, _
                                       ByVal Domain As String, _
                                       ByVal Tipo As String, _
                                       ByVal JobId As Integer, _
                                       ByVal Document As String, _
                                       ByVal ColorPages As Integer, _
                                       ByVal MonoPages As Integer, _
                                       ByVal OriginalPages As Integer, _
                                       ByVal TotalPageCount As Integer, _
                                       ByVal Copies As Integer, _
                                       ByVal PaperSize As String, _
                                       ByVal Size As Integer, _
                                       ByVal Color As String, _
                                       ByVal Duplex As Integer, _
                                       ByVal TimeSubmitted As String, _
                                       ByVal Name As String, _
                                       ByVal DriverName As String, _
                                       ByVal PortName As String, _
                                       ByVal DeviceModel As String, _
                                       ByVal DeviceSerial As String, _
                                       ByVal DeviceAddress As String, _
                                       ByVal Resolution As String, _
                                       Optional ByVal SpoolCounter As Boolean = False) As Boolean

        ' This call sits before the Try, so the port counter is raised even when the billing file
        ' then fails to be written.
        If SpoolCounter.Equals(True) Then
            IncrementoContadadorUSB(PortName, TotalPageCount)
        End If

        Try
            ' CreateDirectory also builds the missing PJA parent, so the first job on a fresh
            ' install has somewhere to write.
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\PrintJobs").Equals(False) = True Then
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\PrintJobs")
            End If

            ' Underscores separate the leading fields, but the upper-cased, space-free printer
            ' name, the JobId and a 17-digit day-month-year-time stamp with milliseconds run
            ' together. For example, origin SPL, reseller R1, customer C9, printer "Sala A" and
            ' job 42 give PJA_SPL_R1_C9_SALAA42 followed directly by the stamp. The millisecond
            ' stamp keeps repeated JobIds apart, and Compacta matches on the PJA_ prefix.
            Dim JobName As String = "PJA_" & _
                OrigemAccounting & "_" & _
                Revenda & "_" & _
                Cliente & "_" & _
                Name.Replace(" ", "").ToUpper & _
                JobId & _
                Format(Date.Now, "ddMMyyyyHHmmssfff")

            ' With Nothing as the encoding, XmlTextWriter writes UTF-8.
            Dim FileStream As New XmlTextWriter(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & JobName & ".pja", Nothing)

            FileStream.WriteStartDocument()
            FileStream.Formatting = Formatting.Indented

            ' The record is one flat PJA root with a child element per argument. These tag names
            ' are the record format, so renaming one changes what readers of the file get.
            FileStream.WriteStartElement("PJA")
            FileStream.WriteElementString("CLIENTE", Cliente)
            FileStream.WriteElementString("ORIGEM", OrigemAccounting)
            FileStream.WriteElementString("CONFIANCA", CStr(Confianca))
            FileStream.WriteElementString("SERVERNAME", ServerName)
            FileStream.WriteElementString("SERVERADDRESS", ServerAddress)
            FileStream.WriteElementString("SERVEROS", ServerOS)
            FileStream.WriteElementString("HOSTPRINTQUEUE", HostPrintQueue)
            FileStream.WriteElementString("OWNER", Owner)
            FileStream.WriteElementString("DOMAIN", Domain)
            FileStream.WriteElementString("TIPO", Tipo)
            FileStream.WriteElementString("JOBID", CStr(JobId))
            FileStream.WriteElementString("DOCUMENT", Document)
            FileStream.WriteElementString("COLORPAGES", CStr(ColorPages))
            FileStream.WriteElementString("MONOPAGES", CStr(MonoPages))
            FileStream.WriteElementString("TOTALPAGES", CStr(OriginalPages))
            FileStream.WriteElementString("PAGESPRINTED", CStr(TotalPageCount))
            FileStream.WriteElementString("COPIES", CStr(Copies))
            FileStream.WriteElementString("PAPERSIZE", PaperSize)
            FileStream.WriteElementString("SIZE", CStr(Size))
            FileStream.WriteElementString("COLOR", Color)
            FileStream.WriteElementString("DUPLEX", CStr(Duplex))
            FileStream.WriteElementString("TIMESUBMITTED", TimeSubmitted)
            FileStream.WriteElementString("NAME", Name)
            FileStream.WriteElementString("DRIVERNAME", DriverName)
            FileStream.WriteElementString("PORTNAME", PortName)
            FileStream.WriteElementString("DEVICEMODEL", DeviceModel)
            FileStream.WriteElementString("DEVICESERIAL", DeviceSerial)
            FileStream.WriteElementString("DEVICEADDRESS", DeviceAddress)
            FileStream.WriteElementString("JOBRESOLUTION", Resolution)
            FileStream.WriteElementString("REVENDA", Revenda)
            FileStream.WriteEndElement()
            ' Close flushes and releases the .pja, which has to happen before the encryption call
            ' reads it and before Delete removes it.
            FileStream.Close()

            Try
                ' EncryptFile gets the .pja path, a .cpja path beside it and a fixed string. The
                ' plain file is deleted only if that call returns without throwing, so after a
                ' failure the .pja stays in PrintJobs and, because it carries the PJA_ prefix,
                ' Compacta zips it as it is.
                Printers.FileCrypto.EncryptFile(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & JobName & ".pja", My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & JobName & ".cpja", "PjaCrypt")
                IO.File.Delete(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & JobName & ".pja")
            Catch ex As Exception
                trace.TraceLog("TorneRoPjaLogService", "Falha ao criptografar ou excluir arquivo de billing pré-criptografia")
                trace.TraceLog("TorneRoPjaLogService", ex.Message)
            End Try

            CreateBillingFiles = True

        Catch ex As Exception

            CreateBillingFiles = False

            trace.TraceLog("TorneRoPjaLogService", "Falha ao escrever arquivo de billing")
            trace.TraceLog("TorneRoPjaLogService", ex.Message)

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Adds the job's pages to TorneRoUsbCounter on the printer's own key and writes the same sum
    ''' to TorneRoUsbCounterRead. A missing value gives Nothing, and CInt turns it into 0, so
    ''' nothing is written unless the counter already exists and is above zero.
    ''' </summary>
    Public Sub IncrementoContadador(ByVal Fila As String, ByVal ContagemJob As Integer)

        Try

            Dim contadorPrint As Integer = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, "TorneRoUsbCounter", Nothing))

            If contadorPrint > 0 Then

                ' Opened writable. This is the key GetValue just read, and a positive count can
                ' only come from a key that exists.
                Dim RegistroContador As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, True)

                ' Example: a stored value of 100 and a 7-page job give 107 in both values. The sum
                ' is an Integer, so SetValue stores it as a DWORD.
                RegistroContador.SetValue("TorneRoUsbCounter", contadorPrint + ContagemJob)
                RegistroContador.SetValue("TorneRoUsbCounterRead", contadorPrint + ContagemJob)

            End If

        Catch ex As Exception
            trace.TraceLog("TorneRoPjaLogService", "Falha ao incrementar contador para método USB Spool Counter")
            trace.TraceLog("TorneRoPjaLogService", ex.Message)
        End Try

    End Sub

#Region "USB Counter Migrations"
    ''' <summary>
    ''' Keeps one counter per port under Print\TorneRo\UsbCounter\&lt;port&gt;.
    ''' </summary>
    Public Sub IncrementoContadadorUSB(ByVal Porta As String, ByVal ContagemJob As Integer)

        trace.TraceLog("USB_Counter_Log", "Iniciando Incremento de contador USB")

        Try

            trace.TraceLog("USB_Counter_Log", "Validando base de registro da porta " & Porta)

            ' The Print key is opened writable so that CreateSubKey can add
            ' TorneRo\UsbCounter\<port>, creating every missing level in one call and leaving an
            ' existing key as it is.
            Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print", True)

            RegKey.CreateSubKey("TorneRo\UsbCounter\" & Porta)
            RegKey.Dispose()

            trace.TraceLog("USB_Counter_Log", "Validada base de registro da porta " & Porta)

            Dim RegKeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Porta
            trace.TraceLog("USB_Counter_Log", "Base: " & RegKeyName)
            trace.TraceLog("USB_Counter_Log", "Páginas para computar: " & ContagemJob)

            ' Registry.GetValue returns Nothing for a missing value and CStr keeps it Nothing; the
            ' Serial test below depends on this.
            Dim VendorInfo As String = CStr(Microsoft.Win32.Registry.GetValue(RegKeyName, "Vendor", Nothing))
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & VendorInfo)

            Dim ModelInfo As String = CStr(Microsoft.Win32.Registry.GetValue(RegKeyName, "Model", Nothing))
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & ModelInfo)

            Dim SerialInfo As String = CStr(Microsoft.Win32.Registry.GetValue(RegKeyName, "Serial", Nothing))
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & SerialInfo)

            ' Counter defaults to 0, so a new port starts at the job's page count. A 12-page job
            ' stores 12 on a fresh port, or 262 if 250 was already stored.
            Dim CounterInfoReader As Integer = CInt(Microsoft.Win32.Registry.GetValue(RegKeyName, "Counter", 0))
            trace.TraceLog("USB_Counter_Log", "Contador Atual: " & CounterInfoReader)

            ' The path is now relative to HKEY_LOCAL_MACHINE, because LocalMachine.OpenSubKey
            ' takes a relative name, unlike Registry.GetValue above.
            RegKeyName = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Porta
            trace.TraceLog("USB_Counter_Log", "Base alterada patra: " & RegKeyName)

            Dim CounterWriteReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKeyName, True)

            ' Both branches write all five values and set Status to "False". They differ only in
            ' whether Vendor, Model and Serial are blanked or rewritten with what was read. Once
            ' the first branch has run, Serial exists, so later calls take the Else branch.
            If SerialInfo Is Nothing Then
                CounterWriteReg.SetValue("Vendor", "")
                CounterWriteReg.SetValue("Model", "")
                CounterWriteReg.SetValue("Serial", "")
                CounterWriteReg.SetValue("Counter", CounterInfoReader + ContagemJob)
                CounterWriteReg.SetValue("Status", "False")
            Else
                CounterWriteReg.SetValue("Vendor", VendorInfo)
                CounterWriteReg.SetValue("Model", ModelInfo)
                CounterWriteReg.SetValue("Serial", SerialInfo)
                CounterWriteReg.SetValue("Counter", CounterInfoReader + ContagemJob)
                CounterWriteReg.SetValue("Status", "False")
            End If

            CounterWriteReg.Dispose()

        Catch ex As Exception

            trace.TraceLog("USB_Counter_Log", "Falha Genérica IncrementoContadorUSB() : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Writes two trace lines and nothing else. The service calls it once, from the Migracao timer.
    ''' </summary>
    Public Sub Migrate_USB_Counter()

        trace.TraceLog("Migrate_USB_Counters", "Iniciando validações...")
        trace.TraceLog("Migrate_USB_Counters", "Desabilitado!")

    End Sub
#End Region

End Class
