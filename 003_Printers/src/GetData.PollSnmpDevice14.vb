' Reads one printer's counters, paper-tray data and supply levels over SNMP and turns them into
' report lines, detail lines and saved records. A single GET goes out over UDP with the given
' community and version. The reply is read through a late-bound chain of property calls at fixed
' positions. Counter readings become four entries in the class-level _reportLines list. Each of
' the six supply blocks adds one _detailLines entry and makes one SaveSupplyLevel call. Alert
' collection, WriteXMLData and SaveInventoryReport then run in that order, and SaveInventoryReport
' takes the tray and media values read earlier.
Imports System.Text
Imports TorneRo.Resources.Library.Alarms
Imports SnmpSharpNet
Imports TorneRo.Resources.Library.Configuracao
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Log
Imports TorneRo.Printers.Library.Printer
Imports System.Xml
Imports System.ServiceProcess
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' Polls one printer with a single SNMP GET and rebuilds _reportLines and _detailLines from
    ''' the reply. It then calls SaveSupplyLevel once per supply, collects alerts and events,
    ''' and writes the reading files. Only SnmpException is caught at this level, so any other
    ''' exception raised outside the inner Try blocks escapes to the caller.
    ''' </summary>
    Private Sub PollSnmpDevice14(ByVal RawIP As String, ByVal rawCommunity As String, ByVal RawVersion As String, ByVal SN As Boolean)
        ' An SnmpException thrown by the request, or by any later step that is not inside an inner
        ' Try, lands in the handler at the end. That handler writes the device address and the
        ' message to the error log.
        Try
            ' Every progress trace in this method uses the same first argument, so they appear
            ' under one heading and only the second text marks how far the poll got.
            _logger.TraceLog(ResourceStrings.GetString(82369576), ResourceStrings.GetString(82379739))
            Dim NomeEquipamento As String
            Dim Resultado As Object
            Dim StatusImpressora, MarcaToner, DescricaoToner, DescricaoImpressora, TypeToner As String
            Dim nulo As Integer
            Dim DadosToner() As String
            Dim pduRequest As Pdu
            Dim ContadorTotal As Integer
            Dim DataLog, ModeloToner, NumeroSerie, NomeImpressora, DataHoraLog, ToneroIDNome, statusSTC As String
            Dim AgentParams As AgentParameters
            Dim PaperStatus As String

            ' The raw community text is wrapped as an OctetString. The AgentParameters built from
            ' it carry both the community and, once the Select below runs, the SNMP version into
            ' Request.
            Dim input As OctetString = New OctetString(rawCommunity)
            AgentParams = New AgentParameters(input)
            ' These two OIDs are not part of the GET below. They are only passed through to
            ' SaveInventoryReport.
            Dim OIDSERIE As String = ResourceStrings.GetString(82443000)
            Dim HostNameOID As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once, so every line from this poll carries the same
            ' time. DataHoraLog goes on report lines and files, and DataLog on detail lines
            ' and SaveSupplyLevel.
            DataHoraLog = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataLog = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores case and surrounding spaces. If no case matches, AgentParams keeps
            ' the version it was built with and Resultado stays Nothing until Request assigns it.
            ' The packet objects created in each branch are replaced by the value Request returns,
            ' so only the version set on AgentParams shapes the request.
            Select Case RawVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    AgentParams.Version = SnmpVersion.Ver1
                    Resultado = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    AgentParams.Version = SnmpVersion.Ver2
                    Resultado = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    AgentParams.Version = SnmpVersion.Ver3
                    Resultado = New SnmpV3Packet()
            End Select

            'Create a SNMP Ipadress
            Dim rawIPAddress As IpAddress = New IpAddress(RawIP)
            ' The UdpTarget arguments are port 161, a 2000 millisecond timeout and one retry. A
            ' silent device therefore costs about two timeouts before Request gives up.
            Dim rawTarget As UdpTarget = New UdpTarget(rawIPAddress, 161, 2000, 1)
            ' One GET PDU carries every OID added below. The agent answers them all in a single
            ' reply rather than one round trip per value.
            pduRequest = New Pdu(PduType.Get)

            With pduRequest
                ' Each added OID string becomes one variable binding. The order of these Add calls
                ' fixes the order of bindings in the request.
                .VbList.Add(ResourceStrings.GetString(82386131))
                .VbList.Add(ResourceStrings.GetString(82390088))
                .VbList.Add(ResourceStrings.GetString(82390088))
                .VbList.Add(ResourceStrings.GetString(82439233))
                .VbList.Add(ResourceStrings.GetString(82442456))
                .VbList.Add(ResourceStrings.GetString(82436163))
                .VbList.Add(ResourceStrings.GetString(82436187))
                .VbList.Add(ResourceStrings.GetString(82442432))
                .VbList.Add(ResourceStrings.GetString(82412659))
                .VbList.Add(ResourceStrings.GetString(82365557))
                .VbList.Add(ResourceStrings.GetString(82365784))
                .VbList.Add(ResourceStrings.GetString(82365748))
                .VbList.Add(ResourceStrings.GetString(82369499))
                .VbList.Add(ResourceStrings.GetString(82369449))
            End With

            ' The Finally closes the UDP target whether Request returns or throws. A thrown
            ' exception still propagates afterwards to the outer handler.
            Try
                ' Resultado is declared as Object, so every read from the reply below is resolved
                ' at run time through CallByName. A missing member or position fails only when
                ' that line runs.
                Resultado = rawTarget.Request(pduRequest, AgentParams)
            Finally
                rawTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82369576), ResourceStrings.GetString(82379712))
            'Chamada as funções de tratamentos dos dados
            PaperStatus = ResourceStrings.GetString(82364652)
            StatusImpressora = ResourceStrings.GetString(82361064)

            ' Every reading follows the same three-step chain: a property of the reply, then an
            ' indexed property at the given position, then a value property, and finally ToString.
            ' Positions 1, 3 and 4 give the printer name, MAC address and paper tray text.
            NomeImpressora = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim DeviceMacAddress As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim PaperTray As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The raw text has one resource substring removed before it goes to HexToString. The
            ' same treatment is applied to the tray capacity here and to the paper load on the
            ' next line.
            Dim PaperTrayCap As String = HexToString(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PaperLoad As String = HexToString(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value is split on semicolons and its second part is split on commas. For
            ' example, "A;B,C" gives DadosArray {"A","B,C"} and MediaArray {"B","C"}, and
            ' MediaArray(0), here "B", reaches SaveInventoryReport. Text with no semicolon makes
            ' DadosArray(1) throw IndexOutOfRangeException, which the outer SnmpException handler
            ' does not catch.
            Dim DadosArray() As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(New Char() {";"c})
            Dim MediaArray() As String = DadosArray(1).Split(New Char() {","c})

            _logger.TraceLog(ResourceStrings.GetString(82369576), ResourceStrings.GetString(82379703))
            ' CInt needs numeric text. A non-numeric value raises InvalidCastException, and a
            ' value beyond Integer range raises OverflowException. Both escape the method because
            ' they occur outside the inner Try blocks.
            ContadorTotal = CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ContadorSecundario As Integer = CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ContadorTerciario As Integer = CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' The combined counter is the sum of two readings, positions 12 and 13. For example,
            ' 1200 and 300 give 1500. A sum past Integer.MaxValue raises OverflowException.
            Dim ContadorCombinado As Integer = CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            _logger.TraceLog(ResourceStrings.GetString(82369576), ResourceStrings.GetString(82379679))
            statusSTC = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            If statusSTC = ResourceStrings.GetString(82437027) OrElse statusSTC = ResourceStrings.GetString(82437019) OrElse statusSTC = ResourceStrings.GetString(82437011) OrElse statusSTC = ResourceStrings.GetString(82437003) Then
            Else
                If statusSTC = ResourceStrings.GetString(82436995) Then
                End If
            End If

            ' The four report lines share one prefix: device name, serial, DataHoraLog and printer
            ' name, joined by the same separator. Each line then ends with its own label text and
            ' one counter, so one poll always adds exactly four report lines once execution gets
            ' this far.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraLog & ResourceStrings.GetString(82438990) & NomeImpressora & ResourceStrings.GetString(82436922) & ContadorTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraLog & ResourceStrings.GetString(82438990) & NomeImpressora & ResourceStrings.GetString(82443894) & ContadorSecundario)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraLog & ResourceStrings.GetString(82438990) & NomeImpressora & ResourceStrings.GetString(82443870) & ContadorTerciario)
            ' The fourth line carries the combined counter, so the other members that read
            ' _reportLines see the sum and not its two parts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraLog & ResourceStrings.GetString(82438990) & NomeImpressora & ResourceStrings.GetString(82437485) & ContadorCombinado)

            '### Mapeamento Toners CYMK nos equipametos ###################################################################################################################################
            'Add to array de dados.
            _logger.TraceLog(ResourceStrings.GetString(82369576), ResourceStrings.GetString(82379655))

            ' This Try has an empty handler. Anything not caught by the per-supply blocks is
            ' discarded, and execution moves on to alert collection with whatever detail lines
            ' were already added.
            Try
                ' The reset happens once, before the first supply. Each block then overwrites
                ' these variables. If a block fails before it assigns MarcaToner, its handler logs
                ' the previous supply's brand.
                MarcaToner = String.Empty
                ModeloToner = String.Empty
                DescricaoToner = String.Empty
                TypeToner = String.Empty
                DescricaoImpressora = String.Empty
                ' nulo carries the percentage into both the detail line and SaveSupplyLevel.
                nulo = 0
                ' Every detail line of this poll uses the class serial and the printer name read
                ' from the reply.
                NumeroSerie = _deviceSerial
                NomeEquipamento = NomeImpressora
                ' ToneroIDNome uses the same resource key as PaperStatus, so both hold the same
                ' text.
                ToneroIDNome = ResourceStrings.GetString(82364652)

                'Cyan
                Try
                    ' Supply text is trimmed, one resource substring is swapped for another, and
                    ' commas become spaces before splitting on semicolons. For example,
                    ' "Brand;Part,A" becomes {"Brand","Part A"}, so a comma inside a field can
                    ' never add a field to the detail line.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    ' When the text has no semicolon, DadosToner has one element. Reading index 1
                    ' throws here, and the description falls back to empty instead of aborting the
                    ' supply.
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    TypeToner = _dh.Toner
                    DescricaoImpressora = _dh.Color_Cyan
                    ' The level is current divided by maximum, times 100. VB "/" divides as
                    ' Double, so 45 and 60 give 0.75, then 75. CInt rounds half to even, so 12.5
                    ' becomes 12. A zero maximum yields Infinity or NaN, CInt throws
                    ' OverflowException, and this block's handler logs it, so no detail line is
                    ' added.
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    ' The field order is device name, serial, DataLog, equipment name, total
                    ' counter, brand, description, model (always empty here), type, level and
                    ' colour. Every supply block builds the line in this same order.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    ' The detail line is added first. If SaveSupplyLevel throws, the line
                    ' stays in _detailLines while the catch logs the failure.
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    ' All three trace calls share the same first argument built from status and
                    ' equipment name. The last one records the exception message, so each failed
                    ' supply leaves three trace entries.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

                'Magenta
                Try
                    ' This block repeats the Cyan pattern with description at position 15, maximum
                    ' at 16 and current level at 17. A failure here does not affect the Cyan line
                    ' already added.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    TypeToner = _dh.Toner
                    DescricaoImpressora = _dh.Color_Magenta
                    ' For example, a current value of 30 against a maximum of 120 gives 0.25 ×
                    ' 100, so the level recorded is 25.
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

                'Yellow
                Try
                    ' This block follows the same pattern with positions 18, 19 and 20. The only
                    ' other change is the colour property used for DescricaoImpressora.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    TypeToner = _dh.Toner
                    DescricaoImpressora = _dh.Color_Yellow
                    ' For example, a current value of 1 against a maximum of 3 gives 33.33, which
                    ' CInt stores as 33.
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

                'Black
                Try
                    ' This block follows the same pattern with positions 21, 22 and 23.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    TypeToner = _dh.Toner
                    DescricaoImpressora = _dh.Color_Black
                    ' A current value above the maximum yields a level over 100. For example, 150
                    ' against 100 gives 150, and nothing here caps it.
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

                'Fuser
                Try
                    ' From here on the type property changes from toner to fuser and the colour
                    ' becomes the not-applicable value. Parsing and the level calculation are
                    ' unchanged, using positions 24, 25 and 26.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    ' TypeToner is reassigned in every block, so the handler of a later failing
                    ' block logs its own type only if the failure comes after this line.
                    TypeToner = _dh.Fuser
                    DescricaoImpressora = _dh.Color_Na
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

                'Transfer-Belt
                Try
                    ' The last supply uses positions 27, 28 and 29, with the transfer-unit type
                    ' and the not-applicable colour.
                    DadosToner = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(New Char() {";"c})
                    MarcaToner = DadosToner(0)
                    ModeloToner = String.Empty
                    Try
                        DescricaoToner = DadosToner(1)
                    Catch
                        DescricaoToner = String.Empty
                    End Try
                    TypeToner = _dh.Transfer_Unit
                    DescricaoImpressora = _dh.Color_Na
                    nulo = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & NumeroSerie & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & NomeEquipamento & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & MarcaToner & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & ModeloToner & ResourceStrings.GetString(82438990) & TypeToner & ResourceStrings.GetString(82438990) & nulo & ResourceStrings.GetString(82438990) & DescricaoImpressora)
                    SaveSupplyLevel(_deviceName, NumeroSerie, DataLog, StatusImpressora, ToneroIDNome, NomeEquipamento, TypeToner, DescricaoImpressora, MarcaToner, ContadorTotal, DescricaoToner, nulo)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82438937) & MarcaToner & ResourceStrings.GetString(82414465) & DescricaoImpressora)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ResourceStrings.GetString(82439418) & StatusImpressora & ResourceStrings.GetString(82414465) & NomeEquipamento)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & StatusImpressora & ResourceStrings.GetString(82413855) & NomeEquipamento, ex.Message)
                End Try

            Catch ex As Exception ' Trata outras exceções
            End Try

            ' Alerts are fetched after the supplies, using the same address, community and
            ' version. No inner Try covers these two calls, so a non-SNMP failure here skips the
            ' file writes entirely.
            Alertas = GetDeviceAlerts(RawIP, rawCommunity, RawVersion)
            ' The event call also receives the printer name, device name, serial and total counter
            ' read above, so it needs ContadorTotal to be set first.
            Eventos = _deviceEvents.GetDeviceAlerts(RawIP, rawCommunity, RawVersion, NomeImpressora, _deviceName, _deviceSerial, ContadorTotal)

            'Grava XML de leitura
            Try
                ' Both writes share one Try. If WriteXMLData throws, SaveInventoryReport does
                ' not run.
                WriteXMLData(RawIP, rawCommunity, RawVersion, PaperStatus, StatusImpressora, NomeImpressora, DataHoraLog)
                ' MediaArray(0) and the tray values come from the reply, and one argument is
                ' passed as an empty string. OIDSERIE and HostNameOID go in as the OID texts
                ' themselves, not as values read from the device.
                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraLog, PaperStatus, StatusImpressora, NomeImpressora, MediaArray(0), PaperTray, String.Empty, PaperTrayCap, PaperLoad, RawIP, DeviceMacAddress, OIDSERIE, HostNameOID)

            Catch exc As Exception
                'Grava arquivo errorLog
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Error entries are stamped with a fresh DateTime.Now in the DataHoraLog format,
                ' so their time can differ from the poll's own timestamp.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after the framed block of entries has been added to
                ' _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP failure block uses the same separator line at its start and end as the
            ' file-write failure block, so both kinds of entry are framed alike in the error log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            ' The raw address is logged on its own line, so the device that failed can be
            ' identified even when the exception message does not name it.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & RawIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Nothing from this poll reaches SaveInventoryReport on this path. Whatever
            ' _reportLines and _detailLines held after the clears at the start of the poll is left
            ' as it is.
            GravaLogError()
        End Try
    End Sub

End Class
