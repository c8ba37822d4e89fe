' Both methods read a networked device over SNMP and turn the answers into report lines, one
' detail line, and calls to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Each one first
' clears the shared _reportLines and _detailLines, picks the SNMP version from versionText, and
' sends a thirteen-entry Get PDU to UDP port 161. QueryDeviceSnmp11 reads each value from the
' response by its position, and adds counters and tray figures fetched over HTTP.
' QueryDeviceSnmpByOid reads each value through a separate QueryValueText or QueryValueInt call.
' Both then fill Alertas and Eventos, and log failures, the first through _logger and the second
' through _errorLog and GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The outer Try catches only SnmpException. A failed CInt, a missing response position or an
    ''' error from the alert calls outside the inner Try blocks leaves the method uncaught. Every
    ''' value is read from the single response held in snmpResult.
    ''' </summary>
    Private Sub QueryDeviceSnmp11(ByVal deviceIp As String, ByVal communityName As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            'Cria objetos para tratamento de SNMP
            Dim community As New OctetString(communityName)
            Dim agentParams As New AgentParameters(community)
            ' extraField1 and extraField2 are used only as the last two arguments of
            ' SaveInventoryReport.
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            ' Both timestamps are taken once, so every line this call writes carries the same
            ' time. formattedNow goes into report lines, detail lines, XML and inventory.
            ' formattedNow2, built from a different format string, goes only to SaveSupplyLevel.
            Dim formattedNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim formattedNow2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Declared as Object so the CallByName chains below bind late to whatever packet type
            ' the request returns.
            Dim snmpResult As Object

            ' Both lists are cleared before any query, so after the call they hold only this
            ' device's lines, or none if the query fails early.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The match ignores case and surrounding spaces. If no case matches, agentParams keeps
            ' its default version and snmpResult is set only by the request.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet
            End Select

            Dim address As New IpAddress(deviceIp)
            ' Arguments are peer, port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)

            ' The order of these thirteen entries sets the response positions read below. For
            ' example, the fifth entry is read as position 4 into value4. Inserting or moving an
            ' entry shifts every later read.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386131))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                ' The Finally closes the UDP socket even when Request throws. The SnmpException
                ' then reaches the outer Catch.
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each read takes a member of the response, indexes it by position, reads a member of
            ' that item and converts it to text. A position the response lacks throws at run time.
            Dim value0 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' fixedText is a constant resource string passed to SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            Dim fixedText As String = ResourceStrings.GetString(82433409)
            Dim value1 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim mappedValue3 As String = String.Empty
            ' The text at position 3 is translated through five resource pairs. Any other text
            ' leaves mappedValue3 empty.
            Select Case CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    mappedValue3 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mappedValue3 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mappedValue3 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mappedValue3 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mappedValue3 = ResourceStrings.GetString(82436943)
            End Select
            Dim value4 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A separator string is removed from the value text before HexToString is applied.
            ' Positions 6 and 7 go to SaveInventoryReport in this decoded form.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws on non-numeric text. Because this lies outside every inner Try and the
            ' error is not an SnmpException, it ends the method before any report line is written.
            Dim counter8 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter10 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report line joins device name, serial, timestamp and value4 with the same
            ' separator resource, then adds a per-line label and a counter. These three lines
            ' differ only in label and counter, using positions 8, 9 and 10.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82436922) & counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437526) & counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437538) & counter10)

            'Parte das bandejas
            Try
                ' The URL is a resource prefix, then deviceIp, then a resource suffix. The
                ' response is split on carriage returns by a late-bound call into a string array,
                ' and each line is traced.
                Dim lines() As String = CType(CallByName(Web_Request2(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                For i As Integer = 0 To lines.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82430430), lines(i))
                Next
                ' Assigning trimmed text to Integer converts it implicitly. Non-numeric text, or
                ' fewer than eleven lines, throws into the Catch below. Any report lines already
                ' added in this block stay.
                Dim lineValue10 As Integer = lines(10).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437499) & lineValue10)
                Dim lineValue4 As Integer = lines(4).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437485) & lineValue4)
                Dim otherLines() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82356828)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim otherValue1 As Integer = otherLines(1).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82390642) & otherValue1)

            Catch ex1 As Exception
                ' The failure is only logged, so the supply, alert and inventory steps below still
                ' run.
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357169))
                _logger.TraceLog(deviceIp, ex1.Message)
            End Try

            Try
                ' This repeats the block above, with the Web_Request2 URL built from a different
                ' prefix. If both blocks succeed, the three tray labels appear twice in
                ' _reportLines.
                Dim lines() As String = CType(CallByName(Web_Request2(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                For i As Integer = 0 To lines.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82430430), lines(i))
                Next
                Dim lineValue10 As Integer = lines(10).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437499) & lineValue10)
                Dim lineValue4 As Integer = lines(4).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437485) & lineValue4)
                Dim otherLines() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82356828)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim otherValue1 As Integer = otherLines(1).Trim
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82390642) & otherValue1)
            Catch ex2 As Exception
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357169))
                _logger.TraceLog(deviceIp, ex2.Message)
            End Try

            Try
                ' Positions 11 and 12 are read inside their own Try, so a failure here skips only
                ' the supply step.
                Dim value11 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim emptyField1 As String = String.Empty
                Dim emptyField2 As String = String.Empty
                Dim tonerText As String = _dh.Toner
                Dim counter12 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim colorText As String = _dh.Color_Black

                'Resolver erro gerado pelo impressores devido ao número de série da máquina
                If counter12.Equals(0) Then
                    ' A zero count becomes 1 before it is stored. For example, 0 is written as 1,
                    ' and 5 stays 5.
                    counter12 = 1
                End If

                ' SaveSupplyLevel runs before the detail line is added, so if it throws,
                ' _detailLines stays empty.
                SaveSupplyLevel(_deviceName, _deviceSerial, formattedNow2, value0, fixedText, value4, _dh.Toner, _dh.Color_Black, value11, counter8, _dh.Spl_Serial_Doc, counter12)
                ' The detail line has eleven separator-joined fields. The two empty fields keep
                ' the later columns in place.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & value11 & ResourceStrings.GetString(82438990) & emptyField1 & ResourceStrings.GetString(82438990) & emptyField2 & ResourceStrings.GetString(82438990) & tonerText & ResourceStrings.GetString(82438990) & counter12 & ResourceStrings.GetString(82438990) & colorText)

            Catch ex3 As Exception
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357125))
                _logger.TraceLog(deviceIp, ex3.Message)
            End Try
            ' These calls sit outside any inner Try, so an error other than SnmpException escapes
            ' the method.
            Alertas = GetDeviceAlerts(deviceIp, communityName, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, communityName, versionText, value4, _deviceName, _deviceSerial, counter8)
            Try
                ' If WriteXMLData fails, SaveInventoryReport is skipped, because both share one Try.
                WriteXMLData(deviceIp, communityName, versionText, fixedText, value0, value4, formattedNow)
                ' The decoded hexValue6 and hexValue7 fill the ninth and tenth arguments, and
                ' deviceIp and value1 follow them.
                SaveInventoryReport(_deviceName, _deviceSerial, formattedNow, fixedText, value0, value4, value5, value2, mappedValue3, hexValue6, hexValue7, deviceIp, value1, extraField1, extraField2)
            Catch ex_web As Exception
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357094))
                _logger.TraceLog(deviceIp, ex_web.Message)
            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException
            ' Only SNMP library errors reach here, for example a request that times out after its
            ' retry.
            _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357053))
            _logger.TraceLog(deviceIp, snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This sends the same kind of Get as the method above but keeps no response. Each value is
    ''' fetched again by OID string through QueryValueText or QueryValueInt. Only position 8 of the
    ''' counters is read, no HTTP tray step runs, and a single report line is produced.
    ''' </summary>
    Private Sub QueryDeviceSnmpByOid(ByVal deviceIp As String, ByVal communityName As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            ' Progress markers share one first argument, so the trace shows how far the method
            ' got.
            _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82443804))
            'Cria objetos para tratamento de SNMP
            Dim community As New OctetString(communityName)
            Dim agentParams As New AgentParameters(community)
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82439333)
            Dim formattedNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim formattedNow2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()
            ' Version selection works as in QueryDeviceSnmp11: case-insensitive and trimmed,
            ' leaving the default version when nothing matches.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Dim packet As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Dim packet As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    Dim packet As New SnmpV3Packet
            End Select

            Dim address As New IpAddress(deviceIp)
            ' Port 161, a 2000 ms timeout and one retry, the same as the first method.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)
            _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82443786))

            ' Several OID strings here differ from the first method's list, and the entries from
            ' 196 to 198 add the same string three times.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386131))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357710))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357666))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                ' The return value is discarded. An unanswered request still raises SnmpException
                ' here and ends the method at the outer Catch before any value is read.
                target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each QueryValueText call takes the same resource string used for that entry in the
            ' PDU, so the values match the request list by OID rather than by position.
            Dim value0 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82386066))
            Dim fixedText As String = ResourceStrings.GetString(82433409)
            Dim value1 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82386131))
            Dim value2 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82442456))
            Dim mappedValue3 As String = String.Empty
            ' The mapping is the same five pairs as in the first method. An unmatched text leaves
            ' mappedValue3 empty.
            Select Case QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82442432))
                Case ResourceStrings.GetString(82437027)
                    mappedValue3 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mappedValue3 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mappedValue3 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mappedValue3 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mappedValue3 = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82444280))
            Dim value4 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82357710))
            Dim value5 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82357666))
            ' Positions 6 and 7 are passed to SaveInventoryReport as read, without the HexToString step
            ' the other method applies.
            Dim value6 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82436163))
            Dim value7 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82436187))

            _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82355923))
            ' counter8 comes from QueryValueInt. The other two copies of that OID in the PDU are
            ' never read.
            Dim counter8 As Integer = QueryValueInt(deviceIp, communityName, versionText, ResourceStrings.GetString(82346648))
            _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82411395))

            ' Only the first of the three counter report lines is written here.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82436922) & counter8)

            'Parte dos Consumíveis
            Try
                _logger.TraceLog(ResourceStrings.GetString(82355937), ResourceStrings.GetString(82411413))
                Dim value11 As String = QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82442369))
                Dim emptyField1 As String = String.Empty
                Dim emptyField2 As String = String.Empty
                Dim tonerText As String = _dh.Toner
                ' counter12 is converted with CInt and has no zero-to-one replacement. Non-numeric
                ' text throws into the Catch below.
                Dim counter12 As Integer = CInt(QueryValueText(deviceIp, communityName, versionText, ResourceStrings.GetString(82346378)))
                Dim colorText As String = _dh.Color_Black

                ' Here the detail line is added before SaveSupplyLevel, so it stays even if saving
                ' fails.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formattedNow & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & value11 & ResourceStrings.GetString(82438990) & emptyField1 & ResourceStrings.GetString(82438990) & emptyField2 & ResourceStrings.GetString(82438990) & tonerText & ResourceStrings.GetString(82438990) & counter12 & ResourceStrings.GetString(82438990) & colorText)
                SaveSupplyLevel(_deviceName, _deviceSerial, formattedNow2, value0, fixedText, value4, _dh.Toner, _dh.Color_Black, value11, counter8, _dh.Spl_Serial_Doc, counter12)

            Catch ex2 As Exception
                ' Each error entry is framed by a separator line and its middle lines are
                ' timestamped. GravaLogError is called at once after the entry is built.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' As in the first method, errors from these two calls other than SnmpException are not
            ' caught.
            Alertas = GetDeviceAlerts(deviceIp, communityName, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, communityName, versionText, value4, _deviceName, _deviceSerial, counter8)
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped, because both share one
                ' Try.
                WriteXMLData(deviceIp, communityName, versionText, fixedText, value0, value4, formattedNow)
                ' value6 and value7 are passed as returned by QueryValueText, without hex
                ' decoding.
                SaveInventoryReport(_deviceName, _deviceSerial, formattedNow, fixedText, value0, value4, value5, value2, mappedValue3, value6, value7, deviceIp, value1, extraField1, extraField2)
            Catch ex_web As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex_web.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException
            ' The same framed error format records the device address and the SNMP error message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
