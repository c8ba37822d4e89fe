' Polls one network device over SNMP with a single batched Get request and turns the reply into
' counter lines in the shared _reportLines list. It then hands off to the supply, alert and event
' readers and stores the results through WriteXMLData and SaveInventoryReport. QueryDeviceStandard
' builds its counters only from the batched reply. QueryDeviceDetailed adds separate QueryValueInt
' reads and reports ten lines instead of five. Both read the _deviceName and _deviceSerial fields
' without setting them, assign the Alertas and Eventos members, and write SNMP failures to
' _errorLog before calling GravaLogError.
Imports SnmpSharpNet


Partial Public Class GetData

    '//**************************************************************************
    '//SUB QUE CONSULTA IMPRESSORA
    Private Sub QueryDeviceStandard(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal saveData As Boolean)

        ' The outer handler catches only SnmpException. Any other exception, such as a CInt
        ' conversion failure or an exception thrown by the follow-up readers, leaves this method
        ' unhandled.
        Try
            Dim request As Pdu
            Dim packet As Object
            Dim value1, collectDate, networkType, networkCode As String
            Dim agentParams As AgentParameters
            Dim totalCount, partialCount As Integer
            Dim versionText, reportType, value0 As String

            ' The community string is wrapped as an OctetString because AgentParameters takes its
            ' community in that form.
            Dim communityOctets As New OctetString(community)
            agentParams = New AgentParameters(communityOctets)

            ' These two fixed resource values are read once and passed unchanged as the last two
            ' arguments of SaveInventoryReport.
            Dim fixedField1 As String = ResourceStrings.GetString(82443000)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            ' One timestamp is taken per poll, so every report line and the XML write of this run
            ' share the same collection time.
            collectDate = Format(Now, ResourceStrings.GetString(82439080))

            ' _reportLines is shared class state, so it is cleared before each poll; only this
            ' device's lines remain for the later steps.
            _reportLines.Clear()

            '//*******************************************
            '//Testando a versao SNMP 
            versionText = version.ToUpper.Trim
            ' The version text is upper-cased and trimmed before matching, so user casing and
            ' stray spaces do not matter. If nothing matches, agentParams keeps its default
            ' version and packet stays unassigned until the request returns.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            '// DEFINIÇÃO DO DEVICE
            Dim deviceAddress As New IpAddress(hostAddress)

            ' UdpTarget arguments are the device address, UDP port 161 (standard SNMP), a 2000 ms
            ' timeout and 1 retry.
            Dim target As New UdpTarget(deviceAddress, 161, 2000, 1)
            ' All bindings go into one Get PDU, so the device answers them in a single round trip.
            request = New Pdu(PduType.Get)
            ' Twenty-two bindings are added here. The code below reads response positions 0 to 11
            ' only.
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
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82398882))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82398855))
            request.VbList.Add(ResourceStrings.GetString(82398808))

            ' Close runs in Finally, so the UDP socket is released even when Request throws. A
            ' thrown SnmpException then goes to the outer handler.
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' networkType starts empty. If the position-11 reply matches none of the five codes
            ' below, an empty string reaches SaveInventoryReport.
            networkType = String.Empty
            ' Each response value is read through three chained late-bound CallByName property
            ' gets. The middle get takes the position index, here 11, and the final value is
            ' turned into text with ToString.
            networkCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case networkCode
                Case ResourceStrings.GetString(82437027)
                    networkType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    networkType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    networkType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    networkType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    networkType = ResourceStrings.GetString(82436943)
            End Select

            ' The counters at positions 7 and 8 are converted with CInt, so the device must return
            ' whole-number text; otherwise CInt throws.
            totalCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            partialCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' remainderCount is derived, not read. For example, totalCount 1000 and partialCount
            ' 300 give 700, which is reported on the second line.
            Dim remainderCount As Integer = totalCount - partialCount
            ' Positions 9 and 10 are also parsed as integers. Each one is reported on its own line
            ' below.
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter10 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' reportType is a fixed resource value. It is passed to both WriteXMLData and
            ' SaveInventoryReport.
            reportType = ResourceStrings.GetString(82391832)
            ' Positions 0 to 6 are kept as text. value1 also appears in every report line, and
            ' value0 and value1 go to the XML write.
            value0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            value1 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value3 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value4 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value6 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Each line is device name, serial, collect date and value1 joined by the same
            ' separator, then a per-line label and a count. The five lines hold totalCount,
            ' remainderCount, partialCount, counter9 and counter10.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82443894) & CStr(remainderCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82443870) & CStr(partialCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380222) & CStr(counter9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380196) & CStr(counter10))

            ' ReadSupplyLevels receives partialCount from this poll, so it runs only after the
            ' counters above have parsed.
            ReadSupplyLevels(hostAddress, community, version, partialCount)
            ' The class-level Alertas and Eventos are overwritten on every poll with the latest
            ' results for this host.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            ' The event reader receives value1, the device name, serial and totalCount, so it
            ' depends on the counters parsed above.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, value1, _deviceName, _deviceSerial, totalCount)

            '// Atualizando arquivo XML
            Try

                ' The XML write and the inventory save share one handler. A failure here is logged
                ' but does not discard the report lines or the alert and event results gathered
                ' above.
                WriteXMLData(hostAddress, community, version, reportType, value0, value1, collectDate)

                ' networkType comes from the position-11 mapping above, and hostAddress is passed
                ' as the address field. The argument order must match SaveInventoryReport's
                ' parameter list exactly, because all these values are plain strings.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, reportType, value0, value1, value2, value4, networkType, value5, value6, hostAddress, value3, fixedField1, fixedField2)

            Catch exXML As Exception
                ' This runs when WriteXMLData or SaveInventoryReport throws. A failure in
                ' WriteXMLData also skips SaveInventoryReport.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each error entry gets a fresh timestamp from Now rather than collectDate, so the
                ' log shows when the failure happened.
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exXML.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP error block is framed by the same delimiter lines as the XML block. Unlike
            ' the XML block, it also records the host address, then GravaLogError writes out the
            ' collected entries.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try


    End Sub
    '//**************************************************************************

    '//**************************************************************************
    '//SUB QUE CONSULTA IMPRESSORA

    Private Sub QueryDeviceDetailed(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal saveData As Boolean)

        ' Follows the same request, parse and persist sequence as QueryDeviceStandard. Several
        ' counters come from individual QueryValueInt reads instead of the batched reply, and it
        ' reports ten lines.
        Try
            Dim packet As Object
            Dim value1 As String
            Dim request As Pdu
            Dim collectDate, networkType, networkCode As String
            Dim agentParams As AgentParameters
            Dim totalCount As Integer
            Dim value0, versionText As String
            Dim pairTotal1, counter9, counter10, readingA, readingB As Integer
            Dim reportType As String

            ' The community and agent parameters are built as in QueryDeviceStandard. The
            ' QueryValueInt calls below get the raw host, community and version strings instead.
            Dim communityOctets As New OctetString(community)
            agentParams = New AgentParameters(communityOctets)

            Dim fixedField1 As String = ResourceStrings.GetString(82443000)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            collectDate = Format(Now, ResourceStrings.GetString(82439080))

            ' The shared list is cleared here too, so a detailed poll never mixes with lines from
            ' an earlier standard poll.
            _reportLines.Clear()

            '//*******************************************
            '//Testando a versao SNMP 
            versionText = version.ToUpper.Trim
            ' The version matching is the same as in QueryDeviceStandard: upper-cased, trimmed
            ' text compared with three resource values.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            '// DEFINIÇÃO DO DEVICE
            Dim deviceAddress As New IpAddress(hostAddress)

            ' Same endpoint settings as before: port 161, 2000 ms timeout, 1 retry.
            Dim target As New UdpTarget(deviceAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' Only the first twelve bindings of the standard list are requested, which covers
            ' response positions 0 to 11 read below.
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

            ' The socket is closed in Finally, before any QueryValueInt call starts its own query.
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Same mapping from the position-11 code to a label as in QueryDeviceStandard, with an
            ' empty default.
            networkType = String.Empty
            networkCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case networkCode
                Case ResourceStrings.GetString(82437027)
                    networkType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    networkType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    networkType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    networkType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    networkType = ResourceStrings.GetString(82436943)
            End Select

            ' Only totalCount and counters 9 and 10 come from the batched reply. The other
            ' counters come from QueryValueInt calls.
            totalCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' pairTotal1 is the sum of two separate reads. For example, 200 and 80 give 280, which
            ' is reported on the third line and passed to QueryInkLevels.
            pairTotal1 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392735)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392781))
            ' pairTotal2 is summed the same way and fills the second report line, where the
            ' standard method reports its derived remainder.
            Dim pairTotal2 As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392361)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392827))
            counter9 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            counter10 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' counterSum adds the two batched counters, so 40 and 60 give 100, and it is reported
            ' next to them.
            Dim counterSum As Integer = counter9 + counter10
            ' singleReading comes from one read and is reported on the last line only.
            Dim singleReading As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82398781))
            ' readingA and readingB use the same resource keys as the first term of pairTotal1 and
            ' the second term of pairTotal2. They are queried again rather than reused, so each is
            ' a separate read.
            readingA = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392735))
            readingB = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82392827))
            ' readingSum adds the two re-read values, so readingA 200 and readingB 50 give 250.
            Dim readingSum As Integer = readingB + readingA
            reportType = ResourceStrings.GetString(82391832)
            ' Positions 0 to 6 supply the same identity and inventory text as in the standard
            ' method.
            value0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            value1 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value3 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value4 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value6 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The ten lines use the same name, serial, date and value1 prefix as the standard
            ' method. They differ only in label and count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82443894) & CStr(pairTotal2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82443870) & CStr(pairTotal1))
            ' The lines for readingSum, readingA and readingB use labels that do not appear in the
            ' standard method.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82379870) & CStr(readingSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380147) & CStr(readingA))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380173) & CStr(readingB))
            ' The counterSum line comes before the individual counter9 and counter10 lines it is
            ' built from.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380239) & CStr(counterSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380222) & CStr(counter9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82380196) & CStr(counter10))
            ' The singleReading line closes the list, so _reportLines holds exactly ten entries
            ' when this method succeeds.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82437485) & CStr(singleReading))

            ' QueryInkLevels takes the place of ReadSupplyLevels here. It gets value0, value1,
            ' totalCount and pairTotal1, so pairTotal1 must be computed first.
            QueryInkLevels(hostAddress, community, version, value0, value1, totalCount, pairTotal1)
            ' Alert and event collection is the same as in the standard method and overwrites the
            ' same class-level members.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, value1, _deviceName, _deviceSerial, totalCount)

            '// Atualizando arquivo XML
            Try

                ' The persistence calls and argument order are the same as in QueryDeviceStandard.
                ' A failure in WriteXMLData also skips SaveInventoryReport.
                WriteXMLData(hostAddress, community, version, reportType, value0, value1, collectDate)

                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, reportType, value0, value1, value2, value4, networkType, value5, value6, hostAddress, value3, fixedField1, fixedField2)

            Catch exXML As Exception
                ' XML or save failures are logged with fresh timestamps and the exception message,
                ' then flushed with GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exXML.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException reaches this handler, whether it comes from the batched request
            ' or from any SNMP call that propagates it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This second entry uses a different resource message from the standard method's SNMP
            ' handler, so the log shows which variant failed. The host address and exception text
            ' follow.
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    '//**************************************************************************

End Class
