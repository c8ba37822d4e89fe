' Polls one networked printer over SNMP and turns the replies into report lines, consumable
' records, alerts and an inventory record. PollPrinter40 sends a single Get request for eight OIDs
' and reads the answers back by position. It then calls QueryValueInt, QueryTonerLevels and
' QueryStatusSupply for further values, always with the same host, community and version. It
' empties the shared _reportLines and _detailLines buffers first, so each call's output replaces
' the previous one. Failures are appended to _errorLog as a framed, timestamped block and flushed
' by GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Ricohs"
    ''' <summary>
    ''' Polls the device at hostAddress and fills class state (_reportLines, Alertas, Eventos) for
    ''' later writers. It also reads _deviceName and _deviceSerial from class state. hostAddress
    ''' must parse as an IP address. versionName picks the SNMP version. Only SnmpException is
    ''' caught at the outer level, so other exception types leave this method.
    ''' </summary>
    Private Sub PollPrinter40(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        Try

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type rather than a plain String.
            Dim communityString As New OctetString(community)

            Dim agentParams As New AgentParameters(communityString)
            ' These two strings are only passed through unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim extraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim extraInfo2 As String = ResourceStrings.GetString(82437233)
            ' Both stamps are taken once, before any network traffic, so every line from this poll
            ' carries the same time even though the later per-counter queries take a while.
            Dim timestamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Clearing here means a poll that fails partway leaves only the lines added before the
            ' failure, never lines from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim response As Object
            ' Upper-casing and trimming makes the version match ignore case and surrounding
            ' spaces. The packet object created in each branch is replaced by whatever
            ' target.Request returns. What carries forward is the Version set on agentParams.
            Dim versionText As String = versionName.ToUpper().Trim()
            If versionText = ResourceStrings.GetString(82414588) Then
                agentParams.Version = SnmpVersion.Ver1
                response = New SnmpV1Packet()
            ElseIf versionText = ResourceStrings.GetString(82414568) Then
                agentParams.Version = SnmpVersion.Ver2
                response = New SnmpV2Packet()
            ElseIf versionText = ResourceStrings.GetString(82414564) Then
                agentParams.Version = SnmpVersion.Ver3
                response = New SnmpV3Packet()
            End If

            ' IpAddress parses the text. The CType relies on SnmpSharpNet's conversion to
            ' System.Net.IPAddress, which UdpTarget requires.
            Dim agentAddress As New IpAddress(hostAddress)

            ' Arguments are the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these eight Add calls is a contract. Each value below is read by its
            ' position in the reply's variable list, so inserting or reordering an OID shifts
            ' every index from 0 to 7.
            Dim request As New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            ' Finally releases the UDP socket even when the request times out or throws. The
            ' exception still reaches the outer catch.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim seriesCode As String = ResourceStrings.GetString(82408263)

            ' Because response is typed Object, CallByName resolves members by name at run time.
            ' The middle call passes the position (0 here) as an argument, selecting one variable
            ' binding, and the last call reads its value before ToString.
            Dim modelName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim emptyValue As String = String.Empty
            Dim oid3Value As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oid2Value As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oid1Value As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 5 must be numeric text. If CInt fails, the resulting exception is not an
            ' SnmpException, so it leaves this method uncaught here.
            Dim totalPages As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' The three Replace calls strip fixed substrings from the value's text before
            ' HexToString decodes it. Positions 6 and 7 are handled identically.
            Dim decodedValue6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value read at position 0 is discarded here. modelName becomes a fixed string,
            ' switched to another one only when _deviceName contains a marker, and that final
            ' value goes to QueryTonerLevels, WriteXMLData and SaveInventoryReport.
            modelName = ResourceStrings.GetString(82429726)

            Dim nameMatches As Boolean = _deviceName.Contains(ResourceStrings.GetString(82350029))

            If (nameMatches) Then
                modelName = ResourceStrings.GetString(82350010)
            End If

            Dim statusText As String = String.Empty
            ' Position 4 is mapped to a status text. A code matching none of the five cases leaves
            ' statusText empty, and it is still saved that way.
            Dim statusCode As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case (statusCode)
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                    Exit Select
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                    Exit Select
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                    Exit Select
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
                    Exit Select
            End Select

            ' Every report line shares one prefix: device name, serial, timestamp and the
            ' position-1 value, joined by the same separator string. A label string and a number
            ' follow. The Integer is converted to text by the & operator.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82436922) & totalPages)

            Dim counterTotal As Integer = 0
            Dim counterB As Integer = 0
            Dim counterSumC As Integer = 0
            Dim difference As Integer = 0
            Dim counterSumA As Integer = 0
            Dim counterD As Integer = 0
            Dim counterE As Integer = 0

            ' Each QueryValueInt call is a separate SNMP round trip. difference is the part of
            ' totalPages not covered by the two summed counters. For example, totalPages 10000
            ' with counters 6000 and 1500 gives counterSumA 7500 and difference 2500.
            counterSumA = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408471)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82409131))
            difference = totalPages - counterSumA
            counterB = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408883))
            ' counterTotal adds counterB to the two-part sum. For example, parts 300 and 200 give
            ' counterSumC 500, and with counterB 100, counterTotal is 600.
            counterSumC = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82409375)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408933))
            counterTotal = counterSumC + counterB
            counterD = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82409325))
            counterE = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82409273))

            ' These seven lines differ only in label and value. A consumer that parses them by
            ' label depends on these label strings staying unchanged.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82443894) & counterSumA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82443870) & difference)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82380239) & counterTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82380222) & counterSumC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82380196) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82390642) & counterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & oid1Value & ResourceStrings.GetString(82437485) & counterD)

            ' Each supply reading gets three resource strings plus a supply kind and a color taken
            ' from _dh. It also receives the shared totalPages and difference, so these calls must
            ' come after the counters above. The calls run in four-color groups: toner here, then
            ' drum and developer.
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, modelName, seriesCode, _deviceSerial, oid1Value)

            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, seriesCode, _deviceSerial, oid1Value)

            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, modelName, seriesCode, _deviceSerial, oid1Value)

            ' The waste-toner entry alone goes through QueryStatusSupply. The remaining
            ' single-slot supplies use QueryTonerLevels with Color_Na.
            QueryStatusSupply(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, modelName, seriesCode, _deviceSerial, oid1Value)
            QueryTonerLevels(hostAddress, community, versionName, dateStamp, totalPages, difference, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Konica_Ozone_Filter, _dh.Color_Na, modelName, seriesCode, _deviceSerial, oid1Value)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from _deviceEvents,
            ' which also receives the position-1 value, the device identity and totalPages.
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, oid1Value, _deviceName, _deviceSerial, totalPages)

            ' The inner Try keeps a failure while writing XML or the inventory record from being
            ' treated as an SNMP error. It logs the host and message, and the data already
            ' gathered stays in the buffers.
            Try
                WriteXMLData(hostAddress, community, versionName, seriesCode, modelName, oid1Value, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, seriesCode, modelName, oid1Value, emptyValue, oid3Value, statusText, decodedValue7, decodedValue6, hostAddress, oid2Value, extraInfo1, extraInfo2)
            Catch ex As Exception
                ' The block layout is a separator line, a timestamped header, the timestamped
                ' host, the timestamped exception message and a closing separator. GravaLogError
                ' then flushes it.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' This catch covers any SnmpException from the outer block, including one thrown by
            ' the follow-up QueryValueInt or supply queries. It writes the same framed layout with
            ' a different header string.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(System.DateTime.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region


End Class
