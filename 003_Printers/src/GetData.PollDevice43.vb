' Polls one device with a single SNMP Get request of fourteen variable bindings and reads the
' reply back by position. Indexes 0–6 become text values, index 7 becomes a tray state label, and
' indexes 8–13 become integer counters. The counters are written as lines in _reportLines, stamped
' with _deviceName, _deviceSerial and one timestamp. The values then go to QueryPrinterStatus,
' WriteXMLData, SaveInventoryReport and the alert and event lookups. An SnmpException anywhere in
' the poll is written to _errorLog and ends the poll; a failure while writing XML or saving the
' inventory is logged, and the alert and event steps still run.
Imports TorneRo.Classes
Imports Printers.Classes
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Declaração de variáveis "

#End Region

    ''' <summary>
    ''' versionText is upper-cased and trimmed before it is compared with the three version strings,
    ''' so surrounding spaces in the caller's value do not matter.
    ''' </summary>
    Private Sub PollDevice43(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        Try

            Dim packetware As Object
            Dim response As Pdu
            Dim value1 As String
            Dim reportDate As String
            Dim trayState As String
            Dim trayStateCode As String

            Dim value0 As String
            Dim count8 As Integer
            Dim count12 As Integer
            Dim count13 As Integer
            Dim countSum As Integer

            Dim reportKey As String

            '
            ' Comando 1
            '

            Dim oCommunity As New OctetString(community)
            ' The community string is wrapped in an OctetString because AgentParameters carries it
            ' as SNMP octets; the version is set on this object by the Select below.
            Dim aParam As New AgentParameters(oCommunity)
            Dim sourceCode As String
            Dim modeCode As String

            ' sourceCode and modeCode are read once here and are only passed through to
            ' SaveInventoryReport.
            sourceCode = ResourceStrings.GetString(82439336)
            modeCode = ResourceStrings.GetString(82437233)

            ' The timestamp is formatted once, so every report line and the saved inventory share
            ' the same value even if the poll takes seconds.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Clearing first keeps lines from a previously polled device out of this device's
            ' report.
            _reportLines.Clear()

            'Select the SNMP version to use
            Select Case versionText.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    aParam.Version = SnmpVersion.Ver1
                    packetware = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    aParam.Version = SnmpVersion.Ver2
                    packetware = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    aParam.Version = SnmpVersion.Ver3
                    packetware = New SnmpV3Packet

                Case Else
                    'No other options.
            End Select

            Dim ip As IpAddress = New IpAddress(deviceIp)
            ' SnmpSharpNet's UdpTarget takes peer, port, timeout in milliseconds and retry count,
            ' so this waits 2000 ms on the standard agent port 161 and retries once.
            Dim target As UdpTarget = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

            'Construct the message
            response = New Pdu(PduType.Get)

            ' The order of these fourteen Add calls fixes the indexes read after the reply, so
            ' inserting, removing or reordering an entry shifts every VbList(n) read below.
            response.VbList.Add(ResourceStrings.GetString(82386066))
            response.VbList.Add(ResourceStrings.GetString(82390088))
            response.VbList.Add(ResourceStrings.GetString(82399042))

            response.VbList.Add(ResourceStrings.GetString(82439233))
            response.VbList.Add(ResourceStrings.GetString(82439209))
            response.VbList.Add(ResourceStrings.GetString(82436187))
            response.VbList.Add(ResourceStrings.GetString(82436163))
            response.VbList.Add(ResourceStrings.GetString(82436139))

            response.VbList.Add(ResourceStrings.GetString(82439498))
            response.VbList.Add(ResourceStrings.GetString(82397360))
            response.VbList.Add(ResourceStrings.GetString(82397317))
            response.VbList.Add(ResourceStrings.GetString(82397270))
            response.VbList.Add(ResourceStrings.GetString(82397211))
            response.VbList.Add(ResourceStrings.GetString(82397679))

            'Make SNMP request
            Try
                ' Request blocks until a reply arrives or the timeout and retry run out. The
                ' Finally closes the UDP socket whether or not the request throws.
                packetware = target.Request(response, CType(aParam, IAgentParameters))
            Finally
                target.Close()
            End Try

            ' trayState starts empty, so a code that matches none of the five cases below is saved
            ' as an empty label.
            trayState = String.Empty

            ' Index 7 holds the raw tray state code, which the Select translates into one of five
            ' labels.
            trayStateCode = packetware.VbList(7).Value.ToString

            Select Case trayStateCode

                Case ResourceStrings.GetString(82437027)
                    trayState = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    trayState = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    trayState = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    trayState = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    trayState = ResourceStrings.GetString(82436943)

            End Select

            value0 = packetware.VbList(0).Value.ToString

            value1 = packetware.VbList(1).Value.ToString

            Dim value2 As String = packetware.VbList(2).Value.ToString

            Dim value3 As String = packetware.VbList(3).Value.ToString

            Dim value4 As String = packetware.VbList(4).Value.ToString

            Dim value5 As String = packetware.VbList(5).Value.ToString

            Dim value6 As String = packetware.VbList(6).Value.ToString

            ' CInt needs a numeric reply at each of indexes 8 to 13. A non-numeric value raises a
            ' cast exception, which is not an SnmpException and so leaves this method without
            ' being logged here.
            count8 = CInt(packetware.VbList(8).Value.ToString)
            Dim count9 As Integer = CInt(packetware.VbList(9).Value.ToString)
            Dim count10 As Integer = CInt(packetware.VbList(10).Value.ToString)

            Dim count11 As Integer = CInt(packetware.VbList(11).Value.ToString)
            count12 = CInt(packetware.VbList(12).Value.ToString)

            count13 = CInt(packetware.VbList(13).Value.ToString)

            ' Adds the last two counters; for example 1500 and 300 give 1800. VB checks integer
            ' overflow by default, so a sum past Integer.MaxValue throws instead of wrapping.
            countSum = count12 + count13
            reportKey = ResourceStrings.GetString(82391832)

            '-------------------------------------------------------------------------
            'Gravando os dados
            '-------------------------------------------------------------------------

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82436922) & CStr(count8))
            ' Every line has the same layout: device name, serial, timestamp and value1 joined by
            ' one separator string, then a label for the counter and its number.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82437538) & CStr(count9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82437526) & CStr(count10))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82437499) & CStr(count11))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82399002) & CStr(count12))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82398626) & CStr(count13))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82437485) & CStr(countSum))

            ' The extra line is written only when the device name exactly matches this string
            ' (Equals is case-sensitive). It adds count8 to the sum, so 1800 plus 200 gives 2000.
            If _deviceName.Equals(ResourceStrings.GetString(82395849)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value1 & ResourceStrings.GetString(82395844) & CStr(countSum + count8))
            End If

            ' Called with the same address, community and version as this poll.
            QueryPrinterStatus(deviceIp, community, versionText)

            ' Errors from writing XML or saving the inventory are logged here and do not stop the
            ' alert and event lookups below.
            Try

                WriteXMLData(deviceIp, community, versionText, reportKey, value0, value1, reportDate)
                ' The argument order differs from the request order: value4 comes before
                ' trayState, and value6 before value5, so match each value by index when changing
                ' this call.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportKey, value0, value1, value2, value4, trayState, value6, value5, deviceIp, value3, sourceCode, modeCode)
            Catch ex As Exception
                ' The block is framed by the same separator entry before and after, and each entry
                ' inside is timestamped with the report date format; GravaLogError runs once the
                ' block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)

            ' The event lookup also gets value1, the device identity and count8, the first counter
            ' in the report.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, value1, _deviceName, _deviceSerial, count8)

        Catch snmpEx As SnmpSharpNet.SnmpException
            ' Report lines already added before the exception stay in _reportLines; the log block
            ' records the device address and the SNMP message between two separator entries.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398989))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
