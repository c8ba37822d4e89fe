' Polls one printer over SNMP with a single Get request carrying 18 identifiers, then reads reply
' values by index 0 through 17 through late-bound property calls on the response object. Page and
' fax counters become five lines in _reportLines, which is rebuilt on each call. Toner and then
' drum each add a line to _detailLines and go to SaveSupplyLevel. Two alert lookups follow, then
' WriteXMLData and SaveInventoryReport. Supply and output failures are written to _errorLog and
' passed to GravaLogError without stopping later steps, while an SnmpException ends the poll.
Partial Public Class GetData

    ''' <summary>
    ''' Endereco_IP is the agent address, comunidade_leitura_snmp becomes the community in the agent
    ''' parameters, and snmp_versao picks the protocol version. The address, community and version
    ''' are also passed on to both alert lookups and to WriteXMLData.
    ''' </summary>
    Private Sub PollDevice106(ByVal Endereco_IP As String,
                    ByVal comunidade_leitura_snmp As String,
                    ByVal snmp_versao As String,
                    debug As Boolean)

        ' This outer Try catches only SnmpSharpNet.SnmpException. Any other exception thrown
        ' outside the two inner Try blocks leaves the method to its caller, for example a failed
        ' CInt on a counter or a missing index after a Split.
        Try
            'objeto response que receberá o resultado 
            Dim response As Object
            'Pacote SNMP
            Dim pkt As SnmpSharpNet.Pdu
            Dim eventos_codigo As String
            Dim DataHoraSNMP As String
            Dim arr_suprimento() As String
            Dim total_paginas_impressas_impressora As Integer = 0
            Dim TipoEvento As String
            Dim evento As String
            Dim codigo_suprimento As String
            Dim tipo_suprimento As String
            Dim percentual_suprimento As Integer
            Dim cor_suprimento As String
            Dim SNMP_bw_valor_icmp As String
            Dim SNMP_Valor_OID_B_W As String
            Dim descricao_suprimento As String
            Dim DataHoraLeitura As String
            ' Holds the index-0 reply value split on ';'. Its first part is the monochrome value
            ' and its second part feeds arr_EventosDevice.
            Dim OIDs() As String

            'Parâmetros SNMP
            Dim comunidade_snmp As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(comunidade_leitura_snmp)
            Dim snmpParameters As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(comunidade_snmp)

            ' This value and ImpressaoMonoColor are not used in the poll itself and are only
            ' handed to SaveInventoryReport at the end.
            Dim Size_pagina_impressao As String = ResourceStrings.GetString(82439336)
            Dim ImpressaoMonoColor As String = ResourceStrings.GetString(82437233)

            ' The two timestamps come from separate Date.Now calls with different formats.
            ' DataHoraSNMP goes into the report, detail and XML output; DataHoraLeitura goes only
            ' to SaveSupplyLevel.
            DataHoraSNMP = Format(Date.Now, ResourceStrings.GetString(82439080))
            DataHoraLeitura = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Only _reportLines is cleared here, so each poll replaces the previous counter lines,
            ' while _detailLines keeps growing. If the request later fails, _reportLines stays
            ' empty for this device.
            _reportLines.Clear()

            ' DeviceHomolog is set before any network call, so it is set even when the SNMP
            ' request fails.
            DeviceHomolog = ResourceStrings.GetString(82362575)

            'Definir a versão do SNMP
            Select Case snmp_versao.ToUpper.Trim
                ' snmp_versao is upper-cased and trimmed before it is compared. There is no Case
                ' Else, so an unmatched version leaves snmpParameters.Version at its default and
                ' response Nothing until Request assigns it.
                Case ResourceStrings.GetString(82414588)
                    snmpParameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    snmpParameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    snmpParameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Cria o Target que será o Endereço IP com informações do Objeto Target SNMPSHARPNet
            Dim SNMP_Target_IP As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(Endereco_IP)

            'Informações do Target SNMP, onde são definidas as características do Target, Porta, número de tentativas, tempo de espera de resposta, etc
            Dim Target_SNMP As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(SNMP_Target_IP, 161, 2000, 1)

            'Definindo as informações para criação do Pacote SNMP
            pkt = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' All 18 identifiers go in one Get PDU, so one round trip returns every value read
            ' below.
            pkt.VbList.Add(ResourceStrings.GetString(82412659))
            pkt.VbList.Add(ResourceStrings.GetString(82390088))
            pkt.VbList.Add(ResourceStrings.GetString(82439233))
            pkt.VbList.Add(ResourceStrings.GetString(82442456))
            pkt.VbList.Add(ResourceStrings.GetString(82436163))
            pkt.VbList.Add(ResourceStrings.GetString(82436187))
            pkt.VbList.Add(ResourceStrings.GetString(82442432))
            pkt.VbList.Add(ResourceStrings.GetString(82365557))
            pkt.VbList.Add(ResourceStrings.GetString(82365965))
            pkt.VbList.Add(ResourceStrings.GetString(82362566))
            pkt.VbList.Add(ResourceStrings.GetString(82366303))
            pkt.VbList.Add(ResourceStrings.GetString(82362515))
            pkt.VbList.Add(ResourceStrings.GetString(82442369))
            pkt.VbList.Add(ResourceStrings.GetString(82442339))
            pkt.VbList.Add(ResourceStrings.GetString(82442309))
            pkt.VbList.Add(ResourceStrings.GetString(82442279))
            pkt.VbList.Add(ResourceStrings.GetString(82442745))
            pkt.VbList.Add(ResourceStrings.GetString(82442715))

            'Efetuando a consulta SNMP no endereço IP utilizando as informações definidas no pacote e nos parâmetros (protocolo)
            Try
                ' The target was built for UDP port 161 with a 2000 ms timeout and 1 retry. The
                ' packet object created in the Select is replaced here by whatever Request
                ' returns.
                response = Target_SNMP.Request(pkt, snmpParameters)
            Finally
                ' Close runs in Finally, so the UDP target is released even when Request throws;
                ' that SnmpException then goes to the outer Catch.
                Target_SNMP.Close()
            End Try

            'Pegando as informações de Eventos
            SNMP_bw_valor_icmp = ResourceStrings.GetString(82364652)
            OIDs = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            SNMP_Valor_OID_B_W = OIDs(0).Trim
            ' Indices 1, 2 and 3 are taken as raw text. eventos_codigo is reused in every report,
            ' detail, supply, alert and XML call.
            eventos_codigo = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim eventos_grupo As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim nome_equipamento As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Indices 4 and 5 are passed through HexToString before use, unlike the other text
            ' values.
            Dim status_da_impressora As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim modelo_impressora As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' If the index-0 value has no ';', OIDs(1) throws IndexOutOfRangeException here. That
            ' exception is not an SnmpException, so it leaves the method.
            Dim arr_EventosDevice() As String = OIDs(1).Trim.Split(","c)
            Dim arr_nome_equipamento As String = arr_EventosDevice(0).Replace(ResourceStrings.GetString(82362479), String.Empty).Trim
            ' CInt accepts numeric text such as "12345"; non-numeric text throws
            ' InvalidCastException, which escapes the method.
            total_paginas_impressas_impressora = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Indices 8 to 11 are converted the same way as the printer total, with the same
            ' failure behaviour, and each gets its own report line below.
            Dim fax_total_paginas_impressas As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim fax_total_paginas_digitalizadas As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim fax_total_paginas_enviadas_chamada_continua As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim fax_total_digitalizadas_impressa As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Stays empty when the index-6 value equals none of the five compared strings, and
            ' that empty value reaches SaveInventoryReport.
            TipoEvento = String.Empty

            ' Each comparison below is exact string equality on the whole value, tested in order,
            ' so only the first match sets TipoEvento.
            evento = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            If evento = ResourceStrings.GetString(82437027) Then
                TipoEvento = ResourceStrings.GetString(82436987)
            ElseIf evento = ResourceStrings.GetString(82437019) Then
                TipoEvento = ResourceStrings.GetString(82436983)
            ElseIf evento = ResourceStrings.GetString(82437011) Then
                TipoEvento = ResourceStrings.GetString(82436965)
            ElseIf evento = ResourceStrings.GetString(82437003) Then
                TipoEvento = ResourceStrings.GetString(82436958)
            ElseIf evento = ResourceStrings.GetString(82436995) Then
                TipoEvento = ResourceStrings.GetString(82436943)
            End If

            ' The five report lines share one prefix, device name, serial, DataHoraSNMP and
            ' eventos_codigo joined by the same separator. They differ only in the final label
            ' string and the counter value appended after it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                               ResourceStrings.GetString(82438990) & DataHoraSNMP &
                               ResourceStrings.GetString(82438990) & eventos_codigo &
                               ResourceStrings.GetString(82436922) & total_paginas_impressas_impressora)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                               ResourceStrings.GetString(82438990) & DataHoraSNMP &
                               ResourceStrings.GetString(82438990) & eventos_codigo &
                               ResourceStrings.GetString(82437538) & fax_total_paginas_impressas)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                               ResourceStrings.GetString(82438990) & DataHoraSNMP &
                               ResourceStrings.GetString(82438990) & eventos_codigo &
                               ResourceStrings.GetString(82437526) & fax_total_paginas_digitalizadas)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                               ResourceStrings.GetString(82438990) & DataHoraSNMP &
                               ResourceStrings.GetString(82438990) & eventos_codigo &
                               ResourceStrings.GetString(82390642) & fax_total_paginas_enviadas_chamada_continua)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                               ResourceStrings.GetString(82438990) & DataHoraSNMP &
                               ResourceStrings.GetString(82438990) & eventos_codigo &
                               ResourceStrings.GetString(82396728) & fax_total_digitalizadas_impressa)

            ' Toner and drum are handled in this inner Try. A bad index, non-numeric text or a
            ' zero capacity is logged here, and execution continues to the alert lookups.
            Try

                ' Index 12 is split on ','. Part 0 becomes a detail field and the SaveSupplyLevel
                ' argument, and part 1 must exist or the toner step throws.
                arr_suprimento = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(","c)
                ' The supply code is always empty in the detail lines and in SaveSupplyLevel.
                codigo_suprimento = String.Empty
                descricao_suprimento = arr_suprimento(1).Replace(ResourceStrings.GetString(82362445), String.Empty).Trim
                tipo_suprimento = _dh.Toner
                ' The level is index 14 divided by index 13, times 100. `/` is floating division,
                ' so 1500 over 6000 gives 0.25 × 100 = 25. A zero divisor gives Infinity or NaN,
                ' which makes the outer CInt throw OverflowException into the inner Catch.
                percentual_suprimento = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                cor_suprimento = _dh.Color_Black
                ' Field order in a detail line: name, serial, DataHoraSNMP, eventos_codigo,
                ' printer total, supply part 0, code, description, type, percent, color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                                 ResourceStrings.GetString(82438990) & DataHoraSNMP &
                                 ResourceStrings.GetString(82438990) & eventos_codigo &
                                 ResourceStrings.GetString(82438990) & total_paginas_impressas_impressora &
                                 ResourceStrings.GetString(82438990) & arr_suprimento(0) &
                                 ResourceStrings.GetString(82438990) & codigo_suprimento &
                                 ResourceStrings.GetString(82438990) & descricao_suprimento &
                                 ResourceStrings.GetString(82438990) & tipo_suprimento &
                                 ResourceStrings.GetString(82438990) & percentual_suprimento &
                                 ResourceStrings.GetString(82438990) & cor_suprimento)
                ' SaveSupplyLevel receives DataHoraLeitura rather than DataHoraSNMP, together with
                ' both monochrome values and the toner fields just set.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraLeitura, SNMP_Valor_OID_B_W, SNMP_bw_valor_icmp, eventos_codigo, tipo_suprimento, cor_suprimento, arr_suprimento(0), total_paginas_impressas_impressora, codigo_suprimento, percentual_suprimento)

                ' The drum is read from index 15 and reuses the same locals, overwriting the toner
                ' values after they have been saved.
                arr_suprimento = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(","c)
                codigo_suprimento = String.Empty
                descricao_suprimento = arr_suprimento(1).Replace(ResourceStrings.GetString(82362445), String.Empty).Trim
                tipo_suprimento = _dh.Drum_Photoconductor
                ' The drum uses the same formula with index 17 over index 16. An error here comes
                ' after the toner line and its SaveSupplyLevel call, so the toner reading is kept
                ' and only the drum is lost.
                percentual_suprimento = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                cor_suprimento = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial &
                                 ResourceStrings.GetString(82438990) & DataHoraSNMP &
                                 ResourceStrings.GetString(82438990) & eventos_codigo &
                                 ResourceStrings.GetString(82438990) & total_paginas_impressas_impressora &
                                 ResourceStrings.GetString(82438990) & arr_suprimento(0) &
                                 ResourceStrings.GetString(82438990) & codigo_suprimento &
                                 ResourceStrings.GetString(82438990) & descricao_suprimento &
                                 ResourceStrings.GetString(82438990) & tipo_suprimento &
                                 ResourceStrings.GetString(82438990) & percentual_suprimento &
                                 ResourceStrings.GetString(82438990) & cor_suprimento)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraLeitura, SNMP_Valor_OID_B_W, SNMP_bw_valor_icmp, eventos_codigo, tipo_suprimento, cor_suprimento, arr_suprimento(0), total_paginas_impressas_impressora, codigo_suprimento, percentual_suprimento)

            Catch ex As Exception
                ' Each log block is wrapped in the same border line at both ends, timestamps every
                ' inner line with the DataHoraSNMP format, and ends with GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82362439))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Endereco_IP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lookups run whether or not the supply step succeeded, because they sit
            ' outside the inner Try.
            Alertas = GetDeviceAlerts(Endereco_IP, comunidade_leitura_snmp, snmp_versao)

            ' The events lookup gets this poll's eventos_codigo, device identity and printer page
            ' total in addition to the connection settings.
            Eventos = _deviceEvents.GetDeviceAlerts(Endereco_IP, comunidade_leitura_snmp, snmp_versao, eventos_codigo, _deviceName, _deviceSerial, total_paginas_impressas_impressora)

            ' WriteXMLData runs before SaveInventoryReport, so an exception from the XML step
            ' skips the inventory report for this poll.
            Try

                'Método Escrever os Dados no arquivo XML
                WriteXMLData(Endereco_IP, comunidade_leitura_snmp, snmp_versao, SNMP_bw_valor_icmp, SNMP_Valor_OID_B_W, eventos_codigo, DataHoraSNMP)

                ' Besides the values read over SNMP, this call gets the two resource values from
                ' the start of the method and TipoEvento, which may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraSNMP, SNMP_bw_valor_icmp, SNMP_Valor_OID_B_W, eventos_codigo, arr_nome_equipamento, nome_equipamento, TipoEvento, status_da_impressora, modelo_impressora, Endereco_IP, eventos_grupo, Size_pagina_impressao, ImpressaoMonoColor)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when Request or the library fails. No report, detail, supply or output step
            ' has run at that point, so only this log block records the poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Endereco_IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

End Class
