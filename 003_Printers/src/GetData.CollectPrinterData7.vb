' Polls one printer over SNMP with a single GET and turns the reply into report lines, supply
' records and an inventory report, in two variants that differ in the OIDs they request and in
' where the supply levels come from. Each method builds community-based agent parameters, picks
' the SNMP version from a text setting, sends one GET to UDP port 161 and then reads the reply
' only by position in the variable-binding list, so the order of the VbList.Add calls and the
' indexes read later must change together. Both fill the shared _reportLines list and end by
' calling WriteXMLData and then SaveInventoryReport. Failures are written to _errorLog as a
' bracketed block and flushed with GravaLogError.
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.ServiceProcess

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads a 16-value GET reply in which index 15 is a text blob that holds the supply levels. It
    ''' parses four supplies from that blob, adds each to _detailLines and passes it to
    ''' SaveSupplyLevel. Only SnmpException is caught at this level, so a conversion error in the
    ''' counter reads below reaches the caller.
    ''' </summary>
    Private Sub CollectPrinterData7(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            ' DeviceHomolog is assigned before any SNMP work, so it is already set when the
            ' request later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim packet As SnmpSharpNet.SnmpPacket
            Dim request As SnmpSharpNet.Pdu

            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)

            ' reportName and reportFile are used only as the last two arguments of
            ' SaveInventoryReport.
            Dim reportName As String = ResourceStrings.GetString(82439336)
            Dim reportFile As String = ResourceStrings.GetString(82437233)

            ' timestamp goes into every report and detail line, into WriteXMLData and into
            ' SaveInventoryReport; dateStamp uses a second format string and goes only to
            ' SaveSupplyLevel.
            Dim timestamp As String = Format$(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format$(Date.Now, ResourceStrings.GetString(82413824))

            ' _reportLines holds one device at a time and is emptied on every call; _detailLines
            ' is not cleared by this method, so it keeps entries from earlier calls.
            _reportLines.Clear()

            ' The trimmed, upper-cased setting is compared with three resource strings; if none
            ' matches, agentParams keeps the version it was constructed with.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    'set SNMP version to 1
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    'set SNMP version to 2
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2

                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    'set SNMP version to 3
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3

                    packet = New SnmpV3Packet
            End Select

            'create SNMP agent connection
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)

            ' Agent at port 161, 2000 ms timeout and 1 retry, so an agent that does not answer
            ' costs about two timeouts before the request fails.
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            'create new GET pdu (request) and specify what Oid types to retrieve
            request = New Pdu(PduType.Get)
            ' The position of each Add is the index read from packet.Pdu.VbList below: 0 and 1 are
            ' text fields, 2–6 are passed to the inventory report, 7 is the status code, 8–14 are
            ' integer counters and 15 is the supply blob.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82398048))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82397953))
            request.VbList.Add(ResourceStrings.GetString(82398421))
            request.VbList.Add(ResourceStrings.GetString(82398361))
            request.VbList.Add(ResourceStrings.GetString(82398317))
            request.VbList.Add(ResourceStrings.GetString(82398256))
            request.VbList.Add(ResourceStrings.GetString(82398215))
            request.VbList.Add(ResourceStrings.GetString(82397575))

            'make SNMP request
            Try
                ' The reply replaces the packet made in the Select; Close in the Finally releases
                ' the UDP target whether Request returns or throws.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim statusText As String = String.Empty
            ' Index 7 is matched against five known codes, each giving its own text; any other
            ' code leaves statusText empty.
            Dim statusCode As String = packet.Pdu.VbList(7).Value.ToString
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            Dim deviceInfo, value6, value5, firstValueText, supplyData, firstValue As String

            value6 = String.Empty
            value5 = String.Empty

            ' Index 15 is kept as raw text and is parsed only inside the supply block below.
            supplyData = packet.Pdu.VbList(15).Value.ToString

            firstValue = packet.Pdu.VbList(0).Value.ToString

            Try
                value6 = packet.Pdu.VbList(6).Value.ToString
            Catch
                value6 = packet.Pdu.VbList(6).Value.ToString
            End Try

            Try
                value5 = packet.Pdu.VbList(5).Value.ToString
            Catch
                value5 = packet.Pdu.VbList(5).Value.ToString
            End Try

            firstValueText = packet.Pdu.VbList(0).Value.ToString

            Dim firstValueParts() As String
            ' Only element 0 of this split is used later. Splitting on a single space always gives
            ' at least one element, even for an empty value, so index 0 exists.
            firstValueParts = firstValueText.Split(New Char() {" "c})

            deviceInfo = packet.Pdu.VbList(1).Value.ToString
            Dim value2 As String = packet.Pdu.VbList(2).Value.ToString

            Dim value3 As String = packet.Pdu.VbList(3).Value.ToString
            Dim value4 As String = packet.Pdu.VbList(4).Value.ToString

            ' CInt throws when a counter is not numeric; that exception is not an SnmpException
            ' and leaves the method before any report line is added.
            Dim value8 As Integer = CInt(packet.Pdu.VbList(8).Value.ToString)
            Dim value9 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString)
            Dim value10 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)
            Dim value11 As Integer = CInt(packet.Pdu.VbList(11).Value.ToString)
            Dim value12 As Integer = CInt(packet.Pdu.VbList(12).Value.ToString)
            Dim value13 As Integer = CInt(packet.Pdu.VbList(13).Value.ToString)
            Dim value14 As Integer = CInt(packet.Pdu.VbList(14).Value.ToString)

            ' Every report line has the same prefix (device name, serial, timestamp, deviceInfo
            ' joined by one separator string), then a per-counter label string and the counter
            ' value.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82436922) + CStr(value8))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82437538) + CStr(value9))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82437526) + CStr(value10))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82437499) + CStr(value11))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82398666) + CStr(value12))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82398654) + CStr(value13))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82398626) + CStr(value14))

            ' Adds the counters from indexes 12, 13 and 14; for example 100 + 50 + 25 gives a
            ' total line of 175.
            Dim valueTotal As Integer = value14 + value13 + value12

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82437485) + CStr(valueTotal))

            Dim supplyDescription, supplyCode, supplyExtra, supplyType, supplyColor As String
            Dim supplyLevel As Integer

            ' All four supplies share one Try, so a parse failure on one skips the supplies after
            ' it, while those already added to _detailLines and saved stay recorded.
            Try

                supplyDescription = ResourceStrings.GetString(82391830)
                supplyCode = String.Empty
                supplyExtra = String.Empty
                'Toner
                supplyType = _dh.Toner
                ' Finds a marker in the blob, takes 20 characters from it, keeps characters 15–19,
                ' removes one resource string and reads the rest as hexadecimal, then divides by
                ' 100. For example, if that leaves 1F40, this gives 8000 / 100 = 80; CInt rounds
                ' halves to even, so 8050 gives 80. A missing marker makes IndexOf return -1 and
                ' Substring throw, which lands in the Catch below.
                supplyLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                supplyColor = _dh.Color_Black

                ' Detail lines extend the report-line prefix with the first counter (index 8),
                ' description, code, extra, type, level and color, all joined by the same
                ' separator.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82438990) + CStr(value8) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + supplyExtra + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                ' Receives dateStamp rather than timestamp, the full first value and its first
                ' word, and the index-8 counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, firstValueParts(0), deviceInfo, supplyType, supplyColor, supplyDescription, value8, supplyCode, supplyLevel)

                'Drum
                supplyType = _dh.Drum_Photoconductor
                supplyDescription = ResourceStrings.GetString(82392307)
                supplyCode = String.Empty
                supplyColor = _dh.Color_Black
                supplyExtra = String.Empty
                ' The drum level is parsed the same way as the toner level, starting from its own
                ' marker string.
                supplyLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82438990) + CStr(value8) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + supplyExtra + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, firstValueParts(0), deviceInfo, supplyType, supplyColor, supplyDescription, value8, supplyCode, supplyLevel)

                ' The laser and fuser entries use _dh.Color_Na, unlike the two black entries
                ' above.
                supplyType = _dh.Laser
                supplyDescription = ResourceStrings.GetString(82392282)
                supplyCode = String.Empty
                supplyColor = _dh.Color_Na
                supplyExtra = String.Empty
                supplyLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82438990) + CStr(value8) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + supplyExtra + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, firstValueParts(0), deviceInfo, supplyType, supplyColor, supplyDescription, value8, supplyCode, supplyLevel)

                supplyType = _dh.Fuser
                supplyDescription = ResourceStrings.GetString(82392260)
                supplyCode = String.Empty
                supplyColor = _dh.Color_Na
                supplyExtra = String.Empty
                supplyLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82438990) + CStr(value8) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + supplyExtra + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, firstValueParts(0), deviceInfo, supplyType, supplyColor, supplyDescription, value8, supplyCode, supplyLevel)
            Catch supplyError As Exception
                ' The error block is bracketed by one separator line, records two timestamped
                ' lines (a fixed message, then the exception text) and is flushed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82398203))

                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + supplyError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' This runs even when the supply block failed. WriteXMLData goes first, so if it
            ' throws, SaveInventoryReport is skipped.
            Try

                ' Receives the first word of the index-0 value and also the full text, both taken
                ' from the same reply.
                WriteXMLData(ipAddress, community, version, firstValueParts(0), firstValueText, deviceInfo, timestamp)

                ' Index 6 is passed before index 5 here; CollectPrinterStatus3 asks for those two
                ' OIDs in the opposite order and passes them in the opposite order too, so each
                ' OID reaches the same parameter in both methods.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, firstValueParts(0), firstValueText, deviceInfo, value2, value4, statusText, value6, value5, ipAddress, value3, reportName, reportFile)

            Catch saveError As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))

                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + saveError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP failures, including a timeout from Request, also log the target address, so the
            ' entry can be traced to a device; nothing is added to _reportLines in that case.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82398601))

            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Sends a 12-value GET. It adds four more values read through QueryValueInt, writes five
    ''' report lines and hands supplies, alerts and events to ReadSupplyLevels, GetDeviceAlerts and
    ''' _deviceEvents. Then it saves the same way as CollectPrinterData7, without its own supply
    ''' parsing.
    ''' </summary>
    Private Sub CollectPrinterStatus3(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)


        Try

            ' Declared As Object, so packet.Pdu.VbList below is resolved by late binding at run
            ' time.
            Dim packet As Object
            Dim request As SnmpSharpNet.Pdu

            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)

            Dim reportName As String = ResourceStrings.GetString(82443000)
            Dim reportFile As String = ResourceStrings.GetString(82437233)

            Dim timestamp As String = Format$(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    'set SNMP version to 1
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1

                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    'set SNMP version to 2
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2

                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    'set SNMP version to 3
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3

                    packet = New SnmpV3Packet
            End Select

            'create SNMP agent connection
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)

            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            'create new GET pdu (request) and specify what Oid types to retrieve
            request = New SnmpSharpNet.Pdu(PduType.Get)
            ' Same first five OIDs as in CollectPrinterData7. Indexes 5 and 6 are swapped, index 7
            ' here is the OID that CollectPrinterData7 reads as its first counter (index 8), and
            ' index 11 here is its status-code OID (index 7).
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82398048))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82397953))
            request.VbList.Add(ResourceStrings.GetString(82392996))
            request.VbList.Add(ResourceStrings.GetString(82398531))
            request.VbList.Add(ResourceStrings.GetString(82436139))

            'make SNMP request
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim statusText As String = String.Empty
            ' The status code is read from index 11 here and mapped through the same five codes;
            ' an unknown code leaves the text empty.
            Dim statusCode As String = packet.Pdu.VbList(11).Value.ToString
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            ' value7 is the counter written with the same label that CollectPrinterData7 uses for
            ' its index-8 counter, and it is passed on to the event collector below.
            Dim value7 As Integer = CInt(packet.Pdu.VbList(7).Value.ToString)
            ' Each combined count is the sum of two QueryValueInt results for separate OIDs, for
            ' example 1200 + 300 = 1500. combinedCount1 is also the count handed to
            ' ReadSupplyLevels.
            Dim combinedCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392735)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392781))
            Dim combinedCount2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392361)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392827))
            Dim value9 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString)
            Dim value10 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)

            ' A fixed resource string takes the place of the first word of index 0 that
            ' CollectPrinterData7 passes to WriteXMLData and SaveInventoryReport.
            Dim supplyText As String = ResourceStrings.GetString(82391832)
            Dim firstValue As String = packet.Pdu.VbList(0).Value.ToString

            Dim deviceInfo As String = packet.Pdu.VbList(1).Value.ToString
            Dim value2 As String = packet.Pdu.VbList(2).Value.ToString
            Dim value3 As String = packet.Pdu.VbList(3).Value.ToString
            Dim value4 As String = packet.Pdu.VbList(4).Value.ToString
            Dim value5 As String = packet.Pdu.VbList(5).Value.ToString
            Dim value6 As String = packet.Pdu.VbList(6).Value.ToString

            ' The five report lines use the same prefix format as CollectPrinterData7, with their
            ' own label strings; combinedCount2 is written before combinedCount1.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82436922) + CStr(value7))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82443894) + CStr(combinedCount2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82443870) + CStr(combinedCount1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82380222) + CStr(value9))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceInfo + ResourceStrings.GetString(82380196) + CStr(value10))

            ' If any of these three calls throws an SnmpException, the outer handler logs it and
            ' the save step below is skipped.
            ReadSupplyLevels(ipAddress, community, version, combinedCount1)

            ' The results are stored in Alertas and Eventos; the event collector also gets
            ' deviceInfo, name, serial and the index-7 counter.
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, deviceInfo, _deviceName, _deviceSerial, value7)

            ' As in CollectPrinterData7, WriteXMLData runs first, so an exception there skips
            ' SaveInventoryReport and is logged by the Catch below.
            Try

                WriteXMLData(ipAddress, community, version, supplyText, firstValue, deviceInfo, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, supplyText, firstValue, deviceInfo, value2, value4, statusText, value5, value6, ipAddress, value3, reportName, reportFile)

            Catch saveError As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))

                _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + saveError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Same log layout as the SNMP handler of CollectPrinterData7 but with its own message
            ' string, so the two collectors can be told apart in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82398484))

            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
            _errorLog.Add(Format$(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub

End Class
