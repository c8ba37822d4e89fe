' Reads a printer's identity, status and counter values over SNMP for one host and turns them into
' delimited report lines, alert data and stored records. Each of the three routines clears the
' shared _reportLines and _detailLines lists. It then gathers values from a multi-variable GET
' sent through a UdpTarget, read back by position with late-bound CallByName, or from separate
' QueryValueText/QueryValueInt calls, and appends lines built from _deviceName, _deviceSerial, the
' read date and the device id. When nothing throws earlier, each routine ends by calling
' WriteXMLData and then SaveInventoryReport, logging a failure there to _errorLog and flushing it
' with GravaLogError. Option Strict Off is what lets the Object-typed response be walked with
' CallByName and its results be assigned to String and Integer without explicit casts.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet
Imports TorneRo.Resources


Partial Public Class GetData

    ''' <summary>
    ''' Sends one eight-variable GET, maps positions in the reply to identity, status and text
    ''' fields, then issues separate QueryValueInt calls for the counters. The counters feed eight
    ''' report lines and the Eventos call. Only SnmpException is caught at this level, so an
    ''' InvalidCastException from CInt or an error from the late-bound calls leaves the method
    ''' uncaught.
    ''' </summary>
    Private Sub QueryPrinterCounters2(ByVal host As String, ByVal community As String, ByVal version As String, ByVal refresh As Boolean)
        Try

            Dim deviceId As String
            Dim readDate As String
            Dim response As Object
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim totalPages As Integer
            Dim groupPagesA As Integer
            Dim groupPagesB As Integer
            Dim secondCounter As Integer
            Dim firstCounter As Integer
            Dim deviceType As String
            Dim modelName As String
            Dim groupTotal As Integer
            Dim thirdCounter As Integer
            Dim fourthCounter As Integer

            Dim communityString As New OctetString(community)
            ' The community text is wrapped in an OctetString because AgentParameters takes it in
            ' that form; the same object also carries the protocol version chosen below.
            agentParams = New AgentParameters(communityString)
            Dim softwareKey As String = ResourceStrings.GetString(82443000)
            Dim codeKey As String = ResourceStrings.GetString(82437233)
            ' One timestamp is taken per run and reused in every report line and in both
            ' persistence calls, so all rows written by this call share the same read date.
            readDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Format(System.DateTime.Now, ResourceStrings.GetString(82413824))


            ' These lists are class state shared with the other query routines. Clearing them
            ' first keeps lines from an earlier device or run out of this report.
            _reportLines.Clear()
            _detailLines.Clear()

            '-----------------------------------------------------------------
            ' montando o pacote v1, v2 ou v3.
            '-----------------------------------------------------------------
            Select Case version.ToUpper.Trim
            ' The caller's version is trimmed and upper-cased before matching, so surrounding
            ' spaces and letter case do not matter. If nothing matches, agentParams keeps the
            ' version it was constructed with.
            Case ResourceStrings.GetString(82414588)
                agentParams.Version = SnmpVersion.Ver1
                response = New SnmpV1Packet
            Case ResourceStrings.GetString(82414568)
                agentParams.Version = SnmpVersion.Ver2
                response = New SnmpV2Packet

            Case ResourceStrings.GetString(82414564)
                agentParams.Version = SnmpVersion.Ver3
                response = New SnmpV3Packet

            End Select

            '-----------------------------------------------------------------
            ' montando o target.
            '-----------------------------------------------------------------
            Dim ipAddr As New IpAddress(host)
            ' The SnmpSharpNet UdpTarget arguments are the agent address, UDP port 161, a 2000 ms
            ' timeout and 1 retry.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            ' The order of the Add calls below fixes the position of each value in the reply. The
            ' first Add is position 0, so the CallByName reads with index 1 to 7 refer to the
            ' second through eighth entries. Reordering these lines changes which value lands in
            ' which variable.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Finally closes the UDP socket even when Request throws. An SnmpException (for
            ' example a timeout) then goes to the outer Catch at the end of the method.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            '-----------------------------------------------------------------

            deviceType = ResourceStrings.GetString(82408263)
            modelName = ResourceStrings.GetString(82431254)
            Dim emptyText As String = String.Empty
            ' Each of these chains reads a property of the reply, indexes into it with the given
            ' position, takes a property of that entry and converts it to text. Here position 3 is
            ' the fourth OID added above.
            Dim codeText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim serialText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Position 1, the second OID added, becomes the device id that prefixes every report
            ' line and is passed to the alert and persistence calls.
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt on the text of position 5 throws for a non-numeric reply, and that exception is
            ' not an SnmpException.
            Dim counterValue As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three substrings are removed from the raw value before HexToString decodes it; the
            ' same cleanup is applied to position 7 on the next line.
            Dim messageText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim descriptionText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            statusText = String.Empty

            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Maps the status value at position 4 to one of five texts. A value that matches none
            ' of the cases leaves statusText empty, and that empty text is what
            ' SaveInventoryReport receives.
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
            '-----------------------------------------------------------------

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82381431) _
                    & counterValue)
            '-----------------------------------------------------------------

            totalPages = 0
            ' The counters are zeroed before the queries, so a value that QueryValueInt returns as
            ' 0 yields a zero in the report.
            groupTotal = 0
            groupPagesA = 0
            groupPagesB = 0
            secondCounter = 0
            firstCounter = 0
            thirdCounter = 0
            fourthCounter = 0

            ' Each counter below is fetched by its own QueryValueInt call with the same host,
            ' community and version, independent of the GET above.
            firstCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))

            secondCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82408552))

            ' Example: firstCounter 1200 and secondCounter 300 give totalPages 1500. This sum is
            ' reported first and is also what Eventos receives.
            totalPages = secondCounter + firstCounter

            ' groupPagesA is the plain sum of six separately queried counters, and groupPagesB on
            ' the next statement is the sum of two more.
            groupPagesA = QueryValueInt(host, community, version, ResourceStrings.GetString(82409081)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82408883)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82409047)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82408997)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82409459)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82409409))

            groupPagesB = QueryValueInt(host, community, version, ResourceStrings.GetString(82409375)) _
              + QueryValueInt(host, community, version, ResourceStrings.GetString(82408933))

            ' Example: groupPagesA 400 and groupPagesB 150 give groupTotal 550. Integer addition
            ' throws OverflowException if the sum passes Integer.MaxValue.
            groupTotal = groupPagesB + groupPagesA
            thirdCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))
            fourthCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82409273))


            ' The eight counter lines all share the same name, serial, date and device-id prefix
            ' and differ only in the suffix key and value. The order is totalPages, firstCounter,
            ' secondCounter, groupTotal, groupPagesB, groupPagesA, fourthCounter and thirdCounter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82436922) _
                    & totalPages)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82443894) _
                    & firstCounter)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82443870) _
                    & secondCounter)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82380239) _
                    & groupTotal)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82380222) _
                    & groupPagesB)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82380196) _
                    & groupPagesA)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82390642) _
                    & fourthCounter)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82437485) _
                    & thirdCounter)

            '-----------------------------------------------------------------
            'Carregamento dos alertas default se tiver do device..
            Alertas = GetDeviceAlerts(host, community, version)
            ' insere os alertas dentro do documento XML
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            '-----------------------------------------------------------------

            '-----------------------------------------------------------------
            ' Persiste as informações XML do device.
            '-----------------------------------------------------------------
            Try

                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped. Either
                ' failure is logged and the method returns, but the report lines, Alertas and
                ' Eventos set above stay as they are.
                WriteXMLData(host, community, version, deviceType, modelName, deviceId, readDate)
                ' emptyText fills the seventh argument, and statusText, descriptionText and
                ' messageText come from the reply read above. Their order relative to host,
                ' serialText and the two keys must match SaveInventoryReport's parameter list.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, modelName, deviceId, emptyText, codeText, statusText, descriptionText, messageText, host, serialText, softwareKey, codeKey)

            Catch ex As Exception
                ' The log block is framed by the same separator line at start and end. Between
                ' them come a timestamped message, the host and the exception text, and
                ' GravaLogError writes out the collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Return
            End Try


            '-----------------------------------------------------------------



        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures from the GET, the QueryValueInt calls or the alert calls are logged in
            ' the same framed format with their own message key, and then the method returns. The
            ' lines already added to _reportLines stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82348898))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Same overall flow as QueryPrinterCounters2, but every value comes from an individual
    ''' QueryValueText/QueryValueInt call and progress is written through _logger.TraceLog. Only
    ''' three counter lines are produced.
    ''' </summary>
    Private Sub QueryPrinterCountersTraced(ByVal host As String, ByVal community As String, ByVal version As String, ByVal refresh As Boolean)
        Try

            ' Every trace call uses the same first argument and a different second one, so the
            ' trace shows how far the method got before it stopped.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is cleared at the start of each run so a value set on a previous run
            ' does not remain.
            DeviceHomolog = String.Empty

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379712))


            Dim totalPages As Integer
            Dim deviceId As String
            Dim readDate As String
            Dim alertLevel As String
            Dim printedPages As Integer
            Dim deviceType As String = ResourceStrings.GetString(82408263)
            ' These are queried one at a time rather than in a single PDU. Several of the keys
            ' used here (serial, code, device id) are the same ones QueryPrinterSupplies2 places
            ' in its GET.
            Dim modelName As String = QueryValueText(host, community, version, ResourceStrings.GetString(82348810))
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82390088))
            Dim serialText As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim codeText As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            ' Only one substring is removed before HexToString here, while QueryPrinterCounters2
            ' removes three.
            Dim messageText As String = HexToString(QueryValueText(host, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim descriptionText As String = HexToString(QueryValueText(host, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            QueryValueText(host, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim emptyText As String = String.Empty
            ' As in the other routines, this single timestamp is reused for every report line and
            ' both persistence calls.
            readDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim softwareKey As String = ResourceStrings.GetString(82443000)
            Dim codeKey As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379703))

            ' This is the default total. CInt throws on non-numeric text, and that exception
            ' escapes the SnmpException handler.
            totalPages = CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82348338)))

            Dim remainingPages As Integer

            ' The total is recalculated only when _deviceName equals this resource string. The
            ' zero-total fallback below also runs only inside this branch.
            If _deviceName.Equals(ResourceStrings.GetString(82444046)) Then
                If _deviceSerial.Equals(ResourceStrings.GetString(82349282)) Then
                    ' Sum of three counters. Example: a text value of 1000 plus 200 and 50 from
                    ' QueryValueInt gives 1250. CDbl is used on the text so it can be added before
                    ' CInt converts the result.
                    totalPages = CInt(CDbl(QueryValueText(host, community, version, ResourceStrings.GetString(82348338))) + QueryValueInt(host, community, version, ResourceStrings.GetString(82348472)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82348388)))
                Else
                    ' For other serials in this branch the total is the third counter alone. That
                    ' counter is read as text here and through QueryValueInt above.
                    totalPages = CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82348388)))
                End If

                ' If the chosen total comes out 0, it falls back to the sum of the first two
                ' counters.
                If totalPages = 0 Then
                    totalPages = QueryValueInt(host, community, version, ResourceStrings.GetString(82348338)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82348472))
                End If
            End If

            ' printedPages is the sum of two queried values, the second converted with CDbl. CInt
            ' then rounds to the nearest whole number, with ties going to even.
            printedPages = CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82408471)))
            printedPages = CInt(printedPages + CDbl(QueryValueText(host, community, version, ResourceStrings.GetString(82409131))))

            ' Example: totalPages 1500 and printedPages 1200 give remainingPages 300. If
            ' printedPages exceeds totalPages the result is negative and is reported as is.
            remainingPages = totalPages - printedPages

            'Escrita no XML
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82436922) _
                    & totalPages)
            ' Same prefix and suffix keys as the second and third counter lines of
            ' QueryPrinterCounters2, but carrying printedPages and remainingPages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82443894) _
                    & printedPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82443870) _
                    & remainingPages)

            ' alertLevel is read with the same key that supplies position 3 of
            ' QueryPrinterSupplies2's GET.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379679))
            'Get Alert
            alertLevel = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            Select Case alertLevel
            Case ResourceStrings.GetString(82437027)
            Case ResourceStrings.GetString(82437019)
            Case ResourceStrings.GetString(82437011)
            Case ResourceStrings.GetString(82437003)
            Case ResourceStrings.GetString(82436995)
            End Select

            ' Both alert calls happen before persistence, so Alertas and Eventos are set even if
            ' WriteXMLData or SaveInventoryReport then fails. Eventos receives the totalPages
            ' worked out above.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379655))
            'Carregamento dos alertas default se tiver do device.
            Alertas = GetDeviceAlerts(host, community, version)

            ' insere os alertas dentro do documento XML
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            '-----------------------------------------------------------------

            '-----------------------------------------------------------------
            ' Persiste as informações XML do device.
            '-----------------------------------------------------------------
            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is not called.
                WriteXMLData(host, community, version, deviceType, modelName, deviceId, readDate)
                ' Commas in the three device-text fields are replaced with '#' before saving, and
                ' an empty string is passed in the status position.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, modelName, deviceId, emptyText, codeText, String.Empty, messageText.Replace(","c, "#"c), descriptionText.Replace(","c, "#"c), host, serialText.Replace(","c, "#"c), softwareKey, codeKey)
            Catch ex As Exception
                ' This handler logs the timestamped message and the exception text but not the
                ' host.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Return
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException here is only written to the trace log. Nothing is added to
            ' _errorLog and GravaLogError is not called, so it differs from the other two
            ' routines.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379631) & ex.Message)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Sends one six-variable GET for identity and status, queries five counters separately, and
    ''' writes six report lines. It then calls QueryTonerLevels before persisting. A failed run
    ''' leaves whatever lines were already added.
    ''' </summary>
    Private Sub QueryPrinterSupplies2(ByVal host As String, ByVal community As String, ByVal version As String, ByVal refresh As Boolean)
        ' DeviceHomolog is cleared before the Try, so it is reset even when the SNMP work later
        ' fails.
        DeviceHomolog = String.Empty

        Try
            Dim response As Object
            Dim deviceId As String
            Dim readDate As String
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim totalPages As Integer
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim modelName As String
            Dim deviceType As String
            Dim firstCounter As Integer
            Dim secondCounter As Integer
            Dim groupPages As Integer

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These keys differ from the ones the two counter routines pass as the last two
            ' arguments of SaveInventoryReport.
            Dim softwareKey As String = ResourceStrings.GetString(82439336)
            Dim codeKey As String = ResourceStrings.GetString(82439333)

            readDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' readTime, unlike readDate, is handed to QueryTonerLevels further down.
            Dim readTime As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            '-----------------------------------------------------------------
            ' montando o pacote v1, v2 ou v3.
            '-----------------------------------------------------------------
            Select Case version.ToUpper.Trim
            Case ResourceStrings.GetString(82414588)
                agentParams.Version = SnmpVersion.Ver1
                response = New SnmpV1Packet
            Case ResourceStrings.GetString(82414568)
                agentParams.Version = SnmpVersion.Ver2
                response = New SnmpV2Packet
            Case ResourceStrings.GetString(82414564)
                agentParams.Version = SnmpVersion.Ver3
                response = New SnmpV3Packet
            End Select

            '-----------------------------------------------------------------
            ' montando o target.
            '-----------------------------------------------------------------
            Dim ipAddr As New IpAddress(host)
            ' Port 161, 2000 ms timeout and 1 retry, as in QueryPrinterCounters2.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            ' Positions follow the Add order: 0 model, 1 serial text, 2 code text, 3 status, 5
            ' device id. Position 4 is read later but its value is not kept.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))

            Try
                ' The socket is closed in Finally whether Request succeeds or throws.
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            '-----------------------------------------------------------------

            modelName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' deviceType is a fixed resource string, the same one the counter routines use.
            deviceType = ResourceStrings.GetString(82408263)
            ' Each of these reads uses the same CallByName chain as QueryPrinterCounters2: the
            ' reply, the indexed entry, then the entry's value as text.
            Dim serialText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim codeText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Same five-way status mapping as QueryPrinterCounters2; an unmatched value leaves
            ' statusText empty.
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
            '-----------------------------------------------------------------

            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' No description or message text is read in this routine, so empty strings are passed
            ' to SaveInventoryReport.
            Dim messageText As String = String.Empty
            Dim descriptionText As String = String.Empty
            Dim emptyText As String = String.Empty

            totalPages = 0
            ' Counters come from separate QueryValueInt calls. firstCounter and secondCounter make
            ' up totalPages, and the two values summed into groupPages are subtracted from it.
            firstCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82408471))
            secondCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))
            ' coveragePages is reported on the last line with the suffix key that
            ' QueryPrinterCounters2 uses for thirdCounter. It comes from the same query key as
            ' thirdCounter there.
            Dim coveragePages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))
            groupPages = QueryValueInt(host, community, version, ResourceStrings.GetString(82408933)) + _
                    QueryValueInt(host, community, version, ResourceStrings.GetString(82409375))
            '-----------------------------------------------------------------
            totalPages = firstCounter + secondCounter
            ' Example: firstCounter 900 and secondCounter 600 give totalPages 1500. A groupPages
            ' of 400 then leaves remainingPages 1100, which can go negative if groupPages is
            ' larger.
            Dim remainingPages As Integer = totalPages - groupPages

            ' Six lines share the same four-field prefix. The order is totalPages, firstCounter,
            ' secondCounter, groupPages, remainingPages and coveragePages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82436922) _
                    & totalPages)
            ' The suffix keys on this line and the next differ from the ones QueryPrinterCounters2
            ' uses for its first and second counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82437526) _
                    & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82437538) _
                    & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82380239) _
                    & groupPages)
            ' remainingPages uses its own suffix key, not the one used for remainingPages in the
            ' traced routine.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82379870) _
                    & remainingPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                & _deviceSerial & ResourceStrings.GetString(82438990) _
                & readDate & ResourceStrings.GetString(82438990) _
                & deviceId & ResourceStrings.GetString(82437485) _
                    & coveragePages)

            '-----------------------------------------------------------------

            QueryTonerLevels(host, community, version, readTime, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, deviceType, _deviceSerial, deviceId)

            '-----------------------------------------------------------------
            ' Persiste as informações XML do device.
            '-----------------------------------------------------------------
            Try
                ' By this point QueryTonerLevels has run with readTime, totalPages passed twice,
                ' and the model, type, serial and device id. An SnmpException from it would be
                ' caught by the outer handler, skipping both persistence calls.
                WriteXMLData(host, community, version, deviceType, modelName, deviceId, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, modelName, deviceId, emptyText, codeText, statusText,
                                  messageText, descriptionText, host,
                                  serialText, softwareKey,
                                  codeKey)

            Catch ex As Exception
                ' Logs the failure without the host, flushes it with GravaLogError and returns.
                ' The report lines and any work done by QueryTonerLevels stay as they are.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Return
            End Try
            '-----------------------------------------------------------------

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures are logged with this routine's own message key, the host and the
            ' exception text, then flushed with GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
            Return
        End Try
    End Sub


End Class
