' Polls one printer over SNMP and turns its answers into counter report lines, supply-level detail
' lines, saved supply records and an inventory record. A single Get request fetches identity,
' status, page counters and the first four toner levels, which are read back by position. Further
' counters and the other supplies are fetched with separate QueryValueInt and QueryValueText
' calls. The code works through shared members of the partial GetData class: it clears and refills
' _reportLines and _detailLines, reads _deviceName, _deviceSerial and _dh, and sets DeviceHomolog,
' Alertas and Eventos. Results go out through SaveSupplyLevel, then the alert collectors, then
' WriteXMLData and SaveInventoryReport, and failures are appended to _errorLog before
' GravaLogError writes them.
Imports TorneRo.Resources.Library

Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' strip is parsed as the agent's IP address and strcomunitySNMP is the community. strversao
    ''' selects the protocol version after it is upper-cased and trimmed, so case and surrounding
    ''' spaces do not matter. The same three values are passed to every QueryValueInt,
    ''' QueryValueText and alert call, so each follow-up request reaches the same agent with the
    ''' same credentials as the bulk Get.
    ''' </summary>
    Private Sub PollPrinterCounters3(ByVal strip As String, ByVal strcomunitySNMP As String, ByVal strversao As String, ByVal Salvardb As Boolean)
        'grava arquivo de maquina

        Try

            ' DeviceHomolog is assigned before any network traffic, so it holds this value even
            ' when the poll later fails and the outer Catch runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Identity fields filled from the bulk response and passed on to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            Dim skNumeroSerie As String
            Dim skVendor As String
            Dim skFabricante As String
            Dim skModelo As String
            Dim skfwVersion As String
            Dim skNomeNode As String

            ' Page counters: skTotal is the device total, and skPreto and skColor are derived from
            ' it by subtraction further down.
            Dim skTotal As Integer
            Dim skPreto As Integer
            Dim skColor As Integer

            ' result is declared As Object, so result.Pdu.VbList is resolved by late binding at
            ' run time against whatever packet target.Request returns.
            Dim result As Object
            Dim pduBusca As Pdu
            Dim agentParams As AgentParameters
            ' The community is wrapped in an OctetString and becomes part of agentParams, whose
            ' Version is set by the Select Case below.
            Dim comunidade As New OctetString(strcomunitySNMP)
            agentParams = New AgentParameters(comunidade)

            ' Both values are passed unchanged to SaveInventoryReport and are not sent as part of the
            ' request.
            Dim skOIDAdicional As String = ResourceStrings.GetString(82443000)
            Dim skSerialNumber As String = ResourceStrings.GetString(82437233)

            Dim skdev_name As String
            Dim skdev_Dstriptor As String

            Dim skstatusID As String
            Dim skstatusDesc As String
            ' skHora and skDataL are formatted once from the same clock reading source, so every
            ' report line, detail line and saved record of this poll carries the same time and
            ' date stamps.
            Dim skHora As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim skDataL As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' o_skTPM and o_skCor hold sums of two counters each, and those sums are subtracted
            ' from skTotal. o_skTPM is also reused as the counter value stored with most supply
            ' records.
            Dim o_skTPM As Integer
            Dim o_skCor As Integer


            ' Both line buffers are emptied first, so after a run they hold only this device's
            ' lines and never accumulate lines from earlier polls.
            _reportLines.Clear()
            _detailLines.Clear()

            'selecao da versao do protocolo snmp 
            Select Case strversao.ToUpper.Trim
                ' Only agentParams.Version decides the protocol used. The packet object assigned
                ' to result in each branch is replaced by the return value of target.Request
                ' further down.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select


            ' The address string is parsed by SnmpSharpNet, so an unparsable strip fails here
            ' before any request is sent.
            Dim ip As New SnmpSharpNet.IpAddress(strip)
            ' SnmpSharpNet UdpTarget arguments are port 161, a 2000 ms timeout and 1 retry. The
            ' target is used for this one bulk request only; every later query goes through the
            ' QueryValue helpers.
            Dim target As UdpTarget = New UdpTarget(ip, 161, 2000, 1)


            ' A single Get PDU returns the bindings in the order they were added. All later reads
            ' use fixed positions in VbList, so adding, removing or reordering an entry shifts
            ' every index used below.
            pduBusca = New Pdu(PduType.Get)
            'Adicionando Objetos de Busca
            pduBusca.VbList.Add(ResourceStrings.GetString(82412659))
            pduBusca.VbList.Add(ResourceStrings.GetString(82390088))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442456))
            pduBusca.VbList.Add(ResourceStrings.GetString(82436187))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408655))
            pduBusca.VbList.Add(ResourceStrings.GetString(82436163))
            pduBusca.VbList.Add(ResourceStrings.GetString(82436139))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408234))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408602))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408552))
            pduBusca.VbList.Add(ResourceStrings.GetString(82348472))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408471))
            pduBusca.VbList.Add(ResourceStrings.GetString(82408602))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442369))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442339))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442309))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442279))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442745))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442715))
            pduBusca.VbList.Add(ResourceStrings.GetString(82437954))
            pduBusca.VbList.Add(ResourceStrings.GetString(82437924))
            pduBusca.VbList.Add(ResourceStrings.GetString(82437894))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442932))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442902))
            pduBusca.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' Finally closes the UDP socket even when Request throws. An SnmpException then
                ' lands in the outer Catch, and any other exception type leaves this method.
                result = target.Request(pduBusca, agentParams)
            Finally
                target.Close()
            End Try

            ' The manufacturer comes from a resource string and is not read from the device. All
            ' shown code passes it unchanged to SaveSupplyLevel and the inventory writers.
            skFabricante = ResourceStrings.GetString(82349226)
            ' Value.ToString renders each SnmpSharpNet value type as text. Numeric counters are
            ' later parsed back with CInt.
            skModelo = result.Pdu.VbList(0).Value.ToString()
            skNumeroSerie = result.Pdu.VbList(1).Value.ToString()
            skfwVersion = result.Pdu.VbList(2).Value.ToString()

            ' Three resource-defined substrings are removed from the value's text, and HexToString
            ' converts what remains. The descriptor at position 5 goes through the same treatment.
            skdev_name = HexToString(result.Pdu.VbList(3).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            skNomeNode = result.Pdu.VbList(4).Value.ToString()

            skdev_Dstriptor = HexToString(result.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' skVendor is never assigned anything else in this method, so SaveInventoryReport always
            ' receives it empty.
            skVendor = String.Empty
            ' skstatusDesc starts empty, so a status code that matches none of the five cases
            ' below is reported with an empty description.
            skstatusDesc = String.Empty

            ' The status code is compared as text, so it must equal one of the resource strings
            ' exactly, with no trimming or numeric conversion.
            skstatusID = result.Pdu.VbList(6).Value.ToString()

            ' Each of the five known status codes maps to its own description string. The first
            ' matching Case wins.
            Select Case skstatusID
                Case ResourceStrings.GetString(82437027)
                    skstatusDesc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    skstatusDesc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    skstatusDesc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    skstatusDesc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    skstatusDesc = ResourceStrings.GetString(82436943)
            End Select

            ' CInt on the counter text parses it as a number. Text that is not numeric raises
            ' InvalidCastException, which the SnmpException handler does not catch, so it leaves
            ' this method before any report line is written.
            skTotal = CInt(result.Pdu.VbList(7).Value.ToString())
            ' Worked example: with positions 8 and 9 at 3000 and 500, o_skTPM is 3500. A total of
            ' 10000 then gives skPreto = 10000 - 3500 = 6500.
            o_skTPM = CInt(result.Pdu.VbList(8).Value.ToString()) + CInt(result.Pdu.VbList(9).Value.ToString())

            skPreto = (skTotal - o_skTPM)

            ' sk_Cor is taken directly from position 10 and reported as its own line, separate
            ' from the skColor difference computed below.
            Dim sk_Cor As Integer = CInt(result.Pdu.VbList(10).Value.ToString())

            ' Each QueryValueInt call is a separate request to the same agent, outside the bulk
            ' PDU, so every counter read this way adds one network round trip.
            Dim skA3PB = QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408933))
            Dim skA4PB = QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408883))

            ' Same subtraction pattern as black: with positions 11 and 12 at 1200 and 300 and a
            ' total of 10000, o_skCor is 1500 and skColor is 8500.
            o_skCor = CInt(result.Pdu.VbList(11).Value.ToString()) + CInt(result.Pdu.VbList(12).Value.ToString())
            skColor = skTotal - o_skCor
            ' The A3 colour counter is also read by its own request and goes only into the report
            ' line.
            Dim skA3Cor = QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82409325))

            'criar o contador total para consolidar para sharp
            Dim EhSharp = (_deviceName.Equals(ResourceStrings.GetString(82348543)))

            ' When _deviceName equals this resource string, o_skTPM is rebuilt from five
            ' individually queried counters, and skPreto is recomputed from it. This must happen
            ' before the report lines and supply records below, because both read o_skTPM and
            ' skPreto.
            If EhSharp = True Then
                ' Five separate requests whose results are added. For example, 1000 + 200 + 50 +
                ' 300 + 0 gives 1550, and with skTotal at 10000 skPreto becomes 8450.
                o_skTPM = QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408602)) + QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408829)) + QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408779)) + QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408552)) + QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82408729))
                skPreto = (skTotal - o_skTPM)
            End If

            ' Each of the nine report lines shares the prefix device name, device serial, time and
            ' serial number, joined by the same separator resource. A per-counter label resource
            ' follows, then the value. The order is total, skPreto, o_skTPM, sk_Cor, A3 and A4
            ' counters, o_skCor, skColor and A3 colour.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82436922) & CStr(skTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82443894) & CStr(skPreto))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82443870) & CStr(o_skTPM))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82380239) & CStr(sk_Cor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82380222) & CStr(skA3PB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82380196) & CStr(skA4PB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82437526) & CStr(o_skCor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82437538) & CStr(skColor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82437485) & CStr(skA3Cor))


            ''''''''''''''''''''''''''''''''' Oids referente a Toner, Fusor e unidade de imagem do Equipamento  '''''''''''''''''''''''''''''''''''''

            Try


                ' Any exception inside this block is caught by the empty Catch below. Supplies
                ' already added and saved stay recorded, the remaining ones are skipped, and
                ' execution continues to the alert collection.
                Dim skRestante, skTNTierst1 As String
                Dim skcor_Tnt, skrestante_Toner, sd_Umsatz As String
                Dim intlvl, calc_lvl As Integer

                ' The first four supplies come from the bulk response. The text value at the first
                ' position of each group is trimmed before it is written.
                skRestante = result.Pdu.VbList(13).Value.ToString().Trim
                ' skTNTierst1 and skrestante_Toner are set to empty for every supply in this
                ' method, so those columns are always empty in the detail lines and saved records.
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                ' _dh supplies the supply-type and colour labels written with each record, so the
                ' detail line and SaveSupplyLevel receive identical labels.
                sd_Umsatz = _dh.Toner
                skcor_Tnt = _dh.Color_Cyan
                intlvl = o_skTPM
                ' VB's / yields a Double, and CInt rounds it to the nearest integer, with halves
                ' going to the even integer. For example, 1234 / 2000 * 100 = 61.7 gives 62. A
                ' divisor of 0 makes the Double infinite or NaN, CInt throws OverflowException,
                ' and the Catch below ends supply processing.
                calc_lvl = CInt(CInt(result.Pdu.VbList(15).Value.ToString()) / CInt(result.Pdu.VbList(14).Value.ToString()) * 100)
                ' Detail line fields, in order: device name, device serial, time, serial number,
                ' total, remaining text, two empty fields, supply type, percentage and colour, all
                ' joined by the same separator resource.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                ' SaveSupplyLevel gets the date string skDataL, while the detail line uses the time
                ' string skHora.
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                ' Magenta repeats the cyan steps with the next group of three positions (16, 17
                ' and 18).
                skRestante = result.Pdu.VbList(16).Value.ToString().Trim
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Toner
                skcor_Tnt = _dh.Color_Magenta
                intlvl = o_skTPM
                calc_lvl = CInt(CInt(result.Pdu.VbList(18).Value.ToString()) / CInt(result.Pdu.VbList(17).Value.ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                skRestante = result.Pdu.VbList(19).Value.ToString().Trim
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Toner
                skcor_Tnt = _dh.Color_Yellow
                intlvl = o_skTPM
                calc_lvl = CInt(CInt(result.Pdu.VbList(21).Value.ToString()) / CInt(result.Pdu.VbList(20).Value.ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                ' Black toner uses the last group of the bulk response (22, 23 and 24).
                skRestante = result.Pdu.VbList(22).Value.ToString().Trim
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Toner
                skcor_Tnt = _dh.Color_Black
                ' Black toner is the only supply stored with skTotal as its counter. All other
                ' supplies store o_skTPM.
                intlvl = skTotal
                calc_lvl = CInt(CInt(result.Pdu.VbList(24).Value.ToString()) / CInt(result.Pdu.VbList(23).Value.ToString()) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)


                'Drum_Photoconductor_Cyan
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82442826))
                ' From here on, every supply is read by separate queries rather than from the bulk
                ' response, usually one text query plus two integer queries for the ratio.
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Drum_Photoconductor
                skcor_Tnt = _dh.Color_Cyan
                intlvl = o_skTPM
                ' The dividend and the divisor come from two separate requests, so their readings
                ' are taken at slightly different moments. The ratio and rounding follow the same
                ' rule as the toner groups, including the OverflowException on a zero divisor.
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443236)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82442754)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Developer_Cyan
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443206))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Developer
                skcor_Tnt = _dh.Color_Cyan
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443088)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443134)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Drum_Photoconductor_Magenta
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443058))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Drum_Photoconductor
                skcor_Tnt = _dh.Color_Magenta
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443468)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443498)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Developer_Magenta
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443438))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Developer
                skcor_Tnt = _dh.Color_Magenta
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443320)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443366)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)


                'Drum_Photoconductor_Yellow
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443290))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Drum_Photoconductor
                skcor_Tnt = _dh.Color_Yellow
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443700)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443730)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Developer_Yellow
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443670))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Developer
                skcor_Tnt = _dh.Color_Yellow
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443557)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443584)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Drum_Photoconductor_Black
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443526))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Drum_Photoconductor
                skcor_Tnt = _dh.Color_Black
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443925)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82443952)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Developer_Black
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82400819))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Developer
                skcor_Tnt = _dh.Color_Black
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82401257)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82400788)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Waste_Toner
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410169))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Waste_Toner
                skcor_Tnt = _dh.Color_Na
                intlvl = o_skTPM
                ' Waste toner stores the queried integer as is, with no ratio or scaling to 100.
                calc_lvl = QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410111))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Fuser
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410064))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Fuser
                skcor_Tnt = _dh.Color_Na
                intlvl = o_skTPM
                ' Fuser, imaging unit, transfer roller and ozone filter all use the ratio rule
                ' with the neutral colour label _dh.Color_Na.
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410006)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410037)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Konica_Imaging_Unit
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410475))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Konica_Imaging_Unit
                skcor_Tnt = _dh.Color_Na
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410401)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410444)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Transfer_Roller
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410370))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Transfer_Roller
                skcor_Tnt = _dh.Color_Na
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410296)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410343)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

                'Konica_Ozone_filter
                skRestante = QueryValueText(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410269))
                skTNTierst1 = String.Empty
                skrestante_Toner = String.Empty
                sd_Umsatz = _dh.Konica_Ozone_Filter
                skcor_Tnt = _dh.Color_Na
                intlvl = o_skTPM
                calc_lvl = CInt(QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410707)) / QueryValueInt(strip, strcomunitySNMP, strversao, ResourceStrings.GetString(82410750)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & skHora & ResourceStrings.GetString(82438990) & skNumeroSerie & ResourceStrings.GetString(82438990) & CStr(skTotal) & ResourceStrings.GetString(82438990) & skRestante & ResourceStrings.GetString(82438990) & skTNTierst1 & ResourceStrings.GetString(82438990) & skrestante_Toner & ResourceStrings.GetString(82438990) & sd_Umsatz & ResourceStrings.GetString(82438990) & CStr(calc_lvl) & ResourceStrings.GetString(82438990) & skcor_Tnt)
                SaveSupplyLevel(_deviceName, _deviceSerial, skDataL, skModelo, skFabricante, skNumeroSerie, sd_Umsatz, skcor_Tnt, skRestante, intlvl, skTNTierst1, calc_lvl)

            Catch ex As System.Exception

            End Try

            'projeto de alertas

            Alertas = GetDeviceAlerts(strip, strcomunitySNMP, strversao)

            ' The event collector receives the serial number and total counter read above, so it
            ' depends on the bulk response having been parsed. An SnmpException here goes to the
            ' outer handler.
            Eventos = _deviceEvents.GetDeviceAlerts(strip, strcomunitySNMP, strversao, skNumeroSerie, _deviceName, _deviceSerial, skTotal)

            ''''''''''''''''''''Printers Device Type Output '''''''''''''''''''''

            Try

                ' The XML output runs first. If it throws, SaveInventoryReport is skipped and the
                ' inner Catch logs the failure instead of the outer one.
                WriteXMLData(strip, strcomunitySNMP, strversao, skFabricante, skModelo, skNumeroSerie, skHora)
                SaveInventoryReport(_deviceName, _deviceSerial, skHora, skFabricante, skModelo, skNumeroSerie, skVendor, skfwVersion, skstatusDesc, skdev_Dstriptor, skdev_name, strip, skNomeNode, skOIDAdicional, skSerialNumber)

            Catch ex As System.Exception

                ' Logs a five-line block: separator line, timestamped message, timestamped
                ' address, timestamped exception text, separator line. GravaLogError is then
                ' called to write _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strip)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


        Catch ex As SnmpSharpNet.SnmpException
            'gravando log rotina para erro no processo 
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Same five-line block shape as the output handler but with a different message
            ' resource. It is reached only for SnmpException, raised either by the bulk Get or by
            ' calls outside the inner Try blocks.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strip)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' GravaLogError runs after the block is complete, so all five lines of this failure
            ' are in _errorLog when it writes.
            GravaLogError()

        End Try

    End Sub


End Class
