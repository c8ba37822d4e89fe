' Polls one printer over SNMP and turns its replies into counter lines, supply-level lines,
' alerts, events and an inventory record, through the two routines of the partial class GetData
' shown here. CollectPrinterCounters fetches each value with its own QueryValueText call and hands
' the black toner to QueryTonerLevels. QuerySnmpPrinter3 sends one Get request carrying 25
' identifiers, reads the reply entries by position, and fetches counters and waste-toner values
' with separate QueryValueInt calls. Both clear the shared _reportLines and _detailLines fields
' first, fill them, then call GetDeviceAlerts, _deviceEvents.GetDeviceAlerts, WriteXMLData and
' SaveInventoryReport in that order. Failures are recorded by appending a framed block to
' _errorLog and then calling GravaLogError.
Imports System.Text
Imports TorneRo.Resources
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Protected and Private Attributes"

#End Region

    ''' <summary>
    ''' Collects identity values, four counters and the black toner for the device at ipaddress,
    ''' querying each value through QueryValueText with the given community and snmpVersion text,
    ''' and ends by saving the inventory record. Nothing is returned; results leave through class
    ''' fields and the save calls.
    ''' </summary>
    Private Sub CollectPrinterCounters(ByVal ipaddress As String, ByVal community As String, _
                  ByVal snmpVersion As String, ByVal sleepTimeout As Boolean)

        ' This outer block catches only SnmpException, and only traces it without adding to
        ' _errorLog. Any other exception raised outside the inner Try, such as a failed CInt
        ' conversion, propagates to the caller.
        Try

            ' Every trace entry in this routine uses the same resource category text, with a
            ' different message for each stage.
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is reset to an empty string here, whereas QuerySnmpPrinter3 sets it to
            ' a fixed resource text. The two line lists are fields, so clearing them keeps lines
            ' collected for an earlier device out of this run.
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379712))

            Dim deviceSerial As String
            Dim updateDate As String
            Dim printerStatus As String
            Dim totalCounter As Integer

            ' The manufacturer is a fixed resource text, not a device reply; each of the other
            ' identity values costs one round trip through QueryValueText.
            Dim manufacturer As String = ResourceStrings.GetString(82408263)
            Dim model As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82412659))
            deviceSerial = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            Dim version As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim description As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Location and contact have one resource text stripped out before HexToString decodes
            ' them. QuerySnmpPrinter3 reads the same two identifiers by position from its bulk
            ' reply and strips two further texts.
            Dim location As String = HexToString(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim contact As String = HexToString(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim serialParts() As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim extraInfo As String = String.Empty

            ' Date.Now is read twice, so updateDate and updateTime come from separate instants
            ' formatted with different resource patterns. updateDate stamps the report lines,
            ' while updateTime goes to the supply routine.
            updateDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim updateTime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim defaultInfo As String = ResourceStrings.GetString(82443000)
            Dim defaultState As String = ResourceStrings.GetString(82437233)

            '-- Get the Counters
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379703))
            ' Each counter reply is converted with CInt, which rounds a decimal text to the
            ' nearest whole number and throws InvalidCastException for a non-numeric one, such as
            ' an empty reply.
            totalCounter = CInt(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82408234)))
            Dim scanCounter As Integer = CInt(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82409273)))
            Dim duplexCounter As Integer = CInt(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82408933)))
            Dim printedCounter As Integer = CInt(QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82409131)))

            ' Every report line starts with the same prefix: the field _deviceName, the field
            ' _deviceSerial, updateDate and the locally read deviceSerial, joined by one resource
            ' separator. A per-counter resource label then precedes the value. The field and the
            ' device-read serial are separate values, so both appear. Lines are added in total,
            ' duplex, printed, scan order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82349656) & CStr(duplexCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437538) & CStr(printedCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82390642) & CStr(scanCounter))

            '-- Get the Status
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379679))
            printerStatus = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case printerStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            '-- Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379655))
            ' The black toner is handed to QueryTonerLevels with three identifiers, the same three
            ' that sit at reply positions 22 to 24 in QuerySnmpPrinter3. totalCounter fills two
            ' argument slots.
            QueryTonerLevels(ipaddress, community, snmpVersion, updateTime, totalCounter, totalCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, deviceSerial)

            ' Alerts and events are gathered after the counters, so totalCounter already holds the
            ' device value when it is passed to _deviceEvents.GetDeviceAlerts. Both results go to
            ' class-level members rather than locals.
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, deviceSerial, _deviceName, _deviceSerial, totalCounter)

            ' This inner Try catches any Exception from the XML write or the inventory save and
            ' logs it to _errorLog, so the method then finishes normally. A failure in
            ' WriteXMLData also skips SaveInventoryReport.
            Try

                WriteXMLData(ipaddress, community, snmpVersion, manufacturer, model, deviceSerial, updateDate)

                ' Before saving, commas in location, contact and version are turned into '#', and
                ' the status argument is an empty string. QuerySnmpPrinter3 passes those fields
                ' unchanged and supplies a mapped status.
                SaveInventoryReport(_deviceName, _deviceSerial, updateDate, manufacturer, model, deviceSerial, extraInfo, description, String.Empty, location.Replace(","c, "#"c), contact.Replace(","c, "#"c), ipaddress, version.Replace(","c, "#"c), defaultInfo, defaultState)

            Catch ex As Exception
                ' The error block starts and ends with the same resource line. Each middle entry
                ' begins with a fresh Date.Now formatted in updateDate's pattern. All entries are
                ' added before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP failure message is appended to a fixed resource text and written only to
            ' the trace log.
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Collects the same kind of report in one bulk Get request. It then adds total, black, colour,
    ''' scan and copy counters and five supply rows: cyan, magenta, yellow, black and waste. The
    ''' device's status reply is mapped to one of five resource texts before it is saved with the
    ''' inventory record.
    ''' </summary>
    Private Sub QuerySnmpPrinter3(ByVal ipaddress As String, ByVal community As String, ByVal snmpVersion As String, _
                   ByVal sleepTimeout As Boolean)

        Try

            ' Unlike CollectPrinterCounters, this routine sets DeviceHomolog to a fixed resource
            ' text.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim pdu As Pdu
            Dim packet As Object
            Dim deviceSerial, tonerID, infoOid, supplyType, supplyColor As String
            Dim tonerLevel As Integer
            Dim updateDate, tonerModel As String
            Dim supplyCounter, totalCounter As Integer
            Dim manufacturer, model, status, updateTime As String
            Dim colorCounter As Integer
            Dim printerStatusOidValue As String
            Dim oidParams As AgentParameters

            ' The community string becomes the OctetString held by AgentParameters. The protocol
            ' version is set on those parameters in the Select below.
            Dim version1 As New OctetString(community)
            oidParams = New AgentParameters(version1)

            Dim defaultInfo As String = ResourceStrings.GetString(82443000)
            Dim defaultState As String = ResourceStrings.GetString(82437233)

            updateDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            updateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            '-- Select the SNMP version
            Select Case snmpVersion.ToUpper().Trim()
                ' The version text is upper-cased and trimmed before matching, so letter case and
                ' surrounding spaces do not matter. Each case sets the matching SnmpSharpNet
                ' version. The packet object created here is later replaced by the reply from
                ' target.Request.
                Case ResourceStrings.GetString(82414588)
                    oidParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    oidParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    oidParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim ip As New IpAddress(ipaddress)
            ' Requests go to UDP port 161 with a 2000 ms timeout and one retry, following the
            ' UdpTarget constructor's order of port, timeout and retry count.
            Dim target As New UdpTarget(ip, 161, 2000, 1)

            ' One Get PDU carries all 25 identifiers, and the reply entries are read below by
            ' index in the order added. Indexes 0 to 6 are model, serial, description, contact,
            ' version, location and status. For each toner, three indexes hold the identifier,
            ' maximum and current level: 13 to 15 for cyan, 16 to 18 for magenta, 19 to 21 for
            ' yellow and 22 to 24 for black.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412659))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82408655))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82408602))
            pdu.VbList.Add(ResourceStrings.GetString(82408552))
            pdu.VbList.Add(ResourceStrings.GetString(82408518))
            pdu.VbList.Add(ResourceStrings.GetString(82408471))
            pdu.VbList.Add(ResourceStrings.GetString(82408602))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442339))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442745))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437924))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442902))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The reply replaces packet. Finally closes the target even when Request throws,
                ' and an SnmpException then reaches the outer handler.
                packet = target.Request(pdu, oidParams)
            Finally
                target.Close()
            End Try

            ' The manufacturer comes from a fixed resource entry, a different entry from the one
            ' CollectPrinterCounters uses.
            manufacturer = ResourceStrings.GetString(82349226)
            ' Each value is read by late binding with CallByName, in three steps: a member of the
            ' reply, then the entry at the given index through an indexed Get, then a member of
            ' that entry, turned to text. Because packet is declared As Object, these calls are
            ' resolved at run time.
            model = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceSerial = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim description As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Three resource texts are removed from the raw contact text before HexToString
            ' decodes it. Location at index 5 goes through the same three removals.
            Dim contact As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim version As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim location As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim extraInfo As String = String.Empty
            status = String.Empty

            '-- Get the Status
            printerStatusOidValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Each of five known status replies maps to its own resource text. Any other reply
            ' leaves status empty, and it is saved that way.
            Select Case printerStatusOidValue
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            '-- Get the Counters
            totalCounter = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82408234))
            ' Counters come from separate QueryValueInt requests, each a further round trip after
            ' the bulk Get. colorCounter also serves as the supply counter for the cyan, magenta,
            ' yellow and waste rows.
            colorCounter = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82408602))
            Dim blackCounter As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82408471))
            ' The scan counter is the sum of two separate replies; for example, 120 and 35 give
            ' 155.
            Dim scanCounter As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82349635)) + QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82349585))
            Dim copyCounter As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82348338))

            ' Report lines share the prefix used in CollectPrinterCounters. They are added in
            ' total, black, colour, scan, copy order, each with its own resource label before the
            ' value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443894) & CStr(blackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443870) & CStr(colorCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82390642) & CStr(scanCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82379870) & CStr(copyCounter))

            ' A failure on any supply ends this block. Supplies already added and saved stay. The
            ' rest are skipped, and the failure is written to the error log.
            Try

                '-- Toner Cyan
                tonerID = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                ' In this routine infoOid and tonerModel are empty for every supply row. Each row
                ' is added to _detailLines and passed to SaveSupplyLevel before the next supply is
                ' read.
                infoOid = String.Empty
                tonerModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Cyan
                supplyCounter = colorCounter
                ' The level percentage is current divided by maximum, times 100. VB's / works in
                ' Double, then CInt rounds halves to even: 37 of 80 gives 46.25, stored as 46, and
                ' 1 of 8 gives 12.5, stored as 12. If the maximum reads 0, the quotient is not
                ' finite, CInt throws OverflowException, and the Catch below skips the remaining
                ' supplies.
                tonerLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerID & ResourceStrings.GetString(82438990) & infoOid & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel receives updateTime and the per-supply counter, while the detail
                ' line carries updateDate and totalCounter.
                SaveSupplyLevel(_deviceName, _deviceSerial, updateTime, model, manufacturer, deviceSerial, supplyType, supplyColor, tonerID, supplyCounter, infoOid, tonerLevel)

                '-- Toner Magenta
                tonerID = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                infoOid = String.Empty
                tonerModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Magenta
                supplyCounter = colorCounter
                tonerLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerID & ResourceStrings.GetString(82438990) & infoOid & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, updateTime, model, manufacturer, deviceSerial, supplyType, supplyColor, tonerID, supplyCounter, infoOid, tonerLevel)

                '-- Toner Yellow
                tonerID = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                infoOid = String.Empty
                tonerModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Yellow
                supplyCounter = colorCounter
                tonerLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerID & ResourceStrings.GetString(82438990) & infoOid & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, updateTime, model, manufacturer, deviceSerial, supplyType, supplyColor, tonerID, supplyCounter, infoOid, tonerLevel)

                '-- Toner Black
                tonerID = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
                infoOid = String.Empty
                tonerModel = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' Black uses totalCounter as its supply counter, while the three colour rows and
                ' the waste row use colorCounter.
                supplyCounter = totalCounter
                tonerLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerID & ResourceStrings.GetString(82438990) & infoOid & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, updateTime, model, manufacturer, deviceSerial, supplyType, supplyColor, tonerID, supplyCounter, infoOid, tonerLevel)

                '-- Toner Waste
                tonerID = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82400819))
                infoOid = String.Empty
                tonerModel = String.Empty
                ' The waste row takes its identifier and both level values from separate queries,
                ' not from the bulk reply. It uses the not-applicable colour and computes its
                ' percentage with the same rounding as the toners.
                supplyType = _dh.Waste_Toner
                supplyColor = _dh.Color_Na
                supplyCounter = colorCounter
                tonerLevel = CInt(QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82401257)) / QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82400788)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & updateDate & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerID & ResourceStrings.GetString(82438990) & infoOid & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, updateTime, model, manufacturer, deviceSerial, supplyType, supplyColor, tonerID, supplyCounter, infoOid, tonerLevel)

            Catch ex As Exception
                ' This block records the device address and the exception message, without the
                ' fixed resource message that the save-failure blocks add.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alerts and events run outside the supply Try, so they are still gathered when a
            ' supply row fails.
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, deviceSerial, _deviceName, _deviceSerial, totalCounter)

            ' WriteXMLData and SaveInventoryReport share one Try, so a failure in the XML write
            ' skips the inventory save. The error is logged and the method returns normally.
            Try
                WriteXMLData(ipaddress, community, snmpVersion, manufacturer, model, deviceSerial, updateDate)

                SaveInventoryReport(_deviceName, _deviceSerial, updateDate, manufacturer, model, deviceSerial, extraInfo, description, status, location, contact, ipaddress, version, defaultInfo, defaultState)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException

            '-- Save the Error Message
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' An SnmpException not handled by an inner block lands here. Unlike in
            ' CollectPrinterCounters, it is written to _errorLog with the address and message
            ' before GravaLogError is called. Lines already added to the two lists stay there.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


End Class
