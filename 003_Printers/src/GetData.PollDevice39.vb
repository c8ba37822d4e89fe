' Polls one networked device with a single SNMP Get request and turns chosen response values into
' report lines and supply rows. It then hands these to saving, alert and XML routines shared by
' the partial class. Control runs in a fixed order: set up the agent from the version text, send
' 22 variable bindings, read the results by position, fill _reportLines, then _detailLines with
' four supplies, then fetch alerts and events, then write the XML and inventory report. Errors are
' appended to _errorLog and followed by a call to GravaLogError; two inner blocks keep work that
' was already done when a later step fails.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' host is parsed by IpAddress, community becomes the community string for the request, and
    ''' versionText chooses the SNMP version. Only SnmpException is caught at this level, so any
    ''' other exception raised outside the two inner Try blocks leaves the method to its caller.
    ''' </summary>
    Private Sub PollDevice39(ByVal host As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim response As Object
            Dim requestPdu As Pdu
            Dim value4 As String
            Dim timestamp As String
            Dim supplyDescription As String
            Dim supplyPart As String
            Dim supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            Dim value8 As Integer
            Dim supplyExtra As String
            Dim value0 As String
            Dim defaultText As String
            Dim statusText As String
            Dim value3 As String
            Dim agentParams As AgentParameters
            Dim dateText As String
            Dim versionKey As String
            ' The community text is wrapped as an OctetString because AgentParameters takes it in
            ' that form; the version is set on the same object below.
            Dim communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' These two texts are passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim fixedText1 As String = ResourceStrings.GetString(82443000)
            Dim fixedText2 As String = ResourceStrings.GetString(82437233)
            ' timestamp goes into every report line, detail line, the XML write and the inventory
            ' report, while dateText goes only to SaveSupplyLevel; the error log lines read the
            ' clock again on their own.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateText = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both class-level lists are emptied before anything is added, so rows from an earlier
            ' poll do not mix with this one.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Upper-casing and trimming mean that case and surrounding spaces in versionText do
            ' not affect which Case matches.
            versionKey = versionText.ToUpper.Trim
            ' Each branch sets the protocol version on the agent parameters and creates a packet
            ' of the matching type in response; that object is then replaced by whatever Request
            ' returns.
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim address As New IpAddress(host)
            ' UdpTarget is given port 161, a 2000 ms timeout and 1 retry.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            ' The bindings are read back below by their position in this list, from index 0 to 21.
            ' Inserting or removing an Add here shifts every later index and changes what each
            ' value and supply holds.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345200))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345044))
            requestPdu.VbList.Add(ResourceStrings.GetString(82341933))
            requestPdu.VbList.Add(ResourceStrings.GetString(82341894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82342111))
            requestPdu.VbList.Add(ResourceStrings.GetString(82342355))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))
            ' Request sends the PDU and waits for the reply; the Finally closes the target even
            ' when Request throws, and an SnmpException then goes to the outer handler.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' response is declared As Object, so its members are reached late-bound with
            ' CallByName: a property read, then an indexed read with the binding position (0
            ' here), then a property read, and the result is turned to text.
            value0 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            defaultText = ResourceStrings.GetString(82433345)
            ' Bindings 1 and 2 are kept as text and used only as arguments to SaveInventoryReport.
            Dim value1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty
            value3 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' value3 is compared with five resource strings, and each match picks its own status
            ' text; when nothing matches, statusText keeps the empty value it was given above.
            Select Case value3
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
            ' value4 is part of every report line and detail line and is passed to every save,
            ' alert and XML call below.
            value4 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Passed to SaveInventoryReport as a blank field.
            Dim emptyText As String = String.Empty
            ' Bindings 6 and 7 have a resource substring removed before HexToString converts the
            ' remaining text.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt needs numeric text. Text such as "abc" raises InvalidCastException, which is
            ' not an SnmpException, so the outer Catch does not handle it.
            value8 = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value9 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value10 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value11 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value12 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value13 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Each report line repeats the same prefix of device name, serial, timestamp and
            ' value4, joined by one separator string. It then adds a label string and one numeric
            ' or text value. The lines are added in the order 8, 9, 10, 12, 13, 11.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82436922) & value8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437538) & value9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437526) & value10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82390642) & value12)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82342316) & value13)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437485) & value11)

            ' Supplies are read as description and level pairs: (14,15), (16,17), (18,19) and
            ' (20,21). If one pair fails, the later supplies are skipped, but earlier ones stay in
            ' _detailLines and are already recorded. Alerts and saving still run afterwards.
            Try
                ' The first supply takes its description from binding 14 and its level from
                ' binding 15; part and extra are always empty here.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                ' The level must convert with CInt. If it fails, the exception skips this supply
                ' and all later ones, and goes to the Catch below.
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                ' A detail row has eleven fields in a fixed order (name, serial, timestamp,
                ' value4, value8, description, part, extra, type, level, colour), so anything that
                ' splits it depends on that order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & value8 & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Each supply is saved right after its detail row is added. If a later supply
                ' fails, the earlier rows and saves stay in place.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, value0, defaultText, value4, supplyType, supplyColor, supplyDescription, value8, supplyPart, supplyLevel)
                ' The second supply reads bindings 16 and 17, with its type taken from
                ' _dh.Drum_Photoconductor.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & value8 & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, value0, defaultText, value4, supplyType, supplyColor, supplyDescription, value8, supplyPart, supplyLevel)
                ' The third supply reads bindings 18 and 19, with its type taken from
                ' _dh.Developer.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Developer
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & value8 & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, value0, defaultText, value4, supplyType, supplyColor, supplyDescription, value8, supplyPart, supplyLevel)
                ' The fourth supply reads bindings 20 and 21. Unlike the first three, its colour
                ' comes from _dh.Color_Na rather than _dh.Color_Black.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Fuser
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & value8 & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, value0, defaultText, value4, supplyType, supplyColor, supplyDescription, value8, supplyPart, supplyLevel)
            Catch ex As Exception
                ' The entry is framed by a separator line, then has a message line, the host and
                ' ex.Message, each with a fresh timestamp, and ends with a separator;
                ' GravaLogError is called once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345235))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert calls run whether or not the supply block failed. Eventos gets value4,
            ' the device name, the serial and value8 in addition to the connection values.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, value4, _deviceName, _deviceSerial, value8)
            ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(host, community, versionText, defaultText, value0, value4, timestamp)
                ' In the call, emptyText fills one field with a blank, and the hex-decoded values
                ' go after the status text.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, defaultText, value0, value4, emptyText, value2, statusText, hexValue6, hexValue7, host, value1, fixedText1, fixedText2)
            Catch ex As Exception
                ' This entry has no host line, unlike the supply and SNMP entries, so only the
                ' message and ex.Message identify the failure.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' When Request itself fails this way, _reportLines and _detailLines stay empty because
            ' they were cleared before the request was sent.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
