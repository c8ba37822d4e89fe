' Polls one printer over SNMP with a single Get request that carries a long fixed list of
' variables, then turns the reply into page-counter summary lines and per-supply level lines.
' Values are read back from the reply through late-bound property chains that take a numeric
' position, so the request order and those positions have to stay in step. Counter lines go into
' _reportLines and supply lines into _detailLines; both are cleared at the start, and each supply
' is also passed to SaveSupplyLevel. After the supplies, alerts and events are fetched, then
' WriteXMLData and SaveInventoryReport run in that order. Only SnmpException is caught at the top
' level, so any other failure outside the inner Try blocks leaves the method.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Runs one full poll of the device at deviceIp and writes into the shared _reportLines,
    ''' _detailLines, DeviceHomolog, Alertas, Eventos and _errorLog members. The work goes in order:
    ''' build and send the request, read the counters, write the summary lines, then handle each
    ''' supply, then fetch alerts and events, then persist. A failure in an early step stops every
    ''' later step unless that step sits inside its own Try.
    ''' </summary>
    Private Sub PollDeviceSupplies4(ByVal deviceIp As String, ByVal community As String, ByVal argverSnmp As String, ByVal argPing As Boolean)

        ' This handler only catches SnmpException. A failed CInt, a short Split result or a
        ' late-binding error in the counter section goes straight to the caller, with nothing
        ' written to _errorLog.
        Try
            ' The first argument comes from the same resource key that origen is set from below,
            ' so the trace calls and the saved records carry the same source tag.
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim result As Pdu
            ' Declared as Object so that the CallByName chains below can reach members by name
            ' through late binding. The packet set in the Select Case is only a starting value,
            ' because the result of target.Request replaces it before any read.
            Dim xmlResultado As Object

            ' Fabricante and modelo are fixed resource values, not read from the device, and they
            ' are passed unchanged to SaveInventoryReport at the end.
            Dim Fabricante As String = ResourceStrings.GetString(82443000)
            Dim modelo As String = ResourceStrings.GetString(82437233)

            ' Both timestamps come from a single clock moment but use two format strings. The
            ' summary lines and WriteXMLData use dataleitura, while every supply line and
            ' SaveSupplyLevel call uses dataleituraDetalhe.
            Dim dataleitura As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dataleituraDetalhe As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing both buffers first keeps lines from an earlier poll out of this device's
            ' output, because every later step only appends.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The community string is wrapped in an OctetString so AgentParameters can carry it.
            ' The version is set on param in the Select Case that follows.
            Dim octetos As New OctetString(community)
            Dim param As New AgentParameters(octetos)

            ' The input is trimmed and upper-cased before the comparison, so a value with extra
            ' spaces or lower-case letters still matches its resource string. If no case matches,
            ' param keeps its default version and xmlResultado stays Nothing until the request.
            Select Case argverSnmp.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    xmlResultado = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    xmlResultado = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    xmlResultado = New SnmpV3Packet()

            End Select

            Dim ipaddr As New IpAddress(deviceIp)
            ' In SnmpSharpNet these arguments are port 161 (the standard SNMP agent port), a 2000
            ' ms timeout and one retry. A device that does not answer therefore holds the method
            ' for roughly two timeout periods before the request fails.
            Dim target As New UdpTarget(ipaddr, 161, 2000, 1)

            ' A plain Get PDU returns one value for each variable added, in the order added.
            result = New Pdu(PduType.Get)

            ' The reads below pick values by numeric position, so these Add calls must keep their
            ' order. Inserting or removing an entry shifts every position after it, and every
            ' CallByName index and capacity pair then has to move with it.
            result.VbList.Add(ResourceStrings.GetString(82365051))
            result.VbList.Add(ResourceStrings.GetString(82392063))
            result.VbList.Add(ResourceStrings.GetString(82392030))
            result.VbList.Add(ResourceStrings.GetString(82391976))
            result.VbList.Add(ResourceStrings.GetString(82439209))
            result.VbList.Add(ResourceStrings.GetString(82397990))
            result.VbList.Add(ResourceStrings.GetString(82398015))
            result.VbList.Add(ResourceStrings.GetString(82436139))
            result.VbList.Add(ResourceStrings.GetString(82401073))
            result.VbList.Add(ResourceStrings.GetString(82365557))
            result.VbList.Add(ResourceStrings.GetString(82365784))
            result.VbList.Add(ResourceStrings.GetString(82365748))
            result.VbList.Add(ResourceStrings.GetString(82366053))
            result.VbList.Add(ResourceStrings.GetString(82366001))
            result.VbList.Add(ResourceStrings.GetString(82368669))
            ' One resource key is added several times here and once more near the end of the list.
            ' Each Add takes its own slot, so the repeats still count when working out the
            ' positions used by the reads.
            result.VbList.Add(ResourceStrings.GetString(82439184))
            result.VbList.Add(ResourceStrings.GetString(82439184))
            result.VbList.Add(ResourceStrings.GetString(82439184))
            result.VbList.Add(ResourceStrings.GetString(82439184))
            result.VbList.Add(ResourceStrings.GetString(82442369))
            result.VbList.Add(ResourceStrings.GetString(82442339))
            result.VbList.Add(ResourceStrings.GetString(82442309))
            result.VbList.Add(ResourceStrings.GetString(82442279))
            result.VbList.Add(ResourceStrings.GetString(82442745))
            result.VbList.Add(ResourceStrings.GetString(82442715))
            result.VbList.Add(ResourceStrings.GetString(82437954))
            result.VbList.Add(ResourceStrings.GetString(82437924))
            result.VbList.Add(ResourceStrings.GetString(82437894))
            result.VbList.Add(ResourceStrings.GetString(82442932))
            result.VbList.Add(ResourceStrings.GetString(82442902))
            result.VbList.Add(ResourceStrings.GetString(82442856))
            result.VbList.Add(ResourceStrings.GetString(82443206))
            result.VbList.Add(ResourceStrings.GetString(82443134))
            result.VbList.Add(ResourceStrings.GetString(82443088))
            result.VbList.Add(ResourceStrings.GetString(82443058))
            result.VbList.Add(ResourceStrings.GetString(82443498))
            result.VbList.Add(ResourceStrings.GetString(82443468))
            result.VbList.Add(ResourceStrings.GetString(82443438))
            result.VbList.Add(ResourceStrings.GetString(82443366))
            result.VbList.Add(ResourceStrings.GetString(82443320))
            result.VbList.Add(ResourceStrings.GetString(82443290))
            result.VbList.Add(ResourceStrings.GetString(82443730))
            result.VbList.Add(ResourceStrings.GetString(82443700))
            result.VbList.Add(ResourceStrings.GetString(82442826))
            result.VbList.Add(ResourceStrings.GetString(82442754))
            result.VbList.Add(ResourceStrings.GetString(82443236))
            result.VbList.Add(ResourceStrings.GetString(82443670))
            result.VbList.Add(ResourceStrings.GetString(82443584))
            result.VbList.Add(ResourceStrings.GetString(82443557))
            result.VbList.Add(ResourceStrings.GetString(82443526))
            result.VbList.Add(ResourceStrings.GetString(82443952))
            result.VbList.Add(ResourceStrings.GetString(82443925))
            result.VbList.Add(ResourceStrings.GetString(82400819))
            result.VbList.Add(ResourceStrings.GetString(82400788))
            result.VbList.Add(ResourceStrings.GetString(82401257))
            result.VbList.Add(ResourceStrings.GetString(82439184))
            result.VbList.Add(ResourceStrings.GetString(82365938))
            result.VbList.Add(ResourceStrings.GetString(82365889))
            result.VbList.Add(ResourceStrings.GetString(82365852))

            Try
                ' Request sends the PDU and waits for the reply, which replaces the packet object
                ' built earlier. The Finally block closes the UDP target whether the call returns
                ' or throws. An SnmpException from here goes to the outer handler, and no lines
                ' are written for the device.
                xmlResultado = target.Request(result, param)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379712))
            ' retorno and descricaoItem, set further down, come from the same resource key.
            ' retorno is passed to WriteXMLData and SaveInventoryReport.
            Dim retorno As String = ResourceStrings.GetString(82364652)
            Dim origen As String = ResourceStrings.GetString(82360744)
            ' Each read follows the same three-step late-bound chain: one property of the reply,
            ' then an indexed property using the given position, then a value property converted
            ' with ToString. These three reads take positions 1, 3 and 4 as plain text.
            Dim modeloEquipo As String = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim numeroSerie As String = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim nomeEquipo As String = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Before HexToString runs, the raw text has a resource-defined substring removed.
            ' Positions 5 and 6 are decoded this way and passed to SaveInventoryReport as the two
            ' info texts.
            Dim textoInfo1 As String = HexToString(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoInfo2 As String = HexToString(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value at position 8 is split on semicolons, and the second piece is split again
            ' on commas. Only the first comma field, contadorColorValues(0), is used later. If the
            ' value has no semicolon, contadorColors(1) throws IndexOutOfRangeException, which the
            ' outer SnmpException handler does not catch.
            Dim contadorColors As String() = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            Dim contadorColorValues As String() = contadorColors(1).Split(","c)
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379703))
            ' Positions 9 to 14 and 55 must hold whole-number text. CInt throws on anything else,
            ' and since this code is outside any inner Try, the whole poll ends at that point.
            Dim contadorTotal As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorMono As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorColor As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorCopiaMono As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorCopiaColor As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorDuplex As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim contadorAdicional As Integer = CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 55), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Copies are split out from the totals. For example, total 1000, mono 700, colour 300,
            ' mono copies 100 and colour copies 50 give copies 150, prints 850, mono prints 600
            ' and colour prints 250. Nothing clamps the results, so copy counts larger than their
            ' totals yield negative numbers.
            Dim contadorCopias As Integer = contadorCopiaMono + contadorCopiaColor
            Dim contadorImpressoes As Integer = contadorTotal - contadorCopias
            Dim contadorImpressoesMono As Integer = contadorMono - contadorCopiaMono
            Dim contadorImpressoesColor As Integer = contadorColor - contadorCopiaColor

            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379679))
            Dim condicao As String = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case condicao
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each summary line repeats the same prefix: device name, serial, read time and model,
            ' joined by one separator resource. Then comes a per-counter resource, and the counter
            ' value is appended last as text. The lines are added in a fixed order, one per
            ' counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82436922) & contadorTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82443894) & contadorMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82443870) & contadorColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82380222) & contadorCopiaMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82380196) & contadorCopiaColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82380239) & contadorCopias)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82379870) & contadorImpressoes)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82380173) & contadorImpressoesMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82380147) & contadorImpressoesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82437526) & contadorDuplex)
            ' This line is total minus duplex and is computed inline rather than stored. For
            ' example, 1000 total with 200 duplex gives 800.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82437538) & (contadorTotal - contadorDuplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataleitura & ResourceStrings.GetString(82438990) & modeloEquipo & ResourceStrings.GetString(82381431) & contadorAdicional)

            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379655))

            ' Each supply has its own Try, so a missing or malformed entry drops only that
            ' supply's detail line and SaveSupplyLevel call, and the next supply still
            ' runs. The local variables are shared by all blocks and set again in each one.
            Try
                Dim suprimentoDescricao As String
                Dim ObservacoesCRUM As String
                Dim CRUMSERIAL As String
                Dim TipoInsumo As String
                Dim Cor As String
                Dim capacidade As Integer
                Dim strOid2 As String()
                Dim serialDispositivo As String
                Dim equipModel As String
                Dim descricaoItem As String

                suprimentoDescricao = String.Empty
                ObservacoesCRUM = String.Empty
                CRUMSERIAL = String.Empty
                TipoInsumo = String.Empty
                Cor = String.Empty
                capacidade = 0
                ' The serial and model are copied into locals once. Every supply line and
                ' SaveSupplyLevel call in the blocks below uses these copies.
                serialDispositivo = _deviceSerial
                equipModel = modeloEquipo
                ' descricaoItem is the same for every supply and goes unchanged to each
                ' SaveSupplyLevel call.
                descricaoItem = ResourceStrings.GetString(82364652)

                'Preto
                Try
                    ' The raw value is trimmed, a resource-defined substring is replaced, and
                    ' commas become spaces before the split on semicolons. The first field is the
                    ' description and the second is the CRUM serial. A value with no semicolon
                    ' makes strOid2(1) throw, so this supply is only logged and skipped.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = strOid2(1)
                    TipoInsumo = _dh.Toner
                    Cor = _dh.Color_Black
                    ' The percentage is the value at 21 divided by the value at 20, times 100.
                    ' VB's / operator divides as Double, so 3500 over 7000 gives 50. Non-integral
                    ' results are rounded to even, so 12.5 becomes 12. A zero at 20 gives Infinity
                    ' or NaN, and CInt then throws OverflowException, which the Catch below
                    ' handles. A negative reading at 21 gives a negative or zero percentage: -3
                    ' over 1000 becomes -0.3, which rounds to 0.
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    ' Within each block, the detail line and SaveSupplyLevel pass the same
                    ' counter. Black toner uses contadorTotal, and the blocks below each
                    ' choose contadorTotal or contadorColor, so change both calls together.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    ' SaveSupplyLevel is called only after the detail line has been added. If it
                    ' throws, the line stays in _detailLines while the Catch logs the failure.
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    ' Three trace lines are written, all with a header built from origen and the
                    ' model. The first names the supply and colour, the second the source and
                    ' model, and the third the exception message. If the failure came before the
                    ' assignments above, the description and colour shown are left over from the
                    ' previous block.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Azul
                Try
                    ' Cyan toner uses positions 22 to 24 and follows the same parsing and
                    ' percentage steps as black toner, but charges contadorColor.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = strOid2(1)
                    TipoInsumo = _dh.Toner
                    Cor = _dh.Color_Cyan
                    ' As in every block, the second position read is the divisor and the third is
                    ' the dividend. Here that is 24 over 23.
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Magenta (Rosa)
                Try
                    ' Magenta toner uses positions 25 to 27, with the value at 27 divided by the
                    ' value at 26.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = strOid2(1)
                    TipoInsumo = _dh.Toner
                    Cor = _dh.Color_Magenta
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Amarillo
                Try
                    ' Yellow toner uses positions 28 to 30, with the value at 30 divided by the
                    ' value at 29.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = strOid2(1)
                    TipoInsumo = _dh.Toner
                    Cor = _dh.Color_Yellow
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Drum Unit - Black
                Try
                    ' The black drum is read from positions 43 to 45, not in sequence after the
                    ' toners, while the colour drums use 31 to 39. CRUMSERIAL is forced to empty
                    ' and only strOid2(0) is read, so a value without a semicolon does not throw
                    ' in this block or any later one.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 43), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Black
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 45), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 44), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    ' The black drum line and its SaveSupplyLevel call both pass contadorTotal.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Drum Unit - Cyan
                Try
                    ' The cyan drum uses positions 31 to 33. Like the black drum, it passes
                    ' contadorTotal, not contadorColor.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Cyan
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 33), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Drum Unit - Magenta
                Try
                    ' The magenta drum uses positions 34 to 36 and passes contadorColor.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 34), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Magenta
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 36), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 35), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Drum Unit - Yellow
                Try
                    ' The yellow drum uses positions 37 to 39 and passes contadorColor.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 37), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Yellow
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 39), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 38), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Fusor
                Try
                    ' The fuser uses positions 40 to 42, gets the not-applicable colour value and
                    ' passes contadorColor.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 40), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Fuser
                    Cor = _dh.Color_Na
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 42), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 41), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorColor & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorColor, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Caja para Residuos
                Try
                    ' The waste box uses positions 46 to 48, gets the not-applicable colour value
                    ' and passes contadorTotal.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 46), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = _dh.Waste_Toner
                    Cor = _dh.Color_Na
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 48), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 47), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Xerox Transfer Belt Cleaner
                Try
                    ' The belt cleaner uses positions 49 to 51 and passes contadorTotal. CStr
                    ' converts the type value into the String that TipoInsumo holds.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 49), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = CStr(_dh.Xerox_Transfer_Belt_Cleaner)
                    Cor = _dh.Color_Na
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 51), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 50), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

                'Maquina de Transferencia Xerox Second Bias Transfer Roll
                Try
                    ' The transfer roll uses positions 52 to 54, the last supply positions before
                    ' the counter at 55 read earlier. It passes contadorTotal.
                    strOid2 = CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 52), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    suprimentoDescricao = strOid2(0)
                    ObservacoesCRUM = String.Empty
                    CRUMSERIAL = String.Empty
                    TipoInsumo = CStr(_dh.Xerox_Second_Bias_Transfer_Roll)
                    Cor = _dh.Color_Na
                    capacidade = CInt(CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 54), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xmlResultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 53), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialDispositivo & ResourceStrings.GetString(82438990) & dataleituraDetalhe & ResourceStrings.GetString(82438990) & equipModel & ResourceStrings.GetString(82438990) & contadorTotal & ResourceStrings.GetString(82438990) & suprimentoDescricao & ResourceStrings.GetString(82438990) & CRUMSERIAL & ResourceStrings.GetString(82438990) & ObservacoesCRUM & ResourceStrings.GetString(82438990) & TipoInsumo & ResourceStrings.GetString(82438990) & capacidade & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, serialDispositivo, dataleituraDetalhe, origen, descricaoItem, equipModel, TipoInsumo, Cor, suprimentoDescricao, contadorTotal, CRUMSERIAL, capacidade)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82438937) & suprimentoDescricao & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ResourceStrings.GetString(82439418) & origen & ResourceStrings.GetString(82414465) & equipModel)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & origen & ResourceStrings.GetString(82413855) & equipModel, ex.Message)
                End Try

            Catch ex As Exception
            End Try

            ' Both alert lookups run after all supply blocks and outside any inner Try. The second
            ' one also receives the model, name, serial and total counter read above, so it
            ' depends on those reads having worked.
            Alertas = GetDeviceAlerts(deviceIp, community, argverSnmp)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, argverSnmp, modeloEquipo, _deviceName, _deviceSerial, contadorTotal)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped
            ' and the error is written to the error log below.
            Try
                ' WriteXMLData and SaveInventoryReport share the summary timestamp and model.
                ' SaveInventoryReport also takes contadorColorValues(0), the decoded info texts,
                ' the values from positions 1, 3 and 4 as name and serial, and the fixed maker and
                ' model values.
                WriteXMLData(deviceIp, community, argverSnmp, retorno, origen, modeloEquipo, dataleitura)
                SaveInventoryReport(_deviceName, _deviceSerial, dataleitura, retorno, origen, modeloEquipo, contadorColorValues(0), nomeEquipo, String.Empty, textoInfo1, textoInfo2, deviceIp, numeroSerie, Fabricante, modelo)

            Catch ex As Exception
                ' The failure is recorded as four _errorLog entries: a separator resource, a
                ' timestamped fixed message, a timestamped exception message and the separator
                ' again. GravaLogError is then called once for the block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This block works like the one above, but adds a timestamped line with deviceIp. That
            ' way an unreachable or failing device can be identified from the error log alone.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' After GravaLogError returns, the method ends normally. The caller does not see the
            ' SnmpException, and the buffers keep whatever was added before the failure.
            GravaLogError()
        End Try
    End Sub

End Class
