' Polls one device over SNMP with a single Get request for 22 values, then turns the reply into
' counter report lines, per-supply detail lines and stored supply levels, and finally fetches
' alerts and events and writes the XML and inventory outputs. It works on fields shared with the
' rest of the class: _reportLines and _detailLines are emptied at the start and refilled, and
' _errorLog is appended to and flushed through GravaLogError in every catch. The counters are read
' before the supplies because the supply records reuse totalCount and colorCount. Each stage after
' the request has its own Try, so a failure there is logged and the next stage still runs.
Option Strict Off
Option Explicit On

Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' ipaddress and community address the agent, and snmpVersion picks the protocol version. The
    ''' method returns nothing; its output is the lines left in the two buffers and the calls to
    ''' SaveSupplyLevel, WriteXMLData and SaveInventoryReport. The outermost handler catches only
    ''' SnmpException. Any other exception raised outside the inner Try blocks goes to the caller,
    ''' such as a failed CInt at position 8 or a null snmpVersion.
    ''' </summary>
    Private Sub PollDevice80(ByVal ipaddress As String, _
                           ByVal community As String, _
                           ByVal snmpVersion As String, _
                           ByVal flag As Boolean)
        Try
            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)

            ' reportNote1 and reportNote2 are only passed through to SaveInventoryReport at the
            ' end.
            Dim reportNote1 As String = ResourceStrings.GetString(82443000)
            Dim reportNote2 As String = ResourceStrings.GetString(82439333)

            Dim timeStamp, readingDate As String
            Dim colorCount As Integer
            Dim result As Object = Nothing
            Dim pdu As SnmpSharpNet.Pdu
            ' timeStamp and readingDate come from two separate reads of the clock. timeStamp goes
            ' into every report and detail line, the XML and the inventory report, while
            ' readingDate goes only to SaveSupplyLevel. Each error log entry reads the clock
            ' again, so its time can differ from timeStamp.
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim totalCount As Integer
            ' Both buffers are class fields, so clearing them drops whatever a previous poll left.
            ' Afterwards they hold only this device's lines, including partial sets when a later
            ' read fails.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed first, so mixed case and surrounding
            ' spaces still match. The packet made in each case is overwritten by the return of
            ' target.Request, so only the Version set on agentParams carries into the request. If
            ' no case matches, agentParams keeps its default version.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Define Agent parameters class
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipaddress)
            ' Port 161 is the standard SNMP agent port. 2000 is the reply timeout in milliseconds
            ' and the final 1 is the retry count, so a silent agent costs up to two timeouts
            ' before Request throws.
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            'Make a SNMP request
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The 22 identifiers are added in a fixed order, and the reads below address the reply
            ' by position 0 to 21. Inserting, removing or reordering an entry here shifts every
            ' position used later in this method.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82347338))
            pdu.VbList.Add(ResourceStrings.GetString(82353753))
            pdu.VbList.Add(ResourceStrings.GetString(82353715))
            pdu.VbList.Add(ResourceStrings.GetString(82351601))
            pdu.VbList.Add(ResourceStrings.GetString(82351563))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82353677))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82350096))
            pdu.VbList.Add(ResourceStrings.GetString(82398913))
            pdu.VbList.Add(ResourceStrings.GetString(82350570))
            pdu.VbList.Add(ResourceStrings.GetString(82398882))
            pdu.VbList.Add(ResourceStrings.GetString(82350532))
            Try
                ' Close sits in Finally so the UDP socket is released even when Request throws,
                ' for example on timeout. The exception then still leaves this Try and reaches the
                ' outer handler.
                result = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by three chained late-bound property gets on the reply, with the
            ' middle one taking the position index. The final ToString gives the value's text.
            ' Reads at positions 0 to 8 sit outside any inner Try, so a failure there is handled
            ' only if it is an SnmpException.
            Dim deviceText As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' serviceText is a fixed resource text, not read from the device. It goes with
            ' deviceText into SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            Dim serviceText As String = ResourceStrings.GetString(82433409)
            Dim value1 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim statusText As String = String.Empty
            Dim statusCode As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The text at position 3 is matched against five fixed codes, each giving its own
            ' status text. Any other code leaves statusText empty, and that empty text goes on to
            ' SaveInventoryReport.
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

            Dim deviceId As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have one resource text stripped from their value before
            ' HexToString converts it. Both results go only to SaveInventoryReport.
            Dim hexText1 As String = (HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty)))
            Dim hexText2 As String = (HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty)))
            ' totalCount comes from position 8 and feeds every report line, the black supply
            ' record and the events call. Non-numeric text makes CInt throw InvalidCastException,
            ' which no handler here catches, so nothing after this line runs.
            totalCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Every report line has the same four fields joined by one shared separator text,
            ' followed by a counter-specific text and the count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount))

            Try
                Dim monoCount As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(monoCount))
                ' colorCount is derived rather than read: with total 1500 and monochrome 1200 it
                ' is 300. If the monochrome read fails, colorCount keeps its default of 0, and the
                ' cyan, magenta and yellow records below are written with 0.
                colorCount = totalCount - monoCount
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(colorCount))
                ' When a step in this Try fails, the report lines already added stay in
                ' _reportLines. For example, a bad value at position 13 leaves three lines.
                Dim extraCount As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & CStr(extraCount))
            Catch ex As Exception
                ' A failure in the counter reads is logged with the device address and message and
                ' flushed through GravaLogError. The supply block still runs afterwards.
                _errorLog.Add(ResourceStrings.GetString(82396448))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82351525))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Black 
            Try
                ' Each supply takes its description from an even position and its level from the
                ' next odd one: 14/15 black, 16/17 cyan, 18/19 magenta, 20/21 yellow. Part and
                ' model are always empty, and the type is always the toner value.
                Dim supplyDescription As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim supplyPart As String = String.Empty
                Dim supplyModel As String = String.Empty
                Dim supplyType As String = _dh.Toner
                Dim supplyLevel As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim supplyColor As String = _dh.Color_Black
                ' Detail lines carry the device fields and the count, then description, part,
                ' model, type, level and color, all joined by the same separator. The black record
                ' pairs its level with totalCount; the three color records pair theirs with
                ' colorCount.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Each supply is added as a detail line and stored before the next one is read. A
                ' failure part way keeps the supplies already done and skips the rest: a
                ' non-numeric level at position 19 leaves black and cyan saved and drops magenta
                ' and yellow.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceText, serviceText, deviceId, supplyType, supplyColor, supplyDescription, totalCount, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceText, serviceText, deviceId, supplyType, supplyColor, supplyDescription, colorCount, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceText, serviceText, deviceId, supplyType, supplyColor, supplyDescription, colorCount, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceText, serviceText, deviceId, supplyType, supplyColor, supplyDescription, colorCount, supplyPart, supplyLevel)

            Catch ex As Exception
                ' This catch logs and flushes but does not stop the method, so alerts, events and
                ' output files are still produced from whatever values were read.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82351427))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched whatever the supply stage's outcome, and the events
            ' call also gets deviceId and totalCount. Neither call is in an inner Try, so only an
            ' SnmpException from them is caught here.
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)

            ' WriteXMLData and SaveInventoryReport share one Try. If the first throws, the report is
            ' not made.
            Try
                WriteXMLData(ipaddress, community, snmpVersion, serviceText, deviceText, deviceId, timeStamp)
                ' The inventory report receives the values at positions 1, 2 and 5, the mapped
                ' status text, both converted hex texts and the two resource notes.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, serviceText, deviceText, deviceId, value5, value2, statusText, hexText1, hexText2, ipaddress, value1, reportNote1, reportNote2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82439651))
                _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reaching this handler means the request or one of the reads outside the inner Try
            ' blocks raised an SnmpException. No output after that point was written for this
            ' device, though buffer lines added earlier remain.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82351859))
            _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add((Format(Date.Now, ResourceStrings.GetString(82439080))) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
