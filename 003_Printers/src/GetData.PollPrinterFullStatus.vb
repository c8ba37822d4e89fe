' Polls one printer over SNMP with a single Get request and turns the reply into report lines,
' supply data and inventory values for the class's save, alert and export methods.
' PollPrinterFullStatus asks for thirteen values including a supply reading, while
' PollPrinterBasicStatus asks for eight and skips the supply step. Both clear the shared
' _reportLines and _detailLines lists, pick the SNMP version from the protocol text, send the
' request and read the reply by position. They then call GetDeviceAlerts,
' _deviceEvents.GetDeviceAlerts, WriteXMLData and SaveInventoryReport in that order. Each failing
' stage writes a framed entry to _errorLog and then calls GravaLogError.
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports System.Net.Sockets
Imports SnmpSharpNet

Partial Public Class GetData


#Region " SNMP GENERIC "


    '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '
    ' CAPTURA DOS DADOS ATRAVÉS DO PROTOCOLO SNMP OID TYPE PRINTER
    '
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub PollPrinterFullStatus(ByVal hostAddress As String, ByVal community As String, ByVal protocolVersion As String, ByVal detailed As Boolean)
        ' Only SnmpSharpNet.SnmpException is caught at this level. Any other exception raised
        ' outside the two inner Try blocks leaves the method to its caller, for example a CInt
        ' conversion of non-numeric reply text or an error of another type from the alert calls.
        Try
            ' Declared as Object so the reply can be read through late-bound CallByName lookups
            ' further down. The packet created in the version Select is replaced by the result of
            ' target.Request.
            Dim snmpResult As Object
            Dim request As Pdu
            Dim statusText As String
            Dim deviceId As String
            Dim statusCode As String
            Dim agentParams As AgentParameters

            Dim timeStamp As String
            Dim pageCount As Integer
            Dim description As String
            Dim deviceType As String
            Dim supplySerial As String
            Dim supplyLevel As Integer
            Dim docSerial As String
            Dim supplyModel As String
            Dim supplyColor As String

            ' AgentParameters takes the community as an OctetString, so the plain text is wrapped
            ' first.
            Dim communityOctets As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityOctets)

            ' reportKind and reportGroup are not used in this method except as the last two
            ' arguments of SaveInventoryReport.
            Dim reportKind As String = ResourceStrings.GetString(82439336)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)

            ' timeStamp is used in report lines and exports, while fileStamp uses a second
            ' format and goes only to SaveSupplyLevel. They come from two separate reads of the
            ' clock.
            timeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileStamp As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing the shared lists first means they start empty for this host. If the request
            ' then fails, they stay empty instead of keeping lines from a previously polled host.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The protocol text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in the caller's value do not change which branch sets the
            ' version.
            Select Case protocolVersion.ToUpper.Trim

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

            ' In SnmpSharpNet's UdpTarget constructor these arguments are agent port 161, a 2000
            ' ms timeout and 1 retry. A request that gets no answer within them surfaces as an
            ' SnmpException, which the outer Catch logs.
            Dim target As UdpTarget = New UdpTarget(CType(New IpAddress(hostAddress), System.Net.IPAddress), 161, 2000, 1)

            ' The order of the VbList entries is the contract with the reads below. The first
            ' entry added is read back with index 0 and the thirteenth with index 12, so inserting
            ' or removing an entry shifts every later index.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82331539))
            request.VbList.Add(ResourceStrings.GetString(82337553))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442309))

            ' The Finally closes the target whether Request returns or throws, so a failing host
            ' does not leave its UDP socket open.
            Try
                snmpResult = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Each reply value is read through three nested late-bound property gets whose names
            ' are resource strings. The middle one is indexed by position, and ToString turns the
            ' final value into text. Index 0 is the first entry added to VbList.
            description = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' deviceType is a fixed resource value, not something read from the reply, and it is
            ' passed to both WriteXMLData and SaveInventoryReport.
            deviceType = ResourceStrings.GetString(82433320)

            Dim systemName As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim systemLocation As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty

            ' The status value is compared as text against five resource strings, and each match
            ' sets its own status text. A value matching none of them keeps the String.Empty set
            ' just above, and that empty text is what SaveInventoryReport receives.
            statusCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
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

            deviceId = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim hardwareInfo As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every occurrence of one resource string is removed from the reply text before it
            ' goes to HexToString. The same steps at index 7 produce decodedInfo2.
            Dim decodedInfo1 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt parses the reply text, for example "48213" becomes 48213, and CStr turns it
            ' back into text in the report line. Non-numeric text throws an InvalidCastException
            ' here, outside any inner Try.
            pageCount = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim extraCounter1 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim extraCounter2 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Device name, serial, timestamp and device id are joined by one separator string, and
            ' the page count follows a different separator. The same pattern is used in the basic
            ' poll.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(pageCount))

            ' Supply readings are isolated here. If any of them fails, the detail line and
            ' SaveSupplyLevel are skipped and the error is logged, but alerts and exports still
            ' run.
            Try

                ' Defaults are set before any read. docSerial and cartridgeType come from _dh
                ' rather than from the reply.
                supplySerial = String.Empty
                docSerial = CStr(Me._dh.Spl_Serial_Doc)
                supplyModel = String.Empty
                Dim cartridgeType As String = Me._dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty

                ' Removing the field separator from the serial keeps it from adding an extra field
                ' to the detail line built below.
                supplySerial = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' A non-numeric supply value makes CInt throw here, which lands in the Catch
                ' below. The detail line and SaveSupplyLevel are then skipped for this host.
                supplyLevel = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The color is always _dh.Color_Black, whatever the reply contains, and
                ' supplyModel stays empty.
                supplyColor = Me._dh.Color_Black

                supplyModel = String.Empty

                ' Detail line field order is name, serial, timestamp, device id, page count,
                ' supply serial, doc serial, model, cartridge type, level and color, all joined by
                ' the same separator.
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & cartridgeType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                ' SaveSupplyLevel gets fileStamp rather than timeStamp, and it reads cartridge and
                ' color from _dh again instead of from the locals.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, description, deviceType, deviceId, Me._dh.Ink_Cartridge, Me._dh.Color_Black, supplySerial, pageCount, docSerial, supplyLevel)

            Catch ex As Exception
                ' Every log block has the same shape. A resource line at top and bottom frames it,
                ' and three timestamped entries sit between them: a stage message, the host
                ' address and the exception message. GravaLogError is called only after all five
                ' are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82334079))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert calls run whether or not the supply step succeeded. Eventos also receives
            ' the device id and page count read above.
            Me.Alertas = GetDeviceAlerts(hostAddress, community, protocolVersion)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(hostAddress, community, protocolVersion, deviceId, Me._deviceName, Me._deviceSerial, pageCount)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is not called for this host.
            Try

                ' WriteXMLData and SaveInventoryReport both get the same timeStamp, so the export
                ' and the inventory record carry one poll time.
                WriteXMLData(hostAddress, community, protocolVersion, deviceType, description, deviceId, timeStamp)

                ' SaveInventoryReport takes fifteen positional arguments, all of them String.
                ' Keeping the order here in step with the basic poll's call matters, because a
                ' swap would still compile.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, timeStamp, deviceType, description, deviceId, hardwareInfo, systemLocation, statusText, decodedInfo1, decodedInfo2, hostAddress, systemName, reportKind, reportGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each handler logs a different stage message resource, so the log shows whether
                ' the supply step, the export and save step, or the SNMP request failed.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when the request, or a late read of its reply, raises an SnmpException.
            ' Nothing after the failing line runs, so if Request itself fails no report line,
            ' save, alert or export happens for this host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82333995))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


    '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '
    ' CAPTURA DOS DADOS ATRAVÉS DO PROTOCOLO SNMP OID TYPE PRINTER
    '
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub PollPrinterBasicStatus(ByVal hostAddress As String, ByVal community As String, ByVal protocolVersion As String)
        ' Same flow as PollPrinterFullStatus without the supply step, so there is no detail
        ' line and no SaveSupplyLevel call. reportKind also differs, while reportGroup and
        ' deviceType are the same.
        Try
            Dim snmpResult As Object
            Dim request As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim deviceId As String
            Dim timeStamp As String
            Dim description As String
            Dim deviceType As String
            Dim pageCount As Integer
            Dim communityOctets As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityOctets)
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            timeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileStamp As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version is chosen with the same three resource strings as in the full poll,
            ' after the same upper-casing and trimming.
            Select Case protocolVersion.ToUpper.Trim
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
            ' Same agent port, timeout and retry count as the full poll, so an unanswered host
            ' costs the same wait here.
            Dim target As UdpTarget = New UdpTarget(CType(New IpAddress(hostAddress), System.Net.IPAddress), 161, 2000, 1)
            ' Eight entries are read back at indices 0 to 7. The second to fourth entries match
            ' the full poll's, and the sixth and seventh match its seventh and eighth. The first,
            ' fifth and eighth use other resource strings.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82336028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82334437))
            ' Closed in Finally for the same reason as in the full poll, before any reply value is
            ' read.
            Try
                snmpResult = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Indices 0 to 4 feed description, systemName, systemLocation, status and deviceId in
            ' the same roles as in the full poll.
            description = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceType = ResourceStrings.GetString(82433320)
            Dim systemName As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim systemLocation As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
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
            deviceId = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Hardware info is not requested here. The empty value keeps the SaveInventoryReport call in
            ' the same shape as the full poll.
            Dim hardwareInfo As String = String.Empty
            ' The decoded values sit at indices 5 and 6 here, one lower than the full poll's 6 and
            ' 7, because this request has one entry fewer before them.
            Dim decodedInfo1 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The page count is the last entry, index 7. A non-numeric value throws outside the
            ' inner Try and leaves the method before any line is added.
            pageCount = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' As in the full poll, the alert calls sit outside the inner Try. Only an
            ' SnmpException from them is caught, by the outer handler.
            Me.Alertas = GetDeviceAlerts(hostAddress, community, protocolVersion)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(hostAddress, community, protocolVersion, deviceId, Me._deviceName, Me._deviceSerial, pageCount)
            ' WriteXMLData runs first, so if it throws, SaveInventoryReport is not called for this
            ' host.
            Try
                WriteXMLData(hostAddress, community, protocolVersion, deviceType, description, deviceId, timeStamp)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, timeStamp, deviceType, description, deviceId, hardwareInfo, systemLocation, statusText, decodedInfo1, decodedInfo2, hostAddress, systemName, reportKind, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This stage message differs from the full poll's SNMP handler, so the log tells which
            ' poll type failed to reach the printer.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region


End Class
