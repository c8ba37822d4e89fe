' Collects status and counter readings from a network printer over SNMP and, in
' ParseCanonCounters, from a counter XML document returned by CanonWebCounter_XML. It turns these
' readings into delimited report lines and saved records. PollDeviceStatus and ParseCanonCounters
' are separate per-device entry points: each clears the shared _reportLines list, fills it, saves
' inventory and XML data, then sets Alertas and Eventos. Only ParseCanonCounters calls
' ReadInkLevels, which appends one line per colour to _detailLines and saves each level. Device
' name and serial are read from the class fields _deviceName and _deviceSerial at each use.
Imports SnmpSharpNet
Imports System.Xml

Partial Public Class GetData

#Region " Variables "

#End Region

#Region " Sub de Execução "

    ''' <summary>
    ''' Polls one device with a single SNMP Get of three identifiers, builds one report line, saves
    ''' XML and inventory data, then sets Alertas and Eventos. Only SnmpException is caught at this
    ''' level, so an InvalidCastException from CInt on a non-numeric third value leaves the method.
    ''' </summary>
    Private Sub PollDeviceStatus(ByVal deviceIp As String, ByVal community As String, ByVal version As String)
        Try

            Dim communityString As New OctetString(community) ' Comunidade do SNMP
            Dim agentParams As New AgentParameters(communityString) ' Cria um agente SNMP de acordo com a comunidade

            Dim devicenetwork As String
            Dim devicetime As String
            Dim packet As Object
            Dim request As Pdu

            Dim deviceCommon As String
            Dim deviceAlert As String
            Dim deviceStatus As Integer

            ' Both defaults are resource strings passed unchanged as the last two arguments of
            ' SaveInventoryReport; the time default comes from a different resource than the one
            ' ParseCanonCounters uses.
            Dim defaultIp As String = ResourceStrings.GetString(82443000)
            Dim defaultTime As String = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, before the request, so the report line, the XML data
            ' and the inventory record all carry the same time even when the request waits out its
            ' timeout.
            devicetime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Limpa a array de dados
            _reportLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so surrounding spaces
            ' and letter case don't affect the match. If no case matches, agentParams keeps the
            ' version its constructor set. The packet object chosen here is replaced by the
            ' response below, so only the agent version carries forward.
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

            Dim ip As New IpAddress(deviceIp) ' Aplica o IP que será utilizado
            ' The standard SNMP port 161, a 2000 ms timeout and one retry mean an unresponsive
            ' device costs about two tries of two seconds before the library raises an
            ' SnmpException, handled by the outer Catch.
            Dim target As New UdpTarget(ip, 161, 2000, 1) ' Cria requisição

            ' Inicia polling
            ' ------------------------------------------------------------------------------------------------------------------
            request = New Pdu(PduType.Get)

            ' All three identifiers go into one Get, and an SNMP response returns them in request
            ' order. The reads below take positions 0, 1 and 2 to match this order.
            request.VbList.Add(ResourceStrings.GetString(82386131))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82439498))

            ' Finally closes the UDP target whether the request succeeds or throws; an exception
            ' still reaches the outer Catch after the close.
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Each read walks three late-bound members named by resource strings, passes the
            ' position to the middle member, and turns the result into text; CallByName is needed
            ' because packet is typed as Object. Position 0 goes only to storage and not to the
            ' report line.
            deviceCommon = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            devicenetwork = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt accepts numeric text, rounding a decimal to the nearest integer, and throws
            ' InvalidCastException on anything else.
            deviceStatus = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' The alert value is a fixed resource string, not a device reading; it is passed to
            ' both save calls.
            deviceAlert = ResourceStrings.GetString(82390056)

            ' The line joins name, serial, time and network with one separator resource, then a
            ' different label resource before the status. With separator S and label L, the line
            ' reads name S serial S time S network L status.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82436922) & deviceStatus)

            ' A failure in either save is logged and swallowed, so alerts and events are still
            ' collected. If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try

                ' Five descriptive fields, and the field after the IP, are empty strings here;
                ' ParseCanonCounters fills those positions with device values.
                WriteXMLData(deviceIp, community, version, deviceAlert, deviceCommon, devicenetwork, devicetime)

                SaveInventoryReport(_deviceName, _deviceSerial, devicetime, deviceAlert, deviceCommon, devicenetwork, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, deviceIp, String.Empty, defaultIp, defaultTime)

            Catch ex As Exception

                ' The error block is framed by the same resource line before and after. Each
                ' middle line starts with the current time in the shared format.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs only after all four lines are in _errorLog.
                GravaLogError()

            End Try

            ' Obtendo Alertas
            Alertas = GetDeviceAlerts(deviceIp, community, version)

            ' Obtendo Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, version, devicenetwork, _deviceName, _deviceSerial, deviceStatus)


        Catch ex As SnmpException

            ' An SNMP failure gets the same framing as a save failure, with the device IP on its
            ' own line. Because the Catch skips the rest of the Try, Alertas and Eventos are not
            ' updated on this path.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try


    End Sub

    ''' <summary>
    ''' Builds ten report lines for a device whose counters come from an XML document. SNMP text
    ''' queries supply the identity fields, and an SNMP integer query is the fallback for the main
    ''' counter. A counter stays 0 when its node is missing or its text is not numeric. After the
    ''' report lines are built, the method saves ink levels, inventory and XML data, and it fetches
    ''' alerts and events even when the XML cannot be parsed.
    ''' </summary>
    Private Sub ParseCanonCounters(ByVal deviceIp As String, ByVal community As String, ByVal version As String)
        Try

            Dim devicenetwork As String
            Dim devicetime As String
            Dim devicexml As XmlDocument
            Dim devicestatus As Integer
            Dim devicecommon As String
            Dim devicecharge As Integer
            Dim devicedoose As Integer
            Dim counterXml As String
            Dim eventStatus As Integer
            Dim deviceeject As Integer
            Dim devicecopos As Integer
            Dim deviceclosed As Integer
            Dim deviceopen As Integer
            Dim devicesheet As Integer
            Dim devicebin As Integer
            Dim devicetotal As Integer
            Dim devicealert As String

            Dim defaultIp As String = ResourceStrings.GetString(82443000)
            ' The time default uses a different resource than in PollDeviceStatus; both defaults
            ' go straight to SaveInventoryReport.
            Dim defaultTime As String = ResourceStrings.GetString(82437233)

            devicetime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Limpa a array de dados
            _reportLines.Clear()

            ' Five separate SNMP text queries run before the XML is fetched; the first two use the
            ' same identifiers PollDeviceStatus reads at positions 0 and 1. The three extra values
            ' go only to SaveInventoryReport, as its 7th, 13th and 8th arguments.
            devicecommon = QueryValueText(deviceIp, community, version, ResourceStrings.GetString(82386131))
            devicenetwork = QueryValueText(deviceIp, community, version, ResourceStrings.GetString(82390088))
            Dim deviceInfo1 As String = QueryValueText(deviceIp, community, version, ResourceStrings.GetString(82390491))
            Dim deviceInfo2 As String = QueryValueText(deviceIp, community, version, ResourceStrings.GetString(82439233))
            Dim deviceInfo3 As String = QueryValueText(deviceIp, community, version, ResourceStrings.GetString(82442456))
            ' The raw XML is traced before parsing, so it is in the trace log even when LoadXml
            ' fails.
            counterXml = CanonWebCounter_XML(deviceIp)

            _logger.TraceLog(ResourceStrings.GetString(82390458), counterXml)

            ' eventStatus stays 0 unless execution reaches its assignment after the report lines.
            ' A failure in LoadXml or while building those lines therefore sends 0 to the event
            ' query.
            eventStatus = 0

            Try

                ' Each counter is reset here. The per-node Try blocks below leave a counter at 0
                ' when its read fails, so a missing node is reported as 0 instead of stopping the
                ' report.
                devicestatus = 0
                devicecharge = 0
                deviceeject = 0
                devicecopos = 0
                deviceclosed = 0
                deviceopen = 0
                devicedoose = 0
                devicesheet = 0
                devicebin = 0
                devicetotal = 0

                devicexml = New XmlDocument

                ' LoadXml throws on empty or malformed text. The Catch at the end of this block
                ' then handles it, which skips every report line, the ink levels and both saves,
                ' while alerts and events still run.
                devicexml.LoadXml(counterXml)

                Try

                    ' Each counter is read through three chained SelectSingleNode calls with
                    ' resource paths. If any step finds no node, the next call runs on Nothing and
                    ' throws. Assigning InnerText to an Integer relies on implicit conversion, so
                    ' non-numeric text also throws.
                    devicestatus = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390421)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390399)) _
                       .InnerText

                    ' devicetotal copies the status only on this success path. On the fallback
                    ' below, devicetotal stays 0, so the second report line shows 0 while the
                    ' first shows the SNMP value.
                    devicetotal = devicestatus

                Catch

                    ' The fallback queries the same identifier PollDeviceStatus reads at position
                    ' 2. An exception thrown here escapes this Catch and reaches the block's
                    ' general Catch, which skips the whole report.
                    devicestatus = QueryValueInt(deviceIp, community, version, ResourceStrings.GetString(82439498))

                End Try

                Try

                    ' The remaining counters have no SNMP fallback and keep 0 on any read failure.
                    ' This one and the next three share the two parent nodes of the status
                    ' counter.
                    devicecharge = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390421)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390371)) _
                       .InnerText

                Catch

                End Try

                Try

                    deviceeject = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390421)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390356)) _
                       .InnerText

                Catch

                End Try

                Try

                    devicedoose = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390421)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390328)) _
                       .InnerText

                Catch

                End Try

                Try

                    devicesheet = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390421)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390314)) _
                       .InnerText

                Catch

                End Try

                Try

                    ' Each of the last four counters uses its own second-level node under the
                    ' shared root.
                    deviceclosed = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390303)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390276)) _
                       .InnerText

                Catch

                End Try

                Try

                    devicecopos = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390775)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390738)) _
                       .InnerText

                Catch

                End Try

                Try

                    deviceopen = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390724)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390698)) _
                       .InnerText

                Catch

                End Try

                Try

                    devicebin = devicexml.SelectSingleNode(ResourceStrings.GetString(82390436)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390672)) _
                       .SelectSingleNode(ResourceStrings.GetString(82390659)) _
                       .InnerText

                Catch

                End Try

                ' The alert is the same fixed resource string used in PollDeviceStatus.
                devicealert = ResourceStrings.GetString(82390056)

                ' The first line reports the status counter plus devicedoose, e.g. 1200 and 300
                ' give 1500, and the eighth line repeats devicedoose alone. CType converts the
                ' result after the integer addition, so the values are added, not concatenated.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82436922) & CType(devicestatus + devicedoose, String))
                ' All ten lines share the same prefix and differ only in the label resource and
                ' the value, in a fixed order.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82443833) & devicetotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82443894) & devicecharge)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82443870) & deviceeject)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82437538) & devicecopos)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82437526) & deviceclosed)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82437499) & deviceopen)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82390642) & CType(devicedoose, String))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82390617) & CType(devicesheet, String))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & devicenetwork & ResourceStrings.GetString(82437485) & CType(devicebin, String))

                ' eventStatus takes the status as read from the XML or from the SNMP fallback.
                eventStatus = devicestatus

                ' ReadInkLevels receives devicestatus and deviceeject as the status values it
                ' writes into the supply lines. It catches its own errors, so a failed ink query
                ' doesn't stop the saves below.
                ReadInkLevels(deviceIp, community, version, devicecommon, devicenetwork, devicestatus, deviceeject)

                ' The order here is inventory first, then XML, the reverse of PollDeviceStatus. A
                ' failure in SaveInventoryReport skips WriteXMLData and lands in the Catch below.
                SaveInventoryReport(_deviceName, _deviceSerial, devicetime, devicealert, devicecommon, devicenetwork, deviceInfo1, deviceInfo3, String.Empty, String.Empty, String.Empty, deviceIp, deviceInfo2, defaultIp, defaultTime)

                ' Saving to .xml extended
                WriteXMLData(deviceIp, community, version, devicealert, devicecommon, devicenetwork, devicetime)

            Catch ex As Exception

                ' Only the message is traced here; the raw XML was already traced earlier under
                ' the same category.
                _logger.TraceLog(ResourceStrings.GetString(82390458), ResourceStrings.GetString(82390607) & ex.Message)

            End Try

            ' Obtendo Alertas
            Alertas = GetDeviceAlerts(deviceIp, community, version)

            ' Obtendo Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, version, devicenetwork, _deviceName, _deviceSerial, eventStatus)

        Catch ex As SnmpException

            ' This handles an SnmpException thrown before the inner block, in which case alerts
            ' and events are skipped. Both trace entries use a category built from the device IP.
            _logger.TraceLog(deviceIp & ResourceStrings.GetString(82390571), ResourceStrings.GetString(82390548))
            _logger.TraceLog(deviceIp & ResourceStrings.GetString(82390571), ex.Message)

        End Try

    End Sub

#End Region

#Region " Rotinas XML "

    ''' <summary>
    ''' Reads four colour supplies with one SNMP Get of twelve identifiers, three per colour, and
    ''' converts each to a percentage. For each colour it appends a detail line and saves a record,
    ''' in black, cyan, magenta, yellow order. An exception stops the remaining colours, but earlier
    ''' ones stay in _detailLines and storage. _detailLines is appended to here and never cleared.
    ''' </summary>
    Private Sub ReadInkLevels(ByVal deviceIp As String, ByVal community As String, ByVal version As String, ByVal deviceCommon As String, ByVal deviceNetwork As String, ByVal deviceStatus As Integer, ByVal deviceEject As Integer)

        Try

            Dim packet As Object
            Dim request As Pdu

            Dim supplyValue As String
            Dim supplyDescription As String
            Dim supplyColor As String
            Dim supplyType As String
            Dim supplyLevel As Integer
            Dim devicetime As String
            Dim supplyPart As String

            Dim communityString As New OctetString(community) ' Comunidade do SNMP

            Dim agentParams As New AgentParameters(communityString) ' Cria um agente SNMP de acordo com a comunidade

            ' This timestamp uses a different format resource from the report lines, and it is
            ' taken later than the caller's devicetime.
            devicetime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Same version selection as in PollDeviceStatus; the packet object is replaced by the
            ' response anyway.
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

            Dim ip As New IpAddress(deviceIp) ' Aplica o IP que será utilizado
            ' Same port, 2000 ms timeout and single retry as the status poll.
            Dim target As New UdpTarget(ip, 161, 2000, 1) ' Cria requisição

            ' Inicia polling
            ' ------------------------------------------------------------------------------------------------------------------
            request = New Pdu(PduType.Get)

            ' The response positions 0 to 11 are read in groups of three. For k = 0, 3, 6, 9,
            ' position k is the supply value, k+1 is the divisor of the level and k+2 is its
            ' dividend.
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

            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Description and part are always empty; colour and type come from _dh.
            supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            supplyDescription = String.Empty
            supplyColor = _dh.Color_Black
            supplyType = _dh.Ink_Cartridge
            supplyPart = String.Empty
            ' Level is position 2 divided by position 1, times 100, and CInt rounds to the nearest
            ' integer with ties to even. For example, 450 over 1500 gives 30, and 1 over 8 gives
            ' 12.5, stored as 12. A divisor of 0 gives an infinite or NaN Double, and CInt then
            ' throws, so no line is written for this or any later colour.
            supplyLevel = CInt(CDbl(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
            ' The fields are name, serial, time, network, status, supply value, description, part,
            ' type, level and colour, all joined by the shared separator resource.
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & deviceNetwork & ResourceStrings.GetString(82438990) & deviceStatus & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
            ' The alert argument is the same fixed resource string the callers use as devicealert.
            SaveSupplyLevel(_deviceName, _deviceSerial, devicetime, deviceCommon, ResourceStrings.GetString(82390056), deviceNetwork, supplyType, supplyColor, supplyValue, deviceStatus, supplyDescription, supplyLevel)
            ' Cyan follows the same pattern with positions 3, 4 and 5.
            supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            supplyDescription = String.Empty
            supplyColor = _dh.Color_Cyan
            supplyType = _dh.Ink_Cartridge
            supplyPart = String.Empty
            supplyLevel = CInt(CDbl(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
            ' Unlike the black entry, the status field here and in SaveSupplyLevel takes
            ' deviceEject. The magenta and yellow entries do the same.
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & deviceNetwork & ResourceStrings.GetString(82438990) & deviceEject & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, devicetime, deviceCommon, ResourceStrings.GetString(82390056), deviceNetwork, supplyType, supplyColor, supplyValue, deviceEject, supplyDescription, supplyLevel)
            ' Magenta uses positions 6, 7 and 8.
            supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
            supplyDescription = String.Empty
            supplyColor = _dh.Color_Magenta
            supplyType = _dh.Ink_Cartridge
            supplyPart = String.Empty
            supplyLevel = CInt(CDbl(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & deviceNetwork & ResourceStrings.GetString(82438990) & deviceEject & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, devicetime, deviceCommon, ResourceStrings.GetString(82390056), deviceNetwork, supplyType, supplyColor, supplyValue, deviceEject, supplyDescription, supplyLevel)
            ' Yellow uses positions 9, 10 and 11.
            supplyValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
            supplyDescription = String.Empty
            supplyColor = _dh.Color_Yellow
            supplyType = _dh.Ink_Cartridge
            supplyPart = String.Empty
            supplyLevel = CInt(CDbl(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & devicetime & ResourceStrings.GetString(82438990) & deviceNetwork & ResourceStrings.GetString(82438990) & deviceEject & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, devicetime, deviceCommon, ResourceStrings.GetString(82390056), deviceNetwork, supplyType, supplyColor, supplyValue, deviceEject, supplyDescription, supplyLevel)

        Catch ex As Exception

            ' Failures anywhere in the method, including the SNMP request, are traced with their
            ' message and not rethrown, so ParseCanonCounters goes on to its saves.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82391003) & ex.Message)

        End Try

    End Sub


#End Region

End Class
