' Polls one printer over SNMP with a single Get request of 61 variable bindings, then turns the
' reply into counter report lines, per-supply detail lines and saved records. PollPrinterSupplies2
' reads the reply strictly by binding position, so the order of the VbList.Add calls is what ties
' each index to its meaning. It clears the shared _reportLines and _detailLines collections and
' then fills them. It calls SaveSupplyLevel for each supply that parses, then collects alerts and
' events and writes the XML and inventory data. Each supply is parsed in its own Try, so one bad
' value skips only that supply; an SnmpException aborts the poll, is written to the error log and
' hands the device to CollectDeviceStatus2.
Imports System
Imports System.Management
Imports System.Text
Imports SnmpSharpNet
Imports System.Math
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' atual is parsed as the agent's IP address and is also passed on to the alert, event, XML,
    ''' inventory and fallback calls, as are community and VersionSNMP. Only
    ''' SnmpSharpNet.SnmpException is caught at this level. Any other exception raised outside the
    ''' inner Try blocks leaves the method to the caller, for example an InvalidCastException from
    ''' CInt on a non-numeric counter or an IndexOutOfRangeException from the tray split.
    ''' </summary>
    Private Sub PollPrinterSupplies2(atual As String, community As String, VersionSNMP As String, is_database As Boolean)
        Try

            ' This trace call and the ones after the request, after the identity fields, before
            ' the supply section and after the report lines all use the same category key, so the
            ' last stage marker in the trace shows how far a failed poll got.
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is a class-level field, so it is set before any SNMP traffic and keeps
            ' this value even when the poll fails later.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim target As UdpTarget
            Dim ipAdrress As IpAddress
            Dim pduGet As Pdu
            Dim Equipamento As String
            Dim NSerie As String

            'Agent parameters class
            Dim aparam As AgentParameters
            Dim data_hora_medicao, data_medicao As String
            Dim modelo_device, ip_device As String
            Dim Versao, Outro_NS1 As String
            ' These counters are read from bindings 9 through 17 in declaration order and
            ' converted with CInt, so each of those bindings must hold an integer value or the
            ' conversion throws out of the method.
            Dim Resposta_Status, bandeja_1, bandeja_2, bandeja_3, bandeja_4, bandeja_multi, bandeja_5, Deslocamento, papel As Integer

            'Transformando o octeto em String com OctetString
            Dim community_octet As New OctetString(community)

            'Adiciona parametros para seleção de Versão do SNMP
            aparam = New AgentParameters(community_octet)
            ' Both info strings are passed unchanged to SaveInventoryReport at the end and are not
            ' used anywhere else here.
            Dim info_adicional1 As String = ResourceStrings.GetString(82443000)
            Dim info_adicional2 As String = ResourceStrings.GetString(82437233)
            ' These are two separate DateTime.Now reads with different format keys.
            ' data_hora_medicao stamps the report lines, the XML and the inventory record, while
            ' data_medicao stamps the supply detail lines and the SaveSupplyLevel calls.
            data_hora_medicao = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            data_medicao = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields. Clearing them first means that after this call they
            ' hold only this device's lines, even if an earlier poll left entries behind.
            _reportLines.Clear()
            _detailLines.Clear()

            'Adiciona versão do SNMP
            Dim packet As Object

            ' ToUpper and Trim make the match insensitive to letter case and surrounding spaces.
            ' The packet object built in each branch is replaced by the result of target.Request,
            ' so the lasting effect of this Select is the version stored on aparam.
            Select Case VersionSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            ' atual must be a textual IP address that IpAddress can parse, since the target is
            ' built directly from it.
            ipAdrress = New IpAddress(atual)
            ' The UdpTarget arguments are the agent address, port 161 (the standard SNMP port), a
            ' 2000 ms timeout and 1 retry. An unresponsive device therefore fails within a few
            ' seconds instead of blocking the poll.
            target = New UdpTarget(ipAdrress, 161, 2000, 1)

            'recupera as informações via get.
            pduGet = New Pdu(PduType.Get)
            ' Each Add appends one binding, and the reply is read later purely by position: this
            ' first binding is index 0 and the list runs to index 60. Inserting, removing or
            ' reordering any Add shifts every index read below, for example the tray counters at
            ' 10 to 17 and the supply triplets from 19 to 54.
            pduGet.VbList.Add(ResourceStrings.GetString(82365051))
            pduGet.VbList.Add(ResourceStrings.GetString(82392063))
            pduGet.VbList.Add(ResourceStrings.GetString(82392030))
            pduGet.VbList.Add(ResourceStrings.GetString(82391976))
            pduGet.VbList.Add(ResourceStrings.GetString(82439209))
            pduGet.VbList.Add(ResourceStrings.GetString(82397990))
            pduGet.VbList.Add(ResourceStrings.GetString(82398015))
            pduGet.VbList.Add(ResourceStrings.GetString(82436139))
            pduGet.VbList.Add(ResourceStrings.GetString(82401073))
            pduGet.VbList.Add(ResourceStrings.GetString(82365557))
            pduGet.VbList.Add(ResourceStrings.GetString(82365784))
            pduGet.VbList.Add(ResourceStrings.GetString(82365748))
            pduGet.VbList.Add(ResourceStrings.GetString(82366053))
            pduGet.VbList.Add(ResourceStrings.GetString(82366001))
            pduGet.VbList.Add(ResourceStrings.GetString(82363674))
            pduGet.VbList.Add(ResourceStrings.GetString(82364150))
            pduGet.VbList.Add(ResourceStrings.GetString(82364101))
            pduGet.VbList.Add(ResourceStrings.GetString(82364049))
            pduGet.VbList.Add(ResourceStrings.GetString(82439184))
            pduGet.VbList.Add(ResourceStrings.GetString(82442369))
            pduGet.VbList.Add(ResourceStrings.GetString(82442339))
            pduGet.VbList.Add(ResourceStrings.GetString(82442309))
            pduGet.VbList.Add(ResourceStrings.GetString(82442279))
            pduGet.VbList.Add(ResourceStrings.GetString(82442745))
            pduGet.VbList.Add(ResourceStrings.GetString(82442715))
            pduGet.VbList.Add(ResourceStrings.GetString(82437954))
            pduGet.VbList.Add(ResourceStrings.GetString(82437924))
            pduGet.VbList.Add(ResourceStrings.GetString(82437894))
            pduGet.VbList.Add(ResourceStrings.GetString(82442932))
            pduGet.VbList.Add(ResourceStrings.GetString(82442902))
            pduGet.VbList.Add(ResourceStrings.GetString(82442856))
            pduGet.VbList.Add(ResourceStrings.GetString(82443206))
            pduGet.VbList.Add(ResourceStrings.GetString(82443134))
            pduGet.VbList.Add(ResourceStrings.GetString(82443088))
            pduGet.VbList.Add(ResourceStrings.GetString(82443058))
            pduGet.VbList.Add(ResourceStrings.GetString(82443498))
            pduGet.VbList.Add(ResourceStrings.GetString(82443468))
            pduGet.VbList.Add(ResourceStrings.GetString(82443438))
            pduGet.VbList.Add(ResourceStrings.GetString(82443366))
            pduGet.VbList.Add(ResourceStrings.GetString(82443320))
            pduGet.VbList.Add(ResourceStrings.GetString(82443290))
            pduGet.VbList.Add(ResourceStrings.GetString(82443730))
            pduGet.VbList.Add(ResourceStrings.GetString(82443700))
            pduGet.VbList.Add(ResourceStrings.GetString(82442826))
            pduGet.VbList.Add(ResourceStrings.GetString(82442754))
            pduGet.VbList.Add(ResourceStrings.GetString(82443236))
            pduGet.VbList.Add(ResourceStrings.GetString(82443670))
            pduGet.VbList.Add(ResourceStrings.GetString(82443584))
            pduGet.VbList.Add(ResourceStrings.GetString(82443557))
            pduGet.VbList.Add(ResourceStrings.GetString(82443526))
            pduGet.VbList.Add(ResourceStrings.GetString(82443952))
            pduGet.VbList.Add(ResourceStrings.GetString(82443925))
            pduGet.VbList.Add(ResourceStrings.GetString(82400819))
            pduGet.VbList.Add(ResourceStrings.GetString(82400788))
            pduGet.VbList.Add(ResourceStrings.GetString(82401257))
            ' This key is the same one added at index 18, so the object is requested twice;
            ' capBandeja3 reads it from this position, index 55.
            pduGet.VbList.Add(ResourceStrings.GetString(82439184))
            pduGet.VbList.Add(ResourceStrings.GetString(82365938))
            pduGet.VbList.Add(ResourceStrings.GetString(82365889))
            pduGet.VbList.Add(ResourceStrings.GetString(82365852))
            ' The last two Adds, indices 59 and 60, are the pair summed into capBandeja2 after the
            ' reply arrives.
            pduGet.VbList.Add(ResourceStrings.GetString(82365696))
            pduGet.VbList.Add(ResourceStrings.GetString(82366175))

            Try
                ' A single Get carries all 61 bindings. Errors that SnmpSharpNet reports as
                ' SnmpException, such as a request that exhausts its retry, skip everything below
                ' and reach the outer handler, which triggers the fallback.
                packet = target.Request(pduGet, aparam)
            Finally
                ' Closing in Finally releases the UDP socket whether or not the request succeeded.
                ' The reply is already held in packet, so nothing below needs the target.
                target.Close()
            End Try

            Dim contador_impressao As String
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379712))

            ' contador_impressao and Impresso_Pb_num, set later, come from the same resource key.
            ' The first goes to WriteXMLData and SaveInventoryReport, the second to every
            ' SaveSupplyLevel call.
            contador_impressao = ResourceStrings.GetString(82364652)

            'recupera modelo do device
            Equipamento = ResourceStrings.GetString(82360780)

            'recupera numero de série
            NSerie = packet.Pdu.VbList(1).Value.ToString

            ' packet is declared As Object, so these Pdu.VbList lookups are late-bound and a wrong
            ' member or index fails only at run time. Versao and Outro_NS1 keep the raw value text
            ' and are used only in SaveInventoryReport.
            Versao = packet.Pdu.VbList(3).Value.ToString
            Outro_NS1 = packet.Pdu.VbList(4).Value.ToString
            ' For the IP and model bindings (5 and 6), a resource-keyed substring is removed from
            ' the value text before HexToString converts the rest. Both results go only to
            ' SaveInventoryReport.
            ip_device = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            modelo_device = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Binding 8 is split on semicolons, and its second field is then split on commas; only
            ' capBandeja1(0) is used later, in SaveInventoryReport. A value with no semicolon
            ' makes Capacidade_bandeja(1) throw IndexOutOfRangeException, which is not an
            ' SnmpException and so leaves the method.
            Dim Capacidade_bandeja As String() = packet.Pdu.VbList(8).Value.ToString.Split(";"c)
            Dim capBandeja1 As String() = Capacidade_bandeja(1).Split(","c)

            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379703))

            'status do device
            Resposta_Status = CInt(packet.Pdu.VbList(9).Value.ToString())
            ' bandeja_2 read here is reused later as the counter field in several supply detail
            ' lines and SaveSupplyLevel calls, not only in its own report line.
            bandeja_1 = CInt(packet.Pdu.VbList(10).Value.ToString())
            bandeja_2 = CInt(packet.Pdu.VbList(11).Value.ToString())
            bandeja_3 = CInt(packet.Pdu.VbList(12).Value.ToString())
            bandeja_4 = CInt(packet.Pdu.VbList(13).Value.ToString())
            bandeja_multi = CInt(packet.Pdu.VbList(14).Value.ToString())
            bandeja_5 = CInt(packet.Pdu.VbList(15).Value.ToString())
            Deslocamento = CInt(packet.Pdu.VbList(16).Value.ToString())
            papel = CInt(packet.Pdu.VbList(17).Value.ToString())

            ' capBandeja2 adds the last two bindings, so values 500 and 250 give 750. capBandeja3
            ' is binding 55 alone.
            Dim capBandeja2 As Integer = CInt(packet.Pdu.VbList(59).Value.ToString()) + CInt(packet.Pdu.VbList(60).Value.ToString())
            Dim capBandeja3 As Integer = CInt(packet.Pdu.VbList(55).Value.ToString())

            ' With Resposta_Status = 1000, bandeja_1 = 600, bandeja_2 = 400, bandeja_3 = 200 and
            ' bandeja_4 = 300, this gives VlNBandeja1 = 500, val_bandeja1 = 500, val_bandeja2 =
            ' 400 and val_bandeja3 = 100. Nothing clamps these results, so a larger subtrahend
            ' produces a negative value that is reported as is.
            Dim VlNBandeja1 As Integer = bandeja_4 + bandeja_3
            Dim val_bandeja1 As Integer = Resposta_Status - VlNBandeja1
            Dim val_bandeja2 As Integer = bandeja_1 - bandeja_3
            Dim val_bandeja3 As Integer = bandeja_2 - bandeja_4

            ' Paper and offset counts are weighted by two. For example, bandeja_multi = 10,
            ' bandeja_5 = 5, papel = 20 and Deslocamento = 3 give 10 + 5 + 40 + 6 = 61.
            Dim condutores As Integer = bandeja_multi + bandeja_5 + (papel * 2) + (Deslocamento * 2)

            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379679))
            Select Case packet.Pdu.VbList(7).Value.ToString
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Every report line has the same prefix: device name, device serial, data_hora_medicao
            ' and NSerie, joined by the separator key. A label key and one value follow, and only
            ' those change between the sixteen lines, which are added in a fixed order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82436922) & CStr(Resposta_Status))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82443894) & CStr(bandeja_1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82443870) & CStr(bandeja_2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82380222) & CStr(bandeja_3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82380196) & CStr(bandeja_4))
            ' This value is the same sum as VlNBandeja1, recomputed inline.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82380239) & CStr(bandeja_4 + bandeja_3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82379870) & CStr(val_bandeja1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82380173) & CStr(val_bandeja2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82380147) & CStr(val_bandeja3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82407848) & CStr(bandeja_multi))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82407824) & CStr(bandeja_5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82364012) & CStr(Deslocamento))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82363977) & CStr(papel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82437485) & CStr(capBandeja2))
            ' This line reports Resposta_Status minus condutores, so the sample numbers above give
            ' 1000 - 61 = 939.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82437538) & CStr(Resposta_Status - condutores))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora_medicao & ResourceStrings.GetString(82438990) & NSerie & ResourceStrings.GetString(82381431) & CStr(capBandeja3))

            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379655))

            ' This outer Try has an empty Catch, so anything that escapes the per-supply handlers
            ' is discarded without a log entry. The method still goes on to alerts, events and the
            ' XML and inventory writes.
            Try

                ' These locals are declared outside the per-supply blocks so each Catch can log
                ' them. A block that fails before it reassigns Nivel or Cor logs the previous
                ' supply's values, or empty strings if the first block fails.
                Dim Nivel As String = String.Empty
                Dim PartNumber As String = String.Empty
                Dim Fornecedor As String = String.Empty
                Dim DescricaoToner As String = String.Empty
                Dim Cor As String = String.Empty
                Dim NivelValor As Integer = 0
                ' Serial and Contador_total stay fixed for the whole supply section: the
                ' class-level device serial and the NSerie read from binding 1.
                Dim Serial As String = _deviceSerial
                Dim Contador_total As String = NSerie
                Dim Impresso_Pb_num As String = ResourceStrings.GetString(82364652)

                ' Each supply block reads one text binding plus a maximum/current pair and repeats
                ' the same steps, and a failure is caught locally so the next block still runs.
                ' Black ink uses binding 19 for text, 20 for the maximum and 21 for the current
                ' value.
                Try
                    ' The text is trimmed, a resource-keyed substring is replaced, commas become
                    ' spaces and the result is split on semicolons. Field 0 becomes Nivel, and in
                    ' the ink blocks field 1, when present, becomes Fornecedor.
                    Dim InkBlack As String() = packet.Pdu.VbList(19).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = InkBlack(0)
                    PartNumber = String.Empty
                    ' A value with no semicolon yields a one-element array, so index 1 throws.
                    ' This inner Catch turns that into an empty Fornecedor instead of abandoning
                    ' the whole supply.
                    Try
                        Fornecedor = InkBlack(1)
                    Catch
                        Fornecedor = String.Empty
                    End Try

                    DescricaoToner = _dh.Toner
                    Cor = _dh.Color_Black
                    ' The VB / operator divides as Double, so this is current divided by maximum
                    ' scaled to a percentage and then rounded by CInt with banker's rounding. For
                    ' example, 3500 of 10000 gives 35, and 1 of 8 gives 12.5, which rounds to 12.
                    ' A maximum of 0 makes the quotient infinite or NaN, CInt throws
                    ' OverflowException, and the block's Catch skips this supply.
                    NivelValor = CInt(CInt(packet.Pdu.VbList(21).Value.ToString) / CInt(packet.Pdu.VbList(20).Value.ToString) * 100)

                    ' The detail fields are device name, serial, data_medicao, NSerie, a counter,
                    ' Nivel, Fornecedor, PartNumber (always empty here), description, percentage
                    ' and colour. The black ink line carries Resposta_Status as its counter, while
                    ' the other three ink lines carry bandeja_2.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    ' SaveSupplyLevel runs only after the detail line is added, so a supply that
                    ' fails parsing produces neither. The counter argument matches the one placed
                    ' in the detail line.
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)

                Catch Ex As Exception
                    ' The three trace entries share a category built from Equipamento and
                    ' Contador_total. They log Nivel with Cor, then Equipamento with
                    ' Contador_total, then the exception message, and every supply block repeats
                    ' the same three.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Cyan ink uses text binding 22, maximum 23 and current 24, and its detail
                    ' line and SaveSupplyLevel call use bandeja_2 as the counter.
                    Dim InkCiano As String() = packet.Pdu.VbList(22).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = InkCiano(0)
                    PartNumber = String.Empty
                    Try
                        Fornecedor = InkCiano(1)
                    Catch
                        Fornecedor = String.Empty
                    End Try
                    DescricaoToner = _dh.Toner
                    Cor = _dh.Color_Cyan
                    ' This is the same percentage rule as black ink: a current of 12 against a
                    ' maximum of 48 gives 25.
                    NivelValor = CInt(CInt(packet.Pdu.VbList(24).Value.ToString) / CInt(packet.Pdu.VbList(23).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)

                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Magenta ink uses text binding 25, maximum 26 and current 27, with bandeja_2
                    ' as the counter.
                    Dim InkMagenta As String() = packet.Pdu.VbList(25).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = InkMagenta(0)
                    PartNumber = String.Empty
                    Try
                        Fornecedor = InkMagenta(1)
                    Catch
                        Fornecedor = String.Empty
                    End Try
                    DescricaoToner = _dh.Toner
                    Cor = _dh.Color_Magenta
                    NivelValor = CInt(CInt(packet.Pdu.VbList(27).Value.ToString) / CInt(packet.Pdu.VbList(26).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Yellow ink uses text binding 28, maximum 29 and current 30. The drum, fuser,
                    ' waste and transfer triplets that follow occupy bindings 31 to 54, but they
                    ' are not parsed in binding order.
                    Dim InkAmarela As String() = packet.Pdu.VbList(28).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = InkAmarela(0)
                    PartNumber = String.Empty
                    Try
                        Fornecedor = InkAmarela(1)
                    Catch
                        Fornecedor = String.Empty
                    End Try
                    DescricaoToner = _dh.Toner
                    Cor = _dh.Color_Yellow
                    NivelValor = CInt(CInt(packet.Pdu.VbList(30).Value.ToString) / CInt(packet.Pdu.VbList(29).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)

                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Black drum reads text 43, maximum 44 and current 45, even though it is
                    ' parsed before the cyan drum at 31. This block and the ones after it never
                    ' read field 1, so Fornecedor is blanked explicitly rather than carried over
                    ' from the ink blocks.
                    Dim DrumBlack As String() = packet.Pdu.VbList(43).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = DrumBlack(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Black
                    NivelValor = CInt(CInt(packet.Pdu.VbList(45).Value.ToString) / CInt(packet.Pdu.VbList(44).Value.ToString) * 100)

                    ' The black drum uses Resposta_Status as its counter, matching black ink.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Cyan drum uses text 31, maximum 32 and current 33. Its counter is
                    ' Resposta_Status, unlike cyan ink, which uses bandeja_2.
                    Dim DrumCiano As String() = packet.Pdu.VbList(31).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = DrumCiano(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Cyan
                    NivelValor = CInt(CInt(packet.Pdu.VbList(33).Value.ToString) / CInt(packet.Pdu.VbList(32).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Magenta drum uses text 34, maximum 35 and current 36, with bandeja_2 as the
                    ' counter.
                    Dim DrumMagenta As String() = packet.Pdu.VbList(34).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = DrumMagenta(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Magenta
                    NivelValor = CInt(CInt(packet.Pdu.VbList(36).Value.ToString) / CInt(packet.Pdu.VbList(35).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Yellow drum uses text 37, maximum 38 and current 39, with bandeja_2 as the
                    ' counter.
                    Dim DrumAmarelo As String() = packet.Pdu.VbList(37).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = DrumAmarelo(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Drum_Photoconductor
                    Cor = _dh.Color_Yellow
                    NivelValor = CInt(CInt(packet.Pdu.VbList(39).Value.ToString) / CInt(packet.Pdu.VbList(38).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Fuser uses text 40, maximum 41 and current 42. Its colour is the Color_Na
                    ' value from _dh, and its counter is bandeja_2.
                    Dim FuserKit As String() = packet.Pdu.VbList(40).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = FuserKit(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Fuser
                    Cor = _dh.Color_Na
                    NivelValor = CInt(CInt(packet.Pdu.VbList(42).Value.ToString) / CInt(packet.Pdu.VbList(41).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(bandeja_2) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, bandeja_2, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Waste toner uses text 46, maximum 47 and current 48, with Resposta_Status as
                    ' the counter.
                    Dim Waste_Toner As String() = packet.Pdu.VbList(46).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = Waste_Toner(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Waste_Toner
                    Cor = _dh.Color_Na
                    ' A current of 80 against a maximum of 100 gives 80, and a current of 0 gives
                    ' 0 without error; only a zero maximum makes the block fail.
                    NivelValor = CInt(CInt(packet.Pdu.VbList(48).Value.ToString) / CInt(packet.Pdu.VbList(47).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Transfer belt cleaner uses text 49, maximum 50 and current 51, with
                    ' Resposta_Status as the counter.
                    Dim XeroxTransferBeltCleaner As String() = packet.Pdu.VbList(49).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = XeroxTransferBeltCleaner(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Xerox_Transfer_Belt_Cleaner
                    Cor = _dh.Color_Na
                    NivelValor = CInt(CInt(packet.Pdu.VbList(51).Value.ToString) / CInt(packet.Pdu.VbList(50).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

                Try
                    ' Second bias transfer roll uses text 52, maximum 53 and current 54, with
                    ' Resposta_Status as the counter. The next binding, 55, is the repeated key
                    ' already read as capBandeja3.
                    Dim XeroxSecondBiasTransferRoll As String() = packet.Pdu.VbList(52).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)

                    Nivel = XeroxSecondBiasTransferRoll(0)
                    PartNumber = String.Empty
                    Fornecedor = String.Empty
                    DescricaoToner = _dh.Xerox_Second_Bias_Transfer_Roll
                    Cor = _dh.Color_Na
                    NivelValor = CInt(CInt(packet.Pdu.VbList(54).Value.ToString) / CInt(packet.Pdu.VbList(53).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & data_medicao & ResourceStrings.GetString(82438990) & Contador_total & ResourceStrings.GetString(82438990) & CStr(Resposta_Status) & ResourceStrings.GetString(82438990) & Nivel & ResourceStrings.GetString(82438990) & Fornecedor & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & CStr(NivelValor) & ResourceStrings.GetString(82438990) & Cor)
                    SaveSupplyLevel(_deviceName, Serial, data_medicao, Equipamento, Impresso_Pb_num, Contador_total, DescricaoToner, Cor, Nivel, Resposta_Status, Fornecedor, NivelValor)


                Catch Ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82438937) & Nivel & ResourceStrings.GetString(82414465) & Cor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, ResourceStrings.GetString(82439418) & Equipamento & ResourceStrings.GetString(82414465) & Contador_total)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Equipamento & ResourceStrings.GetString(82413855) & Contador_total, Ex.Message)
                End Try

            Catch
            End Try

            ' Alerts and events are collected after the supply section no matter how many supply
            ' blocks succeeded. Both calls get the same address, community and version, and the
            ' event call also receives NSerie, the device name and serial, and Resposta_Status.
            Alertas = GetDeviceAlerts(atual, community, VersionSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(atual, community, VersionSNMP, NSerie, _deviceName, _deviceSerial, Resposta_Status)

            ' The XML and inventory writes share one Try, so if WriteXMLData throws,
            ' SaveInventoryReport is not attempted for this poll.
            Try
                WriteXMLData(atual, community, VersionSNMP, contador_impressao, Equipamento, NSerie, data_hora_medicao)
                ' Outro_NS1 fills one inventory field and an empty string fills the next.
                ' ip_device and modelo_device are the HexToString results from bindings 5 and 6.
                SaveInventoryReport(_deviceName, _deviceSerial, data_hora_medicao, contador_impressao, Equipamento, NSerie, capBandeja1(0), Outro_NS1, String.Empty, ip_device, modelo_device, atual, Versao, info_adicional1, info_adicional2)
            Catch ex As Exception
                ' The error entries are framed by two separator lines and timestamped with the
                ' same format as data_hora_medicao. GravaLogError is then called on the
                ' accumulated _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' The SNMP failure entry records the address atual and the exception message, with the
            ' same separator framing and timestamp format as the write-failure entry.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & atual)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

            ' After logging, the device goes to CollectDeviceStatus2 with the same address,
            ' community and version and False as the fourth argument. An SNMP failure here
            ' therefore still leads to a second collection attempt by that method.
            CollectDeviceStatus2(atual, community, VersionSNMP, False)
        End Try

    End Sub

End Class
