' Reads a printer's status, counters and supply levels over SNMP and turns them into report lines,
' per-cartridge detail rows, supply-level records, an XML file and an inventory report. One
' procedure handles a black cartridge plus a waste-ink row, and the other handles black, cyan,
' magenta and yellow. Both run in the same order: clear the shared _reportLines and _detailLines,
' set the SNMP version and send one batched Get to port 161, then read values one at a time with
' QueryValueText or QueryValueInt, sum page counters, read paper load from a web page, write
' cartridge rows, collect alerts and events, and write the XML and the report. Each later stage
' has its own Try that logs to _errorLog and calls GravaLogError, so one failed stage does not
' stop the ones after it. Because both lists are cleared on entry, a caller must use their
' contents before the next call to either procedure.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Rebuilds _reportLines and _detailLines from nothing for a printer read as having one black
    ''' cartridge, and writes one black and one waste-ink supply record through SaveSupplyLevel.
    ''' </summary>
    Private Sub ReadBlackInkStatus(ByVal ip As String, ByVal community As String, ByVal snmp_v As String, ByVal debugMode As Boolean)

#Region "Coleta SNMP"

        ' Only SnmpException is caught at this level. The staged blocks below catch Exception
        ' themselves, so this handler sees SNMP errors only from the batched request, the single
        ' reads before the page-counter stage, and the two alert calls.
        Try

            Dim r As Pdu
            Dim packet As Object
            Dim contador_total_paginas_int As Integer
            Dim Val_Serie_Impresora As String
            Dim data_registro As String
            Dim Cont_ID As Integer
            Dim Alert_INFO As String
            Dim Cartucho_Alerta As String
            Dim perc_cartucho As Integer
            Dim Valores_Alerta As String
            Dim Serie_Imp As String
            Dim descr As String
            Dim Serial_Doc As String
            Dim Cartucho_Val_Alerta As String
            Dim cartucho_cor As String
            Dim b As String()
            Dim ID_Loop As Integer
            Dim Data_Leitura_log As String

            ' The community text is wrapped in an OctetString, and that alone is what the agent
            ' parameters are built from.
            Dim paresAux As New OctetString(community)
            Dim agentparam As New AgentParameters(paresAux)

            ' Record format and XML file name are passed on unchanged to SaveInventoryReport.
            Dim formato_registro As String = ResourceStrings.GetString(82443000)
            Dim nome_arquivo_xml As String = ResourceStrings.GetString(82437233)

            ' Two timestamps in different formats. data_registro goes into report lines, detail
            ' lines, XML and table, while Data_Leitura_log goes only to SaveSupplyLevel.
            data_registro = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Data_Leitura_log = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'efetue a limpeza do arraylist
            _reportLines.Clear()

            'efetue a limpeza do arraylist que contem as cartuchos
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before the match, so surrounding spaces
            ' do not matter. Text matching none of the three cases leaves the version as
            ' AgentParameters set it and leaves packet unassigned.
            Select Case snmp_v.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            'monta parametros de requisicao - ip, community, porta snmp 161
            Dim paresDestino = New IpAddress(ip)
            ' The target is UDP port 161 with a 2000 millisecond timeout and one retry, so an
            ' unreachable device delays Request before it throws.
            Dim target = New SnmpSharpNet.UdpTarget(paresDestino, 161, 2000, 1)
            r = New Pdu(PduType.Get)

            ' One Get request carries every identifier listed here, the device and counter
            ' identifiers first and the colored-supply ones after the marker comment. Several of
            ' them are queried again one by one below.
            r.VbList.Add(ResourceStrings.GetString(82386066))
            r.VbList.Add(ResourceStrings.GetString(82439233))
            r.VbList.Add(ResourceStrings.GetString(82439209))
            r.VbList.Add(ResourceStrings.GetString(82436139))
            r.VbList.Add(ResourceStrings.GetString(82331539))
            r.VbList.Add(ResourceStrings.GetString(82331496))
            r.VbList.Add(ResourceStrings.GetString(82397990))
            r.VbList.Add(ResourceStrings.GetString(82398015))
            r.VbList.Add(ResourceStrings.GetString(82439498))
            r.VbList.Add(ResourceStrings.GetString(82331421))
            r.VbList.Add(ResourceStrings.GetString(82331421))

            'coloridas
            r.VbList.Add(ResourceStrings.GetString(82442369))
            r.VbList.Add(ResourceStrings.GetString(82442309))
            r.VbList.Add(ResourceStrings.GetString(82442279))
            r.VbList.Add(ResourceStrings.GetString(82442715))

            r.VbList.Add(ResourceStrings.GetString(82437954))
            r.VbList.Add(ResourceStrings.GetString(82437894))
            r.VbList.Add(ResourceStrings.GetString(82442932))
            r.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The reply is not kept. The values used later come from separate QueryValueText
                ' and QueryValueInt calls. The Finally closes the target even when Request throws,
                ' and an SnmpException from it ends the method with both lists still empty.
                target.Request(r, agentparam)
            Finally
                target.Close()
            End Try

            Dim modelo As String
            Dim contador_total_paginas As String
            Dim tempo_Processamento_str As String
            Dim status_printer As String

            ' Serie_Imp is the reply to the first identifier in the batch. descr below is fixed
            ' resource text and is not read from the device. Both go to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            Serie_Imp = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82386066))

            descr = ResourceStrings.GetString(82433320)

            status_printer = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82439233))

            Dim Name_Printer As String
            ' Name_Printer is used only by SaveInventoryReport at the end.
            Name_Printer = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442456))

            'obter mensagens de alerta
            Alert_INFO = String.Empty

            Valores_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442432))

            ' Alert_INFO gets its matching text only when the reply equals one of the five
            ' resource values exactly. Any other reply leaves it as set above for
            ' SaveInventoryReport.
            Select Case Valores_Alerta
                Case ResourceStrings.GetString(82437027)
                    Alert_INFO = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Alert_INFO = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Alert_INFO = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Alert_INFO = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Alert_INFO = ResourceStrings.GetString(82436943)
                Case Else
            End Select

            ' Val_Serie_Impresora is the printer serial written into every report line, every
            ' detail row, every supply record and the event query.
            Val_Serie_Impresora = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82331539))
            modelo = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82331496))

            ' The separator is removed from the returned text before HexToString converts it. The
            ' result is kept as text for SaveInventoryReport.
            contador_total_paginas = HexToString(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This gets the same separator removal and HexToString conversion as the page counter
            ' above, and the text result goes only to SaveInventoryReport.
            tempo_Processamento_str = HexToString(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Cont_ID is the device-wide counter. It appears in every detail row, is passed to
            ' SaveSupplyLevel and the event query, and is the value the summed page counters are
            ' subtracted from.
            Cont_ID = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82439498))
            QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82331421))
            QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82331421))

            ' Report lines share one layout: device name, device serial and data_registro joined
            ' by the separator, then the printer serial, a label resource and the value.
            ' _deviceName and _deviceSerial are class fields that these procedures do not assign.
            ' This line is added before the counter sum, so it survives a failed sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82436922) & Cont_ID)

            ' CInt throws on an empty, non-numeric or out-of-range reply, and the sum throws on
            ' Integer overflow. Either way the whole block is skipped, with neither line added, and
            ' the error is logged.
            Try

                'total de paginas - soma dos contadores
                contador_total_paginas_int = CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336409)))
                ' Example: eight counters reading 1000, 200, 0, 50, 0, 0, 30 and 20 add up to
                ' 1300.
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336368)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336331)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336290)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336765)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336724)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336687)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336646)))

                ' The total is added only after all eight reads succeed, so the list never holds a
                ' partial sum.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82390617) & contador_total_paginas_int)

                Dim Contador_Tonner_Black As Integer

                ' Example: Cont_ID 12000 and a sum of 9500 give 2500. The value is not clamped, so
                ' a sum above Cont_ID puts a negative number in the line.
                Contador_Tonner_Black = Cont_ID - contador_total_paginas_int
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82390642) & Contador_Tonner_Black)

            Catch ex As Exception
                ' Log entries are framed by the same marker line before and after. Each timestamp
                ' is taken when the error is logged, not from data_registro, though it uses the
                ' same format. Unlike the catches below, this one writes no line naming its stage.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Try
                Dim total_carga_papel As Integer
                Dim myURL_SNMP_bd As String

                ' The page address places ip between two fixed resource texts, so each printer's
                ' page is requested by its own address.
                myURL_SNMP_bd = ResourceStrings.GetString(82389888) & ip & ResourceStrings.GetString(82335791)
                ' The response is split on carriage return alone, so the line feed after each
                ' carriage return stays at the start of the next piece.
                b = Web_Request(myURL_SNMP_bd, ResourceStrings.GetString(82336252)).ToString.Split(Chr(13))

                ID_Loop = 0
                ' Each piece is traced with its zero-based index, the same index used for b, which
                ' shows where pieces 43 and 44 fall for a given device.
                For Each t In b
                    _logger.TraceLog(ResourceStrings.GetString(82333893), ResourceStrings.GetString(82337744) & ID_Loop & ResourceStrings.GetString(82337743) & t)
                    ID_Loop = ID_Loop + 1
                Next t

                ' The page must split into at least 45 pieces. Example: pieces 43 = "250" and 44 =
                ' "100" give 350. A short or non-numeric page throws, and in this method the paper
                ' line is then absent and the error is logged.
                total_carga_papel = CInt(b(43)) + CInt(b(44))

                ' The paper line is appended only when both pieces convert.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82437485) & total_carga_papel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This extra line names the paper stage, which sets this failure apart from the
                ' others that share the same framing.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Try
                Cartucho_Alerta = String.Empty
                ' Serial_Doc, the cartridge name and the color names come from _dh, not from the
                ' device.
                Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                Cartucho_Val_Alerta = String.Empty
                Dim CartuchoName_HP_CLJ_4005 As String
                CartuchoName_HP_CLJ_4005 = _dh.Ink_Cartridge
                perc_cartucho = 0
                cartucho_cor = String.Empty

                ' The separator is stripped because the detail row below joins its fields with
                ' that same separator. A stray separator inside the alert text would shift every
                ' later field.
                Cartucho_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82442309))
                cartucho_cor = _dh.Color_Black

                Cartucho_Val_Alerta = String.Empty
                ' Detail rows carry eleven separated fields: device name, device serial, date,
                ' printer serial, Cont_ID, alert text, Serial_Doc, a value field that is empty in
                ' every row here, cartridge name, percentage and color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & CartuchoName_HP_CLJ_4005 & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                ' SaveSupplyLevel gets Data_Leitura_log rather than data_registro, and takes the
                ' cartridge name and color straight from _dh. If it throws, the waste-ink row
                ' below is neither added nor saved, but this black row stays in _detailLines.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Ink_Cartridge, _dh.Color_Black, Cartucho_Alerta, Cont_ID, Serial_Doc, perc_cartucho)

                'No info available so we use the generic Waste_Ink
                Cartucho_Alerta = _dh.Waste_Ink
                ' The waste-ink row reads the same percentage identifier as the black row, so it
                ' records a second reading of that value. Its alert text and its cartridge name
                ' are both the waste-ink text from _dh, and its color is Color_Na.
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82442309))
                cartucho_cor = _dh.Color_Na
                Cartucho_Val_Alerta = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                ' This record is saved with the waste-ink name and Color_Na, but with the same
                ' Cont_ID, serials and Serial_Doc as the black record.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Waste_Ink, _dh.Color_Na, Cartucho_Alerta, Cont_ID, Serial_Doc, perc_cartucho)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This message line marks the cartridge stage in the log.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            'Alerts
            Alertas = GetDeviceAlerts(ip, community, snmp_v)

            ' Alertas and Eventos are class members set here by two different GetDeviceAlerts
            ' calls, the second given the printer serial, the device identity and Cont_ID. Both
            ' calls sit outside the staged Try blocks, so an exception other than SnmpException
            ' from either leaves the method before the XML and report are written.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, snmp_v, Val_Serie_Impresora, _deviceName, _deviceSerial, Cont_ID)

            Try
                ' The XML is written before the table. If WriteXMLData throws, SaveInventoryReport is
                ' skipped and only the error is logged.
                WriteXMLData(ip, community, snmp_v, descr, Serie_Imp, Val_Serie_Impresora, data_registro)
                ' SaveInventoryReport receives the text counters from HexToString, not the integer
                ' sum, along with the format and file name read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, data_registro, descr, Serie_Imp, Val_Serie_Impresora, modelo, Name_Printer, Alert_INFO, contador_total_paginas, tempo_Processamento_str, ip, status_printer, formato_registro, nome_arquivo_xml)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This message line marks an SNMP failure. Any lines already added to _reportLines or
            ' _detailLines before the exception stay there.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

#End Region

    End Sub

    ''' <summary>
    ''' Follows the same flow as ReadBlackInkStatus, with three differences. It writes four color
    ''' rows instead of a black and waste-ink pair, and it adds report lines for two extra counters.
    ''' It also reads paper load after the cartridges rather than before them.
    ''' </summary>
    Private Sub ReadColorInkStatus(ByVal ip As String, ByVal community As String, ByVal snmp_v As String, ByVal debugMode As Boolean)

#Region "Coleta SNMP"

        Try

            Dim r As Pdu
            Dim packet As Object
            Dim Val_Serie_Impresora As String
            Dim contador_total_paginas_int As Integer
            Dim data_registro As String
            Dim Cartucho_Alerta As String
            Dim perc_cartucho As Integer
            Dim Cont_ID As Integer
            Dim Serial_Doc As String
            Dim Cartucho_Val_Alerta As String
            Dim cartucho_cor As String
            Dim Serie_Imp As String
            Dim descr As String
            Dim Alert_INFO As String
            Dim Valores_Alerta As String
            Dim Data_Leitura_log As String
            Dim Contador_Desvio_Cyan As Integer
            Dim CartuchoName_HP_CLJ_4005 As String
            Dim modelo As String
            Dim b As String()
            Dim ID_Loop As Integer

            Dim paresAux As New OctetString(community)
            Dim agentparam As New AgentParameters(paresAux)

            Dim formato_registro As String = ResourceStrings.GetString(82443000)
            Dim nome_arquivo_xml As String = ResourceStrings.GetString(82437233)

            data_registro = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Data_Leitura_log = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'efetue a limpeza do arraylist
            _reportLines.Clear()

            'efetue a limpeza do arraylist que contem as cartuchos
            _detailLines.Clear()

            Select Case snmp_v.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            'monta parametros de requisicao - ip, community, porta snmp 161
            Dim paresDestino = New IpAddress(ip)
            Dim target = New SnmpSharpNet.UdpTarget(paresDestino, 161, 2000, 1)
            r = New Pdu(PduType.Get)

            r.VbList.Add(ResourceStrings.GetString(82386066))
            r.VbList.Add(ResourceStrings.GetString(82439233))
            r.VbList.Add(ResourceStrings.GetString(82439209))
            r.VbList.Add(ResourceStrings.GetString(82436139))
            r.VbList.Add(ResourceStrings.GetString(82331539))
            r.VbList.Add(ResourceStrings.GetString(82331496))
            r.VbList.Add(ResourceStrings.GetString(82397990))
            r.VbList.Add(ResourceStrings.GetString(82398015))
            r.VbList.Add(ResourceStrings.GetString(82439498))
            ' The batch matches the black reader's except at one place. Here the second copy of
            ' this identifier is replaced by the identifier read later into Contador_Desvio_Cyan.
            r.VbList.Add(ResourceStrings.GetString(82331421))
            'incluido
            r.VbList.Add(ResourceStrings.GetString(82335991))

            ' coloridas
            r.VbList.Add(ResourceStrings.GetString(82442369))
            r.VbList.Add(ResourceStrings.GetString(82442309))
            r.VbList.Add(ResourceStrings.GetString(82442279))
            r.VbList.Add(ResourceStrings.GetString(82442715))

            r.VbList.Add(ResourceStrings.GetString(82437954))
            r.VbList.Add(ResourceStrings.GetString(82437894))
            r.VbList.Add(ResourceStrings.GetString(82442932))
            r.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' As in the black reader, the reply is not used, and the Finally closes the target
                ' even when Request throws.
                target.Request(r, agentparam)
            Finally
                target.Close()
            End Try

            Dim contador_total_paginas As String
            Dim tempo_Processamento_str As String
            Dim status_printer As String
            Dim margem_erro_contador As Integer

            Serie_Imp = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82386066))

            descr = ResourceStrings.GetString(82433320)

            status_printer = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82439233))

            Dim Name_Printer As String
            Name_Printer = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442456))

            'obter mensagens de alerta
            Alert_INFO = String.Empty

            Valores_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442432))

            Select Case Valores_Alerta
                Case ResourceStrings.GetString(82437027)
                    Alert_INFO = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Alert_INFO = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Alert_INFO = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Alert_INFO = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Alert_INFO = ResourceStrings.GetString(82436943)
                Case Else
            End Select

            Val_Serie_Impresora = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82331539))
            modelo = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82331496))

            ' When the model reply equals this one resource value, modelo is blanked, so
            ' SaveInventoryReport receives an empty model. The black reader has no such check.
            If modelo = ResourceStrings.GetString(82386015) Then
                modelo = String.Empty
            End If

            contador_total_paginas = HexToString(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            tempo_Processamento_str = HexToString(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Cont_ID = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82439498))
            ' margem_erro_contador reads the identifier that the black reader queries twice
            ' without keeping either result. Here the value is kept for its own report line.
            margem_erro_contador = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82331421))
            ' Contador_Desvio_Cyan is the counter passed to SaveSupplyLevel for the cyan, magenta
            ' and yellow rows, while the black row gets Cont_ID.
            Contador_Desvio_Cyan = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82335991))

            ' These three report lines come before the page-sum Try, so they are kept when the sum
            ' fails.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82436922) & Cont_ID)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82443894) & margem_erro_contador)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82443870) & Contador_Desvio_Cyan)

            Try

                'total de paginas - soma dos contadores
                contador_total_paginas_int = CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336409)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336368)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336331)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336290)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336765)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336724)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336687)))
                contador_total_paginas_int = contador_total_paginas_int + CInt(QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82390617) & contador_total_paginas_int)

                Dim Contador_Tonner_Black As Integer

                ' Example: Cont_ID 8000 and a summed 7600 give 400 for the difference line.
                Contador_Tonner_Black = Cont_ID - contador_total_paginas_int
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82390642) & Contador_Tonner_Black)

            Catch ex As Exception
                ' As in the black reader, this catch writes no line naming its stage.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Try
                Cartucho_Alerta = String.Empty
                ' All four color rows share Serial_Doc and the cartridge name from _dh. Only the
                ' alert text, the percentage and the color change between them.
                Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                Cartucho_Val_Alerta = String.Empty
                CartuchoName_HP_CLJ_4005 = _dh.Ink_Cartridge
                perc_cartucho = 0
                cartucho_cor = String.Empty

                ' The separator is stripped from this alert text.
                Cartucho_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82442309))
                cartucho_cor = _dh.Color_Black
                Cartucho_Val_Alerta = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & CartuchoName_HP_CLJ_4005 & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                ' The black record is saved with Cont_ID as its counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Ink_Cartridge, _dh.Color_Black, Cartucho_Alerta, Cont_ID, Serial_Doc, perc_cartucho)

                ' The cyan alert text is used as returned. It does not get the separator removal
                ' applied to black, so it is joined into the row unchanged.
                Cartucho_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442279))
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82442715))
                cartucho_cor = _dh.Color_Cyan
                Cartucho_Val_Alerta = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & CartuchoName_HP_CLJ_4005 & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                ' The detail row shows Cont_ID, but the saved record gets Contador_Desvio_Cyan.
                ' The magenta and yellow records below do the same.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Ink_Cartridge, _dh.Color_Cyan, Cartucho_Alerta, Contador_Desvio_Cyan, Serial_Doc, perc_cartucho)

                ' One Try covers all four colors. A failed read or save here stops magenta and
                ' yellow, while the rows already added and saved stay.
                Cartucho_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82437954))
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82437894))
                cartucho_cor = _dh.Color_Magenta
                Cartucho_Val_Alerta = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & CartuchoName_HP_CLJ_4005 & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Ink_Cartridge, _dh.Color_Magenta, Cartucho_Alerta, Contador_Desvio_Cyan, Serial_Doc, perc_cartucho)

                Cartucho_Alerta = QueryValueText(ip, community, snmp_v, ResourceStrings.GetString(82442932))
                perc_cartucho = QueryValueInt(ip, community, snmp_v, ResourceStrings.GetString(82442856))
                cartucho_cor = _dh.Color_Yellow
                Cartucho_Val_Alerta = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82438990) & Cont_ID & ResourceStrings.GetString(82438990) & Cartucho_Alerta & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & Cartucho_Val_Alerta & ResourceStrings.GetString(82438990) & CartuchoName_HP_CLJ_4005 & ResourceStrings.GetString(82438990) & perc_cartucho & ResourceStrings.GetString(82438990) & cartucho_cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Leitura_log, Serie_Imp, descr, Val_Serie_Impresora, _dh.Ink_Cartridge, _dh.Color_Yellow, Cartucho_Alerta, Contador_Desvio_Cyan, Serial_Doc, perc_cartucho)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Try
                Dim total_carga_papel As Integer
                Dim myURL_SNMP_bd As String

                myURL_SNMP_bd = ResourceStrings.GetString(82389888) & ip & ResourceStrings.GetString(82335791)

                ' This reads the same page with the same split as the black reader. Here the loop
                ' only counts the pieces and traces nothing, which leaves ID_Loop equal to
                ' b.Length.
                b = Web_Request(myURL_SNMP_bd, ResourceStrings.GetString(82336252)).ToString.Split(Chr(13))

                ID_Loop = 0
                For Each t In b
                    ID_Loop = ID_Loop + 1
                Next t

                ' Example: pieces 43 = "250" and 44 = "100" give 350. A failure here is logged
                ' with its own message.
                total_carga_papel = CInt(b(43)) + CInt(b(44))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_registro & ResourceStrings.GetString(82438990) & Val_Serie_Impresora & ResourceStrings.GetString(82437485) & total_carga_papel)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This logs the same paper-stage message as the black reader.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            'Alerts
            Alertas = GetDeviceAlerts(ip, community, snmp_v)

            ' These are the same two alert calls as in the black reader, and they are also outside
            ' the staged Try blocks.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, snmp_v, Val_Serie_Impresora, _deviceName, _deviceSerial, Cont_ID)

            Try
                ' The XML is written before the table. If WriteXMLData throws, SaveInventoryReport is
                ' skipped.
                WriteXMLData(ip, community, snmp_v, descr, Serie_Imp, Val_Serie_Impresora, data_registro)

                ' modelo reaches this call empty when it matched the blanking check after it was
                ' read.
                SaveInventoryReport(_deviceName, _deviceSerial, data_registro, descr, Serie_Imp, Val_Serie_Impresora, modelo, Name_Printer, Alert_INFO, contador_total_paginas, tempo_Processamento_str, ip, status_printer, formato_registro, nome_arquivo_xml)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This handler catches SNMP errors from the batched request, from the single reads
            ' before the staged blocks, and from the alert calls. Lines already added to either
            ' list before the exception remain.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

#End Region

    End Sub

End Class
