Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Xml

Imports TorneRo.Resources

Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollPrinterOverSnmp(ByVal ip_addr As String, ByVal snmpCommunity As String, ByVal versionSnmp As String, ByVal isColor As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, ResourceStrings.GetString(82358185))

        Dim dataHour As String
        Dim dataHourGet As String
        Dim nomeimpressora As String
        Dim hp_page_1 As String
        Dim hp_page_2 As String

        Dim result As Object

        Try

            Dim ipAdd As New OctetString(snmpCommunity)
            Dim param As New AgentParameters(ipAdd)

            hp_page_1 = ResourceStrings.GetString(82443000)
            hp_page_2 = ResourceStrings.GetString(82439333)

            dataHour = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            dataHourGet = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case versionSnmp.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim printerIp As New SnmpSharpNet.IpAddress(ip_addr)

            'Criação do target
            Dim target As New UdpTarget(CType(printerIp, System.Net.IPAddress), 161, 2000, 1)

            Dim requestPdu As New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            Dim printer_desc As String
            printer_desc = result.Pdu.VbList(0).Value.ToString

            Dim printer_brand As String
            printer_brand = ResourceStrings.GetString(82433432)

            Dim consumable_serial As String
            Dim consumable_cod As String

            consumable_serial = result.Pdu.VbList(1).Value.ToString
            consumable_cod = result.Pdu.VbList(2).Value.ToString

            nomeimpressora = HexToString(result.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim nome_impressora_mac As String
            nome_impressora_mac = HexToString(result.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, printer_desc)
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, printer_brand)
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, consumable_serial)
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, consumable_cod)
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, nomeimpressora)
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, nome_impressora_mac)

            Dim status_printer As String = String.Empty

            Dim cor As String
            cor = result.Pdu.VbList(3).Value.ToString

            Select Case cor
                Case ResourceStrings.GetString(82437027)
                    status_printer = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status_printer = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status_printer = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status_printer = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status_printer = ResourceStrings.GetString(82436943)
            End Select

            Try

                Dim yellowMax As Integer = 0 'nivel da tinta atual que pode raportar a impressora

                Dim yellowMaxModel As Integer = 0

                Dim yellow As Integer = 0 'nivel da tinta atual

                Dim yellowModel As Integer 'nivel da tinta que deve suportar a impressora

                Dim cyanMax As Integer = 0

                Dim cyanMaxModel As Integer = 0

                Dim cyan As Integer = 0

                Dim printheadreals As Integer = 0

                Dim blackReals As Integer = 0

                Dim httpWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip_addr))

                Dim response As String

                response = httpWebClient.DownloadString(ResourceStrings.GetString(82381403) & ip_addr & ResourceStrings.GetString(82370850))

                httpWebClient.Dispose()

                Dim existeXML As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If existeXML Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim fullname_xml As String
                fullname_xml = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & ip_addr & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)

                Try
                File.WriteAllText(fullname_xml, response.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(fullname_xml)

                yellowMax = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371288)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371279)) _
                    .InnerText

                yellowMaxModel = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371288)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371252)) _
                    .InnerText

                yellow = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371288)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371216)) _
                    .InnerText

                yellowModel = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371193)) _
                    .ChildNodes(0).InnerText

                'nivel de tinta correcto
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And yellowMax < yellowModel Then
                    yellowMax = yellowModel
                End If

                'nivel de tinta correcto
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And yellowMax < yellowModel Then
                    yellowMax = yellowModel
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82436922) & yellowMax)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82443894) & yellowMaxModel)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82443870) & yellow)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82443833) & yellow + yellowMaxModel)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82371168) & yellowModel)

                cyanMax = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371149)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371279)) _
                    .InnerText

                cyanMaxModel = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371149)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371252)) _
                    .InnerText

                cyan = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371149)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371216)) _
                    .InnerText

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82437526) & cyanMax)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82407848) & cyanMaxModel)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82407824) & cyan)

                printheadreals = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371112)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371095)) _
                    .InnerText

                blackReals = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371580)) _
                    .SelectSingleNode(ResourceStrings.GetString(82371279)) _
                    .InnerText

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82437499) & blackReals)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHour & ResourceStrings.GetString(82438990) & nomeimpressora & ResourceStrings.GetString(82437485) & printheadreals)

                Finally
                    File.Delete(fullname_xml)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(ip_addr, dataHourGet, printer_desc, nomeimpressora, yellowMax, yellow)

            Catch errWeb As Exception
                _logger.TraceLog(ResourceStrings.GetString(82313796) & ip_addr, ResourceStrings.GetString(82371497) & errWeb.Message)
            End Try

            Try
                WriteXMLData(ip_addr, snmpCommunity, versionSnmp, printer_brand, printer_desc, nomeimpressora, dataHour)

                SaveInventoryReport(_deviceName, _deviceSerial, dataHour, printer_brand, printer_desc, nomeimpressora, nome_impressora_mac, consumable_cod, status_printer, String.Empty, String.Empty, ip_addr, consumable_serial, hp_page_1, hp_page_2)

            Catch errWeb As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & errWeb.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314550) & ip_addr, ex.Message)
        End Try

    End Sub

End Class
