' Polls one device over SNMP, turns its answers into counter report lines and per-supply records,
' then passes the results on to XML and inventory output. A single GET for eight OIDs gives the
' identity, status and page count. QueryValueInt is then called once per counter OID to build the
' totals, and QueryTonerLevels or QueryStatusSupply is called once per consumable. The method
' clears the shared _reportLines and _detailLines, refills _reportLines, reads _deviceName,
' _deviceSerial and _dh, and assigns Alertas and Eventos. Errors go to _errorLog and are flushed
' by GravaLogError.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData


    ''' <summary>
    ''' host and community are used for the GET below and are passed unchanged to every helper, and
    ''' each helper issues its own request. versionText picks the SNMP version after it is
    ''' upper-cased and trimmed.
    ''' </summary>
    Private Sub QueryDeviceSnmp8(ByVal host As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        ' This handler catches only SnmpException. Any other exception raised before the inner
        ' Try, such as a failed CInt or a late-bound member that is missing, goes up to the caller
        ' without being logged.
        Try

            Dim deviceId As String
            Dim pageCounter As Integer
            Dim deviceType, deviceModel As String
            Dim counterRest As Integer
            Dim dateText As String
            Dim response As Object
            Dim timeStamp As String
            Dim requestPdu As Pdu
            Dim statusText, statusCode As String
            Dim agentParams As AgentParameters

            ' The community text is wrapped as an OctetString because AgentParameters takes it in
            ' that form.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim oidFirst As String = ResourceStrings.GetString(82443000)
            Dim oidSecond As String = ResourceStrings.GetString(82437233)

            ' DateTime.Now is read twice with two formats. timeStamp goes into every report line,
            ' the XML and the inventory record, while dateText goes only to the supply queries.
            ' The two reads can differ by a few milliseconds.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are cleared first so that everything added below belongs to this host
            ' alone. Output from an earlier call is lost unless it was already consumed.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Exactly one case sets agentParams.Version. If versionText matches none of them,
            ' Version keeps the value it was constructed with.
            Select Case versionText.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()

            End Select

            ' The host text is parsed into an SnmpSharpNet IpAddress and cast for UdpTarget. The
            ' target uses UDP port 161, a 2000 ms timeout and one retry, so an agent that does not
            ' answer costs a few seconds before Request throws.
            Dim agentAddress As New IpAddress(host)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these eight OIDs matters: values are read back below by zero-based
            ' position, indexes 0 through 7, and there is one index for each OID added.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' The Finally releases the UDP target even when Request throws. A timeout then reaches
            ' the outer SnmpException handler without leaking the socket.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' deviceType is a fixed resource text, not a value read from the device.
            deviceType = ResourceStrings.GetString(82408263)

            ' Each CallByName chain reads a property of the late-bound response, then an indexed
            ' member at the given position, then a property of that entry, and converts the result
            ' with ToString. Index 0 becomes deviceModel.
            deviceModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim emptyText As String = String.Empty

            ' Indexes 3 and 2 stay as raw text and are only forwarded to SaveInventoryReport.
            ' Index 1 becomes deviceId, which appears in every report line and is passed to every
            ' helper.
            Dim value3 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Index 5 is the page counter. CInt requires numeric text, and the value feeds the
            ' report and the counterRest calculation below.
            pageCounter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Three substrings are removed from the text of index 6 before HexToString runs, so
            ' only the remaining characters are decoded. Index 7 is handled the same way on the
            ' next statement.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' statusText stays empty if the code at index 4 matches none of the five cases, and an
            ' empty status is passed on to the inventory report.
            statusText = String.Empty

            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Each of the five resource codes maps to its own resource text. Matching is exact
            ' string equality on the ToString value.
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

            ' Every report line has the same prefix: device name, serial, timestamp and deviceId,
            ' joined by one shared separator, followed by a label resource and a value. This first
            ' line carries the raw page counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCounter)

            ' All totals start at zero, so a counter that QueryValueInt reports as zero simply
            ' adds nothing.
            Dim combinedSum As Integer = 0
            Dim secondSum As Integer = 0
            Dim thirdSum As Integer = 0
            counterRest = 0
            Dim firstSum As Integer = 0
            Dim fourthValue As Integer = 0
            Dim fifthValue As Integer = 0

            ' counterRest is the page count minus the two counters summed into firstSum. For
            ' example, pageCounter 10000 with counters of 4000 and 2500 gives firstSum 6500 and
            ' counterRest 3500. A negative result is possible if the counters exceed pageCounter.
            firstSum = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82408471)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409131))
            counterRest = pageCounter - firstSum
            ' secondSum adds six counters and thirdSum adds two, and combinedSum is their total.
            ' Each term is a separate QueryValueInt request to the same host.
            secondSum = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409081)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82408883)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409047)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82408997)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409459)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409409))
            thirdSum = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409375)) + QueryValueInt(host, community, versionText, ResourceStrings.GetString(82408933))
            combinedSum = thirdSum + secondSum
            ' fourthValue and fifthValue are single counters that are reported as they are,
            ' without being combined with anything.
            fourthValue = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409325))
            fifthValue = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82409273))

            ' The remaining seven lines are written in this order: firstSum, counterRest,
            ' combinedSum, thirdSum, secondSum, fifthValue, fourthValue. Each value is paired with
            ' its own label resource.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & firstSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & counterRest)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & combinedSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & thirdSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & secondSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & fifthValue)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & fourthValue)

            ' Each supply call passes three resource keys plus a _dh category and a color. These
            ' cover toner, drum and developer for cyan, magenta, yellow and black, followed by
            ' single non-color parts. pageCounter and counterRest are passed to each call along
            ' with the identity values.
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, deviceModel, deviceType, _deviceSerial, deviceId)

            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, deviceModel, deviceType, _deviceSerial, deviceId)

            ' The waste toner entry is the only one that goes through QueryStatusSupply instead of
            ' QueryTonerLevels. Like the other non-color parts it uses Color_Na.
            QueryStatusSupply(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, deviceModel, deviceType, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, versionText, dateText, pageCounter, counterRest, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Konica_Ozone_Filter, _dh.Color_Na, deviceModel, deviceType, _deviceSerial, deviceId)

            ' The alert list is built from this class's GetDeviceAlerts, while the event list
            ' comes from _deviceEvents, which also receives the device identity and page count.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, deviceId, _deviceName, _deviceSerial, pageCounter)

            ' This inner handler catches any exception from the two output steps. A failure here
            ' is logged but does not undo the report lines or supply queries already done.
            Try

                WriteXMLData(host, community, versionText, deviceType, deviceModel, deviceId, timeStamp)

                ' SaveInventoryReport takes its arguments by position, with hexValue7 ahead of
                ' hexValue6 and emptyText as a blank field. oidFirst and oidSecond are passed
                ' through without being queried.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, deviceModel, deviceId, emptyText, value3, statusText, hexValue7, hexValue6, host, value2, oidFirst, oidSecond)

            Catch ex As Exception
                ' The log entry is framed by a separator line and contains a timestamped heading,
                ' the host and the exception message. GravaLogError is then called to write out
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch snmpEx As SnmpException
            ' SNMP failures from anywhere in the outer block are logged with the same layout, but
            ' under a different heading resource, so they can be told apart from output failures.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
