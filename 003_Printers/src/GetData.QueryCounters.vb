' Polls one printer over SNMP, using SnmpSharpNet and resource-stored strings for request entries,
' formats and log text. QueryCounters sends one Get request with six entries and reads identity
' values from the reply. It then calls the counter, scan-counter and supply-reference helpers,
' writes XML, saves an inventory report and fills Alertas and Eventos. QuerySupplies sends one Get
' request with twelve entries and turns three triples of reply values into percentages, detail
' lines and saved supply levels. Both methods share class fields: the device name and serial, the
' _reportLines and _detailLines lists, and the error and trace logs.
Imports System.Math
Imports System.Text
Imports System.Management
Imports SnmpSharpNet

Imports TorneRo.Resources.Library
Imports System.Security.Cryptography
Imports System.ServiceProcess

Partial Public Class GetData

    ''' <summary>
    ''' Runs one full counter pass for a single device. Identity values come from one SNMP reply.
    ''' The final page count comes from the counter helper, not from the reply, and that count is
    ''' passed on to the supply reference and event calls.
    ''' </summary>
    Private Sub QueryCounters(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim result As Object
            Dim request As Pdu
            Dim serialNumber As String
            Dim agent As AgentParameters
            Dim collectDate As String
            Dim hostName As String
            Dim pageCount As Integer
            Dim vendorName As String

            ' The agent carries both the community and, after the Select below, the protocol
            ' version. Every request in this method uses it.
            Dim octetCommunity As New OctetString(community)
            agent = New AgentParameters(octetCommunity)
            Dim reportField1 As String = ResourceStrings.GetString(82439336)
            Dim reportField2 As String = ResourceStrings.GetString(82439333)
            ' collectDate and dateStamp use two different resource formats and each reads the
            ' clock separately. The counter helpers get collectDate, while the supply reference
            ' gets dateStamp.
            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            DeviceHomolog = ResourceStrings.GetString(82439327)

            ' Empties _reportLines at the start of each device pass, before any helper runs.
            _reportLines.Clear()
            ' The version is upper-cased and trimmed first, so letter case and surrounding spaces
            ' in the caller's string don't matter. A value that matches none of the three cases
            ' leaves agent.Version unchanged.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim ipAddr As New IpAddress(ip)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry, so an unreachable device
            ' costs roughly two timeouts before Request throws.
            Dim target As New UdpTarget(ipAddr, 161, 2000, 1)

            ' Sends one Get request with six entries. The reply is read by position below, so the
            ' order of these Add calls fixes which value lands in which variable.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82433742))
            request.VbList.Add(ResourceStrings.GetString(82439309))
            request.VbList.Add(ResourceStrings.GetString(82439279))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82439184))

            ' The Finally block closes the socket even when Request throws. The SnmpException then
            ' reaches the outer handler, and nothing after this point runs.
            Try
                result = target.Request(request, agent)
            Finally
                target.Close()
            End Try

            ' Each late-bound chain reads a property of the reply, indexes it, and reads a
            ' property of that item. The indexes 0 to 5 follow the order of the six entries added
            ' above. Each result is converted with ToString.
            hostName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            serialNumber = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim itemValue2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim itemValue3 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim itemValue4 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt throws InvalidCastException on a non-numeric reply value. The outer handler
            ' catches only SnmpException, so that error leaves the method.
            pageCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            vendorName = ResourceStrings.GetString(82439669)

            ' The helper's return value replaces the page count parsed from the reply. From here
            ' on, pageCount is the helper's value.
            pageCount = LexmarkGetCounters(ip, version, community, _deviceName, _deviceSerial, collectDate, serialNumber)
            LexmarkGetScanCounters(ip, version, community, _deviceName, _deviceSerial, collectDate, serialNumber)
            ' The argument order differs from the two calls above: community comes before version
            ' here, and version before community there. Callers must keep each order.
            LexmarkSupplyMibReference(ip, community, version, hostName, serialNumber, dateStamp, pageCount, _deviceName, _deviceSerial)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. Either failure is logged
            ' here and the alert and event steps still run.
            Try
                WriteXMLData(ip, community, version, vendorName, hostName, serialNumber, collectDate)
                ' All fifteen arguments are positional. Three empty strings fill fixed slots, and
                ' itemValue3 comes near the end, after the three empty slots and ip, while
                ' itemValue2 and itemValue4 sit earlier.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, vendorName, hostName, serialNumber, itemValue2, itemValue4, String.Empty, String.Empty, String.Empty, ip, itemValue3, reportField1, reportField2)
            Catch ex As Exception
                ' The error block is framed by the same marker line at start and end, and each
                ' line in between is prefixed with a timestamp in the collectDate format.
                ' GravaLogError is called after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs whether or not the report steps above succeeded. Eventos gets the helper's page
            ' count and the serial number from the reply.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serialNumber, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439573))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads three supplies in one SNMP round trip. Each supply is parsed and saved inside its own
    ''' Try, so one malformed supply is logged to the trace log and the next supply is still
    ''' processed.
    ''' </summary>
    Private Sub QuerySupplies(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim result As Object
            Dim request As Pdu
            Dim serialNumber As String
            Dim supplyDescription As String
            Dim supplyInfo1 As String
            Dim supplyType As String
            Dim supplyPercent As Integer
            Dim supplyColor As String
            Dim dateStamp As String
            Dim hostName As String
            Dim pageCount As Integer
            Dim supplyInfo2 As String
            Dim agent As AgentParameters
            Dim vendorName As String

            Dim octetCommunity As New OctetString(community)
            agent = New AgentParameters(octetCommunity)
            ' Only the dateStamp format is used here. Every detail line and saved level in one
            ' call shares this single timestamp.
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim ipAddr As New IpAddress(ip)
            Dim target As New UdpTarget(ipAddr, 161, 2000, 1)

            ' Twelve entries: positions 0 to 2 are host name, serial number and page count, then
            ' three triples at 3–5, 6–8 and 9–11, one triple per supply block below.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82433742))
            request.VbList.Add(ResourceStrings.GetString(82439309))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439832))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439731))
            request.VbList.Add(ResourceStrings.GetString(82439700))

            Try
                result = target.Request(request, agent)
            Finally
                target.Close()
            End Try

            hostName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            serialNumber = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Unlike QueryCounters, the page count here comes straight from reply position 2. A
            ' non-numeric value throws outside the per-supply Try blocks and leaves the method.
            pageCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            vendorName = ResourceStrings.GetString(82439669)

            ' hostName and serialNumber are already set before this block, so the trace lines in
            ' the Catch can include them.
            Try
                ' A resource-defined substring is removed from the raw value, and the rest is
                ' passed through HexToString to get the description.
                supplyDescription = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyInfo1 = String.Empty
                supplyInfo2 = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' The percentage is entry 5 divided by entry 4, times 100. VB's / operator divides
                ' as floating point, so 3000 over 12000 gives 25. CInt rounds half to even, so 1
                ' over 8 gives 12.5, which becomes 12. A zero divisor yields infinity or NaN, and
                ' CInt then throws, which lands in this block's Catch.
                supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                ' The line holds eleven fields joined by one resource separator: device name,
                ' device serial, date, serial, page count, description, two info fields, type,
                ' percent and color. Consumers of _detailLines depend on this order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                ' The detail line is added before this call. If SaveSupplyLevel throws, the line
                ' stays in _detailLines even though the save failed.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, hostName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, pageCount, supplyInfo1, supplyPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440119) & hostName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            Try
                ' Follows the same pattern as the first supply, using description 6 and entry 8
                ' divided by entry 7.
                supplyDescription = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyInfo1 = String.Empty
                supplyInfo2 = String.Empty
                supplyType = _dh.Drum_Photoconductor
                supplyColor = _dh.Color_Black
                supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, hostName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, pageCount, supplyInfo1, supplyPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440032) & hostName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            Try
                ' Follows the same pattern using description 9 and entry 11 divided by entry 10,
                ' with _dh.Color_Na as the color.
                supplyDescription = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyInfo1 = String.Empty
                supplyInfo2 = String.Empty
                supplyType = _dh.Maintenance_Kit
                supplyColor = _dh.Color_Na
                supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyPercent) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, hostName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, pageCount, supplyInfo1, supplyPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440005) & hostName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

        Catch ex As SnmpException
            ' SNMP failures here go to _logger.TraceLog with marker lines around them, not to
            ' _errorLog, and GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82439969))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub

End Class
