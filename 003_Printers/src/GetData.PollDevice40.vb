' Polls one printer over SNMP with a single Get request and turns the reply into report text,
' stored supply levels and an inventory record. PollDevice40 builds the request from resource
' strings and reads each reply entry by its position. It fills the shared _reportLines and
' _detailLines lists, which it clears first, and sends supply levels through SaveSupplyLevel one
' colour at a time. It then fetches alerts and events and calls WriteXMLData and
' SaveInventoryReport. Failures go to _errorLog and are flushed with GravaLogError, and the device
' name and serial come from the _deviceName and _deviceSerial fields, which must be set before the
' call.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region " GetData "

    ''' <summary>
    ''' Runs one poll for the device at ipAddress. At the outer level only SnmpException is caught.
    ''' Any other exception raised outside the two inner handlers, such as a failed CInt conversion
    ''' of a counter, leaves the method to the caller, with the lists already cleared and possibly
    ''' partly filled.
    ''' </summary>
    Private Sub PollDevice40(ByVal ipAddress As String, ByVal community As String, _
                             ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            Dim result As Object
            Dim pdu As Pdu
            Dim value4 As String
            Dim supplyLevel As Integer
            Dim reportDate, supplyName, supplyUnit, supplyType, colorName As String
            Dim counter8 As Integer
            Dim supplyExtra, value0, sourceText, statusText, statusCode As String
            Dim agentParams As AgentParameters
            Dim reportTime As String
            Dim counter10 As Integer
            Dim versionText As String
            ' The community string is wrapped as an OctetString for AgentParameters, and the
            ' protocol version is set on the same object below.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' Read once here and passed through unchanged to SaveInventoryReport at the end.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            ' Date and time are taken at the start, so every report line, detail line and saved
            ' supply row of one poll carries the same stamp, while error log lines are stamped
            ' when they are written.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            reportTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing first means the lists hold only this device's lines after the call; on an
            ' early failure they stay empty or partly filled.
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = snmpVersion.ToUpper().Trim()
            ' The uppercased, trimmed version text picks the protocol version on agentParams; text
            ' matching none of the three cases leaves the version as AgentParameters set it.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim targetIp As New SnmpSharpNet.IpAddress(ipAddress)
            ' Port 161 is the standard SNMP agent port; in SnmpSharpNet's UdpTarget the 2000 is
            ' the timeout in milliseconds and the 1 is the retry count.
            Dim target As New UdpTarget(CType(targetIp, System.Net.IPAddress), 161, 2000, 1)
            ' All values are requested in one Get, and the order of these Add calls fixes the
            ' position each value has in the reply. The reads below rely on those positions, so
            ' inserting or removing an entry shifts every later index.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82345200))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82345173))
            pdu.VbList.Add(ResourceStrings.GetString(82342247))
            pdu.VbList.Add(ResourceStrings.GetString(82342111))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))
            pdu.VbList.Add(ResourceStrings.GetString(82345134))
            pdu.VbList.Add(ResourceStrings.GetString(82345044))
            pdu.VbList.Add(ResourceStrings.GetString(82341894))
            Try
                ' Finally closes the UDP target whether or not the request succeeds. A timeout or
                ' protocol error raised here goes straight to the outer SnmpException handler and
                ' skips all output.
                result = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each read uses late binding: it takes a property of the reply, then an indexed
            ' property at the given position, then a property of that entry, converted to text.
            ' The names of all three properties come from resource strings.
            value0 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            sourceText = ResourceStrings.GetString(82433345)
            Dim value1 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim value2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Maps the code to a display text; statusText stays empty when the code matches none
            ' of the five cases.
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
            value4 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim emptyText As String = String.Empty
            ' A resource string is stripped from the raw text before HexToString converts it;
            ' entry 7 on the next line is handled the same way.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt needs numeric text; anything else throws InvalidCastException, which the outer
            ' handler does not catch.
            counter8 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            counter10 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter11 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter20 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter21 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter22 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Each report line joins name, serial, date and value4 with one separator, then adds a
            ' label and one counter. The lines go out in the order of counters 8, 9, 10, 20, 21,
            ' 11 and 22, not in reply order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82436922) & CStr(counter8))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82443894) & CStr(counter9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82443870) & CStr(counter10))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437526) & CStr(counter20))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437538) & CStr(counter21))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82390642) & CStr(counter11))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82437485) & CStr(counter22))
            ' The four colours share one handler, so one failure stops the rest. For example, if
            ' the magenta level is not numeric, the cyan row is already added and saved, while
            ' magenta, yellow and black are skipped.
            Try
                ' Entries come in name/level pairs: 12 and 13 go with _dh.Color_Cyan, 14 and 15
                ' with magenta, 16 and 17 with yellow, and 18 and 19 with black.
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyUnit = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Cyan
                ' A level of exactly -3 is recorded as 1; every other value, including other
                ' negatives, passes through unchanged, so a reading of 45 stays 45.
                If supplyLevel.Equals(-3) Then
                    supplyLevel = 1
                End If
                ' The detail line puts the same separator between all eleven fields, and
                ' supplyUnit and supplyExtra are always empty at this point.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & CStr(counter8) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & colorName)
                ' Saving right after the detail line means each colour that gets a line is also
                ' stored before the next colour is read.
                SaveSupplyLevel(_deviceName, _deviceSerial, reportTime, value0, sourceText, value4, supplyType, colorName, supplyName, counter10, supplyUnit, supplyLevel)
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyUnit = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Magenta
                If supplyLevel.Equals(-3) Then
                    supplyLevel = 1
                End If
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & CStr(counter8) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportTime, value0, sourceText, value4, supplyType, colorName, supplyName, counter10, supplyUnit, supplyLevel)
                ' Same steps as cyan, with entries 16 and 17 and the yellow colour.
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyUnit = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Yellow
                If supplyLevel.Equals(-3) Then
                    supplyLevel = 1
                End If
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & CStr(counter8) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportTime, value0, sourceText, value4, supplyType, colorName, supplyName, counter10, supplyUnit, supplyLevel)
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyUnit = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Black
                If supplyLevel.Equals(-3) Then
                    supplyLevel = 1
                End If
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & CStr(counter8) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportTime, value0, sourceText, value4, supplyType, colorName, supplyName, counter8, supplyUnit, supplyLevel)
            Catch Ex As Exception
                ' Writes a five-entry block and then calls GravaLogError. The same resource string
                ' opens and closes the block, and between them are three timestamped lines: a
                ' fixed text, the address and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345235))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Runs whether or not the supply section failed, because that handler lets execution
            ' continue; an exception other than SnmpException from either lookup is not caught
            ' here.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' The events lookup receives value4, the device identity and counter8 from this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, value4, _deviceName, _deviceSerial, counter8)
            ' WriteXMLData and SaveInventoryReport share one handler, so if saving throws, SaveInventoryReport is not called.
            Try
                WriteXMLData(ipAddress, community, snmpVersion, sourceText, value0, value4, reportDate)
                ' emptyText is always an empty string here, and value1, value2, statusText and the
                ' two HexToString results are read only by this call.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, sourceText, value0, value4, emptyText, value2, statusText, hexValue6, hexValue7, ipAddress, value1, extraText1, extraText2)
            Catch Ex As Exception
                ' Same block as the supply handler's log, but without the address line.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch Ex As SnmpException
            ' When the request itself fails, this handler runs before anything is added to the
            ' lists, saved or reported, so the poll leaves only this log block.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
