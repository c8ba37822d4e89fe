' Bills print jobs from local Windows queues whose ports qualify (TCPMON.DLL, dynamic print
' monitor, WSD, DOT4 or comma-named ports). It reads each job's spooler metadata, writes a
' per-queue device record and passes the fields to the billing-file writer, then deletes the job.
' The monitor component raises JobAdded into PrinterJobMon, which waits about a minute for the job
' to print. ClearPrintJobs later sweeps jobs the spooler still holds as printed and bills them the
' same way, so both paths depend on queues keeping printed documents. FilasMonitoradas is the
' shared list of watched queue names: Add_Printers_On_Monitor fills it, NewPrintersOnMonitor
' extends it, and QualifiedPrinterQueue rewrites a YES/NO record for each entry.
Imports System.Reflection
Imports PrinterQueueWatch
Imports System.Threading
Imports System.Management
Imports EMFSpoolfileReader
Imports System.IO
Imports System.Xml
Imports Ionic.Zip
Imports System.Drawing

Public Class PrintJobAccounting

    'Construtores/Desmonstradores
    Private WithEvents PJA As New PrinterQueueWatch.PrinterMonitorComponent
    ''' <summary>
    ''' Enumerates installed printers and ports. Every method here finds a queue's port monitor by
    ''' scanning SERVER.Ports for an exact match on the queue's port name.
    ''' </summary>
    Private SERVER As New PrinterQueueWatch.PrintServer
    Private Log As New Debug
    ''' <summary>
    ''' Receives the collected job fields through CreateBillingFiles, which is the last step before
    ''' a job is deleted in both billing paths.
    ''' </summary>
    Private pJob As New MakeBillingFile
    ''' <summary>
    ''' Supplies partner, customer, server domain and IP, and registry model and serial lookups. It
    ''' also writes per-queue records through Create_Data_Queue.
    ''' </summary>
    Private extras As New CodigosAuxiliares
    ''' <summary>
    ''' Reads a device IP and community from a port name and queries the device, for TCPMON.DLL
    ''' ports only.
    ''' </summary>
    Private snmpGet As New SnmpCom
    ''' <summary>
    ''' Names of queues already handed to PJA. NewPrintersOnMonitor compares against it to avoid
    ''' adding a queue twice, and QualifiedPrinterQueue walks it to rate each queue.
    ''' </summary>
    Private FilasMonitoradas As New ArrayList

#Region " Funções "

    ''' <summary>
    ''' Registers every installed printer with the job monitor, records the names, then rates them
    ''' through QualifiedPrinterQueue. Returns False if enumeration or registration throws; in that
    ''' case the list may be only partly filled and no rating pass runs.
    ''' </summary>
    Public Function Add_Printers_On_Monitor() As Boolean
        ' Printer change events are switched off; in this class only JobAdded is handled.
        PJA.MonitorPrinterChangeEvent = False
        ' Clearing first makes the list mirror only this pass, so NewPrintersOnMonitor later
        ' compares against the current set of names.
        FilasMonitoradas.Clear()
        Log.TraceLog(My.Application.Info.AssemblyName, "Adicionado filas no monitoramento [Add_Printers_On_Monitor()]")
        Dim i As Integer = 0
        Try
            For Each p As PrinterQueueWatch.PrinterInformation In SERVER.Printers
                PJA.AddPrinter(p.PrinterName)
                FilasMonitoradas.Add(p.PrinterName)
                Log.TraceLog(My.Application.Info.AssemblyName, "Fila '" & p.PrinterName & "' adicionada ao monitoramento")
                i = i + 1
            Next
            Log.TraceLog(My.Application.Info.AssemblyName, "Total de filas no monitoramento: " & i)
            ' Runs after the loop because QualifiedPrinterQueue walks FilasMonitoradas, which must
            ' already hold every name.
            QualifiedPrinterQueue()
            Return True
        Catch ex As Exception
            Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao adicionar filas no monitoramento")
            Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disconnects the component from the spooler before disposing it. If either call throws, False
    ''' is returned and the release message is not logged.
    ''' </summary>
    Public Function Release_Resources() As Boolean
        Try
            PJA.Disconnect()
            PJA.Dispose()
            Log.TraceLog(My.Application.Info.AssemblyName, "Liberando recursos")
            Return True
        Catch ex As Exception
            Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao liberar recursos")
            Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles each new job on a watched queue. For a qualifying local port it keeps printed jobs,
    ''' then polls until the job prints, errors or times out. On success it derives copies and page
    ''' totals, resolves device model, serial and address, writes the queue record, creates billing
    ''' files and deletes the job. Any exception is logged under the assembly name and the job is
    ''' left as it is.
    ''' </summary>
    Private Sub PrinterJobMon(ByVal Sender As Object, ByVal e As PrintJobEventArgs) Handles PJA.JobAdded
        Try
            With e
                'Verifica se o trabalho de impressão está apto para monitorado 
                'verificando se a propriedade está setada como "KeepPrintedDocuments"
                Log.TraceLog(.PrintJob.PrinterName, "Iniciando a monitoração do job '" & .PrintJob.Document & "'")
                ' Opened with administer rights because KeepPrintedDocuments may be written below.
                Dim p As New PrinterQueueWatch.PrinterInformation(.PrintJob.PrinterName, SpoolerApiConstantEnumerations.PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False)
                ' Jobs on non-local queues are only logged, never billed.
                If p.IsLocalPrinter.Equals(True) Then

                    Log.TraceLog(.PrintJob.PrinterName, "Buscando 'Monitor Type' da porta de impressão")
                    Dim monitor As String = ""
                    ' Linear search by exact port name. If no port matches, monitor stays empty,
                    ' so the queue can qualify only through the DOT4 or comma rules.
                    For i As Integer = 0 To SERVER.Ports.Count - 1
                        If SERVER.Ports(i).Name.Equals(p.PortName) Then
                            monitor = SERVER.Ports(i).MonitorName
                            Exit For
                        End If
                    Next
                    Log.TraceLog(.PrintJob.PrinterName, "Monitor Type: " & monitor)

                    Dim isIpV6 As Boolean = False
                    ' Here any comma in the port name counts as IPv6. QualifiedPrinterQueue and
                    ' SetKeepDocuments exempt comma ports on the local monitor; this method does
                    ' not.
                    If p.PortName.Contains(",") Then
                        isIpV6 = True
                    End If

                    'Taxa alta de perca de velocidade em trabalhos de impressão 
                    'impossibilita a modificação no método de verificação que 
                    'inicialmente era o "Printed".
                    If monitor.ToUpper.Equals("TCPMON.DLL") Or monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then

                        ' Reached only for qualifying ports. Keeping printed documents leaves the
                        ' job in the queue after printing, so its properties stay readable and
                        ' ClearPrintJobs can still find it if the wait below gives up.
                        If p.KeepPrintedDocuments.Equals(False) Then
                            Log.TraceLog(.PrintJob.PrinterName, "Ajustado para Keep")
                            p.KeepPrintedDocuments = True
                        End If

                        ' timeout becomes True on a job error or when the wait limit is passed; it
                        ' decides between billing and the error log.
                        Dim timeout As Boolean = False
                        Dim ciclosTotal As Integer = 0

                        'Aguarda um trecho a ser impresso não mais que 60 segundos
                        Log.TraceLog(.PrintJob.PrinterName, "Aguardando status de 'printed'")
                        ' The loop stops as soon as Printed is True. Update refreshes the job's
                        ' state from the spooler before each check.
                        Do While .PrintJob.Printed.Equals(False)

                            'Monitora se houve retorno ou se atingiu o tempo limite de espera
                            .PrintJob.Update()
                            ' The check comes before each sleep. After 61 sleeps ciclosTotal is
                            ' 61, so the next pass exceeds 60 and gives up, roughly 61 seconds
                            ' after the first check.
                            If .PrintJob.InError.Equals(True) Or ciclosTotal > 60 Then
                                timeout = True
                                Exit Do
                            End If

                            ' A sleep of just over one second per cycle sets the timeout's scale.
                            Thread.Sleep(1001)
                            ciclosTotal = ciclosTotal + 1

                        Loop

                        ' Only jobs that reached Printed without error are billed and deleted
                        ' here.
                        If timeout.Equals(False) Then

                            ' The client type, equipment id, price and operation type are fixed
                            ' values passed unchanged to CreateBillingFiles.
                            Dim clientType As String = "WINSPOOL"
                            Dim partner As String = extras.GetPartner
                            Dim customer As String = extras.GetCustomer(.PrintJob.PrinterName)
                            Dim equipmentId As Integer = 1
                            ' Trimmed so the Word-name tests below see the title without
                            ' surrounding spaces.
                            Dim jobDocument As String = .PrintJob.Document.Trim
                            Dim precoDevice As Integer = 1
                            Dim totalPages As Integer = .PrintJob.TotalPages
                            Dim printedPages As Integer = .PrintJob.PagesPrinted
                            Dim copies As Integer = .PrintJob.Copies
                            Dim color As Boolean = .PrintJob.Color
                            Dim jobId As Integer = .PrintJob.JobId
                            Dim jobSize As Integer = .PrintJob.JobSize
                            ' Backslashes are stripped from the submitting machine name, so
                            ' "\\PC01" becomes "PC01".
                            Dim machineName As String = .PrintJob.MachineName.Replace("\", "")
                            Dim paperKind As String = .PrintJob.PaperKind.ToString
                            Dim driverName As String = .PrintJob.DriverName
                            Dim printeName As String = .PrintJob.PrinterName
                            Dim resolutionX As Integer = .PrintJob.PrinterResolutionX
                            ' The submit time becomes a sortable text stamp, for example
                            ' "2020-01-31 14:05:09". The same string is sent both to the queue
                            ' record and to the billing files.
                            Dim dataHora As String = Format(.PrintJob.Submitted, "yyyy-MM-dd HH:mm:ss")
                            Dim owner As String = .PrintJob.UserName
                            Dim portaName As String = p.PortName
                            Dim nomeServer As String = My.Computer.Name
                            Dim SODescription As String = My.Computer.Info.OSFullName
                            Dim serverDomain As String = extras.GetServerDomain
                            Dim serverIp As String = extras.GetServerIP
                            Dim tipoOp As String = "print"

                            Log.TraceLog(.PrintJob.PrinterName, "Revenda: " & partner)
                            Log.TraceLog(.PrintJob.PrinterName, "Cliente: " & customer)
                            Log.TraceLog(.PrintJob.PrinterName, "Owner: " & .PrintJob.UserName)

                            ' Only one of the colour and black-and-white counters is filled per
                            ' job; the other stays 0.
                            Dim pagesColorTotal As Integer = 0
                            Dim pagesBWTotal As Integer = 0
                            Dim pagesColorDefine As String = "n"
                            Dim pagesJobTotal As Integer = 0

                            'Verifica se trata-se de um documento com suspeita de que a captura
                            'de cópias esteja incorreta.
                            If jobDocument.StartsWith("Microsoft Word - ") Or jobDocument.EndsWith(".doc") Or jobDocument.EndsWith(".docx") Then
                                ' Documents titled with the Word prefix or ending in .doc/.docx
                                ' get a copy recount from the spool file.
                                Log.TraceLog(.PrintJob.PrinterName, "Tratando documento do WinWord")
                                ' The recount happens only when the metadata reports fewer than 2
                                ' copies; a higher value is trusted as it is.
                                If copies < 2 Then
                                    Log.TraceLog(.PrintJob.PrinterName, "Realizando contagem de páginas no SPL...")
                                    ' GetTruePages returns the page count read from the spool
                                    ' file, or 0 if none was found or reading failed.
                                    Dim truePages As Integer = GetTruePages(jobId)

                                    ' The spool count must be positive and above the reported
                                    ' pages. For example, 12 spool pages over 4 pages gives 12 / 4
                                    ' = 3 copies. The division yields a Double that is rounded
                                    ' when assigned, so 10 / 4 = 2.5 becomes 2 by banker's
                                    ' rounding.
                                    If truePages > 0 And truePages > totalPages Then
                                        copies = truePages / totalPages
                                    Else
                                        ' A count that is zero or not above the page total means a
                                        ' single copy.
                                        copies = 1
                                    End If
                                Else
                                    Log.TraceLog(.PrintJob.PrinterName, "Cópias capturadas direto no metadado!")
                                End If
                            End If

                            'Definir dados de "PagesTotal"
                            If color.Equals(True) Then
                                ' "s" marks a colour job. For example, 4 pages times 3 copies
                                ' gives 12 colour pages.
                                pagesColorDefine = "s"
                                pagesColorTotal = totalPages * copies
                                ' If the spooler reported 0 total pages, the printed-page counter
                                ' times copies is used instead.
                                If pagesColorTotal.Equals(0) Then
                                    pagesColorTotal = printedPages * copies
                                End If
                                ' The job total equals whichever bucket was filled.
                                pagesJobTotal = pagesColorTotal
                            Else
                                pagesColorDefine = "n"
                                ' Black-and-white jobs mirror the colour rule: pages times copies,
                                ' falling back to printed pages when the total is 0.
                                pagesBWTotal = totalPages * copies
                                If pagesBWTotal.Equals(0) Then
                                    pagesBWTotal = printedPages * copies
                                End If
                                pagesJobTotal = pagesBWTotal
                            End If
                            Log.TraceLog(.PrintJob.PrinterName, "Original: " & .PrintJob.TotalPages)
                            Log.TraceLog(.PrintJob.PrinterName, "Copias: " & copies)

                            'Definição técnica do dispositivo
                            Dim deviceModel As String = ""
                            ' The model, serial and address start empty. A port matching neither
                            ' branch below sends empty strings to the billing files.
                            Dim deviceSerial As String = ""
                            Dim deviceAddress As String = ""
                            Log.TraceLog(.PrintJob.PrinterName, "Recuperando dados do dispositivo:")
                            'Caso seja um TCPMON.DLL
                            If monitor.ToUpper.Equals("TCPMON.DLL") Then

                                'Recuperando dados do dispositivo fisico via SNMP (se falhar busca extras registro)
                                deviceAddress = snmpGet.GetIpFromPort(p.PortName)
                                ' The model comes from the registry entry for this queue; if that
                                ' is blank, the driver name stands in.
                                deviceModel = extras.GetModelFromReg(printeName)
                                If deviceModel.Trim.Equals("") Then
                                    deviceModel = .PrintJob.DriverName
                                End If
                                deviceSerial = extras.GetSerialFromReg(printeName)
                                If deviceSerial.Trim.Equals("") Then
                                    ' The fallback serial joins the queue name and computer name
                                    ' with spaces removed. Queue "Sala 2" on host "SRV 01" gives
                                    ' "Sala2SRV01".
                                    deviceSerial = .PrintJob.PrinterName.Replace(" ", "") & My.Computer.Name.Replace(" ", "")
                                End If

                                Log.TraceLog(.PrintJob.PrinterName, "Model: " & deviceModel)
                                Log.TraceLog(.PrintJob.PrinterName, "Serial: " & deviceSerial)

                                ' Writes or refreshes this queue's device record with the resolved
                                ' values and the job's data type.
                                extras.Create_Data_Queue(.PrintJob.PrinterName, deviceModel, deviceSerial, deviceAddress, "YES", True, dataHora, .PrintJob.DataType)
                            End If

                            'Caso seja um DPM, gerar dados falsos para o impresso virtual
                            Dim isVirtualPrint As Boolean = False
                            ' Non-TCP qualifying ports get synthesised device data. A TCPMON.DLL
                            ' port whose name also has a comma passes this test too, and its
                            ' values here replace those set above.
                            If monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then
                                ' Only the dynamic print monitor and DOT4 ports are flagged
                                ' virtual; WSD and comma ports are not.
                                If monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Then
                                    isVirtualPrint = True
                                End If
                                deviceModel = .PrintJob.DriverName
                                Log.TraceLog(.PrintJob.PrinterName, "DeviceModel: " & deviceModel)

                                deviceSerial = extras.GetSerialFromReg(.PrintJob.PrinterName)
                                If deviceSerial.Trim.Equals("") Then
                                    deviceSerial = .PrintJob.PrinterName.Replace(" ", "") & My.Computer.Name.Replace(" ", "")
                                End If
                                Log.TraceLog(.PrintJob.PrinterName, "DeviceSerial: " & deviceSerial)

                                ' The address is built from the host and port rather than a
                                ' network address, for example "SRV01_WSD-1234".
                                deviceAddress = My.Computer.Name.Replace(" ", "") & "_" & p.PortName
                                Log.TraceLog(.PrintJob.PrinterName, "DeviceAddress: " & deviceAddress)

                                'Gera registro de monitoramento com dados do datatype para dispositivos não qualificados
                                extras.Create_Data_Queue(.PrintJob.PrinterName, deviceModel, deviceSerial, deviceAddress, "YES", True, dataHora, .PrintJob.DataType)
                            End If

                            ' Billing happens before the delete, so if this call throws the job
                            ' stays in the queue for a later ClearPrintJobs pass.
                            pJob.CreateBillingFiles(partner, customer, clientType, equipmentId, nomeServer, serverIp, SODescription, machineName, owner, serverDomain, tipoOp, jobId, jobDocument, pagesColorTotal, pagesBWTotal, totalPages, pagesJobTotal, copies, paperKind, jobSize, pagesColorDefine, precoDevice, dataHora, printeName, driverName, portaName, deviceModel, deviceSerial, deviceAddress, resolutionX, isVirtualPrint)

                            ' Removing the billed job means it can no longer appear in a later
                            ' ClearPrintJobs query.
                            .PrintJob.Delete()
                        Else
                            ' On error or timeout the job is not deleted. Details go to a separate
                            ' log named after the queue with "-Error".
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "Trabalho de impressão '" & .PrintJob.Document & "' acusou erro ou timeout e não foi impresso. Abaixo, maiores detalhes do trabalho:")
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "TIMEOUT: " & ciclosTotal)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "FILA: " & .PrintJob.PrinterName)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "PORTA: " & p.PortName)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "DRIVER: " & .PrintJob.DriverName)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "PAGINAS: " & .PrintJob.TotalPages)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "COPIAS: " & .PrintJob.Copies)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "USUARIO: " & .PrintJob.UserName)
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "DATETIME: " & Format(.PrintJob.Submitted, "yyyy-MM-dd HH:mm:ss"))
                            Log.TraceLog(.PrintJob.PrinterName & "-Error", "ORIGEM: " & .PrintJob.MachineName)
                        End If

                    Else
                        Log.TraceLog(.PrintJob.PrinterName, "Monitor Type '" & monitor & "' não se enquadra nos requisitos da monitoração")
                        Log.TraceLog(.PrintJob.PrinterName, "PortName: '" & p.PortName)
                    End If

                Else
                    Log.TraceLog(.PrintJob.PrinterName, "A fila '" & p.PrinterName & "' não se enquadra nos requisitos da monitoração por não ser local nesta estação/servidor.")
                End If

                ' Both spooler handles are released whether or not the job was billed.
                .PrintJob.Dispose()
                p.Dispose()
                Log.TraceLog(.PrintJob.PrinterName, "Liberando o recurso")
            End With
        Catch ex As Exception
            ' Any failure within this job's processing ends up here, so one bad job does not
            ' affect later events.
            Log.TraceLog(My.Application.Info.AssemblyName, "Falha na função PrinterJobMon")
            Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sweeps every queue for jobs the spooler marks as printed (StatusMask 128) that are more than
    ''' 24 minutes old. Jobs on qualifying ports are billed with the same rules as PrinterJobMon,
    ''' then deleted. Old jobs on other ports are logged but left in place, and younger jobs wait
    ''' for a later run.
    ''' </summary>
    Public Sub ClearPrintJobs()
        Log.TraceLog("ClearPrintJobs", "Iniciando ClearPrintJobs()")
        Try
            For Each p As PrinterQueueWatch.PrinterInformation In SERVER.Printers
                Log.TraceLog("ClearPrintJobs", "Buscando por PrintJobs com status 'Printed' em " & p.PrinterName)
                ' Queues with no jobs are skipped without querying WMI.
                If p.PrintJobs.Count > 0 Then
                    Try
                        'Query baseada em "Name like '" libera PrintJobs que por alguma razão de dentro da fila para as respectivas portas
                        'Query baseada em "Name='" não libera e pode acarretar em continuo processamento e acumulo de registros. 
                        Dim wqlPrinterName As String = p.PrinterName.Replace("\", "\\").Replace("'", "\'")
                        ' Win32_PrintJob names have the form "printer, jobid", hence the LIKE
                        ' pattern with ",%". Backslashes and quotes in the printer name are
                        ' escaped for WQL first, so a queue named Sala'2 becomes Sala\'2 inside
                        ' the literal.
                        Dim query As New System.Management.ObjectQuery("SELECT * FROM Win32_PrintJob WHERE StatusMask = 128 and Name Like '" & wqlPrinterName & ",%'")
                        Dim searcher As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(query)
                        ' The query runs once per queue, and each returned item is one printed
                        ' job.
                        Dim queryCollection As System.Management.ManagementObjectCollection = searcher.Get()
                        For Each collectionItem As ManagementObject In queryCollection

                                ' Both times pass through the same text format, which drops
                                ' fractions of a second before the minute difference is taken.
                                Dim timeNow As Date = Format(Now, "yyyy-MM-dd HH:mm:ss")
                                Dim jobTime As Date = Format(ManagementDateTimeConverter.ToDateTime(collectionItem("TimeSubmitted")), "yyyy-MM-dd HH:mm:ss")

                                'Verifica se o job impresso já está a mais de 24 minutos na fila para execução de limpeza
                                If DateDiff(DateInterval.Minute, jobTime, timeNow) > 24 Then

                                    ' Reached when the age is over 24 minutes. A job submitted at
                                    ' 10:00 and checked at 10:25 gives 25, so it is cleaned; at
                                    ' 10:24 it gives 24 and is kept.
                                    Log.TraceLog("ClearPrintJobs", p.PrinterName & " | " & "PrintJob '" & collectionItem("Document") & " com ID '" & collectionItem("JobId") & "' será limpo agora")

                                    'Definição técnica do dispositivo
                                    Dim monitor As String = ""
                                    ' The port monitor is resolved again for every aged job, using
                                    ' the same exact-name search as PrinterJobMon.
                                    For i As Integer = 0 To SERVER.Ports.Count - 1
                                        If SERVER.Ports(i).Name.Equals(p.PortName) Then
                                            monitor = SERVER.Ports(i).MonitorName
                                            Exit For
                                        End If
                                    Next
                                    Log.TraceLog("ClearPrintJobs", "Monitor Type: " & monitor)

                                    Dim isIpV6 As Boolean = False
                                    If p.PortName.Contains(",") Then
                                        isIpV6 = True
                                    End If


                                    ' This is the same qualifying test as PrinterJobMon, with any
                                    ' comma port counted. Aged jobs failing it are neither billed
                                    ' nor deleted.
                                    If monitor.ToUpper.Equals("TCPMON.DLL") Or monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then

                                        'Populando variáveis para enviar dados
                                        Dim clientType As String = "WINSPOOL"
                                        Dim partner As String = extras.GetPartner
                                        Dim customer As String = extras.GetCustomer(p.PrinterName)
                                        Dim equipmentId As Integer = 1
                                        ' Every job field is fetched by looking the job up again
                                        ' in the queue by the WMI JobId.
                                        Dim jobDocument As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).Document.Trim
                                        Dim precoDevice As Integer = 1
                                        Dim totalPages As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).TotalPages
                                        Dim printedPages As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PagesPrinted
                                        Dim copies As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).Copies
                                        Dim color As Boolean = p.PrintJobs.ItemByJobId(collectionItem("JobId")).Color
                                        Dim jobId As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).JobId
                                        Dim jobSize As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).JobSize
                                        Dim machineName As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).MachineName.Replace("\", "")
                                        Dim paperKind As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PaperKind.ToString
                                        Dim driverName As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).DriverName
                                        Dim printeName As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName
                                        Dim resolutionX As Integer = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterResolutionX
                                        Dim dataHora As String = Format(p.PrintJobs.ItemByJobId(collectionItem("JobId")).Submitted, "yyyy-MM-dd HH:mm:ss")
                                        Dim owner As String = p.PrintJobs.ItemByJobId(collectionItem("JobId")).UserName
                                        Dim portaName As String = p.PortName
                                        Dim nomeServer As String = My.Computer.Name
                                        Dim SODescription As String = My.Computer.Info.OSFullName
                                        Dim serverDomain As String = extras.GetServerDomain
                                        Dim serverIp As String = extras.GetServerIP
                                        Dim tipoOp As String = "print"

                                        Log.TraceLog("ClearPrintJobs", "Revenda: " & partner)
                                        Log.TraceLog("ClearPrintJobs", "Cliente: " & customer)
                                        Log.TraceLog("ClearPrintJobs", "Owner: " & p.PrintJobs.ItemByJobId(collectionItem("JobId")).UserName)

                                        Dim pagesColorTotal As Integer = 0
                                        Dim pagesBWTotal As Integer = 0
                                        Dim pagesColorDefine As String = "n"
                                        Dim pagesJobTotal As Integer = 0

                                        'Verifica se trata-se de um documento com suspeita de que a captura
                                        'de cópias esteja incorreta.
                                        If jobDocument.StartsWith("Microsoft Word - ") Or jobDocument.EndsWith(".doc") Or jobDocument.EndsWith(".docx") Then
                                            ' Unlike PrinterJobMon, the spool recount here runs
                                            ' even when the metadata reports 2 or more copies.
                                            Log.TraceLog("ClearPrintJobs", "Tratando documento do WinWord")
                                            Dim truePages As Integer = GetTruePages(jobId)

                                            ' Same derivation as in PrinterJobMon: 12 spool pages
                                            ' over 4 reported pages gives 3 copies; otherwise 1
                                            ' copy.
                                            If truePages > 0 And truePages > totalPages Then
                                                copies = truePages / totalPages
                                            Else
                                                copies = 1
                                            End If
                                        End If

                                        'Definir dados de "PagesTotal"
                                        If color.Equals(True) Then
                                            pagesColorDefine = "s"
                                            pagesColorTotal = totalPages * copies
                                            If pagesColorTotal.Equals(0) Then
                                                pagesColorTotal = printedPages * copies
                                            End If
                                            pagesJobTotal = pagesColorTotal
                                        Else
                                            pagesColorDefine = "n"
                                            pagesBWTotal = totalPages * copies
                                            If pagesBWTotal.Equals(0) Then
                                                pagesBWTotal = printedPages * copies
                                            End If
                                            pagesJobTotal = pagesBWTotal
                                        End If
                                        Log.TraceLog("ClearPrintJobs", "Original: " & p.PrintJobs.ItemByJobId(collectionItem("JobId")).TotalPages)
                                        Log.TraceLog("ClearPrintJobs", "Copias: " & copies)

                                        'Definição técnica do dispositivo
                                        Dim deviceModel As String = ""
                                        Dim deviceSerial As String = ""
                                        Dim deviceAddress As String = ""
                                        Log.TraceLog("ClearPrintJobs", "Recuperando dados do dispositivo:")
                                        ' TCPMON.DLL ports take the address from the port and the
                                        ' model and serial from the registry, falling back to the
                                        ' driver name and a queue-plus-host serial.
                                        If monitor.ToUpper.Equals("TCPMON.DLL") Then

                                            'Recuperando dados do dispositivo fisico via SNMP (se falhar busca extras registro)
                                            deviceAddress = snmpGet.GetIpFromPort(p.PortName)

                                            deviceModel = extras.GetModelFromReg(p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName)
                                            deviceSerial = extras.GetSerialFromReg(p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName)

                                            If deviceModel.Trim.Equals("") Then
                                                deviceModel = driverName
                                            End If

                                            ' This check compares against an empty string without
                                            ' trimming.
                                            If deviceSerial.Equals("") Then
                                                deviceSerial = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName.Replace(" ", "") & My.Computer.Name.Replace(" ", "")
                                            End If

                                            Log.TraceLog("ClearPrintJobs", "Model: " & deviceModel)
                                            Log.TraceLog("ClearPrintJobs", "Serial: " & deviceSerial)

                                            extras.Create_Data_Queue(p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName, deviceModel, deviceSerial, deviceAddress, "YES", True, dataHora, p.PrintJobs.ItemByJobId(collectionItem("JobId")).DataType)
                                        End If

                                        Dim isVirtualPrint As Boolean = False
                                        ' The virtual-port branch matches PrinterJobMon: the
                                        ' driver name becomes the model and a "host_port" address
                                        ' is built.
                                        If monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then
                                            If monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Then
                                                isVirtualPrint = True
                                            End If
                                            deviceModel = p.PrintJobs.ItemByJobId(collectionItem("JobId")).DriverName
                                            Log.TraceLog("ClearPrintJobs", "DeviceModel: " & deviceModel)

                                            deviceSerial = extras.GetSerialFromReg(p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName)
                                            If deviceSerial.Trim.Equals("") Then
                                                deviceSerial = p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName.Replace(" ", "") & My.Computer.Name.Replace(" ", "")
                                            End If
                                            Log.TraceLog("ClearPrintJobs", "DeviceSerial: " & deviceSerial)

                                            deviceAddress = My.Computer.Name.Replace(" ", "") & "_" & p.PortName
                                            Log.TraceLog("ClearPrintJobs", "DeviceAddress: " & deviceAddress)

                                            extras.Create_Data_Queue(p.PrintJobs.ItemByJobId(collectionItem("JobId")).PrinterName, deviceModel, deviceSerial, deviceAddress, "YES", True, dataHora, p.PrintJobs.ItemByJobId(collectionItem("JobId")).DataType)
                                        End If

                                        ' The same billing call as the event path, made before
                                        ' deletion.
                                        pJob.CreateBillingFiles(partner, customer, clientType, equipmentId, nomeServer, serverIp, SODescription, machineName, owner, serverDomain, tipoOp, jobId, jobDocument, pagesColorTotal, pagesBWTotal, totalPages, pagesJobTotal, copies, paperKind, jobSize, pagesColorDefine, precoDevice, dataHora, printeName, driverName, portaName, deviceModel, deviceSerial, deviceAddress, resolutionX, isVirtualPrint)

                                        ' Deleting after billing keeps the job from matching the
                                        ' next sweep's query.
                                        p.PrintJobs.ItemByJobId(collectionItem("JobId")).Delete()
                                    End If

                                Else
                                    ' Jobs 24 minutes old or younger stay in the queue;
                                    ' PrinterJobMon may still be waiting on them.
                                    Log.TraceLog("ClearPrintJobs", p.PrinterName & " | " & "PrintJob '" & collectionItem("Document") & " com ID '" & collectionItem("JobId") & "' não será limpo agora")
                                End If

                            ' Each WMI object is disposed as soon as it has been handled.
                            collectionItem.Dispose()
                        Next
                        searcher.Dispose()
                        queryCollection.Dispose()
                    Catch ex As Exception
                        ' A failure is caught per queue, so the remaining queues are still swept.
                        Log.TraceLog("ClearPrintJobs", p.PrinterName & " retornou falha ao executar query por jobs impressos")
                        Log.TraceLog("ClearPrintJobs", ex.Message)
                    End Try
                Else
                    Log.TraceLog("ClearPrintJobs", p.PrinterName & " não possui jobs impressos aguardando processamento")
                End If
                ' Releases each enumerated printer before moving to the next.
                p.Dispose()
            Next
        Catch ex As Exception
            Log.TraceLog("ClearPrintJobs", "Falha ao executar ClearPrintJobs()")
            Log.TraceLog("ClearPrintJobs", ex.Message)
        End Try
        Log.TraceLog("ClearPrintJobs", "Finalizado ClearPrintJobs()")
    End Sub

    ''' <summary>
    ''' Counts pages in a job's spool files through the EMF spool reader. Returns 0 when neither
    ''' file exists.
    ''' </summary>
    Private Function GetTruePages(ByVal JobId As Integer) As Integer
        Try
            ' The spool directory is read from the spooler's registry key each time the method
            ' runs.
            Dim spoolPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers", "DefaultSpoolDirectory", Nothing)

            JobId.ToString("00000")
            Dim spoolTruePageCount As Integer = 0
            ' The job id is padded to five digits: job 42 gives "00042.SHD", and "FP00042.SHD" for
            ' the second path.
            Dim SHDFileName As String = String.Format("{0:00000}", JobId) & ".SHD"
            Dim desBuffer As String = spoolPath & "\" & SHDFileName
            Dim spoolBuffer As String = spoolPath & "\" & "FP" & SHDFileName

            ' Both files are checked in turn. If both exist, the count from the FP-prefixed file
            ' replaces the first.
            If File.Exists(desBuffer).Equals(True) Then
                Dim EMFReader As New EMFSpoolfileReader.EMFSpoolfileReader
                spoolTruePageCount = EMFReader.GetTruePageCount(desBuffer)
            End If

            If File.Exists(spoolBuffer).Equals(True) Then
                Dim EMFReader As New EMFSpoolfileReader.EMFSpoolfileReader
                spoolTruePageCount = EMFReader.GetTruePageCount(spoolBuffer)
            End If

            Return spoolTruePageCount

        Catch ex As Exception
            ' Nothing converts to 0 for an Integer, so any read failure leads callers to the
            ' single-copy branch.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds queues installed since the last pass to the job monitor, then re-rates every tracked
    ''' queue. New queues get a "YES" record first, which QualifiedPrinterQueue then overwrites with
    ''' the real rating.
    ''' </summary>
    Public Sub NewPrintersOnMonitor()
        Log.TraceLog("SearchNewPrintersToMonitor", "Iniciando rotina que adiciona novas filas de impressão ao sistema de monitoração")
        Try
            Dim isQualified As Boolean = False
            For Each p As PrinterQueueWatch.PrinterInformation In SERVER.Printers
                ' The log shows the driver's default data type rather than the queue name.
                Log.TraceLog("SearchNewPrintersToMonitor", "Validando a fila: " & p.PrinterDriver.DefaultDataType)
                ' The flag ends False when a tracked name matches and True after a full run of
                ' mismatches. With an empty list the loop does not run, so the flag keeps its
                ' prior value, which starts as False.
                For i As Integer = 0 To FilasMonitoradas.Count - 1
                    If p.PrinterName.Equals(FilasMonitoradas(i)) Then
                        isQualified = False
                        Exit For
                    Else
                        isQualified = True
                    End If
                Next

                If isQualified.Equals(True) Then
                    ' Registration and list update happen together, so the next pass sees this
                    ' queue as already tracked.
                    PJA.AddPrinter(p.PrinterName)
                    FilasMonitoradas.Add(p.PrinterName)
                    extras.Create_Data_Queue(p.PrinterName, "", "", "", "YES", False, "", p.PrinterDriver.DefaultDataType)
                    Log.TraceLog("SearchNewPrintersToMonitor", "Fila " & p.PrinterName & " adicionada na monitoração")
                Else
                    Log.TraceLog("SearchNewPrintersToMonitor", "Fila " & p.PrinterName & " já consta na monitoração")
                End If
            Next
        Catch ex As Exception
            Log.TraceLog("SearchNewPrintersToMonitor", "Erro ao executar rotina que adiciona novas filas de impressão ao sistema de monitoração")
            Log.TraceLog("SearchNewPrintersToMonitor", ex.Message)
        End Try
        ' Runs even after an exception above, so queues added before the failure are still rated.
        QualifiedPrinterQueue()
        Log.TraceLog("SearchNewPrintersToMonitor", "Finalizando rotina")
    End Sub

    ''' <summary>
    ''' Writes a YES or NO record for every tracked queue, depending on whether its port qualifies
    ''' for billing. Each queue is opened by name with administer rights. An exception stops the
    ''' pass and leaves later queues unrated.
    ''' </summary>
    Public Sub QualifiedPrinterQueue()
        Try
            For i As Integer = 0 To FilasMonitoradas.Count - 1
                Dim p As New PrinterQueueWatch.PrinterInformation(FilasMonitoradas(i), SpoolerApiConstantEnumerations.PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False)

                Dim monitor As String = ""
                For x As Integer = 0 To SERVER.Ports.Count - 1
                    If SERVER.Ports(x).Name.Equals(p.PortName) Then
                        monitor = SERVER.Ports(x).MonitorName
                        Exit For
                    End If
                Next

                Dim isIpV6 As Boolean = False
                If p.PortName.Contains(",") Then
                    ' A comma port on the local monitor is not treated as IPv6, so such a queue
                    ' gets "NO" unless another rule applies.
                    If monitor.ToUpper.Equals("LOCAL MONITOR") Then
                        isIpV6 = False
                    Else
                        isIpV6 = True
                    End If
                End If

                ' YES is the same qualifying test used in the billing paths, apart from the
                ' local-monitor exemption.
                If monitor.ToUpper.Equals("TCPMON.DLL") Or monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then
                    extras.Create_Data_Queue(p.PrinterName, "", "", "", "YES", False, "", p.PrinterDriver.DefaultDataType)
                Else
                    extras.Create_Data_Queue(p.PrinterName, "", "", "", "NO", False, "", p.PrinterDriver.DefaultDataType)
                End If
            Next
        Catch ex As Exception
            Log.TraceLog("QualifiedPrinterQueue", "Falha ao validar impressoras para monitoramento")
            Log.TraceLog("QualifiedPrinterQueue", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns on KeepPrintedDocuments for every installed queue whose port qualifies. This keeps
    ''' printed jobs available for PrinterJobMon's wait and for ClearPrintJobs. Queues that do not
    ''' qualify are left unchanged.
    ''' </summary>
    Public Sub SetKeepDocuments()
        Log.TraceLog("SetKeepDocuments", "Iniciando verificações")
        Dim p As PrinterQueueWatch.PrinterInformation
        Try
            For Each p In SERVER.Printers
                Log.TraceLog("SetKeepDocuments", "Verificando fila " & p.PrinterName)
                ' A separate handle with administer rights is opened because the enumerated
                ' printer object is used only for reading the name and port.
                Dim pInfo As New PrinterQueueWatch.PrinterInformation(p.PrinterName, SpoolerApiConstantEnumerations.PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False)

                Dim monitor As String = ""
                For i As Integer = 0 To SERVER.Ports.Count - 1
                    If SERVER.Ports(i).Name.Equals(p.PortName) Then
                        monitor = SERVER.Ports(i).MonitorName
                        Exit For
                    End If
                Next
                Log.TraceLog("ClearPrintJobs", "Monitor Type: " & monitor)

                Dim isIpV6 As Boolean = False
                If p.PortName.Contains(",") Then
                    If monitor.ToUpper.Equals("LOCAL MONITOR") Then
                        isIpV6 = False
                    Else
                        isIpV6 = True
                    End If
                End If

                If monitor.ToUpper.Equals("TCPMON.DLL") Or monitor.ToUpper.Equals("DYNAMIC PRINT MONITOR") Or monitor.ToUpper.Equals("WSD PORT MONITOR") Or p.PortName.ToUpper.StartsWith("DOT4") Or isIpV6.Equals(True) Then
                    ' Setting the property through the administer handle applies it to the queue.
                    pInfo.KeepPrintedDocuments = True
                    Log.TraceLog("SetKeepDocuments", "Fila " & p.PrinterName & " foi definida com a propriedade 'Keep Documents'")
                Else
                    Log.TraceLog("SetKeepDocuments", "Fila " & p.PrinterName & " não é qualificada")
                End If

                ' The administer handle is released on every iteration.
                pInfo.Dispose()
            Next
            p.Dispose()
        Catch ex As Exception
            Log.TraceLog("SetKeepDocuments", "Falha ao definir 'Keep' para monitoramento")
            Log.TraceLog("SetKeepDocuments", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes XML files under the application's PJA\Queue folder whose base name matches no
    ''' installed printer. If the folder is missing, GetFiles throws and only the failure is logged.
    ''' </summary>
    Public Sub ObsoletePrinters()
        Try
            Log.TraceLog("ObsoletePrinters", "Iniciando rotina de verificação")
            Dim isExclued As Boolean = False
            ' Only *.xml files directly in the folder are considered.
            Dim xmlStore As String() = Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\Queue", "*.xml")
            Dim aList As New ArrayList
            aList.Clear()

            'Listar impressoras instaladas no servidor
            For Each p As PrinterQueueWatch.PrinterInformation In SERVER.Printers
                ' Installed queue names are collected once, before the files are compared.
                aList.Add(p.PrinterName)
            Next

            'Verificar de cada XML é igual a alguma fila no sevidor
            For x As Integer = 0 To xmlStore.Count - 1
                Log.TraceLog("ObsoletePrinters", "Verificando " & Path.GetFileNameWithoutExtension(xmlStore(x)))
                For i As Integer = 0 To aList.Count - 1
                    ' The comparison is exact and case-sensitive: "Sala2.xml" is kept only while a
                    ' queue named exactly "Sala2" is installed.
                    If Path.GetFileNameWithoutExtension(xmlStore(x)).Equals(aList.Item(i)) Then
                        isExclued = False
                        Exit For
                    Else
                        isExclued = True
                    End If
                Next

                ' With no installed printers the inner loop does not run, so the flag keeps the
                ' previous file's result, starting as False.
                If isExclued.Equals(True) Then
                    ' The file is deleted before the log line, which still uses the path held in
                    ' the array.
                    File.Delete(xmlStore(x))
                    Log.TraceLog("ObsoletePrinters", Path.GetFileNameWithoutExtension(xmlStore(x)) & " não existe mais no spooler e será excluida")
                Else
                    Log.TraceLog("ObsoletePrinters", Path.GetFileNameWithoutExtension(xmlStore(x)) & " ainda está no spooler")
                End If
            Next
        Catch ex As Exception
            Log.TraceLog("ObsoletePrinters", "Falha ao excluir registros de filas obsoletas")
            Log.TraceLog("ObsoletePrinters", ex.Message)
        End Try
        Log.TraceLog("ObsoletePrinters", "Finalizada rotina de verificação")
    End Sub


    ''' <summary>
    ''' Stops the two services named in the commands and waits for each, then queries SNMP device
    ''' data for every TCPMON.DLL queue. The services are restarted afterwards. Only the queue loop
    ''' sits inside the Try, so a queue failure still reaches the restarts, but an exception from a
    ''' process call ends the method early.
    ''' </summary>
    Public Sub SetPrinterDataRegister()
        Log.TraceLog("SetPrinterDataRegister", "Iniciando SetPrinterDataRegister")

        Log.TraceLog("SetPrinterDataRegister", "Parando TorneRoMonitorService")
        ' One Process object runs all four commands. Each Start reuses the shell and hidden-window
        ' settings already set, with only the arguments changed.
        Dim psi As Process = New Process()
        psi.StartInfo.UseShellExecute = True
        psi.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        psi.StartInfo.FileName = "cmd.exe"
        Dim cmdFileCopy As String = ("/c net stop TorneRoMonitorService")
        psi.StartInfo.Arguments = cmdFileCopy
        psi.Start()
        ' Waiting makes each stop finish before the next command or the SNMP pass begins.
        psi.WaitForExit()
        Log.TraceLog("SetPrinterDataRegister", "TorneRoMonitorService parado")

        Log.TraceLog("SetPrinterDataRegister", "Parando TorneRoSearchService")
        psi.StartInfo.UseShellExecute = True
        psi.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        psi.StartInfo.FileName = "cmd.exe"
        cmdFileCopy = ("/c net stop TorneRoSearchService")
        psi.StartInfo.Arguments = cmdFileCopy
        psi.Start()
        psi.WaitForExit()
        Log.TraceLog("SetPrinterDataRegister", "TorneRoSearchService parado")

        Try
            For Each p As PrinterQueueWatch.PrinterInformation In SERVER.Printers
                Log.TraceLog("SetPrinterDataRegister", "Buscando dados de dispositivo fisico na fila " & p.PrinterName)
                Dim monitor As String = ""
                For i As Integer = 0 To SERVER.Ports.Count - 1
                    If SERVER.Ports(i).Name.Equals(p.PortName) Then
                        monitor = SERVER.Ports(i).MonitorName
                        Exit For
                    End If
                Next

                ' Only TCPMON.DLL ports carry an address and community that the SNMP helper can
                ' read.
                If monitor.ToUpper.Equals("TCPMON.DLL") Then
                    'Busca dados do dispositivo via IP, em modelo snmp
                    Dim deviceIp As String = snmpGet.GetIpFromPort(p.PortName)
                    Dim deviceComm As String = snmpGet.GetCommunitFromPort(p.PortName)

                    ' The results are keyed by the queue name passed as the last argument.
                    snmpGet.GetDeviceInfo(deviceComm, deviceIp, p.PrinterName)
                Else
                    Log.TraceLog("SetPrinterDataRegister", "Fila " & p.PrinterName & " foi descartada pois é do tipo " & monitor.ToUpper)
                End If
            Next
        Catch ex As Exception
            Log.TraceLog("SetPrinterDataRegister", "Falha ao executar SetPrinterDataRegister")
            Log.TraceLog("SetPrinterDataRegister", ex.Message)
        End Try

        Log.TraceLog("SetPrinterDataRegister", "Iniciando TorneRoMonitorService")
        ' Restart order mirrors the stop order, and each start is awaited before the next.
        psi.StartInfo.Arguments = ("/c net start TorneRoMonitorService")
        psi.Start()
        psi.WaitForExit()

        Log.TraceLog("SetPrinterDataRegister", "Iniciando TorneRoSearchService")
        psi.StartInfo.Arguments = ("/c net start TorneRoSearchService")
        psi.Start()
        psi.WaitForExit()

        Log.TraceLog("SetPrinterDataRegister", "Finalizando SetPrinterDataRegister")
    End Sub


#End Region

End Class
