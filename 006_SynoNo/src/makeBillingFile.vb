' Turns one print job's details into an encrypted XML billing record and keeps per-port USB page
' counters in the registry. CreateBillingFiles first adds the job's pages to the USB counter when
' SpoolCounter is set. It then writes a PJA_*.pja file in PJA\PrintJobs, encrypts it to .cpja and
' deletes the plain copy; SynoNo.Compacta later zips those files. GetInfo.GetDeviceInfo reads
' Model and Serial back from the UsbCounter\<port> key that IncrementoContadadorUSB writes.
Imports Microsoft.Win32
Imports System.Xml
Imports System.IO
Imports System.Drawing.Printing


Public Class MakeBillingFile

    Private trace As New Debug

    ''' <summary>
    ''' Returns True once the XML record is written, even if encryption or deleting the plain file
    ''' fails afterwards. It returns False only when writing the record fails. The counter update
    ''' runs before and outside the Try, so pages are counted even when no record gets written.
    ''' </summary>
    Public Function CreateBillingFiles(ByVal Revenda As String, ByVal Cliente As String, ByVal OrigemAccounting As String, ByVal Confianca As Integer, ByVal ServerName As String, ByVal ServerAddress As String, ByVal ServerOS As String, ByVal HostPrintQueue As String, ByVal Owner As String, ByVal Domain As String, ByVal Tipo As String, ByVal JobId As Integer, ByVal Document As String, ByVal ColorPages As Integer, ByVal MonoPages As Integer, ByVal OriginalPages As Integer, ByVal TotalPageCount As Integer, ByVal Copies As Integer, ByVal PaperSize As String, ByVal Size As Integer, ByVal Color As String, ByVal Duplex As Integer, ByVal TimeSubmitted As String, ByVal Name As String, ByVal DriverName As String, ByVal PortName As String, ByVal DeviceModel As String, ByVal DeviceSerial As String, ByVal DeviceAddress As String, ByVal Resolution As String, ByVal SpoolCounter As Boolean) As Boolean
        If SpoolCounter.Equals(True) Then
            Call IncrementoContadadorUSB(PortName, TotalPageCount)
        End If

        Try
            If System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\PrintJobs") = False Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\PrintJobs")
            End If

            ' For OrigemAccounting "SPL", Revenda "R", Cliente "C", Name "Front Desk" and JobId
            ' 12, the base name is "PJA_SPL_R_C_FRONTDESK12" followed by a ddMMyyyyHHmmssfff
            ' timestamp. The "PJA_" prefix is what Compacta's file pattern selects.
            Dim XmlFileName As String = "PJA_" & OrigemAccounting & "_" & Revenda & "_" & Cliente & "_" & Name.Replace(" ", "").ToUpper & JobId & Format(Date.Now, "ddMMyyyyHHmmssfff")
            Dim xmlWrite As New XmlTextWriter(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & XmlFileName & ".pja", Nothing)

            xmlWrite.WriteStartDocument()
            xmlWrite.Formatting = Formatting.Indented

            xmlWrite.WriteStartElement("PJA")

            xmlWrite.WriteElementString("CLIENTE", Cliente)
            xmlWrite.WriteElementString("ORIGEM", OrigemAccounting)
            ' Integer arguments are converted to decimal text implicitly, here and in the other
            ' numeric elements.
            xmlWrite.WriteElementString("CONFIANCA", Confianca)
            xmlWrite.WriteElementString("SERVERNAME", ServerName)
            xmlWrite.WriteElementString("SERVERADDRESS", ServerAddress)
            xmlWrite.WriteElementString("SERVEROS", ServerOS)
            xmlWrite.WriteElementString("HOSTPRINTQUEUE", HostPrintQueue)
            xmlWrite.WriteElementString("OWNER", Owner)
            xmlWrite.WriteElementString("DOMAIN", Domain)
            xmlWrite.WriteElementString("TIPO", Tipo)
            xmlWrite.WriteElementString("JOBID", JobId)
            xmlWrite.WriteElementString("DOCUMENT", Document)
            xmlWrite.WriteElementString("COLORPAGES", ColorPages)
            xmlWrite.WriteElementString("MONOPAGES", MonoPages)
            ' TOTALPAGES holds OriginalPages, while PAGESPRINTED holds TotalPageCount, the same
            ' figure that was added to the USB counter.
            xmlWrite.WriteElementString("TOTALPAGES", OriginalPages)
            xmlWrite.WriteElementString("PAGESPRINTED", TotalPageCount)
            xmlWrite.WriteElementString("COPIES", Copies)
            xmlWrite.WriteElementString("PAPERSIZE", PaperSize)
            xmlWrite.WriteElementString("SIZE", Size)
            xmlWrite.WriteElementString("COLOR", Color)
            xmlWrite.WriteElementString("DUPLEX", Duplex)
            xmlWrite.WriteElementString("TIMESUBMITTED", TimeSubmitted)
            xmlWrite.WriteElementString("NAME", Name)
            xmlWrite.WriteElementString("DRIVERNAME", DriverName)
            xmlWrite.WriteElementString("PORTNAME", PortName)
            xmlWrite.WriteElementString("DEVICEMODEL", DeviceModel)
            xmlWrite.WriteElementString("DEVICESERIAL", DeviceSerial)
            xmlWrite.WriteElementString("DEVICEADDRESS", DeviceAddress)
            xmlWrite.WriteElementString("JOBRESOLUTION", Resolution)
            xmlWrite.WriteElementString("REVENDA", Revenda)

            xmlWrite.WriteEndElement()
            'Close File stream, XmlWriter
            xmlWrite.Close()
            Try
                ' The writer was closed just above, so the whole file is on disk before it is
                ' encrypted to a .cpja with the same base name. The .pja is deleted only after
                ' EncryptFile returns; if encryption throws, the .pja stays in the folder.
                Cripto.EncryptFile(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & XmlFileName & ".pja", My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & XmlFileName & ".cpja", "ENCRYPTION_PASSWORD_PLACEHOLDER")
                System.IO.File.Delete(My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & XmlFileName & ".pja")
            Catch ex As Exception
                trace.TraceLog("TorneRoPjaLogService", "Falha ao criptografar ou excluir arquivo de billing pré-criptografia")
                trace.TraceLog("TorneRoPjaLogService", ex.Message)
            End Try


            Return True
        Catch ex As Exception
            trace.TraceLog("TorneRoPjaLogService", "Falha ao escrever arquivo de billing")
            trace.TraceLog("TorneRoPjaLogService", ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Works on the TorneRoUsbCounter value of the queue's entry under Print\Printers. A missing
    ''' value reads as Nothing, which converts to 0, so nothing changes until the value holds a
    ''' positive number. A stored 100 plus a 5-page job writes 105 to both TorneRoUsbCounter and
    ''' TorneRoUsbCounterRead.
    ''' </summary>
    Public Sub IncrementoContadador(ByVal Fila As String, ByVal ContagemJob As Integer)
        Try
            Dim PageCounter As Integer = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, "TorneRoUsbCounter", Nothing)
            If PageCounter > 0 Then
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, True)
                regKey.SetValue("TorneRoUsbCounter", PageCounter + ContagemJob)
                regKey.SetValue("TorneRoUsbCounterRead", PageCounter + ContagemJob)
            End If

        Catch ex As Exception
            trace.TraceLog("TorneRoPjaLogService", "Falha ao incrementar contador para método USB Spool Counter")
            trace.TraceLog("TorneRoPjaLogService", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' This per-port counter lives under Print\TorneRo\UsbCounter\&lt;port&gt;. CreateSubKey opens
    ''' the key when it already exists, so the stored values carry over between jobs. A missing
    ''' Counter reads as 0, so the first 5-page job on a new port stores 5.
    ''' </summary>
    Public Sub IncrementoContadadorUSB(ByVal Porta As String, ByVal ContagemJob As Integer)

        trace.TraceLog("USB_Counter_Log", "Iniciando Incremento de contador USB")

        Try

            'Check if base exists and if not, create
            trace.TraceLog("USB_Counter_Log", "Validando base de registro da porta " & Porta)
            Dim LocalKey As Microsoft.Win32.RegistryKey
            ' Opening this key for writing needs write access to HKEY_LOCAL_MACHINE. Without it
            ' the exception goes to the Catch below and nothing is counted.
            LocalKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print", True)
            ' CreateSubKey builds any missing levels of the port's path in one call. The key it
            ' returns is not kept; the port key is opened again further down.
            LocalKey.CreateSubKey("TorneRo\UsbCounter\" & Porta)
            LocalKey.Dispose()
            trace.TraceLog("USB_Counter_Log", "Validada base de registro da porta " & Porta)

            'Read Base

            Dim MyCounterBase As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Porta
            trace.TraceLog("USB_Counter_Log", "Base: " & MyCounterBase)

            trace.TraceLog("USB_Counter_Log", "Páginas para computar: " & ContagemJob)

            ' These reads use the full "HKEY_LOCAL_MACHINE\..." form that Registry.GetValue
            ' expects, and each gives Nothing when its value is missing.
            Dim Fabricante As String = Microsoft.Win32.Registry.GetValue(MyCounterBase, "Vendor", Nothing)
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & Fabricante)
            Dim NumeroModelo As String = Microsoft.Win32.Registry.GetValue(MyCounterBase, "Model", Nothing)
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & NumeroModelo)
            Dim SerialNum As String = Microsoft.Win32.Registry.GetValue(MyCounterBase, "Serial", Nothing)
            trace.TraceLog("USB_Counter_Log", "Fabricante: " & SerialNum)

            Dim Contador As Integer = Microsoft.Win32.Registry.GetValue(MyCounterBase, "Counter", 0)
            trace.TraceLog("USB_Counter_Log", "Contador Atual: " & Contador)

            ' LocalMachine.OpenSubKey takes the path without the hive name, so the base is
            ' rewritten before the key is opened for writing.
            MyCounterBase = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Porta
            trace.TraceLog("USB_Counter_Log", "Base alterada patra: " & MyCounterBase)

            Dim UsbRegKey As Microsoft.Win32.RegistryKey
            UsbRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(MyCounterBase, True)
            ' If a port's Serial has never been stored, Vendor, Model and Serial are written as
            ' empty strings. Later runs then read "" instead of Nothing and take the Else branch,
            ' which writes the same values back. Both branches set Counter to the old total plus
            ' this job and set Status to "False": 5 stored plus a 3-page job gives 8.
            If SerialNum Is Nothing Then
                UsbRegKey.SetValue("Vendor", "")
                UsbRegKey.SetValue("Model", "")
                UsbRegKey.SetValue("Serial", "")
                UsbRegKey.SetValue("Counter", Contador + ContagemJob)
                UsbRegKey.SetValue("Status", "False")
            Else
                UsbRegKey.SetValue("Vendor", Fabricante)
                UsbRegKey.SetValue("Model", NumeroModelo)
                UsbRegKey.SetValue("Serial", SerialNum)
                UsbRegKey.SetValue("Counter", Contador + ContagemJob)
                UsbRegKey.SetValue("Status", "False")
            End If
            UsbRegKey.Dispose()

        Catch ex As Exception

            ' Errors are logged here and not passed on, so CreateBillingFiles goes on to write the
            ' billing record.
            trace.TraceLog("USB_Counter_Log", "Falha Genérica IncrementoContadorUSB() : " & ex.Message)

        End Try


    End Sub

    Public Sub Migrate_USB_Counter()

        trace.TraceLog("Migrate_USB_Counters_Clear", "Iniciando validações...")
        trace.TraceLog("Migrate_USB_Counters_Clear", "Desable...")

    End Sub

End Class
