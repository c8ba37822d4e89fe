' Polls one printer over SNMP in five variants and turns the answers into report lines, supply
' samples, an XML and inventory record and a refreshed set of alerts. Every variant runs the same
' steps in the same order: clear the shared _reportLines list, read the model, serial and page or
' supply counters, add the report lines, then either take nine supply samples through
' ReadSnmpSample or hand the total to QueryPrinterCountersWithFallback, then call WriteXMLData and
' SaveInventoryReport, and finally replace Alertas and Eventos. PollDeviceSupplies and
' PollDeviceStatus2 also send one multi-binding GetRequest of their own through a UdpTarget, while
' the other variants read only through the QueryValueText and QueryValueInt helpers. An
' SnmpException in the outer block is written to _errorLog, GravaLogError is called, and the
' method ends.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis"

#Region "Variaveis Publicas"

#End Region

#Region "Variaveis Privadas"

#End Region

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Reads the model from a direct GetRequest and the serial and counters through the helpers,
    ''' then adds seven report lines and takes nine supply samples. ver picks the SNMP version and
    ''' Com is the community. Apart from the inner block around the XML and inventory write, only
    ''' SnmpException is handled here, so any other exception from the request, the helpers or
    ''' ReadSnmpSample goes to the caller.
    ''' </summary>
    Private Sub PollDeviceSupplies(ByVal DeviceIP As String, _
                                   ByVal Com As String, _
                                   ByVal ver As String)
        Dim oString As OctetString
        Dim agent As AgentParameters

        Dim Serie, Modelo, Tipo As String
        Dim miTotalPaginasImpressas As Integer
        Dim miTotalPaginasColor As Integer
        Dim miTotalPaginasPB As Integer
        Dim miContador1, miContador2, miContador3, miContador4 As Integer

        Dim vData, vHora As String

        Dim NewTarget As UdpTarget
        Dim Ip As IpAddress
        ' Lresult is typed Object, so Lresult.Pdu further down is resolved by late binding at run
        ' time.
        Dim Lresult As Object
        Dim oPdu As Pdu

        Dim CSDMsg As String
        Dim CSDStatus As String

        Try
            'Comunidades SNMP
            oString = New OctetString(Com)

            ' The agent carries only the community at this point; the Select Case below sets its
            ' version.
            agent = New AgentParameters(oString)

            ' CSDMsg and CSDStatus are read here only to be passed to SaveInventoryReport at the
            ' end. PollDeviceSupplyCounts uses the same two keys, while the page-count variants
            ' use another message key with the same status key.
            CSDMsg = ResourceStrings.GetString(82443000)
            CSDStatus = ResourceStrings.GetString(82439333)

            'Registo da ultima pesquisa
            vData = Format(Date.Now, "yyyy-MM-dd")
            ' The date and time are taken once at the start, so every report line and every supply
            ' sample of this poll carry the same values.
            vHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Clear list
            _reportLines.Clear()

            ' The match ignores case and surrounding spaces, so " v2 " selects Ver2. With any
            ' other text no Case runs and the agent keeps the version its constructor set.
            Select Case ver.ToUpper.Trim
                Case "V1"
                    ' version 1 packet
                    agent.Version = SnmpVersion.Ver1
                    Lresult = New SnmpV1Packet
                    'version 2
                Case "V2"
                    agent.Version = SnmpVersion.Ver2
                    Lresult = New SnmpV2Packet
                    'version3
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    Lresult = New SnmpV3Packet
            End Select

            ' DeviceIP is parsed into an IpAddress. The target below uses the standard SNMP agent
            ' port 161, a 2000 ms timeout and one retry. PDU type &HA0 is an SNMP GetRequest, so
            ' all bindings added next go out in a single request.
            Ip = New IpAddress(DeviceIP)

            ' Create target
            NewTarget = New UdpTarget(Ip, 161, 2000, 1)

            ' Make a SNMP request
            oPdu = New Pdu(&HA0)

            ' Seven OIDs go out together in one request, and the reply bindings keep this order.
            ' Only index 0 is read below, so this first Add decides where Modelo comes from.
            oPdu.VbList.Add(ResourceStrings.GetString(82386131))
            oPdu.VbList.Add(ResourceStrings.GetString(82390088))
            oPdu.VbList.Add(ResourceStrings.GetString(82390956))
            oPdu.VbList.Add(ResourceStrings.GetString(82390916))
            oPdu.VbList.Add(ResourceStrings.GetString(82390876))
            oPdu.VbList.Add(ResourceStrings.GetString(82390836))
            oPdu.VbList.Add(ResourceStrings.GetString(82390796))

            ' The Finally block closes the UDP target whether or not Request succeeds. A timeout
            ' still raises its exception after the close and reaches the SnmpException handler.
            Try
                Lresult = NewTarget.Request(oPdu, agent)
            Finally
                NewTarget.Close()
            End Try
            ' The model is the text of the first reply binding, which answers the first OID added
            ' above.
            Modelo = Lresult.Pdu.VbList(0).Value.ToString

            ' Each of these helper calls is its own round trip to the device, using the same
            ' address, community and version as the direct request.
            Serie = QueryValueText(DeviceIP, Com, ver, ResourceStrings.GetString(82387172))
            miTotalPaginasImpressas = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387072))
            miTotalPaginasColor = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390916))
            ' Black-and-white pages are not read but derived. A total of 1000 and a colour count
            ' of 300 give 700. The subtraction is plain integer arithmetic, so a colour count
            ' above the total is reported as a negative number.
            miTotalPaginasPB = miTotalPaginasImpressas - miTotalPaginasColor
            ' The counters are numbered by the order of these calls, but the report lines below
            ' emit them in the order 3, 2, 4, 1.
            miContador1 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387216))
            miContador2 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390876))
            miContador3 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387112))
            miContador4 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387450))

            ' Tipo comes from the same resource that is passed as the type argument to every
            ' ReadSnmpSample call, so the XML, the inventory record and the samples agree on it.
            Tipo = ResourceStrings.GetString(82390056)

            ' Each line joins _deviceName, _deviceSerial, vData and Serie with one shared
            ' separator resource, then adds a label resource of its own and the number. The seven
            ' lines hold the total, colour, black-and-white, then counters 3, 2, 4 and 1.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82436922) & miTotalPaginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82443894) & miTotalPaginasColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82443870) & miTotalPaginasPB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380239) & miContador3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380222) & miContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380196) & miContador4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82437485) & miContador1)

            ' Nine samples follow: _dh.Toner in black, cyan, magenta and yellow, _dh.Waste_Toner
            ' with _dh.Color_Na, then _dh.Drum_Photoconductor in the same four colours. Only the
            ' three resource keys and the _dh pair change from call to call. Time, total,
            ' black-and-white count, model, type and serials are the same in every call.
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _
                           _dh.Toner, _dh.Color_Black, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _
                           _dh.Toner, _dh.Color_Cyan, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _
                           _dh.Toner, _dh.Color_Magenta, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _
                           _dh.Toner, _dh.Color_Yellow, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ' This is the only sample that uses _dh.Waste_Toner and the only one with _dh.Color_Na
            ' instead of a colour.
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _
                           _dh.Waste_Toner, _dh.Color_Na, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _
                           _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _
                           _dh.Drum_Photoconductor, _dh.Color_Cyan, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _
                           _dh.Drum_Photoconductor, _dh.Color_Magenta, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _
                           _dh.Drum_Photoconductor, _dh.Color_Yellow, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)

            ' A failure while writing XML or saving the report is logged here and does not stop
            ' alert and event collection below. If WriteXMLData throws, SaveInventoryReport is not
            ' called.
            Try
                WriteXMLData(DeviceIP, Com, ver, Tipo, Modelo, Serie, vData)
                ' SaveInventoryReport receives six empty strings for the fields this variant does
                ' not fill. Five come right after Serie, and one sits between DeviceIP and CSDMsg.
                SaveInventoryReport(_deviceName, _deviceSerial, vData, Tipo, Modelo, Serie, _
                                 String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, _
                                 DeviceIP, String.Empty, CSDMsg, CSDStatus)
            Catch ex As Exception
                'gravar erros
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The entry is framed by the same separator resource before and after. The two
                ' middle lines are prefixed with today's date, the second one ending with the
                ' exception message. GravaLogError is called only after all four entries are
                ' added.
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(DeviceIP, Com, ver)
            ' Alertas and Eventos are assigned only when every earlier step ran without an
            ' SnmpException. After an early SnmpException they keep whatever values they held
            ' before the call. The event reader also receives the serial, the device name and
            ' serial, and the total page count.
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Com, ver, Serie, _deviceName, _deviceSerial, miTotalPaginasImpressas)

        Catch ex As SnmpSharpNet.SnmpException
            'gravar erros
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This entry has five lines: separator, a date-prefixed header, the device address,
            ' the exception message, and the separator again. The address line is what ties the
            ' failure to a device when many are polled.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Follows PollDeviceSupplies step for step, but sends no request of its own. The model, serial
    ''' and every counter come from QueryValueText and QueryValueInt, so no target or agent is
    ''' handled here. The colour count is the sum of two readings instead of one.
    ''' </summary>
    Private Sub PollDeviceSupplyCounts(ByVal DeviceIP As String, _
                                       ByVal Com As String, _
                                       ByVal ver As String)
        Dim Serie, Modelo, Tipo As String
        Dim miTotalPaginasImpressas As Integer
        Dim miTotalPaginasColor As Integer
        Dim miTotalPaginasPB As Integer
        Dim miContador1, miContador2, miContador3, miContador4 As Integer

        Dim vData, vHora As String

        Dim CSDMsg As String
        Dim CSDStatus As String

        Try
            CSDMsg = ResourceStrings.GetString(82443000)
            CSDStatus = ResourceStrings.GetString(82439333)

            'Registo da ultima pesquisa
            vData = Format(Date.Now, "yyyy-MM-dd")
            ' vHora is used only for the ReadSnmpSample calls below.
            vHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Clear list
            _reportLines.Clear()

            ' The model is read with a helper from a different key than the first OID of
            ' PollDeviceSupplies.
            Modelo = QueryValueText(DeviceIP, Com, ver, ResourceStrings.GetString(82386099))
            Serie = QueryValueText(DeviceIP, Com, ver, ResourceStrings.GetString(82387172))
            ' The total is read from a different resource key than the total in
            ' PollDeviceSupplies.
            miTotalPaginasImpressas = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390956))
            ' The colour count adds two readings. For example, 200 and 100 give 300, and with a
            ' total of 1000 the subtraction below gives 700 black-and-white pages.
            miTotalPaginasColor = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390916)) + QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390876))
            miTotalPaginasPB = miTotalPaginasImpressas - miTotalPaginasColor
            miContador1 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387216))
            ' This counter uses the same key as the second colour reading above, so the device is
            ' asked again. Both normally carry the same number unless the count changes between
            ' the two requests.
            miContador2 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82390876))
            miContador3 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387112))
            miContador4 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387450))

            Tipo = ResourceStrings.GetString(82390056)

            ' The seven lines have the same layout and order as in PollDeviceSupplies.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82436922) & miTotalPaginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82443894) & miTotalPaginasColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82443870) & miTotalPaginasPB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380239) & miContador3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380222) & miContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380196) & miContador4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82437485) & miContador1)

            ' The nine samples use exactly the same keys and _dh values as in PollDeviceSupplies.
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _
                           _dh.Toner, _dh.Color_Black, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _
                           _dh.Toner, _dh.Color_Cyan, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _
                           _dh.Toner, _dh.Color_Magenta, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _
                           _dh.Toner, _dh.Color_Yellow, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _
                           _dh.Waste_Toner, _dh.Color_Na, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _
                           _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _
                           _dh.Drum_Photoconductor, _dh.Color_Cyan, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _
                           _dh.Drum_Photoconductor, _dh.Color_Magenta, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)
            ReadSnmpSample(DeviceIP, Com, ver, vHora, miTotalPaginasImpressas, miTotalPaginasPB, _
                           ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _
                           _dh.Drum_Photoconductor, _dh.Color_Yellow, Modelo, ResourceStrings.GetString(82390056), _deviceSerial, Serie)

            ' As in PollDeviceSupplies, a failure in the write or save is logged here and the
            ' alert refresh still runs. If WriteXMLData fails, SaveInventoryReport is skipped.
            Try
                WriteXMLData(DeviceIP, Com, ver, Tipo, Modelo, Serie, vData)
                SaveInventoryReport(_deviceName, _deviceSerial, vData, Tipo, Modelo, Serie, _
                                 String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, _
                                 DeviceIP, String.Empty, CSDMsg, CSDStatus)
            Catch ex As Exception
                'gravar erros
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The date prefix is computed again for each entry, not taken from vData.
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(DeviceIP, Com, ver)
            ' Like the other variants, this passes the total page count to the event reader.
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Com, ver, Serie, _deviceName, _deviceSerial, miTotalPaginasImpressas)

        Catch ex As SnmpSharpNet.SnmpException
            'gravar erros
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' These are the same five SNMP failure entries as in PollDeviceSupplies, including the
            ' device address.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Gets every value from one direct GetRequest of five bindings, read by position in the reply.
    ''' The model is a fixed resource text, not a device value. After three report lines it calls
    ''' QueryPrinterCountersWithFallback instead of taking supply samples, and it takes no time of
    ''' day.
    ''' </summary>
    Private Sub PollDeviceStatus2(ByVal DeviceIP As String, _
                                  ByVal Com As String, _
                                  ByVal ver As String)
        Dim oString As OctetString
        Dim agent As AgentParameters

        Dim Serie, Modelo, Tipo As String
        Dim miTotalPaginasImpressas As Integer
        Dim miContador1, miContador2 As Integer

        Dim vData As String

        Dim NewTarget As UdpTarget
        Dim Ip As IpAddress
        Dim Lresult As Object
        Dim oPdu As Pdu

        Dim CSDMsg As String
        Dim CSDStatus As String

        Try
            'Comunidades SNMP
            oString = New OctetString(Com)

            agent = New AgentParameters(oString)

            ' The message key differs from the two supply variants; the status key is the same.
            CSDMsg = ResourceStrings.GetString(82439336)
            CSDStatus = ResourceStrings.GetString(82439333)

            'Registo da ultima pesquisa
            vData = Format(Date.Now, "yyyy-MM-dd")

            'Clear list
            _reportLines.Clear()

            ' The version is selected as in PollDeviceSupplies, with the same case-insensitive,
            ' trimmed match.
            Select Case ver.ToUpper.Trim
                Case "V1"
                    ' version 1 packet
                    agent.Version = SnmpVersion.Ver1
                    Lresult = New SnmpV1Packet
                    'version 2
                Case "V2"
                    agent.Version = SnmpVersion.Ver2
                    Lresult = New SnmpV2Packet
                    'version3
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    Lresult = New SnmpV3Packet
            End Select

            ' The target and PDU settings match PollDeviceSupplies: port 161, a 2000 ms timeout,
            ' one retry and a GetRequest.
            Ip = New IpAddress(DeviceIP)

            ' Create target
            NewTarget = New UdpTarget(Ip, 161, 2000, 1)

            ' Make a SNMP request
            oPdu = New Pdu(&HA0)

            ' The reply is read by position: index 1 is Serie, 2 the total, 3 miContador1 and 4
            ' miContador2. Inserting, removing or reordering an Add here shifts every value read
            ' below.
            oPdu.VbList.Add(ResourceStrings.GetString(82386066))
            oPdu.VbList.Add(ResourceStrings.GetString(82387172))
            oPdu.VbList.Add(ResourceStrings.GetString(82390956))
            oPdu.VbList.Add(ResourceStrings.GetString(82387112))
            oPdu.VbList.Add(ResourceStrings.GetString(82387072))

            Try
                ' Closing in the Finally block means the socket is released before any request
                ' exception travels on to the handler.
                Lresult = NewTarget.Request(oPdu, agent)
            Finally
                NewTarget.Close()
            End Try
            ' Binding 0 of the reply is not read; the model always comes from this resource.
            Modelo = ResourceStrings.GetString(82389637)
            Serie = Lresult.Pdu.VbList(1).Value.ToString
            ' CInt converts the binding text. Numeric text with a fraction rounds to even, so
            ' "12.5" becomes 12. Non-numeric text raises an InvalidCastException, which the
            ' SnmpException handler does not catch, so the method ends with _reportLines still
            ' empty.
            miTotalPaginasImpressas = CInt(Lresult.Pdu.VbList(2).Value.ToString)
            miContador1 = CInt(Lresult.Pdu.VbList(3).Value.ToString)
            miContador2 = CInt(Lresult.Pdu.VbList(4).Value.ToString)

            Tipo = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82436922) & miTotalPaginasImpressas)
            ' The three lines hold the total, then miContador2, then miContador1, each with its
            ' own label resource.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82379870) & miContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82380239) & miContador1)

            ' The total is passed in both count arguments, together with the fixed model and the
            ' serial read above.
            QueryPrinterCountersWithFallback(DeviceIP, Com, ver, Modelo, Serie, miTotalPaginasImpressas, miTotalPaginasImpressas)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped, but the alert refresh
                ' below still runs.
                WriteXMLData(DeviceIP, Com, ver, Tipo, Modelo, Serie, vData)
                SaveInventoryReport(_deviceName, _deviceSerial, vData, Tipo, Modelo, Serie, _
                                 String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, _
                                 DeviceIP, String.Empty, CSDMsg, CSDStatus)
            Catch ex As Exception
                'gravar erros
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(DeviceIP, Com, ver)
            ' These are reached only if all three conversions above succeeded.
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Com, ver, Serie, _deviceName, _deviceSerial, miTotalPaginasImpressas)

        Catch ex As SnmpSharpNet.SnmpException
            'gravar erros
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This logs the same five-line SNMP failure entry as the other variants.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' A helper-based page-count poll. The model is a fixed resource text, and the total and two
    ''' counters are read one request at a time. It writes three report lines, then calls
    ''' QueryPrinterCountersWithFallback with the total in both count arguments.
    ''' </summary>
    Private Sub PollDevicePageCounts(ByVal DeviceIP As String, _
                                     ByVal Com As String, _
                                     ByVal ver As String)
        Dim Serie, Modelo, Tipo As String
        Dim miTotalPaginasImpressas As Integer
        Dim miContador1, miContador2 As Integer

        Dim vData As String

        Dim CSDMsg As String
        Dim CSDStatus As String

        Try
            ' Uses the same message and status keys as PollDeviceStatus2.
            CSDMsg = ResourceStrings.GetString(82439336)
            CSDStatus = ResourceStrings.GetString(82439333)

            'Registo da ultima pesquisa
            vData = Format(Date.Now, "yyyy-MM-dd")

            'Clear list
            _reportLines.Clear()

            ' The model is not asked of the device; it is a resource text of its own, different
            ' from the one in PollDeviceStatus2.
            Modelo = ResourceStrings.GetString(82386400)
            Serie = QueryValueText(DeviceIP, Com, ver, ResourceStrings.GetString(82387172))
            ' The total uses the same key as the total in PollDeviceSupplies.
            miTotalPaginasImpressas = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387072))
            ' Both counters use keys found only in this variant.
            miContador1 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387688))
            miContador2 = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387648))

            Tipo = ResourceStrings.GetString(82390056)

            ' Three lines: the total, then miContador1 with its own label, then miContador2 with
            ' the label that PollDeviceSupplies uses for its first counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82436922) & miTotalPaginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82437526) & miContador1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82437485) & miContador2)

            ' Like PollDeviceStatus2, this passes the total twice and uses the fixed model.
            QueryPrinterCountersWithFallback(DeviceIP, Com, ver, Modelo, Serie, miTotalPaginasImpressas, miTotalPaginasImpressas)

            Try
                ' A failure here is logged by the handler below and does not stop the alert
                ' refresh.
                WriteXMLData(DeviceIP, Com, ver, Tipo, Modelo, Serie, vData)
                SaveInventoryReport(_deviceName, _deviceSerial, vData, Tipo, Modelo, Serie, _
                                 String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, _
                                 DeviceIP, String.Empty, CSDMsg, CSDStatus)
            Catch ex As Exception
                'gravar erros
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(DeviceIP, Com, ver)
            ' Assigned only if no SnmpException occurred in the helper reads above.
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Com, ver, Serie, _deviceName, _deviceSerial, miTotalPaginasImpressas)

        Catch ex As SnmpSharpNet.SnmpException
            'gravar erros
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This is the shared SNMP failure entry, with the device address on its own line.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' The smallest variant. It reads the serial and one total with the helpers, uses a fixed
    ''' model, writes a single report line, and then follows the same counter, write and alert steps
    ''' as PollDevicePageCounts.
    ''' </summary>
    Private Sub PollDeviceJobCount(ByVal DeviceIP As String, _
                                   ByVal Com As String, _
                                   ByVal ver As String)
        Dim Serie, Modelo, Tipo As String
        Dim miTotalPaginasImpressas As Integer

        Dim vData As String

        Dim CSDMsg As String
        Dim CSDStatus As String

        Try
            ' Uses the same message and status keys as the other page-count variants.
            CSDMsg = ResourceStrings.GetString(82439336)
            CSDStatus = ResourceStrings.GetString(82439333)

            'Registo da ultima pesquisa
            vData = Format(Date.Now, "yyyy-MM-dd")

            'Clear list
            _reportLines.Clear()

            ' The model is another fixed resource text, different from those of the other
            ' variants.
            Modelo = ResourceStrings.GetString(82387609)
            Serie = QueryValueText(DeviceIP, Com, ver, ResourceStrings.GetString(82387172))
            ' The total comes from a key that no other variant in this class uses.
            miTotalPaginasImpressas = QueryValueInt(DeviceIP, Com, ver, ResourceStrings.GetString(82387596))

            Tipo = ResourceStrings.GetString(82390056)

            ' This single line uses the same total label as the first line of every other variant.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vData & ResourceStrings.GetString(82438990) & Serie & ResourceStrings.GetString(82436922) & miTotalPaginasImpressas)

            ' The only counter passed on is this total, given in both count arguments.
            QueryPrinterCountersWithFallback(DeviceIP, Com, ver, Modelo, Serie, miTotalPaginasImpressas, miTotalPaginasImpressas)

            Try
                ' As in the other variants, SaveInventoryReport runs only if WriteXMLData returns
                ' normally.
                WriteXMLData(DeviceIP, Com, ver, Tipo, Modelo, Serie, vData)
                SaveInventoryReport(_deviceName, _deviceSerial, vData, Tipo, Modelo, Serie, _
                                 String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, _
                                 DeviceIP, String.Empty, CSDMsg, CSDStatus)
            Catch ex As Exception
                'gravar erros
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(DeviceIP, Com, ver)
            ' The total passed here is the value from the key above, so its source differs from
            ' the other variants.
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Com, ver, Serie, _deviceName, _deviceSerial, miTotalPaginasImpressas)

        Catch ex As SnmpSharpNet.SnmpException
            'gravar erros
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This logs the same five-line SNMP failure entry as the other variants.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
