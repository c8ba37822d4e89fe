Partial Public Class GetData

    Private Sub CollectPrinterData4(ByVal ipAddress As String, ByVal Community As String, ByVal Version As String, ByVal initialCheck As Boolean)

        Dim insertSQL As String
        Dim SQL As String
        Dim szUserName As String
        Dim szIPAddress As String
        Dim szDate As String
        Dim szPrinterStatus As String
        Dim szFlagStatus As String
        Dim szDeviceName As String
        Dim szSerialNumber As String
        Dim szModel As String
        Dim ColorInk As String
        Dim szFirmware As String
        Dim printer As Object
        Dim pdu As SnmpSharpNet.Pdu
        Dim szTotalPrintedPages As Integer
        Dim szToltalCopyPages As Integer
        Dim szTotalScanDonePages As Integer
        Dim szPrinterSupply As String
        Dim paramsCommunity As SnmpSharpNet.OctetString
        Dim agent As SnmpSharpNet.AgentParameters
        Dim value As SnmpSharpNet.IpAddress
        Dim targetIp As SnmpSharpNet.UdpTarget
        Dim InsertDate As String
        Dim ColorPrint As String

        Try

            'Class to hold the SNMP community name, credentials, and other SNMP-specific agent information
            paramsCommunity = New SnmpSharpNet.OctetString(Community)
            agent = New SnmpSharpNet.AgentParameters(paramsCommunity)

            insertSQL = ResourceStrings.GetString(82443000)
            SQL = ResourceStrings.GetString(82437233)

            'Get the current date and time to be used as the collection time
            szDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            InsertDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Dim versionSNMP As String = Version.ToUpper().Trim()
            Select Case versionSNMP
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver1
                    printer = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver2
                    printer = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver3
                    printer = New SnmpSharpNet.SnmpV3Packet

            End Select

            value = New SnmpSharpNet.IpAddress(ipAddress)

            'create the target destination
            targetIp = New SnmpSharpNet.UdpTarget(CType(value, System.Net.IPAddress), 161, 2000, 1)

            'Pdus are the structure of information that makes up the full SNMP message.
            'Instantiate a new Pdu class to be used
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            'Add the System Object Identifiers (OIDs) to retrieve in order to obtain information
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82337553))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))
            Try
                printer = targetIp.Request(pdu, agent)
            Finally
                targetIp.Close()
            End Try

            szUserName = printer.Pdu.VbList(0).Value.ToString()
            szIPAddress = ResourceStrings.GetString(82433320)
            szPrinterStatus = printer.Pdu.VbList(1).Value.ToString()
            szFlagStatus = printer.Pdu.VbList(2).Value.ToString()
            ColorPrint = String.Empty
            ColorInk = printer.Pdu.VbList(3).Value.ToString()

            Select Case ColorInk
                Case ResourceStrings.GetString(82437027)
                    ColorPrint = ResourceStrings.GetString(82436987)
                    Exit Select
                Case ResourceStrings.GetString(82437019)
                    ColorPrint = ResourceStrings.GetString(82436983)
                    Exit Select
                Case ResourceStrings.GetString(82437011)
                    ColorPrint = ResourceStrings.GetString(82436965)
                    Exit Select
                Case ResourceStrings.GetString(82437003)
                    ColorPrint = ResourceStrings.GetString(82436958)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    ColorPrint = ResourceStrings.GetString(82436943)
                    Exit Select
            End Select

            szDeviceName = printer.Pdu.VbList(4).Value.ToString()
            szSerialNumber = printer.Pdu.VbList(5).Value.ToString()
            szModel = HexToString(printer.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            szPrinterSupply = HexToString(printer.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            szTotalPrintedPages = CInt(printer.Pdu.VbList(8).Value.ToString())
            szToltalCopyPages = CInt(printer.Pdu.VbList(9).Value.ToString())
            szTotalScanDonePages = CInt(printer.Pdu.VbList(10).Value.ToString())

            'Adds information to the collection to be saved datatable
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82436922) + CStr(szTotalPrintedPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82443894) + CStr(szToltalCopyPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82443870) + CStr(szTotalScanDonePages))

            Try

                Dim getscreen As Integer
                getscreen = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336593))
                Dim szTotalDiscPaperJam As Integer
                szTotalDiscPaperJam = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336552))
                Dim szCaptureJam As Integer
                szCaptureJam = getscreen - szTotalDiscPaperJam
                Dim szTotalDiscDocumentFeeder As Integer
                szTotalDiscDocumentFeeder = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336515))
                Dim szTotalDiscAutomaticDocument As Integer
                szTotalDiscAutomaticDocument = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336986))
                Dim szAutomaticDocument = szTotalDiscDocumentFeeder - szTotalDiscAutomaticDocument
                Dim szTotalDiscJamPrint As Integer
                szTotalDiscJamPrint = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336949))
                Dim szTotalDiscJamCopy As Integer
                szTotalDiscJamCopy = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336908))
                Dim szJamCopyPrint As Integer
                szJamCopyPrint = szTotalDiscJamPrint - szTotalDiscJamCopy
                Dim szTotalDiscTonerLow As Integer
                szTotalDiscTonerLow = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336871))
                Dim szTotalDiscTonerOUt As Integer
                szTotalDiscTonerOUt = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336830))
                Dim szeTonerTotal = szTotalDiscTonerLow - szTotalDiscTonerOUt
                Dim szTotalDiscOpenCoverPrint As Integer
                szTotalDiscOpenCoverPrint = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336777))
                Dim szTotalDiscCoverClosed As Integer
                szTotalDiscCoverClosed = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337248))
                Dim szJamCoverClosed = szTotalDiscOpenCoverPrint - szTotalDiscCoverClosed
                Dim szTotalDiscCroosCarriage As Integer
                szTotalDiscCroosCarriage = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337211))
                Dim szTotalDiscPaparJam As Integer
                szTotalDiscPaparJam = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337170))
                Dim szcrooCarriageTotal = szTotalDiscCroosCarriage - szTotalDiscPaparJam
                Dim szTotalDiscOpenCoverPrinter As Integer
                szTotalDiscOpenCoverPrinter = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337133))
                Dim szTotalDiscCoverClosePrinter As Integer
                szTotalDiscCoverClosePrinter = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337092))
                Dim szCoverClosePrint = szTotalDiscOpenCoverPrinter - szTotalDiscCoverClosePrinter
                Dim szTotalDiscInternalTray As Integer
                szTotalDiscInternalTray = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337055))
                Dim szTotalDiscExternalTray As Integer
                szTotalDiscExternalTray = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82337526))
                Dim szDiscodandoTray = szTotalDiscInternalTray - szTotalDiscExternalTray

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82380239) + CStr(getscreen))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82380222) + CStr(szCaptureJam))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82380196) + CStr(szTotalDiscPaperJam))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82379870) + CStr(szTotalDiscDocumentFeeder))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82380173) + CStr(szAutomaticDocument))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82380147) + CStr(szTotalDiscAutomaticDocument))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82392937) + CStr(szTotalDiscJamPrint))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330673) + CStr(szJamCopyPrint))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330663) + CStr(szTotalDiscJamCopy))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337453) + CStr(szTotalDiscTonerLow))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337413) + CStr(szeTonerTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337436) + CStr(szTotalDiscTonerOUt))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82349351) + CStr(szTotalDiscOpenCoverPrint))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330775) + CStr(szJamCoverClosed))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330749) + CStr(szTotalDiscCoverClosed))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82395569) + CStr(szTotalDiscCroosCarriage))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330722) + CStr(szcrooCarriageTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82330696) + CStr(szTotalDiscPaparJam))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337387) + CStr(szTotalDiscOpenCoverPrinter))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337343) + CStr(szCoverClosePrint))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337360) + CStr(szTotalDiscCoverClosePrinter))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82401323) + CStr(szTotalDiscInternalTray))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337285) + CStr(szDiscodandoTray))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82337307) + CStr(szTotalDiscExternalTray))

            Catch ex As Exception
            End Try

            Try

                Dim strHTML As String
                _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82333857))
                Dim printerAddress As System.Net.IPAddress = Nothing
                System.Net.IPAddress.TryParse(ipAddress, printerAddress)
                Dim validation As System.Net.Security.RemoteCertificateValidationCallback = _
                    Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors) As Boolean
                        If policyErrors = System.Net.Security.SslPolicyErrors.None Then
                            Return True
                        End If
                        'The polled printer is reached by its address and presents a self-signed certificate
                        Dim request As System.Net.HttpWebRequest = TryCast(sender, System.Net.HttpWebRequest)
                        Dim hostAddress As System.Net.IPAddress = Nothing
                        Return request IsNot Nothing AndAlso printerAddress IsNot Nothing AndAlso System.Net.IPAddress.TryParse(request.RequestUri.Host, hostAddress) AndAlso hostAddress.Equals(printerAddress)
                    End Function
                Dim webClient As New DeviceWebClient(validation)
                strHTML = webClient.DownloadString(ResourceStrings.GetString(82389888) + ipAddress + ResourceStrings.GetString(82335791))

                strHTML = strHTML.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))
                Dim topicAreaList As New ArrayList
                topicAreaList.Clear()
                topicAreaList.AddRange(strHTML.Split("$"))

                Dim areaIndex As Integer = 0
                For Each area As Object In topicAreaList
                    _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82334167) + CStr(areaIndex) + ResourceStrings.GetString(82414441) & area)
                    areaIndex += 1
                Next

                Dim PageCountTotal As Integer = CInt(onlyNumber(CStr(topicAreaList(221)))) + CInt(onlyNumber(CStr(topicAreaList(227))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82437485) + CStr(PageCountTotal))
                Dim PageCountTotalBlack As Integer = CInt(onlyNumber(CStr(topicAreaList(197)))) + CInt(onlyNumber(CStr(topicAreaList(203))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82437526) + CStr(PageCountTotalBlack))
                Dim PageCountTotalColor As Integer = CInt(onlyNumber(CStr(topicAreaList(209)))) + CInt(onlyNumber(CStr(topicAreaList(215))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82437499) + CStr(PageCountTotalColor))
                Dim TotalDigitalisadas As Integer = szTotalPrintedPages - (PageCountTotalBlack + PageCountTotalColor)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82437538) + CStr(TotalDigitalisadas))

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82407319) + ex.Message)
            End Try

            Try

                szFirmware = String.Empty
                Dim PrinterSerialNumber As String
                PrinterSerialNumber = CStr(_dh.Spl_Serial_Doc)
                Dim ReplacementPart2 As String
                ReplacementPart2 = String.Empty
                Dim ConsumableName As String
                ConsumableName = _dh.Ink_Cartridge
                Dim Level_Quantity As Integer
                Level_Quantity = 0
                Dim ReplacementPart1 As String
                ReplacementPart1 = String.Empty

                szFirmware = printer.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Level_Quantity = CInt(printer.Pdu.VbList(12).Value.ToString())
                ReplacementPart1 = _dh.Color_Black
                ReplacementPart2 = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82438990) + CStr(szTotalPrintedPages) + ResourceStrings.GetString(82438990) + szFirmware + ResourceStrings.GetString(82438990) + PrinterSerialNumber + ResourceStrings.GetString(82438990) + ReplacementPart2 + ResourceStrings.GetString(82438990) + ConsumableName + ResourceStrings.GetString(82438990) + CStr(Level_Quantity) + ResourceStrings.GetString(82438990) + ReplacementPart1)
                SaveSupplyLevel(_deviceName, _deviceSerial, InsertDate, szUserName, szIPAddress, szDeviceName, _dh.Ink_Cartridge, _dh.Color_Black, szFirmware, szTotalPrintedPages, PrinterSerialNumber, Level_Quantity)

                szFirmware = printer.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Level_Quantity = CInt(printer.Pdu.VbList(14).Value.ToString())
                ReplacementPart1 = _dh.Color_Cyan
                ReplacementPart2 = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82438990) + CStr(szTotalPrintedPages) + ResourceStrings.GetString(82438990) + szFirmware + ResourceStrings.GetString(82438990) + PrinterSerialNumber + ResourceStrings.GetString(82438990) + ReplacementPart2 + ResourceStrings.GetString(82438990) + ConsumableName + ResourceStrings.GetString(82438990) + CStr(Level_Quantity) + ResourceStrings.GetString(82438990) + ReplacementPart1)
                SaveSupplyLevel(_deviceName, _deviceSerial, InsertDate, szUserName, szIPAddress, szDeviceName, _dh.Ink_Cartridge, _dh.Color_Cyan, szFirmware, szTotalScanDonePages, PrinterSerialNumber, Level_Quantity)

                szFirmware = printer.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Level_Quantity = CInt(printer.Pdu.VbList(16).Value.ToString())
                ReplacementPart1 = _dh.Color_Magenta
                ReplacementPart2 = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82438990) + CStr(szTotalPrintedPages) + ResourceStrings.GetString(82438990) + szFirmware + ResourceStrings.GetString(82438990) + PrinterSerialNumber + ResourceStrings.GetString(82438990) + ReplacementPart2 + ResourceStrings.GetString(82438990) + ConsumableName + ResourceStrings.GetString(82438990) + CStr(Level_Quantity) + ResourceStrings.GetString(82438990) + ReplacementPart1)
                SaveSupplyLevel(_deviceName, _deviceSerial, InsertDate, szUserName, szIPAddress, szDeviceName, _dh.Ink_Cartridge, _dh.Color_Magenta, szFirmware, szTotalScanDonePages, PrinterSerialNumber, Level_Quantity)

                szFirmware = printer.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Level_Quantity = CInt(printer.Pdu.VbList(18).Value.ToString())
                ReplacementPart1 = _dh.Color_Yellow
                ReplacementPart2 = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82438990) + CStr(szTotalPrintedPages) + ResourceStrings.GetString(82438990) + szFirmware + ResourceStrings.GetString(82438990) + PrinterSerialNumber + ResourceStrings.GetString(82438990) + ReplacementPart2 + ResourceStrings.GetString(82438990) + ConsumableName + ResourceStrings.GetString(82438990) + CStr(Level_Quantity) + ResourceStrings.GetString(82438990) + ReplacementPart1)
                SaveSupplyLevel(_deviceName, _deviceSerial, InsertDate, szUserName, szIPAddress, szDeviceName, _dh.Ink_Cartridge, _dh.Color_Yellow, szFirmware, szTotalScanDonePages, PrinterSerialNumber, Level_Quantity)

                szFirmware = _dh.Waste_Ink
                Level_Quantity = QueryValueInt(ipAddress, Community, Version, ResourceStrings.GetString(82336463))
                ReplacementPart1 = _dh.Color_Na
                ReplacementPart2 = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + szDate + ResourceStrings.GetString(82438990) + szDeviceName + ResourceStrings.GetString(82438990) + CStr(szTotalPrintedPages) + ResourceStrings.GetString(82438990) + szFirmware + ResourceStrings.GetString(82438990) + PrinterSerialNumber + ResourceStrings.GetString(82438990) + ReplacementPart2 + ResourceStrings.GetString(82438990) + _dh.Waste_Ink + ResourceStrings.GetString(82438990) + CStr(Level_Quantity) + ResourceStrings.GetString(82438990) + ReplacementPart1)
                SaveSupplyLevel(_deviceName, _deviceSerial, InsertDate, szUserName, szIPAddress, szDeviceName, _dh.Waste_Ink, _dh.Color_Na, szFirmware, szTotalPrintedPages, PrinterSerialNumber, Level_Quantity)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Alertas = GetDeviceAlerts(ipAddress, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, Community, Version, szDeviceName, _deviceName, _deviceSerial, szTotalPrintedPages)

            Try

                WriteXMLData(ipAddress, Community, Version, szIPAddress, szUserName, szDeviceName, szDate)
                SaveInventoryReport(_deviceName, _deviceSerial, szDate, szIPAddress, szUserName, szDeviceName, szSerialNumber, szFlagStatus, ColorPrint, szModel, szPrinterSupply, ipAddress, szPrinterStatus, insertSQL, SQL)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
