' Reads a printer's status, page counters and supply levels over SNMP and turns them into
' delimited report lines, supply records, alerts, events, an XML file and an inventory record.
' QueryDeviceStatus6 sends one Get request carrying eighteen OIDs and reads the reply by position.
' CollectDeviceData13 instead fetches each value through its own QueryValueText or QueryValueInt
' call and records five supplies. Both clear the shared _reportLines and _detailLines lists first,
' then finish with GetDeviceAlerts, _deviceEvents.GetDeviceAlerts, WriteXMLData and
' SaveInventoryReport in that order. ProbeDevice reads one value and calls PollDevice89 only when
' its first ';'-separated part matches a fixed string.
Imports SnmpSharpNet

Partial Public Class GetData


#Region "Declarations"

    'FIELDS

    'CONNECTION PROPS

    'SYSTEM VARS

#End Region

    ''' <summary>
    ''' Collects one device in a single round trip and fills the six counter report lines, at most
    ''' one toner detail line, the alerts, the events and the inventory output.
    ''' </summary>
    Private Sub QueryDeviceStatus6(ByVal ip As String, ByVal strcommunity As String, ByVal versaoSnmp As String, ByVal _enableLog As Boolean)

        ' Only SnmpException is caught at this level. A non-numeric counter or a reply shorter
        ' than eighteen bindings raises a different exception, which goes to the caller with no
        ' output beyond what was already written.
        Try
            ' Declared as Object so that the later .Pdu.VbList accesses on the Request result are
            ' bound at run time.
            Dim osnmp As Object
            Dim vPdu As Pdu
            Dim xdonosHex, vDataelog, vDescStatus, vCodeStatus As String
            Dim tSnmpParameter As AgentParameters
            Dim vNumPag As Integer
            Dim vModelo, vFabricante, vSnmpVersion, vCartucho As String
            Dim vTotalNivelPreto As Integer

            Dim voctComm As New OctetString(strcommunity)
            tSnmpParameter = New AgentParameters(voctComm)

            ' The two extra fields are not used here except to be handed unchanged to
            ' SaveInventoryReport.
            Dim vCampoExtra1 As String = ResourceStrings.GetString(82439336)
            Dim vCampoExtra2 As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are taken with different formats. vDataelog goes into the report,
            ' detail, XML and inventory output, while vDataStr goes only to SaveSupplyLevel.
            vDataelog = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim vDataStr As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first makes the lists hold only this device's lines. Adding to them without
            ' clearing would append to whatever the previous device left.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming the input means callers may pass the version with any
            ' letter case or surrounding spaces.
            vSnmpVersion = versaoSnmp.ToUpper.Trim

            ' The packet created in each branch is replaced by the object Request returns, so the
            ' lasting effect of this Select is the Version setting. With no match, Version keeps
            ' whatever AgentParameters starts with.
            Select Case vSnmpVersion
                Case ResourceStrings.GetString(82414588)
                    tSnmpParameter.Version = SnmpVersion.Ver1
                    osnmp = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    tSnmpParameter.Version = SnmpVersion.Ver2
                    osnmp = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    tSnmpParameter.Version = SnmpVersion.Ver3
                    osnmp = New SnmpV3Packet
            End Select


            Dim Sloc As New IpAddress(ip)

            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim MyTarget As New UdpTarget(Sloc, 161, 2000, 1)


            vPdu = New Pdu(PduType.Get)

            ' The order of these eighteen Adds fixes the reply indices read below. Inserting or
            ' removing an OID shifts every later VbList index, including 11 to 13 in the toner
            ' block and 14 to 17 in the counters.
            vPdu.VbList.Add(ResourceStrings.GetString(82412720))
            vPdu.VbList.Add(ResourceStrings.GetString(82386131))
            vPdu.VbList.Add(ResourceStrings.GetString(82439209))
            vPdu.VbList.Add(ResourceStrings.GetString(82436139))
            vPdu.VbList.Add(ResourceStrings.GetString(82346057))
            vPdu.VbList.Add(ResourceStrings.GetString(82346028))
            vPdu.VbList.Add(ResourceStrings.GetString(82397990))
            vPdu.VbList.Add(ResourceStrings.GetString(82398015))
            vPdu.VbList.Add(ResourceStrings.GetString(82346648))
            vPdu.VbList.Add(ResourceStrings.GetString(82352558))
            vPdu.VbList.Add(ResourceStrings.GetString(82353327))
            vPdu.VbList.Add(ResourceStrings.GetString(82442369))
            vPdu.VbList.Add(ResourceStrings.GetString(82442339))
            vPdu.VbList.Add(ResourceStrings.GetString(82442309))
            vPdu.VbList.Add(ResourceStrings.GetString(82347246))
            vPdu.VbList.Add(ResourceStrings.GetString(82346611))
            vPdu.VbList.Add(ResourceStrings.GetString(82347300))
            vPdu.VbList.Add(ResourceStrings.GetString(82347338))

            Try
                ' The Finally closes the UDP target whether Request returns or throws, so a
                ' timeout does not leave the socket open.
                osnmp = MyTarget.Request(vPdu, tSnmpParameter)
            Finally
                MyTarget.Close()
            End Try

            ' Values are read by position, which relies on the reply keeping the request's binding
            ' order.
            vModelo = osnmp.Pdu.VbList(0).Value.ToString
            ' The manufacturer is a fixed string rather than a reply value.
            vFabricante = ResourceStrings.GetString(82433515)
            Dim vNomeImpressora As String = osnmp.Pdu.VbList(1).Value.ToString
            Dim vDescricao As String = osnmp.Pdu.VbList(2).Value.ToString

            vDescStatus = String.Empty
            vCodeStatus = osnmp.Pdu.VbList(3).Value.ToString

            ' Five known codes map to a description. Any other code leaves vDescStatus empty, and
            ' that empty value is what SaveInventoryReport receives.
            Select Case vCodeStatus
                Case ResourceStrings.GetString(82437027)
                    vDescStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vDescStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vDescStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vDescStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vDescStatus = ResourceStrings.GetString(82436943)
            End Select

            xdonosHex = osnmp.Pdu.VbList(4).Value.ToString
            Dim vSerial As String = osnmp.Pdu.VbList(5).Value.ToString
            ' A fixed substring is stripped from the raw value before HexToString decodes it.
            ' Index 7 is handled the same way.
            Dim vHexPrinter As String = HexToString(osnmp.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vIPimpressora As String = HexToString(osnmp.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt on a non-numeric string throws InvalidCastException, which the SnmpException
            ' handler does not catch.
            vNumPag = CInt(osnmp.Pdu.VbList(8).Value.ToString)
            Dim vContador2 As Integer = CInt(osnmp.Pdu.VbList(9).Value.ToString)
            Dim vContador3 As Integer = CInt(osnmp.Pdu.VbList(10).Value.ToString)
            Dim vContador4 As Integer = CInt(osnmp.Pdu.VbList(14).Value.ToString)
            Dim vContador5 As Integer = CInt(osnmp.Pdu.VbList(15).Value.ToString)
            ' The total is the sum of two separate counters, indices 16 and 17. Indices 11 to 13
            ' are skipped here because the toner block reads them.
            Dim vContadorTotal As Integer = CInt(osnmp.Pdu.VbList(16).Value.ToString) + CInt(osnmp.Pdu.VbList(17).Value.ToString)

            ' Each report line has the same prefix: device name, serial, timestamp and the index-4
            ' value, joined by the separator resource. A label resource then sits between that
            ' prefix and the count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82436922) & vNumPag)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82437526) & vContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82437538) & vContador3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82380239) & vContador4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82390642) & vContador5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82437485) & vContadorTotal)

            ' Toner data is optional. Any failure reading indices 11 to 13 or writing the toner
            ' record is logged and swallowed, and the counter lines above remain. SaveSupplyLevel
            ' runs before the detail line is added, so if it throws, no detail line is produced.
            Try
                vCartucho = osnmp.Pdu.VbList(11).Value.ToString

                Dim vSaida1 As String = String.Empty
                Dim vSaida2 As String = String.Empty
                Dim vFonte As String = _dh.Toner

                ' Computes the level as (index 13 / index 12) * 100 in floating point, then rounds
                ' with CInt. For example, 3000 / 8000 * 100 = 37.5 rounds to 38, since CInt rounds
                ' halves to even. A zero at index 12 gives Infinity or NaN, which CInt rejects
                ' with an exception caught below.
                vTotalNivelPreto = CInt(CInt(osnmp.Pdu.VbList(13).Value.ToString) / CInt(osnmp.Pdu.VbList(12).Value.ToString) * 100)

                Dim vCorToner As String = _dh.Color_Black

                SaveSupplyLevel(_deviceName, _deviceSerial, vDataStr, vModelo, vFabricante, xdonosHex, _dh.Toner, _dh.Color_Black, vCartucho, vNumPag, CStr(_dh.Spl_Serial_Doc), vTotalNivelPreto)

                ' The detail line keeps fixed column positions. vSaida1 and vSaida2 are always
                ' empty here, so their columns hold nothing between separators.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & xdonosHex & ResourceStrings.GetString(82438990) & vNumPag & ResourceStrings.GetString(82438990) & vCartucho & ResourceStrings.GetString(82438990) & vSaida1 & ResourceStrings.GetString(82438990) & vSaida2 & ResourceStrings.GetString(82438990) & vFonte & ResourceStrings.GetString(82438990) & vTotalNivelPreto & ResourceStrings.GetString(82438990) & vCorToner)
            Catch ex As Exception
                _logger.TraceLog(ip, ResourceStrings.GetString(82357125))
                _logger.TraceLog(ip, ex.Message)
            End Try

            ' Alerts and events are gathered whether or not the toner block succeeded.
            Alertas = GetDeviceAlerts(ip, strcommunity, versaoSnmp)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, strcommunity, versaoSnmp, xdonosHex, _deviceName, _deviceSerial, vNumPag)

            ' XML is written first, so an exception in WriteXMLData also skips
            ' SaveInventoryReport.
            Try
                WriteXMLData(ip, strcommunity, versaoSnmp, vFabricante, vModelo, xdonosHex, vDataelog)
                SaveInventoryReport(_deviceName, _deviceSerial, vDataelog, vFabricante, vModelo, xdonosHex, vSerial, vDescricao, vDescStatus, vHexPrinter, vIPimpressora, ip, vNomeImpressora, vCampoExtra1, vCampoExtra2)
            Catch ex As Exception
                _logger.TraceLog(ip, ResourceStrings.GetString(82357094))
                _logger.TraceLog(ip, ex.Message)
            End Try

        Catch tEx As SnmpException
            ' Logs a fixed message and then the exception text, both keyed by the device IP.
            _logger.TraceLog(ip, ResourceStrings.GetString(82357053))
            _logger.TraceLog(ip, tEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Collects one device with a separate query per value. It fills eleven counter report lines
    ''' and records four toner colours plus a waste-toner supply. It writes no detail line of its
    ''' own.
    ''' </summary>
    Private Sub CollectDeviceData13(ByVal ip As String, ByVal strcommunity As String, ByVal versaoSnmp As String, ByVal _enableLog As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82432068), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is set to a fixed value before any query runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82432068), ResourceStrings.GetString(82379712))

            Dim vDonosHex, vDataelog As String
            Dim vFabricante As String = ResourceStrings.GetString(82433515)
            ' The model is a fixed string, the same resource used as the first argument of the
            ' trace calls in this method, not a value read from the device.
            Dim vModelo As String = ResourceStrings.GetString(82432068)
            vDonosHex = QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82357710))
            Dim vNumPag, vContador6 As Integer
            Dim vDescStatus, vDataStr, vCodeStatus As String
            Dim vNomeImpressora As String = QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82439233))
            Dim vDescricao As String = QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82442456))
            ' Same strip-then-HexToString decoding as in QueryDeviceStatus6. The next line does
            ' the same for another OID.
            Dim vHexPrinter As String = HexToString(QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vIPimpressora As String = HexToString(QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vSerial As String = QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82357666))
            vDataelog = Format(Date.Now, ResourceStrings.GetString(82439080))
            vDataStr = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim vCampoExtra1 As String = ResourceStrings.GetString(82443000)
            Dim vCampoExtra2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82432068), ResourceStrings.GetString(82379703))

            ' Each counter comes from its own QueryValueInt call, so there is no positional
            ' coupling here. Changing one OID affects only its own variable.
            vNumPag = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82346648))
            Dim vContador7 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352634))
            vContador6 = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352596))
            Dim vContador3 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82346689))
            Dim vContador2 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352558))
            Dim vContador8 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352349))
            ' The total again sums two counters, each fetched by its own query.
            Dim vContadorTotal As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82355381)) + QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82355342))
            Dim vContador4 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352505))
            Dim vContador9 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82355291))
            Dim vContador10 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82355253))
            Dim vContador5 As Integer = QueryValueInt(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82352467))

            _logger.TraceLog(ResourceStrings.GetString(82432068), ResourceStrings.GetString(82379679))

            vDescStatus = String.Empty
            vCodeStatus = QueryValueText(ip, strcommunity, versaoSnmp, ResourceStrings.GetString(82442432))

            ' Same five-code mapping, using the same resource strings as QueryDeviceStatus6. An
            ' unknown code leaves vDescStatus empty.
            Select Case vCodeStatus
                Case ResourceStrings.GetString(82437027)
                    vDescStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vDescStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vDescStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vDescStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vDescStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Eleven lines share the prefix of name, serial, timestamp and the first queried
            ' value. vContador6 comes before vContador7 in the output even though it was fetched
            ' after it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82436922) & vNumPag)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82443870) & vContador6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82443894) & vContador7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82437526) & vContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82437538) & vContador3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82437499) & vContador8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82380239) & vContador4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82380222) & vContador9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82380196) & vContador10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82390642) & vContador5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vDataelog & ResourceStrings.GetString(82438990) & vDonosHex & ResourceStrings.GetString(82437485) & vContadorTotal)

            _logger.TraceLog(ResourceStrings.GetString(82432068), ResourceStrings.GetString(82379655))

            ' One supply record per call, all sharing the page count, vContador6 and the identity
            ' fields. The four toner calls pass the same resource string twice, and only the
            ' colour constant and OIDs change between them.
            RecordSupplyLevels(ip, strcommunity, versaoSnmp, vDataStr, vNumPag, vContador6, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, vModelo, vFabricante, _deviceSerial, vDonosHex)
            RecordSupplyLevels(ip, strcommunity, versaoSnmp, vDataStr, vNumPag, vContador6, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, vModelo, vFabricante, _deviceSerial, vDonosHex)
            RecordSupplyLevels(ip, strcommunity, versaoSnmp, vDataStr, vNumPag, vContador6, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, vModelo, vFabricante, _deviceSerial, vDonosHex)
            RecordSupplyLevels(ip, strcommunity, versaoSnmp, vDataStr, vNumPag, vContador6, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, vModelo, vFabricante, _deviceSerial, vDonosHex)
            ' The waste-toner call differs from the toner calls. It passes two different resource
            ' strings, _dh.Waste_Toner as the supply type, and _dh.Color_Na as its colour.
            RecordSupplyLevels(ip, strcommunity, versaoSnmp, vDataStr, vNumPag, vContador6, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, vModelo, vFabricante, _deviceSerial, vDonosHex)


            Alertas = GetDeviceAlerts(ip, strcommunity, versaoSnmp)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, strcommunity, versaoSnmp, vDonosHex, _deviceName, _deviceSerial, vNumPag)

            Try
                WriteXMLData(ip, strcommunity, versaoSnmp, vFabricante, vModelo, vDonosHex, vDataelog)
                SaveInventoryReport(_deviceName, _deviceSerial, vDataelog, vFabricante, vModelo, vDonosHex, vSerial, vDescricao, vDescStatus, vHexPrinter, vIPimpressora, ip, vNomeImpressora, vCampoExtra1, vCampoExtra2)
            Catch ex As Exception
                ' Failures from either write are logged as a block opened and closed by the same
                ' separator entry, with timestamped lines in between. GravaLogError is then called
                ' to persist them.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch tEx As SnmpException
            ' An SnmpException reaching this level is logged with its message, and nothing after
            ' the failing step runs.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379631) & tEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Identifies a device from one Get value and switches to PollDevice89 only for a matching
    ''' model. Otherwise it only logs.
    ''' </summary>
    Private Sub ProbeDevice(ByVal ip As String, ByVal strcommunity As String, ByVal versaoSnmp As String)
        Try
            Dim tSnmpParameter As AgentParameters
            Dim osnmp As Object
            Dim vPartes As String()
            Dim vSnmpVersion As String
            Dim vPdu As Pdu

            Dim voctComm As New OctetString(strcommunity)
            tSnmpParameter = New AgentParameters(voctComm)

            vSnmpVersion = versaoSnmp.ToUpper.Trim

            Select Case vSnmpVersion
                Case ResourceStrings.GetString(82414588)
                    tSnmpParameter.Version = SnmpVersion.Ver1
                    osnmp = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    tSnmpParameter.Version = SnmpVersion.Ver2
                    osnmp = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    tSnmpParameter.Version = SnmpVersion.Ver3
                    osnmp = New SnmpV3Packet
            End Select

            Dim Sloc As New IpAddress(ip)

            ' Same transport settings as the other methods: port 161, a 2000 ms timeout and one
            ' retry.
            Dim MyTarget As New UdpTarget(Sloc, 161, 2000, 1)

            vPdu = New Pdu(PduType.Get)

            ' A single binding, so only VbList(0) is read from the reply.
            vPdu.VbList.Add(ResourceStrings.GetString(82386066))

            Try
                osnmp = MyTarget.Request(vPdu, tSnmpParameter)
            Finally
                MyTarget.Close()
            End Try

            ' The value is trimmed, then split on ';'. Split always returns at least one element,
            ' so vPartes(0) exists even without a ';'. For example, " ABC ;rest" gives "ABC "
            ' here, and "ABC" after the Trim below.
            vPartes = osnmp.Pdu.VbList(0).Value.ToString.Trim.Split(";"c)

            _logger.TraceLog(ResourceStrings.GetString(82355980), vPartes(0))

            Dim vModelo As String = vPartes(0).Trim

            ' The comparison is exact and case-sensitive. A model that does not match leaves this
            ' method with nothing beyond the trace entry above.
            If vModelo = ResourceStrings.GetString(82360560) Then
                _logger.TraceLog(ResourceStrings.GetString(82355980), ResourceStrings.GetString(82360539) & vPartes(0))
                ' False is passed as the fourth argument of PollDevice89.
                PollDevice89(ip, strcommunity, versaoSnmp, False)
            End If

        Catch tEx As SnmpException
            ' Unlike the other handlers in this class, this one logs the stack trace rather than
            ' the exception message.
            _logger.TraceLog(ResourceStrings.GetString(82355980), ResourceStrings.GetString(82360516) & tEx.StackTrace)
        End Try
    End Sub


End Class
