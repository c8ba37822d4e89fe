' Polls one printer over SNMP with a single Get request for 25 values, then turns the reply into
' counter lines, per-colour supply records, alert data and an inventory record. The version name
' sets the SNMP version on the agent parameters. The reply is then read by position, each value
' fetched through a late-bound member chain on the returned packet, which is why strict typing is
' off. Results go into the shared _reportLines and _detailLines lists, which are cleared at the
' start of each call. Failures inside the counter, supply and save stages are logged to _errorLog,
' GravaLogError is called, and the later stages still run.
Option Strict Off
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Results are not returned. They land in shared fields and lists and in the SaveSupplyLevel,
    ''' WriteXMLData and SaveInventoryReport calls. hostAddress is handed to IpAddress and
    ''' CommunityRO becomes the community octet string. Only an SnmpException is caught at this
    ''' level; any other exception raised outside the inner Try blocks leaves the method.
    ''' </summary>
    Private Sub QueryDevice12(ByVal hostAddress As String, ByVal CommunityRO As String, ByVal versionName As String, ByVal fullScan As Boolean)

        ' The outer Try spans the whole poll, so an SnmpException from any step ends the poll at
        ' that point and goes to the log block at the bottom.
        Try

            ' Declared as Object so members of whichever packet type Request returns can be
            ' reached through CallByName, which needs late binding under Option Strict Off.
            Dim newPacket As Object
            Dim Serial As String
            Dim requestPdu As Pdu
            Dim supplyLevel As Integer
            Dim supplyDescription As String
            Dim supplyInfo As String
            Dim supplyKind As String
            Dim supplyColor As String
            ' Both timestamps come from separate DateTime.Now reads, so they can differ by a tick.
            ' datahora tags every report and detail line, while start_millis is only handed to
            ' SaveSupplyLevel.
            Dim datahora As String
            ' This holds the value at reply index 10. It is reset to 0 just before the counter
            ' block, and the cyan, magenta and yellow supply records report it in place of
            ' lifeCount.
            Dim ActualMessages As Integer
            Dim supplyNote As String
            Dim versao As String
            Dim modelo_host As String
            Dim start_millis As String
            Dim name_oid As String
            ' This holds the value at reply index 8, converted with CInt. It goes on the first
            ' report line, on the black supply record and into the device-event lookup.
            Dim lifeCount As Integer
            Dim Status As String
            Dim deviceParameters As AgentParameters
            Dim versionKey As String

            ' The read community string is wrapped as an octet string because AgentParameters
            ' takes its community in that form.
            Dim pPrivacy As New OctetString(CommunityRO)
            deviceParameters = New AgentParameters(pPrivacy)

            ' Both texts pass unchanged to SaveInventoryReport.
            Dim fixedText1 As String = ResourceStrings.GetString(82443000)
            Dim fixedText2 As String = ResourceStrings.GetString(82437233)

            ' The same resource format string is reused for every _errorLog timestamp below, so
            ' log and report times share one layout.
            datahora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            start_millis = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are instance state shared with other members. Clearing them here means
            ' each call holds only this device's lines, and anything left from a previous poll is
            ' dropped.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match tolerant of case and spacing; for example "
            ' abc " is compared as "ABC".
            versionKey = versionName.ToUpper.Trim
            ' If no case matches, deviceParameters keeps its default version and newPacket stays
            ' Nothing until Request assigns it. The packet made in each case is replaced by the
            ' Request result anyway, so the lasting effect of this Select is the Version it sets.
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    deviceParameters.Version = SnmpVersion.Ver1 'specify our version as version 1
                    newPacket = New SnmpV1Packet() 'define our packet to version 1 packet
                Case ResourceStrings.GetString(82414568)
                    deviceParameters.Version = SnmpVersion.Ver2 'specify our version as version 2
                    newPacket = New SnmpV2Packet() 'define our packet to version 2 packet
                Case ResourceStrings.GetString(82414564)
                    deviceParameters.Version = SnmpVersion.Ver3 'specify our version as version 3
                    newPacket = New SnmpV3Packet() 'define our packet to version 3 packet
            End Select

            ' IpAddress parses hostAddress, so the host has to be given in a form that class
            ' accepts.
            Dim agentIP As New IpAddress(hostAddress)
            ' The UdpTarget arguments are the standard SNMP agent port 161, a 2000 ms timeout and
            ' 1 retry, so an unreachable host costs a few seconds before Request gives up.
            Dim agent As New UdpTarget(agentIP, 161, 2000, 1)

            ' Pdu class used for all requests
            requestPdu = New Pdu(PduType.Get)

            ' Add Oids to the Pdu object
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of these Add calls is a contract. The reply is read back purely by index 0
            ' to 24 in this same order, so inserting, removing or moving an OID shifts every later
            ' index read below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352634))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352596))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352505))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352467))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353042))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353005))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398882))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352964))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353286))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352429))

            Try
                ' One round trip fetches all 25 values at once. Every later read depends on this
                ' reply, so if it fails nothing after it runs.
                newPacket = agent.Request(requestPdu, deviceParameters)
            Finally
                ' Close runs in Finally so the UDP socket is released even when Request throws.
                ' The exception still reaches the outer SnmpException handler.
                agent.Close()
            End Try

            ' Every value read below uses the same three-step late-bound chain on the packet, with
            ' the middle step indexed by the reply position. Here index 0 is read as versao.
            versao = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' This is a fixed resource text, not a value read from the device, so every device
            ' polled through this method reports the same modelo_host.
            modelo_host = ResourceStrings.GetString(82433409)
            ' Reply indices 1 and 2 are kept as text and only passed on to SaveInventoryReport.
            Dim descricao As String = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim codigo_host As String = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' This starts empty, so a Status that matches no case reaches SaveInventoryReport as
            ' an empty string. Select Case on strings compares exactly under the default
            ' Option Compare Binary.
            name_oid = String.Empty
            ' Reply index 3 is matched exactly against five resource texts to choose name_oid.
            Status = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case Status
                Case ResourceStrings.GetString(82437027)
                    name_oid = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    name_oid = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    name_oid = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    name_oid = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    name_oid = ResourceStrings.GetString(82436943)
            End Select

            ' Serial comes from reply index 4 and is joined into every report and detail line and
            ' every supply record, so it acts as the key that ties them to this device.
            Serial = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' This is kept as raw text and passed to SaveInventoryReport unconverted, so a
            ' non-numeric value here does not throw.
            Dim counterText As String = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' HEX TO STRING
            Dim decodedText1 As String = HexToString(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This CInt sits outside any inner Try. A reply value at index 8 that is not numeric
            ' throws a conversion exception that the outer SnmpException handler does not catch,
            ' so the whole poll ends here.
            lifeCount = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The reset matters because the counter block can fail before index 10 is read;
            ' ActualMessages then stays 0 and the colour supply records carry 0.
            ActualMessages = 0

            ' Every report line has the same layout: _deviceName, _deviceSerial, datahora and
            ' Serial joined by one shared separator, then a label text and the number. This first
            ' line is added before the Try, so it is present even if the counters below fail.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CStr(lifeCount))

            ' Each counter is converted and added in turn. An exception at any step keeps the
            ' lines already added and skips the rest. For example, a bad value at index 12 leaves
            ' three counter lines after the first one and no jam, alert or general lines.
            Try
                Dim cls_fusion As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82443894) + CStr(cls_fusion))

                ' This is the only counter in this block kept beyond it; the colour supply records
                ' below reuse its value.
                ActualMessages = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82443870) + CStr(ActualMessages))

                Dim _out_function As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CStr(_out_function))

                Dim jam_status As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + CStr(jam_status))

                Dim eng_alert As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82380239) + CStr(eng_alert))

                Dim paper_alert As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82390642) + CStr(paper_alert))

                ' The general count is the sum of reply indices 23 and 24. If the Integer sum
                ' overflows, VB raises an OverflowException, and the Catch below logs it without
                ' adding this line.
                Dim general_life_count As Integer = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + CStr(general_life_count))

            Catch ex As Exception
                ' Each log block writes a separator line, a stage message, the host and the
                ' exception message, each stamped with the current time, then another separator.
                ' It then calls GravaLogError, so the log entry for this stage is written before
                ' the poll goes on.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The four colours read reply pairs in sequence: a description then a level, at 15/16,
            ' 17/18, 19/20 and 21/22. They share one Try, so a failure in one colour skips every
            ' colour after it, while the colours already saved remain.
            Try
                ' Black
                supplyDescription = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyInfo = String.Empty
                supplyNote = String.Empty
                ' Kind and colour come from the _dh member, so the labels stored with each supply
                ' record are not fixed in this file.
                supplyKind = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                ' A level is recorded when it is positive or exactly -100; the two checks cannot
                ' both be true. For example, 37 and -100 are saved, while 0 and -2 produce no
                ' record or detail line.
                If supplyLevel > 0 Then
                    ' Black passes lifeCount as the count argument, whereas the other three
                    ' colours pass ActualMessages.
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, lifeCount, supplyInfo, supplyLevel)
                    ' Each detail line carries device name, device serial, datahora, Serial, the
                    ' count, description, info, note, kind, level and colour, joined by the same
                    ' separator as the report lines. info and note are always empty here.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(lifeCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                ' This -100 branch repeats the positive branch exactly, so both cases end up with
                ' identical records.
                If supplyLevel.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, lifeCount, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(lifeCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                ' Cyan
                supplyDescription = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyInfo = String.Empty
                supplyNote = String.Empty
                supplyKind = _dh.Toner
                ' A non-numeric level here throws in CInt, which skips cyan, magenta and yellow.
                supplyLevel = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                If supplyLevel > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                If supplyLevel.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                ' Magenta
                supplyDescription = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyInfo = String.Empty
                supplyNote = String.Empty
                supplyKind = _dh.Toner
                ' The same positive-or-minus-100 rule applies to magenta at reply index 20.
                supplyLevel = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                If supplyLevel > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                If supplyLevel.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                ' Yellow
                supplyDescription = CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyInfo = String.Empty
                supplyNote = String.Empty
                supplyKind = _dh.Toner
                ' Yellow uses the last supply pair, reply index 22; indices 23 and 24 belong to
                ' the general count above.
                supplyLevel = CInt(CallByName(CallByName(CallByName(newPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                If supplyLevel > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

                If supplyLevel.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, start_millis, versao, modelo_host, Serial, supplyKind, supplyColor, supplyDescription, ActualMessages, supplyInfo, supplyLevel)
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahora + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(ActualMessages) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyKind + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                End If

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The message text differs from the counter block's, which lets log readers tell a
                ' supply-stage failure from a counter-stage one.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350168))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            '--------------------------'
            Alertas = GetDeviceAlerts(hostAddress, CommunityRO, versionName)
            '--------------------------'
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, CommunityRO, versionName, Serial, _deviceName, _deviceSerial, lifeCount)
            '--------------------------'

            Try
                ' Both calls share one Try. If WriteXMLData throws, SaveInventoryReport is
                ' skipped for this poll.
                WriteXMLData(hostAddress, CommunityRO, versionName, modelo_host, versao, Serial, datahora)
                ' Most values passed here were read before the inner Try blocks, so they are set
                ' even when the counter or supply stages failed. The exceptions are counterText,
                ' codigo_host, name_oid and the decoded hex texts, which are only as complete as
                ' the early reads above.
                SaveInventoryReport(_deviceName, _deviceSerial, datahora, modelo_host, versao, Serial, counterText, codigo_host, name_oid, decodedText1, decodedText2, hostAddress, descricao, fixedText1, fixedText2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This block logs no host address, unlike the other three log blocks, so a failure
                ' here is tied to the device only through the lines around it.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' Only an SnmpException lands here, for example from Request; it cuts the poll short.
            ' The counter and supply lists may then be empty or partly filled, and no alert, event
            ' or inventory call runs for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' GravaLogError runs once per failed stage, so a poll with several failures calls it
            ' several times.
            GravaLogError()

        End Try

    End Sub

End Class
