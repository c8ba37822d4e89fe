' Polls one printer over SNMP with a single Get request, then turns the reply into report rows,
' per-colour supply rows, saved supply levels, alert and event lists, XML output and an inventory
' record. The response is read by position. Its values are formatted into lines held in the shared
' _reportLines and _detailLines lists, and the same values feed SaveSupplyLevel, WriteXMLData and
' SaveInventoryReport. Failures go to the shared _errorLog in framed blocks, followed by a call to
' GravaLogError. The method relies on fields of the partial class set elsewhere, such as
' _deviceName, _deviceSerial, _dh and _deviceEvents.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library.Classes.Events
Imports TorneRo.Resources.Library.Classes.Models

Partial Public Class GetData


    ''' <summary>
    ''' Sends one SNMP Get to ipAddress using community and snmpVersion, fills the class's report
    ''' and detail lists from the reply, and then hands the data on to the save, alert and export
    ''' methods. Only SnmpException is caught at this level. Any other exception raised outside the
    ''' two inner Try blocks, such as a failed CInt on a counter, leaves the method and reaches the
    ''' caller.
    ''' </summary>
    Private Sub PollDevice15(ByVal ipAddress As String, _
                          ByVal community As String, _
                          ByVal snmpVersion As String, _
                          ByVal flag As Boolean)
        Try
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim deviceModel As String
            Dim supplyValue As String
            Dim supplyCapacity As Int32
            Dim timestamp As String
            Dim serialDoc As String
            Dim supplyExtra As String
            Dim supplyColor As String
            Dim counterTotal As Int32
            Dim sysDescription As String
            Dim fixedText As String
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim hourStamp As String
            Dim counterColor As Int32
            Dim supplyType As String
            Dim versionKey As String


            ' The community string is wrapped in an OctetString for the AgentParameters
            ' constructor; the protocol version is set on agentParams further down.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' extraText1 and extraText2 are used only by SaveInventoryReport at the end of the
            ' method.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)


            ' Two stamps of the current time in different formats. timestamp goes into every
            ' report and detail line and into the XML and inventory calls, while hourStamp is
            ' passed only to SaveSupplyLevel.
            timestamp = Format(Date.Now(), ResourceStrings.GetString(82439080))
            hourStamp = Format(Date.Now(), ResourceStrings.GetString(82413824))

            ' Both lists are emptied so they hold only this poll's rows; if a later step fails,
            ' the rows added before it stay in them. _errorLog is not cleared here and only grows.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming makes the match ignore letter case and surrounding spaces.
            ' A key that matches none of the three cases assigns nothing, leaving
            ' agentParams.Version as its constructor set it.
            versionKey = snmpVersion.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2

                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3

                    packet = New SnmpV3Packet()
            End Select

            Dim targetAddress As New IpAddress(ipAddress)
            ' The arguments are peer, port 161, a 2000 ms timeout and one retry. The IpAddress is
            ' converted to System.Net.IPAddress because that UdpTarget overload expects it.
            Dim target As UdpTarget = New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU carries all 19 entries below, so a single round trip returns every value
            ' the method reads. The reply is later read at positions 0 to 18, as many as there are
            ' entries here, so adding, removing or reordering an entry shifts every later read.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331496))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' Request waits for a reply or until the timeout and retry run out. Finally closes
                ' the target on both paths, and an SnmpException from here goes straight to the
                ' outer handler.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each CallByName chain reads, by late binding, a member of packet, then the element
            ' at the given index of a member of that, then a value member of that element, and
            ' turns it into a string. Only the index changes between reads, and late binding lets
            ' the same code work whichever packet class Request returned.
            sysDescription = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            fixedText = ResourceStrings.GetString(82433320)
            Dim infoValue1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim infoValue2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            statusText = String.Empty
            ' statusCode is compared with five resource strings, and each match picks a display
            ' text. A code outside them leaves statusText empty, and the empty text is still
            ' passed on to SaveInventoryReport.
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()


            Select Case statusCode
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

            deviceModel = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim infoValue5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 6 and 7 have every occurrence of one resource string removed before
            ' HexToString converts them.
            Dim hexText6 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText7 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8, 9 and 10 are counters converted with CInt. A non-numeric value throws
            ' InvalidCastException, and a value above 2,147,483,647 throws OverflowException; the
            ' outer SnmpException handler catches neither.
            counterTotal = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counterMono As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            counterColor = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The three report rows share the prefix name, serial, timestamp and model, joined by
            ' one separator string. They differ only in the label string and the counter: total,
            ' then mono, then colour.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(counterTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(counterMono))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(counterColor))
            ' The supply section has its own handler, so a bad supply value is logged without
            ' losing the report rows already added. A failure at one colour skips the colours
            ' after it, while rows and saves for the earlier colours remain.
            Try
                ' serialDoc and supplyType come from _dh and are the same for all four colours;
                ' supplyExtra stays empty in every row.
                supplyValue = String.Empty
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyExtra = String.Empty
                supplyType = _dh.Ink_Cartridge
                supplyCapacity = 0
                supplyColor = String.Empty

                ' Each colour reads a level from one position and a capacity from the next: black
                ' 11 and 12, cyan 13 and 14, magenta 15 and 16, yellow 17 and 18.
                supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyCapacity = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Black
                supplyExtra = String.Empty
                ' The detail row has eleven fields joined by the same separator: name, serial,
                ' timestamp, model, counterTotal, level, serialDoc, supplyExtra, supplyType,
                ' capacity and colour. Every colour's row uses counterTotal.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(counterTotal) & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyCapacity) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Black is saved with counterTotal, while the cyan, magenta and yellow calls below
                ' pass counterColor. For those three, the counter saved here differs from the one
                ' in their detail rows.
                SaveSupplyLevel(_deviceName, _deviceSerial, hourStamp, sysDescription, fixedText, deviceModel, _dh.Ink_Cartridge, _dh.Color_Black, supplyValue, counterTotal, serialDoc, supplyCapacity)

                supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyCapacity = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Cyan, magenta and yellow repeat the black steps with their own positions and
                ' their own colour value from _dh.
                supplyColor = _dh.Color_Cyan
                supplyExtra = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(counterTotal) & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyCapacity) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hourStamp, sysDescription, fixedText, deviceModel, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyValue, counterColor, serialDoc, supplyCapacity)

                supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyCapacity = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Magenta
                supplyExtra = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(counterTotal) & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyCapacity) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hourStamp, sysDescription, fixedText, deviceModel, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyValue, counterColor, serialDoc, supplyCapacity)

                supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyCapacity = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Yellow
                supplyExtra = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(counterTotal) & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyCapacity) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hourStamp, sysDescription, fixedText, deviceModel, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyValue, counterColor, serialDoc, supplyCapacity)
            Catch ex As Exception
                ' Each failure is logged as a block opened and closed by the same separator
                ' resource string. Inside are a message line, the IP address and ex.Message, each
                ' prefixed by the current time in the timestamp format, and GravaLogError is
                ' called afterwards. Because the handler only logs, the method carries on to
                ' alerts and export.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched after the supply section whatever its outcome; Eventos
            ' also receives the model, name, serial and counterTotal read above. Exceptions other
            ' than SnmpException from these two calls leave the method.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceModel, _deviceName, _deviceSerial, counterTotal)
            Try
                ' WriteXMLData and SaveInventoryReport share one handler, so a failure in the XML
                ' step skips the inventory report.
                WriteXMLData(ipAddress, community, snmpVersion, fixedText, sysDescription, deviceModel, timestamp)
                ' The inventory call gathers the identifying values read earlier, including
                ' statusText, the two hex-decoded texts and the two extra resource strings fetched
                ' at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, fixedText, sysDescription, deviceModel, infoValue5, infoValue2, statusText, hexText6, hexText7, ipAddress, infoValue1, extraText1, extraText2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
