' Polls one network device over SNMP and turns its answers into counter report lines, supply
' records, alerts, events, an XML write and an inventory record. PollDeviceSnmp6 sends a single
' Get PDU with eighteen variable bindings and reads the answers by position. PollDeviceOids
' fetches each value with its own QueryValueText or QueryValueInt call and passes the five supply
' readings to RecordSupplyLevels. Both routines clear the shared _reportLines and _detailLines
' before filling them, so each poll replaces the previous device's lines, and both assign the
' shared Alertas and Eventos. An SnmpException is traced and ends the poll, while other exceptions
' leave the routine unless an inner Try catches them.
Imports SnmpSharpNet
Imports TorneRo.Resources.Documents


Partial Public Class GetData

#Region "GetPrinterDataVer1"

    Private Sub PollDeviceSnmp6(ByVal as_host As String, ByVal by_Community As String, ByVal do_versao_agente As String, ByVal if_coleta As Boolean)
        Try

            ' Declared As Object so that any of the three packet types, and later the Request
            ' result, can be held here and its Pdu read through late binding.
            Dim io_resultado As Object
            Dim pdu As Pdu
            Dim os_serial As String
            Dim os_data As String
            Dim os_status As String
            Dim os_versao As String
            Dim aParam As AgentParameters
            Dim os_Cnt_Tot_Pages As Integer
            Dim os_modelo As String
            Dim os_fabricante As String
            Dim os_Tipo_Tinta As String
            Dim so_nivel As Integer

            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form.
            Dim s1 As OctetString = New OctetString(by_Community)
            aParam = New AgentParameters(s1)
            Dim os_complemento As String = ResourceStrings.GetString(82439336)
            Dim os_observacao As String = ResourceStrings.GetString(82437233)
            ' os_data feeds the report lines, XML and SaveInventoryReport. os_data_aux, in its own format,
            ' goes only to SaveSupplyLevel.
            os_data = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim os_data_aux As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared with the three
            ' resource strings. If none of them matches, no Case runs and aParam keeps the version
            ' its constructor set.
            Select Case do_versao_agente.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aParam.Version = SnmpVersion.Ver1
                    io_resultado = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aParam.Version = SnmpVersion.Ver2
                    io_resultado = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aParam.Version = SnmpVersion.Ver3
                    io_resultado = New SnmpV3Packet
            End Select

            Dim ipaddr As IpAddress = New IpAddress(as_host)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry, which bounds how long an
            ' unresponsive host can hold up the poll.
            Dim target As UdpTarget = New UdpTarget(ipaddr, 161, 2000, 1)

            ' The order of these eighteen Adds fixes the VbList indexes read below. Index 0 is
            ' read as the model, 3 as the status code, 4 as the serial, 11 as the ink type, 12 and
            ' 13 as the supply level and 8 to 10 and 14 to 17 as counters. Inserting or moving a
            ' binding shifts every later index.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82386131))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82353327))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442339))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82347246))
            pdu.VbList.Add(ResourceStrings.GetString(82346611))
            pdu.VbList.Add(ResourceStrings.GetString(82347300))
            pdu.VbList.Add(ResourceStrings.GetString(82347338))

            Try
                ' Close runs in Finally, so the socket is released even when Request throws, for
                ' example on a timeout. That exception still reaches the outer SnmpException
                ' handler.
                io_resultado = target.Request(pdu, aParam)
            Finally
                target.Close()
            End Try

            ' The model comes from the device, but the manufacturer is a fixed resource string, so
            ' every device polled here is reported under the same manufacturer.
            os_modelo = io_resultado.Pdu.VbList(0).Value.ToString
            os_fabricante = ResourceStrings.GetString(82433535)
            Dim os_identificacao As String = io_resultado.Pdu.VbList(1).Value.ToString
            Dim os_localizacao As String = io_resultado.Pdu.VbList(2).Value.ToString

            os_status = String.Empty
            os_versao = io_resultado.Pdu.VbList(3).Value.ToString

            ' The status code read from index 3 is translated into one of five status texts. Any
            ' other code leaves os_status as String.Empty, and the empty value is passed on to
            ' SaveInventoryReport.
            Select Case os_versao
                Case ResourceStrings.GetString(82437027)
                    os_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    os_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    os_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    os_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    os_status = ResourceStrings.GetString(82436943)
            End Select

            os_serial = io_resultado.Pdu.VbList(4).Value.ToString
            Dim os_info As String = io_resultado.Pdu.VbList(5).Value.ToString
            ' A separator string is stripped from the raw value before HexToString converts it.
            ' The same stripping is applied to index 7.
            Dim os_info_hex1 As String = HexToString(io_resultado.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim os_info_hex2 As String = HexToString(io_resultado.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt on the value's text throws InvalidCastException for non-numeric text and
            ' OverflowException above Int32.MaxValue. Neither is an SnmpException, so either one
            ' leaves the routine before any report line is added.
            os_Cnt_Tot_Pages = CInt(io_resultado.Pdu.VbList(8).Value.ToString)
            Dim os_Cnt_Sca_ADF As Integer = CInt(io_resultado.Pdu.VbList(9).Value.ToString)
            Dim os_Cnt_Dupl2_Pages As Integer = CInt(io_resultado.Pdu.VbList(10).Value.ToString)
            Dim os_Cnt_Print_Dup2_Black As Integer = CInt(io_resultado.Pdu.VbList(14).Value.ToString)
            Dim os_Cnt_Pags_Fixing_With_ADF As Integer = CInt(io_resultado.Pdu.VbList(15).Value.ToString)
            ' The colour total is the sum of two separate counters. For example, 300 at index 16
            ' and 200 at index 17 give 500.
            Dim os_Cnt_Print_Color As Integer = CInt(io_resultado.Pdu.VbList(16).Value.ToString) + CInt(io_resultado.Pdu.VbList(17).Value.ToString)

            'contadores impressao
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82436922) & os_Cnt_Tot_Pages)
            ' Each report line repeats the same prefix: device name, device serial, poll date and
            ' polled serial, joined by the separator at 82438990. Only the label resource string
            ' and the counter appended after it differ from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82437526) & os_Cnt_Sca_ADF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82437538) & os_Cnt_Dupl2_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82380239) & os_Cnt_Print_Dup2_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82390642) & os_Cnt_Pags_Fixing_With_ADF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82437485) & os_Cnt_Print_Color)

            ' A supply failure is only traced here, so alerts, events, XML and SaveInventoryReport still
            ' run.
            Try

                ' The ink type read here is used both in SaveSupplyLevel and in the detail line.
                os_Tipo_Tinta = io_resultado.Pdu.VbList(11).Value.ToString
                ' These two fields stay empty and the scale is always _dh.Toner, so the detail
                ' line carries blanks in those positions.
                Dim so_barramento As String = String.Empty
                Dim so_deflexao As String = String.Empty
                Dim so_escala As String = _dh.Toner
                ' The level is a percentage of the value at index 13 over the value at index 12.
                ' For example, 1500 / 6000 * 100 gives 25. "/" divides as Double and CInt rounds
                ' half to even. A zero at index 12 gives Infinity or NaN, CInt then throws, and
                ' the inner Catch skips both SaveSupplyLevel and the detail line.
                so_nivel = CInt(CInt(io_resultado.Pdu.VbList(13).Value.ToString) / CInt(io_resultado.Pdu.VbList(12).Value.ToString) * 100)
                ' The supply status is fixed to black, which matches the single toner colour
                ' passed to SaveSupplyLevel.
                Dim so_status As String = _dh.Color_Black

                ' SaveSupplyLevel runs before the detail line is built. If it throws, no detail
                ' line is added for this device.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, os_data_aux, os_modelo, os_fabricante, os_serial, _dh.Toner, _dh.Color_Black, os_Tipo_Tinta, os_Cnt_Tot_Pages, CStr(_dh.Spl_Serial_Doc), so_nivel)

                ' The detail line has eleven fields in this order: name, device serial, date,
                ' polled serial, total pages, ink type, the two empty fields, scale, level and
                ' status, all joined by the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_data & ResourceStrings.GetString(82438990) & os_serial & ResourceStrings.GetString(82438990) & os_Cnt_Tot_Pages & ResourceStrings.GetString(82438990) & os_Tipo_Tinta & ResourceStrings.GetString(82438990) & so_barramento & ResourceStrings.GetString(82438990) & so_deflexao & ResourceStrings.GetString(82438990) & so_escala & ResourceStrings.GetString(82438990) & so_nivel & ResourceStrings.GetString(82438990) & so_status)
            Catch ex As Exception
                ' Two trace entries are written for the host: a fixed message, then the exception
                ' text.
                _logger.TraceLog(as_host, ResourceStrings.GetString(82357125))
                _logger.TraceLog(as_host, ex.Message)
            End Try

            ' Alerts and events are requested with the same host, community and version. The
            ' events call also receives the polled serial and total page count, so it runs only
            ' after the counters were read.
            Alertas = GetDeviceAlerts(as_host, by_Community, do_versao_agente)
            Eventos = _deviceEvents.GetDeviceAlerts(as_host, by_Community, do_versao_agente, os_serial, _deviceName, _deviceSerial, os_Cnt_Tot_Pages)
            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
            Try
                Call WriteXMLData(as_host, by_Community, do_versao_agente, os_fabricante, os_modelo, os_serial, os_data)
                Call SaveInventoryReport(_deviceName, _deviceSerial, os_data, os_fabricante, os_modelo, os_serial, os_info, os_localizacao, os_status, os_info_hex1, os_info_hex2, as_host, os_identificacao, os_complemento, os_observacao)
            Catch ex As Exception
                ' The failure is only traced, so report and detail lines built earlier stay in
                ' place for the caller.
                _logger.TraceLog(as_host, ResourceStrings.GetString(82357094))
                _logger.TraceLog(as_host, ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when Request fails or times out. At that point _reportLines and _detailLines
            ' have already been cleared and stay empty.
            _logger.TraceLog(as_host, ResourceStrings.GetString(82357053))
            _logger.TraceLog(as_host, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each value here comes from its own query call on the host. The routine gathers eleven report
    ''' counters instead of six, and it records four toner colours plus waste toner instead of one
    ''' black reading.
    ''' </summary>
    Private Sub PollDeviceOids(ByVal as_host As String, ByVal by_Community As String, ByVal do_versao_agente As String, ByVal if_coleta As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82432431), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is shared state that is set to a fixed resource string before any
            ' query runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379712))

            Dim os_Num_Serie As String
            Dim os_Data As String
            ' The manufacturer and the model are both fixed resource strings. The model uses the
            ' same resource id as the first argument of the trace calls in this routine.
            Dim os_Fabricante As String = ResourceStrings.GetString(82433510)
            Dim os_Modelo As String = ResourceStrings.GetString(82432431)
            os_Num_Serie = QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82357710))
            Dim os_Cnt_Tot_Pages As Integer
            Dim os_Cnt_Pags_Fixing As Integer
            Dim os_Status As String
            Dim os_Data_AUX As String
            Dim os_Versao_Agente As String
            Dim os_Identificacao As String = QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82439233))
            Dim os_Localizacao As String = QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82442456))
            ' The same separator stripping and HexToString conversion as in PollDeviceSnmp6 are
            ' applied to both hex values.
            Dim os_Info_Hex1 As String = HexToString(QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim os_Info_Hex2 As String = HexToString(QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim os_Info As String = QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82357666))
            ' As in PollDeviceSnmp6, os_Data feeds the report lines, the XML and the inventory
            ' record. os_Data_AUX, in its own format, goes to RecordSupplyLevels.
            os_Data = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            os_Data_AUX = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' The complement resource differs from the one in PollDeviceSnmp6, while the
            ' observation resource is the same.
            Dim os_Complemento As String = ResourceStrings.GetString(82443000)
            Dim os_Observacao As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82432431), ResourceStrings.GetString(82379703))

            os_Cnt_Tot_Pages = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82346648))
            Dim os_Cnt_Pags_Sent_ADF As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352634))
            os_Cnt_Pags_Fixing = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352596))
            Dim os_Cnt_Dupl2_Pages As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82346689))
            Dim os_Cnt_Sca_ADF As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352558))
            Dim os_Cnt_Pags_Sent_Staple As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352349))
            ' The colour total adds two separately queried counters, the same way index 16 and
            ' index 17 are added in PollDeviceSnmp6.
            Dim os_Cnt_Print_Color As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82355381)) + QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82355342))
            Dim os_Cnt_Print_Dup2_Black As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352505))
            Dim os_Cnt_Print_Dup2_Color As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82355291))
            Dim os_Tot_Scans_Sent As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82355253))
            Dim os_Cnt_Pags_Fixing_With_ADF As Integer = QueryValueInt(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82352467))

            _logger.TraceLog(ResourceStrings.GetString(82432431), ResourceStrings.GetString(82379679))

            os_Status = String.Empty
            os_Versao_Agente = QueryValueText(as_host, by_Community, do_versao_agente, ResourceStrings.GetString(82442432))

            ' The same five-entry mapping from status code to status text is used as in
            ' PollDeviceSnmp6. An unknown code leaves os_Status empty.
            Select Case os_Versao_Agente
                Case ResourceStrings.GetString(82437027)
                    os_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    os_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    os_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    os_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    os_Status = ResourceStrings.GetString(82436943)
            End Select

            ' The eleven lines share one prefix built from name, device serial, date and polled
            ' serial, and differ only in the label resource and the counter. Labels that both
            ' routines use, such as total pages and colour, keep the same resource id in each.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82436922) & os_Cnt_Tot_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82443870) & os_Cnt_Pags_Fixing)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82443894) & os_Cnt_Pags_Sent_ADF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82437526) & os_Cnt_Sca_ADF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82437538) & os_Cnt_Dupl2_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82437499) & os_Cnt_Pags_Sent_Staple)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82380239) & os_Cnt_Print_Dup2_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82380222) & os_Cnt_Print_Dup2_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82380196) & os_Tot_Scans_Sent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82390642) & os_Cnt_Pags_Fixing_With_ADF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & os_Data & ResourceStrings.GetString(82438990) & os_Num_Serie & ResourceStrings.GetString(82437485) & os_Cnt_Print_Color)

            _logger.TraceLog(ResourceStrings.GetString(82432431), ResourceStrings.GetString(82379655))

            ' Four calls pass _dh.Toner with black, cyan, magenta and yellow, and each of them
            ' gives the same resource string twice. The fifth passes _dh.Waste_Toner with
            ' _dh.Color_Na and two different strings. All five share the date, both page counters,
            ' model, manufacturer and both serials.
            Call RecordSupplyLevels(as_host, by_Community, do_versao_agente, os_Data_AUX, os_Cnt_Tot_Pages, os_Cnt_Pags_Fixing, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, os_Modelo, os_Fabricante, _deviceSerial, os_Num_Serie)
            Call RecordSupplyLevels(as_host, by_Community, do_versao_agente, os_Data_AUX, os_Cnt_Tot_Pages, os_Cnt_Pags_Fixing, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, os_Modelo, os_Fabricante, _deviceSerial, os_Num_Serie)
            Call RecordSupplyLevels(as_host, by_Community, do_versao_agente, os_Data_AUX, os_Cnt_Tot_Pages, os_Cnt_Pags_Fixing, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, os_Modelo, os_Fabricante, _deviceSerial, os_Num_Serie)
            Call RecordSupplyLevels(as_host, by_Community, do_versao_agente, os_Data_AUX, os_Cnt_Tot_Pages, os_Cnt_Pags_Fixing, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, os_Modelo, os_Fabricante, _deviceSerial, os_Num_Serie)
            Call RecordSupplyLevels(as_host, by_Community, do_versao_agente, os_Data_AUX, os_Cnt_Tot_Pages, os_Cnt_Pags_Fixing, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, os_Modelo, os_Fabricante, _deviceSerial, os_Num_Serie)

            ' As in PollDeviceSnmp6, the events call needs the polled serial and total pages, so
            ' it follows the counter queries.
            Alertas = GetDeviceAlerts(as_host, by_Community, do_versao_agente)
            Eventos = _deviceEvents.GetDeviceAlerts(as_host, by_Community, do_versao_agente, os_Num_Serie, _deviceName, _deviceSerial, os_Cnt_Tot_Pages)

            ' WriteXMLData runs first, so if it throws, SaveInventoryReport is not reached for
            ' this poll.
            Try
                Call WriteXMLData(as_host, by_Community, do_versao_agente, os_Fabricante, os_Modelo, os_Num_Serie, os_Data)
                Call SaveInventoryReport(_deviceName, _deviceSerial, os_Data, os_Fabricante, os_Modelo, os_Num_Serie, os_Info, os_Localizacao, os_Status, os_Info_Hex1, os_Info_Hex2, as_host, os_Identificacao, os_Complemento, os_Observacao)
            Catch ex As Exception
                ' The error is written to _errorLog as four entries: a framing line, two
                ' timestamped lines (the second carrying the exception message) and the framing
                ' line again. GravaLogError is called after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' A single trace entry joins the fixed message and the exception text, unlike
            ' PollDeviceSnmp6, which writes them as two entries.
            _logger.TraceLog(ResourceStrings.GetString(82432431), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub
#End Region

End Class
