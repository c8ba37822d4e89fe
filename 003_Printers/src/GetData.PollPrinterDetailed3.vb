' Polls one printer at an IP address over SNMP, turns the readings into counter report lines and
' stores them. Two of the three methods also parse a status page fetched through Web_HP. Each
' method runs in the same order: clear the shared _reportLines, set the agent parameters and
' version, send one Get request, read the reply by position, map the status code, build report
' lines, then call WriteXMLData and SaveInventoryReport. PollPrinterDetailed3 and PollPrinterWeb
' take their page counters from lines of the Web_HP result, while PollPrinterStatus8 takes its
' counter from the SNMP reply itself. Failures are added to the shared _errorLog and then
' GravaLogError is called.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Obtem os dados da impressora e Grava na Base
    ''' </summary>
    Private Sub PollPrinterDetailed3(ByVal end_ip As String, ByVal comunidade As String, ByVal versao As String, ByVal debugMode As Boolean)

        ' This outer block catches only SnmpException. Parsing errors leave the method and reach
        ' the caller, such as CInt on text that is not a number or an index past the end of the
        ' split page.
        Try

            'SNMP community name
            Dim community As New OctetString(comunidade)

            ' Define agent parameters class
            Dim aparam As New AgentParameters(community)

            ' Both defaults are read up front and only passed through unchanged as the last two
            ' arguments of SaveInventoryReport.
            Dim defaultValue1 As String = ResourceStrings.GetString(82443000)
            Dim defaultValue2 As String = ResourceStrings.GetString(82439333)

            ' Construct the SNMP request object
            Dim packet

            ' One timestamp is taken per poll, so every report line and the saved record of this
            ' run carry the same time, even though the network calls happen after it.
            Dim objetotemp As String = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")

            ' _reportLines is shared class state. Clearing it here means that after this method it
            ' holds only this printer's lines.
            _reportLines.Clear()

            ' The version text is compared after ToUpper and Trim, so " snmpv2 " selects the v2
            ' branch. Any other text matches no case and leaves aparam.Version unchanged.
            Select Case versao.ToUpper.Trim
                Case "SNMPV1"
                    aparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "SNMPV2"
                    aparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "SNMPV3"
                    aparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            ' Port 161 is the standard SNMP agent port. The constructor's last two arguments are a
            ' 2000 ms timeout and 1 retry.
            Dim agentIp As IpAddress = New IpAddress(end_ip)
            ' Construct target
            Dim target As UdpTarget = New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            'device
            pdu.VbList.Add("1.3.6.1.2.1.1.1.0")

            'model name
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")

            'serial number
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")

            ' These three OIDs come from resource entries. The reply is read by position, so they
            ' must stay the fourth, fifth and sixth entries to match VbList(3), VbList(4) and
            ' VbList(5) below.
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82370581))
            pdu.VbList.Add(ResourceStrings.GetString(82371058))

            ' Request replaces the packet object created in the Select with the agent's reply. The
            ' Finally closes the UDP target whether the request succeeds or throws, and a thrown
            ' SnmpException then reaches the outer Catch.
            Try
                packet = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try

            ' packet is declared without a type, so these member accesses are late-bound on the
            ' reply. The first space-separated word of the device description goes into the slot
            ' that PollPrinterStatus8 fills with its manufacturer: for "ABC LaserPrinter 400",
            ' modeloArray(0) is "ABC".
            Dim modeloFull As String = packet.Pdu.VbList(0).Value.ToString()
            Dim modeloArray() As String = modeloFull.Split(" ")

            Dim modelName As String = packet.Pdu.VbList(1).Value.ToString()
            Dim serial As String = packet.Pdu.VbList(2).Value.ToString()

            Dim status As String = String.Empty
            Dim statusCode As String = packet.Pdu.VbList(3).Value.ToString()

            ' Five resource-defined status codes map to five resource-defined labels. A code that
            ' matches none leaves status as an empty string, which is still saved.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            ' Before HexToString, the value text loses "0x", every "00" pair and "%". For example,
            ' "0x4142000000" becomes "4142", so trailing zero bytes are dropped.
            Dim hexValue1 As String = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace("0x", String.Empty).Replace("00", String.Empty).Replace("%", String.Empty))
            Dim hexValue2 As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace("0x", String.Empty).Replace("00", String.Empty).Replace("%", String.Empty))

            ' The Web_HP result is cut at carriage returns and read by fixed line positions, so
            ' any change in the page layout shifts every field below.
            Dim hdrsplited() As String = Web_HP(ResourceStrings.GetString(82381403) + end_ip + ResourceStrings.GetString(82372462)).Split(vbCr)

            Dim hpModel As String = hdrsplited(3).Trim
            Dim hpInfo As String = hdrsplited(5).Trim
            ' Each counter line is trimmed, stripped of a resource-defined prefix and of ";", then
            ' converted with CInt. A line holding that prefix followed by "1500;" yields 1500.
            Dim hpcontpagestotal As Integer = CInt(hdrsplited(19).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(";", String.Empty))
            Dim hpcontpagesa3Ap As Integer = CInt(hdrsplited(20).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(";", String.Empty))
            ' With a total of 1500 and 400 on the second counter, the difference is 1100, which
            ' becomes the second report line.
            Dim hpcontpagesDiff As Integer = hpcontpagestotal - hpcontpagesa3Ap
            Dim hpcontpagespapp As Integer = CInt(hdrsplited(21).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(";", String.Empty))

            ' Each line is deviceName;deviceSerial;timestamp;model, followed by a resource-defined
            ' label and the number, with one line per counter.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + hpModel + ResourceStrings.GetString(82436922) + CStr(hpcontpagestotal))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + hpModel + ResourceStrings.GetString(82443894) + CStr(hpcontpagesDiff))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + hpModel + ResourceStrings.GetString(82443870) + CStr(hpcontpagesa3Ap))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + hpModel + ResourceStrings.GetString(82390642) + CStr(hpcontpagespapp))

            Try

                ' The XML data is written first. If that write throws, SaveInventoryReport
                ' is skipped and the readings are not stored.
                WriteXMLData(end_ip, comunidade, versao, modeloArray(0), modeloFull, hpModel, objetotemp)

                'Grava Base
                SaveInventoryReport(_deviceName, _deviceSerial, objetotemp, modeloArray(0), modeloFull, hpModel, hpInfo, serial, status, hexValue1, hexValue2, end_ip, modelName, defaultValue1, defaultValue2)

            Catch ex As Exception

                ' Blank entries frame this error block in the log, and GravaLogError runs once the
                ' entries are added.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - Erro Gravando Leituras")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This branch handles SNMP failures, such as no reply after the single retry. It logs
            ' the IP address so the failing printer can be identified.
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & ResourceStrings.GetString(82372393))
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & end_ip)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Obtem os dados da impressora e Grava na Base
    ''' </summary>
    Private Sub PollPrinterStatus8(ByVal end_ip As String, ByVal comunidade As String, ByVal versao As String, ByVal debugMode As Boolean)

        ' Same flow as PollPrinterDetailed3, except that the page counter comes from the SNMP
        ' reply instead of a web page and the manufacturer is a fixed resource string.
        Try

            'SNMP community name
            Dim community As New OctetString(comunidade)

            ' Define agent parameters class
            Dim aparam As New AgentParameters(community)

            Dim defaultValue1 As String = ResourceStrings.GetString(82443000)
            Dim defaultValue2 As String = ResourceStrings.GetString(82439333)

            ' Construct the SNMP request object
            Dim packet

            Dim objetotemp As String = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")

            _reportLines.Clear()

            Select Case versao.ToUpper.Trim
                Case "SNMPV1"
                    aparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "SNMPV2"
                    aparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "SNMPV3"
                    aparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim agentIp As IpAddress = New IpAddress(end_ip)
            ' Construct target
            Dim target As UdpTarget = New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            'device
            pdu.VbList.Add("1.3.6.1.2.1.1.1.0")

            'model name
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")

            'serial number
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")

            ' Seven OIDs are requested in total. Reply positions 3 to 6 are read by index below,
            ' so the order of these Add calls must not change.
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82376934))
            pdu.VbList.Add(ResourceStrings.GetString(82376880))
            pdu.VbList.Add(ResourceStrings.GetString(82376842))

            Try
                packet = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try

            Dim modeloFull As String = packet.Pdu.VbList(0).Value.ToString()
            ' Here the manufacturer is a fixed resource value, not the first word of the device
            ' description as in the other two methods.
            Dim manufacturer As String = ResourceStrings.GetString(82433432)

            Dim modelName As String = packet.Pdu.VbList(1).Value.ToString()
            Dim serial As String = packet.Pdu.VbList(2).Value.ToString()

            Dim status As String = String.Empty
            Dim statusCode As String = packet.Pdu.VbList(3).Value.ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            ' Both stay empty and fill the two slots that PollPrinterDetailed3 fills with
            ' hex-decoded values.
            Dim extraValue1 As String = String.Empty
            Dim extraValue2 As String = String.Empty

            ' Same cleanup as in PollPrinterDetailed3: "0x4142000000" becomes "4142" before
            ' HexToString.
            Dim modelo As String = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace("0x", String.Empty).Replace("00", String.Empty).Replace("%", String.Empty))
            Dim info As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace("0x", String.Empty).Replace("00", String.Empty).Replace("%", String.Empty))

            ' The counter is parsed straight from the SNMP value text. A non-numeric value makes
            ' CInt throw, which is not an SnmpException and so leaves the method.
            Dim totalContPages As Integer = CInt(packet.Pdu.VbList(6).Value.ToString())

            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + modelo + ResourceStrings.GetString(82436922) + CStr(totalContPages))
            ' The same total count is written under a second label, so both lines show the same
            ' number.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + modelo + ResourceStrings.GetString(82443870) + CStr(totalContPages))

            Try

                ' Same write order as in PollPrinterDetailed3. A failure in either call ends in
                ' the Catch below, and neither call is retried.
                WriteXMLData(end_ip, comunidade, versao, manufacturer, modeloFull, modelo, objetotemp)

                'Grava Base
                SaveInventoryReport(_deviceName, _deviceSerial, objetotemp, manufacturer, modeloFull, modelo, info, serial, status, extraValue1, extraValue2, end_ip, modelName, defaultValue1, defaultValue2)

            Catch ex As Exception

                ' Same error block as in the other methods, which marks a failure while storing
                ' the readings.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - Erro Gravando Leituras")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add("")
            ' Same SNMP error block as above, with its own resource-defined message as the second
            ' entry.
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & ResourceStrings.GetString(82376815))
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & end_ip)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Obtem os dados da impressora e Grava na Base
    ''' </summary>
    Private Sub PollPrinterWeb(ByVal end_ip As String, ByVal comunidade As String, ByVal versao As String, ByVal debugMode As Boolean)

        ' Only four OIDs are requested here. The counters come from a Web_HP page whose address
        ' uses a different resource suffix than in PollPrinterDetailed3.
        Try

            'SNMP community name
            Dim community As New OctetString(comunidade)

            ' Define agent parameters class
            Dim aparam As New AgentParameters(community)

            ' The first default comes from a different resource entry than in the other two
            ' methods. The second is the same.
            Dim defaultValue1 As String = ResourceStrings.GetString(82439336)
            Dim defaultValue2 As String = ResourceStrings.GetString(82439333)

            ' Construct the SNMP request object
            Dim packet

            Dim objetotemp As String = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")

            _reportLines.Clear()

            Select Case versao.ToUpper.Trim
                Case "SNMPV1"
                    aparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "SNMPV2"
                    aparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "SNMPV3"
                    aparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim agentIp As IpAddress = New IpAddress(end_ip)
            ' Construct target
            Dim target As UdpTarget = New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            'device
            pdu.VbList.Add("1.3.6.1.2.1.1.1.0")

            'model name
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")

            'serial number
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")

            ' This fourth OID is the status code read as VbList(3). No hex-decoded values are
            ' requested in this method.
            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            Try
                packet = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try

            ' The first word of the device description is again used as the manufacturer argument
            ' of both writes.
            Dim modeloFull As String = packet.Pdu.VbList(0).Value.ToString()
            Dim modeloArray() As String = modeloFull.Split(" ")

            Dim modelName As String = packet.Pdu.VbList(1).Value.ToString()
            Dim serial As String = packet.Pdu.VbList(2).Value.ToString()

            Dim status As String = String.Empty
            Dim statusCode As String = packet.Pdu.VbList(3).Value.ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            ' This page is read at different fixed positions (3, 6, 16, 17 and 23), so it must
            ' yield at least 24 lines.
            Dim hdrsplited() As String = Web_HP(ResourceStrings.GetString(82381403) + end_ip + ResourceStrings.GetString(82376730)).Split(vbCr)

            Dim hpModel As String = hdrsplited(3).Trim
            Dim hpcontpagesa3 As String = hdrsplited(17).Trim
            Dim hpcontpagesa4 As String = hdrsplited(16).Trim
            Dim hpInfo As String = hdrsplited(6).Trim
            Dim hpcontpagestotal As Integer = CInt(hdrsplited(23).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(";", String.Empty))

            ' Only the total counter gets a report line here. The a3 and a4 values go only to
            ' SaveInventoryReport.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + objetotemp + ";" + hpModel + ResourceStrings.GetString(82436922) + CStr(hpcontpagestotal))

            Try

                ' Same order as the other methods: the XML write runs before the database save,
                ' and a failure in either call is caught below.
                WriteXMLData(end_ip, comunidade, versao, modeloArray(0), modeloFull, hpModel, objetotemp)

                'Grava Base
                SaveInventoryReport(_deviceName, _deviceSerial, objetotemp, modeloArray(0), modeloFull, hpModel, hpInfo, serial, status, hpcontpagesa3, hpcontpagesa4, end_ip, modelName, defaultValue1, defaultValue2)

            Catch ex As Exception

                ' The storage failure is logged with two timestamped entries between blank ones
                ' before GravaLogError is called.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - Erro Gravando Leituras")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add("")
            ' SNMP failures for this method are logged with their own resource-defined message,
            ' followed by the IP address and the exception text.
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & end_ip)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try

    End Sub

End Class
