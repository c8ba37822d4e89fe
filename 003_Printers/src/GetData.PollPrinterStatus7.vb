' Polls one printer over SNMP with a single Get request and parses the reply into identity data,
' page counters and three supply levels. It hands these to the class's report, supply, alert, XML
' and inventory writers. The method first clears the shared _reportLines and _detailLines and then
' fills them as it goes, so after it returns they hold only this device's lines. Values are read
' from the reply through late-bound CallByName on an Object variable, which needs Option Strict
' Off. SNMP failures are written to _errorLog and followed by GravaLogError, while a failure in
' one supply block is traced and the next block still runs.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Metodo para leitura de informacoes da impressora via SNMP
    ''' </summary>
    ''' <param name="deviceIp">IP do dispositivo a ser analisado</param>
    ''' <param name="snmpCommunity">SNMP do dispositivo a ser analisado</param>
    ''' <param name="protocolVersion">Versao do protocolo SNMP do dispositivo a ser lido</param>
    Private Sub PollPrinterStatus7(ByVal deviceIp As String, ByVal snmpCommunity As String, ByVal protocolVersion As String, ByVal processCounters As Boolean)
        ' Only SnmpException is caught by this outer Try. An InvalidCastException from a CInt on a
        ' counter, or an IndexOutOfRangeException from splitting the network data, leaves the
        ' method and reaches the caller.
        Try
            ' This trace and the later stage traces all use the category string that is also
            ' assigned to FABRICANTE. After a failure, the last stage message logged shows how far
            ' the poll got.
            _logger.TraceLog(ResourceStrings.GetString(82360961), ResourceStrings.GetString(82379739))

            'Primeiro definimos as propriedades do protocolo
            Dim community As New SnmpSharpNet.OctetString(snmpCommunity)
            ' iparam carries the community and, after the Select below, the protocol version, and
            ' it is passed with the request to Request.
            Dim iparam As New SnmpSharpNet.AgentParameters(community)

            ' These fixed resource values are not changed here and go to SaveInventoryReport as
            ' its last two arguments.
            Dim HREFNUMBER As String = ResourceStrings.GetString(82439336)
            Dim WIFINUMBER As String = ResourceStrings.GetString(82437233)

            'Contem a data e hora da consulta de impressora para tratamento no banco
            Dim tempo_consulta As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' tempo_consulta goes to the report lines and the stored device data, and
            ' tempo_leitura goes to the detail lines and SaveSupplyLevel. They come from separate
            ' DateTime.Now calls, so they can differ.
            Dim tempo_leitura As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are cleared before any network work. If the request fails, they are left
            ' empty rather than still holding lines from a device polled earlier.
            _reportLines.Clear()
            _detailLines.Clear()

            'Cria um objeto com a definicao do agente snmpv1/2 ou snmpv3
            Dim peer As Object
            ' Matching ignores case and surrounding whitespace, and each branch sets the matching
            ' SNMP version on iparam before the request is sent.
            Select Case protocolVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    iparam.Version = SnmpVersion.Ver1
                    peer = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    iparam.Version = SnmpVersion.Ver2
                    peer = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    iparam.Version = SnmpVersion.Ver3
                    peer = New SnmpV3Packet
            End Select

            'Cria um objeto com o ip
            Dim IP As New SnmpSharpNet.IpAddress(deviceIp)

            'Define o peer com o IP e o parametros
            Dim target As New UdpTarget(IP, 161, 2000, 1)

            'Cria o objeto que vai conter todo os dados.
            Dim MyPacket As New SnmpSharpNet.Pdu(PduType.Get)
            ' The Get goes to UDP port 161 with a 2000 ms timeout and one retry, as set by the
            ' UdpTarget arguments. The reads below pick reply items by number, from 1 to 20,
            ' against these 21 entries, so adding, removing or reordering an entry here shifts
            ' every one of those numbers.
            MyPacket.VbList.Add(ResourceStrings.GetString(82365051))
            MyPacket.VbList.Add(ResourceStrings.GetString(82392063))
            MyPacket.VbList.Add(ResourceStrings.GetString(82392030))
            MyPacket.VbList.Add(ResourceStrings.GetString(82391976))
            MyPacket.VbList.Add(ResourceStrings.GetString(82439209))
            MyPacket.VbList.Add(ResourceStrings.GetString(82397990))
            MyPacket.VbList.Add(ResourceStrings.GetString(82398015))
            MyPacket.VbList.Add(ResourceStrings.GetString(82436139))
            MyPacket.VbList.Add(ResourceStrings.GetString(82401073))
            MyPacket.VbList.Add(ResourceStrings.GetString(82439498))
            MyPacket.VbList.Add(ResourceStrings.GetString(82366089))
            MyPacket.VbList.Add(ResourceStrings.GetString(82366089))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442369))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442339))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442309))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442279))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442745))
            MyPacket.VbList.Add(ResourceStrings.GetString(82442715))
            MyPacket.VbList.Add(ResourceStrings.GetString(82437954))
            MyPacket.VbList.Add(ResourceStrings.GetString(82437924))
            MyPacket.VbList.Add(ResourceStrings.GetString(82437894))

            'Requisita os dados
            Try
                ' Request waits until a reply comes or the timeout and retry run out. Close in the
                ' Finally releases the target whether Request returns or throws, and a failure
                ' raised as SnmpException then goes to the outer Catch.
                peer = target.Request(MyPacket, iparam)
            Finally
                target.Close()
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82360961), ResourceStrings.GetString(82379712))

            ' versiona and versaonome, set in the supply section, read the same resource string.
            ' FABRICANTE reads the same string used as the trace category.
            Dim versiona As String = ResourceStrings.GetString(82364652)
            Dim FABRICANTE As String = ResourceStrings.GetString(82360961)

            ' Each field is read by chaining three late-bound CallByName calls. The first reads a
            ' property of the reply, the second reads an indexed property at the given number, and
            ' the third reads a property of that item, whose ToString gives the text used here.
            Dim TYPE As String = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim MODELO As String = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim DESCRICAO As String = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The serial number and the custom name have every occurrence of one resource string
            ' removed, and the rest is passed through HexToString.
            Dim NUMERO_DE_SERIE As String = HexToString(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim NOME_CUSTOMIZADO As String = HexToString(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DADOS_REDE() As String = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            ' DADOS_REDE needs at least two ';'-separated fields or the indexing throws. For
            ' example, "x;a,b" gives ENDERECOS = {"a", "b"}, and ENDERECOS(0) is the address
            ' passed to SaveInventoryReport.
            Dim ENDERECOS() As String = DADOS_REDE(1).Split(","c)
            _logger.TraceLog(ResourceStrings.GetString(82360961), ResourceStrings.GetString(82379703))

            ' CInt parses the counter text. Text that is not numeric throws InvalidCastException,
            ' which the outer Catch does not handle, so the method stops before any report line is
            ' added.
            Dim COUNTER_ALL As Integer = CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim COUNTER_MONO As Integer = CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _logger.TraceLog(ResourceStrings.GetString(82360961), ResourceStrings.GetString(82379679))

            ' Both report lines join name, serial, query time and TYPE with the same separator
            ' string. They differ only in the suffix string before the count: the first carries
            ' COUNTER_ALL and the second COUNTER_MONO.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempo_consulta & ResourceStrings.GetString(82438990) & TYPE & ResourceStrings.GetString(82436922) & CStr(COUNTER_ALL))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempo_consulta & ResourceStrings.GetString(82438990) & TYPE & ResourceStrings.GetString(82380239) & CStr(COUNTER_MONO))
            _logger.TraceLog(ResourceStrings.GetString(82360961), ResourceStrings.GetString(82379655))

            '-----------------------------------------
            ' --- Monta as parseformats que serão analisadas após a coleta
            '-----------------------------------------
            Try
                ' These holders are reused by the three supply blocks below, and each block
                ' reassigns them before building its detail line. Value_counter_black is reset to
                ' empty in every block and never filled, so its field in each detail line is
                ' blank.
                Dim TempParseformat_black As String = String.Empty
                Dim Value_counter_black As String = String.Empty
                Dim parseformat_black As String = String.Empty
                Dim datasave_black As String = String.Empty
                Dim parseformat_color As String = String.Empty
                Dim indicevalor_black As Integer = 0

                'Define box
                Dim Box_Black As String = _deviceSerial
                'Define Model
                Dim Model As String = TYPE
                Dim versaonome As String = ResourceStrings.GetString(82364652)
                Dim parsemb() As String

                Try
                    ' The supply text is trimmed, one resource substring is replaced by another,
                    ' commas become spaces, and the result is split on ';'. For example, if the
                    ' first Replace finds nothing, "A;B,C" becomes {"A", "B C"}, giving
                    ' TempParseformat_black = "A" and parseformat_black = "B C".
                    parsemb = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    TempParseformat_black = parsemb(0)
                    Value_counter_black = String.Empty
                    Try
                        ' Split always returns at least one element, so parsemb(0) always exists.
                        ' parsemb(1) throws IndexOutOfRangeException when the text has no ';', and
                        ' this inner Catch turns that into an empty format instead of failing the
                        ' whole block.
                        parseformat_black = parsemb(1)
                    Catch ex As Exception
                        parseformat_black = String.Empty
                    End Try
                    datasave_black = _dh.Toner
                    parseformat_color = _dh.Color_Black
                    ' The level percentage is index 14 divided by index 13. VB's / divides as
                    ' Double, so 350 / 1000 * 100 gives 35. CInt rounds half to even, so 1 / 200 *
                    ' 100 = 0.5 gives 0. A zero divisor gives Infinity or NaN, CInt throws, and
                    ' the catch below skips this supply's detail line and SaveSupplyLevel.
                    indicevalor_black = CInt(CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    ' Each detail line has eleven fields joined by the same separator: name,
                    ' serial, read time, model, total counter, the two parsed formats, the blank
                    ' value, the supply label from datasave_black, the level percentage and the
                    ' color label.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Box_Black & ResourceStrings.GetString(82438990) & tempo_leitura & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82438990) & CStr(COUNTER_ALL) & ResourceStrings.GetString(82438990) & TempParseformat_black & ResourceStrings.GetString(82438990) & parseformat_black & ResourceStrings.GetString(82438990) & Value_counter_black & ResourceStrings.GetString(82438990) & datasave_black & ResourceStrings.GetString(82438990) & CStr(indicevalor_black) & ResourceStrings.GetString(82438990) & parseformat_color)
                    ' The detail line is added first, so it stays in _detailLines even if
                    ' SaveSupplyLevel throws.
                    SaveSupplyLevel(_deviceName, Box_Black, tempo_leitura, FABRICANTE, versaonome, Model, datasave_black, parseformat_color, TempParseformat_black, COUNTER_ALL, parseformat_black, indicevalor_black)
                Catch ex As Exception
                    ' A failure writes three traces under a category built from FABRICANTE and
                    ' Model. They hold the parsed format and color, then the manufacturer and
                    ' model, then the exception message.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82438937) & TempParseformat_black & ResourceStrings.GetString(82414465) & parseformat_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82439418) & FABRICANTE & ResourceStrings.GetString(82414465) & Model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ex.Message)
                End Try

                ' The drum block repeats the toner steps, with its text at position 15 and its
                ' level from 17 over 16. It has its own Try, so a toner failure does not stop it.
                ' If its first read throws, the traces show the format and color values left from
                ' the previous block.
                Try
                    parsemb = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    TempParseformat_black = parsemb(0)
                    Value_counter_black = String.Empty
                    Try
                        parseformat_black = parsemb(1)
                    Catch ex As Exception
                        parseformat_black = String.Empty
                    End Try
                    datasave_black = _dh.Drum_Photoconductor
                    parseformat_color = _dh.Color_Black
                    indicevalor_black = CInt(CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Box_Black & ResourceStrings.GetString(82438990) & tempo_leitura & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82438990) & CStr(COUNTER_ALL) & ResourceStrings.GetString(82438990) & TempParseformat_black & ResourceStrings.GetString(82438990) & parseformat_black & ResourceStrings.GetString(82438990) & Value_counter_black & ResourceStrings.GetString(82438990) & datasave_black & ResourceStrings.GetString(82438990) & CStr(indicevalor_black) & ResourceStrings.GetString(82438990) & parseformat_color)
                    SaveSupplyLevel(_deviceName, Box_Black, tempo_leitura, FABRICANTE, versaonome, Model, datasave_black, parseformat_color, TempParseformat_black, COUNTER_ALL, parseformat_black, indicevalor_black)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82438937) & TempParseformat_black & ResourceStrings.GetString(82414465) & parseformat_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82439418) & FABRICANTE & ResourceStrings.GetString(82414465) & Model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ex.Message)
                End Try

                ' The maintenance kit block uses position 18 for its text and 20 over 19 for its
                ' level. Its color label comes from _dh.Color_Na rather than Color_Black.
                Try
                    parsemb = CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    TempParseformat_black = parsemb(0)
                    Value_counter_black = String.Empty
                    Try
                        parseformat_black = parsemb(1)
                    Catch ex As Exception
                        parseformat_black = String.Empty
                    End Try
                    datasave_black = _dh.Maintenance_Kit
                    parseformat_color = _dh.Color_Na
                    indicevalor_black = CInt(CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(peer, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Box_Black & ResourceStrings.GetString(82438990) & tempo_leitura & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82438990) & CStr(COUNTER_ALL) & ResourceStrings.GetString(82438990) & TempParseformat_black & ResourceStrings.GetString(82438990) & parseformat_black & ResourceStrings.GetString(82438990) & Value_counter_black & ResourceStrings.GetString(82438990) & datasave_black & ResourceStrings.GetString(82438990) & CStr(indicevalor_black) & ResourceStrings.GetString(82438990) & parseformat_color)
                    SaveSupplyLevel(_deviceName, Box_Black, tempo_leitura, FABRICANTE, versaonome, Model, datasave_black, parseformat_color, TempParseformat_black, COUNTER_ALL, parseformat_black, indicevalor_black)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82438937) & TempParseformat_black & ResourceStrings.GetString(82414465) & parseformat_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ResourceStrings.GetString(82439418) & FABRICANTE & ResourceStrings.GetString(82414465) & Model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & FABRICANTE & ResourceStrings.GetString(82413855) & Model, ex.Message)
                End Try
            Catch ex As Exception
            End Try

            '-----------------------------------------
            ' --- Grava o xml
            '-----------------------------------------
            Alertas = GetDeviceAlerts(deviceIp, snmpCommunity, protocolVersion)
            ' Alerts come from this class's GetDeviceAlerts, and events come from _deviceEvents,
            ' which also receives the model, name, serial and total counter. Both calls are
            ' outside the write Try, so an exception from either one skips the XML and inventory
            ' writes.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, snmpCommunity, protocolVersion, TYPE, _deviceName, _deviceSerial, COUNTER_ALL)

            Try
                ' Both writes share one Try. If WriteXMLData throws, SaveInventoryReport is skipped and
                ' only the error is logged.
                WriteXMLData(deviceIp, snmpCommunity, protocolVersion, versiona, FABRICANTE, TYPE, tempo_consulta)
                ' ENDERECOS(0) is the first comma-separated entry in the second ';' field of the
                ' network data. String.Empty fills one inventory argument, and versiona and
                ' FABRICANTE are the fixed resource values set after the request.
                SaveInventoryReport(_deviceName, _deviceSerial, tempo_consulta, versiona, FABRICANTE, TYPE, ENDERECOS(0), DESCRICAO, String.Empty, NUMERO_DE_SERIE, NOME_CUSTOMIZADO, deviceIp, MODELO, HREFNUMBER, WIFINUMBER)
            Catch ex As Exception
                ' The error record begins and ends with the same separator entry, and the lines
                ' between them are timestamped in the query-time format. GravaLogError is called
                ' only after all four entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex1 As SnmpSharpNet.SnmpException
            ' The SNMP failure record uses the same framing as the write failure record and also
            ' includes the device IP, so a failed poll can be traced to its device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex1.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
