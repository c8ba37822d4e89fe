' Polls one printer over SNMP with a single GET, turns the reply into counter report lines, reads
' toner and imaging-unit levels from an XML page over HTTP, then stores supply data, alerts,
' events and an inventory record. _reportLines and _detailLines are cleared first, so after the
' call they hold only this poll's lines. Each later stage sits in its own Try, so a failure there
' adds bracketed entries to _errorLog, calls GravaLogError, and lets the next stage run. Only
' SnmpException is caught for the whole method; other errors outside those inner blocks propagate
' to the caller.
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub PollDevice76(ipAddress As String, community As String, version As String, flag As Boolean)
        Try
            Dim snmpPacket As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim printerStatus, currentDateTime, statusMessage As String
            Dim totalCount As Integer
            Dim statusCode As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim firstCounter, secondCounter As Integer
            Dim deviceId, deviceModel As String
            Dim xmlLines() As String
            Dim supplyValue, serialDoc, tonerName As String
            Dim supplyLevel As Integer
            Dim colorName As String

            Dim communityString As New SnmpSharpNet.OctetString(community) 'community
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            ' These two values are only passed through to SaveInventoryReport at the end.
            Dim firstField As String = ResourceStrings.GetString(82439336)
            Dim secondField As String = ResourceStrings.GetString(82439333)

            ' currentDateTime stamps every report, detail and XML line; currentDate, without time,
            ' goes only to SaveSupplyLevel.
            currentDateTime = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            Dim currentDate As String = Format(DateTime.Now, "yyyy/MM/dd")

            ' Clearing here discards the previous device's lines, because both lists are shared
            ' fields reused for each poll.
            _reportLines.Clear()
            _detailLines.Clear()

            'SNMP version
            Select Case version.ToUpper.Trim
                Case "V1"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    snmpPacket = New SnmpSharpNet.SnmpV1Packet()
                Case "V2C"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    snmpPacket = New SnmpSharpNet.SnmpV2Packet()
                Case "V3"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    snmpPacket = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'SNMP agent
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)

            'SNMP target
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            'SNMP packet
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' VbList keeps insertion order, so the reply is read by position: index 0 is this
            ' first OID and index 12 is the last one added.
            requestPdu.VbList.Add(".1.3.6.1.4.1.641.2.2.2.3.0")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.5.1.1.16.1")
            requestPdu.VbList.Add(".1.3.6.1.4.1.641.2.5.2.0")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.18.1.1.8.1.1")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.1")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.2")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.3")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.4")
            requestPdu.VbList.Add(".1.3.6.1.2.1.43.10.2.1.4.1.1")
            requestPdu.VbList.Add(".1.3.6.1.4.1.2385.1.1.2.1.5.1.10.157")
            requestPdu.VbList.Add(".1.3.6.1.4.1.2385.1.1.2.1.5.1.11.157")
            requestPdu.VbList.Add(".1.3.6.1.4.1.2385.1.1.2.1.5.1.14.157")
            requestPdu.VbList.Add(".1.3.6.1.4.1.2385.1.1.2.1.5.1.15.157")

            'SNMP get
            Try
                ' The Finally closes the UDP socket even when Request throws; a timeout then
                ' reaches the outer SnmpException handler. The target waits 2000 ms and retries
                ' once on port 161.
                snmpPacket = target.Request(requestPdu, agentParams) 'GET response packet
            Finally
                target.Close()
            End Try
            deviceId = snmpPacket.Pdu.VbList(0).Value.ToString
            ' The model is a fixed resource string, not a value read from the device.
            deviceModel = ResourceStrings.GetString(82433409)
            Dim nameValue As String = snmpPacket.Pdu.VbList(1).Value.ToString
            Dim stateValue As String = snmpPacket.Pdu.VbList(2).Value.ToString

            statusMessage = String.Empty 'current printer status message
            statusCode = snmpPacket.Pdu.VbList(3).Value.ToString

            'logic for printer status message
            Select Case statusCode
                ' If the reply matches none of the five cases, statusMessage keeps the empty value
                ' set above, and that empty text is what SaveInventoryReport receives.
                Case ResourceStrings.GetString(82437027)
                    statusMessage = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusMessage = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusMessage = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusMessage = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusMessage = ResourceStrings.GetString(82436943)
            End Select

            printerStatus = snmpPacket.Pdu.VbList(4).Value.ToString
            Dim levelValue As String = snmpPacket.Pdu.VbList(5).Value.ToString
            ' Every occurrence of a resource-defined substring is removed from the raw value
            ' before HexToString decodes it; index 7 below is treated the same way.
            Dim decodedText1 As String = HexToString(snmpPacket.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(snmpPacket.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws on non-numeric text, and that exception is not an SnmpException, so it
            ' leaves this method. Indices 9 and 10 are read later inside their own Try.
            totalCount = CInt(snmpPacket.Pdu.VbList(8).Value.ToString)
            firstCounter = CInt(snmpPacket.Pdu.VbList(11).Value.ToString)
            secondCounter = CInt(snmpPacket.Pdu.VbList(12).Value.ToString)

            'use the sum of both counters when it is larger
            If totalCount < firstCounter + secondCounter And _deviceName.Equals("3F") Then
                totalCount = firstCounter + secondCounter
            End If

            'report lines for the counters
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82436922) + totalCount.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82437538) + firstCounter.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82437526) + secondCounter.ToString())

            ' Only device "1F", in any letter case, gets a fourth line with the two counters
            ' summed, for example 700 + 400 = 1100.
            If _deviceName.ToUpper.Equals("1F") Then
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443833) + (secondCounter + firstCounter).ToString())
            End If

            ' Any failure in this block, including a missing page or a reply with fewer than 11
            ' lines, logs an error and adds neither level line, because both values are read
            ' before either Add runs.
            Try
                'supplies
                xmlLines = Web_Request("http://" + ipAddress + "/properties/agentverboseties.xml", "ONC").Split(ControlChars.Cr)
                Dim tonerLevel As Integer = CInt(xmlLines(10))
                Dim drumLevel As Integer = CInt(xmlLines(4))

                'toner and imaging unit levels
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82437499) + tonerLevel.ToString())
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82437485) + drumLevel.ToString())

            Catch ex As Exception
                'write new entry
                _errorLog.Add("[ERROR]")
                ' Each error entry is framed by a pair of "[ERROR]" markers before GravaLogError
                ' writes the log.
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ": Printer_Get | Error in XML batch file")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error: " + ex.Message)
                _errorLog.Add("[ERROR]")

                'save on error log
                GravaLogError()
            End Try

            ' The detail line is added only after SaveSupplyLevel returns. A failure here skips
            ' both.
            Try
                supplyValue = snmpPacket.Pdu.VbList(9).Value.ToString
                ' emptyValue fills a slot in the detail line that has no value for this device.
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                Dim emptyValue As String = String.Empty
                tonerName = _dh.Toner
                ' A non-numeric supply level throws here, so neither SaveSupplyLevel nor the
                ' detail line runs for this poll.
                supplyLevel = CInt(snmpPacket.Pdu.VbList(10).Value.ToString)
                colorName = _dh.Color_Black
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, deviceId, deviceModel, printerStatus, tonerName, colorName, supplyValue, totalCount, serialDoc, supplyLevel)
                ' The detail line uses the same separator as the report lines and records what was
                ' just saved, plus the timestamp.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + currentDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82438990) + totalCount.ToString() + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + emptyValue + ResourceStrings.GetString(82438990) + tonerName + ResourceStrings.GetString(82438990) + supplyLevel.ToString() + ResourceStrings.GetString(82438990) + colorName)
            Catch ex As Exception
                'write new entry
                _errorLog.Add("[ERROR]")
                ' This handler's context message comes from a resource string instead of the
                ' literal text used by the other handlers.
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82346882))
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error: " + ex.Message)
                _errorLog.Add("[ERROR]")

                'save on error log
                GravaLogError()
            End Try

            'get alert messages
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            'get printer events data
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, printerStatus, _deviceName, _deviceSerial, totalCount)

            'save printer data
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(ipAddress, community, version, deviceModel, deviceId, printerStatus, currentDateTime)
                ' levelValue, stateValue and nameValue are the raw SNMP texts from indices 5, 2
                ' and 1, saved without conversion.
                SaveInventoryReport(_deviceName, _deviceSerial, currentDateTime, deviceModel, deviceId, printerStatus, levelValue, stateValue, statusMessage, decodedText1, decodedText2, ipAddress, nameValue, firstField, secondField)
            Catch ex As Exception
                'write new entry
                _errorLog.Add("[ERROR]")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ": pa_grava_equipamento | Error in SQL command")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error: " + ex.Message)
                _errorLog.Add("[ERROR]")

                'save on error log
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            'SNMP error
            'write new entry
            _errorLog.Add("[ERROR]")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ": Printer_Get | SNMP Error")
            ' The SNMP handler also logs the target address, so unreachable devices can be
            ' identified.
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error: " + ipAddress)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error: " + ex.Message)
            _errorLog.Add("[ERROR]")

            'save on error log
            GravaLogError()
        End Try

    End Sub

End Class
