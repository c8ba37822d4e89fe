' Polls one network device with a single SNMP Get request of fifteen values and turns the replies
' into text lines on the shared _reportLines and _detailLines collections. Control moves in
' stages: choose the protocol version, send the request, read values by position, derive status
' and counter lines, fetch six pages through Web_Request, collect alerts and events, then pass
' values to WriteXMLData and SaveInventoryReport. Most later stages have their own Try, so a
' failure there is written to _errorLog and flushed by GravaLogError while the next stage still
' runs. The outer handler catches only SnmpException.
Imports System.Net
Imports System.Runtime.CompilerServices
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Text
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Data.SqlClient

Partial Public Class GetData


#Region "Coleta de dados via SNMP"
    Private Sub PollDevice118(ByVal address As String, ByVal communityName As String, ByVal versionName As String, ByVal flag As Boolean)
        Try

            ' The community string becomes the agent credentials, and the Select below adds the
            ' protocol version to the same parameters.
            Dim community As New OctetString(communityName)
            Dim agentParams As AgentParameters = New AgentParameters(community)
            Dim extraValue1 As String = ResourceStrings.GetString(82443000)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            ' The timestamp is taken once, so every report, detail and save from this poll carries
            ' the same time even if the network calls are slow.
            Dim timestamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            Dim packet As Object

            ' Only _reportLines is cleared, so it holds just this poll's lines; _detailLines and
            ' _errorLog are not cleared here and keep growing across calls.
            _reportLines.Clear()

            ' Upper-casing and trimming make case and surrounding spaces in versionName
            ' irrelevant. The packet built in each branch is replaced by the reply object from
            ' target.Request, so the lasting effect of this Select is the version set on
            ' agentParams. With no match, agentParams keeps its default version.
            Select Case versionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet

            End Select

            Dim ipAddr As New SnmpSharpNet.IpAddress(address)
            ' SnmpSharpNet's UdpTarget takes the address, port 161 (the standard SNMP agent port),
            ' a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
            ' Every variable binding goes into one Get PDU, so all fifteen values come back in one
            ' reply. The order of the Add calls fixes the positions read later: this one is
            ' position 0, the next three are 1 to 3.
            Dim pdu As New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            ' Positions 4 to 6; reordering or inserting an Add shifts every later index used
            ' below.
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))

            ' Positions 7 to 10.
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82370678))
            pdu.VbList.Add(ResourceStrings.GetString(82372839))
            pdu.VbList.Add(ResourceStrings.GetString(82372784))

            ' Positions 11 to 14; the last two are summed into the paper total further down.
            pdu.VbList.Add(ResourceStrings.GetString(82317044))
            pdu.VbList.Add(ResourceStrings.GetString(82316995))
            pdu.VbList.Add(ResourceStrings.GetString(82316958))
            pdu.VbList.Add(ResourceStrings.GetString(82316906))


            Try
                ' Finally closes the UDP target whether the request returns or throws, so the
                ' socket is released before the reply is read or the outer handler runs.
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try
            ' A late-bound chain reads the reply: a property of the packet, then an indexed member
            ' at position 0, then a property of that element, converted to text. The same pattern
            ' with other indexes reads every value below.
            Dim field0Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Only element 0 of this split is used, for the XML and inventory saves. Text with no
            ' space gives the whole string as element 0.
            Dim varSplit1 As String() = field0Text.Split(" "c)


            Dim field1Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim field2Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Stays empty when the position 3 value matches none of the five cases, and the
            ' inventory report then gets an empty status.
            Dim statusText As String = String.Empty


            Dim statusCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The position 3 value is compared as exact text, so a code with extra spaces or
            ' another format falls through to the empty status.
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

            Dim field6Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim field7Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Three substrings are removed from the position 5 value before HexToString converts
            ' it; position 4 is handled the same way on the next line.
            Dim field5Hex As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim field4Hex As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt on the position 8 value is outside any inner Try. A non-numeric reply raises
            ' InvalidCastException, which the outer SnmpException handler does not catch, so it
            ' leaves this method.
            Dim Alert As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Every report line starts with device name, serial, timestamp and the position 6
            ' value joined by the same separator, then a label string and the number.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82436922) & Alert)

            ' Positions 9 to 14 are read here. A failure partway stops the remaining lines in this
            ' block, but lines already added stay in _reportLines.
            Try
                Dim Alert0 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82443894) & Alert0)

                Dim Alert1 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82443870) & Alert1)

                Dim Alert2 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82407848) & Alert2)

                Dim Alert3 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82407824) & Alert3)

                ' Difference of positions 9 and 11; for example 500 and 120 give 380. The next
                ' difference pairs positions 10 and 12 the same way.
                Dim toner0 As Integer = Alert0 - Alert2
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82407803) & toner0)

                Dim toner1 As Integer = Alert1 - Alert3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82407778) & toner1)

                ' Sum of positions 13 and 14; for example 1000 and 250 give 1250.
                Dim Pap As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82437485) & Pap)

            Catch ex As Exception
                ' Each error entry is framed by the same marker line, then gives a message, the
                ' device address and the exception text, each prefixed with the time.
                ' GravaLogError runs after each block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82316870))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Try
                ' Each line makes a separate Web_Request to the same URL built around the address,
                ' changing only the second argument. The result's member is then called late-bound
                ' with a carriage return and cast to a string array.
                Dim divPaper As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                Dim bandPaper As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                Dim bandToner As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                Dim corToner As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                Dim percToner As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                Dim status As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())

                ' Elements 1 to 4 of five of the arrays are combined position by position into
                ' four detail lines. Element 0 is skipped. An array with fewer than five elements
                ' raises IndexOutOfRangeException, which the handler below logs; detail lines
                ' added before that point remain.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82317286) & bandPaper(1) & ResourceStrings.GetString(82438990) & bandToner(1) & ResourceStrings.GetString(82438990) & corToner(1) & ResourceStrings.GetString(82438990) & percToner(1) & ResourceStrings.GetString(82438990) & status(1))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82317253) & bandPaper(2) & ResourceStrings.GetString(82438990) & bandToner(2) & ResourceStrings.GetString(82438990) & corToner(2) & ResourceStrings.GetString(82438990) & percToner(2) & ResourceStrings.GetString(82438990) & status(2))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82317219) & bandPaper(3) & ResourceStrings.GetString(82438990) & bandToner(3) & ResourceStrings.GetString(82438990) & corToner(3) & ResourceStrings.GetString(82438990) & percToner(3) & ResourceStrings.GetString(82438990) & status(3))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & field6Text & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82317196) & bandPaper(4) & ResourceStrings.GetString(82438990) & bandToner(4) & ResourceStrings.GetString(82438990) & corToner(4) & ResourceStrings.GetString(82438990) & percToner(4) & ResourceStrings.GetString(82438990) & status(4))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82317160))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' These calls run outside the inner Try blocks after the SNMP data is read. Eventos
            ' also receives the position 6 text, device name, serial and the position 8 value, so
            ' events are tied to this poll's readings.
            Alertas = Me.GetDeviceAlerts(address, communityName, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(address, communityName, versionName, field6Text, _deviceName, _deviceSerial, Alert)


            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error is logged.
                Me.WriteXMLData(address, communityName, versionName, varSplit1(0), field0Text, field6Text, timestamp)
                ' Arguments are passed by position, so their order must match
                ' SaveInventoryReport's parameter list: name, serial, timestamp, the split and raw
                ' position 0 values, positions 6, 7 and 2, the status text, the converted
                ' positions 4 and 5, the address, position 1 and the two extra resource values.
                Me.SaveInventoryReport(_deviceName, _deviceSerial, timestamp, varSplit1(0), field0Text, field6Text, field7Text, field2Text, statusText, field4Hex, field5Hex, address, field1Text, extraValue1, extraValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Reached when the SNMP library raises SnmpException, mainly from the request.
            ' _reportLines has already been cleared, so after a failed request it stays empty for
            ' this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82317086))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub
#End Region


End Class
