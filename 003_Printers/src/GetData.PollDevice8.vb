' Polls one networked device over SNMP and turns its answers into report lines, a detail line, a
' saved supply level, alert and event lists, and an inventory report. PollDevice8 sends one Get
' request of fifteen items and reads the reply entries by position through late-bound member
' calls. It then fetches twelve more counters one at a time through QueryValueInt. _deviceName and
' _deviceSerial are read but never assigned here, so they must already hold the current device;
' _reportLines and _detailLines are emptied and refilled, and failures go to _errorLog and are
' flushed by GravaLogError. A failed supply read does not stop the alert and inventory steps,
' while an SnmpException aborts everything after the point where it is raised.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' versionText is upper-cased and trimmed before it is compared, so letter case and surrounding
    ''' spaces in it do not affect which protocol version is chosen.
    ''' </summary>
    Private Sub PollDevice8(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim value4 As String
            Dim snmpResult As Object
            Dim timeStamp As String
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim counterTotal As Integer
            Dim value0 As String
            Dim fixedLabel As String
            Dim value12 As String
            Dim emptyField As String
            Dim supplyName As String
            Dim levelPercent As Integer
            Dim colorName As String

            ' The community is wrapped in an OctetString for the single batched request; the raw
            ' string is passed on unchanged to QueryValueInt and to both alert calls further down.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim reportField1 = ResourceStrings.GetString(82439336)
            Dim reportField2 = ResourceStrings.GetString(82437233)

            ' timeStamp and readTime are separate clock reads with different format keys.
            ' timeStamp goes into every report line, the detail line and the inventory report,
            ' while readTime goes only to SaveSupplyLevel. The two reads can fall on either side
            ' of a second boundary.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim readTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing first means the lists hold only this poll's lines; if the request below
            ' throws, they are left empty rather than holding the previous device's data.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Each case sets the protocol version on agentParams, which governs the request sent
            ' below; if no case matches, no version is set here.
            Select Case versionText.ToUpper.Trim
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

            ' The library address is converted to the framework IPAddress that UdpTarget takes.
            ' The target uses port 161, a 2000 ms timeout and one retry.
            Dim agentAddress As New IpAddress(hostAddress)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' Fifteen items are added, and their order matters: the reply is read back by position
            ' 0 through 14, so inserting or removing an item shifts every index used below.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326636))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82329601))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326999))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326957))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326915))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            ' The Finally releases the UDP target whether Request returns or throws; an
            ' SnmpException from Request then skips straight to the outer handler, so nothing
            ' after this point runs for the device.
            Try
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each read walks three late-bound members named by resource keys, and the middle one
            ' is indexed by position. That integer must stay aligned with the VbList.Add order
            ' above. fixedLabel, by contrast, is a constant, not a reply value.
            value0 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            fixedLabel = ResourceStrings.GetString(82326873)
            Dim value1 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Five status codes map to display texts; any other code leaves statusText as the
            ' empty string set just above, and that empty value is passed to SaveInventoryReport.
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

            value4 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Entries 6 and 7 have a resource-defined substring removed before HexToString decodes
            ' them; the decoded texts are used only in the inventory report.
            Dim hexValue6 = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt on reply text throws InvalidCastException for non-numeric input. That is not an
            ' SnmpException, so it escapes this method uncaught, and no report lines are added.
            counterTotal = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter10 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter11 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Every report line joins device name, serial, timeStamp and value4 with the separator
            ' key 82438990, then appends a label key specific to the counter and the counter's
            ' value. The four lines here use counters from the batched reply.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82436922) + CStr(counterTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82437538) + CStr(counter9))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82437526) + CStr(counter10))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82437485) + CStr(counter11))

            ' Each QueryValueInt call is a separate query to the same host with the same community
            ' and version, so this block adds twelve round trips after the main request. An
            ' SnmpException escaping one of them ends the poll in the outer handler.
            Dim extraCounter1 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332384))
            Dim extraCounter2 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332620))
            Dim extraCounter3 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332660))
            Dim extraCounter4 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332580))

            Dim extraCounter5 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332540))
            Dim extraCounter6 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332500))
            Dim extraCounter7 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332460))
            Dim extraCounter8 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332420))

            Dim extraCounter9 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332892))
            Dim extraCounter10 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332852))
            Dim extraCounter11 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332815))
            Dim extraCounter12 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332774))

            ' These twelve lines follow the same layout as the four above, with a distinct label
            ' key for each extra counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82380239) + CStr(extraCounter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82349351) + CStr(extraCounter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82379870) + CStr(extraCounter3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82395569) + CStr(extraCounter4))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82392937) + CStr(extraCounter5))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82332721) + CStr(extraCounter6))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82317326) + CStr(extraCounter7))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82395528) + CStr(extraCounter8))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82377512) + CStr(extraCounter9))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82323044) + CStr(extraCounter10))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82330087) + CStr(extraCounter11))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82330058) + CStr(extraCounter12))

            ' This inner handler isolates the supply reading: any exception here, including a cast
            ' or overflow from the arithmetic, is logged and the method continues to the alert and
            ' inventory steps.
            Try
                value12 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                emptyField = String.Empty
                Dim emptyField2 = String.Empty
                ' supplyName and colorName come from fixed members of _dh, not from the reply, so
                ' the record always describes that one supply and color.
                supplyName = _dh.Toner

                Dim supplyLevel As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim supplyCapacity As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                ' The percentage re-reads entry 14 as the level and entry 13 as the capacity. The
                ' "/" operator divides as Double and CInt rounds half to even: 50 and 80 give
                ' 62.5, which becomes 62, and 37 and 80 give 46.25, which becomes 46. A zero
                ' capacity with a nonzero level yields an infinite quotient that CInt cannot
                ' convert, so the Catch below runs.
                levelPercent = CInt(CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                colorName = _dh.Color_Black

                ' The detail line repeats the report-line prefix and then appends counterTotal,
                ' value12, two empty fields, the supply name, the percentage and the color, all
                ' with the same separator.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + value4 + ResourceStrings.GetString(82438990) + CStr(counterTotal) + ResourceStrings.GetString(82438990) + value12 + ResourceStrings.GetString(82438990) + emptyField + ResourceStrings.GetString(82438990) + emptyField2 + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + CStr(levelPercent) + ResourceStrings.GetString(82438990) + colorName)
                ' The saved record uses readTime rather than timeStamp, and it passes only the
                ' first empty field.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, fixedLabel, value4, supplyName, colorName, value12, counterTotal, emptyField, levelPercent)
            Catch ex As Exception
                ' Each error block is framed by the same delimiter entry before and after, with
                ' timestamped lines between. GravaLogError is called right away, so the entry is
                ' written per failure rather than at the end of the poll.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lists are refreshed even when the supply block failed. Eventos receives
            ' value4 and counterTotal along with the device identity, so it depends on the batched
            ' reply having been parsed.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, value4, _deviceName, _deviceSerial, counterTotal)

            ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(hostAddress, community, versionText, fixedLabel, value0, value4, timeStamp)
                ' reportField1 and reportField2 were looked up at the start and are passed through
                ' unchanged; statusText may be empty here if the status code matched none of the
                ' five cases.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, fixedLabel, value0, value4, value5, value2, statusText, hexValue6, hexValue7, hostAddress, value1, reportField1, reportField2)
            Catch ex As Exception
                ' A failure of either call in this block is logged like the supply failure, using
                ' its own message key. The poll then ends normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled at this level. The host address is logged along with
            ' the message, so the failing device can be identified; any other exception type
            ' raised outside the two inner handlers propagates to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
