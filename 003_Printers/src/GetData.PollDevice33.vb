' Polls one printer over SNMP and turns its answers into report lines, XML output, alert lists and
' an inventory record. PollDevice33 sends one Get request for ten values, then makes four
' single-value reads through QueryValueInt. It reads the reply strictly by position, so the order
' in which OIDs are added must match the indexes read back. It clears the shared _reportLines and
' _detailLines collections and prefixes each report line with the shared _deviceName and
' _deviceSerial, so the caller must set those first. Save failures go to _errorLog and
' GravaLogError, while SNMP failures go only to the trace log.
Imports System.Data.OleDb
Imports System.Net.Sockets
Imports System.Text

Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "VarClass"

#End Region

    Private Sub PollDevice33(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        ' Writes a trace entry when polling starts, before any network traffic, so a poll that
        ' later fails still leaves a trace.
        _logger.TraceLog(ResourceStrings.GetString(82426600), ResourceStrings.GetString(82339252))

        Try
            Dim response As Object

            Dim communityString As OctetString
            communityString = New OctetString(community)
            Dim agentParams As AgentParameters
            ' The community string is the only credential passed to the agent; the version is set
            ' on these same parameters below.
            agentParams = New AgentParameters(communityString)

            Dim serialNum As String = ResourceStrings.GetString(82443000)
            Dim macaddress As String = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, so every report line, XML call and inventory record
            ' from this poll carries the same time.
            Dim dateTime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Lines left from the previously polled device are discarded here; if the SNMP request
            ' later fails, _reportLines stays empty for this device.
            _reportLines.Clear()
            _detailLines.Clear()


            ' The version text is upper-cased and trimmed before matching. If no case matches,
            ' agentParams keeps the version it was built with. The packet stored in response is
            ' replaced by the result of target.Request, so it only matters until the request
            ' returns.
            Select Case versionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim sASNAddress As IpAddress
            sASNAddress = New IpAddress(hostAddress)

            Dim target As UdpTarget
            ' Targets the standard SNMP port 161 with a 2000 ms timeout and one retry, so an
            ' unreachable host costs roughly a few seconds.
            target = New UdpTarget(CType(sASNAddress, System.Net.IPAddress), 161, 2000, 1)

            Dim requestPdu As Pdu
            requestPdu = New Pdu(PduType.Get)
            ' The ten OIDs are added in a fixed order, and the reply is read by index 0 to 9 in
            ' that same order. Inserting or reordering an OID shifts every index used below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335412))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340765))
            requestPdu.VbList.Add(ResourceStrings.GetString(82341743))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340719))
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' response is typed Object, so these Pdu and VbList accesses are late-bound and
            ' checked only at run time.
            Dim nametoner As String = response.Pdu.VbList(0).Value.ToString
            Dim numeroSerie As String = ResourceStrings.GetString(82335435)
            Dim modelo As String = response.Pdu.VbList(1).Value.ToString
            Dim revisao As String = response.Pdu.VbList(2).Value.ToString
            Dim stringEstadoImpressora As String = String.Empty
            Dim estadoImpressora As String = response.Pdu.VbList(3).Value.ToString
            ' Maps the raw status value at index 3 to display text. Any value not listed leaves
            ' stringEstadoImpressora as String.Empty.
            Select Case estadoImpressora
                Case ResourceStrings.GetString(82437027)
                    stringEstadoImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stringEstadoImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stringEstadoImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stringEstadoImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stringEstadoImpressora = ResourceStrings.GetString(82436943)
            End Select

            Dim estado As String = response.Pdu.VbList(4).Value.ToString
            Dim campoExtra As String = response.Pdu.VbList(9).Value.ToString
            ' Indexes 5 and 6 arrive as hex text. A separator string is stripped out, and
            ' HexToString then decodes what is left.
            Dim AdministradoremServico As String = HexToString(response.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim LocalizacaoUnidade As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Adds the two counters at indexes 7 and 8; for example, 1200 and 300 give 1500. CInt
            ' throws on non-numeric text, and the outer handler does not catch that exception, so
            ' it reaches the caller.
            Dim numerolaserprint_IIcolor As Integer = CInt(response.Pdu.VbList(7).Value.ToString) + CInt(response.Pdu.VbList(8).Value.ToString)
            Dim taxa1 As Integer = CInt(response.Pdu.VbList(7).Value.ToString)
            Dim taxa2 As Integer = CInt(response.Pdu.VbList(8).Value.ToString)

            ' Each QueryValueInt call is a separate SNMP request. The two black values are summed
            ' into preto, and the two other-colour values are summed into color below.
            Dim queryvalueindexBk1 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82339429))
            Dim queryvalueindexBk2 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82339784))
            Dim preto As Integer = queryvalueindexBk1 + queryvalueindexBk2

            Dim queryvalueindexOtherColor1 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82344679))
            Dim queryvalueindexOtherColor2 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82335363))
            Dim color As Integer = queryvalueindexOtherColor1 + queryvalueindexOtherColor2

            ' Each report line has the form name, serial, time and estado joined by one separator,
            ' then a label and a number. The nine lines report the combined total, its two parts,
            ' the black total and its parts, then the colour total and its parts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82436922) & numerolaserprint_IIcolor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82443894) & taxa1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82443870) & taxa2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82380239) & preto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82380196) & queryvalueindexBk1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82380222) & queryvalueindexBk2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82379870) & color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82380147) & queryvalueindexOtherColor1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & estado & ResourceStrings.GetString(82380173) & queryvalueindexOtherColor2)

            ' This seven-argument WriteXMLData call passes the counters, while the call inside the
            ' Try passes strings. Overload resolution picks a different overload for each.
            WriteXMLData(hostAddress, community, versionName, nametoner, estado, numerolaserprint_IIcolor, taxa2)

            ' Alertas comes from this class's own alert read. Eventos comes from _deviceEvents,
            ' which also gets the state, the device identity and the combined counter.
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)

            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, estado, _deviceName, _deviceSerial, numerolaserprint_IIcolor)

            ' Only the XML write and history insert are guarded here, so InsertData and both alert
            ' reads have already run; if WriteXMLData fails, SaveInventoryReport is skipped.
            Try
                WriteXMLData(hostAddress, community, versionName, numeroSerie, nametoner, estado, dateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, dateTime, numeroSerie, nametoner, estado, campoExtra, revisao, stringEstadoImpressora, AdministradoremServico, LocalizacaoUnidade, hostAddress, modelo, serialNum, macaddress)
            Catch ex As Exception
                ' The error entry is framed by the same marker line at its start and end, with
                ' timestamped lines for the host and the exception message. GravaLogError is then
                ' called to write it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is handled here. The message is traced, and _reportLines keeps
            ' whatever had been added before the failure.
            _logger.TraceLog(ResourceStrings.GetString(82426600), ResourceStrings.GetString(82339216) & ex.Message)
        End Try

    End Sub


End Class
