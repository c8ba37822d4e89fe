' Polls one device over SNMP with a single Get request of nineteen variable bindings, and turns
' the reply into report lines, supply records, alerts and an inventory entry. QuerySnmpStatus
' empties the shared _reportLines and _detailLines lists, builds and sends the request through a
' UdpTarget, and then reads each reply value by its position using late-bound calls. Positions 0
' to 10 supply the device identity, status and counters. Positions 11 to 18 supply four supply
' readings that go to SaveSupplyLevel, and the poll ends in WriteXMLData and SaveInventoryReport.
' Three separate catch blocks append to _errorLog and call GravaLogError, so a failure in the
' supply section still lets the alert, XML and inventory steps run.
Imports SnmpSharpNet
Imports System.Net
Imports TorneRo.Resources.Library
Partial Public Class GetData

#Region "DECLARAÇÕES"

#End Region

    'DECLARAÇÕES
#Region "PROCEDIMENTOS"

    ''' <summary>
    ''' The address is parsed as an IP address, version chooses the SNMP packet type, and community
    ''' becomes the agent's community string. Only SnmpException is caught at this level. Other
    ''' exceptions raised outside the two inner Try blocks reach the caller, for example a CInt
    ''' failure on positions 8 to 10.
    ''' </summary>
    Private Sub QuerySnmpStatus(address As String, community As String, version As String, flag As Boolean)
        Try
            Dim packet As Object
            Dim request As Pdu
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            ' readDate and readTime come from two separate reads of DateTime.Now, each formatted
            ' with its own resource pattern. readDate goes into the text lines, the XML call and
            ' the inventory report, while readTime is passed only to SaveSupplyLevel.
            Dim readDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim readTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim statusText As String
            ' Both lists are class-level and are emptied on every call, so afterwards they hold
            ' only this device's lines, or fewer if a step failed part way.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is trimmed and upper-cased before it is compared, so the resource
            ' values it is matched against must be in that form. Each case sets
            ' agentParams.Version and the packet type together.
            Select Case version.ToUpper.Trim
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
            ' The parsed address is converted to System.Net.IPAddress for UdpTarget. The other
            ' arguments are the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim ipAddr As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(address)
            Dim target As UdpTarget = New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
            ' A single Get PDU carries all nineteen identifiers, and the reply's bindings are read
            ' back by position. The order of these Add calls therefore defines what indexes 0 to
            ' 18 mean below, and inserting or moving an entry shifts every later index.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82331539))
            request.VbList.Add(ResourceStrings.GetString(82336500))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82335991))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82398855))
            Try
                ' The reply replaces the packet object built in the Select. The Finally closes the
                ' target whether Request returns or throws, and an SnmpException raised here goes
                ' to the outer catch.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Because packet is typed Object, each value is reached through three chained
            ' CallByName reads whose member names come from resources. The binding index is passed
            ' to the middle read, so this line reads index 0.
            Dim value0 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim kind As String = ResourceStrings.GetString(82433320)
            Dim value1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty

            Dim statusCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Index 3 is compared with five resource codes, and each code maps to its own text.
            ' Any other value leaves statusText as the empty string assigned above, and it reaches
            ' SaveInventoryReport that way.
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

            Dim deviceId As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For indexes 6 and 7, a resource-defined substring is removed before HexToString
            ' converts the text.
            Dim hexText6 As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText7 As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt needs numeric text at indexes 8, 9 and 10. A non-numeric reply throws outside
            ' any inner Try and, because it is not an SnmpException, leaves the method.
            Dim count1 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count2 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count3 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Each report line starts with name, serial, readDate and deviceId joined by the same
            ' separator resource. A per-line label resource and one counter follow. The fourth
            ' line adds count3 and count2, so count2 = 100 and count3 = 250 give 350.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(count1))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(count2))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(count3))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443833) & CStr(count3 + count2))

            ' Four blocks follow. Each reads a text at one index and a number at the next (11/12,
            ' 13/14, 15/16, 17/18) and tags them with the black, cyan, magenta or yellow name from
            ' _dh. If one block throws, the later blocks are skipped, but detail lines already
            ' added and levels already saved remain. Execution then continues at the alerts.
            Try
                Dim supplyText As String = String.Empty
                Dim docSerial As String = CStr(Me._dh.Spl_Serial_Doc)
                Dim supplyType As String = String.Empty
                Dim cartridge As String = Me._dh.Ink_Cartridge
                Dim supplyValue As Integer = 0
                Dim colorName As String = String.Empty

                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = Me._dh.Color_Black
                supplyType = ResourceStrings.GetString(82392178)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(count1) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & cartridge & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & colorName)
                ' The black block passes count1 to SaveSupplyLevel, while the cyan, magenta and
                ' yellow blocks pass count3. Every detail line, however, shows count1.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, readTime, value0, kind, deviceId, cartridge, colorName, supplyText, count1, docSerial, supplyValue)

                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = Me._dh.Color_Cyan
                supplyType = ResourceStrings.GetString(82392178)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(count1) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & cartridge & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, readTime, value0, kind, deviceId, cartridge, colorName, supplyText, count3, docSerial, supplyValue)

                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = Me._dh.Color_Magenta
                supplyType = ResourceStrings.GetString(82392178)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(count1) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & cartridge & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, readTime, value0, kind, deviceId, cartridge, colorName, supplyText, count3, docSerial, supplyValue)

                supplyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyValue = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = Me._dh.Color_Yellow
                supplyType = ResourceStrings.GetString(82392178)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(count1) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & cartridge & ResourceStrings.GetString(82438990) & CStr(supplyValue) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, readTime, value0, kind, deviceId, cartridge, colorName, supplyText, count3, docSerial, supplyValue)
            Catch ex As Exception
                ' All three catch blocks log the same way: a separator line, a timestamped
                ' message, the timestamped address, the timestamped exception text and a closing
                ' separator, followed by a call to GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are fetched with the same address, community and version. The
            ' events call also receives this poll's deviceId, name, serial and count1. Both calls
            ' run after a supply-section failure but not after an SnmpException.
            Alertas = Me.GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceId, _deviceName, _deviceSerial, count1)
            ' XML writing and status saving share one Try. If WriteXMLData throws,
            ' SaveInventoryReport is not reached for this poll.
            Try
                Me.WriteXMLData(address, community, version, kind, value0, deviceId, readDate)
                ' The arguments draw on reply indexes 0, 1, 2, 5, 6 and 7 plus the mapped status
                ' text. extraField1 and extraField2 are the fixed resource strings read at the
                ' start.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, readDate, kind, value0, deviceId, value5, value2, statusText, hexText6, hexText7, address, value1, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This block is reached only for an SnmpException raised anywhere in the outer Try,
            ' including by Request. Every step after the failing one is skipped, so the report and
            ' detail lists may stay empty from the earlier Clear.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
