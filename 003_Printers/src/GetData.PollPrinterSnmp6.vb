Imports TorneRo.Resources.Library
Imports System.Net
Imports System.IO
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollPrinterSnmp6(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal enabled As Boolean)

        _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "1") 'DEBUG

        Try
            Dim communityString As OctetString
            communityString = New OctetString(community)

            Dim agentParams As AgentParameters
            agentParams = New AgentParameters(communityString)

            Dim levelOid As String = "1.3.6.1.2.1.43.11.1.1.6"
            Dim capacityOid As String = "1.3.6.1.2.1.43.11.1.1.8"
            Dim timeStamp As String = Format(DateTime.Now, "MM/dd/yyyy HH:mm:ss")
            Dim dateStamp As String = Format(DateTime.Now, "MM/dd/yyyy")

            _reportLines.Clear()

            Dim response As Object

            Select Case versionText.ToUpper.Trim
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentIp As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            Dim request As New Pdu(PduType.Get)
            request.VbList.Add("1.3.6.1.3.6042.1.7") 'Machine Serial Number
            request.VbList.Add("1.3.6.1.2.1.1.6.0") 'Location
            request.VbList.Add("1.3.6.1.3.6042.1.8") 'Product Number
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6") 'Printer/CartInkLevel
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.7") 'Printer/ConsoleDisplayBufferText
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8") 'Printer/CartMaxCapacity

            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim serialNumber As String = (response.VbList.Item(0)).Value.ToString   'Status,Machine Serial Number
            Dim colors As String = "Black/Cyan/Magenta/Yellow"
            Dim location As String = (response.VbList.Item(1)).Value.ToString   'Description,Location
            Dim productName As String = (response.VbList.Item(2)).Value.ToString   'Name,Product Name

            Dim cartridgeInfo As String = HexToString(((response.VbList.Item(4)).Value).ToString().Replace("Manufacturer:", String.Empty).Replace("Model:", String.Empty).Replace("Serial number:", String.Empty).Replace("Firmware version:", String.Empty).Replace("Health:", String.Empty))    'Printer/ConsoleDisplayBufferText
            Dim capacityInfo As String = HexToString(((response.VbList.Item(5)).Value).ToString().Replace("Manufacturer:", String.Empty).Replace("Model:", String.Empty).Replace("Serial number:", String.Empty).Replace("Firmware version:", String.Empty).Replace("Health:", String.Empty))    'Printer/CartMaxCapacity

            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, serialNumber)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, colors)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, location)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, productName)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, cartridgeInfo)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, capacityInfo)

            Dim status As String = String.Empty
            Dim displayCode As String = (response.VbList.Item(3)).Value.ToString   'Printer/CartInkLevel

            Select Case displayCode
                Case "4.2.35.16.2"
                    status = "Ready"
                Case "4.2.35.16.2.1"
                    status = "Warming up"
                Case "4.2.35.16.2.2"
                    status = "Printing"
                Case "4.2.35.16.2.3"
                    status = "Idle"
                Case "4.2.35.16.2.4"
                    status = "Unknown"
            End Select

            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, status)

            'Web Request For Black
            Try
                Dim level As Integer = Nothing
                Dim trainingLevel As Integer = Nothing
                Dim density As Integer = Nothing
                Dim sensorLevel As Integer = Nothing
                Dim sensorTrainingLevel As Integer = Nothing
                Dim sensorDensity As Integer = Nothing
                Dim headTypeCode As Integer = Nothing
                Dim headInkLevel As Integer = Nothing
                Dim maxCapacity As Integer
                Dim client As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                Dim xmlText As String = client.DownloadString("https://" & hostAddress & "/DevMgmt/ConsumableConfigDyn.xml")
                client.Dispose()

                If Directory.Exists(My.Application.Info.DirectoryPath & "\Printer-Data").Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Printer-Data")
                End If

                Dim dataFile As String = My.Application.Info.DirectoryPath & "\Printer-Data\" & hostAddress & "_" & Format(DateTime.Now, "dd-MMM-yyyy") & ".xml"
                Try
                File.WriteAllText(dataFile, xmlText.Replace("ï»¿", String.Empty).Replace("ï»", String.Empty))

                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(dataFile)

                level = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesLevel").InnerText)
                trainingLevel = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesCapacityTrainingLevel").InnerText)
                density = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesMarkerDensity").InnerText)
                maxCapacity = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("dd:markerSuppliesMaxCapacity").ChildNodes(0).InnerText)

                If _deviceName.ToUpper.Equals("REPLACE") And level < maxCapacity Then
                    level = maxCapacity
                End If

                If _deviceName.ToUpper.Equals("REFILL") And level < maxCapacity Then
                    level = maxCapacity
                End If

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Level;" & CStr(level))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Max Cartridge Capacity;" & CStr(trainingLevel))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Density;" & CStr(density))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Total;" & CStr(CInt(density + trainingLevel)))

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Status (%);" & CStr(maxCapacity))

                sensorLevel = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:binarySensor").SelectSingleNode("dd:markerSuppliesLevel").InnerText)
                sensorTrainingLevel = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:binarySensor").SelectSingleNode("dd:markerSuppliesCapacityTrainingLevel").InnerText)
                sensorDensity = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:binarySensor").SelectSingleNode("dd:markerSuppliesMarkerDensity").InnerText)

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Capacity Level;" & CStr(sensorLevel))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Capacity Max Level;" & CStr(sensorTrainingLevel))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Capacity Density;" & CStr(sensorDensity))

                headTypeCode = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:tag").SelectSingleNode("cc:Result").InnerText)
                headInkLevel = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumableHeadInk").SelectSingleNode("dd:markerSuppliesLevel").InnerText)

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Head Ink;Remaining Capacity;" & CStr(headInkLevel))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Head Ink;Head Type Code;" & CStr(headTypeCode))

                Finally
                    File.Delete(dataFile)
                End Try

                Call HP_Ink_OfficeJet_MCYK_XML(hostAddress, dateStamp, serialNumber, cartridgeInfo, level, density)

                Call WriteXMLData(hostAddress, community, versionText, colors, serialNumber, cartridgeInfo, timeStamp)

                Call SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, colors, serialNumber, cartridgeInfo, capacityInfo, productName, status, String.Empty, String.Empty, hostAddress, location, levelOid, capacityOid)

            Catch ex As Exception
                _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "Web Data Collect Error - " & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "SNMP Error")
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, ex.Message)
        End Try

    End Sub

    Private Sub PollPrinterSnmpFallback(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal enabled As Boolean)

        _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "1") 'DEBUG

        Try
            Dim communityString As OctetString
            communityString = New OctetString(community)

            Dim agentParams As AgentParameters
            agentParams = New AgentParameters(communityString)

            Dim levelOid As String = "1.3.6.1.2.1.43.11.1.1.6"
            Dim capacityOid As String = "1.3.6.1.2.1.43.11.1.1.8"
            Dim timeStamp As String = Format(DateTime.Now, "MM/dd/yyyy HH:mm:ss")
            Dim dateStamp As String = Format(DateTime.Now, "MM/dd/yyyy")

            _reportLines.Clear()

            Dim response As Object

            Select Case versionText.ToUpper.Trim
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentIp As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            Dim request As New Pdu(PduType.Get)
            request.VbList.Add("1.3.6.1.3.6042.1.7") 'Machine Serial Number
            request.VbList.Add("1.3.6.1.2.1.1.6.0") 'Location
            request.VbList.Add("1.3.6.1.3.6042.1.8") 'Product Number
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6") 'Printer/CartInkLevel
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.7") 'Printer/ConsoleDisplayBufferText
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8") 'Printer/CartMaxCapacity

            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim serialNumber As String = (response.VbList.Item(0)).Value.ToString   'Status,Machine Serial Number
            Dim colors As String = "Black/Cyan/Magenta/Yellow"
            Dim location As String = (response.VbList.Item(1)).Value.ToString   'Description,Location
            Dim productName As String = (response.VbList.Item(2)).Value.ToString   'Name,Product Name

            Dim cartridgeInfo As String = HexToString(((response.VbList.Item(4)).Value).ToString().Replace("Manufacturer:", String.Empty).Replace("Model:", String.Empty).Replace("Serial number:", String.Empty).Replace("Firmware version:", String.Empty).Replace("Health:", String.Empty))    'Printer/ConsoleDisplayBufferText
            Dim capacityInfo As String = HexToString(((response.VbList.Item(5)).Value).ToString().Replace("Manufacturer:", String.Empty).Replace("Model:", String.Empty).Replace("Serial number:", String.Empty).Replace("Firmware version:", String.Empty).Replace("Health:", String.Empty))    'Printer/CartMaxCapacity

            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, serialNumber)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, colors)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, location)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, productName)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, cartridgeInfo)
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, capacityInfo)

            Dim status As String = String.Empty
            Dim displayCode As String = (response.VbList.Item(3)).Value.ToString   'Printer/CartInkLevel

            Select Case displayCode
                Case "4.2.35.16.2"
                    status = "Ready"
                Case "4.2.35.16.2.1"
                    status = "Warming up"
                Case "4.2.35.16.2.2"
                    status = "Printing"
                Case "4.2.35.16.2.3"
                    status = "Idle"
                Case "4.2.35.16.2.4"
                    status = "Unknown"
            End Select

            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, status)

            'Web Request For Black
            Try
                Dim level As Integer = Nothing
                Dim trainingLevel As Integer = Nothing
                Dim density As Integer = Nothing
                Dim maxCapacity As Integer
                Dim client As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                Dim xmlText As String = client.DownloadString("https://" & hostAddress & "/DevMgmt/ConsumableConfigDyn.xml")
                client.Dispose()

                If Directory.Exists(My.Application.Info.DirectoryPath & "\Printer-Data").Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Printer-Data")
                End If

                Dim dataFile As String = My.Application.Info.DirectoryPath & "\Printer-Data\" & hostAddress & "_" & Format(DateTime.Now, "dd-MMM-yyyy") & ".xml"
                Try
                File.WriteAllText(dataFile, xmlText.Replace("ï»¿", String.Empty).Replace("ï»", String.Empty))

                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(dataFile)

                level = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesLevel").InnerText)
                trainingLevel = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesCapacityTrainingLevel").InnerText)
                density = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("cc:consumable").SelectSingleNode("dd:markerSuppliesMarkerDensity").InnerText)
                maxCapacity = CInt(xmlDoc.SelectSingleNode("/cc:consumableConfig").SelectSingleNode("dd:markerSuppliesMaxCapacity").ChildNodes(0).InnerText)

                If _deviceName.ToUpper.Equals("REPLACE") And level < maxCapacity Then
                    level = maxCapacity
                End If

                If _deviceName.ToUpper.Equals("REFILL") And level < maxCapacity Then
                    level = maxCapacity
                End If

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Level;" & CStr(level))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Max Cartridge Capacity;" & CStr(trainingLevel))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Density;" & CStr(density))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Cartridge Total;" & CStr(CInt(density + trainingLevel)))

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & cartridgeInfo & ";Black;Status (%);" & CStr(maxCapacity))

                Finally
                    File.Delete(dataFile)
                End Try

                Call HP_Ink_OfficeJet_MCYK_XML(hostAddress, dateStamp, serialNumber, cartridgeInfo, level, density)

                Call WriteXMLData(hostAddress, community, versionText, colors, serialNumber, cartridgeInfo, timeStamp)

                Call SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, colors, serialNumber, cartridgeInfo, capacityInfo, productName, status, String.Empty, String.Empty, hostAddress, location, levelOid, capacityOid)

            Catch ex As Exception
                _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "Web Data Collect Error - " & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, "SNMP Error")
            _logger.TraceLog("HP Ink OfficeJet " & hostAddress, ex.Message)
        End Try

    End Sub

End Class
