' Polls one printer over SNMP and turns its answers into report lines, supply-level records and an
' inventory record. Each method sends a single Get for seven values and reads them back by
' position. It then reads page counters and toner and drum levels through QueryValueInt and
' QueryValueText, each called with the same ip, community and version. Both methods clear and
' refill the class's shared _reportLines and _detailLines, and pass _deviceName and _deviceSerial
' into SaveSupplyLevel and SaveInventoryReport. A failed supply read is only traced and the poll
' goes on. A failure writing XML or the inventory, or an SnmpException that escapes the inner
' handlers, is added to _errorLog as a framed block and flushed with GravaLogError.
Partial Public Class GetData

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Reads seven values in one Get, five page counters and two supply levels for the device at
    ''' ip. It turns them into five report lines, up to two detail lines, two SaveSupplyLevel calls,
    ''' an XML write and an inventory record, in that order.
    ''' </summary>
    Private Sub PollPrinter27(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal platform As Boolean)

        Try

            ' Every trace in this method uses the same prefix followed by the ip, so all entries
            ' for one device share that key.
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, ResourceStrings.GetString(82339181))

            ' Declared as Object, so the later snmp.Pdu.VbList reads are late bound and a misspelt
            ' member fails only at run time.
            Dim snmp As Object
            ' Holds the community text, wrapped as an OctetString because AgentParameters takes it
            ' in that form.
            Dim Modelo_Serial = New SnmpSharpNet.OctetString(community)

            Dim ParAgente = New SnmpSharpNet.AgentParameters(Modelo_Serial)

            ' These two resource values are not used in the poll itself; they are only handed to
            ' SaveInventoryReport at the end.
            Dim Modelo_Kyocera = ResourceStrings.GetString(82439336)
            Dim Serial_Kyocera = ResourceStrings.GetString(82437233)

            ' TaskDateReport goes into every report and detail line and into WriteXMLData and
            ' SaveInventoryReport, while TaskHourReport goes only to SaveSupplyLevel. Each comes
            ' from its own DateTime.Now call.
            Dim TaskDateReport As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim TaskHourReport As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared class state and must be emptied before any Add, or lines from
            ' the previous poll would be mixed into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            'Versao SNMP (v1, v2, v3)
            Select Case version.ToUpper.Trim
                ' The version text is upper-cased and trimmed before matching, so case and
                ' surrounding spaces do not matter. Only ParAgente.Version outlasts this block,
                ' because the packet stored in snmp is replaced by the result of Request. Text
                ' matching no case leaves ParAgente.Version as AgentParameters set it.
                Case ResourceStrings.GetString(82414588)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver1
                    snmp = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver2
                    snmp = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver3
                    snmp = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Atribui valor a variavel para fazer a requisicao SNMP
            Dim ipaddress = New SnmpSharpNet.IpAddress(ip)
            ' Port 161, a 2000 ms timeout and one retry.
            Dim parTarget = New SnmpSharpNet.UdpTarget(ipaddress, 161, 2000, 1)

            'Monta o pacote para requisicao
            Dim parPacket = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            'Adiciona as Infos da Impressora no Pacote
            parPacket.VbList.Add(ResourceStrings.GetString(82386066))
            ' The order of these seven Adds fixes the VbList indices read below: the first Add is
            ' index 0 and the seventh is index 6. Adding, removing or reordering an entry shifts
            ' every later read.
            parPacket.VbList.Add(ResourceStrings.GetString(82439233))
            parPacket.VbList.Add(ResourceStrings.GetString(82442456))
            parPacket.VbList.Add(ResourceStrings.GetString(82442432))
            parPacket.VbList.Add(ResourceStrings.GetString(82339158))
            parPacket.VbList.Add(ResourceStrings.GetString(82436163))
            parPacket.VbList.Add(ResourceStrings.GetString(82436187))

            'Fazendo a chamada SNMP ao equipamento
            Try
                ' The Finally closes the target whether or not Request throws. An exception still
                ' propagates, and only an SnmpException is caught by this method's outer handler.
                snmp = parTarget.Request(parPacket, ParAgente)
            Finally
                parTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, ResourceStrings.GetString(82339106))

            ' Index 0 of the response, matching the first Add above.
            Dim Modelo As String = snmp.Pdu.VbList(0).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, Modelo)

            ' UpTime is a fixed resource text, not a value read from the device. It is passed on
            ' to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            Dim UpTime As String = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, UpTime)

            Dim impressora As String = snmp.Pdu.VbList(1).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, impressora)

            Dim InfoSistema As String = snmp.Pdu.VbList(2).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, InfoSistema)

            Dim Status As String = String.Empty
            ' Index 3 carries a status code, not text. It is translated by the Select below.
            Dim StatusCodigo As String = snmp.Pdu.VbList(3).Value.ToString

            ' Five codes map to five texts. Any other code leaves Status empty, and that empty
            ' text is still traced and saved by SaveInventoryReport.
            Select Case StatusCodigo
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, Status)

            ' The serial from index 4 is the fourth field of every report and detail line and is
            ' also passed to _deviceEvents.
            Dim Serial As String = snmp.Pdu.VbList(4).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, Serial)

            ' Read by its own QueryValueText call rather than the Get, so it runs after parTarget
            ' is already closed.
            Dim InfoDispositivo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, InfoDispositivo)

            ' Every occurrence of one resource string is removed from the value's text before
            ' HexToString converts it. The same happens for index 6 below.
            Dim TextoHex1 As String = HexToString(snmp.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, TextoHex1)

            Dim TextoHex2 As String = HexToString(snmp.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, TextoHex2)

            '----- CALCULO DA PAGE COUNT TOTAL

            _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, ResourceStrings.GetString(82339559))

            ' Each counter is read by its own QueryValueInt call. These calls sit outside the
            ' inner Try blocks, so a failure here skips every later step.
            Dim PaperCount As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82338528))

            Dim PaperCountColor As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337935))

            Dim PaperCountMono As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337873))

            Dim PaperDuplex As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82338293))

            Dim PaperCountExtra As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82344330))

            ' Each of the five lines joins device name, device serial, date and printer serial
            ' with the same separator. A per-counter label string and the counter value follow, so
            ' a total of 1234 ends the first line with its label and 1234.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CStr(PaperCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CStr(PaperCountColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + CStr(PaperCountMono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437499) + CStr(PaperDuplex))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + CStr(PaperCountExtra))

            '----------- Toner

            Try

                Dim Toner_Status As String = String.Empty
                Dim Toner_NumSerie As String = String.Empty
                Dim Toner_Garantia As String = String.Empty
                Dim Toner_Modelo As String = String.Empty
                Dim Toner_Restante As Integer = 0
                Dim Toner_Cor As String = String.Empty

                ' The toner model text comes from _dh, not from the device.
                Toner_Modelo = _dh.Toner

                ' The status is text read directly. The percentage below divides two further
                ' QueryValueInt readings.
                Toner_Status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                ' The `/` operator divides as Double, so the level is not truncated first: 3500 /
                ' 7000 * 100 = 50. A maximum of zero gives Infinity or NaN, CInt throws, and the
                ' catch below skips this supply's detail line and SaveSupplyLevel. A negative reading
                ' gives a negative percentage.
                Toner_Restante = CInt(QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309)) / QueryValueInt(ip, community, version, ResourceStrings.GetString(82442339)) * 100)

                ' The colour is always _dh.Color_Black here, and the serial number and warranty
                ' fields stay empty.
                Toner_Cor = _dh.Color_Black

                Toner_Garantia = String.Empty

                ' The detail line has eleven fields joined by ten separators, in this order:
                ' device name, device serial, date, serial, total page count, status, serial
                ' number, warranty, model, percentage and colour. A 50 percent reading puts 50 in
                ' the tenth field.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(PaperCount) + ResourceStrings.GetString(82438990) + Toner_Status + ResourceStrings.GetString(82438990) + Toner_NumSerie + ResourceStrings.GetString(82438990) + Toner_Garantia + ResourceStrings.GetString(82438990) + Toner_Modelo + ResourceStrings.GetString(82438990) + CStr(Toner_Restante) + ResourceStrings.GetString(82438990) + Toner_Cor)

                ' Receives TaskHourReport rather than TaskDateReport. The detail line is added
                ' first, so if this call throws the line stays in _detailLines without a saved
                ' level.
                SaveSupplyLevel(_deviceName, _deviceSerial, TaskHourReport, Modelo, UpTime, Serial, Toner_Modelo, Toner_Cor, Toner_Status, PaperCount, Toner_NumSerie, Toner_Restante)

            Catch ex As Exception
                ' Only traced, not added to _errorLog. The poll continues with the drum.
                _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            '----------- Drum

            Try

                Dim Fusor_Status As String = String.Empty
                Dim Fusor_NumSerie As String = String.Empty
                Dim Fusor_Garantia As String = String.Empty
                Dim Fusor_Modelo As String = String.Empty
                Dim Fusor_Restante As Integer = 0
                Dim Fusor_Cor As String = String.Empty

                ' Built in the same way as the toner block, with the model taken from
                ' _dh.Drum_Photoconductor.
                Fusor_Modelo = _dh.Drum_Photoconductor

                Fusor_Status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279))
                ' CInt rounds half to even. A reading of 1 against a maximum of 8 gives 1 / 8 *
                ' 100 = 12.5, which becomes 12, while 3 of 8 gives 37.5, which becomes 38.
                Fusor_Restante = CInt(QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715)) / QueryValueInt(ip, community, version, ResourceStrings.GetString(82442745)) * 100)

                Fusor_Cor = _dh.Color_Black

                Fusor_Garantia = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(PaperCount) + ResourceStrings.GetString(82438990) + Fusor_Status + ResourceStrings.GetString(82438990) + Fusor_NumSerie + ResourceStrings.GetString(82438990) + Fusor_Garantia + ResourceStrings.GetString(82438990) + Fusor_Modelo + ResourceStrings.GetString(82438990) + CStr(Fusor_Restante) + ResourceStrings.GetString(82438990) + Fusor_Cor)

                ' The drum gets its own SaveSupplyLevel call with the same device, time and
                ' page-count arguments as the toner.
                SaveSupplyLevel(_deviceName, _deviceSerial, TaskHourReport, Modelo, UpTime, Serial, Fusor_Modelo, Fusor_Cor, Fusor_Status, PaperCount, Fusor_NumSerie, Fusor_Restante)

            Catch ex As Exception
                ' Uses a different message string from the toner handler so the two failures can
                ' be told apart in the trace.
                _logger.TraceLog(ResourceStrings.GetString(82344630) + ip, ResourceStrings.GetString(82339606) + ex.Message)
            End Try


            ' Alertas and Eventos are filled outside any inner Try. A failure here skips the XML
            ' and inventory step and is handled only if it is an SnmpException.
            Alertas = GetDeviceAlerts(ip, community, version)

            ' Gets the printer serial and the total page count along with the connection details
            ' and device name and serial.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, Serial, _deviceName, _deviceSerial, PaperCount)

            Try

                ' The XML is written before SaveInventoryReport, so a failure here also skips SaveInventoryReport.
                WriteXMLData(ip, community, version, UpTime, Modelo, Serial, TaskDateReport)

                ' Only this call receives InfoDispositivo, InfoSistema, Status, both hex texts and
                ' impressora. Its last two arguments are the resource values set at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, TaskDateReport, UpTime, Modelo, Serial, InfoDispositivo, InfoSistema, Status, TextoHex1, TextoHex2, ip, impressora, Modelo_Kyocera, Serial_Kyocera)

            Catch ex As Exception
                ' The error block is five entries: a separator line, a timestamped header, the ip
                ' and the exception message, then the separator again. Each timestamp formats
                ' DateTime.Now anew, and GravaLogError is called once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException

            ' Same block shape as above, with a different header string. Reaching here skips all
            ' remaining steps, so _reportLines and _detailLines may hold only the lines added
            ' before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82344284))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as PollPrinter27, with its own trace prefix. Only the total page counter is read
    ''' and reported, and a different default serial text goes to SaveInventoryReport.
    ''' </summary>
    Private Sub PollPrinterSummary2(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal platform As Boolean)

        Try

            ' All traces here use a prefix different from PollPrinter27's, which keeps the two
            ' methods' entries apart.
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, ResourceStrings.GetString(82339181))

            Dim snmp As Object
            Dim Modelo_Serial = New SnmpSharpNet.OctetString(community)

            Dim ParAgente = New SnmpSharpNet.AgentParameters(Modelo_Serial)

            ' These defaults are only passed through to SaveInventoryReport.
            Dim Modelo_Padrao = ResourceStrings.GetString(82439336)
            ' Modelo_Padrao uses the same resource id as PollPrinter27's model default, while this
            ' serial default uses a different id.
            Dim Serial_Padrao = ResourceStrings.GetString(82439333)

            Dim TaskDateReport As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim TaskHourReport As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            'Versao SNMP (v1, v2, v3)
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver1
                    snmp = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver2
                    snmp = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ParAgente.Version = SnmpSharpNet.SnmpVersion.Ver3
                    snmp = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Atribui valor a variavel para fazer a requisicao SNMP
            Dim ipaddress = New SnmpSharpNet.IpAddress(ip)
            ' The same port, timeout and retry count as PollPrinter27, with the same Finally so
            ' the target is closed even when Request throws.
            Dim parTarget = New SnmpSharpNet.UdpTarget(ipaddress, 161, 2000, 1)

            'Monta o pacote para requisicao
            Dim parPacket = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            'Adiciona as Infos da Impressora no Pacote
            parPacket.VbList.Add(ResourceStrings.GetString(82386066))
            ' The same seven Adds as PollPrinter27, so indices 0 to 6 below mean the same values
            ' there.
            parPacket.VbList.Add(ResourceStrings.GetString(82439233))
            parPacket.VbList.Add(ResourceStrings.GetString(82442456))
            parPacket.VbList.Add(ResourceStrings.GetString(82442432))
            parPacket.VbList.Add(ResourceStrings.GetString(82339158))
            parPacket.VbList.Add(ResourceStrings.GetString(82436163))
            parPacket.VbList.Add(ResourceStrings.GetString(82436187))

            'Fazendo a chamada SNMP ao equipamento
            Try
                snmp = parTarget.Request(parPacket, ParAgente)
            Finally
                parTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, ResourceStrings.GetString(82339106))

            Dim Modelo As String = snmp.Pdu.VbList(0).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, Modelo)

            ' A fixed resource text, as in PollPrinter27.
            Dim UpTime As String = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, UpTime)

            Dim impressora As String = snmp.Pdu.VbList(1).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, impressora)

            Dim InfoSistema As String = snmp.Pdu.VbList(2).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, InfoSistema)

            Dim Status As String = String.Empty
            Dim StatusCodigo As String = snmp.Pdu.VbList(3).Value.ToString

            ' Uses the same five code-to-text pairs as PollPrinter27. An unmatched code leaves
            ' Status empty.
            Select Case StatusCodigo
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, Status)

            Dim Serial As String = snmp.Pdu.VbList(4).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, Serial)

            ' A separate QueryValueText call, made after the Get target is closed.
            Dim InfoDispositivo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, InfoDispositivo)

            Dim TextoHex1 As String = HexToString(snmp.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, TextoHex1)

            Dim TextoHex2 As String = HexToString(snmp.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, TextoHex2)

            '----- CALCULO DA PAGE COUNT TOTAL

            _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, ResourceStrings.GetString(82339559))

            ' Only the total counter is read, so one QueryValueInt failure here is enough to skip
            ' the rest of the poll.
            Dim PaperCount As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82338528))

            ' The single report line has the same layout and label string as PollPrinter27's first
            ' line.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CStr(PaperCount))

            '----------- Toner

            Try

                Dim Toner_Status As String = String.Empty
                Dim Toner_NumSerie As String = String.Empty
                Dim Toner_Garantia As String = String.Empty
                Dim Toner_Modelo As String = String.Empty
                Dim Toner_Restante As Integer = 0
                Dim Toner_Cor As String = String.Empty

                Toner_Modelo = _dh.Toner

                Toner_Status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                ' Same Double division and CInt rounding as in PollPrinter27. A zero maximum
                ' throws and is caught below.
                Toner_Restante = CInt(QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309)) / QueryValueInt(ip, community, version, ResourceStrings.GetString(82442339)) * 100)

                Toner_Cor = _dh.Color_Black

                Toner_Garantia = String.Empty

                ' The detail line uses the same eleven-field layout as PollPrinter27, with the
                ' total page count in the fifth field.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(PaperCount) + ResourceStrings.GetString(82438990) + Toner_Status + ResourceStrings.GetString(82438990) + Toner_NumSerie + ResourceStrings.GetString(82438990) + Toner_Garantia + ResourceStrings.GetString(82438990) + Toner_Modelo + ResourceStrings.GetString(82438990) + CStr(Toner_Restante) + ResourceStrings.GetString(82438990) + Toner_Cor)

                ' Called after the detail line is added, so a failure here leaves the line without
                ' a saved level.
                SaveSupplyLevel(_deviceName, _deviceSerial, TaskHourReport, Modelo, UpTime, Serial, Toner_Modelo, Toner_Cor, Toner_Status, PaperCount, Toner_NumSerie, Toner_Restante)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            '----------- Drum

            Try

                Dim Fusor_Status As String = String.Empty
                Dim Fusor_NumSerie As String = String.Empty
                Dim Fusor_Garantia As String = String.Empty
                Dim Fusor_Modelo As String = String.Empty
                Dim Fusor_Restante As Integer = 0
                Dim Fusor_Cor As String = String.Empty

                Fusor_Modelo = _dh.Drum_Photoconductor

                Fusor_Status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279))
                ' Same rounding as the toner percentage: 12.5 becomes 12 and 37.5 becomes 38.
                Fusor_Restante = CInt(QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715)) / QueryValueInt(ip, community, version, ResourceStrings.GetString(82442745)) * 100)

                Fusor_Cor = _dh.Color_Black

                Fusor_Garantia = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + TaskDateReport + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + CStr(PaperCount) + ResourceStrings.GetString(82438990) + Fusor_Status + ResourceStrings.GetString(82438990) + Fusor_NumSerie + ResourceStrings.GetString(82438990) + Fusor_Garantia + ResourceStrings.GetString(82438990) + Fusor_Modelo + ResourceStrings.GetString(82438990) + CStr(Fusor_Restante) + ResourceStrings.GetString(82438990) + Fusor_Cor)

                SaveSupplyLevel(_deviceName, _deviceSerial, TaskHourReport, Modelo, UpTime, Serial, Fusor_Modelo, Fusor_Cor, Fusor_Status, PaperCount, Fusor_NumSerie, Fusor_Restante)

            Catch ex As Exception
                ' Traced only, after which the poll moves on to alerts and events.
                _logger.TraceLog(ResourceStrings.GetString(82344601) + ip, ResourceStrings.GetString(82339606) + ex.Message)
            End Try


            ' Outside any inner Try, so a failure here skips WriteXMLData and SaveInventoryReport.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, Serial, _deviceName, _deviceSerial, PaperCount)

            Try

                ' A failure here also skips SaveInventoryReport.
                WriteXMLData(ip, community, version, UpTime, Modelo, Serial, TaskDateReport)

                ' The last two arguments are this method's own defaults rather than
                ' PollPrinter27's.
                SaveInventoryReport(_deviceName, _deviceSerial, TaskDateReport, UpTime, Modelo, Serial, InfoDispositivo, InfoSistema, Status, TextoHex1, TextoHex2, ip, impressora, Modelo_Padrao, Serial_Padrao)

            Catch ex As Exception
                ' The same five-entry framed block as PollPrinter27's handler, followed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The header string differs from PollPrinter27's SNMP handler, so _errorLog shows
            ' which method failed.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
