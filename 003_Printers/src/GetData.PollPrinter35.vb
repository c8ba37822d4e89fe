' Polls one printer over SNMP and its web page, then records its page counters, five supply
' levels, alerts, events and an inventory report. A single Get request carries 23 object
' identifiers, and every later read picks a value out of the response's variable list by its
' position, so the order of the VbList.Add calls fixes the meaning of each index. Page counters
' come from the device's web page and replace the SNMP total when the page can be read. The method
' clears and refills the shared _reportLines and _detailLines lists and passes its results to
' WriteXMLData, SaveSupplyLevel and SaveInventoryReport.
Imports System.Management
Imports System.Text
Imports System.Data.SqlClient
Imports System.Net
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Data.Odbc

Partial Public Class GetData

    '-----------------------------------------------------------------------------------
    ' PollPrinter35
    '-----------------------------------------------------------------------------------
    Private Sub PollPrinter35(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        ' All locals are declared together; response is typed Object, so its members are reached
        ' late-bound through CallByName, and the counters are Integer, so a value beyond Integer
        ' range makes CInt throw.
        Dim hostName As String, response As Object, request As Pdu, totalCount As Integer, supplyCode, supplyDescription As String, supplyPercent As Integer, supplyName, supplyColor, readTime, model, supplyType As String, supplyCounter As Integer, readDate, deviceType, statusText As String, webCounters() As String, statusCode As String, agentParams As AgentParameters, colorCount As Integer, versionText As String, descriptionParts() As String, copyCount, otherCount, printCount As Integer
        Try
            Dim communityString As New OctetString(community), target As UdpTarget
            Dim extraInfo1, extraInfo2 As String
            ' Both lists are cleared here, so when the poll fails later they hold nothing from an
            ' earlier call. readDate and readTime come from two separate Date.Now calls: the date
            ' feeds the report lines, the time feeds the detail lines. The version text is
            ' upper-cased and trimmed, so the match below ignores case and surrounding spaces.
            agentParams = New AgentParameters(communityString) : extraInfo1 = ResourceStrings.GetString(82443000) : extraInfo2 = ResourceStrings.GetString(82439333) : readDate = Format(Date.Now, ResourceStrings.GetString(82439080)) : readTime = Format(Date.Now, ResourceStrings.GetString(82413824)) : _reportLines.Clear() : _detailLines.Clear() : versionText = version.ToUpper.Trim
            ' Only agentParams.Version has a lasting effect here, because the packet object
            ' assigned to response is replaced by the result of target.Request further down. A
            ' version text matching none of the three cases leaves the version as AgentParameters
            ' set it.
            Select Case versionText
                Case ResourceStrings.GetString(82414588) : agentParams.Version = SnmpVersion.Ver1 : response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) : agentParams.Version = SnmpVersion.Ver2 : response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) : agentParams.Version = SnmpVersion.Ver3 : response = New SnmpV3Packet()
            End Select
            ' UdpTarget sends to the standard SNMP port 161 with a 2000 millisecond timeout and 1
            ' retry, and the request is a single Get PDU.
            Dim snmpAddress As New SnmpSharpNet.IpAddress(ipAddress) : target = New UdpTarget(CType(snmpAddress, System.Net.IPAddress), 161, 2000, 1) : request = New Pdu(PduType.Get)
            ' The 23 identifiers are read back by position: 0 description, 1 host name, 2 and 3
            ' further device texts, 4 status code, 5 total count, 6 and 7 hex-encoded texts, then
            ' five supply groups at 8 to 10, 11 to 13, 14 to 16, 17 to 19 and 20 to 22, each as
            ' description, divisor and dividend of a percentage. Adding, removing or reordering a
            ' line here shifts every later index.
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82442826))
            request.VbList.Add(ResourceStrings.GetString(82442754))
            request.VbList.Add(ResourceStrings.GetString(82443236))
            request.VbList.Add(ResourceStrings.GetString(82443206))
            request.VbList.Add(ResourceStrings.GetString(82443134))
            request.VbList.Add(ResourceStrings.GetString(82443088))
            request.VbList.Add(ResourceStrings.GetString(82443058))
            request.VbList.Add(ResourceStrings.GetString(82443498))
            request.VbList.Add(ResourceStrings.GetString(82443468))
            request.VbList.Add(ResourceStrings.GetString(82443438))
            request.VbList.Add(ResourceStrings.GetString(82443366))
            request.VbList.Add(ResourceStrings.GetString(82443320))
            request.VbList.Add(ResourceStrings.GetString(82443290))
            request.VbList.Add(ResourceStrings.GetString(82443730))
            request.VbList.Add(ResourceStrings.GetString(82443700))
            ' The Finally closes the UDP target whether or not the request throws; an
            ' SnmpException then goes to the outer handler, and an exception of another type
            ' leaves the method.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' deviceType is a fixed resource text, not read from the device, and goes unchanged to
            ' every save call below.
            deviceType = ResourceStrings.GetString(82402837)
            ' Each CallByName chain reads a property of response, takes the entry at the given
            ' index of the next property, reads that entry's property and turns it into text.
            ' Entry 0 is split on semicolons, and the text before the first one becomes the model.
            descriptionParts = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            model = descriptionParts(0)
            ' A description with no semicolon makes index 1 throw IndexOutOfRangeException, which
            ' the outer handler does not catch, so the method ends here.
            Dim descriptionDetail As String = descriptionParts(1)
            ' Entries 3 and 2 are kept only as text and passed on to SaveInventoryReport.
            Dim deviceInfo3 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceInfo2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' hostName comes from entry 1 and is the key that every SPL_Error call below logs
            ' against.
            hostName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A non-numeric entry 5 makes CInt throw InvalidCastException, which also escapes the
            ' outer handler.
            totalCount = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource substrings are removed from the raw text of entry 6 before
            ' HexToString decodes it; entry 7 on the next line goes through the same steps.
            Dim decodedText1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' statusText starts empty, so a status code matching none of the five cases below is
            ' passed on as an empty string.
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case statusCode
                Case ResourceStrings.GetString(82437027) : statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : statusText = ResourceStrings.GetString(82436943)
            End Select
            ' The web counters start at 0 and the SNMP total read above is kept unless the
            ' web page supplies its own total. The report lines are only written when every
            ' web counter was read.
            colorCount = 0
            Dim webCountersRead As Boolean = False
            copyCount = 0 : otherCount = 0 : printCount = 0
            Try
                ' The web counters are read from fixed positions in the page text, split at
                ' carriage returns, so a change in the page layout silently moves every
                ' counter. Any failure here is logged, and the counters assigned before the
                ' failure are kept. For example, a non-numeric entry at position 34 keeps
                ' total, colour and print but leaves other and copy at 0.
                webCounters = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82409849), ResourceStrings.GetString(82407357)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr)
                ' These indexes need at least 39 entries in the split page; a shorter result
                ' throws IndexOutOfRangeException, which the Catch below handles like a conversion
                ' error.
                totalCount = CInt(webCounters(30))
                colorCount = CInt(webCounters(20))
                printCount = CInt(webCounters(10))
                ' This count is the sum of two entries; for example, entries 34 = 12 and 38 = 8
                ' give otherCount 20.
                otherCount = CInt(webCounters(34)) + CInt(webCounters(38))
                copyCount = CInt(webCounters(25))
                webCountersRead = True
            Catch ex As Exception
                ' The error is logged against the SNMP host name, and webCountersRead stays False,
                ' so none of the report lines below are written.
                _logger.SPL_Error(hostName, ex.Message)
            End Try
            If webCountersRead Then
            ' Each report line repeats the same prefix of device name, serial, read date and host
            ' name joined by one separator text, then a label text and one count, in the order
            ' total, print, colour, copy, other.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82443894) & CStr(printCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82443870) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82390642) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437485) & CStr(otherCount))
            End If
            ' colorCount is 0 whenever the web read failed before its colour entry or the page
            ' gave 0, so a failed web read takes the Else branch just as a count of 0 does.
            Dim hasColor As Boolean = colorCount > 0
            If hasColor Then
                ' This seven-argument WriteXMLData call passes the colour and total counts; a
                ' different WriteXMLData call with device details follows near the end.
                WriteXMLData(ipAddress, community, version, colorCount, totalCount, model, hostName)
            Else
                ' Only trace lines are written on this branch, and no colour data goes to
                ' WriteXMLData for this poll. The same resource text opens and closes the block so
                ' its entries group together in the trace.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & hostName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If
            ' Each of the five supply readings has its own Try, so a bad value in one supply is
            ' logged with that supply's own message prefix and the next supply is still read.
            Try
                Try
                    supplyCode = String.Empty
                    ' Entry 8 gives this supply's description, entry 9 the divisor and entry 10
                    ' the dividend of its percentage.
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    ' The VB / operator divides as Double, so the ratio is not truncated before
                    ' scaling, and the outer CInt rounds to a whole number: 37 over 120 gives
                    ' 30.83 and is stored as 31. A divisor of 0 gives an infinite or undefined
                    ' result that CInt cannot convert, so it throws and the Catch below logs it.
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    supplyType = ResourceStrings.GetString(82392178)
                    ' Every supply reading records the total page count as its counter,
                    ' and supplyCode is always empty.
                    supplyCounter = totalCount
                    ' The same colour value is assigned in all five supply blocks.
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Belt
                    ' The detail line is added before the reading is saved, so a failure in
                    ' SaveSupplyLevel still leaves this supply's line in the list.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                    ' SaveSupplyLevel receives totalCount twice, once as the device total and once
                    ' through supplyCounter, which holds the same number.
                    SaveSupplyLevel(_deviceName, _deviceSerial, readTime, model, deviceType, hostName, supplyName, supplyColor, supplyDescription, totalCount, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception : _logger.SPL_Error(hostName, ResourceStrings.GetString(82411351) & ex.Message) : End Try
                ' Second supply: entry 11 description, 12 divisor and 13 dividend, with the same
                ' steps as the first supply.
                Try
                    supplyCode = String.Empty
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    supplyType = ResourceStrings.GetString(82392178)
                    supplyCounter = totalCount
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Fuser
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, readTime, model, deviceType, hostName, supplyName, supplyColor, supplyDescription, totalCount, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception : _logger.SPL_Error(hostName, ResourceStrings.GetString(82411321) & ex.Message) : End Try
                ' Third supply: entries 14, 15 and 16 in the same roles.
                Try
                    supplyCode = String.Empty
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    supplyType = ResourceStrings.GetString(82392178)
                    supplyCounter = totalCount
                    supplyColor = _dh.Color_Na
                    supplyName = CStr(_dh.Samsung_T2_Roller)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, readTime, model, deviceType, hostName, supplyName, supplyColor, supplyDescription, totalCount, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception : _logger.SPL_Error(hostName, ResourceStrings.GetString(82411306) & ex.Message) : End Try
                ' Fourth supply: entries 17, 18 and 19 in the same roles.
                Try
                    supplyCode = String.Empty
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    supplyType = ResourceStrings.GetString(82392178)
                    supplyCounter = totalCount
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Waste_Toner
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, readTime, model, deviceType, hostName, supplyName, supplyColor, supplyDescription, totalCount, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception : _logger.SPL_Error(hostName, ResourceStrings.GetString(82411283) & ex.Message) : End Try
                ' Fifth supply: entries 20, 21 and 22, the last positions of the response's
                ' variable list.
                Try
                    supplyCode = String.Empty
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    supplyType = ResourceStrings.GetString(82392178)
                    supplyCounter = totalCount
                    supplyColor = _dh.Color_Na
                    supplyName = CStr(_dh.Samsung_Tray_1_Retard_Roller)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, readTime, model, deviceType, hostName, supplyName, supplyColor, supplyDescription, totalCount, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception : _logger.SPL_Error(hostName, ResourceStrings.GetString(82407674) & ex.Message) : End Try
            Catch ex As Exception
                _logger.SPL_Error(hostName, ResourceStrings.GetString(82409526) & ex.Message)
            End Try
            ' Alerts and events are gathered even when some or all supply readings failed.
            ' Events receive the total page count, which is the SNMP total when the page
            ' could not supply one.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' Unlike the alert call above, the events call also receives the host name, device
            ' name and serial.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, hostName, _deviceName, _deviceSerial, totalCount)
            Try
                ' Both writes share one Try, so if WriteXMLData throws, SaveInventoryReport is
                ' skipped for this poll. The inventory gets the text after the first semicolon of
                ' the description, entries 3 and 2, the mapped status text, the two decoded hex
                ' texts with entry 7's first, the IP address and the two extra resource texts read
                ' at the start.
                WriteXMLData(ipAddress, community, version, deviceType, model, hostName, readDate) : SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, model, hostName, descriptionDetail, deviceInfo3, statusText, decodedText2, decodedText1, ipAddress, deviceInfo2, extraInfo1, extraInfo2)
            Catch ex As Exception
                ' A failure in either write is traced with the model, IP address, host name and
                ' exception message, and the method still returns normally.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & hostName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpSharpNet's SnmpException is handled here. It writes five entries to
            ' _errorLog: a framing line, three lines stamped with the current date (a message
            ' text, the IP address, the exception message) and the framing line again. It then
            ' calls GravaLogError and writes the same failure to the trace log.
            _errorLog.Add(ResourceStrings.GetString(82438662)) : _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043)) : _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress) : _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message) : _errorLog.Add(ResourceStrings.GetString(82438662)) : GravaLogError() : _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169)) : _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914)) : _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress) : _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message) : _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub
End Class
