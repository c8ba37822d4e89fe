' Gathers identity, page counters and supply data from a networked printer over SNMP and turns
' them into report lines, supply records, an XML file and an inventory record. QuerySnmpDevice2
' sends one batched Get request and reads its answers by position. CollectDeviceData10 instead
' builds every value from separate QueryValueText and QueryValueInt calls. Both methods fill the
' shared _reportLines list with one prefix of _deviceName, _deviceSerial and a timestamp. When a
' step fails, they add a block of entries to _errorLog and call GravaLogError, or they write a
' trace through _logger, and then carry on with the next step.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Makes a single SNMP Get for fourteen keys and pulls most of its results out of that one
    ''' response by position. The two counter totals come from separate QueryValueInt calls. Only
    ''' _reportLines is cleared here; _detailLines keeps whatever an earlier call added, and this
    ''' method appends one more entry to it.
    ''' </summary>
    Private Sub QuerySnmpDevice2(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String)
        Try
            Dim response As Object
            Dim requestPdu As Pdu
            Dim octs As OctetString = New OctetString(community)
            ' The community string is wrapped in an OctetString because AgentParameters takes the
            ' community in that form.
            Dim agentParams As AgentParameters = New AgentParameters(octs)
            Dim recordType As String = ResourceStrings.GetString(82439336)
            Dim recordSource As String = ResourceStrings.GetString(82437233)
            ' timeStamp goes into every report line and detail line, and fileDate goes to
            ' SaveSupplyLevel. Each is formatted from its own DateTime.Now call, so the two can
            ' straddle a clock tick.
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' QuerySnmpDevice2 clears only _reportLines. CollectDeviceData10 clears both lists.
            _reportLines.Clear()
            ' versionText is upper-cased and trimmed before it is compared with the three version
            ' strings. If none match, agentParams.Version keeps whatever the AgentParameters
            ' constructor set.
            Select Case versionText.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    ' The packet object stored in response is replaced by the result of
                    ' target.Request further down. Only the Version chosen in this Select reaches
                    ' the request.
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select
            Dim agentIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(deviceIp)
            ' SnmpSharpNet's UdpTarget takes peer, port, timeout in milliseconds and retry count.
            ' Here that means UDP port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)
            ' The position of each Add below is the index that the later CallByName reads use. For
            ' example, index 5 is the sixth Add (key 82346648), and index 13 is the last Add (key
            ' 82346378).
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345987))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352349))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347338))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353514))
            ' Indices 10 and 11 both come from key 82352634. Adding or removing a line anywhere in
            ' this list shifts every index read below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82352634))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352634))
            requestPdu.VbList.Add(ResourceStrings.GetString(82351658))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            Try
                ' The Finally closes the target even when Request throws. An SnmpException then
                ' reaches the outer Catch, and none of the report or file steps run.
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each CallByName chain reads a member of the response by name, indexes it with the
            ' given position, and reads a member of that entry, then calls ToString. Splitting
            ' entry 0 on the space character yields descrParts. descrParts(0) is the first word,
            ' or the whole value when it has no space.
            Dim descrParts() As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(" ")
            Dim sysDescr As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim contact As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Entry 5 is converted implicitly to Integer. A non-numeric value raises a conversion
            ' exception here, outside every inner Try. The outer Catch takes only SnmpException,
            ' so that exception leaves the method.
            Dim mibType As Integer = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' These totals come from separate QueryValueInt calls with the same address, community
            ' and version, not from the batched response. colorTotal is the sum of two such reads.
            Dim blackTotal As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82347468))
            Dim colorTotal As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82353514)) + QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82353753))

            ' This first report line sits outside the following Try, so a failure here ends the
            ' method instead of being traced. Every report line has the same shape: name, serial
            ' and timestamp joined by the separator string, then entry 1, a label string and a
            ' value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82436922) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)


            ' A failure in any of these five lines is written only to _logger as trace output, not
            ' to _errorLog. The lines already added stay in _reportLines.
            Try

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82437526) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82437538) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82380239) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82437485) & colorTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82437499) & blackTotal)
            Catch ex As Exception
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357272))
                _logger.TraceLog(deviceIp, ex.Message)
            End Try
            ' Reads the supply values at indices 12 and 13. These are keys 82351658 and 82346378,
            ' the same keys CollectDeviceData10 passes to RecordSupplyLevels for black toner.
            Try
                Dim supplyOid As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim manufacturer As String = String.Empty
                Dim description As String = String.Empty
                ' Supply type and colour are fixed to toner and black, and manufacturer and
                ' description stay empty. So this method yields exactly one supply record per
                ' call.
                Dim supplyType As String = _dh.Toner
                ' maxLevel has the same implicit Integer conversion as mibType. Here a non-numeric
                ' value is caught by this block's Catch.
                Dim maxLevel As Integer = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim supplyColor As String = _dh.Color_Black

                ' The detail line is added before SaveSupplyLevel runs. If the save throws, the
                ' line stays in _detailLines and the error block below is logged.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & contact & ResourceStrings.GetString(82438990) & mibType & ResourceStrings.GetString(82438990) & supplyOid & ResourceStrings.GetString(82438990) & manufacturer & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & maxLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Passes the same model string, key 82433409, that CollectDeviceData10 uses as
                ' modelText.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, sysDescr, ResourceStrings.GetString(82433409), contact, _dh.Toner, _dh.Color_Black, supplyOid, mibType, manufacturer, maxLevel)
            Catch ex As Exception
                ' Each error block starts and ends with the same separator entry. It holds
                ' timestamped lines for the failing step, the device address and the exception
                ' message, and then GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' Both files share one Try. If WriteXMLData throws, SaveInventoryReport is skipped and
                ' only one error block is written.
                WriteXMLData(deviceIp, community, versionText, descrParts(0), CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, timeStamp)
                ' The argument slots match the SaveInventoryReport call in CollectDeviceData10.
                ' Entry 2 fills the sysContact slot and entry 4 the sysName slot. The status and
                ' both hex-text slots get String.Empty, and entry 3 fills the sysLocation slot.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, descrParts(0), CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString, String.Empty, String.Empty, String.Empty, deviceIp, CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString, recordType, recordSource)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Reached only for an SnmpException, which in practice comes from the Request above.
            ' It logs the device address and message, and nothing is added to the reports or
            ' files.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads each identity value, counter and status with its own query, then writes eleven report
    ''' lines. It records five supplies, collects alerts and events, and writes the XML and
    ''' inventory files. Only SnmpException is caught at the outer level. Errors from the inventory
    ''' step are logged, and any other exception from the earlier steps propagates to the caller.
    ''' </summary>
    Private Sub CollectDeviceData10(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set before any query runs. It therefore holds this value even if a
            ' later step fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are emptied so this call's output does not mix with lines left by an
            ' earlier device.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379712))
            Dim modelText As String = ResourceStrings.GetString(82433409)
            Dim sourceText As String = ResourceStrings.GetString(82426500)
            ' deviceId is the fourth field of every report line and is also passed to
            ' RecordSupplyLevels, the events query and both file writers.
            Dim deviceId As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82357710))
            Dim sysLocation As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82439233))
            Dim sysName As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442456))
            ' The raw value has every occurrence of key 82412121 removed before HexToString
            ' converts it. The same processing is applied to both hex values.
            Dim hexText1 As String = HexToString(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sysContact As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82357666))
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' recordType differs from QuerySnmpDevice2 (82443000 here, 82439336 there), while
            ' recordSource uses the same key in both methods.
            Dim recordType As String = ResourceStrings.GetString(82443000)
            Dim recordSource As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379703))
            Dim pageTotal As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82346648))
            Dim copyTotal As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352634))
            Dim printTotal As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352596))
            Dim counter1 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82346689))
            Dim counter2 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352558))
            Dim counter3 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352349))
            ' colorSum adds two separate counter reads. pageTotal and printTotal are also passed
            ' to every RecordSupplyLevels call below.
            Dim colorSum As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82355381)) + QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82355342))
            Dim counter4 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352505))
            Dim counter5 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82355291))
            Dim counter6 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82355253))
            Dim counter7 As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82352467))
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379679))
            Dim statusText As String = String.Empty
            Dim statusCode As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442432))
            ' String comparison picks the status text. A code matching none of the five cases
            ' leaves statusText empty, and SaveInventoryReport then receives an empty status.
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
            ' The labels pair with values in a fixed order. For example, key 82436922 labels
            ' pageTotal here and labels entry 5 (the same key, 82346648) in QuerySnmpDevice2.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & copyTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437499) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & colorSum)
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379655))
            ' Five supply records are made in order: black, cyan, magenta and yellow toner, then
            ' waste toner. For each toner colour the second and third keys are identical. Only the
            ' waste-toner call passes two different keys and uses Color_Na.
            RecordSupplyLevels(deviceIp, community, versionText, fileDate, pageTotal, printTotal, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, sourceText, modelText, _deviceSerial, deviceId)
            RecordSupplyLevels(deviceIp, community, versionText, fileDate, pageTotal, printTotal, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, sourceText, modelText, _deviceSerial, deviceId)
            RecordSupplyLevels(deviceIp, community, versionText, fileDate, pageTotal, printTotal, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, sourceText, modelText, _deviceSerial, deviceId)
            RecordSupplyLevels(deviceIp, community, versionText, fileDate, pageTotal, printTotal, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, sourceText, modelText, _deviceSerial, deviceId)
            RecordSupplyLevels(deviceIp, community, versionText, fileDate, pageTotal, printTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, sourceText, modelText, _deviceSerial, deviceId)
            ' Alertas comes from this class's GetDeviceAlerts with only the connection values.
            ' Eventos comes from _deviceEvents with device identity and pageTotal added.
            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, deviceId, _deviceName, _deviceSerial, pageTotal)
            ' If WriteXMLData throws, SaveInventoryReport is skipped. The failure is logged, and the
            ' method then ends normally.
            Try
                WriteXMLData(deviceIp, community, versionText, modelText, sourceText, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, modelText, sourceText, deviceId, sysContact, sysName, statusText, hexText1, hexText2, deviceIp, sysLocation, recordType, recordSource)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Unlike QuerySnmpDevice2, an SnmpException here is only traced through _logger and
            ' nothing is added to _errorLog. The report lines written before the failure stay in
            ' _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
