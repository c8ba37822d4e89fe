' Polls one printer with a single SNMP Get request and turns the values of the response, read by
' their position in the request, into report lines, detail lines and saved records. The same
' response is read again and again through late-bound property lookups, so the order of entries in
' the request list fixes what each index means. The class-level lists _reportLines and
' _detailLines are emptied at the start of each poll and refilled here. A web page from the device
' adds five more counter lines, and then the alert and event lookups, the XML writer and the
' inventory save run in that order. Each later stage has its own Try, so a failure in one is
' logged and the rest still run.
Partial Public Class GetData

    ''' <summary>
    ''' The debugging argument is not read in this body. Only SnmpSharpNet.SnmpException is caught
    ''' at the outer level, so cast or index errors outside the inner Try blocks reach the caller.
    ''' </summary>
    Private Sub PollDevice55(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal debugging As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406803))
        Try
            Dim name As String
            Dim vList As SnmpSharpNet.Pdu
            Dim result As Object
            Dim timeStamp As String
            Dim clicks As Integer
            Dim colorMode As String
            Dim webLines As String()
            Dim firstValue As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim namePrinter As String
            Dim lineIndex As Integer
            Dim connectionLabel As String
            Dim dateStamp As String
            Dim firstParts As String()
            Dim serial As String
            Dim tonerParts As String()
            Dim supplyName As String
            Dim supplyModel As String
            Dim tonerMax As Integer
            Dim tonerLevel As Integer
            Dim fuserName As String
            Dim fuserMax As Integer
            Dim fuserLevel As Integer
            Dim communityString As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
            'Define Agent parameters class
            param = New SnmpSharpNet.AgentParameters(communityString)
            ' connectionLabel and deviceLabel are fixed resource texts, not device values, and are
            ' passed unchanged to the accounting and inventory calls.
            connectionLabel = ResourceStrings.GetString(82439336)
            Dim deviceLabel As String = ResourceStrings.GetString(82437233)
            ' Both stamps come from DateTime.Now in two formats. timeStamp goes into every report
            ' and detail line and into the XML and inventory calls, while dateStamp is used only
            ' by SaveSupplyLevel.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' These lists hold one poll's output, so clearing them first keeps the previous
            ' device's lines out of this device's report.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406781))
            ' The version text is upper-cased and trimmed before it is matched, so " v2c " and
            ' "V2C" are treated alike. If nothing matches, param.Version keeps the AgentParameters
            ' default.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select
            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            ' The agent is reached on UDP port 161 with a 2000 ms timeout and 1 retry, so an
            ' unreachable device fails after about two attempts.
            Dim target As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            'Build SNMP Pdu
            vList = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406756))
            ' Each Add appends one entry, and the response keeps this order. The first entry is
            ' read back as index 0, the next as index 1, and so on up to index 28. Inserting or
            ' removing a line here shifts every index used below.
            vList.VbList.Add(ResourceStrings.GetString(82401073))
            vList.VbList.Add(ResourceStrings.GetString(82392063))
            vList.VbList.Add(ResourceStrings.GetString(82391976))
            vList.VbList.Add(ResourceStrings.GetString(82439209))
            vList.VbList.Add(ResourceStrings.GetString(82436139))
            vList.VbList.Add(ResourceStrings.GetString(82439184))
            vList.VbList.Add(ResourceStrings.GetString(82439468))
            vList.VbList.Add(ResourceStrings.GetString(82439425))
            vList.VbList.Add(ResourceStrings.GetString(82439906))
            vList.VbList.Add(ResourceStrings.GetString(82439879))
            vList.VbList.Add(ResourceStrings.GetString(82439832))
            vList.VbList.Add(ResourceStrings.GetString(82439805))
            vList.VbList.Add(ResourceStrings.GetString(82439774))
            vList.VbList.Add(ResourceStrings.GetString(82439731))
            vList.VbList.Add(ResourceStrings.GetString(82439700))
            vList.VbList.Add(ResourceStrings.GetString(82398913))
            vList.VbList.Add(ResourceStrings.GetString(82402605))
            vList.VbList.Add(ResourceStrings.GetString(82398855))
            vList.VbList.Add(ResourceStrings.GetString(82398882))
            vList.VbList.Add(ResourceStrings.GetString(82402574))
            vList.VbList.Add(ResourceStrings.GetString(82398808))
            vList.VbList.Add(ResourceStrings.GetString(82403043))
            vList.VbList.Add(ResourceStrings.GetString(82403012))
            vList.VbList.Add(ResourceStrings.GetString(82402969))
            ' These three entries repeat the ones added at indexes 12 to 14. They sit at indexes
            ' 24 to 26, so later entries still line up with indexes 27 and 28.
            vList.VbList.Add(ResourceStrings.GetString(82439774))
            vList.VbList.Add(ResourceStrings.GetString(82439731))
            vList.VbList.Add(ResourceStrings.GetString(82439700))
            ' Indexes 27 and 28 are read later as the two alert values.
            vList.VbList.Add(ResourceStrings.GetString(82436187))
            vList.VbList.Add(ResourceStrings.GetString(82436163))
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406735))
            'Make SNMP request
            Try
                ' Every value read below comes from the packet returned here. A timeout raises
                ' SnmpException, which jumps to the outer handler and skips all reporting.
                result = target.Request(vList, param)
            Finally
                ' Closing in Finally releases the socket whether or not Request throws.
                target.Close()
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406708))
            ' namePrinter is a fixed resource text, not a value from the device.
            namePrinter = ResourceStrings.GetString(82402837)
            ' Index 0 is split on ';'. The value must contain at least one ';', because
            ' firstParts(1) is read next. For "A;B", firstValue is "A" and secondValue is "B",
            ' while a value with no ';' throws IndexOutOfRangeException, which the outer handler
            ' does not catch.
            firstParts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 0),
                ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            firstValue = firstParts(0)
            Dim secondValue As String = firstParts(1)
            ' Index 3 gives the status, index 2 the serial and index 1 the name. Each is taken as
            ' the text of the value at that position.
            Dim printerStatus As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 3),
                ResourceStrings.GetString(82414521), CallType.Get).ToString()
            serial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 2),
                ResourceStrings.GetString(82414521), CallType.Get).ToString()
            name = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 1),
                ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim alert, secondAlert As String
            ' Each check looks for a different substring, but every branch removes the same regex
            ' pattern. The unconditional replacement after the checks removes it on every path
            ' too.
            Dim Bug1 As Boolean = name.Contains(ResourceStrings.GetString(82406686))
            If Bug1 Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            Dim Bug1b As Boolean = name.Contains(ResourceStrings.GetString(82407145))
            If Bug1b Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            Dim Bug1c As Boolean = name.Contains(ResourceStrings.GetString(82407135))
            If Bug1c Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            Dim Bug1d As Boolean = name.Contains(ResourceStrings.GetString(82407109))
            If Bug1d Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            Dim Bug1e As Boolean = name.Contains(ResourceStrings.GetString(82407083))
            If Bug1e Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            Dim Bug1f As Boolean = name.Contains(ResourceStrings.GetString(82407057))
            If Bug1f Then
                name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            End If
            name = System.Text.RegularExpressions.Regex.Replace(name, ResourceStrings.GetString(82406660), String.Empty)
            ' Index 5 must parse as an integer. Otherwise CInt throws InvalidCastException, which
            ' escapes the method. clicks is reused in the report line, both detail lines and both
            ' SaveSupplyLevel calls.
            clicks = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 5),
                ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Indexes 27 and 28 have three resource-defined substrings removed before HexToString
            ' converts what is left. Both values go only to SaveInventoryReport.
            alert = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 27),
                ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            secondAlert = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 28),
                ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407047))
            ' The accounting step gets the trimmed name and first value, but name itself stays
            ' untrimmed for the report lines below.
            SamsungDirectAccounting(name.Trim(), firstValue.Trim(), serial, ipAddress, connectionLabel)
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407026))
            ' This starts as empty so that a mode matching none of the cases below still leaves a
            ' defined value for SaveInventoryReport.
            colorMode = String.Empty
            Select Case CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 4),
                ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    colorMode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorMode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorMode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorMode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorMode = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407009))
            ' Fields are joined with the same separator used by every report and detail line here,
            ' so a consumer can split all of them the same way.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82436922) & CStr(clicks))

            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407004))
            Try
                _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82406987))
                ' The page text is turned into lines by a late-bound member called with a
                ' carriage-return argument, and the result must cast to a String array. Any
                ' failure here is caught by the handler below and only logged.
                webLines = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)),
                    ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())
                lineIndex = 0
                ' Each page line is traced with its index, which shows which positions the
                ' counters below are read from.
                For Each webLine As String In webLines
                    _logger.TraceLog(ResourceStrings.GetString(82406824), CStr(lineIndex) & ResourceStrings.GetString(82407324) & webLine)
                    lineIndex += 1
                Next
                Dim counter1 As Integer = CInt(webLines(14))
                Dim counter2 As Integer = CInt(webLines(15))
                Dim counter3 As Integer = CInt(webLines(16))
                Dim counter4 As Integer = CInt(webLines(17))
                Dim counter5 As Integer = CInt(webLines(27))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82437538) & CStr(counter1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82437526) & CStr(counter2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82437499) & CStr(counter3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82406371) & CStr(counter4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82437485) & CStr(counter5))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407319) & ex.Message)
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407283))

            ' A failure here is only logged. If the toner step succeeds and the fuser step fails,
            ' the toner detail line and its SaveSupplyLevel record are already stored.
            Try
                ' Index 6 has one resource-defined substring replaced before it is split on '@'.
                ' After the replacement the text must contain an '@', because tonerParts(1) is
                ' read as the supply model.
                tonerParts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 6),
                    ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = tonerParts(0).Trim()
                supplyModel = tonerParts(1).Trim()
                ' Index 7 is the maximum and index 8 the current level, used only as the ratio
                ' below.
                tonerMax = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 7),
                    ResourceStrings.GetString(82414521), CallType.Get).ToString())
                tonerLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 8),
                    ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim emptyField As String = String.Empty
                ' The VB '/' operator divides as Double, and CInt then rounds half to even. For a
                ' level of 1234 and a maximum of 5000, the ratio is 24.68 and the percentage is
                ' 25. A maximum of 0 gives Infinity or NaN, so CInt throws OverflowException, and
                ' that skips the save and the fuser step.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82438990) & CStr(clicks) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & emptyField & ResourceStrings.GetString(82437433) & CStr(CInt(tonerLevel / tonerMax * 100)) & ResourceStrings.GetString(82436911))
                ' The same rounded percentage is passed again, so the stored record matches the
                ' detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, namePrinter, name, _dh.Toner, _dh.Color_Black, supplyName, clicks, supplyModel,
                   CInt(tonerLevel / tonerMax * 100))
                ' fuserName is a fixed resource text. Indexes 10 and 11 give the fuser maximum and
                ' level, and index 9 is not read.
                fuserName = ResourceStrings.GetString(82397809)
                fuserMax = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 10),
                    ResourceStrings.GetString(82414521), CallType.Get).ToString())
                fuserLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 11),
                    ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Two separators in a row leave the model field empty. The percentage is worked
                ' out exactly as for toner, with the same overflow rule when fuserMax is 0.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & name & ResourceStrings.GetString(82438990) & CStr(clicks) & ResourceStrings.GetString(82438990) & fuserName & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82406857) & CStr(CInt(fuserLevel / fuserMax * 100)) & ResourceStrings.GetString(82438990))
                ' The model argument is String.Empty here, matching the empty field in the detail
                ' line.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, namePrinter, name, _dh.Fuser, _dh.Color_Na, fuserName, clicks, String.Empty,
                   CInt(fuserLevel / fuserMax * 100))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407278) & ex.Message)
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407234))
            ' The alert list and the events are fetched with separate calls after the SNMP target
            ' is closed. Each opens its own requests with the same address, community and version.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407217))
            ' The event lookup also receives the cleaned name and the click count from this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, name, _deviceName, _deviceSerial, clicks)
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407212))
            ' WriteXMLData and SaveInventoryReport share one handler, so SaveInventoryReport is skipped when WriteXMLData throws.
            ' Either failure is only logged.
            Try
                ' The XML record is written before the inventory save.
                WriteXMLData(ipAddress, community, version, namePrinter, firstValue, name, timeStamp)
                ' The inventory save receives every value gathered above. colorMode is empty when
                ' the index 4 value matches none of the cases.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, namePrinter, firstValue, name, secondValue, printerStatus, colorMode, secondAlert, alert, ipAddress,
                   serial,
                   connectionLabel, deviceLabel)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407195) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Exception handling
            _logger.TraceLog(ResourceStrings.GetString(82406824), ResourceStrings.GetString(82407175) & ex.Message)
        End Try
    End Sub
End Class
