' Polls one printer over SNMP, turns the reply into page counters and supply levels, and records
' them in several outputs. A single GET carrying 25 keys goes to the device on UDP port 161, and
' its varbinds are read back by position, so each index in the reading code must match the order
' of the VbList.Add calls. Counters become labelled rows in _reportLines, and each supply becomes
' a row in _detailLines plus a SaveSupplyLevel call; inventory data goes to WriteXMLData and
' SaveInventoryReport. Some values come instead from separate QueryValueInt and QueryValueText
' calls, and failures are appended to _errorLog and passed to GravaLogError.
Imports TorneRo.Resources.Library
Imports System.Data.SqlClient
Imports System.Management
Imports System.Net
Imports System.Text
Imports SnmpSharpNet


Partial Public Class GetData

    ''' <summary>
    ''' Works on shared state of the partial class: _deviceName and _deviceSerial are read here but
    ''' never set, so they describe the polled device only if the caller set them first;
    ''' _reportLines and _detailLines are refilled and _errorLog is appended to. Only SnmpException
    ''' is caught at this level. Any other exception raised outside the two inner Try blocks, such
    ''' as a failed CInt on a counter, leaves the method after the Finally closes the socket.
    ''' </summary>
    Private Sub PollDevice72(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        ' Declared outside the Try so the Finally can reach it. It stays Nothing if building the
        ' agent address fails, and the Finally then skips Close.
        Dim target As UdpTarget = Nothing
        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim response As Object
            Dim request As Pdu
            Dim serialNumber As String
            Dim timeStamp As String
            Dim supplyDescription As String
            Dim supplyPart As String
            Dim supplyType As String
            Dim supplyColor As String
            Dim supplyLevel As Integer
            Dim totalPages As Integer
            Dim supplyModel As String
            Dim supplyPages As Integer
            Dim sourceName As String
            Dim deviceInfo As String
            Dim deviceStatus As String
            Dim colorPages As Integer
            Dim readingDate As String
            Dim statusCode As String
            Dim parameters As AgentParameters
            ' The community text is wrapped as an OctetString inside AgentParameters, which is the
            ' only credential object handed to target.Request.
            Dim input As OctetString = New OctetString(community)
            parameters = New AgentParameters(input)
            ' Both values are fixed resource texts, passed unchanged to SaveInventoryReport at the
            ' end rather than read from the device.
            Dim extraValue1 As String = ResourceStrings.GetString(82443000)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)
            ' timeStamp goes into every report and detail row and into WriteXMLData and
            ' SaveInventoryReport. readingDate, in its own format, goes only to SaveSupplyLevel.
            ' Error-log lines call Date.Now again, so their times can differ from both.
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Clearing first means rows from an earlier poll never mix with this device's rows;
            ' both lists are filled only further down.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Matching uses the upper-cased, trimmed version text, so letter case and surrounding
            ' spaces in versionName do not matter. With no Case Else, an unmatched value leaves
            ' parameters.Version as AgentParameters set it on construction.
            Select Case versionName.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(hostAddress)
            ' The arguments are port 161 (the standard SNMP agent port), a 2000 ms timeout and one
            ' retry. A bad host string fails in the line above, before the target exists.
            target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' Position matters: the first key added here is index 0 and the twenty-fifth is index
            ' 24, so inserting or removing an entry shifts every index read below. The key added
            ' at index 12 is the same resource key as index 8.
            request.VbList.Add(ResourceStrings.GetString(82412659))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82408655))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82408602))
            request.VbList.Add(ResourceStrings.GetString(82408552))
            request.VbList.Add(ResourceStrings.GetString(82348472))
            request.VbList.Add(ResourceStrings.GetString(82408471))
            request.VbList.Add(ResourceStrings.GetString(82408602))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442339))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))
            request.VbList.Add(ResourceStrings.GetString(82442745))
            request.VbList.Add(ResourceStrings.GetString(82442715))
            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437924))
            request.VbList.Add(ResourceStrings.GetString(82437894))
            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442902))
            request.VbList.Add(ResourceStrings.GetString(82442856))
            ' The request is sent once, and every value read by index below comes from this single
            ' reply.
            response = target.Request(request, parameters)
            sourceName = ResourceStrings.GetString(82349226)
            ' Each read walks the reply by late binding: first a property of the reply, then an
            ' indexed member at the varbind's position, then its value member, turned into text
            ' with ToString. Indexes 0 to 6 are kept as text. A missing member makes CallByName
            ' throw an exception that is not an SnmpException, so it escapes this method.
            deviceInfo = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            serialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim deviceModel As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Three resource-defined substrings are removed from the value text before
            ' HexToString. Indexes 3 and 5 are decoded this way and reach SaveInventoryReport as
            ' decodedName and decodedDescription.
            Dim decodedName As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceVersion As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim decodedDescription As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' emptyText is never changed and is passed to SaveInventoryReport as is. deviceStatus
            ' starts empty, so a status code that matches none of the five cases reaches
            ' SaveInventoryReport as an empty string.
            Dim emptyText As String = String.Empty
            deviceStatus = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The raw text at index 6 is compared with five resource strings, and the first match
            ' picks the status text.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)

            End Select

            ' Counters are converted from text with CInt, and non-numeric text throws straight out
            ' of the method. Example: index 7 = 1000, index 8 = 150 and index 9 = 50 give
            ' colorPages 200 and monoPages 800. monoPages goes negative if the two color entries
            ' add up to more than the total.
            totalPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            colorPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim monoPages As Integer = totalPages - colorPages
            ' otherPages is index 10 on its own, while combinedCounter adds indexes 11 and 12.
            Dim otherPages As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' extraCounter1, extraCounter2 and extraCounter3 are fetched by separate QueryValueInt
            ' calls rather than taken from the bulk reply.
            Dim extraCounter1 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408933))
            Dim extraCounter2 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408883))
            Dim combinedCounter As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' queriedSum asks again, through two QueryValueInt calls, for the same keys added at
            ' indexes 8 and 9, so it is read later than colorPages.
            Dim queriedSum As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408602)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82408552))
            Dim extraCounter3 As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82409325))
            ' All nine rows share a prefix of _deviceName, _deviceSerial, timeStamp and
            ' serialNumber, joined by the separator resource. Each counter's label string follows
            ' serialNumber directly, with no separator added by this code, and the CStr value
            ' comes after it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & CStr(monoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & CStr(otherPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380222) & CStr(extraCounter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380196) & CStr(extraCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & CStr(combinedCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & CStr(queriedSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & CStr(extraCounter3))

            ' The five supplies are handled in order: cyan, magenta, yellow, black, then waste
            ' toner. Any exception skips the rest and is written to the error log. Readings already
            ' saved stay saved.
            Try
                ' Each toner block reads three consecutive indexes: description, divisor and
                ' dividend. These are 13/14/15 for cyan, 16/17/18 for magenta, 19/20/21 for yellow
                ' and 22/23/24 for black.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Cyan
                supplyPages = colorPages
                ' The level is a percentage: the third index divided by the second, times 100,
                ' rounded by CInt to the nearest integer with ties to even. Example: 3000 over
                ' 6000 gives 0.5 × 100 = 50, and 2 over 3 gives 66.67, stored as 67. A zero
                ' divisor makes the Double division yield infinity or NaN, which CInt rejects with
                ' OverflowException.
                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                ' Detail rows carry totalPages for every supply, not supplyPages; supplyPages
                ' reaches only SaveSupplyLevel.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel receives readingDate rather than timeStamp, plus deviceInfo and
                ' sourceName, none of which appear in the detail row.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, sourceName, serialNumber, supplyType, supplyColor, supplyDescription, supplyPages, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Magenta
                supplyPages = colorPages
                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, sourceName, serialNumber, supplyType, supplyColor, supplyDescription, supplyPages, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Yellow
                supplyPages = colorPages
                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, sourceName, serialNumber, supplyType, supplyColor, supplyDescription, supplyPages, supplyPart, supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' Black is the only supply whose page figure is totalPages; the three colors and
                ' waste toner use colorPages.
                supplyPages = totalPages
                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, sourceName, serialNumber, supplyType, supplyColor, supplyDescription, supplyPages, supplyPart, supplyLevel)

                ' Waste toner does not use the bulk reply: its description and both parts of its
                ' ratio come from separate QueryValueText and QueryValueInt calls.
                supplyDescription = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82410169))
                supplyPart = String.Empty
                supplyModel = String.Empty
                supplyType = _dh.Waste_Toner
                supplyColor = _dh.Color_Na
                supplyPages = colorPages
                ' Same percentage rule as the toners: the first query's value over the second's,
                ' times 100. For example, 40 over 200 gives 20, and a zero from the second query
                ' raises OverflowException.
                supplyLevel = CInt(QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82410111)) / QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82410138)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, sourceName, serialNumber, supplyType, supplyColor, supplyDescription, supplyPages, supplyPart, supplyLevel)
            Catch ex As Exception
                ' The entry is framed by two copies of one resource line and carries the host
                ' address and the exception message, each stamped with a fresh Date.Now. Unlike
                ' the other two handlers, it has no context label line.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            ' Alerts and events are gathered even when the supply section failed, because that
            ' section's Catch does not rethrow. Eventos also receives serialNumber and totalPages
            ' from the bulk reply along with the device identity fields.
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, serialNumber, _deviceName, _deviceSerial, totalPages)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped, and only one error
                ' entry is written for the pair.
                WriteXMLData(hostAddress, community, versionName, sourceName, deviceInfo, serialNumber, timeStamp)
                ' deviceStatus may be empty here, and extraValue1, extraValue2 and emptyText are
                ' fixed values rather than device readings.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, deviceInfo, serialNumber, emptyText, deviceModel, deviceStatus, decodedDescription, decodedName, hostAddress, deviceVersion, extraValue1, extraValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This handler adds a context label line after the opening frame, which sets its
                ' entries apart from those of the supply handler.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Catches an SnmpException from target.Request or from anything else in the outer
            ' block that raises one. Rows already added to _reportLines and _detailLines before
            ' the failure stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        Finally
            ' Runs on success, after a handled SnmpException and when any other exception escapes,
            ' so the UdpTarget is closed whenever it was created.
            If target IsNot Nothing Then target.Close()
        End Try

    End Sub

End Class
