' Polls one printer over SNMP and turns the readings into log lines and stored records.
' PollPrinter14 first sends a single Get request and reads identity values from the response by
' position. It then gathers page counters and supply levels through repeated QueryValueInt and
' QueryValueText calls, each using the same ip, community and version. Counter lines go to
' _reportLines and per-supply lines to _detailLines; both shared lists are cleared at the start of
' each poll. SaveSupplyLevel, WriteXMLData and SaveInventoryReport receive the same derived
' values, and SNMP exceptions are recorded in _errorLog and written by GravaLogError.
Imports SnmpSharpNet
Imports TorneRo.Resources

Partial Public Class GetData

    'Informações das classes instanciadas globalmente


    Private Sub PollPrinter14(ByVal ip As String, ByVal comunnity As String, ByVal versao As String, ByVal snmpset As Boolean)
        ' The outer Try catches only SnmpException, so any other exception raised outside the
        ' inner Try blocks, such as from a late-bound read or a counter query, leaves the method
        ' and reaches the caller.
        Try
            Dim deviceDescription As String
            Dim deviceId As String
            Dim communityString As OctetString
            Dim agentParams As AgentParameters
            Dim request As Pdu
            ' result is typed Object, so every read from the response below is late bound through
            ' CallByName rather than checked at compile time.
            Dim result As Object
            Dim readTime As String
            Dim readDate As String
            Dim deviceType As String
            Dim defaultField1 As String
            Dim defaultField2 As String

            communityString = New OctetString(comunnity)

            ' The wrapped community string goes into one AgentParameters object that is reused for
            ' the Get request; its version is set in the Select Case below.
            agentParams = New AgentParameters(communityString)

            Dim tipoConsult As String

            ' Both default fields pass unchanged to SaveInventoryReport as its last two arguments.
            defaultField1 = ResourceStrings.GetString(82439336)
            defaultField2 = ResourceStrings.GetString(82439333)
            ' readTime goes into every log line and into WriteXMLData and SaveInventoryReport,
            ' while readDate is used only for SaveSupplyLevel; each value comes from its own
            ' DateTime.Now call.
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing both lists here means they hold only this poll's lines, since everything
            ' below appends to them.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so surrounding spaces
            ' and letter case do not matter. If it matches none of the three cases, neither the
            ' version nor result is set here.
            Select Case versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    ' The packet placed in result here is replaced by the response when Request
                    ' returns below.
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim snmp_ip As New SnmpSharpNet.IpAddress(ip)
            ' The target uses SNMP agent port 161, a 2000 ms timeout and one retry, in the order
            ' the UdpTarget constructor takes them.
            Dim target As New UdpTarget(CType(snmp_ip, System.Net.IPAddress), 161, 2000, 1)
            ' All identity values are asked for in one Get PDU. The readings below use positions 0
            ' to 7, which follow the order of these Adds; for example, position 3 is the fourth
            ' entry added.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82326636))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82329601))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            Try
                ' Finally closes the target even when Request throws, so the UDP socket is
                ' released before an SnmpException reaches the outer Catch.
                result = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Each value is read with three nested CallByName calls: a property of the response,
            ' the element at a zero-based position in it, then a property of that element, turned
            ' into text with ToString. Position 0 is the first VbList entry.
            deviceDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' deviceType is a fixed resource text, not a device reading.
            deviceType = ResourceStrings.GetString(82326873)
            ' The values at positions 1 and 2 are kept only as strings for SaveInventoryReport.
            Dim snmpValue1 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim snmpValue2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' tipoConsult starts empty, so a position-3 value that matches none of the five cases
            ' reaches SaveInventoryReport as an empty string.
            tipoConsult = String.Empty
            ' The value at position 3 is compared with five resource texts, and each match maps to
            ' its own resource text.
            Select Case CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027) : tipoConsult = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : tipoConsult = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : tipoConsult = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : tipoConsult = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : tipoConsult = ResourceStrings.GetString(82436943)
            End Select

            ' deviceId comes from position 4 and appears in every report and detail line and in
            ' every storage call below.
            deviceId = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim snmpValue5 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For positions 6 and 7, a resource text is removed from the string form before
            ' HexToString converts it; the results go to SaveInventoryReport.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Variáveis comuns a todos os registros inseridos
            Dim totalCount As Integer
            Dim secondCount As Integer

            ' Counters are fetched by separate QueryValueInt calls rather than read from the Get
            ' response.
            totalCount = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82327039))
            secondCount = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82329721))
            ' For example, a total of 1500 and a second count of 400 give a difference of 1100.
            Dim countDifference As Integer = (totalCount - secondCount)

            'prepara string de contador de impressões coloridas
            Dim colorCount As Integer
            colorCount = 0
            Dim colorCountA As Integer
            Dim colorCountB As Integer
            colorCountA = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82333139))
            colorCountB = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82333099))
            ' colorCount is the sum of the two color counters; for example, 200 and 300 give 500.
            ' Both parts are also logged on their own.
            colorCount = (colorCountB + colorCountA)

            'prepara string de contador de impressões monocromaticas
            Dim monoCountA As Integer
            Dim monoCountB As Integer
            Dim monoCount As Integer
            monoCount = 0
            monoCountA = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82330305))
            monoCountB = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82330265))
            ' monoCount is built from its two counters in the same way as colorCount.
            monoCount = (monoCountB + monoCountA)

            'adiciona registros da log comum
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(countDifference)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(secondCount)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & CStr(colorCount)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & CStr(colorCountB)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & CStr(colorCountA)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82327784) & CStr(monoCount)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330901) & CStr(monoCountB)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82331391) & CStr(monoCountA)))

            'prepara os dados para a log de toner
            'string
            Dim cyanDescription As String
            ' Each supply has its own Try with an empty Catch. A failure, including one in
            ' SaveSupplyLevel, silently skips that supply's detail line and storage, and the next
            ' supplies still run.
            Try
                ' The description query is the first call inside this Try, so if it fails the
                ' whole cyan supply is skipped.
                cyanDescription = QueryValueText(ip, comunnity, versao, ResourceStrings.GetString(82442369))
                Dim cyanPart As String = String.Empty
                Dim cyanExtra As String = String.Empty
                ' Type and color come from _dh, so each supply is tagged with values held by the
                ' class rather than read from the device.
                Dim cyanType As String = _dh.Toner
                'integer
                Dim cyanPercent As Integer
                Dim cyanLevel As Integer
                Dim cyanCapacity As Integer
                cyanLevel = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442309))
                cyanCapacity = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442339))
                ' Percent is level divided by capacity times 100, computed as a Double and rounded
                ' by CInt, which rounds halves to even: 45 of 60 gives 75, while 5 of 8 gives
                ' 62.5, stored as 62. A capacity of zero makes the quotient infinite or NaN, so
                ' CInt throws and the Catch skips this supply.
                cyanPercent = CInt((cyanLevel / cyanCapacity * 100))
                Dim cyanColor As String = _dh.Color_Cyan

                ' The detail line has eleven separator-joined fields: name, serial, readTime,
                ' deviceId, totalCount, description, part, extra, type, percent and color. Part
                ' and extra are empty here.
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & cyanDescription & ResourceStrings.GetString(82438990) & cyanPart & ResourceStrings.GetString(82438990) & cyanExtra & ResourceStrings.GetString(82438990) & cyanType & ResourceStrings.GetString(82438990) & CStr(cyanPercent) & ResourceStrings.GetString(82438990) & cyanColor))
                ' SaveSupplyLevel takes readDate rather than readTime, along with
                ' deviceDescription and deviceType. It runs after the detail line is added, so a
                ' failure inside it still leaves that line in _detailLines.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, deviceType, deviceId, cyanType, cyanColor, cyanDescription, totalCount, cyanPart, cyanPercent)
            Catch ex As Exception

            End Try

            'log de toner
            'string
            Dim magentaDescription As String
            Try
                ' Same steps as the cyan block, with magenta's own query keys and
                ' _dh.Color_Magenta.
                magentaDescription = QueryValueText(ip, comunnity, versao, ResourceStrings.GetString(82442279))
                Dim magentaPart As String = String.Empty
                Dim magentaExtra As String = String.Empty
                Dim magentaType As String = _dh.Toner
                'integer
                Dim magentaLevel As Integer
                Dim magentaPercent As Integer
                Dim magentaCapacity As Integer
                magentaLevel = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442715))
                magentaCapacity = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442745))
                ' The same percent rule as cyan applies: a zero capacity makes CInt throw, and
                ' only this supply is skipped.
                magentaPercent = CInt((magentaLevel / magentaCapacity * 100))
                Dim magentaColor As String = _dh.Color_Magenta

                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & magentaDescription & ResourceStrings.GetString(82438990) & magentaPart & ResourceStrings.GetString(82438990) & magentaExtra & ResourceStrings.GetString(82438990) & magentaType & ResourceStrings.GetString(82438990) & CStr(magentaPercent) & ResourceStrings.GetString(82438990) & magentaColor))
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, deviceType, deviceId, magentaType, magentaColor, magentaDescription, totalCount, magentaPart, magentaPercent)
            Catch ex As Exception

            End Try

            'log de toner
            'string
            Dim yellowDescription As String
            Try
                ' Same steps as the cyan block, with yellow's own query keys and _dh.Color_Yellow.
                yellowDescription = QueryValueText(ip, comunnity, versao, ResourceStrings.GetString(82437954))
                Dim yellowPart As String = String.Empty
                Dim yellowExtra As String = String.Empty
                Dim yellowType As String = _dh.Toner
                'integer
                Dim yellowLevel As Integer
                Dim yellowPercent As Integer
                Dim yellowCapacity As Integer
                yellowLevel = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82437894))
                yellowCapacity = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82437924))
                ' For example, level 30 of capacity 120 gives 25.
                yellowPercent = CInt((yellowLevel / yellowCapacity * 100))
                Dim yellowColor As String = _dh.Color_Yellow

                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & yellowDescription & ResourceStrings.GetString(82438990) & yellowPart & ResourceStrings.GetString(82438990) & yellowExtra & ResourceStrings.GetString(82438990) & yellowType & ResourceStrings.GetString(82438990) & CStr(yellowPercent) & ResourceStrings.GetString(82438990) & yellowColor))
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, deviceType, deviceId, yellowType, yellowColor, yellowDescription, totalCount, yellowPart, yellowPercent)
            Catch ex As Exception

            End Try

            'log de toner
            'string
            Dim blackDescription As String
            Try
                ' Same steps as the cyan block, with black's own query keys and _dh.Color_Black.
                blackDescription = QueryValueText(ip, comunnity, versao, ResourceStrings.GetString(82442932))
                Dim blackPart As String = String.Empty
                Dim blackExtra As String = String.Empty
                Dim blackType As String = _dh.Toner
                'integer
                Dim blackLevel As Integer
                Dim blackCapacity As Integer
                Dim blackPercent As Integer
                blackLevel = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442856))
                blackCapacity = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82442902))
                ' For example, level 1 of capacity 8 gives 12.5, which CInt rounds to 12.
                blackPercent = CInt((blackLevel / blackCapacity * 100))
                Dim blackColor As String = _dh.Color_Black

                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & blackDescription & ResourceStrings.GetString(82438990) & blackPart & ResourceStrings.GetString(82438990) & blackExtra & ResourceStrings.GetString(82438990) & blackType & ResourceStrings.GetString(82438990) & CStr(blackPercent) & ResourceStrings.GetString(82438990) & blackColor))
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, deviceType, deviceId, blackType, blackColor, blackDescription, totalCount, blackPart, blackPercent)
            Catch ex As Exception

            End Try

            'Log de toner de descarte
            'string
            Dim wasteDescription As String
            Try
                ' The waste block queries a description and a single level with no capacity, so no
                ' percentage is computed.
                wasteDescription = QueryValueText(ip, comunnity, versao, ResourceStrings.GetString(82442826))
                Dim wastePart As String = String.Empty
                Dim wasteExtra As String = String.Empty
                Dim wasteType As String = _dh.Waste_Toner
                Dim wasteLevel As Integer
                wasteLevel = QueryValueInt(ip, comunnity, versao, ResourceStrings.GetString(82443236))
                Dim wasteColor As String = _dh.Color_Na

                ' The raw waste level takes the percent field's place in the detail line and in
                ' SaveSupplyLevel, and the color is _dh.Color_Na.
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & wasteDescription & ResourceStrings.GetString(82438990) & wastePart & ResourceStrings.GetString(82438990) & wasteExtra & ResourceStrings.GetString(82438990) & wasteType & ResourceStrings.GetString(82438990) & CStr(wasteLevel) & ResourceStrings.GetString(82438990) & wasteColor))
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, deviceType, deviceId, wasteType, wasteColor, wasteDescription, totalCount, wastePart, wasteLevel)
            Catch ex As Exception

            End Try

            'retrieve alert and events
            Alertas = GetDeviceAlerts(ip, comunnity, versao)
            ' Alerts come from this class's GetDeviceAlerts, and events come from the
            ' _deviceEvents object, which also receives deviceId, name, serial and totalCount.
            ' Both calls sit outside any inner Try, so only an SnmpException from them is handled
            ' by the outer Catch.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunnity, versao, deviceId, _deviceName, _deviceSerial, totalCount)

            ' If WriteXMLData throws, SaveInventoryReport does not run for this poll.
            Try
                ' WriteXMLData receives readTime and the type, description and id;
                ' SaveInventoryReport receives the remaining Get values together with ip and both
                ' default fields.
                WriteXMLData(ip, comunnity, versao, deviceType, deviceDescription, deviceId, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, deviceType, deviceDescription, deviceId, snmpValue5, snmpValue2, tipoConsult, hexValue6, hexValue7, ip, snmpValue1, defaultField1, defaultField2)
            Catch ex As Exception
                ' The error entry starts and ends with the same resource text, with timestamped
                ' lines between them. GravaLogError is called only after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add((Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message))
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException reaching here, such as one from the Get request, is logged with the
            ' ip and the message. If the first request fails, both lists stay empty because they
            ' were cleared earlier.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add((Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791)))
            _errorLog.Add((Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip))
            _errorLog.Add((Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message))
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
