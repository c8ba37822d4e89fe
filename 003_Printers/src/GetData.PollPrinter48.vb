' Polls one printer over SNMP and turns the reply into report rows, per-colour toner records and
' an inventory entry. PollPrinter48 sends one Get request with a fixed list of OIDs. It then reads
' the answers back by their position in that list through late-bound member lookups, so the order
' of the OIDs and the indexes used later must stay in step. Counters feed _reportLines, toner
' levels feed _detailLines and SaveSupplyLevel, and identity fields go to WriteXMLData and
' SaveInventoryReport. _deviceName and _deviceSerial are read here, not set, so they must already
' hold the current device, and failures are added to _errorLog before GravaLogError is called.
Imports SnmpSharpNet

Partial Public Class GetData

    'Arrays com as informações que será gerado logs de erro

    'ArrayList onde é gravado os dados dos devices

    'Variáveis com as informações do device que esta sendo gravado os contadores

    '######################################################################################################

    Private Sub PollPrinter48(ipAddress As String, community As String, snmpVersion As String, flag As Boolean)
        ' The outer handler catches only SnmpException. Any other exception raised outside the two
        ' inner Try blocks leaves the method and goes to the caller.
        Try
            Dim packet As Object
            Dim pdu As Pdu
            Dim deviceKey, dateText, supplyText As String
            Dim supplyValue, colorCount As Integer
            Dim extra1, extra2, supplyType, supplyColor, descText, kindText, statusText As String
            Dim totalCount As Integer
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim dateTimeText As String
            Dim count13, queriedCountB As Integer
            Dim blackCount, diff13 As Integer

            ' The community string is wrapped once for the single set of agent parameters used by
            ' the main request; the Select below sets their version.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim infoText1 As String = ResourceStrings.GetString(82443000)
            Dim infoText2 As String = ResourceStrings.GetString(82437233)
            ' Both timestamps are taken once, so every row written for this device carries the
            ' same time. dateText goes into the report, detail and inventory rows, and
            ' dateTimeText only into SaveSupplyLevel, while the error log lines format
            ' DateTime.Now afresh each time.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateTimeText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing the shared lists leaves only this device's rows in them afterwards, so
            ' anything that reads them must do so before the next poll clears them again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is matched against three
            ' resource strings. If none matches, agentParams keeps the version it was constructed
            ' with. The packet made in each case is replaced by the Request result, so only the
            ' version setting carries forward.
            Select Case snmpVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim ipAddr As New IpAddress(ipAddress)
            ' Port 161, a 2000 millisecond timeout and one retry, in the order the SnmpSharpNet
            ' UdpTarget constructor takes them.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
            ' All OIDs go into one Get PDU, so the agent answers them in a single reply. Replies
            ' are read later by index, counting from 0 in the order the OIDs are added here.
            ' Inserting or removing an entry shifts every later index and breaks the reads, the
            ' supply blocks and the combined count.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82355253))
            pdu.VbList.Add(ResourceStrings.GetString(82352634))
            pdu.VbList.Add(ResourceStrings.GetString(82352596))
            pdu.VbList.Add(ResourceStrings.GetString(82355291))
            pdu.VbList.Add(ResourceStrings.GetString(82355558))
            pdu.VbList.Add(ResourceStrings.GetString(82352660))
            pdu.VbList.Add(ResourceStrings.GetString(82352505))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82442826))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))
            pdu.VbList.Add(ResourceStrings.GetString(82353134))
            pdu.VbList.Add(ResourceStrings.GetString(82353080))
            pdu.VbList.Add(ResourceStrings.GetString(82353327))
            ' Closing in Finally releases the UDP socket even when Request throws, and the
            ' exception still reaches the outer SnmpException handler.
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is fetched through three chained CallByName lookups whose member names
            ' come from resource strings. The middle lookup takes the varbind index, and the
            ' result is turned into text with ToString. Index 0 becomes the description passed to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            descText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' kindText is a fixed resource value, not something read from the device.
            kindText = ResourceStrings.GetString(82433409)
            Dim field1Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim field2Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Five codes map to display texts. Any other code leaves statusText empty, and that
            ' empty value is what goes into the inventory report.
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

            ' Index 4 becomes deviceKey, which goes into every report and detail row and is passed
            ' to the event, XML and inventory calls.
            deviceKey = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim field5Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Indexes 6 and 7 have a resource-defined substring removed before HexToString
            ' converts them.
            Dim decodedText1 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' From here values are parsed with CInt. An empty or non-numeric reply throws
            ' InvalidCastException, and a value beyond the Integer range throws OverflowException.
            ' Outside the inner Try blocks, the outer handler catches neither of them.
            totalCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            blackCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            colorCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim count11 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim count12 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' combinedCount is the only value built from two varbinds, adding the values at
            ' indexes 23 and 24; for example, 150 and 50 give 200.
            Dim combinedCount As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Index 14 is read before 13, which makes no difference because both come from the
            ' same reply already received.
            Dim count14 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            count13 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' These two values come from separate QueryValueInt calls, not from the reply above,
            ' so each means another round trip to the device with the same community and version.
            Dim queriedCountA As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82347774))
            queriedCountB = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82351960))
            ' The differences build on each other: diffBlack subtracts diff13, not count13.
            ' Example: totalCount 1000, blackCount 600, colorCount 400, count13 300 and
            ' queriedCountB 100 give diff13 200, diffTotal 700, diffColor 300 and diffBlack 400.
            ' Nothing clamps them, so a larger subtrahend yields a negative number, and they are
            ' written out only for the matching device name.
            diff13 = count13 - queriedCountB
            Dim diffTotal As Integer = totalCount - count13
            Dim diffColor As Integer = colorCount - queriedCountB
            Dim diffBlack As Integer = blackCount - diff13

            ' Every report row starts with device name, serial, dateText and deviceKey joined by
            ' the same resource separator, followed by a resource label and the value. Rows
            ' therefore differ only in their label and value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443894) & CStr(blackCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443870) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437526) & CStr(count11))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437538) & CStr(count12))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437499) & CStr(queriedCountA))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82380239) & CStr(count13))
            ' The name must equal the resource string exactly, because String.Equals here compares
            ' case-sensitively. Only then are the five derived rows added, giving 14 report rows
            ' instead of 9.
            Dim isSpecialDevice As Boolean = _deviceName.Equals(ResourceStrings.GetString(82410232))
            If isSpecialDevice Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82380196) & CStr(queriedCountB))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82380222) & CStr(diff13))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82379870) & CStr(diffTotal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82380147) & CStr(diffColor))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82380173) & CStr(diffBlack))
            End If
            ' These two rows are added after the optional block, so their position in the list
            ' depends on isSpecialDevice.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82390642) & CStr(count14))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437485) & CStr(combinedCount))

            ' The four toner blocks share one Try, so a failure in any of them skips the colours
            ' after it. Rows already added and levels already saved for earlier colours stay, and
            ' the method goes on to the alert and inventory steps.
            Try
                ' Indexes 15 and 16 hold the black supply's text and level. The black entry is
                ' paired with totalCount, while the three colour blocks below use colorCount.
                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                extra1 = String.Empty
                extra2 = String.Empty
                supplyType = _dh.Toner
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Black
                ' Every field is joined with the same separator and both extra fields are empty
                ' strings, so each detail row has the same number of fields whatever the values.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & extra1 & ResourceStrings.GetString(82438990) & extra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel gets the counter that matches the colour and the longer
                ' timestamp, dateTimeText, rather than dateText.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, descText, kindText, deviceKey, _dh.Toner, _dh.Color_Black, supplyText, totalCount, CStr(_dh.Spl_Serial_Doc), supplyValue)

                ' Cyan reads indexes 17 and 18, following the same pattern as black but with
                ' colorCount as its counter.
                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                extra1 = String.Empty
                extra2 = String.Empty
                supplyType = _dh.Toner
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & extra1 & ResourceStrings.GetString(82438990) & extra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, descText, kindText, deviceKey, _dh.Toner, _dh.Color_Cyan, supplyText, colorCount, CStr(_dh.Spl_Serial_Doc), supplyValue)

                ' Magenta reads indexes 19 and 20.
                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                extra1 = String.Empty
                extra2 = String.Empty
                supplyType = _dh.Toner
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & extra1 & ResourceStrings.GetString(82438990) & extra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, descText, kindText, deviceKey, _dh.Toner, _dh.Color_Magenta, supplyText, colorCount, CStr(_dh.Spl_Serial_Doc), supplyValue)

                ' Yellow reads indexes 21 and 22, the last pair of toner values in the reply.
                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                extra1 = String.Empty
                extra2 = String.Empty
                supplyType = _dh.Toner
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & CStr(colorCount) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & extra1 & ResourceStrings.GetString(82438990) & extra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, descText, kindText, deviceKey, _dh.Toner, _dh.Color_Yellow, supplyText, colorCount, CStr(_dh.Spl_Serial_Doc), supplyValue)
            Catch ex As Exception
                ' The entry is framed by the same resource line before and after. It records the
                ' IP address and the exception message, and GravaLogError is called before the
                ' method continues.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas comes from this class's GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents instance. The second call also receives deviceKey, the device identity
            ' and totalCount, and both run whether or not the supply step failed.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceKey, _deviceName, _deviceSerial, totalCount)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this device
            ' and only the error is logged.
            Try
                WriteXMLData(ipAddress, community, snmpVersion, kindText, descText, deviceKey, dateText)
                ' SaveInventoryReport receives the identity and status fields read earlier, the
                ' two decoded texts, the IP address and the two resource texts loaded at the start
                ' of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, kindText, descText, deviceKey, field5Text, field2Text, statusText, decodedText1, decodedText2, ipAddress, field1Text, infoText1, infoText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the supply handler, this entry records no IP address, only a heading and
                ' the exception message.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from the request or from anything else in the outer body ends up
            ' here, skipping every step after the point of failure. The log entry has the same
            ' frame as the supply handler, with a different heading text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
