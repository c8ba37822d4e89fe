' Polls a printer over SNMP and turns the response into report, supply-detail, inventory and XML
' records, in two variants that share one pattern. Each variant clears the shared _reportLines and
' _detailLines lists, sends one Get request, reads the response values by their position in the
' request, and appends delimited text lines built from _deviceName and _deviceSerial, which must
' be set before the call. Supply reading and the XML/inventory save each run in their own Try
' block, so a failure in either is logged to _errorLog and passed to GravaLogError while the rest
' of the method continues. Only an SnmpException is caught around the whole body; any other
' exception raised outside the inner blocks leaves the method.
Imports SnmpSharpNet

Partial Public Class GetData
#Disable Warning IDE1006 ' Estilos de Nomenclatura

#Enable Warning IDE1006 ' Estilos de Nomenclatura

    ''' <summary>
    ''' Does the fuller query: sends nineteen variables in one Get, records the total page count and
    ''' one supply level, and saves that supply level with SaveSupplyLevel before fetching alerts
    ''' and events and writing the XML and inventory records.
    ''' </summary>
    Private Sub QueryDeviceFull(ByVal ipAddress As String, ByVal community As String, ByVal versionName As String, ByVal detailed As Boolean)
        Try
            Dim requestPdu As Pdu
            Dim result As Object
            Dim statusText, deviceModel, statusCode As String
            Dim agentParams As AgentParameters
            Dim readDate As String
            Dim totalPages As Integer
            Dim sysDescription, vendor, versionText, supplyDescription, supplyModel, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            ' The community string is wrapped as an OctetString because AgentParameters takes the
            ' community in that form; it is used for every SNMP version chosen below.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim printerType As String = ResourceStrings.GetString(82439336)
            Dim printerClass As String = ResourceStrings.GetString(82437233)
            ' readDate is stamped once here and reused in every report, detail, XML and inventory
            ' record from this call, so all of them carry the same timestamp.
            readDate = Format(Now, ResourceStrings.GetString(82439080))
            ' readDate and readTime are formatted from two separate reads of Now. readTime is used
            ' only for SaveSupplyLevel, and every other record uses readDate.
            Dim readTime As String = Format(Now, ResourceStrings.GetString(82413824))
            ' Both lists are shared with the rest of the class, so clearing them here means they
            ' hold only this device's lines after the call; lines from the previous device are
            ' discarded even if this query later fails.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version name is upper-cased and trimmed before matching, so case and surrounding
            ' spaces in the configured name do not matter. If no case matches, agentParams keeps
            ' the version its constructor set, and result stays unassigned until the request below
            ' replaces it.
            versionText = versionName.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim agent As New SnmpSharpNet.IpAddress(ipAddress)
            ' SnmpSharpNet's UdpTarget arguments are the agent address, the standard SNMP port
            ' 161, a 2000 ms timeout and one retry, so an unresponsive device costs roughly two
            ' timeouts before the request fails.
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)
            ' The order of the VbList entries is a contract. Values are later read back by
            ' zero-based position, for example position 8 for the page count and positions 15 and
            ' 16 for the supply description and level, so inserting or removing an entry shifts
            ' every later index.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347430))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347376))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347338))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347300))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            Try
                ' Request replaces the placeholder packet created in the version switch, so the
                ' later reads always see the agent's reply and never the empty packet.
                result = target.Request(requestPdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws; the
                ' exception still propagates, and it reaches the outer handler only if it is an
                ' SnmpException.
                target.Close()
            End Try
            ' The response is read by late binding. CallByName takes a named member of the packet,
            ' then the indexed item at position 0, then a named member of that item, and ToString
            ' gives its text. Each later read repeats this chain with a different position, so
            ' this code relies on Option Strict being off.
            sysDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The vendor is a fixed resource string, not a value read from the device.
            vendor = ResourceStrings.GetString(82433409)
            Dim objectId As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim upTime As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The status code text is matched against five resource codes. A code that matches
            ' none leaves statusText empty, and the inventory record is still saved with that
            ' empty status.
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
            deviceModel = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim hostName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Every occurrence of one resource string is removed from the raw value before
            ' HexToString decodes it. Positions 6 and 7 go through this same cleanup, giving
            ' nameText and serialText.
            Dim nameText As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim serialText As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt on the text of position 8 must succeed. For example, "12345" becomes 12345, but
            ' non-numeric text throws InvalidCastException, which the SnmpException handler does
            ' not catch, so nothing below runs and the error leaves the method.
            totalPages = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' One report line is built: name, serial, date and model joined by the separator
            ' resource, then a different resource string ahead of the page count, so the count is
            ' always the last field.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalPages))
            ' This block isolates supply handling. A missing or non-numeric value at position 15
            ' or 16 is logged here, and the method still goes on to alerts, XML and inventory.
            Try
                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyModel = String.Empty
                Dim supplyMax As String = String.Empty
                ' The supply type and color are fixed values taken from _dh rather than read from
                ' the device, so this path always records a single supply with _dh's toner type
                ' and black color.
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Black
                ' The detail line has eleven separator-joined fields: name, serial, date, model,
                ' pages, description, supply model, maximum, type, level, color. Supply model and
                ' maximum are always empty here but are kept so the column positions stay fixed.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyMax & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' This is the only save that receives readTime instead of readDate, and it runs
                ' only if the detail line above was built without an exception.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, sysDescription, vendor, deviceModel, supplyType, supplyColor, supplyDescription, totalPages, supplyModel, supplyLevel)
            Catch ex As Exception
                ' Each logged error is framed by the same delimiter line before and after, and
                ' carries timestamped lines for the message and the device address. GravaLogError
                ' is called after each block is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347942))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are refreshed outside any inner Try, so a failure other than an
            ' SnmpException in either call skips the XML and inventory writes and leaves the
            ' method.
            Alertas = GetDeviceAlerts(ipAddress, community, versionName)
            ' The event query receives the model and page count read above, so it can only run
            ' after position 8 has parsed.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, versionName, deviceModel, _deviceName, _deviceSerial, totalPages)
            Try
                ' The XML is written before the device info is saved. If WriteXMLData throws,
                ' SaveInventoryReport is skipped and the single error block below covers both.
                WriteXMLData(ipAddress, community, versionName, vendor, sysDescription, deviceModel, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, vendor, sysDescription, deviceModel, hostName, upTime, statusText, nameText, serialText, ipAddress, objectId, printerType, printerClass)
            Catch ex As Exception
                ' This block logs any failure from WriteXMLData or SaveInventoryReport. Unlike the
                ' supply block, it does not include the device address.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347863))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Does the lighter query: thirteen variables, three report lines for the total, printed and
    ''' copied counts, and one supply detail line. Unlike QueryDeviceFull, it does not call
    ''' SaveSupplyLevel, and its printerClass comes from a different resource string.
    ''' </summary>
    Private Sub QueryDeviceBasic(ByVal ipAddress As String, ByVal community As String, ByVal versionName As String, ByVal detailed As Boolean)
        Try
            Dim result As Object
            Dim requestPdu As Pdu
            Dim deviceModel, readDate, statusText, statusCode As String
            Dim agentParams As AgentParameters
            Dim totalPages As Integer
            Dim versionText, sysDescription, vendor As String
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim printerType As String = ResourceStrings.GetString(82439336)
            ' printerClass uses a different resource than in QueryDeviceFull, so inventory records
            ' from the two paths can be told apart by this field.
            Dim printerClass As String = ResourceStrings.GetString(82439333)
            readDate = Format(Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = versionName.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim agent As New SnmpSharpNet.IpAddress(ipAddress)
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            ' The first nine entries match QueryDeviceFull, so positions 0 to 8 mean the same in
            ' both methods. Positions 9 to 12 here hold the supply description, supply level,
            ' printed count and copied count.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            ' From this entry on the list differs from QueryDeviceFull, so the indexes 9 to 12
            ' used below apply only to this method.
            requestPdu.VbList.Add(ResourceStrings.GetString(82346419))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347778))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352349))
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' The same late-bound position reads as in QueryDeviceFull supply sysDescription,
            ' objectId, upTime, statusCode, model, host name, name and serial here.
            sysDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            vendor = ResourceStrings.GetString(82433409)
            Dim objectId As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim upTime As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' This is the same five-way mapping as in QueryDeviceFull; an unmatched code again
            ' leaves statusText empty.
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
            deviceModel = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim hostName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim nameText As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim serialText As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            totalPages = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' The printed and copied counts are converted with CInt outside any inner Try, like
            ' totalPages. Non-numeric text at position 11 or 12 throws past the SnmpException
            ' handler before any report line is added.
            Dim printedPages As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim copiedPages As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' The three report lines share one prefix and differ only in the resource label and
            ' the counter that follow. For example, with counts of 500, 300 and 200, each line
            ' ends in its own label followed by that number.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(printedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & CStr(copiedPages))
            ' The supply read is isolated as in QueryDeviceFull, but a successful read here only
            ' adds a detail line; no supply level is saved to storage.
            Try
                Dim supplyDescription As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Dim supplyModel As String = String.Empty
                Dim supplyMax As String = String.Empty
                ' The supply type and color come from resource strings here instead of _dh, so the
                ' two methods may record different values for the same fields.
                Dim supplyType As String = ResourceStrings.GetString(82352308)
                Dim supplyLevel As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim supplyColor As String = ResourceStrings.GetString(82352288)
                ' The field order matches QueryDeviceFull's detail line, with supply model and
                ' maximum left empty, so consumers can parse both methods' lines the same way.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyMax & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The supply error uses a different message resource than in QueryDeviceFull and,
                ' like the inventory error block, omits the device address.
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352284))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are fetched after the counters parse and before the XML and
            ' inventory writes, in the same order and with the same exposure to uncaught failures
            ' as in QueryDeviceFull.
            Alertas = GetDeviceAlerts(ipAddress, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, versionName, deviceModel, _deviceName, _deviceSerial, totalPages)
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped and the single block
                ' below logs the failure.
                WriteXMLData(ipAddress, community, versionName, vendor, sysDescription, deviceModel, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, vendor, sysDescription, deviceModel, hostName, upTime, statusText, nameText, serialText, ipAddress, objectId, printerType, printerClass)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352204))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
