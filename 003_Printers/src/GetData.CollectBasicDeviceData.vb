' Collects one printer's data over SNMP for five device families. Each family has its own private
' routine on the partial GetData class, and all five run the same pipeline with a different set of
' counters and supply checks. Each routine clears the shared _reportLines and _detailLines lists,
' reads identity values and counters from the agent through QueryValueText and QueryValueInt, and
' appends one delimited report line per counter. It then calls PollPrinterStatus once per supply,
' stores alert results in the Alertas and Eventos fields, and ends with WriteXMLData followed by
' SaveInventoryReport. _deviceName and _deviceSerial are read but never assigned here, so the
' caller must set them first, and runs on one instance must not overlap or their lines would mix
' in the same lists.
Partial Public Class GetData

    ''' <summary>
    ''' Collects a device that has one demand counter for its supplies, checking black toner,
    ''' drum, fuser and transfer roller. Every read goes to the same agent. An SnmpException
    ''' from any read ends the run with only a trace line, and every later step is skipped.
    ''' Other exception types are not caught here and reach the caller.
    ''' </summary>
    Private Sub CollectFullDeviceData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal force As Boolean)

        ' The outer Try spans everything from the first trace line to the final write. A failed
        ' supply check therefore leaves _reportLines holding the lines already added, while a
        ' failed identity or counter read leaves it empty.
        Try

            ' Key 82359612 is the trace category for every trace line in this routine and is also
            ' used as collectorName, so trace output and saved rows carry the same collector text.
            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379739))

            ' DeviceHomolog gets the same key, 82437252, in all five routines. It is assigned
            ' before any SNMP read, so it is set even when the first read fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Limpa os arrays
            Me._reportLines.Clear()
            ' Both lists are class fields, so without these clears a second device would append
            ' after the first one's lines. Within these routines _detailLines is only ever
            ' cleared, never filled.
            Me._detailLines.Clear()

            ' The trace keys 82379739, 82379712, 82379703, 82379679 and 82379655 mark the same
            ' stages in all five routines, so a trace line can be matched to a stage whatever the
            ' model.
            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379712))

            ' contentID is declared empty and filled by the first SNMP read below. It then goes
            ' into every report line, each supply check, the device-event call, WriteXMLData and
            ' SaveInventoryReport.
            Dim contentID As String
            ' sequenceType uses key 82364652 in every routine and is passed to the supply checks
            ' and to both writes.
            Dim sequenceType As String = ResourceStrings.GetString(82364652)
            Dim collectorName As String = ResourceStrings.GetString(82359612)

            ' This is the first network read, so an SnmpException here ends the run with both
            ' lists empty and nothing written.
            contentID = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            ' The four l100_10 values below are read once and used only in SaveInventoryReport.
            ' There, Localizacao and both Numero_de_Serie values have their commas replaced by
            ' '#', while Endereco_MAC goes in unchanged.
            Dim l100_10_1_1_Localizacao As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim l100_10_2_1_Endereco_MAC As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' All occurrences of the key 82412121 text are removed from the reply before
            ' HexToString sees it. This is a plain String.Replace, so it is case-sensitive and
            ' strips every match, not only a leading one.
            Dim l100_10_1_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The second serial uses its own query key, 82436187, but the same removal and
            ' conversion, so both serial values reach SaveInventoryReport in the same shape.
            Dim l100_10_2_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Commas and semicolons both act as separators, and only element 1 is kept. For a
            ' reply "A,1234;B" the array is {"A","1234","B"} and the counter is "1234". A
            ' reply with neither separator gives a one-element array and an empty counter.
            Dim barras() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' The Length check guards the index. Without it, a reply with no separator would throw
            ' IndexOutOfRangeException, which neither catch in this routine handles. The element
            ' is passed on as text with no numeric check.
            Dim l100_10_1_1_Contador_de_Completadas As String = If(barras.Length > 1, barras(1), String.Empty)

            ' Now is read separately for each stamp, using format keys 82439080 and 82413824.
            ' logTimeStamp goes to the report lines and both writes, and the same format is reused
            ' for the error-log entries.
            Dim logTimeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            ' timeStamp, in the second format, is passed only to PollPrinterStatus.
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82413824))

            ' Ciclos and ErrSomenteMono are only passed through to SaveInventoryReport. Their keys
            ' differ by routine: this one uses 82439336 and 82437233, the colour routine 82443000
            ' and 82439333, the basic and simple ones 82439336 and 82439333, and the monochrome
            ' one 82443000 and 82437233.
            Dim Ciclos As String = ResourceStrings.GetString(82439336)
            Dim ErrSomenteMono As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379703))

            'Contador de Somente Mono
            Dim demanda4 As Integer = 0
            ' All five counters start at 0, but each is overwritten by a read below before use, so
            ' these initial values are never what gets reported.
            Dim demanda5 As Integer = 0
            Dim demanda6 As Integer = 0
            Dim demanda7 As Integer = 0
            Dim demanda8 As Integer = 0

            ' Each QueryValueInt is a separate request to the agent. This routine makes at least
            ' six and at most nine counter requests, depending on whether the two fallbacks below
            ' run.
            demanda4 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            ' Query key 82365965 feeds the line labelled 82437538. The monochrome routine uses the
            ' same key as the first half of its demanda2 sum, under the same label.
            demanda5 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))
            ' Query key 82366089 feeds the line labelled 82380239 here and in the colour and
            ' monochrome routines, so each label key stays tied to one query key across routines.
            demanda6 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366089))
            demanda7 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82363924))
            ' The fallback runs only when the first read gives exactly 0. A first read of 0 and a
            ' fallback of 1500 give demanda7 = 1500. A first read of 1200 keeps 1200 and skips the
            ' second request. A counter that truly reads 0 also triggers the fallback.
            If demanda7.Equals(0) Then
                ' Whichever key supplies demanda7, the value goes on the line labelled 82437526.
                ' The monochrome routine starts its demanda3 sum with this same fallback key,
                ' under the same label.
                demanda7 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82363674))
            End If
            ' The two reads are added, so 300 + 200 gives 500. Integer addition is checked in VB
            ' by default, so a sum above Integer.MaxValue raises OverflowException, which the
            ' SnmpException catch does not handle and which reaches the caller.
            demanda8 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82370463)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82370410))
            ' The second pair is queried only when the first sum is 0, so 0 + 0 takes the fallback
            ' but 0 + 200 does not. The fallback keys are the pair the colour routine always reads
            ' for its demanda8.
            If demanda8.Equals(0) Then
                demanda8 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366175))
            End If

            '*********************************************************************
            '* Demanda do Equipamento                                            *
            '*********************************************************************
            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379679))

            ' No report line has been added yet, so an SnmpException from this read leaves
            ' _reportLines empty after the clear above.
            Dim deviceStatus As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'Alterar array para inserir dados históricos
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82436922) & demanda4)
            ' Each line has the same prefix of _deviceName, _deviceSerial, logTimeStamp and
            ' contentID, joined by key 82438990, followed by a label key and the counter. The &
            ' operator turns the Integer into text, so 1500 appends as "1500". The five lines go
            ' into the list in the order 4, 7, 5, 6, 8.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437526) & demanda7)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437538) & demanda5)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380239) & demanda6)
            ' Label key 82437485 carries the last counter appended in every multi-counter routine:
            ' demanda8 here and in the colour routine, demanda1 in the monochrome one.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437485) & demanda8)

            'Creates EVENTS WARNING
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Preto                              *
            '************************************************************************************
            ' Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379655))
            ' Each supply check passes the run's timestamp, two counters, a triple of keys, a
            ' supply type and colour from _dh, and the run's identity values. With only one
            ' counter, demanda4 fills both counter slots here and in the three checks below. The
            ' black-toner key triple is the same in all five routines. An SnmpException from any
            ' check skips the later checks, the alert reads and both writes.
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda4, demanda4, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Imagem                        *
            '************************************************************************************
            ' Drum Photoconductor Black
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda4, demanda4, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Fusor                                    *
            '************************************************************************************
            ' Fuser
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda4, demanda4, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Transferência da Imagem       *
            '************************************************************************************
            ' Transfer Roller
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda4, demanda4, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)

            '************************************************************************************
            '* Pesquisa Alertas do equipamento                                                  *
            '************************************************************************************
            'Pesquisa de anomalias
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from
            ' _deviceEvents, which also receives contentID, the device name and serial, and
            ' demanda4. Both fields are assigned before the writes run, and an SnmpException from
            ' either call skips the writes.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, contentID, Me._deviceName, Me._deviceSerial, demanda4)

            ' Only the write stage is inside this inner Try. It catches every exception type,
            ' SnmpException included, so a failed write goes to _errorLog rather than the trace.
            ' If WriteXMLData fails, SaveInventoryReport is skipped.
            Try
                '************************************************************************************
                '* Grava os dados de monitoração do equipamento no Arquivo XML                      *
                '************************************************************************************
                WriteXMLData(ipAddress, community, snmpVersion, sequenceType, collectorName, contentID, logTimeStamp)
                '************************************************************************************
                '* Inserção na tabela DeviceDemanda                                                 *
                '************************************************************************************
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, logTimeStamp, sequenceType, collectorName, contentID, l100_10_1_1_Contador_de_Completadas, l100_10_2_1_Endereco_MAC, String.Empty, l100_10_1_1_Numero_de_Serie.Replace(","c, "#"c), l100_10_2_1_Numero_de_Serie.Replace(","c, "#"c), ipAddress, l100_10_1_1_Localizacao.Replace(","c, "#"c), Ciclos, ErrSomenteMono)
            Catch writeError As Exception
                ' The error entry is a block of four lines. Key 82438662 opens and closes it, and
                ' the two middle lines start with the current time in the logTimeStamp format,
                ' read again here so it shows when the write failed.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' writeError.Message is appended unchanged, so whatever text the exception carries
                ' ends up in the error log.
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called once, after all four entries are in _errorLog. The
                ' routine then returns normally, so the caller sees no exception from a failed
                ' write.
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent may not be running at the given address.
            _logger.TraceLog(ResourceStrings.GetString(82359612), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Collects a colour device with eight counters and twelve supply checks: four toners, four
    ''' drums, fuser, waste toner, transfer belt, bias transfer roll and fan filter. Unlike the
    ''' single-counter routine, no counter has a fallback read. The SNMP and write-error rules are
    ''' the same as there.
    ''' </summary>
    Private Sub CollectColorDeviceData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal force As Boolean)

        Try

            ' Key 82359577 is both the trace category for this routine and its collectorName.
            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Limpa os arrays
            Me._reportLines.Clear()
            ' The lists are cleared for the same reason as in the other routines: they are fields
            ' shared by every run on this instance.
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379712))

            Dim contentID As String
            Dim sequenceType As String = ResourceStrings.GetString(82364652)
            Dim collectorName As String = ResourceStrings.GetString(82359577)

            ' contentID is read before the identity values and counters, so a failure here writes
            ' nothing.
            contentID = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim l100_10_1_1_Localizacao As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim l100_10_2_1_Endereco_MAC As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Both serials use the same strip-then-HexToString steps and the same query keys as
            ' every other routine.
            Dim l100_10_1_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim l100_10_2_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim barras() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' The same two-separator split as in the single-counter routine. A reply without a
            ' comma or semicolon gives an empty counter here.
            Dim l100_10_1_1_Contador_de_Completadas As String = If(barras.Length > 1, barras(1), String.Empty)

            ' The two stamps use the same format keys as the other routines: the first goes to the
            ' report lines and writes, the second only to the supply checks.
            Dim logTimeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82413824))

            ' The pairing of Ciclos key 82443000 with ErrSomenteMono key 82439333 is unique to
            ' this routine.
            Dim Ciclos As String = ResourceStrings.GetString(82443000)
            Dim ErrSomenteMono As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379703))

            'Contador de Somente Mono
            Dim demanda1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            ' These are plain reads with no zero check, so a 0 from the agent is reported as 0.
            ' Nine requests are made in all, two of them for demanda8.
            Dim demanda2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365784))
            ' demanda3 is the second counter passed to every supply check below, alongside
            ' demanda1.
            Dim demanda3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365748))
            Dim demanda4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366089))
            Dim demanda5 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366001))
            Dim demanda6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053))
            Dim demanda7 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            ' demanda8 is the sum of two reads, so 4000 + 250 gives 4250. The same
            ' checked-overflow rule applies as in the single-counter routine.
            Dim demanda8 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366175))

            '*********************************************************************
            '* Demanda do Equipamento                                            *
            '*********************************************************************
            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379679))

            ' This read comes after every counter read but before the first report line, so an
            ' SnmpException here leaves _reportLines empty.
            Dim deviceStatus As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'Alterar array para inserir dados históricos
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82436922) & demanda1)
            ' Together with the demanda1 line above, eight lines go in the order 1, 3, 2, 4, 5, 6,
            ' 7, 8. The labels for demanda3 and demanda2 (82443870 and 82443894) are the ones the
            ' monochrome routine uses for demandaCiclagemA2 and A1, which come from the same query
            ' keys.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82443870) & demanda3)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82443894) & demanda2)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380239) & demanda4)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380196) & demanda5)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380222) & demanda6)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82381431) & demanda7)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437485) & demanda8)

            'Creates EVENTS WARNING
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Preto                              *
            '************************************************************************************
            ' Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379655))
            ' All twelve checks below receive demanda1 and demanda3 as their two counters, whereas
            ' the single-counter routines pass one value twice. The last three supply values are
            ' wrapped in CStr while the others are passed as they are. An SnmpException from one
            ' check skips every later one.
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Cyan                               *
            '************************************************************************************
            ' Toner Cyan
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Magenta                            *
            '************************************************************************************
            ' Toner Magenta
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Yellow                             *
            '************************************************************************************
            ' Toner Yellow
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Imagem Black                  *
            '************************************************************************************
            ' Drum Photoconductor Black
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Imagem Cyan                   *
            '************************************************************************************
            ' Drum Photoconductor Cyan
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Imagem Magenta                *
            '************************************************************************************
            ' Drum Photoconductor Magenta
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Unidade de Imagem Yellow                 *
            '************************************************************************************
            ' Drum Photoconductor Yellow
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Fusor                                    *
            '************************************************************************************
            ' Fuser
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Waste Toner                              *
            '************************************************************************************
            ' Waste Toner
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Transfer Belt                            *
            '************************************************************************************
            ' Transfer Belt
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Bias Transfer Roller                     *
            '************************************************************************************
            ' Bias Transfer Roll
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Fan Filter                               *
            '************************************************************************************
            ' Fan Filter
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda3, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), CStr(_dh.Xerox_Fan_Filter), _dh.Color_Na, collectorName, sequenceType, Me._deviceSerial, contentID)

            '************************************************************************************
            '* Pesquisa Alertas do equipamento                                                  *
            '************************************************************************************
            'Pesquisa de anomalias
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Eventos gets demanda1, the first counter read, matching how the other routines pass
            ' their first counter.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, contentID, Me._deviceName, Me._deviceSerial, demanda1)

            ' This write-stage Try matches the single-counter routine's, so a write failure of any
            ' type goes to _errorLog and does not reach the caller.
            Try
                '************************************************************************************
                '* Grava os dados de monitoração do equipamento no Arquivo XML                      *
                '************************************************************************************
                WriteXMLData(ipAddress, community, snmpVersion, sequenceType, collectorName, contentID, logTimeStamp)
                '************************************************************************************
                '* Inserção na tabela DeviceDemanda                                                 *
                '************************************************************************************
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, logTimeStamp, sequenceType, collectorName, contentID, l100_10_1_1_Contador_de_Completadas, l100_10_2_1_Endereco_MAC, String.Empty, l100_10_1_1_Numero_de_Serie.Replace(","c, "#"c), l100_10_2_1_Numero_de_Serie.Replace(","c, "#"c), ipAddress, l100_10_1_1_Localizacao.Replace(","c, "#"c), Ciclos, ErrSomenteMono)
            Catch writeError As Exception
                ' The four entries and keys match the other routines that have a write-stage Try,
                ' so error logs from different models share one layout.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs once, after the whole block has been added.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent may not be running at the given address.
            _logger.TraceLog(ResourceStrings.GetString(82359577), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Collects a device with one counter and a single black-toner check. It differs from the
    ''' simple routine only in its trace and collector key and in the key its catch traces under.
    ''' Unlike the single-counter and colour routines, the writes have no Try of their own, so a
    ''' non-SNMP failure in WriteXMLData or SaveInventoryReport reaches the caller and nothing goes
    ''' to _errorLog.
    ''' </summary>
    Private Sub CollectBasicDeviceData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal force As Boolean)

        ' This is the only Try in the routine, and it catches only SnmpException, including one
        ' raised by either write at the end.
        Try

            ' Key 82359554 is the category for this routine's trace lines and also its
            ' collectorName, but the catch at the end traces under 82361522.
            _logger.TraceLog(ResourceStrings.GetString(82359554), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Limpa os arrays
            Me._reportLines.Clear()
            ' Both shared lists are emptied before the first read, so this run's single report
            ' line stands alone in _reportLines.
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359554), ResourceStrings.GetString(82379712))

            Dim contentID As String
            Dim sequenceType As String = ResourceStrings.GetString(82364652)
            ' collectorName is the value that separates this routine's saved rows and supply check
            ' from the simple routine's, whose other values match.
            Dim collectorName As String = ResourceStrings.GetString(82359554)

            ' contentID is read before anything else and flows into the report line, the toner
            ' check, the event call and both writes.
            contentID = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim l100_10_1_1_Localizacao As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim l100_10_2_1_Endereco_MAC As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Serial handling uses the same strip-then-HexToString steps and keys as the other
            ' routines.
            Dim l100_10_1_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim l100_10_2_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The query key and split match the other routines, and a reply with no separator
            ' gives a one-element array.
            Dim barras() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' A reply with no comma or semicolon gives an empty counter here.
            Dim l100_10_1_1_Contador_de_Completadas As String = If(barras.Length > 1, barras(1), String.Empty)

            ' Now is read separately for each stamp: one stamp goes to the report line and writes,
            ' the other to the toner check.
            Dim logTimeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82413824))

            ' This routine passes Ciclos key 82439336 and ErrSomenteMono key 82439333, the same
            ' pair as the simple routine.
            Dim Ciclos As String = ResourceStrings.GetString(82439336)
            Dim ErrSomenteMono As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359554), ResourceStrings.GetString(82379703))

            'Contador de Somente Mono
            Dim demanda1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            '*********************************************************************
            '* Demanda do Equipamento                                            *
            '*********************************************************************
            _logger.TraceLog(ResourceStrings.GetString(82359554), ResourceStrings.GetString(82379679))

            ' This read runs before the report line is added, so an SnmpException from it leaves
            ' _reportLines empty.
            Dim deviceStatus As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'Alterar array para inserir dados históricos
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82436922) & demanda1)

            'Creates EVENTS WARNING
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Preto                              *
            '************************************************************************************
            ' Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82359554), ResourceStrings.GetString(82379655))
            ' The single counter was read through QueryValueInt, so an empty or non-numeric
            ' reply gives 0 here. The counter is passed as both counters to the toner check.
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda1, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)

            '************************************************************************************
            '* Pesquisa Alertas do equipamento                                                  *
            '************************************************************************************
            'Pesquisa de anomalias
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Eventos receives demanda1, the only counter this routine reads. The writes that
            ' follow have no inner Try: if WriteXMLData throws, SaveInventoryReport is skipped, an
            ' SnmpException goes to the outer catch and any other exception goes to the caller.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, contentID, Me._deviceName, Me._deviceSerial, demanda1)

            '************************************************************************************
            '* Grava os dados de monitoração do equipamento no Arquivo XML                      *
            '************************************************************************************
            WriteXMLData(ipAddress, community, snmpVersion, sequenceType, collectorName, contentID, logTimeStamp)
            '************************************************************************************
            '* Inserção na tabela DeviceDemanda                                                 *
            '************************************************************************************
            SaveInventoryReport(Me._deviceName, Me._deviceSerial, logTimeStamp, sequenceType, collectorName, contentID, l100_10_1_1_Contador_de_Completadas, l100_10_2_1_Endereco_MAC, String.Empty, l100_10_1_1_Numero_de_Serie.Replace(","c, "#"c), l100_10_2_1_Numero_de_Serie.Replace(","c, "#"c), ipAddress, l100_10_1_1_Localizacao.Replace(","c, "#"c), Ciclos, ErrSomenteMono)

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent may not be running at the given address.
            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Collects a device with nine counters and four toner checks, with no drum, fuser or other
    ''' supply checks. It mixes QueryValueInt reads, CInt conversions of text replies and summed
    ''' pairs, and keeps the inner write Try of the single-counter and colour routines.
    ''' </summary>
    Private Sub CollectMonochromeDeviceData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal force As Boolean)

        ' The outer Try catches only SnmpException, so the exceptions the CInt conversions below
        ' can raise pass straight through it.
        Try

            ' This first trace line and the final catch use key 82360858, while the other trace
            ' lines and collectorName use 82360042.
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Limpa os arrays
            Me._reportLines.Clear()
            ' Without the clears, lines from an earlier run on this instance would stay in front
            ' of this run's nine.
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360042), ResourceStrings.GetString(82379712))

            Dim contentID As String
            Dim sequenceType As String = ResourceStrings.GetString(82364652)
            ' collectorName follows key 82360042, not the 82360858 of the first trace line.
            Dim collectorName As String = ResourceStrings.GetString(82360042)

            contentID = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim l100_10_1_1_Localizacao As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim l100_10_2_1_Endereco_MAC As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Serial handling is the same as in every other routine.
            Dim l100_10_1_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim l100_10_2_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim barras() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' As in the other routines, a reply with no comma or semicolon gives an empty counter
            ' here.
            Dim l100_10_1_1_Contador_de_Completadas As String = If(barras.Length > 1, barras(1), String.Empty)

            Dim logTimeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82413824))

            ' The pairing of Ciclos key 82443000 with ErrSomenteMono key 82437233 is unique to
            ' this routine.
            Dim Ciclos As String = ResourceStrings.GetString(82443000)
            Dim ErrSomenteMono As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82360042), ResourceStrings.GetString(82379703))

            'Contador de Somente Mono
            Dim demandaCiclagemA0 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            ' Unlike the QueryValueInt reads, these five take the text reply and convert it with
            ' CInt, which parses using the current culture. "12345" becomes 12345, but an empty or
            ' non-numeric reply throws InvalidCastException. That is not an SnmpException, so it
            ' passes the outer catch and reaches the caller after both lists were cleared and
            ' before any report line is added.
            Dim demandaCiclagemA1 As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365784)))
            ' These query keys match the colour routine's counters: 82365784, 82365748, 82366053,
            ' 82366001 and 82366089 are its demanda2, 3, 6, 5 and 4, and the same label keys
            ' follow them into the report lines.
            Dim demandaCiclagemA2 As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365748)))
            Dim demandaCiclagemA3 As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053)))
            Dim demandaCiclagemB1 As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366001)))
            Dim demandaCiclagemB2 As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366089)))
            ' Each of these three counters is the sum of two QueryValueInt reads with no fallback,
            ' so 700 + 80 gives 780. Six requests are made for the three. Because Integer addition
            ' is checked, a sum above Integer.MaxValue throws OverflowException past both catches.
            Dim demanda1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82370072)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82364249))
            Dim demanda2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366438))
            ' demanda3 starts with key 82363674, which the single-counter routine reads only as
            ' its demanda7 fallback.
            Dim demanda3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82363674)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82364150))

            '*********************************************************************
            '* Demanda do Equipamento                                            *
            '*********************************************************************
            _logger.TraceLog(ResourceStrings.GetString(82360042), ResourceStrings.GetString(82379679))

            ' This read follows all twelve counter requests but comes before any report line, so
            ' an SnmpException here leaves _reportLines empty.
            Dim deviceStatus As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'Alterar array para inserir dados históricos
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82436922) & demandaCiclagemA0)
            ' Together with the A0 line above, nine lines go in the order A0, A1, A2, demanda2,
            ' demanda3, A3, B1, B2, demanda1. The summed demanda1 therefore comes last, under
            ' label 82437485, even though it was read before demanda2 and demanda3.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82443894) & demandaCiclagemA1)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82443870) & demandaCiclagemA2)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437538) & demanda2)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437526) & demanda3)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380222) & demandaCiclagemA3)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380196) & demandaCiclagemB1)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82380239) & demandaCiclagemB2)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82437485) & demanda1)

            'Creates EVENTS WARNING
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Preto                              *
            '************************************************************************************
            ' Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82360042), ResourceStrings.GetString(82379655))
            ' The four toner checks get demandaCiclagemA0 and demandaCiclagemA2 as their two
            ' counters, and their key triples match the colour routine's four toner checks. An
            ' SnmpException from one check skips the rest and everything after.
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demandaCiclagemA0, demandaCiclagemA2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Cyan                               *
            '************************************************************************************
            ' Toner Cyan
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demandaCiclagemA0, demandaCiclagemA2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Magenta                            *
            '************************************************************************************
            ' Toner Magenta
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demandaCiclagemA0, demandaCiclagemA2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, collectorName, sequenceType, Me._deviceSerial, contentID)
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Yellow                             *
            '************************************************************************************
            ' Toner Yellow
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demandaCiclagemA0, demandaCiclagemA2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, collectorName, sequenceType, Me._deviceSerial, contentID)

            '************************************************************************************
            '* Pesquisa Alertas do equipamento                                                  *
            '************************************************************************************
            'Pesquisa de anomalias
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Eventos receives demandaCiclagemA0, the first counter read, as the other routines
            ' pass their first counter.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, contentID, Me._deviceName, Me._deviceSerial, demandaCiclagemA0)

            ' As in the single-counter and colour routines, any exception type from the writes
            ' goes to _errorLog, and the routine then returns normally.
            Try
                '************************************************************************************
                '* Grava os dados de monitoração do equipamento no Arquivo XML                      *
                '************************************************************************************
                WriteXMLData(ipAddress, community, snmpVersion, sequenceType, collectorName, contentID, logTimeStamp)
                '************************************************************************************
                '* Inserção na tabela DeviceDemanda                                                 *
                '************************************************************************************
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, logTimeStamp, sequenceType, collectorName, contentID, l100_10_1_1_Contador_de_Completadas, l100_10_2_1_Endereco_MAC, String.Empty, l100_10_1_1_Numero_de_Serie.Replace(","c, "#"c), l100_10_2_1_Numero_de_Serie.Replace(","c, "#"c), ipAddress, l100_10_1_1_Localizacao.Replace(","c, "#"c), Ciclos, ErrSomenteMono)
            Catch writeError As Exception
                ' The four-entry error block and its keys match the other routines that have one.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs once, after the whole block has been added.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent may not be running at the given address.
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Collects a device with one counter and a single black-toner check. Its reads, keys, report
    ''' line and writes match the basic routine's, and only key 82360022 sets it apart, used for
    ''' every trace line, the catch and collectorName. As in the basic routine, the writes have no
    ''' inner Try, so a non-SNMP failure during them reaches the caller.
    ''' </summary>
    Private Sub CollectSimpleDeviceData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal force As Boolean)

        ' The only Try here catches SnmpException alone, including one raised by the toner check
        ' or by either write.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Limpa os arrays
            Me._reportLines.Clear()
            ' Both shared lists are cleared before any read, so nothing from a previous run on
            ' this instance stays in front of this run's single line.
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379712))

            Dim contentID As String
            Dim sequenceType As String = ResourceStrings.GetString(82364652)
            ' collectorName reaches the toner check, WriteXMLData and SaveInventoryReport.
            Dim collectorName As String = ResourceStrings.GetString(82360022)

            ' This is the first read, so an SnmpException here ends the run with both lists empty
            ' and nothing written.
            contentID = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim l100_10_1_1_Localizacao As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim l100_10_2_1_Endereco_MAC As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Serials get the same strip-then-HexToString steps and keys as every other routine,
            ' and their commas become '#' only at the final write.
            Dim l100_10_1_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim l100_10_2_1_Numero_de_Serie As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim barras() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' A reply with no comma or semicolon gives an empty counter here.
            Dim l100_10_1_1_Contador_de_Completadas As String = If(barras.Length > 1, barras(1), String.Empty)

            ' logTimeStamp stamps the report line and both writes, while timeStamp goes only to
            ' the toner check.
            Dim logTimeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82413824))

            ' This routine uses the same Ciclos and ErrSomenteMono keys as the basic routine.
            Dim Ciclos As String = ResourceStrings.GetString(82439336)
            Dim ErrSomenteMono As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379703))

            'Contador de Somente Mono
            Dim demanda1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            '*********************************************************************
            '* Demanda do Equipamento                                            *
            '*********************************************************************
            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379679))

            ' No report line exists yet, so an SnmpException from this read leaves _reportLines
            ' empty.
            Dim deviceStatus As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'Alterar array para inserir dados históricos
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & logTimeStamp & ResourceStrings.GetString(82438990) & contentID & ResourceStrings.GetString(82436922) & demanda1)

            'Creates EVENTS WARNING
            '************************************************************************************
            '* Inserção Tabela Insumos - Event Warning Toner Preto                              *
            '************************************************************************************
            ' Toner Black
            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379655))
            ' The counter came from QueryValueInt, so a non-numeric or empty reply gives 0
            ' here. The same value is passed as both counters to the toner check.
            PollPrinterStatus(ipAddress, community, snmpVersion, timeStamp, demanda1, demanda1, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, collectorName, sequenceType, Me._deviceSerial, contentID)

            '************************************************************************************
            '* Pesquisa Alertas do equipamento                                                  *
            '************************************************************************************
            'Pesquisa de anomalias
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Eventos receives demanda1. The writes after this call run without their own Try, so
            ' if WriteXMLData throws, SaveInventoryReport is skipped and nothing is added to
            ' _errorLog.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, contentID, Me._deviceName, Me._deviceSerial, demanda1)

            '************************************************************************************
            '* Grava os dados de monitoração do equipamento no Arquivo XML                      *
            '************************************************************************************
            WriteXMLData(ipAddress, community, snmpVersion, sequenceType, collectorName, contentID, logTimeStamp)
            '************************************************************************************
            '* Inserção na tabela DeviceDemanda                                                 *
            '************************************************************************************
            SaveInventoryReport(Me._deviceName, Me._deviceSerial, logTimeStamp, sequenceType, collectorName, contentID, l100_10_1_1_Contador_de_Completadas, l100_10_2_1_Endereco_MAC, String.Empty, l100_10_1_1_Numero_de_Serie.Replace(","c, "#"c), l100_10_2_1_Numero_de_Serie.Replace(","c, "#"c), ipAddress, l100_10_1_1_Localizacao.Replace(","c, "#"c), Ciclos, ErrSomenteMono)

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent may not be running at the given address.
            _logger.TraceLog(ResourceStrings.GetString(82360022), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
