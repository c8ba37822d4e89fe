' Polls one networked device with a single SNMP Get and turns the reply into report lines, a
' supply-level record, alert and event lists, and an inventory report. PollDevice112 sets up the
' agent parameters and the UDP target, asks for thirteen OIDs at once, and then reads the reply by
' numeric position through late-bound property calls. The results go into the shared _reportLines
' and _detailLines lists, which are cleared at the start of each poll, and into SaveSupplyLevel,
' GetDeviceAlerts, WriteXMLData and SaveInventoryReport. Failures are added to _errorLog and
' followed by a call to GravaLogError, with separate handling for the supply stage, the output
' stage and SNMP errors.
Partial Public Class GetData

#Region "Rede"

#Region "SNMP"

    ''' <summary>
    ''' Runs the whole poll for one host. snmpVersion is upper-cased and trimmed before it is
    ''' matched, so case and surrounding spaces do not matter. Only SnmpException is caught at this
    ''' level, so any other exception raised outside the two inner Try blocks leaves the method.
    ''' </summary>
    Private Sub PollDevice112(ByVal host As String, ByVal communityName As String, ByVal snmpVersion As String, ByVal flag As Boolean)

        Try
            Dim response As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim statusText As String
            Dim deviceModel As String
            Dim statusCode As String

            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim timestamp As String
            Dim description As String
            Dim pageCount As Integer
            Dim descriptionParts() As String
            Dim supplyIndex As String
            Dim supplyName As String
            Dim supplyType As String
            Dim levelPercent As Integer
            Dim supplyColor As String


            ' The community string is the only credential put into the agent parameters, and the
            ' version is set below once snmpVersion has been matched.
            Dim communityString As New SnmpSharpNet.OctetString(communityName)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            Dim reportValue1 As String = ResourceStrings.GetString(82439336)
            Dim reportValue2 As String = ResourceStrings.GetString(82439333)

            ' The current time is taken twice in two resource-defined formats. timestamp goes into
            ' the report and detail lines, the XML and the inventory report, while dateStamp goes
            ' only to SaveSupplyLevel.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields. Clearing them here means that afterwards they hold only
            ' this poll's lines, even if a later step fails.
            _reportLines.Clear()
            _detailLines.Clear()

            'versao
            Select Case snmpVersion.ToUpper.Trim
                ' Picks the protocol version and a matching packet object. The packet only gives
                ' response a starting value, because it is replaced by whatever target.Request
                ' returns. If no case matches, the agent parameters keep their default version.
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
            ' The agent is reached on the standard SNMP port 161, with a 2000 ms timeout and one
            ' retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
            'Definir OID

            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' Thirteen OIDs are requested in one Get, and the reads below select reply entries by
            ' index 0 to 12. Adding, removing or reordering an Add here changes which entry each
            ' of those indexes reaches.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372650))

            Try
                ' The Finally closes the target whether the request succeeds or throws. An
                ' SnmpException from the request reaches the outer Catch.
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            'Get Result

            description = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Split always returns at least one element, so descriptionParts(0), used later,
            ' exists even when description contains no space.
            descriptionParts = description.Split(" "c)
            Dim objectId As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' statusText stays empty when statusCode matches none of the five cases below.
            statusText = String.Empty

            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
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

            ' Entry 4 has five resource-defined substrings removed before HexToString converts it.
            ' Location and contact below go through the same clean-up, but location is read from
            ' entry 7 and contact from entry 6.
            deviceModel = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim errorState As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim location As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim contact As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws InvalidCastException for non-numeric text. This line is outside every
            ' inner Try and is not an SnmpException, so such a failure ends the method before any
            ' report line is added.
            pageCount = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Adds one summary line per poll, joining name, serial, timestamp, model and page
            ' count with resource-defined separators.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(pageCount))

            'CN
            Try
                ' The supply block has its own Try, so a failed read or division is logged and the
                ' poll still goes on to alerts, events and the XML and inventory output.
                supplyIndex = ResourceStrings.GetString(82407629)
                supplyName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim supplyUnit As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyType = _dh.Toner
                ' The level is entry 11 divided by entry 10, times 100. VB's / gives a Double, and
                ' the outer CInt rounds a tie to the even integer: 350 of 1000 gives 35, while 125
                ' of 1000 gives 12.5 and then 12. If entry 10 is 0 the result is infinite or NaN,
                ' CInt throws OverflowException, and the Catch below handles it.
                levelPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                supplyColor = _dh.Color_Black
                ' The detail line repeats the summary fields and then appends index, name, unit,
                ' type, level and color, in that order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyIndex & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & supplyColor)

                ' Stores the same supply reading, passing dateStamp instead of timestamp and the
                ' full description text.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, description, ResourceStrings.GetString(82433432), deviceModel, supplyType, supplyColor, supplyIndex, pageCount, supplyName, levelPercent)
            Catch ex As Exception
                ' The logged entries are framed by the same resource line before and after, and
                ' each entry in between starts with the current time. GravaLogError is called once
                ' the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82375372))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are collected even when the supply block failed. The event call
            ' also receives the model, name, serial and page count read above.
            Alertas = GetDeviceAlerts(host, communityName, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, communityName, snmpVersion, deviceModel, _deviceName, _deviceSerial, pageCount)


            'xml
            Try
                ' descriptionParts(0) is the text of entry 0 before its first space. Both outputs
                ' share one Try, so if WriteXMLData throws, SaveInventoryReport is skipped for
                ' this poll.
                WriteXMLData(host, communityName, snmpVersion, descriptionParts(0), description, deviceModel, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, descriptionParts(0), description, deviceModel, errorState, deviceDescription, statusText, location, contact, host, objectId, reportValue1, reportValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Handles an SnmpException raised outside the two inner Try blocks, including one from
            ' the request itself. The host is logged next to the message so that the failing
            ' device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82375276))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#End Region

End Class
