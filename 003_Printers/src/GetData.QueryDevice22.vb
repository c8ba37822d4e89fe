' Polls one printer through SNMP and its web pages, then records its page counters, supply levels,
' alerts and an inventory entry. QueryDevice22 sends one Get request with 26 variable bindings and
' reads the answers back by their position in that request. It then fetches two page counters over
' HTTP and adds them into a total, and derives six supply percentages from pairs of readings.
' Results go into the shared _reportLines and _detailLines lists and through SaveSupplyLevel,
' WriteXMLData and SaveInventoryReport. Each stage has its own error handler that writes a block
' to _errorLog and calls GravaLogError, so a failing stage does not stop the later ones.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Management
Imports System.ServiceProcess
Imports SnmpSharpNet

Partial Public Class GetData

#Region "CODIGO ATUAL"
    ''' <summary>
    ''' Queries the device at ipAddress with the given community and SNMP version text, and writes
    ''' its results through the class's shared lists and save methods. The flag argument is not read
    ''' in this body.
    ''' </summary>
    Private Sub QueryDevice22(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try

            ' Declared as Object because it may hold a V1, V2 or V3 packet, and it is later read
            ' only through late-bound CallByName chains.
            Dim response As Object
            Dim pdu As SnmpSharpNet.Pdu
            Dim deviceId, supplyDescription, supplyPart, supplyType, supplyColor As String
            Dim supplyPercent, totalPages As Integer
            Dim timestamp, supplyExtra, deviceDescription, dateStamp, statusText, statusCode As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim secondCount, firstCount As Integer
            Dim versionText As String
            Dim firstLines() As String
            Dim lineText As String
            Dim secondLines() As String
            Dim category As String
            Dim communityString As New SnmpSharpNet.OctetString(community)
            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form; the same parameters object is sent with the request.
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            ' These two texts are only passed through, unchanged, as the last two arguments of
            ' SaveInventoryReport.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82439333)
            ' Two formats of the same moment are kept: timestamp goes into report lines, detail
            ' lines and the inventory record, and dateStamp goes only to SaveSupplyLevel.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both shared lists are emptied first, so after the call they hold only this device's
            ' lines.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before the match, so letter case and
            ' surrounding spaces in the setting do not change which branch is chosen.
            versionText = snmpVersion.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)
            ' Well-known SnmpSharpNet target arguments: UDP port 161, a 2000 ms timeout and 1
            ' retry. The SnmpSharpNet IpAddress is explicitly converted to a System.Net.IPAddress
            ' for the constructor.
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' All 26 bindings go in a single Get, so the reply carries them in the same order.
            ' Each later read relies on this order, so inserting or removing an entry shifts every
            ' index after it.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' Positions 0 to 7 feed the device fields read right after the request: 0 description,
            ' 1 and 2 inventory values, 3 status code, 4 deviceId, 5 a hex-decoded value, and 6
            ' and 7 further inventory values.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' From position 8 onward the bindings come in six groups of three, one group per
            ' supply: a description, then the divisor, then the dividend of the percentage
            ' computed in the supply block.
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82439731))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))
            pdu.VbList.Add(ResourceStrings.GetString(82398913))
            pdu.VbList.Add(ResourceStrings.GetString(82402605))
            pdu.VbList.Add(ResourceStrings.GetString(82398855))
            pdu.VbList.Add(ResourceStrings.GetString(82398882))
            pdu.VbList.Add(ResourceStrings.GetString(82402574))
            pdu.VbList.Add(ResourceStrings.GetString(82398808))
            pdu.VbList.Add(ResourceStrings.GetString(82403043))
            pdu.VbList.Add(ResourceStrings.GetString(82403012))
            pdu.VbList.Add(ResourceStrings.GetString(82402969))
            ' The Finally block closes the target even when Request throws, for example on a
            ' timeout. An SnmpException raised here goes straight to the outer handler, so nothing
            ' is recorded for the device.
            Try
                response = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each of these late-bound chains reads a property of the response, takes the item at
            ' the given index from a second property, and turns a third property of that item into
            ' text. Index 0 gives deviceDescription.
            deviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' category is fixed for this method. It is written into the XML and inventory output,
            ' and the same resource text is passed to SaveSupplyLevel.
            category = ResourceStrings.GetString(82433432)
            Dim value1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Maps the raw status value to one of five display texts. Any other value leaves
            ' statusText empty, and the inventory record is still saved with it.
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
            ' deviceId is trimmed because it is repeated in every report, detail and error-free
            ' output line and in the event query.
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            ' Five substrings are removed from the raw value at position 5 before HexToString
            ' decodes what remains.
            Dim decodedValue5 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Position 7 is read before position 6; both are plain reads from the reply, so their
            ' order has no effect.
            Dim value7 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value6 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The counters start at zero so that, if the HTTP stage fails, totalPages is 0 in
            ' every supply record and in the event query.
            totalPages = 0
            secondCount = 0
            firstCount = 0
            Try
                ' Builds the URL from a fixed prefix, the device address and a fixed suffix, and
                ' Web_Request takes a second argument that differs between the two counters. A
                ' member of the result, invoked by name with a carriage return, yields the array
                ' of lines.
                firstLines = CallByName(Web_Request(ResourceStrings.GetString(82389888) & ipAddress & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)), ResourceStrings.GetString(82356832), CallType.Get, Chr(13))
                ' Only the second line (index 1) is used. A reply with fewer than two lines raises
                ' an exception here, and the handler below catches it.
                lineText = firstLines(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                firstLines = lineText.Split("."c)
                ' Only the text before the first dot is parsed, so a line that reads "1234.00"
                ' gives firstCount = 1234. A non-numeric part makes CInt throw.
                firstCount = CInt(firstLines(0))
                secondLines = CallByName(Web_Request(ResourceStrings.GetString(82389888) & ipAddress & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)), ResourceStrings.GetString(82356832), CallType.Get, Chr(13))
                lineText = secondLines(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                secondLines = lineText.Split("."c)
                secondCount = CInt(secondLines(0))
                ' The total is the sum of the two counters, e.g. 1000 + 250 = 1250. If the second
                ' request fails, firstCount may already be set while totalPages stays 0.
                totalPages = secondCount + firstCount
                ' Three report lines share the same device prefix: the total first, then the first
                ' counter, then the second counter.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & firstCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & secondCount)
            Catch ex As Exception
                ' Error block layout used by every handler: a separator line, a timestamped stage
                ' message, the device address, the exception message, a closing separator, and
                ' then a call to GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313324))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Try
                ' Supply block: for each supply, a description with separators removed, fixed type
                ' and colour values from _dh, and a percentage are saved and then appended as a
                ' detail line.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' The value at position 10 is divided by the value at position 9, and the Double
                ' result times 100 is rounded on assignment to an Integer, e.g. 3000 / 12000 * 100
                ' = 25. A zero divisor gives Infinity or NaN, and the conversion then throws,
                ' which skips this and every later supply.
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                ' SaveSupplyLevel runs before the detail line is added, so if the save throws,
                ' that supply gets no detail line. Supplies already processed keep their saved
                ' records and lines.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                ' Detail line field order: name, serial, timestamp, deviceId, totalPages,
                ' description, part, extra, type, percent, colour. Part and extra are always empty
                ' in this method.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Second supply, positions 11 to 13, typed as cyan toner.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Cyan
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Third supply, positions 14 to 16, typed as magenta toner.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Magenta
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Fourth supply, positions 17 to 19, typed as yellow toner.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Yellow
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Fifth supply, positions 20 to 22. It is recorded as an image transfer kit with
                ' the not-applicable colour value.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Image_Transfer_Kit
                supplyColor = _dh.Color_Na
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' Last supply, positions 23 to 25, recorded as a fuser with the not-applicable
                ' colour value.
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Fuser
                supplyColor = _dh.Color_Na
                supplyPercent = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, deviceDescription, ResourceStrings.GetString(82433432), deviceId, supplyType, supplyColor, supplyDescription, totalPages, supplyPart, supplyPercent)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
            Catch ex As Exception
                ' Same block layout as the HTTP handler, with its own stage message for the supply
                ' stage.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313244))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The alert and event queries sit outside the inner handlers. An exception from either
            ' one, other than an SnmpException, leaves the method and skips the XML and inventory
            ' writes.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' The event query receives the deviceId and totalPages computed above, so a failed
            ' HTTP stage passes 0 here.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)
            Try
                ' WriteXMLData and SaveInventoryReport share one handler, so if the XML write throws,
                ' the device record is not saved.
                WriteXMLData(ipAddress, community, snmpVersion, category, deviceDescription, deviceId, timestamp)
                ' The inventory record combines the decoded position-5 value, the position 1, 2, 6
                ' and 7 texts, the mapped status text and the two pass-through texts read at the
                ' start.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, category, deviceDescription, deviceId, decodedValue5, value2, statusText, value7, value6, ipAddress, value1, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This block records no device address, unlike the other handlers.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313679))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
