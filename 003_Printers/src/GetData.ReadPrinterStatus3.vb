' Polls one printer over SNMP with a single Get request for 25 identifiers, then turns the reply
' into counters, a status text, serial data and four colour supply levels. The reply is read by
' position: the counters become rows in _reportLines, the supplies become rows in _detailLines
' with a SaveSupplyLevel call for each, and the waste supply comes from separate helper queries.
' It then refreshes Alertas and Eventos and writes the XML and inventory report. _reportLines and
' _detailLines are shared fields that are cleared and rebuilt on every call. Failures go into
' _errorLog, which GravaLogError then writes.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Declarações"
#End Region

#Region "Funcções Privadas"
    ''' <summary>
    ''' hostAddress is turned into an IpAddress and also passed to the helper queries. community
    ''' goes into the agent parameters. version is matched after upper-casing and trimming, so " v2c
    ''' " and "V2C" select the same case.
    ''' </summary>
    Private Sub ReadPrinterStatus3(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim response As Object
            Dim request As Pdu
            Dim serialNumber As String
            Dim readDate As String
            Dim supplyValue As String
            Dim supplyLevel As Integer
            Dim supplyType As String
            Dim supplyColor As String
            Dim colorCounter As Integer
            Dim extraText1 As String
            Dim extraText2 As String
            Dim value0 As String
            Dim fixedText As String
            Dim statusText As String
            Dim readTime As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim blackCounter As Integer
            Dim versionText As String
            Dim communityText As New OctetString(community)
            ' AgentParameters carries both the community and, after the Select below, the protocol
            ' version used by target.Request.
            agentParams = New AgentParameters(communityText)
            ' Both tag texts are read once here and used only as the last two arguments of
            ' SaveInventoryReport.
            Dim tagText1 As String = ResourceStrings.GetString(82443000)
            Dim tagText2 As String = ResourceStrings.GetString(82437233)
            ' readDate and readTime come from two separate Date.Now calls with different formats.
            ' readDate goes into every report and detail row and into the XML and inventory
            ' report, while readTime goes only to SaveSupplyLevel.
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared first, so after a call they hold only this poll's rows. A
            ' failure partway leaves only the rows added before it.
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = version.ToUpper.Trim
            ' Only agentParams.Version matters after this Select, because response is reassigned
            ' from target.Request below. If the text matches none of the three cases, the version
            ' is left as the AgentParameters default.
            Select Case versionText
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
            Dim agentIp As New IpAddress(hostAddress)
            ' SnmpSharpNet UdpTarget on port 161 with a 2000 ms timeout and 1 retry.
            Dim target As New UdpTarget(agentIp, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The reply is read below by index in the order of these Add calls. Index 0 is the
            ' first Add and index 24 the last. Inserting, removing or reordering an Add shifts
            ' every positional read further down.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82347510))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82352634))
            request.VbList.Add(ResourceStrings.GetString(82352596))
            request.VbList.Add(ResourceStrings.GetString(82352558))
            request.VbList.Add(ResourceStrings.GetString(82346689))
            request.VbList.Add(ResourceStrings.GetString(82352660))
            request.VbList.Add(ResourceStrings.GetString(82352505))
            request.VbList.Add(ResourceStrings.GetString(82351658))
            request.VbList.Add(ResourceStrings.GetString(82346378))
            request.VbList.Add(ResourceStrings.GetString(82351621))
            request.VbList.Add(ResourceStrings.GetString(82353042))
            request.VbList.Add(ResourceStrings.GetString(82352092))
            request.VbList.Add(ResourceStrings.GetString(82353005))
            request.VbList.Add(ResourceStrings.GetString(82352055))
            request.VbList.Add(ResourceStrings.GetString(82352964))
            request.VbList.Add(ResourceStrings.GetString(82353134))
            request.VbList.Add(ResourceStrings.GetString(82353080))

            ' The Finally closes the UDP target even when Request throws. All later SNMP reads go
            ' through helper methods that take the host, community and version rather than this
            ' target.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Each late-bound chain reads a property of the reply, indexes it by position, reads a
            ' property of that entry and converts it to text. The same pattern with a different
            ' index is used for every read below.
            value0 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            fixedText = ResourceStrings.GetString(82433409)
            Dim value1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' statusText starts empty, so a code that matches none of the five cases below reaches
            ' SaveInventoryReport as an empty string.
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Translates the raw status code at index 3 into display text. Both the codes and the
            ' texts are resource strings, and the comparison is an exact string match.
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

            ' serialNumber, from index 4, is repeated in every report row, detail row and save
            ' call. It is also passed to the device events lookup.
            serialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The resource-string text is removed from the raw value before HexToString converts
            ' it. Indexes 6 and 7 are treated the same way.
            Dim hexText6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on text that is not a number. These counter reads sit outside the inner
            ' handlers, and the outer Catch accepts only SnmpException, so such an error leaves
            ' the method.
            blackCounter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            colorCounter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter11 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter12 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' counterSum is the sum of the values at indexes 23 and 24. For example, 1200 and 300
            ' give 1500. Both are Integer, so a total above Integer.MaxValue raises an
            ' OverflowException.
            Dim counterSum As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter14 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter13 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' This counter is not part of the batched request and is fetched by a separate
            ' QueryValueInt call.
            Dim extraCounter As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82353327))

            ' There are nine report rows, each with the same prefix of device name, device serial,
            ' read date and serial number. Each row then has its own label resource and one
            ' counter, in the order black, index 9, colour, 11, 12, 13, the extra counter, 14 and
            ' then the sum.
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(blackCounter))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443894) + CStr(counter9))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443870) + CStr(colorCounter))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) + CStr(counter11))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) + CStr(counter12))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82380239) + CStr(counter13))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437499) + CStr(extraCounter))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82390642) + CStr(counter14))
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) + CStr(counterSum))

            ' Supplies are processed in a fixed order. An exception in any step skips the
            ' remaining supplies, but rows already added and saves already made stay in place, and
            ' execution continues with the alerts.
            Try

                'Black
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                extraText1 = String.Empty
                extraText2 = String.Empty
                ' extraText1 and extraText2 stay empty for every supply. They only keep the detail
                ' row at eleven delimited fields.
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                ' The black supply row uses blackCounter as its page counter, while cyan, magenta,
                ' yellow and waste all use colorCounter.
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(blackCounter) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + extraText1 + ResourceStrings.GetString(82438990) + extraText2 + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                ' Supply value and level come from indexes 15 and 16. Cyan, magenta and yellow use
                ' the next pairs, 17/18, 19/20 and 21/22.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedText, serialNumber, _dh.Toner, _dh.Color_Black, supplyValue, blackCounter, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                'Cyan
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                extraText1 = String.Empty
                extraText2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                ' Same row layout as black, but with colorCounter in the counter column.
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(colorCounter) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + extraText1 + ResourceStrings.GetString(82438990) + extraText2 + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedText, serialNumber, _dh.Toner, _dh.Color_Cyan, supplyValue, colorCounter, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                'Magenta
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                extraText1 = String.Empty
                extraText2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(colorCounter) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + extraText1 + ResourceStrings.GetString(82438990) + extraText2 + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedText, serialNumber, _dh.Toner, _dh.Color_Magenta, supplyValue, colorCounter, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                'Yellow
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                extraText1 = String.Empty
                extraText2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(colorCounter) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + extraText1 + ResourceStrings.GetString(82438990) + extraText2 + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedText, serialNumber, _dh.Toner, _dh.Color_Yellow, supplyValue, colorCounter, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                'Waste Toner
                supplyValue = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82442279))
                extraText1 = String.Empty
                extraText2 = String.Empty
                supplyType = _dh.Waste_Toner
                ' QueryValueInt is used here for the level. Its result goes into both the detail
                ' row and SaveSupplyLevel.
                supplyLevel = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Na
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + readDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(colorCounter) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + extraText1 + ResourceStrings.GetString(82438990) + extraText2 + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                ' This save passes the local supplyType and supplyColor, which at this point hold
                ' _dh.Waste_Toner and _dh.Color_Na.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedText, serialNumber, supplyType, supplyColor, supplyValue, colorCounter, CStr(_dh.Spl_Serial_Doc), supplyLevel)

            Catch ex As Exception
                ' Each error block is framed by the same resource string before and after it. The
                ' inner lines are prefixed with the current time in readDate's format and record
                ' the host and the exception message.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352806))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called straight after the block is added, so the supply failure
                ' is written before polling moves on to the alerts.
                Me.GravaLogError()
            End Try

            ' Alertas and Eventos are assigned outside any inner handler. Only an SnmpException
            ' from either call is caught, by the outer Catch.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            ' Device events receive this poll's serial number and black counter, so they reflect
            ' the values read above.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, serialNumber, _deviceName, _deviceSerial, blackCounter)
            ' The XML write and the report save share one handler. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(hostAddress, community, version, fixedText, value0, serialNumber, readDate)
                ' statusText may be empty here, and hexText6, hexText7, value1, value2 and value5
                ' come from indexes 6, 7, 1, 2 and 5 of the same reply.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, fixedText, value0, serialNumber, value5, value2, statusText, hexText6, hexText7, hostAddress, value1, tagText1, tagText2)
            Catch ex As Exception
                ' This block records only the timestamped message and does not include the host
                ' address.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This block is reached by SNMP errors from the request, the positional reads, the
            ' extra counter and the alert calls. SnmpExceptions raised inside the two inner Try
            ' blocks are caught by their own general handlers instead.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352734))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            ' The report and detail lists keep whatever was added before the failure, because they
            ' are not cleared again here.
            Me.GravaLogError()
        End Try
    End Sub
#End Region

End Class
