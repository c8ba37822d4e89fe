' Polls one printer over SNMP with a single GET of sixteen variables and turns the answers into
' identity text fields and nine integer counters. Counters at positions 7 to 15 become lines in
' _reportLines, positions 8 and 9 also go to QuerySupplies, and position 7 goes to the
' device-events alert query. The identity fields are then passed to WriteXMLData and then to
' SaveInventoryReport. The method reads _deviceName and _deviceSerial, and writes _reportLines,
' _detailLines, DeviceHomolog, Alertas and Eventos. Every failure is logged and swallowed, so the
' caller sees no exception.
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData
#Region "Variables"
#End Region

#Region "Read Data printer"

    ''' <summary>
    ''' Reads the reply entirely by position, so the order of the VbList.Add calls below defines
    ''' what each index means.
    ''' </summary>
    Private Sub PollDevice108(ByVal iPAddress As String, ByVal communityRead As String, ByVal snmpVersionName As String, ByVal isWriteSql As Boolean)
        _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362824))

        Try
            ' Typed Object so it can hold whichever packet class the version switch picks. It is
            ' replaced by the Request result, and its fields are read through late-bound calls.
            Dim response As Object
            ' The read community string is wrapped as an OctetString because AgentParameters takes
            ' it in that form.
            Dim param As New OctetString(communityRead)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362783))
            Dim agent As New AgentParameters(param)
            Dim year As String = ResourceStrings.GetString(82443000)
            Dim dias As String = ResourceStrings.GetString(82439333)
            ' Taken once, so every report line and the saved inventory record share the same
            ' timestamp.
            Dim dateHour As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both lists are emptied at the start of each poll, so lines from an earlier device do
            ' not carry into this one. If the poll fails later, they stay empty.
            _detailLines.Clear()
            _reportLines.Clear()
            DeviceHomolog = ResourceStrings.GetString(82362575)

            ' The version name is upper-cased and trimmed before comparison, so case and spacing
            ' differences still match. If no case matches, the agent keeps its default version and
            ' response stays Nothing until the request fills it.
            Select Case snmpVersionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                    _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362752) + snmpVersionName)
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                    _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362752) + snmpVersionName)
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
                    _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362752) + snmpVersionName)
            End Select

            Dim ip As New SnmpSharpNet.IpAddress(iPAddress)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362740) + iPAddress)
            ' UdpTarget on SNMP port 161, with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)
            ' Each entry's position in VbList is the index used later to read its value. Indexes 0
            ' to 6 are read as text and 7 to 15 as integers.
            Dim request As New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412659))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362724))
            request.VbList.Add(ResourceStrings.GetString(82365557))
            request.VbList.Add(ResourceStrings.GetString(82365748))
            request.VbList.Add(ResourceStrings.GetString(82365784))
            ' This resource id is added again at index 13, so value10 and value13 are read from
            ' the same variable.
            request.VbList.Add(ResourceStrings.GetString(82363507))
            request.VbList.Add(ResourceStrings.GetString(82363471))
            request.VbList.Add(ResourceStrings.GetString(82363419))
            request.VbList.Add(ResourceStrings.GetString(82363507))
            request.VbList.Add(ResourceStrings.GetString(82363895))
            request.VbList.Add(ResourceStrings.GetString(82439498))

            ' The target is closed in Finally, so the socket is released even when Request throws,
            ' for example when no reply arrives.
            Try
                response = target.Request(request, agent)
            Finally
                target.Close()
            End Try
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363123))
            ' The install date is a fixed resource string, not a value read from the device.
            Dim installdate As String = ResourceStrings.GetString(82364652)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363102) + installdate)

            ' Each of these three-step CallByName chains takes the response, reads a collection
            ' property, indexes it with the position number, and reads the value property.
            ' ToString then gives the text. Here index 0 is split on semicolons. For example, "A;
            ' B,C" gives consoleLoc "A", and encabezado(1) becomes " B,C".
            Dim encabezado As String() = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            Dim consoleLoc As String = encabezado(0).Trim
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396346) + consoleLoc)

            ' Only modelName is trimmed here. printerName and serialNumber keep any surrounding
            ' spaces.
            Dim modelName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82440068) + modelName)

            Dim printerName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363075) + printerName)

            Dim serialNumber As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363058) + serialNumber)

            ' Positions 4 and 5 are passed through HexToString before use.
            Dim convertedValue1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396269) + convertedValue1)

            Dim convertedValue2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363043) + convertedValue2)

            ' upgrade(0) is the text before the first comma of the second semicolon field. With "
            ' B,C" it is "B". If index 0 held no semicolon, encabezado(1) throws, and the outer
            ' Catch ends the poll with no report lines.
            Dim upgrade As String() = encabezado(1).Trim.Split(","c)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82354883) + upgrade(0))

            Dim address As String = iPAddress
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82440085) + address)

            Dim statusText As String = String.Empty
            ' The Select compares the value text exactly against five resource strings. An
            ' unmatched code leaves statusText empty rather than failing.
            Dim statusCode As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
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
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396235) + statusText)

            ' CInt throws on non-numeric or out-of-range text. Because all nine conversions run
            ' before any report line is added, one bad counter leaves _reportLines empty.
            Dim value7 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value8 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value9 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value10 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value11 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value12 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value13 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value14 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim value15 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each line is device name, serial, timestamp and model joined by the same separator,
            ' then a per-counter label followed by the number. The order is value7, value9,
            ' value8, then value10 to value15. So with value9 = 1200, the second line ends in its
            ' label followed by "1200".
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82436922) & value7)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82443894) & value9)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82443870) & value8)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82363843) & value10)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82363823) & value11)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82363787) & value12)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82363767) & value13)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82363713) & value14)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateHour + ResourceStrings.GetString(82438990) + modelName + ResourceStrings.GetString(82381431) & value15)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363027))

            ' Receives the raw console-location and model strings and counters 8 and 9. It runs
            ' after the report lines are built.
            QuerySupplies(iPAddress, communityRead, snmpVersionName, modelName, consoleLoc, value8, value9)
            ' Both alert queries reuse the same address, community and version as this poll. The
            ' events query also takes the device identity and counter 7.
            Alertas = GetDeviceAlerts(iPAddress, communityRead, snmpVersionName)
            Eventos = _deviceEvents.GetDeviceAlerts(iPAddress, communityRead, snmpVersionName, modelName, _deviceName, _deviceSerial, value7)
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362929))
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362898))

            ' Failures while saving are logged and swallowed here, so the readings and alerts
            ' above stay set. WriteXMLData runs first, so an exception there also skips
            ' SaveInventoryReport.
            Try
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363361))
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363334) + iPAddress)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82362783))
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82354934) + installdate)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396346) + consoleLoc)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82440068) + modelName)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363305) + dateHour)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363293))
                ' WriteXMLData receives the untrimmed installdate, consoleLoc and modelName.
                ' SaveInventoryReport below receives trimmed copies.
                WriteXMLData(iPAddress, communityRead, snmpVersionName, installdate, consoleLoc, modelName, dateHour)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363261))
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363223) + _deviceName)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363207) + _deviceSerial)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363305) + dateHour)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82354934) + installdate)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396346) + consoleLoc)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82440068) + modelName)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82354883) + upgrade(0).Trim)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363058) + serialNumber)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363191) + statusText)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396269) + convertedValue1)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82396251) + convertedValue2)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363334) + iPAddress)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363075) + printerName)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363163) + year)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363139) + dias)
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363636))
                ' The arguments include upgrade(0), the status text, both HexToString results, the
                ' printer name and the fixed year and dias strings, together with the shared
                ' timestamp.
                SaveInventoryReport(_deviceName, _deviceSerial, dateHour, installdate.Trim, consoleLoc.Trim, modelName.Trim, upgrade(0).Trim, serialNumber, statusText, convertedValue1, convertedValue2, iPAddress, printerName, year, dias)
            Catch ex As Exception
                _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363593))
                _logger.TraceLog(iPAddress, ex.Message)
            End Try
        Catch ex As Exception
            ' Catches anything from the request, the parsing, the report building or the supply
            ' and alert queries. The error is logged with its message and the method returns
            ' normally. Any report lines or alert results set before the failure are left in
            ' place.
            _logger.TraceLog(iPAddress, ResourceStrings.GetString(82363566))
            _logger.TraceLog(iPAddress, ex.Message)
        End Try
    End Sub

#End Region

End Class
