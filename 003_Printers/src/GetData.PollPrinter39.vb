' Polls one printer over SNMP, turns the replies into counter report lines and per-supply detail
' lines, stores supply levels and inventory data, and logs failures. PollPrinter39 sends one Get
' request for a fixed list of identifiers and reads the reply by position. It then makes further
' single-value queries through QueryValueInt and QueryValueText for extra counters and the
' waste-toner readings. It shares class state: it clears and refills _reportLines and
' _detailLines, sets DeviceHomolog, Alertas and Eventos, reads _deviceName, _deviceSerial and _dh,
' and appends to _errorLog before each GravaLogError call. Supply saving, alert collection and the
' XML and inventory writes run in that order, each with its own error handling.
Partial Public Class GetData

#Region "Eventos"

#End Region

#Region "Consulta no Device SNMP V1"

    ''' <summary>
    ''' Every follow-up query reuses host, community and snmpVersion unchanged, so all requests go
    ''' to the same agent with the same credentials and protocol version.
    ''' </summary>
    Private Sub PollPrinter39(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal extended As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level. Other exceptions raised outside
        ' the two inner Try blocks, such as a failed CInt on a counter, leave the method and reach
        ' the caller.
        Try

            ' DeviceHomolog is set before any network work, so it holds this value even when the
            ' request later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim packet
            Dim communityString As SnmpSharpNet.OctetString
            Dim agentParams As SnmpSharpNet.AgentParameters

            communityString = New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            Dim reportTag As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82437233)

            ' The two stamps come from separate Date.Now calls with different formats. timeStamp
            ' goes into the report and detail lines, the XML and the inventory report; dateStamp
            ' is used only by SaveSupplyLevel.
            Dim timeStamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are cleared on every poll so lines from a previously polled device never
            ' carry over. If the request fails, they stay empty.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is matched against three resource strings after upper-casing and
            ' trimming, so case and surrounding spaces do not matter. Each branch sets both the
            ' agent version and the packet class. With no match, agentParams keeps the version it
            ' was constructed with, and packet stays Nothing until Request assigns it.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim targetAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            ' The target sends to UDP port 161 with a 2000 ms timeout and 1 retry.
            Dim target As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)


            Dim request As SnmpSharpNet.Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of these Add calls fixes the VbList positions read below by index (0–7, 10
            ' and 13–24). Adding, removing or reordering an entry shifts every later index and
            ' silently mixes up the values.
            request.VbList.Add(ResourceStrings.GetString(82412659))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82408655))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82408602))
            request.VbList.Add(ResourceStrings.GetString(82408552))
            request.VbList.Add(ResourceStrings.GetString(82408518))
            request.VbList.Add(ResourceStrings.GetString(82408471))
            request.VbList.Add(ResourceStrings.GetString(82408602))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442339))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))
            request.VbList.Add(ResourceStrings.GetString(82442745))
            request.VbList.Add(ResourceStrings.GetString(82442715))
            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437924))
            request.VbList.Add(ResourceStrings.GetString(82437894))
            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442902))
            request.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally closes the target's socket whether or not Request throws. An
                ' SnmpException raised here skips everything else and goes to the outer handler.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim reportType As String = ResourceStrings.GetString(82349226)
            ' Every packet value is read through Value.ToString, so the code works on the
            ' library's text form of each returned value.
            Dim deviceId As String = packet.Pdu.VbList(0).Value.ToString

            Dim serialNumber As String = packet.Pdu.VbList(1).Value.ToString

            Dim modelText As String = packet.Pdu.VbList(2).Value.ToString

            ' Three substrings are removed from the text form before HexToString converts it. The
            ' description at index 5 goes through the same stripping.
            Dim hexName As String = HexToString(packet.Pdu.VbList(3).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim locationText As String = packet.Pdu.VbList(4).Value.ToString

            Dim hexDescription As String = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim emptyInfo As String = String.Empty

            Dim statusText As String = String.Empty
            ' The status code is compared as text against five resource codes. A code with no
            ' match leaves statusText empty, and it is passed to SaveInventoryReport that way.
            Dim statusCode As String = packet.Pdu.VbList(6).Value.ToString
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

            ' CInt converts the text form. A non-numeric reply throws an exception that is not an
            ' SnmpException, so it leaves the method.
            Dim totalCount As Integer = CInt(packet.Pdu.VbList(7).Value.ToString)

            Dim sumCount As Integer = 0
            Dim restCount As Integer = 0

            ' sumCount adds five counters, each fetched by a separate QueryValueInt call. Example:
            ' totalCount 10000 and parts 1200 + 800 + 600 + 700 + 200 give sumCount 3500, so
            ' restCount is 6500.
            sumCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408729))
            restCount = totalCount - sumCount

            Dim counterValue As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)

            ' Some identifiers used here also appear in sumCount or in the other group, so one
            ' device counter can contribute to more than one total.
            Dim groupCountA As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408779))
            Dim groupCountB As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409131)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408552))
            Dim singleCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409325))

            ' All seven report lines share one prefix: device name, device serial, timestamp and
            ' serial number, joined by the same separator resource. Only the label resource and
            ' the value differ. They are written in this order: total, rest, sum, counterValue,
            ' groupCountA, groupCountB, singleCount.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & restCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & sumCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & counterValue)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & groupCountA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & groupCountB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & singleCount)

            ' Any failure in this block, such as a zero maximum, is logged and ends it. Supplies
            ' already added and saved stay; the remaining ones are skipped, and alerts and the
            ' device report still run.
            Try
                ' Each of the four toner supplies is read from a triple of positions: name,
                ' maximum and current level at 13–15, 16–18, 19–21 and 22–24.
                Dim supplyName As String = packet.Pdu.VbList(13).Value.ToString.Trim()
                Dim supplyPart As String = String.Empty
                Dim supplyExtra As String = String.Empty

                Dim supplyType As String = Me._dh.Toner
                Dim supplyColor As String = Me._dh.Color_Cyan
                Dim supplyCounter As Integer = sumCount
                ' The level is current divided by maximum, times 100. VB's / is floating-point and
                ' CInt rounds to the nearest integer, so 450 of 1500 gives 30 and 1 of 3 gives
                ' 33.33, which becomes 33. A current value above the maximum gives more than 100.
                Dim supplyLevel As Integer = CInt(CInt(packet.Pdu.VbList(15).Value.ToString) / CInt(packet.Pdu.VbList(14).Value.ToString) * 100)

                ' The detail line is the common prefix followed by totalCount, name, part, extra,
                ' type, level and color. Part and extra are always empty here. The line is added
                ' before SaveSupplyLevel, so if saving throws, the line stays but the later
                ' supplies are skipped.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceId, reportType, serialNumber, supplyType, supplyColor, supplyName, supplyCounter, supplyPart, supplyLevel)

                supplyName = packet.Pdu.VbList(16).Value.ToString.Trim()
                supplyPart = String.Empty
                supplyExtra = String.Empty

                supplyType = Me._dh.Toner
                supplyColor = Me._dh.Color_Magenta

                supplyCounter = sumCount
                supplyLevel = CInt(CInt(packet.Pdu.VbList(18).Value.ToString) / CInt(packet.Pdu.VbList(17).Value.ToString) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceId, reportType, serialNumber, supplyType, supplyColor, supplyName, supplyCounter, supplyPart, supplyLevel)

                supplyName = packet.Pdu.VbList(19).Value.ToString.Trim()
                supplyPart = String.Empty
                supplyExtra = String.Empty

                supplyType = Me._dh.Toner
                supplyColor = Me._dh.Color_Yellow

                supplyCounter = sumCount
                supplyLevel = CInt(CInt(packet.Pdu.VbList(21).Value.ToString) / CInt(packet.Pdu.VbList(20).Value.ToString) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceId, reportType, serialNumber, supplyType, supplyColor, supplyName, supplyCounter, supplyPart, supplyLevel)

                supplyName = packet.Pdu.VbList(22).Value.ToString.Trim()
                supplyPart = String.Empty
                supplyExtra = String.Empty

                supplyType = Me._dh.Toner
                supplyColor = Me._dh.Color_Black

                ' The black toner is saved with totalCount as its counter, while the color toners
                ' and the waste toner use sumCount.
                supplyCounter = totalCount
                supplyLevel = CInt(CInt(packet.Pdu.VbList(24).Value.ToString) / CInt(packet.Pdu.VbList(23).Value.ToString) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceId, reportType, serialNumber, supplyType, supplyColor, supplyName, supplyCounter, supplyPart, supplyLevel)

                ' The waste-toner name, current value and maximum come from separate queries
                ' rather than from the Get packet. They are saved with the type Waste_Toner and
                ' the color Color_Na.
                supplyName = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82410169))
                supplyPart = String.Empty
                supplyExtra = String.Empty

                supplyType = Me._dh.Waste_Toner
                supplyColor = Me._dh.Color_Na

                supplyCounter = sumCount
                ' The same percentage rule applies to Integer results, with floating-point
                ' division before rounding. Example: 30 of 120 gives 25.
                supplyLevel = CInt(QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82410111)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82410138)) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceId, reportType, serialNumber, supplyType, supplyColor, supplyName, supplyCounter, supplyPart, supplyLevel)
            Catch ex As Exception

                ' Each log entry is framed by the same separator resource before and after. Its
                ' inner lines are stamped with the current time in the timeStamp format, and
                ' GravaLogError is called once the entry is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


            ' Alerts are collected after the supply block, whether or not that block failed.
            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from _deviceEvents,
            ' which also receives the serial number, the device name and serial, and totalCount.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, totalCount)

            ' If WriteXMLData throws, SaveInventoryReport is skipped for this device.
            Try
                ' The same timeStamp used in the report lines is passed to the XML and the
                ' inventory report, so all of this poll's records carry one matching stamp.
                WriteXMLData(host, community, snmpVersion, reportType, deviceId, serialNumber, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, reportType, deviceId, serialNumber, emptyInfo, modelText, statusText, hexDescription, hexName, host, locationText, reportTag, reportSource)
            Catch ex As Exception

                ' This entry has one more line than the supply-block entry: a stamped marker line
                ' before the host and the message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch sex As SnmpSharpNet.SnmpException

            ' This handler catches SnmpExceptions from the main request and from the follow-up
            ' queries outside the inner blocks. The inner blocks catch every Exception themselves.
            ' When it runs, all later steps are skipped, but report lines already added stay in
            ' _reportLines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region


End Class
