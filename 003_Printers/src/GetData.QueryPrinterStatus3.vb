' Polls one printer over SNMP and turns the answers into report lines, supply-level records and an
' inventory record. It builds agent parameters from the community and version name, then sends a
' single Get request with 33 variable bindings. It reads the answers by their position in the
' reply, and fetches further single values through QueryValueInt. It clears and refills the shared
' _reportLines and _detailLines lists, calls SaveSupplyLevel once per supply, gathers alerts and
' events, and ends with WriteXMLData and SaveInventoryReport. Failures are written to _errorLog
' and followed by a call to GravaLogError, and the positions read must match the order in which
' the bindings were added.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Returns nothing, and its results are side effects: the two line lists, the SaveSupplyLevel,
    ''' WriteXMLData and SaveInventoryReport calls, and the Alertas and Eventos assignments.
    ''' ipaddress, community and snmpVersionName drive the main request and are passed unchanged to
    ''' every QueryValueInt and GetDeviceAlerts call, so all reads target the same agent with the
    ''' same credentials.
    ''' </summary>
    Private Sub QueryPrinterStatus3(ByVal ipaddress As String, ByVal community As String, ByVal snmpVersionName As String, ByVal Banners As Boolean)

        ' The outer handler catches only SnmpException. Other exception types raised outside the
        ' two inner Try blocks leave this method and reach the caller, for example a CInt
        ' conversion of a main counter or an index past the end of the reply.
        Try

            Dim deviceDescription As String
            Dim date_data As String
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim supplyValue As String
            Dim serialDoc As String
            Dim toner As String
            Dim levelPercent As Integer
            Dim supplyColor As String
            Dim totalPages As Integer
            Dim supplyType As String
            Dim serialNumber As String
            Dim sourceTag As String
            Dim statusText As String
            Dim otherPages As Integer
            Dim statusCode As String
            Dim parameters As AgentParameters
            Dim timesql_data As String
            Dim versionKey As String
            Dim counterSum As Integer
            Dim firstCounter As Integer
            Dim secondCounter As Integer

            ' The community string is wrapped as an OctetString and becomes the credential carried
            ' by AgentParameters for every binding in the main request.
            Dim octPrivacy As OctetString = New OctetString(community)
            parameters = New AgentParameters(octPrivacy)

            ' Both fields are only passed through to SaveInventoryReport at the end.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)

            ' There are two timestamps. date_data goes into the report lines, the detail lines and
            ' SaveInventoryReport. timesql_data is only handed to SaveSupplyLevel.
            date_data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timesql_data = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before anything is added, so lines from the previous call are
            ' discarded. Any code that reads them must do so before this method runs again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming the version name makes the match below ignore case and
            ' surrounding blanks. A version name only matches when the compared resource strings
            ' are themselves upper-case with no padding.
            versionKey = snmpVersionName.ToUpper.Trim

            ' The matching case sets parameters.Version, which governs how Request encodes the
            ' message. If no case matches, nothing here runs and Version keeps whatever value
            ' AgentParameters was constructed with.
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim address3 As IpAddress = New IpAddress(ipaddress)
            ' The target is UDP port 161 with a 2000 millisecond timeout and one retry, so an
            ' unresponsive device blocks this call for a bounded time before Request gives up.
            Dim target3 As UdpTarget = New UdpTarget(CType(address3, System.Net.IPAddress), 161, 2000, 1)

            ' The bindings are appended in order and each one's position becomes its index in the
            ' reply. Inserting, removing or reordering an Add shifts every VbList(n) read below.
            requestPdu = New Pdu(PduType.Get)

            ' Positions read later are: 0 serialNumber, 1 Enterprise, 2 timestamp, 3 statusCode, 4
            ' deviceDescription, 5 statusValue, 6 and 7 the hex texts, 8 to 13 page counters, 15
            ' to 26 four supply groups of three, and 27 to 32 three pairs that are summed.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326636))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326594))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326553))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326999))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327372))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326957))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327332))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331900))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331858))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439731))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
            requestPdu.VbList.Add(ResourceStrings.GetString(82402605))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398855))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331817))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331777))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331737))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331697))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331657))
            requestPdu.VbList.Add(ResourceStrings.GetString(82332129))

            Try
                ' Request sends the PDU and returns the reply packet, which replaces whatever
                ' object the version switch stored in packet. Failures reported as SnmpException
                ' go to the outer handler.
                packet = target3.Request(requestPdu, parameters)
            Finally
                ' Closing in Finally releases the UDP socket whether Request returns or throws,
                ' before any reply value is touched.
                target3.Close()
            End Try

            ' Values are taken by position and converted with ToString, so text fields keep
            ' whatever textual form the library gives each value type.
            serialNumber = packet.Pdu.VbList(0).Value.ToString
            ' sourceTag is a fixed resource string, not a device value. The same tag goes to every
            ' SaveSupplyLevel call and to both WriteXMLData and SaveInventoryReport.
            sourceTag = ResourceStrings.GetString(82326873)
            Dim Enterprise As String = packet.Pdu.VbList(1).Value.ToString
            Dim timestamp As String = packet.Pdu.VbList(2).Value.ToString
            statusText = String.Empty
            statusCode = packet.Pdu.VbList(3).Value.ToString

            ' Maps the raw status code to a display text through five resource-string pairs. A
            ' code that matches none leaves statusText empty, since it was reset just above, and
            ' the empty text is what SaveInventoryReport receives.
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

            ' statusValue (position 5) is passed to SaveInventoryReport untouched, separately from
            ' the mapped statusText.
            deviceDescription = packet.Pdu.VbList(4).Value.ToString
            Dim statusValue As String = packet.Pdu.VbList(5).Value.ToString
            ' A resource string is removed from the raw value before HexToString is applied. Both
            ' hex fields go only to SaveInventoryReport.
            Dim firstHexText As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim secondHexText As String = HexToString(packet.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Each counter is parsed with CInt from the value's text. A non-numeric answer throws
            ' InvalidCastException, which the SnmpException handler does not catch.
            totalPages = CInt(packet.Pdu.VbList(8).Value.ToString)
            Dim counter09 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString)
            Dim counter10 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)
            Dim counter11 As Integer = CInt(packet.Pdu.VbList(11).Value.ToString)
            Dim counter12 As Integer = CInt(packet.Pdu.VbList(12).Value.ToString)
            Dim counter13 As Integer = CInt(packet.Pdu.VbList(13).Value.ToString)

            ' Two extra values are fetched with the same address, community and version and then
            ' added. For example, 120 + 80 gives a sumCounter of 200.
            Dim sumCounter As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82333306)) + QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82326915))

            ' otherPages is the total minus counters 10 and 12, and counterSum then equals
            ' counter10 + counter12. With totalPages 1000, counter10 300 and counter12 200,
            ' otherPages is 500 and counterSum is 500. The later line that prints otherPages +
            ' counterSum therefore always shows totalPages again, here 1000.
            otherPages = totalPages - (counter10 + counter12)
            counterSum = totalPages - otherPages

            firstCounter = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332384))
            secondCounter = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82333139))
            ' With firstCounter 800 and secondCounter 150, counterDifference is 650. A negative
            ' result is reported as it stands.
            Dim counterDifference As Integer = firstCounter - secondCounter

            ' Every report line has the same shape: device name, device serial, date_data and
            ' description joined by one separator resource string, then a per-metric label
            ' resource string and the value. Integers are turned into text by the & operator, and
            ' these eleven lines are always added in this fixed order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82443894) & counterSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82443870) & otherPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82437538) & counter09)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82437526) & counter11)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82437499) & counter13)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82437485) & sumCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82443833) & (otherPages + counterSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82380239) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82380222) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82380196) & counterDifference)

            Dim pairSum1 As Integer
            Dim pairSum2 As Integer
            Dim pairSum3 As Integer

            ' All three sums are computed before any line is added. If any of positions 27 to 32
            ' is missing or not numeric, the empty handler drops all three lines rather than
            ' leaving a partial set, and the poll continues.
            Try
                pairSum1 = CInt(packet.Pdu.VbList(27).Value.ToString) + CInt(packet.Pdu.VbList(28).Value.ToString)
                pairSum2 = CInt(packet.Pdu.VbList(29).Value.ToString) + CInt(packet.Pdu.VbList(30).Value.ToString)
                pairSum3 = CInt(packet.Pdu.VbList(31).Value.ToString) + CInt(packet.Pdu.VbList(32).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82332089) & pairSum1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82332069) & pairSum2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82332033) & pairSum3)
            Catch ex As Exception
            End Try

            ' These 33 reads run regardless of the device-name check below. Their values are used
            ' only if that check passes.
            Dim detailCounter01 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332660))
            Dim detailCounter02 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82333388))
            Dim detailCounter03 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82333428))
            Dim detailCounter04 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332620))
            Dim detailCounter05 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330033))
            Dim detailCounter06 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82329993))
            Dim detailCounter07 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332580))
            Dim detailCounter08 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82329953))
            Dim detailCounter09 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82329913))
            Dim detailCounter10 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332540))
            Dim detailCounter11 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82329873))
            Dim detailCounter12 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330345))
            Dim detailCounter13 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332500))
            Dim detailCounter14 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330305))
            Dim detailCounter15 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330265))
            Dim detailCounter16 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332460))
            Dim detailCounter17 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330225))
            Dim detailCounter18 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330185))
            Dim detailCounter19 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332420))
            Dim detailCounter20 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330145))
            Dim detailCounter21 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330617))
            Dim detailCounter22 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332892))
            Dim detailCounter23 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330577))
            Dim detailCounter24 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330537))
            Dim detailCounter25 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332852))
            Dim detailCounter26 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330497))
            Dim detailCounter27 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330456))
            Dim detailCounter28 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332815))
            Dim detailCounter29 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330419))
            Dim detailCounter30 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330378))
            Dim detailCounter31 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82332774))
            Dim detailCounter32 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330853))
            Dim detailCounter33 As Integer = QueryValueInt(ipaddress, community, snmpVersionName, ResourceStrings.GetString(82330812))

            ' String.Equals here is an ordinal, case-sensitive comparison. Only a _deviceName
            ' identical to this resource string gets the 33 extra report lines, each built in the
            ' same shape as the earlier report lines.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82379870) & detailCounter01)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82380173) & detailCounter02)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82380147) & detailCounter03)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82349351) & detailCounter04)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330775) & detailCounter05)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330749) & detailCounter06)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82395569) & detailCounter07)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330722) & detailCounter08)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330696) & detailCounter09)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82392937) & detailCounter10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330673) & detailCounter11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330663) & detailCounter12)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82332721) & detailCounter13)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330636) & detailCounter14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82331127) & detailCounter15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82317326) & detailCounter16)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323066) & detailCounter17)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323089) & detailCounter18)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82395528) & detailCounter19)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82331089) & detailCounter20)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82331064) & detailCounter21)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82377512) & detailCounter22)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323127) & detailCounter23)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323146) & detailCounter24)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323044) & detailCounter25)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82322986) & detailCounter26)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82323020) & detailCounter27)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330087) & detailCounter28)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82331042) & detailCounter29)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82331020) & detailCounter30)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330058) & detailCounter31)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330985) & detailCounter32)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82330963) & detailCounter33)
            End If

            ' The reply holds four supply groups, one per color. Each group has three consecutive
            ' positions: the supply value first, then the maximum level, then the current level. A
            ' failure in any group jumps to the handler, so later colors are skipped while lines
            ' and saves already made for earlier colors stay in place.
            Try
                Dim currentLevel As Integer
                Dim maximumLevel As Integer

                supplyValue = packet.Pdu.VbList(15).Value.ToString
                ' serialDoc, toner and the color come from _dh and are read again for each color
                ' group, so each group uses their value at the moment it runs.
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyType = ResourceStrings.GetString(82392178)
                toner = _dh.Toner
                currentLevel = CInt(packet.Pdu.VbList(17).Value.ToString)
                maximumLevel = CInt(packet.Pdu.VbList(16).Value.ToString)
                ' The / operator gives a Double, and CInt rounds it to the nearest integer, with
                ' halves going to the even neighbour. For example, current 37 with maximum 120
                ' gives 30.83, which becomes 31. A maximum of 0 gives Infinity or NaN, CInt then
                ' throws OverflowException, and the handler below logs it.
                levelPercent = CInt(CInt(packet.Pdu.VbList(17).Value.ToString) / CInt(packet.Pdu.VbList(16).Value.ToString) * 100)
                supplyColor = _dh.Color_Cyan
                ' Detail lines reuse the report-line prefix and append totalPages, the supply
                ' value, serialDoc, supplyType, toner, levelPercent and color, all joined by the
                ' same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & levelPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Persists this color's level using timesql_data, not date_data, and passes
                ' otherPages as the page figure for this color.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesql_data, serialNumber, sourceTag, deviceDescription, toner, supplyColor, supplyValue, otherPages, serialDoc, levelPercent)

                supplyValue = packet.Pdu.VbList(18).Value.ToString
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyType = ResourceStrings.GetString(82392178)
                toner = _dh.Toner
                currentLevel = CInt(packet.Pdu.VbList(20).Value.ToString)
                maximumLevel = CInt(packet.Pdu.VbList(19).Value.ToString)
                levelPercent = CInt(CInt(packet.Pdu.VbList(20).Value.ToString) / CInt(packet.Pdu.VbList(19).Value.ToString) * 100)
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & levelPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Magenta uses positions 18, 19 and 20, following the same value, maximum, current
                ' layout as cyan.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesql_data, serialNumber, sourceTag, deviceDescription, toner, supplyColor, supplyValue, otherPages, serialDoc, levelPercent)

                supplyValue = packet.Pdu.VbList(21).Value.ToString
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyType = ResourceStrings.GetString(82392178)
                toner = _dh.Toner
                currentLevel = CInt(packet.Pdu.VbList(23).Value.ToString)
                maximumLevel = CInt(packet.Pdu.VbList(22).Value.ToString)
                levelPercent = CInt(CInt(packet.Pdu.VbList(23).Value.ToString) / CInt(packet.Pdu.VbList(22).Value.ToString) * 100)
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & levelPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Yellow uses positions 21, 22 and 23.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesql_data, serialNumber, sourceTag, deviceDescription, toner, supplyColor, supplyValue, otherPages, serialDoc, levelPercent)

                supplyValue = packet.Pdu.VbList(24).Value.ToString
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyType = ResourceStrings.GetString(82392178)
                toner = _dh.Toner
                currentLevel = CInt(packet.Pdu.VbList(26).Value.ToString)
                maximumLevel = CInt(packet.Pdu.VbList(25).Value.ToString)
                levelPercent = CInt(CInt(packet.Pdu.VbList(26).Value.ToString) / CInt(packet.Pdu.VbList(25).Value.ToString) * 100)
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_data & ResourceStrings.GetString(82438990) & deviceDescription & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & levelPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Black uses positions 24, 25 and 26, and passes totalPages to SaveSupplyLevel
                ' where the three color groups pass otherPages.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesql_data, serialNumber, sourceTag, deviceDescription, toner, supplyColor, supplyValue, totalPages, serialDoc, levelPercent)

            Catch ex As Exception

                ' The entry is framed by two identical separator lines and carries two timestamped
                ' lines, a fixed message and the exception text. GravaLogError is called after the
                ' entries are appended.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Both alert reads run outside any inner handler, so only an SnmpException from them
            ' is caught, by the outer handler. The second call also receives the description,
            ' name, serial and totalPages gathered above.
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersionName)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersionName, deviceDescription, _deviceName, _deviceSerial, totalPages)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll and
            ' the failure is logged below.
            Try
                WriteXMLData(ipaddress, community, snmpVersionName, sourceTag, serialNumber, deviceDescription, date_data)
                ' The inventory record combines raw positions 1, 2 and 5 with the derived
                ' statusText and hex texts, the two report fields resolved at the start, and
                ' date_data.
                SaveInventoryReport(_deviceName, _deviceSerial, date_data, sourceTag, serialNumber, deviceDescription, statusValue, timestamp, statusText, firstHexText, secondHexText, ipaddress, Enterprise, reportField1, reportField2)
            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Reached for an SnmpException raised anywhere in the body, including the main
            ' Request. The log entry adds the device address, and lines already appended to
            ' _reportLines or _detailLines before the failure are left in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332268))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
