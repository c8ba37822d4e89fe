' Polls one printer over SNMP with a single Get request and spreads the answers across the class's
' shared report, detail and error lists and its save routines. The method clears _reportLines and
' _detailLines, builds the agent and a UDP target, and requests seventeen OIDs whose answer
' positions are fixed by the order they are added. Counters go to _reportLines, the console and
' toner detail to _detailLines and SaveSupplyLevel, and the inventory data to WriteXMLData and
' SaveInventoryReport. Each stage has its own Try, so a failure there is written to _errorLog
' through GravaLogError and the later stages still run.
Imports System
Imports System.Collections
Imports System.Net.Sockets
Imports SnmpSharpNet
Imports System.Data
Imports TorneRo.Resources.Library




Partial Public Class GetData



    ''' <summary>
    ''' Reads one device at ip with the given community text and version text ("V1", "V2" or "V3"),
    ''' and fills the shared lists and fields as a side effect instead of returning a value.
    ''' </summary>
    Private Sub PollPrinter42(ByVal ip As String, ByVal comunity As String, ByVal pversion As String, ByVal damp As Boolean)

        Try

            Dim communityString As OctetString
            Dim ag As AgentParameters
            ' Declared as Object, so the member accesses on packet below are resolved at run time;
            ' it first holds an empty packet of the chosen version and is then replaced by what
            ' target.Request returns.
            Dim packet As Object 'SnmpPacket
            Dim obj_qtd_paginas As String
            Dim obj_qtd_documentos_impressos As Integer
            Dim obj_qtd_paginas_frente As String
            Dim obj_descricao As String
            Dim obj_endereco_ip As String
            Dim obj_macadress As String
            Dim obj_numero_serie As String
            Dim obj_status As String
            Dim obj_modelo As String
            Dim obj_funcionalidade As String
            Dim OKStatus_id15 As String, OKColor_id16 As Integer
            Dim hora_atual As String
            Dim data_atual As String
            Dim DescricaoPrioridade As String

            communityString = New OctetString(comunity)

            ag = New AgentParameters(communityString)

            'leitura do OID


            Dim oidqtdpaginas As String = ResourceStrings.GetString(82439336)
            ' Both OID texts are passed on to SaveInventoryReport together with the values read,
            ' so they travel with the page counts.
            Dim oidqtdpaginasFrente As String = ResourceStrings.GetString(82437233)
            ' A single reading of the clock gives the date and the time the same instant; the date
            ' is month first, in the form MM/dd/yyyy.
            Dim readNow As DateTime = Date.Now
            data_atual = Format(readNow, "MM/dd/yyyy")
            hora_atual = Format(readNow, "HH:mm:ss")
            ' Both lists are class state, so clearing them here keeps lines from an earlier poll
            ' out of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The text is trimmed and upper-cased before matching, so " v2 " selects version 2;
            ' only these three values set a version.
            Select Case pversion.ToUpper.Trim
                Case "V1"
                    ag.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "V2"
                    ag.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "V3"
                    ag.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim ipaddress As IpAddress = New IpAddress(ip)
            ' Targets SNMP port 161 with a 2000 millisecond timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(ipaddress, System.Net.IPAddress), 161, 2000, 1)
            Try


            ' Every OID goes into one Get PDU, so a single round trip answers all of them;
            ' VbList(n) below is the n-th OID added, counting from zero at the first Add.
            Dim pdu As Pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82353327))
            pdu.VbList.Add(ResourceStrings.GetString(82347246))
            pdu.VbList.Add(ResourceStrings.GetString(82346611))
            pdu.VbList.Add(ResourceStrings.GetString(82353753))
            pdu.VbList.Add(ResourceStrings.GetString(82353715))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82353677))
            'requisição do OID
            packet = target.Request(pdu, ag)

            ' Indexes 0 to 5 are copied as text, so any value type the agent returns is accepted
            ' here.
            obj_descricao = packet.pdu.VbList(0).Value.ToString

            ' The model is not read from the device. This fixed text is what SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport receive.
            obj_modelo = "Not Available"
            obj_endereco_ip = packet.pdu.VbList(1).Value.ToString
            obj_macadress = packet.pdu.VbList(2).Value.ToString
            DescricaoPrioridade = String.Empty
            obj_status = packet.pdu.VbList(3).Value.ToString
            ' A status that matches none of the five cases leaves DescricaoPrioridade as the empty
            ' string set just above.
            Select Case obj_status
                Case ResourceStrings.GetString(82437027)
                    DescricaoPrioridade = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    DescricaoPrioridade = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    DescricaoPrioridade = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    DescricaoPrioridade = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    DescricaoPrioridade = ResourceStrings.GetString(82436943)
            End Select
            obj_numero_serie = packet.pdu.VbList(4).Value.ToString
            obj_funcionalidade = packet.pdu.VbList(5).Value.ToString
            ' Every occurrence of one resource text is removed from the raw value before
            ' HexToString decodes it; the front-side count at index 7 is handled the same way.
            obj_qtd_paginas = HexToString((packet.pdu.VbList(6).Value.ToString).Replace(ResourceStrings.GetString(82412121), String.Empty))
            obj_qtd_paginas_frente = HexToString((packet.pdu.VbList(7).Value.ToString).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This conversion sits outside the inner Try blocks, and the outer handler catches
            ' only SnmpException, so a non-numeric value here leaves the method after target.Close
            ' runs.
            obj_qtd_documentos_impressos = CInt((packet.pdu.VbList(8).Value.ToString))
            ' Each report line holds the device name, device serial, date and printer serial
            ' number, joined by the same separator, followed by one labelled counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82436922) & obj_qtd_documentos_impressos)

            'Eventos e Alarmes Serialx
            Try
                ' The text is converted to Integer implicitly, so a non-numeric value throws and
                ' jumps to the Catch below; any lines already added for indexes 9 to 12 stay in
                ' _reportLines.
                Dim alertaSerial As Integer = (packet.pdu.VbList(9).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82437526) & alertaSerial)
                Dim ConsultaEvt As Integer = (packet.pdu.VbList(10).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82437538) & ConsultaEvt)
                Dim FonteEvt As Integer = (packet.pdu.VbList(11).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82380239) & FonteEvt)
                Dim ScannerEvt As Integer = (packet.pdu.VbList(12).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82390642) & ScannerEvt)
                ' Two answers are summed into one figure; for example 3 at index 13 and 4 at index
                ' 14 give 7.
                Dim FinisherEvt As Integer = CInt(packet.pdu.VbList(13).Value.ToString) + CInt(packet.pdu.VbList(14).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82437485) & FinisherEvt)
            Catch ex As Exception
                ' The entry is framed by the same separator text above and below, and its dated
                ' lines take Date.Now again rather than readNow.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82354151))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'Console status ok e maximo, leitura
            Try
                ' Indexes 15 and 16 feed a detail line and SaveSupplyLevel, and either one failing
                ' skips both.
                Dim ConsoleEvt As String = (packet.pdu.VbList(15).Value.ToString)
                ' The OK status, toner and colour texts come from _dh, not from the device;
                ' NOStat_id15 is always empty.
                OKStatus_id15 = _dh.Spl_Serial_Status_Ok
                Dim NOStat_id15 As String = String.Empty
                Dim CartuchoEvto As String = _dh.Toner
                ' Implicit conversion to Integer, so a non-numeric answer throws and is logged by
                ' the Catch below.
                OKColor_id16 = (packet.pdu.VbList(16).Value.ToString)
                Dim NonColor_id16 As String = _dh.Color_Black
                ' Twelve fields joined by the separator, the first four in the same order as in
                ' the report lines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_atual & ResourceStrings.GetString(82438990) & obj_numero_serie & ResourceStrings.GetString(82438990) & obj_qtd_documentos_impressos & ResourceStrings.GetString(82438990) &
                       ConsoleEvt & ResourceStrings.GetString(82438990) & OKStatus_id15 & ResourceStrings.GetString(82438990) & NOStat_id15 & ResourceStrings.GetString(82438990) & CartuchoEvto & ResourceStrings.GetString(82438990) & OKColor_id16 & ResourceStrings.GetString(82438990) & NonColor_id16)

                SaveSupplyLevel(_deviceName, _deviceSerial, String.Empty, obj_descricao, obj_modelo,
                                        obj_numero_serie, CartuchoEvto, NonColor_id16,
                                        ConsoleEvt, obj_qtd_documentos_impressos, OKStatus_id15, OKColor_id16)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82354061))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' These calls run even when the two blocks above failed, because those failures are
            ' caught and logged.
            Alertas = GetDeviceAlerts(ip, comunity, pversion)
            ' Receives the serial number and document count read above, so the events are tagged
            ' with the same values as the report lines.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunity, pversion,
                                           obj_numero_serie, _deviceName, _deviceSerial, obj_qtd_documentos_impressos)


            Try

                ' WriteXMLData runs before SaveInventoryReport, so if WriteXMLData throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(ip, comunity, pversion, obj_modelo, obj_descricao, obj_numero_serie, data_atual)
                ' Receives the fixed model text, the priority text worked out from the status,
                ' both decoded page counts and their OIDs.
                SaveInventoryReport(_deviceName, _deviceSerial, data_atual, obj_modelo, obj_descricao, obj_numero_serie, obj_funcionalidade, obj_macadress, DescricaoPrioridade,
                   obj_qtd_paginas, obj_qtd_paginas_frente, ip, obj_endereco_ip, oidqtdpaginas, oidqtdpaginasFrente)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Finally
                ' Runs whether the request succeeded or threw, so the UDP target is closed on
                ' every path out of the inner Try.
                target.Close()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82353827))
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub


End Class
