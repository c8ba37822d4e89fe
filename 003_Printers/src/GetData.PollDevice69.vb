' Polls one networked printer over SNMP and turns the replies into report lines, alert and event
' data, and an inventory record. Both methods build community-based agent parameters and send one
' eight-entry Get request through a UDP target. They read the reply values by index through
' late-bound member access, then make further QueryValueInt calls to derive page and coverage
' totals. PollDevice69 then runs supply and component readings through QueryTonerLevels and
' PollDeviceReadings, and PollDeviceAlternate skips that step. Both clear and refill the class
' lists _reportLines and _detailLines, store results in Alertas and Eventos, and log SNMP failures
' and output failures as separate blocks through _errorLog and GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "   Variaveis   "

    '   Instância da classe Events

#End Region

#Region "   Snmp   "

    ''' <summary>
    ''' Runs a complete poll in a fixed order: main Get request, reply reads, counter queries, the
    ''' four QueryTonerLevels calls, the twelve PollDeviceReadings calls, alerts and events, then
    ''' output. Each later step uses values from the earlier ones, so the order cannot be rearranged
    ''' freely.
    ''' </summary>
    Private Sub PollDevice69(ByVal strIp As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal bolReadAllStatus As Boolean)

        ' This outer block catches only SnmpException. Any other exception, such as a failed CInt
        ' conversion of a reply value, propagates to the caller without being logged here.
        Try
            Dim agentParams As AgentParameters
            Dim protocolVersion As Object
            Dim pdu As Pdu
            Dim peer As OctetString

            ' The community text is wrapped in an OctetString for AgentParameters. The raw
            ' strCommunity is also passed unchanged to every helper call below.
            peer = New OctetString(strCommunity)
            agentParams = New AgentParameters(peer)

            ' These two OIDs are not requested here. They are only passed through to
            ' SaveInventoryReport.
            Dim strSysnameOID As String = ResourceStrings.GetString(82443000)
            ' Both values are fixed resource strings that are never sent in the request, and
            ' SaveInventoryReport receives them as its last two arguments.
            Dim strSysLocationOID As String = ResourceStrings.GetString(82437233)

            ' The two timestamps come from separate DateTime.Now reads with different format
            ' strings. strTrunk goes into every report line and both output calls, and strDTPoll
            ' goes only to the supply and component helpers. Near a clock boundary the two can
            ' reflect slightly different instants.
            Dim strTrunk As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strDTPoll As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied first, so lines left over from a previously polled
            ' device do not mix with this device's results.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so "v2c " style input
            ' with different case or padding still matches. If it matches none of the three cases,
            ' agentParams keeps the version it was constructed with, and protocolVersion stays
            ' Nothing until the request assigns it.
            Select Case strVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver1
                    protocolVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver2
                    protocolVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver3
                    protocolVersion = New SnmpV3Packet
            End Select

            ' Construct target
            Dim agentAddress As IpAddress = New IpAddress(strIp)
            ' The UdpTarget arguments are the agent address, the standard SNMP agent port 161, a
            ' 2000 ms timeout and one retry. An unresponsive device therefore gets up to two
            ' attempts of 2000 ms each before the request fails.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            ' Pdu class used for all requests
            pdu = New Pdu(PduType.Get)

            ' Add objects to variable binding list
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' Eight entries go into the single Get, and the reads below use exactly the indices 0
            ' through 7. If the count or order of entries changes here, those indices must change
            ' with it.
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Make SNMP request
            Try
                ' The reply replaces whatever protocolVersion held before, so all values read
                ' below come from the device's response. Finally closes the target even when
                ' Request throws, and an SnmpException raised here reaches the outer handler
                ' before any report line is written.
                protocolVersion = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' strSysName is a fixed resource string, not a value read from the device, and is
            ' passed as-is to the helpers and both output calls.
            Dim strSysName As String = ResourceStrings.GetString(82408263)
            ' Each reply value is read through three chained late-bound property gets. The first
            ' reads a member of the reply, the second reads an indexed member using the position
            ' argument, and the third reads a member of that element, which is then converted with
            ' ToString. Position 0 supplies strSysDescr.
            Dim strSysDescr As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Always empty in this method, but SaveInventoryReport still receives it.
            Dim strpDev As String = String.Empty

            ' Positions 3 and 2 are kept as plain text, and SaveInventoryReport is the only code
            ' that uses them.
            Dim strCopyResult As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim strCopyBWResult As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Position 1 supplies the serial that appears in every report line and is passed to
            ' every helper call.
            Dim strSerial As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Position 5 goes through CInt, so the reply text must be a number that fits in an
            ' Integer. Otherwise InvalidCastException or OverflowException leaves the method,
            ' because the SnmpException handler does not catch either.
            Dim totalPagesPrinted As Integer = CInt(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Positions 6 and 7 each have three resource-defined substrings removed, left to
            ' right, and only the remaining text is handed to HexToString.
            Dim portaTCP As String = HexToString(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strDeviceInfo As String = HexToString(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim strStatusText As String = String.Empty
            ' Position 4 is compared exactly, with case and spacing significant, against five
            ' resource strings. An unmatched value leaves strStatusText empty, and
            ' SaveInventoryReport receives that empty text.
            Dim strStatus As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case strStatus
                Case ResourceStrings.GetString(82437027)
                    strStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatusText = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line has the same layout. Device name, device serial, strTrunk and the
            ' reply serial are joined by the same separator string, followed by a label string and
            ' a number. This first line carries the raw position-5 total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82436922) & totalPagesPrinted)

            Dim totalPagesCounted As Integer = 0
            Dim totalPagesColor As Integer = 0
            Dim totalPagesMono As Integer = 0
            Dim totalPeriodPrinted As Integer = 0
            Dim totalPagesCopied As Integer = 0
            Dim totalColorCoverage As Integer = 0
            Dim totalMonoCoverage As Integer = 0

            ' Each term is a separate QueryValueInt call with its own resource-string argument,
            ' and the two results are summed.
            totalPagesCopied = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409131))
            ' With totalPagesPrinted 10000 and the two queried values 1500 and 1000,
            ' totalPagesCopied is 2500 and totalPeriodPrinted is 7500. Nothing clamps the result,
            ' so a copied sum larger than the total produces a negative number.
            totalPeriodPrinted = totalPagesPrinted - totalPagesCopied
            ' The colour total adds six QueryValueInt results and the mono total adds two. With
            ' VB's default overflow checking, a sum beyond Integer.MaxValue raises
            ' OverflowException.
            totalPagesColor = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409409))
            totalPagesMono = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408933))
            ' This total is rebuilt from the queried parts rather than taken from position 5, so
            ' it can differ from totalPagesPrinted. For example, mono 6000 plus colour 3200 gives
            ' 9200.
            totalPagesCounted = totalPagesMono + totalPagesColor
            ' The two coverage values are single queries each and are written to the report
            ' unchanged.
            totalColorCoverage = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409325))
            totalMonoCoverage = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409273))

            ' After the first line, seven more lines follow in a fixed order: copied, period,
            ' counted, mono, colour, mono coverage and colour coverage, each with its own label
            ' string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443894) & totalPagesCopied)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443870) & totalPeriodPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380239) & totalPagesCounted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380222) & totalPagesMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380196) & totalPagesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82390642) & totalMonoCoverage)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437485) & totalColorCoverage)

            ' There are four supply calls, each passing three resource strings and two _dh members
            ' together with the poll time, both page totals and the identity strings. The period
            ' total passed here is the subtracted value computed above, so it already excludes
            ' totalPagesCopied.
            QueryTonerLevels(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, strSysDescr, strSysName, _deviceSerial, strSerial)
            QueryTonerLevels(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, strSysDescr, strSysName, _deviceSerial, strSerial)
            QueryTonerLevels(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, strSysDescr, strSysName, _deviceSerial, strSerial)
            QueryTonerLevels(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, strSysDescr, strSysName, _deviceSerial, strSerial)
            ' Twelve readings follow. First come two calls for each of the four _dh colour
            ' members, then four calls that share _dh.Color_Na. Two of those pass their _dh member
            ' through CStr so that a String is supplied.
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), CStr(_dh.Konica_Transfer_Belt_Unit), _dh.Color_Na, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, strSysDescr, strSysName, _deviceSerial, strSerial)
            PollDeviceReadings(strIp, strCommunity, strVersion, strDTPoll, totalPagesPrinted, totalPeriodPrinted, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, strSysDescr, strSysName, _deviceSerial, strSerial)

            ' Alerts are collected only after all counters and readings. The event query also
            ' receives the serial, device identity and totalPagesPrinted, and both results are
            ' stored in class members rather than passed to the output calls.
            Alertas = GetDeviceAlerts(strIp, strCommunity, strVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(strIp, strCommunity, strVersion, strSerial, _deviceName, _deviceSerial, totalPagesPrinted)

            ' Writing is guarded on its own, so an output failure is logged with the address
            ' without being reported as an SNMP failure. If WriteXMLData throws, SaveInventoryReport
            ' is skipped.
            Try
                WriteXMLData(strIp, strCommunity, strVersion, strSysName, strSysDescr, strSerial, strTrunk)
                ' SaveInventoryReport receives the two unrequested resource strings from the start
                ' of the method, strpDev, the status text and the hex-converted values alongside
                ' the reply strings.
                SaveInventoryReport(_deviceName, _deviceSerial, strTrunk, strSysName, strSysDescr, strSerial, strpDev, strCopyResult, strStatusText, strDeviceInfo, portaTCP, strIp, strCopyBWResult, strSysnameOID, strSysLocationOID)
            Catch ex As Exception
                ' The output-failure block adds five entries: a separator, a timestamped
                ' resource-string line, the timestamped address, the timestamped exception
                ' message, and the separator again. GravaLogError is called after that. Each
                ' timestamp is a fresh DateTime.Now formatted like strTrunk.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSnmp As SnmpException
            ' This block has the same five-entry shape as the output handler, but its second line
            ' uses a different resource string, so request failures and output failures can be
            ' told apart in the log. Any SnmpException raised inside the outer Try, including one
            ' from a helper, ends here and skips every step after it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Performs the same request, reply reads, counter queries, alerts, events and output as
    ''' PollDevice69, but makes no QueryTonerLevels or PollDeviceReadings calls. A change to any
    ''' shared step has to be made in both methods to keep their report lines identical.
    ''' </summary>
    Private Sub PollDeviceAlternate(ByVal strIp As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal bolReadAllStatus As Boolean)

        ' As in the other method, only SnmpException is caught here, so a CInt failure on the page
        ' total propagates to the caller.
        Try
            Dim agentParams As AgentParameters
            Dim protocolVersion As Object
            Dim pdu As Pdu
            Dim peer As OctetString

            peer = New OctetString(strCommunity)
            agentParams = New AgentParameters(peer)

            ' These two resource strings are not part of the Get request and are only forwarded to
            ' SaveInventoryReport.
            Dim strSysnameOID As String = ResourceStrings.GetString(82443000)
            Dim strSysLocationOID As String = ResourceStrings.GetString(82437233)

            Dim strTrunk As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strDTPoll As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing the shared lists here means a call to this method discards anything a
            ' previous poll left in them.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Case and surrounding spaces in strVersion do not affect the match. Unmatched text
            ' leaves the constructed default version on agentParams.
            Select Case strVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver1
                    protocolVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver2
                    protocolVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Configure agent parameters
                    agentParams.Version = SnmpVersion.Ver3
                    protocolVersion = New SnmpV3Packet
            End Select

            ' Construct target
            Dim agentAddress As IpAddress = New IpAddress(strIp)
            ' Same target settings as the other method: port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            ' Pdu class used for all requests
            pdu = New Pdu(PduType.Get)

            ' Add objects to variable binding list
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Make SNMP request
            Try
                ' The reply overwrites protocolVersion, and the target is closed whether or not
                ' Request succeeds.
                protocolVersion = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' A fixed resource string rather than a device value, used the same way as in
            ' PollDevice69.
            Dim strSysName As String = ResourceStrings.GetString(82408263)
            Dim strSysDescr As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Passed empty to SaveInventoryReport, as in the other method.
            Dim strpDev As String = String.Empty

            Dim strCopyResult As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim strCopyBWResult As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim strSerial As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Position 5 must be numeric text within Integer range, or CInt throws an exception
            ' that is not an SnmpException.
            Dim totalPagesPrinted As Integer = CInt(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim portaTCP As String = HexToString(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strDeviceInfo As String = HexToString(CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim strStatusText As String = String.Empty
            ' Exact comparison against five resource strings; no match leaves strStatusText empty.
            Dim strStatus As String = CallByName(CallByName(CallByName(protocolVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case strStatus
                Case ResourceStrings.GetString(82437027)
                    strStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatusText = ResourceStrings.GetString(82436943)
            End Select

            ' The first report line uses the same layout and label as in PollDevice69, so
            ' downstream consumers see identical lines from either method.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82436922) & totalPagesPrinted)

            Dim totalPagesCounted As Integer = 0
            Dim totalPagesColor As Integer = 0
            Dim totalPagesMono As Integer = 0
            Dim totalPeriodPrinted As Integer = 0
            Dim totalPagesCopied As Integer = 0
            Dim totalColorCoverage As Integer = 0
            Dim totalMonoCoverage As Integer = 0

            totalPagesCopied = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409131))
            ' Computed the same way: for example, 10000 printed minus 2500 copied gives 7500, and
            ' the result can go negative.
            totalPeriodPrinted = totalPagesPrinted - totalPagesCopied
            totalPagesColor = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409409))
            totalPagesMono = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82408933))
            totalPagesCounted = totalPagesMono + totalPagesColor
            totalColorCoverage = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409325))
            totalMonoCoverage = QueryValueInt(strIp, strCommunity, strVersion, ResourceStrings.GetString(82409273))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443894) & totalPagesCopied)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443870) & totalPeriodPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380239) & totalPagesCounted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380222) & totalPagesMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380196) & totalPagesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82390642) & totalMonoCoverage)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTrunk & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437485) & totalColorCoverage)

            ' Alerts and events are gathered straight after the counter lines, because this method
            ' performs no supply or component readings.
            Alertas = GetDeviceAlerts(strIp, strCommunity, strVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(strIp, strCommunity, strVersion, strSerial, _deviceName, _deviceSerial, totalPagesPrinted)

            ' Output failures are logged separately from SNMP failures. A failure in
            ' WriteXMLData skips SaveInventoryReport.
            Try
                WriteXMLData(strIp, strCommunity, strVersion, strSysName, strSysDescr, strSerial, strTrunk)
                SaveInventoryReport(_deviceName, _deviceSerial, strTrunk, strSysName, strSysDescr, strSerial, strpDev, strCopyResult, strStatusText, strDeviceInfo, portaTCP, strIp, strCopyBWResult, strSysnameOID, strSysLocationOID)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSnmp As SnmpException
            ' The same five-entry SNMP failure block and GravaLogError call as in PollDevice69, so
            ' both methods produce the same log shape for a failed request.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
