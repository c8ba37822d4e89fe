' Polls one colour printer over SNMP with a single Get request, then turns the response into
' report lines, per-toner detail lines, supply-level records, alerts, events and XML and inventory
' exports. The response is read purely by position, so the order of the OIDs added to the request
' fixes the meaning of every VbList index used later. _reportLines and _detailLines are cleared at
' the start and refilled by this call, while failures are appended to _errorLog and written out by
' GravaLogError. Counters, toner data and exports each sit in their own Try, so a failure in one
' stage is logged and the next stage still runs.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "PrematuraEnt"

    '* Método que permite obter dados de Colour Printers
    '* incluindo dados do Toner
    Private Sub PollPrinter46(ByVal prn As String, ByVal cmmt As String, ByVal ver As String, ByVal prd_id As Boolean)

        ' The outer handler catches only SnmpException, so a failed request skips everything after
        ' it. Any other exception raised outside the inner Try blocks, such as a failed CInt at
        ' the black level, goes to the caller.
        Try

            '* Instanciar variáveis
            '* prn --> IP of Printer
            '* cmmt -> Comunity do SNMP
            Dim result As Object
            Dim pduReq As Pdu
            Dim cnt_prn As String
            Dim rstr_dt As String
            Dim sSerial_Numb_Pdu As String
            Dim sSpl_Serial As String
            Dim sToner As String
            Dim srNumb_Toner As Integer
            Dim sClr As String
            Dim index_temp As Integer
            Dim sToner_Kind As String
            Dim sSerial_Numb As String
            Dim sModel As String
            Dim errDesc As String
            Dim errTyp As String
            Dim param As AgentParameters
            Dim rstr_dt_xml As String
            Dim sNumb_Black As Integer
            Dim index_first As Integer

            ' The community string is wrapped for SnmpSharpNet. AgentParameters carries it
            ' together with the protocol version, which the Select below sets.
            Dim community As New OctetString(cmmt)
            param = New AgentParameters(community)

            ' These two paths are only passed through to SaveInventoryReport at the end.
            Dim sPathSN As String = ResourceStrings.GetString(82443000)
            Dim sPathLogPrn As String = ResourceStrings.GetString(82437233)

            ' rstr_dt stamps every report and detail line and goes to WriteXMLData and
            ' SaveInventoryReport. rstr_dt_xml, formatted from a separate DateTime.Now read, goes
            ' only to SaveSupplyLevel.
            rstr_dt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            '* Variável Temporária para o XML
            rstr_dt_xml = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '* Procedimento para ativar para obter informação
            _reportLines.Clear()
            ' Both lists are emptied before the request. If the SNMP call fails, this call leaves
            ' them empty rather than holding the previous printer's lines.
            _detailLines.Clear()

            '* VERIFICAR VERSÃO SNMP PARA RESULT
            Select Case ver.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' The printer address string is parsed into the library's IpAddress type used by
            ' UdpTarget.
            Dim end_prn_ip As New SnmpSharpNet.IpAddress(prn)
            ' Port 161 is the standard SNMP agent port. The target waits 2000 ms for a reply and
            ' retries once.
            Dim target As New UdpTarget(end_prn_ip, 161, 2000, 1)

            '* PDU Request Class
            pduReq = New Pdu(PduType.Get)

            ' Response indices follow this order: 0 serial, 1 model, 2 read date, 3 error type, 4
            ' page counter, 5 duplex counter, 6 and 7 hex colour and black-and-white counters, 8
            ' black level, 9 to 14 further counters, 15 to 22 serial and toner-number pairs for
            ' black, cyan, magenta and yellow, and 23 and 24 tray values. Inserting or moving an
            ' entry shifts every later index.
            pduReq.VbList.Add(ResourceStrings.GetString(82412720))
            pduReq.VbList.Add(ResourceStrings.GetString(82347510))
            pduReq.VbList.Add(ResourceStrings.GetString(82439209))
            pduReq.VbList.Add(ResourceStrings.GetString(82436139))
            pduReq.VbList.Add(ResourceStrings.GetString(82346057))
            pduReq.VbList.Add(ResourceStrings.GetString(82346028))
            pduReq.VbList.Add(ResourceStrings.GetString(82397990))
            pduReq.VbList.Add(ResourceStrings.GetString(82398015))
            pduReq.VbList.Add(ResourceStrings.GetString(82346648))
            pduReq.VbList.Add(ResourceStrings.GetString(82352634))
            pduReq.VbList.Add(ResourceStrings.GetString(82352596))
            pduReq.VbList.Add(ResourceStrings.GetString(82352558))
            pduReq.VbList.Add(ResourceStrings.GetString(82346689))
            pduReq.VbList.Add(ResourceStrings.GetString(82354291))
            pduReq.VbList.Add(ResourceStrings.GetString(82352505))
            pduReq.VbList.Add(ResourceStrings.GetString(82351658))
            pduReq.VbList.Add(ResourceStrings.GetString(82346378))
            pduReq.VbList.Add(ResourceStrings.GetString(82351621))
            pduReq.VbList.Add(ResourceStrings.GetString(82353042))
            pduReq.VbList.Add(ResourceStrings.GetString(82352092))
            pduReq.VbList.Add(ResourceStrings.GetString(82353005))
            pduReq.VbList.Add(ResourceStrings.GetString(82352055))
            pduReq.VbList.Add(ResourceStrings.GetString(82352964))
            '* Informação da Bandeja
            pduReq.VbList.Add(ResourceStrings.GetString(82353134))
            pduReq.VbList.Add(ResourceStrings.GetString(82353080))

            '* Obter RESULT
            Try
                ' result is declared As Object, so result.Pdu is late-bound and works whichever
                ' packet type Request returns. Finally closes the UDP socket even when Request
                ' throws, and an SnmpException then reaches the outer handler.
                result = target.Request(pduReq, param)
            Finally
                target.Close()
            End Try

            '* Result 1 -> Serial
            sSerial_Numb = result.Pdu.VbList(0).Value.ToString()
            ' The model here is a fixed resource value. The model the device reports is kept in
            ' mdl_prn and is only passed to SaveInventoryReport.
            sModel = ResourceStrings.GetString(82433409)

            '* Result 2 -> Modelo
            Dim mdl_prn As String = result.Pdu.VbList(1).Value.ToString()

            '* Result 3 -> Data de Leitura
            Dim dt_rd As String = result.Pdu.VbList(2).Value.ToString()

            errDesc = String.Empty
            ' The raw error value is mapped to a description by the Select below. A value matching
            ' none of the five cases leaves errDesc empty, as set just above.
            errTyp = result.Pdu.VbList(3).Value.ToString()

            Select Case errTyp
                Case ResourceStrings.GetString(82437027)
                    errDesc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    errDesc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    errDesc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    errDesc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    errDesc = ResourceStrings.GetString(82436943)
            End Select

            '* Result 5 -> Contador
            cnt_prn = result.Pdu.VbList(4).Value.ToString()

            '* Result 6 -> Contador Duplex
            Dim cnt_prn_dpx As String = result.Pdu.VbList(5).Value.ToString()

            '* Como não coloquei aquele valor ao imprimir, removo o mesmo com o replace
            Dim cnt_prn_col As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            '* Como não coloquei aquele valor ao imprimir, removo o mesmo com o replace
            Dim cnt_prn_bw As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The black level is converted outside the inner Try blocks. It feeds the first report
            ' line, the black toner detail line, SaveSupplyLevel and the event call.
            sNumb_Black = CInt(result.Pdu.VbList(8).Value.ToString())

            ' This is reset to 0 before the counter block. If that block fails before entry 10 is
            ' read, the cyan, magenta and yellow detail lines and supply records use 0 as their
            ' level.
            index_temp = 0

            ' Every report line shares one prefix: device name, device serial, timestamp and page
            ' counter, joined by the same separator resource. After that prefix come a label
            ' resource and one value.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82436922) + CStr(sNumb_Black))

            ' Lines are added one by one, so if a conversion fails partway, the lines already
            ' added stay in _reportLines, the rest are skipped and the error block is logged.
            Try

                ' Kept in its own variable because it is summed with entry 10 further down.
                index_first = CInt(result.Pdu.VbList(9).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82443894) + CStr(index_first))

                ' index_temp outlives this block. It is reused as the level for the cyan, magenta
                ' and yellow toner records.
                index_temp = CInt(result.Pdu.VbList(10).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82443870) + CStr(index_temp))

                ' index_var is overwritten for each following value, so each report line must be
                ' added before the next read.
                Dim index_var As Integer = CInt(result.Pdu.VbList(11).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82437526) + CStr(index_var))

                index_var = CInt(result.Pdu.VbList(12).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82437538) + CStr(index_var))

                index_var = CInt(result.Pdu.VbList(13).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82437499) + CStr(index_var))

                '* Valor retornado pela somatória
                index_var = index_first + index_temp

                ' This line reports the sum of entries 9 and 10 rather than a value read from the
                ' device; for example, 120 and 80 give 200.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82443833) + CStr(index_var))

                index_var = CInt(result.Pdu.VbList(14).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82390642) + CStr(index_var))

                ' The two tray entries are added together into one report value; for example, 250
                ' and 500 give 750.
                index_var = CInt(result.Pdu.VbList(23).Value.ToString()) + CInt(result.Pdu.VbList(24).Value.ToString())

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82437485) + CStr(index_var))

            Catch ex As Exception

                ' The error block is framed by the same resource line before and after and holds a
                ' message, the printer address and the exception text, each timestamped.
                ' GravaLogError then writes it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82354425))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + prn)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                '* Procedimento para criar log de erro
                GravaLogError()

            End Try

            ' Each colour reads a toner serial at an odd index and its toner number at the next
            ' even index: 15/16 black, 17/18 cyan, 19/20 magenta and 21/22 yellow. Each then adds
            ' one detail line and calls SaveSupplyLevel. If a later colour fails, the earlier
            ' colours' lines and records remain.
            Try

                '* Serial Number Toner Black
                sSerial_Numb_Pdu = result.Pdu.VbList(15).Value.ToString()

                ' Spl_Serial_Doc, Toner and the colour name come from _dh rather than from the
                ' device. They are reread for every colour.
                sSpl_Serial = CStr(_dh.Spl_Serial_Doc)

                sToner_Kind = ResourceStrings.GetString(82392178)

                '* Custom Toner
                sToner = _dh.Toner

                '* Obter número do Toner através do IndexVar
                srNumb_Toner = CInt(result.Pdu.VbList(16).Value.ToString())

                '* Retirar Cor Toner
                sClr = _dh.Color_Black

                ' Detail line layout: the shared prefix, then level, toner serial from the device,
                ' sSpl_Serial, toner kind, toner, toner number and colour, all joined by the same
                ' separator.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82438990) + CStr(sNumb_Black) + ResourceStrings.GetString(82438990) + sSerial_Numb_Pdu + ResourceStrings.GetString(82438990) + sSpl_Serial + ResourceStrings.GetString(82438990) + sToner_Kind + ResourceStrings.GetString(82438990) + sToner + ResourceStrings.GetString(82438990) + CStr(srNumb_Toner) + ResourceStrings.GetString(82438990) + sClr)

                ' Black passes sNumb_Black, from entry 8, as its level. sSerial_Numb is the
                ' printer serial from entry 0, and sModel is the fixed resource model.
                SaveSupplyLevel(_deviceName, _deviceSerial, rstr_dt_xml, sSerial_Numb, sModel, cnt_prn, sToner, sClr, sSerial_Numb_Pdu, sNumb_Black, sSpl_Serial, srNumb_Toner)

                '* Serial Number Toner Cyan
                sSerial_Numb_Pdu = result.Pdu.VbList(17).Value.ToString()

                sSpl_Serial = CStr(_dh.Spl_Serial_Doc)

                sToner_Kind = ResourceStrings.GetString(82392178)

                '* Custom Toner
                sToner = _dh.Toner

                '* Obter número do Toner através do IndexVar
                srNumb_Toner = CInt(result.Pdu.VbList(18).Value.ToString())

                sClr = _dh.Color_Cyan

                ' Cyan, magenta and yellow all pass index_temp, the value read from entry 10 or 0
                ' if that read failed, as their level.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82438990) + CStr(index_temp) + ResourceStrings.GetString(82438990) + sSerial_Numb_Pdu + ResourceStrings.GetString(82438990) + sSpl_Serial + ResourceStrings.GetString(82438990) + sToner_Kind + ResourceStrings.GetString(82438990) + sToner + ResourceStrings.GetString(82438990) + CStr(srNumb_Toner) + ResourceStrings.GetString(82438990) + sClr)

                SaveSupplyLevel(_deviceName, _deviceSerial, rstr_dt_xml, sSerial_Numb, sModel, cnt_prn, sToner, sClr, sSerial_Numb_Pdu, index_temp, sSpl_Serial, srNumb_Toner)

                '* Serial Number Toner Magenta
                sSerial_Numb_Pdu = result.Pdu.VbList(19).Value.ToString()

                sSpl_Serial = CStr(_dh.Spl_Serial_Doc)

                sToner_Kind = ResourceStrings.GetString(82392178)

                '* Custom Toner
                sToner = _dh.Toner

                '* Obter número do Toner através do IndexVar
                srNumb_Toner = CInt(result.Pdu.VbList(20).Value.ToString())

                sClr = _dh.Color_Magenta

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82438990) + CStr(index_temp) + ResourceStrings.GetString(82438990) + sSerial_Numb_Pdu + ResourceStrings.GetString(82438990) + sSpl_Serial + ResourceStrings.GetString(82438990) + sToner_Kind + ResourceStrings.GetString(82438990) + sToner + ResourceStrings.GetString(82438990) + CStr(srNumb_Toner) + ResourceStrings.GetString(82438990) + sClr)

                SaveSupplyLevel(_deviceName, _deviceSerial, rstr_dt_xml, sSerial_Numb, sModel, cnt_prn, sToner, sClr, sSerial_Numb_Pdu, index_temp, sSpl_Serial, srNumb_Toner)

                '* Serial Number Toner Yellow
                sSerial_Numb_Pdu = result.Pdu.VbList(21).Value.ToString()

                sSpl_Serial = CStr(_dh.Spl_Serial_Doc)

                sToner_Kind = ResourceStrings.GetString(82392178)

                '* Custom Toner
                sToner = _dh.Toner

                '* Obter número do Toner através do IndexVar
                srNumb_Toner = CInt(result.Pdu.VbList(22).Value.ToString())

                sClr = _dh.Color_Yellow

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + rstr_dt + ResourceStrings.GetString(82438990) + cnt_prn + ResourceStrings.GetString(82438990) + CStr(index_temp) + ResourceStrings.GetString(82438990) + sSerial_Numb_Pdu + ResourceStrings.GetString(82438990) + sSpl_Serial + ResourceStrings.GetString(82438990) + sToner_Kind + ResourceStrings.GetString(82438990) + sToner + ResourceStrings.GetString(82438990) + CStr(srNumb_Toner) + ResourceStrings.GetString(82438990) + sClr)

                SaveSupplyLevel(_deviceName, _deviceSerial, rstr_dt_xml, sSerial_Numb, sModel, cnt_prn, sToner, sClr, sSerial_Numb_Pdu, index_temp, sSpl_Serial, srNumb_Toner)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + prn)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                '* Procedimento para criar log de erro
                GravaLogError()

            End Try

            ' Alerts and events are fetched even when the counter or toner blocks failed. They use
            ' the same address, community and version as the main poll.
            Alertas = GetDeviceAlerts(prn, cmmt, ver)

            ' The events call also receives the page counter and the black level read from this
            ' response.
            Eventos = _deviceEvents.GetDeviceAlerts(prn, cmmt, ver, cnt_prn, _deviceName, _deviceSerial, sNumb_Black)

            '* Procedimento para gerar um XML
            Try
                ' Both exports share one Try. If WriteXMLData throws, SaveInventoryReport is skipped
                ' for this poll.
                WriteXMLData(prn, cmmt, ver, sModel, sSerial_Numb, cnt_prn, rstr_dt)
                ' The inventory export gets the decoded colour and black-and-white counters, the
                ' device read date, the mapped error description and the model reported by the
                ' device.
                SaveInventoryReport(_deviceName, _deviceSerial, rstr_dt, sModel, sSerial_Numb, cnt_prn, cnt_prn_dpx, dt_rd, errDesc, cnt_prn_col, cnt_prn_bw, prn, mdl_prn, sPathSN, sPathLogPrn)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                '* Procedimento para criar log de erro
                GravaLogError()
            End Try

        Catch ex1 As SnmpSharpNet.SnmpException

            ' Reached when the SNMP request fails. Nothing after the request runs, so no lines,
            ' supply records, alerts or exports are produced for this printer in this call.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356482))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + prn)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex1.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            '* Procedimento para criar log de erro
            GravaLogError()

        End Try

    End Sub


#End Region


End Class
