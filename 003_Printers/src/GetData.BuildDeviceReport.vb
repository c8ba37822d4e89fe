' Polls a printer over SNMP, adds counter lines to the shared _reportLines list, records
' consumable levels through QueryTonerLevels, stores device data with WriteXMLData and
' SaveInventoryReport, and fills Alertas and Eventos. BuildDeviceReport fetches every value with
' its own QueryValueText or QueryValueInt call. PollDeviceStatus5 fetches its identity fields in
' one multi-OID GET and reads them back by position, then uses QueryValueInt for the counters.
' Both routines depend on class state set elsewhere: _deviceName and _deviceSerial prefix every
' report line, _dh supplies consumable kind and colour values, and _errorLog collects messages
' that GravaLogError writes out. An SnmpException aborts the rest of either routine and is logged,
' while other exceptions are caught only around the persistence pair.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Get device info and write logs"

    ''' <summary>
    ''' Unlike PollDeviceStatus5, this routine appends to _reportLines without clearing it first, so
    ''' whatever the list already holds stays ahead of these six lines.
    ''' </summary>
    Private Sub BuildDeviceReport(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal extended As Boolean)
        Try

            Dim deviceId, timestamp, statusText As String
            Dim totalPages As Integer
            Dim statusCode, model, manufacturer As String
            Dim counterSum As Integer
            ' These two labels are not used in the report lines. They are passed unchanged as the
            ' last two arguments of SaveInventoryReport.
            Dim infoLabel1 As String = ResourceStrings.GetString(82439336)
            Dim infoLabel2 As String = ResourceStrings.GetString(82439333)
            ' The time is captured once, so all six report lines, WriteXMLData and
            ' SaveInventoryReport carry the same timestamp. fileStamp uses a different format and
            ' goes only to QueryTonerLevels.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            model = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82386066))
            ' The manufacturer is a fixed resource string, not a value read from the device.
            manufacturer = ResourceStrings.GetString(82408263)
            ' The detail texts are fetched in one order but passed to SaveInventoryReport in
            ' another (5, 2, status, 3, 4, host, 1). That call is positional, so renaming or
            ' reordering these variables must keep that mapping intact.
            Dim detailText1 As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82408655))
            Dim detailText2 As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390088))
            Dim detailText4 As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436187))
            Dim detailText3 As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim detailText5 As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82349264))
            statusText = String.Empty
            statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' There is no Case Else, so an unrecognised status code leaves statusText empty, and
            ' that empty value is what SaveInventoryReport receives.
            Select Case statusCode
                ' The string reported by the device is compared with five resource strings, and
                ' the first matching Case picks the status text.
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

            ' This zero is overwritten at the totalPages query below. It only gives the variable a
            ' defined value before the counters are read.
            totalPages = 0
            Dim counter1 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408471))
            Dim counter2 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409131))
            Dim counter3 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409325))
            ' The remainder is the total minus these two counters. For example, total 1000 with
            ' counters 300 and 150 gives counterSum 450 and remainder 550. It goes negative if the
            ' two counters exceed the total.
            counterSum = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408933)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409375))
            totalPages = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408234))
            Dim remainder As Integer = totalPages - counterSum

            ' Each line is name, separator, serial, separator, timestamp, separator, device id,
            ' then a label string and a value. The six lines are added in a fixed order: total,
            ' counter1, counter2, counterSum, remainder, counter3.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & counterSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & remainder)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counter3)

            'Salva informações coletadas pela OID
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, deviceId)

            ' Only the XML write and the inventory store are wrapped here, so a failure there is
            ' logged and the alert and event collection below still runs.
            Try
                WriteXMLData(host, community, snmpVersion, manufacturer, model, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, model, deviceId, detailText5, detailText2, statusText, detailText3, detailText4, host, detailText1, infoLabel1, infoLabel2)

            Catch ex_ As Exception
                ' Each error entry is framed by the same separator string before and after. This
                ' block records the message but not the host, unlike the matching block in
                ' PollDeviceStatus5.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex_.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from the
            ' _deviceEvents object, which also receives the device id, name, serial and total page
            ' count.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException

            'Grava log Operação de classe imprópria ao enumerar as informações do Dispositivo
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' This catch covers SnmpException thrown anywhere in the outer body, including the
            ' query helpers, QueryTonerLevels and the alert calls. Anything after the failing call
            ' is skipped.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Chama função de gravação do Log de Erro
            GravaLogError()

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reads the identity and status fields with a single SNMP GET and picks each value by its
    ''' position in the reply. It then queries the counters one by one, builds the report lines,
    ''' records five consumables, and finally collects alerts and events before storing the data.
    ''' </summary>
    Private Sub PollDeviceStatus5(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal extended As Boolean)
        Try
            Dim deviceId, timestamp As String
            ' The reply is held as Object so one variable can take any packet type. Its members
            ' are therefore read late-bound through CallByName below.
            Dim response As Object
            Dim totalPages As Integer
            Dim request As SnmpSharpNet.Pdu
            Dim manufacturer, model As String
            Dim difference As Integer
            Dim statusText, fileStamp, statusCode As String
            Dim pageCount, subtotal As Integer
            Dim counter5, counter3, counter4, counter6, counter7, counter8, combinedCount As Integer
            Dim communityString As New SnmpSharpNet.OctetString(community)
            ' The community string becomes the agent parameters. The version is set on these
            ' parameters by the Select that follows.
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)
            Dim infoLabel1 As String = ResourceStrings.GetString(82443000)
            Dim infoLabel2 As String = ResourceStrings.GetString(82437233)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fileStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both shared lists are emptied first, so the lines added below are the only content
            ' of _reportLines after this call.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version argument is upper-cased and trimmed before it is compared with the three
            ' resource strings. An unmatched version leaves the parameters at their default
            ' version.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet

            End Select

            Dim ipAddr As New SnmpSharpNet.IpAddress(host)
            ' SnmpSharpNet's UdpTarget takes peer, port, timeout in milliseconds and retry count.
            ' Here that is the standard SNMP port 161, a 2000 ms timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            'Monta strutura de requisição: OID
            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order in which these eight OIDs are added fixes the reply indexes read below: 0
            ' model, 1 device id, 2 detailText1, 3 detailText2, 4 status code, 5 total pages, 6
            ' detailText4, 7 detailText3. Inserting or reordering an OID means updating every
            ' index used in the CallByName reads.
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            'Execute SNMP GET with supplied parameters
            Try
                ' The Finally block closes the UDP target whether or not Request throws. If it
                ' throws, the exception still reaches the outer catch.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            manufacturer = ResourceStrings.GetString(82408263)
            ' Each value is read through three late-bound steps. First a member of the reply
            ' packet, then an indexed member at the OID's position, then a member of that entry,
            ' which is finally turned into text.
            model = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' This routine sets detailText5 to an empty string instead of querying it, so
            ' SaveInventoryReport receives an empty value in that position.
            Dim detailText5 As String = String.Empty
            Dim detailText2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim detailText1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt throws InvalidCastException if the reply text is not numeric. That exception is
            ' not an SnmpException, so neither catch in this routine handles it.
            totalPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three substrings are removed from the raw text before HexToString converts it. The
            ' same cleanup is applied to detailText3 on the next line.
            Dim detailText4 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim detailText3 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            statusText = String.Empty

            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The status mapping matches BuildDeviceReport case for case, and likewise leaves
            ' statusText empty when no case matches.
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

            Dim netCount As Integer

            ' For one specific device name, a further counter is subtracted from the total before
            ' the first line is written. For example, 5000 minus 200 gives 4800. That reduced
            ' total is then used for difference, QueryTonerLevels and the event collection.
            If _deviceName.Equals(ResourceStrings.GetString(82408833)) = True Then
                totalPages = totalPages - QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409235))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            End If

            ' All counters are zeroed before being assigned. Each is overwritten by its own query
            ' below.
            pageCount = 0
            counter5 = 0
            difference = 0
            subtotal = 0
            counter3 = 0
            counter4 = 0
            counter6 = 0
            counter7 = 0
            counter8 = 0

            ' These are the same two counters that BuildDeviceReport reports as counter1 and
            ' counter2. For example, total 4800 with a subtotal of 3000 gives difference 1800.
            subtotal = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409131))
            difference = totalPages - subtotal
            pageCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408518))
            ' Six counters are summed and subtracted from pageCount. For example, pageCount 900
            ' with a combined count of 250 gives netCount 650. Both values are only reported for
            ' the device name checked below.
            combinedCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409409))
            netCount = pageCount - combinedCount
            counter3 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409325))
            counter4 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409273))
            counter5 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82348687))
            counter6 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82348559))
            counter7 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82349020))
            counter8 = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82348973))

            ' Lines use the same name, serial, timestamp and id prefix as BuildDeviceReport. The
            ' fixed order is subtotal, difference and pageCount, then optionally netCount and
            ' combinedCount, then counters 4, 3, 5, 6, 7 and 8.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & subtotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & difference)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & pageCount)

            ' The two extra lines appear only when _deviceName equals this resource string. For
            ' every other device these lines are omitted, though netCount and combinedCount are
            ' still queried.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) = True Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & netCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & combinedCount)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82392937) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82348288) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82348780) & counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82348759) & counter8)

            'Salva informações coletadas pela OID
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, difference, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, model, manufacturer, _deviceSerial, deviceId)
            ' Each of the five consumable calls passes three resource strings plus a kind and
            ' colour from _dh. The last call uses the waste-toner kind with no colour. All five
            ' pass difference as the sixth argument, whereas BuildDeviceReport passes totalPages
            ' there.
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, difference, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, model, manufacturer, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, difference, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, model, manufacturer, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, difference, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, deviceId)
            QueryTonerLevels(host, community, snmpVersion, fileStamp, totalPages, difference, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, model, manufacturer, _deviceSerial, deviceId)
            ' Alerts and events are gathered before the XML write here. An SnmpException from them
            ' skips WriteXMLData and SaveInventoryReport, whereas BuildDeviceReport writes first.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            ' Eventos receives the possibly reduced totalPages from the device-name adjustment
            ' above, not the raw value from the GET reply.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)
            ' The inner catch logs any failure of the XML write or the store and carries on. A
            ' failure in WriteXMLData also skips SaveInventoryReport.
            Try
                ' SaveInventoryReport runs only after WriteXMLData returns normally. Both get the
                ' same timestamp that prefixes the report lines.
                WriteXMLData(host, community, snmpVersion, manufacturer, model, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, model, deviceId, detailText5, detailText2, statusText, detailText3, detailText4, host, detailText1, infoLabel1, infoLabel2)
            Catch ex_ As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' This error block also records the host, which the matching block in
                ' BuildDeviceReport omits.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex_.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' This catch handles SnmpException from the GET, the counter queries, QueryTonerLevels
            ' and the alert calls. The entries are framed by separators, and GravaLogError is
            ' called so the buffered messages are written out.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

End Class
