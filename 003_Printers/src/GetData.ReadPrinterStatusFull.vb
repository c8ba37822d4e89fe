' Polls one printer over SNMP and turns the answers into report lines, consumable readings and
' saved output, with a full variant and a basic variant. Each variant clears the shared
' _reportLines and _detailLines lists, sends one multi-value Get to UDP port 161, and reads the
' reply through late-bound CallByName chains. It then makes further per-value queries through
' QueryValueInt and QueryTonerLevels. Results go to WriteXMLData and SaveInventoryReport. SNMP
' failures, and failures while saving, are written to _errorLog and flushed with GravaLogError, so
' callers never see those exceptions.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Builds the full reading: identity values, eight counter lines, eighteen consumable queries,
    ''' and alert and event lists, then saves everything. The flag parameter is not read anywhere in
    ''' the body.
    ''' </summary>
    Private Sub ReadPrinterStatusFull(host As String, community As String, version As String, flag As Boolean)
        Try

            Dim serialNumber, model As String
            Dim totalCounter, remainderCount As Integer
            Dim resultStatus, dateText As String
            Dim packet As Object
            Dim timestamp As String
            Dim request As Pdu
            Dim statusText, statusValue As String
            Dim agentParams As AgentParameters
            Dim monoCount, colorCount, fullColorCount As Integer
            Dim versionText As String
            Dim colorTotal, copiedPages, printedPages As Integer
            Dim communityString As OctetString
            ' The community text is wrapped in an OctetString for AgentParameters, which carries
            ' both the community and the protocol version set just below.
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' descriptionOid and levelOid are not used in this method; they are only forwarded as
            ' the last two arguments of SaveInventoryReport.
            Dim descriptionOid As String = ResourceStrings.GetString(82443000)
            Dim levelOid As String = ResourceStrings.GetString(82437233)
            ' The two format strings give two renderings of the same moment. timestamp goes into
            ' every report line and into the save calls, while dateText goes only to
            ' QueryTonerLevels.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied before any query runs, so the report that is saved
            ' holds only this device's lines, even when a later step fails.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version is upper-cased and trimmed before matching, so a value written with
            ' different case or with surrounding spaces still selects the same branch.
            versionText = version.ToUpper.Trim
            ' Only agentParams.Version has a lasting effect here, because the packet object
            ' created in each branch is replaced by the result of target.Request. If no case
            ' matches, the version is not set here and packet stays unassigned until the request.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            Dim address As New IpAddress(host)
            ' The UdpTarget arguments are the agent address, the standard SNMP port 161, a 2000
            ' millisecond timeout and one retry.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            ' All eight values are asked for in one Get PDU, so a single round trip fetches the
            ' identity, status and total counter values read below.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            ' The Finally block closes the UDP target whether or not Request throws. A thrown
            ' SnmpException then skips to the outer handler, so nothing after this point runs.
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' resultStatus is set to one fixed string on the success path and passed to every
            ' QueryTonerLevels call and to both save calls.
            resultStatus = ResourceStrings.GetString(82408263)
            ' Each reply value is read through the same three-step late-bound chain on packet,
            ' which differ only in the integer argument given to the middle member. The final
            ' member's value is then turned into text with ToString.
            model = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim extraInfo As String = String.Empty
            ' extraInfo stays empty. It and macAddress are read only so they can be handed
            ' positionally to SaveInventoryReport.
            Dim macAddress As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim altSerial As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The value is converted with CInt, so the reply text must be numeric. totalCounter
            ' feeds the counter arithmetic below, every report line and every QueryTonerLevels
            ' call.
            totalCounter = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource strings are removed from the raw text before HexToString converts
            ' what is left. machineSerial, on the next line, goes through the same treatment for a
            ' different reply position.
            Dim configSerial As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim machineSerial As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' An exact, case-sensitive match on the model text swaps it for a fixed replacement.
            ' Every later use of model, including the consumable queries and the saves, sees the
            ' replaced value.
            If model.Equals(ResourceStrings.GetString(82429364)) Then
                model = ResourceStrings.GetString(82348708)
            End If

            ' statusText starts empty, so a status value matching none of the five cases is saved
            ' as an empty string.
            statusText = String.Empty
            statusValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The raw status value is mapped to one of five fixed texts. The same five pairs
            ' appear in ReadPrinterStatusBasic, so a change to the mapping has to be made in both
            ' places.
            Select Case statusValue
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


            ' Each report line joins device name, device serial, timestamp and serial number with
            ' a shared separator, then adds a label string and the value. This first line records
            ' totalCounter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            ' The counters are reset explicitly, although each one is assigned again below before
            ' it is used.
            colorTotal = 0
            colorCount = 0
            fullColorCount = 0
            remainderCount = 0
            monoCount = 0
            copiedPages = 0
            printedPages = 0
            ' Which counter is queried and which is derived depends on an exact match of
            ' _deviceName. On a match, four values are summed into remainderCount and monoCount is
            ' what is left of the total. Otherwise, two values are summed into monoCount and
            ' remainderCount is the rest. For example, with totalCounter 1000 and mono queries of
            ' 300 and 200, monoCount is 500 and remainderCount is 500.
            If _deviceName.Equals(ResourceStrings.GetString(82397177)) Then
                remainderCount = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408602)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408552)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408779)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408729))
                monoCount = totalCounter - remainderCount
            Else
                ' Each QueryValueInt call repeats the host, community and version, so every term
                ' here is its own query, separate from the bulk Get above.
                monoCount = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408471)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))
                remainderCount = totalCounter - monoCount
            End If
            ' colorCount is the sum of six queried values and fullColorCount is the sum of two.
            ' colorTotal adds them, so values of 120 and 80 give a colorTotal of 200.
            colorCount = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409081)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408883)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409047)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408997)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409459)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409409))
            fullColorCount = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409375)) + Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408933))
            colorTotal = fullColorCount + colorCount

            ' copiedPages and printedPages are single queried values. They are reported as they
            ' come, without being checked against totalCounter.
            copiedPages = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))
            printedPages = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409273))

            ' Seven more lines follow in a fixed order: mono, remainder, color total, full color,
            ' color, printed, copied. Each uses its own label string, so any reader of the report
            ' that relies on order or labels must match this sequence.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & CStr(monoCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & CStr(remainderCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & CStr(colorTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380222) & CStr(fullColorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380196) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82390642) & CStr(printedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & CStr(copiedPages))

            ' The consumable queries run in four groups. Toner, drum and developer are each called
            ' for cyan, magenta, yellow and black, and six single units are called with Color_Na.
            ' Every call gets the same context arguments, plus three resource strings and a type
            ' and color value taken from _dh.
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Cyan, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Toner, Me._dh.Color_Magenta, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Toner, Me._dh.Color_Yellow, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Toner, Me._dh.Color_Black, model, resultStatus, Me._deviceSerial, serialNumber)

            ' The drum group repeats the toner call pattern with Drum_Photoconductor, using its
            ' own three strings for each color.
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), Me._dh.Drum_Photoconductor, Me._dh.Color_Cyan, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), Me._dh.Drum_Photoconductor, Me._dh.Color_Magenta, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), Me._dh.Drum_Photoconductor, Me._dh.Color_Yellow, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, model, resultStatus, Me._deviceSerial, serialNumber)

            ' The developer group follows the same pattern with Developer as the consumable type.
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), Me._dh.Developer, Me._dh.Color_Cyan, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), Me._dh.Developer, Me._dh.Color_Magenta, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), Me._dh.Developer, Me._dh.Color_Yellow, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), Me._dh.Developer, Me._dh.Color_Black, model, resultStatus, Me._deviceSerial, serialNumber)

            ' The six remaining units have no color and pass Color_Na. Two of them pass their _dh
            ' value through CStr, while the other four pass it unchanged.
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), Me._dh.Fuser, Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), Me._dh.Image_Transfer_Kit, Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), Me._dh.Transfer_Roller, Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(Me._dh.Konica_Ozone_Filter), Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), Me._dh.Waste_Toner, Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, remainderCount, ResourceStrings.GetString(82410676), ResourceStrings.GetString(82410633), ResourceStrings.GetString(82410602), CStr(Me._dh.Toner_Filter), Me._dh.Color_Na, model, resultStatus, Me._deviceSerial, serialNumber)

            ' Alerts are read after all counters and consumables, and before saving. Alertas comes
            ' from this class's own GetDeviceAlerts, and Eventos from the _deviceEvents object,
            ' which also receives the identity values and totalCounter.
            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, serialNumber, _deviceName, _deviceSerial, totalCounter)
            ' Saving has its own handler, which catches any exception. A failure here is logged,
            ' the method still returns normally, and _reportLines keeps its content.
            Try
                'Grava Arquivo XML Simples
                WriteXMLData(host, community, version, resultStatus, model, serialNumber, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, resultStatus, model, serialNumber, extraInfo, macAddress, statusText, machineSerial, configSerial, host, altSerial, descriptionOid, levelOid)
            Catch ex As Exception
                ' A log entry is a block of five lines: a marker, then timestamped lines for the
                ' message, the host and the exception text, then the same marker again.
                ' GravaLogError is called after each block.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP handler writes the same five-line block as the save handler, but with a
            ' different message string, so the two failure paths can be told apart in the log.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' The basic variant sets DeviceHomolog, requests six values in one Get, reads fewer counters
    ''' and queries only two black consumables. The flag parameter is not read here either.
    ''' </summary>
    Private Sub ReadPrinterStatusBasic(host As String, community As String, version As String, flag As Boolean)
        Try

            ' DeviceHomolog is assigned at the very start, before any network call, so it is set
            ' even when the SNMP request fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim packet As Object
            Dim serialNumber As String
            Dim request As Pdu
            Dim timestamp, statusText As String
            Dim totalCounter As Integer
            Dim statusValue As String
            Dim agentParams As AgentParameters
            Dim model, resultStatus, versionText, dateText As String
            Dim communityString As OctetString
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' These two strings come from different resource keys than in ReadPrinterStatusFull,
            ' and are likewise only forwarded to SaveInventoryReport.
            Dim descriptionOid As String = ResourceStrings.GetString(82439336)
            Dim levelOid As String = ResourceStrings.GetString(82439333)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' As in the full variant, both shared lists are emptied first and the protocol version
            ' is chosen from the trimmed, upper-cased text.
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = version.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            Dim address As New IpAddress(host)
            ' The same port 161, 2000 millisecond timeout and single retry are used as in the full
            ' variant.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The request carries six values, taken from resource keys different from the full
            ' variant's, so the reply positions read below mean different things here.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82390088))

            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' In this variant model is read from position 0 and is used without the replacement
            ' check done in ReadPrinterStatusFull.
            model = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            resultStatus = ResourceStrings.GetString(82408263)
            Dim versionInfo As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim altVersionInfo As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The result of this read is discarded. Position 4 is read again below as
            ' totalCounter.
            CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            ' The status comes from position 3 here rather than position 4. It is mapped by the
            ' same five cases as in the full variant.
            statusValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case statusValue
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

            ' The serial number comes from position 5, and the three extraInfo values stay empty
            ' so they can fill unused slots in SaveInventoryReport.
            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim extraInfo1 As String = String.Empty
            Dim extraInfo2 As String = String.Empty
            Dim extraInfo3 As String = String.Empty
            ' totalCounter is the CInt conversion of position 4, so that reply value must be
            ' numeric text.
            totalCounter = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' These three counters are single QueryValueInt calls, reported as they come with no
            ' derived remainder. The first two use the same keys that the full variant sums into
            ' monoCount.
            Dim monoTrayCount As Integer = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82408471))
            Dim monoRearCount As Integer = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))
            Dim pagesCount As Integer = Me.QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))

            ' Four report lines are written in the same layout as the full variant: total, then
            ' the two tray counters, then pagesCount. The last uses the same label as the full
            ' variant's copied pages line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & CStr(monoTrayCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & CStr(monoRearCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & CStr(pagesCount))

            ' Only two consumable queries run, both for black. totalCounter is passed in both
            ' counter slots, and the full variant's remainderCount slot receives it here. The two
            ' calls use the same three string keys as the cyan and magenta toner calls in
            ' ReadPrinterStatusFull.
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, totalCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Black, model, resultStatus, Me._deviceSerial, serialNumber)
            Me.QueryTonerLevels(host, community, version, dateText, totalCounter, totalCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, model, resultStatus, Me._deviceSerial, serialNumber)

            Try
                'Grava Arquivo XML Simples
                WriteXMLData(host, community, version, resultStatus, model, serialNumber, timestamp)
                ' The arguments are positional, so altVersionInfo and versionInfo occupy the slots
                ' that the full variant fills with macAddress and altSerial. The empty extraInfo
                ' values fill the other unused slots.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, resultStatus, model, serialNumber, extraInfo3, altVersionInfo, statusText, extraInfo1, extraInfo2, host, versionInfo, descriptionOid, levelOid)
            Catch ex As Exception
                ' This save-failure block has four lines and omits the host line that the full
                ' variant writes.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP failure block has the same five-line shape as the full variant's, with its
            ' own message string.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()
        End Try
    End Sub
End Class
