' Polls one printer over SNMP and turns the answers into report rows, supply-level records and an
' inventory entry. A single Get request fetches a fixed list of OIDs, and the response values are
' read back by position through late binding. Extra counters are fetched with separate
' QueryValueInt calls. Rows go into the shared `_reportLines` and `_detailLines` lists, which are
' cleared at the start of each poll. Failures are written to `_errorLog` and flushed by
' `GravaLogError` in separate guarded blocks, so a failure in the counter, supply or XML/inventory
' stage does not stop the stages after it.
Partial Public Class [GetData]
#Region "SNMP V1, V2c e V3"
    ''' <summary>
    ''' Builds the agent parameters for the requested SNMP version and sends the Get request. It
    ''' then derives page counters, saves the four toner rows, collects alerts and events, and
    ''' writes the XML data and the inventory report. Values already added to the lists or saved
    ''' before a failure stay in place, because each guarded block only stops the remaining steps
    ''' inside that block.
    ''' </summary>
    Private Sub PollPrinter51(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Dim printedPages As Integer
        Try
            ' Declared As Object so that it can hold a V1, V2 or V3 packet, and later the
            ' response. The properties of the response are then reached with CallByName instead of
            ' through a fixed packet type.
            Dim result As Object
            Dim communityOctet As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityOctet)
            ' These two OID strings are used only at the end, where they are passed to
            ' `SaveInventoryReport`.
            Dim serialNumberOid As String = ResourceStrings.GetString(82443000)
            Dim statusOid As String = ResourceStrings.GetString(82437233)
            ' `reportDate` is used in the report rows and in the error-log timestamps.
            ' `displayDate` uses a second format and is passed only to `SaveSupplyLevel`.
            Dim reportDate As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim displayDate As String = Format(Now, ResourceStrings.GetString(82413824))
            ' Clearing here means that rows from an earlier poll never mix with this poll's rows.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version name is upper-cased and trimmed before it is compared, so input such as
            ' " v2c " is matched the same as its normalized form. The case chosen sets both the
            ' agent version and the packet type.
            Select Case versionName.ToUpper.Trim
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
            Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
            ' Queries the standard SNMP port 161, with a 2000 ms timeout and 1 retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' Response variables are read back by index below, so the order of these Add calls
            ' defines every index used later. Inserting or moving one OID shifts all the positions
            ' that follow it.
            Dim requestPdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347376))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352505))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352467))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398855))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398882))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398808))
            Try
                ' The Finally closes the UDP target even when Request throws. An SnmpException
                ' then reaches the outer handler, and none of the rows are produced.
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each value read uses the same chain: a property of the response, then its indexed
            ' item at the given position, then that item's value as a string. Here position 0
            ' supplies the serial number that is passed to `SaveSupplyLevel`, `WriteXMLData` and
            ' `SaveInventoryReport`.
            Dim serialNumber As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The device type is a fixed string and is not read from the printer.
            Dim deviceType As String = ResourceStrings.GetString(82433535)
            Dim statusValue As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim counterValue As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim statusText As String = String.Empty
            Dim printerState As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Translates the raw state value at position 3 into display text. A value that matches
            ' none of the five cases leaves `statusText` empty.
            Select Case printerState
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
            ' `mappedStatus` from position 4 is repeated in every report row and detail row, and
            ' it is passed on to the alerts, events, XML and inventory calls.
            Dim mappedStatus As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceInfo As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A fixed substring is removed from the raw value before `HexToString` converts it.
            ' The same treatment is applied to position 7 on the next line.
            Dim tonerName As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerName As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The total is fetched with its own request through `QueryValueInt`, not taken from
            ' the batched response. It sits outside the counter guard, so a failure here reaches
            ' the outer handler.
            Dim totalPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82346648))
            ' Every report row shares one layout: device name, device serial, date and mapped
            ' status, joined by the same separator, then a label string and the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82436922) & CStr(totalPages))
            Try
                ' Sums three separately queried counters. Each `QueryValueInt` call is its own
                ' round trip to the host.
                Dim otherPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82352847)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82347246)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82353327))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82443894) & CStr(otherPages))
                ' Example: a total of 1000 and other pages of 150 give 850. If the block fails
                ' before this line, `printedPages` keeps its default of 0, and the cyan, magenta
                ' and yellow detail rows below carry 0.
                printedPages = totalPages - otherPages
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82443870) & CStr(printedPages))
                ' CInt throws on a non-numeric value. The catch then skips the remaining counter
                ' rows, but rows that were already added stay in the list.
                Dim pageCounter1 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82437526) & CStr(pageCounter1))
                Dim pageCounter2 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82437538) & CStr(pageCounter2))
                Dim pageCounter3 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82380239) & CStr(pageCounter3))
                Dim pageCounter4 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82390642) & CStr(pageCounter4))
                ' The last counter is the sum of two more separate queries.
                Dim pageCounter5 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82353286)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82352429))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82437485) & CStr(pageCounter5))
            Catch ex As Exception
                ' Error entries follow a fixed pattern. A banner line comes first, then
                ' timestamped lines for the stage message, the host and the exception text, then
                ' the banner again. `GravaLogError` is called afterwards.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353232))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Try
                ' Supplies are read in pairs of name and level from the response: positions 15 and
                ' 16 for black, 17 and 18 for cyan, 19 and 20 for magenta, and 21 and 22 for
                ' yellow. A failed CInt on any level stops the remaining colours, while earlier
                ' colours stay saved.
                Dim supplyName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim supplySerial As String = CStr(_dh.Spl_Serial_Doc)
                Dim supplyUnit As String = ResourceStrings.GetString(82392178)
                Dim supplyType As String = _dh.Toner
                Dim supplyLevel As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim supplyColor As String = _dh.Color_Black
                ' The black row carries `totalPages` as its page value, while the three colour
                ' rows below carry `printedPages`.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Each supply is written twice: once as a detail row, and once through
                ' `SaveSupplyLevel`, which gets `displayDate` instead of `reportDate`.
                SaveSupplyLevel(_deviceName, _deviceSerial, displayDate, serialNumber, deviceType, mappedStatus, supplyType, supplyColor, supplyName, totalPages, supplySerial, supplyLevel)

                ' The same locals are reused for each colour, so every field is reassigned before
                ' its row is built.
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                ' Cyan, magenta and yellow report `printedPages` rather than the total.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82438990) & CStr(printedPages) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayDate, serialNumber, deviceType, mappedStatus, supplyType, supplyColor, supplyName, printedPages, supplySerial, supplyLevel)

                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82438990) & CStr(printedPages) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayDate, serialNumber, deviceType, mappedStatus, supplyType, supplyColor, supplyName, printedPages, supplySerial, supplyLevel)

                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & mappedStatus & ResourceStrings.GetString(82438990) & CStr(printedPages) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayDate, serialNumber, deviceType, mappedStatus, supplyType, supplyColor, supplyName, printedPages, supplySerial, supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are collected even if the counter or supply blocks failed, because
            ' those failures are caught above.
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)
            ' Events receive the mapped status, device identity and `totalPages` gathered earlier
            ' in this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, mappedStatus, _deviceName, _deviceSerial, totalPages)
            ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(hostAddress, community, versionName, deviceType, serialNumber, mappedStatus, reportDate)
                ' The inventory entry reuses values read at the start: the raw position values,
                ' the translated status text, the two hex-decoded names and the two OID strings.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceType, serialNumber, mappedStatus, deviceInfo, counterValue, statusText, tonerName, printerName, hostAddress, statusValue, serialNumberOid, statusOid)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353588))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


#End Region

End Class
