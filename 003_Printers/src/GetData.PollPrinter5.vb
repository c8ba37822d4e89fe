Imports System.Net

Partial Public Class GetData

#Region "Methods"

    Private Sub PollPrinter5(ByVal pPrinterIP As String, ByVal pCommunity As String, ByVal pVersion As String, ByVal isHistory As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ResourceStrings.GetString(82358185))

        Try
            Dim StatusDescription As String
            Dim dateReading As String
            Dim TotalPrintColorA3 As Integer
            Dim PrinterConnectedDate As String
            Dim TotalCopyColorA3 As Integer
            Dim currentDateCurrentDayHour As String
            Dim HardwareCounterCopy As Integer
            Dim HardwareCounterColorCopy As Integer
            Dim TotalCountTwin As Integer
            Dim TotalCountA3Twin As Integer
            Dim TotalCopyColorA4 As Integer
            Dim TotalPrintColorA4 As Integer
            Dim TotalCopyBwA4 As Integer
            Dim TotalPrintBwA4 As Integer
            Dim TotalCopyBwA3 As Integer
            Dim TotalPrintBwA3 As Integer
            Dim TotalCopyFax As Integer
            Dim TotalPrintFax As Integer
            Dim commandSNMP As Object
            Dim requestCCM_DEPRECATED As SnmpSharpNet.Pdu
            Dim cStatus As String
            Dim HardwareCounterColorCopyA3 As Integer
            Dim TotalHardwareCounter As Integer
            Dim webResponse As String
            Dim agentProtocol As SnmpSharpNet.AgentParameters
            Dim varPrinterSet As ArrayList
            Dim sPrinterName As String
            Dim TotalCopyMonoA4 As Integer
            Dim TotalCopyMonoA3 As Integer
            Dim TotalCopySoftwareMonoA3 As Integer
            Dim TotalCopySoftwareMonoA4 As Integer
            Dim TotalCopyA4Fax As Integer
            Dim PrinterModel As String
            Dim SerialNumber As String
            Dim StatusDescriptionError As String
            Dim TotalCount As Integer
            Dim TotalCopyA3Fax As Integer
            Dim HardwareCounterColorCopyA4 As Integer
            Dim HardwareCounterBwCopyA4 As Integer
            Dim HardwareCounterBwCopyA3 As Integer
            Dim HardwareCounterFaxCopy As Integer

            'imposto i dati necesssari alla connessione snmp
            Dim agentHost As New SnmpSharpNet.OctetString(pCommunity)
            'protocollo utilizzato per la connessione
            agentProtocol = New SnmpSharpNet.AgentParameters(agentHost)
            Dim GetCcm_DEPRECATED As String = ResourceStrings.GetString(82443000)
            Dim PrinterType As String = ResourceStrings.GetString(82437233)
            dateReading = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            currentDateCurrentDayHour = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'cancello tutto ciò che è contenuto all'interno di printerset collection
            _reportLines.Clear()
            'Controllo la versione dell'snmp da utilizzare.
            Select Case pVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentProtocol.Version = SnmpSharpNet.SnmpVersion.Ver1
                    commandSNMP = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentProtocol.Version = SnmpSharpNet.SnmpVersion.Ver2
                    commandSNMP = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentProtocol.Version = SnmpSharpNet.SnmpVersion.Ver3
                    commandSNMP = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Raccolgo le informazioni dalla stampante.
            Dim ip As New SnmpSharpNet.IpAddress(pPrinterIP)
            'Destintazione dell'SNMP.
            Dim target As New SnmpSharpNet.UdpTarget(CType(ip, IPAddress), 161, 2000, 1)
            'recupero informazioni dal device.
            requestCCM_DEPRECATED = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82412720))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82391976))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82439209))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82436139))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82368311))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82371372))
            requestCCM_DEPRECATED.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                commandSNMP = target.Request(requestCCM_DEPRECATED, agentProtocol)
            Finally
                target.Close()
            End Try

            PrinterConnectedDate = CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            sPrinterName = ResourceStrings.GetString(82433432)
            PrinterModel = CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            SerialNumber = CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            StatusDescription = HexToString(CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            StatusDescriptionError = HexToString(CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, PrinterConnectedDate)
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, sPrinterName)
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, PrinterModel)
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, SerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, StatusDescription)
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, StatusDescriptionError)

            cStatus = String.Empty
            Dim statusCode As String = CallByName(CallByName(CallByName(commandSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    cStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    cStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    cStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    cStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    cStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, cStatus)

            Try
                TotalHardwareCounter = 0
                TotalCopyMonoA4 = 0
                TotalCopyMonoA3 = 0
                TotalCopySoftwareMonoA3 = 0
                TotalCopySoftwareMonoA4 = 0
                TotalCopyA4Fax = 0
                TotalCount = 0
                TotalCountTwin = 0
                TotalCountA3Twin = 0
                TotalCopyA3Fax = 0
                HardwareCounterCopy = QueryValueInt(pPrinterIP, pCommunity, pVersion, ResourceStrings.GetString(82439498))
                HardwareCounterColorCopy = QueryValueInt(pPrinterIP, pCommunity, pVersion, ResourceStrings.GetString(82372784))
                Dim HardwareCounterBWCopy As Integer = QueryValueInt(pPrinterIP, pCommunity, pVersion, ResourceStrings.GetString(82372839))
                TotalCopyColorA4 = 0
                HardwareCounterColorCopyA4 = 0
                TotalPrintColorA4 = 0
                TotalCopyBwA4 = 0
                HardwareCounterBwCopyA4 = 0
                TotalPrintBwA4 = 0
                HardwareCounterColorCopyA3 = 0
                TotalPrintColorA3 = 0
                TotalCopyColorA3 = 0
                TotalCopyBwA3 = 0
                HardwareCounterBwCopyA3 = 0
                TotalPrintBwA3 = 0
                TotalCopyFax = 0
                HardwareCounterFaxCopy = 0
                TotalPrintFax = 0

                Try
                    Dim webClient As New DeviceWebClient(New Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, pPrinterIP)))
                    Try
                        webResponse = webClient.DownloadString(ResourceStrings.GetString(82381403) + pPrinterIP + ResourceStrings.GetString(82375531))
                    Finally
                        webClient.Dispose()
                    End Try
                    webResponse = webResponse.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, webResponse)
                    _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ResourceStrings.GetString(82319628))
                    varPrinterSet = New ArrayList()
                    varPrinterSet.Clear()
                    varPrinterSet.AddRange(webResponse.Split("|"c))

                    For Each Item As Object In varPrinterSet
                        _logger.TraceLog(CStr(ResourceStrings.GetString(82327750) & Item), webResponse)

                        If Item.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalHardwareCounter = TotalHardwareCounter + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyMonoA3 = TotalCopyMonoA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyMonoA4 = TotalCopyMonoA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopySoftwareMonoA4 = TotalCopySoftwareMonoA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyA3Fax = TotalCopyA3Fax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopySoftwareMonoA3 = TotalCopySoftwareMonoA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318236)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountA3Twin = TotalCountA3Twin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318143)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountA3Twin = TotalCountA3Twin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountA3Twin = TotalCountA3Twin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318458)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountA3Twin = TotalCountA3Twin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318361)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountTwin = TotalCountTwin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318789)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountTwin = TotalCountTwin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountTwin = TotalCountTwin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82318614)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCountTwin = TotalCountTwin + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyA4Fax = TotalCopyA4Fax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82319168)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA4 = TotalCopyColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323695)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323695), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA4 = TotalCopyColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323599)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323599), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA4 = TotalCopyColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323499)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA4 = TotalCopyColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323913)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323913), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA4 = TotalPrintColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323829)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323829), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA4 = TotalPrintColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82323731)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82323731), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA4 = TotalPrintColorA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324158)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324158), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA4 = TotalPrintColorA4 + CInt(printerData(0).Trim())
                        End If
                        HardwareCounterColorCopyA4 = TotalCopyColorA4 - TotalPrintColorA4
                        If Item.ToString().Contains(ResourceStrings.GetString(82324062)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324473)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324473), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324389)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324389), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324301)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324301), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82327709)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82327709), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82327614)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82327614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyColorA3 = TotalCopyColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324727)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324727), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324639)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324639), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324537)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324960)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324960), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82328017)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82328017), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82327922)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82327922), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                        End If
                        HardwareCounterColorCopyA3 = TotalCopyColorA3 - TotalPrintColorA3
                        If Item.ToString().Contains(ResourceStrings.GetString(82324876)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324876), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA4 = TotalCopyBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82324779)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82324779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA4 = TotalCopyBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82317428)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA4 = TotalCopyBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82325195)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82325195), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA4 = TotalCopyBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82325097)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82325097), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA4 = TotalPrintBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82325013)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82325013), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA4 = TotalPrintBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82325427)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82325427), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA4 = TotalPrintBwA4 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82325342)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82325342), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA4 = TotalPrintBwA4 + CInt(printerData(0).Trim())
                        End If
                        HardwareCounterBwCopyA4 = TotalCopyBwA4 - TotalPrintBwA4
                        If Item.ToString().Contains(ResourceStrings.GetString(82321662)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321662), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA3 = TotalCopyBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321566)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321566), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA3 = TotalCopyBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321459)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321459), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA3 = TotalCopyBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321872)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321872), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyBwA3 = TotalCopyBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321779)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA3 = TotalPrintBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82321680)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82321680), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA3 = TotalPrintBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322099)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322099), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA3 = TotalPrintBwA3 + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322003)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322003), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintBwA3 = TotalPrintBwA3 + CInt(printerData(0).Trim())
                        End If
                        HardwareCounterBwCopyA3 = TotalCopyBwA3 - TotalPrintBwA3
                        If Item.ToString().Contains(ResourceStrings.GetString(82322420)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322420), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyFax = TotalCopyFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322312)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322312), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyFax = TotalCopyFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322209)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322209), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyFax = TotalCopyFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322626)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322626), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalCopyFax = TotalCopyFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322521)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322521), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintFax = TotalPrintFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322938)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322938), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintFax = TotalPrintFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322833)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322833), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintFax = TotalPrintFax + CInt(printerData(0).Trim())
                        End If
                        If Item.ToString().Contains(ResourceStrings.GetString(82322741)) Then
                            Dim printerData As String() = Item.ToString().Replace(ResourceStrings.GetString(82322741), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            TotalPrintFax = TotalPrintFax + CInt(printerData(0).Trim())
                        End If
                        HardwareCounterFaxCopy = TotalCopyFax - TotalPrintFax
                    Next

                    If _deviceName.Equals(ResourceStrings.GetString(82368019)) Then
                        TotalCopyColorA3 = 0
                        TotalPrintColorA3 = 0
                        HardwareCounterColorCopyA3 = 0
                        Try
                            For Each itemLine As Object In varPrinterSet
                                If itemLine.ToString().Contains(ResourceStrings.GetString(82327829)) And itemLine.ToString().Contains(ResourceStrings.GetString(82327823)) Then
                                    Dim printerData As String() = GetRegex(CStr(itemLine), ResourceStrings.GetString(82328315)).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                                    HardwareCounterColorCopyA3 = HardwareCounterColorCopyA3 + CInt(printerData(0).Trim())
                                End If
                                If itemLine.ToString().Contains(ResourceStrings.GetString(82327829)) And itemLine.ToString().Contains(ResourceStrings.GetString(82328291)) Then
                                    Dim printerData As String() = GetRegex(CStr(itemLine), ResourceStrings.GetString(82328315)).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                                    TotalPrintColorA3 = TotalPrintColorA3 + CInt(printerData(0).Trim())
                                End If
                            Next
                        Catch ex As Exception
                            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ex.Message)
                        End Try
                        TotalCopyColorA3 = TotalPrintColorA3 + HardwareCounterColorCopyA3
                    End If
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ex.Message)
                End Try

                TotalCount = TotalCountTwin + TotalCountA3Twin
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82436922) & CStr(TotalHardwareCounter))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82443894) & CStr(TotalCopyMonoA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82443870) & CStr(TotalCopyMonoA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82437526) & CStr(TotalCopySoftwareMonoA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82437538) & CStr(TotalCopySoftwareMonoA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82380239) & CStr(TotalCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82380196) & CStr(TotalCountTwin))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82380222) & CStr(TotalCountA3Twin))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82437485) & CStr(TotalCopyA4Fax))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82381431) & CStr(HardwareCounterCopy))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82319590) & CStr(HardwareCounterBWCopy))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82319553) & CStr(HardwareCounterColorCopy))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82377512) & CStr(TotalCopyColorA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323146) & CStr(TotalPrintColorA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323127) & CStr(HardwareCounterColorCopyA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82379870) & CStr(TotalCopyColorA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82380147) & CStr(TotalPrintColorA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82380173) & CStr(HardwareCounterColorCopyA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82317326) & CStr(TotalCopyBwA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323089) & CStr(TotalPrintBwA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323066) & CStr(HardwareCounterBwCopyA4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323044) & CStr(TotalCopyBwA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323020) & CStr(TotalPrintBwA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82322986) & CStr(HardwareCounterBwCopyA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82322953) & CStr(TotalCopyFax))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323444) & CStr(TotalPrintFax))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateReading & ResourceStrings.GetString(82438990) & StatusDescription & ResourceStrings.GetString(82323401) & CStr(HardwareCounterFaxCopy))
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, HardwareCounterCopy, HardwareCounterColorCopy, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, TotalHardwareCounter, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                StoreTonerPercent(pPrinterIP, pCommunity, pVersion, currentDateCurrentDayHour, TotalHardwareCounter, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, PrinterConnectedDate, ResourceStrings.GetString(82433432), _deviceSerial, StatusDescription)
                WriteXMLData(pPrinterIP, pCommunity, pVersion, sPrinterName, PrinterConnectedDate, StatusDescription, dateReading)
                SaveInventoryReport(_deviceName, _deviceSerial, dateReading, sPrinterName, PrinterConnectedDate, StatusDescription, StatusDescriptionError, SerialNumber, cStatus, String.Empty, String.Empty, pPrinterIP, PrinterModel, GetCcm_DEPRECATED, PrinterType)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ResourceStrings.GetString(82371497) + ex.Message)
            End Try
        Catch oExc As SnmpSharpNet.SnmpException
            'Stampante OFF-LINE
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82327750) + pPrinterIP, oExc.Message)
        End Try
    End Sub

#End Region

End Class
