' Collects one printer's counters and supply data over SNMP in five variants that differ in which
' counters and supplies they read. Each variant follows the same order: it clears the shared
' _reportLines and _detailLines, reads the serial and other identity values, reads page counters,
' and appends one text line per counter to _reportLines. It then polls each supply through
' PollPrinterStatus, stores Alertas and Eventos, and finally calls WriteXMLData and
' SaveInventoryReport. Every variant reads the device name, the device serial and the _dh members
' from class fields, and passes ip, com and ver unchanged to every query. Only SnmpException is
' caught and traced. CollectDataWithErrorLog and CollectSupplyLevels also guard the two final
' writes and send their failures to _errorLog.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Field Members Definitions"
#End Region

    ''' <summary>
    ''' Returns nothing and works only through shared state. It writes five counter lines to
    ''' _reportLines and polls four supplies: black toner, black drum, fuser and transfer roller. It
    ''' then sets Alertas and Eventos and writes the XML and inventory output. The toner argument is
    ''' not read here.
    ''' </summary>
    Private Sub CollectCounterData3(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal toner As Boolean)

        ' Only SnmpException is caught here. When a query throws, every later step is skipped.
        ' _reportLines then holds only the lines added before the failure, and no XML or inventory
        ' write happens for this device.
        Try
            'Inicializa Objetos do tipo ArrayList e String para seu uso
            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379739))
            ' Every variant sets DeviceHomolog to this same resource value before its first query.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The lists are shared fields of the class and are cleared first, so lines from a
            ' device handled earlier never stay in front of this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            'Limpa dados do ARRAY
            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379712))

            '___Declaração de Constantes___'
            Dim tmpSerial As String
            Dim tmpTotalPrint As Integer
            Dim tmpTimestamp As String
            ' The group key is the same in all five variants. The agent key is also the first
            ' argument of this method's TraceLog calls, so the agent stored with the data matches
            ' the trace source.
            Dim tmpGroup As String = ResourceStrings.GetString(82364652)
            Dim tmpAgent As String = ResourceStrings.GetString(82359987)

            'Coleta Serial Number Via SNMP
            tmpSerial = QueryValueText(ip, com, ver, ResourceStrings.GetString(82390088))

            Dim tmpStatus As String
            Dim tmpData As String
            ' Each QueryValueText call reads one value chosen by a resource key. These four
            ' results feed only the SaveInventoryReport call at the end.
            Dim tmpDeviceInfo As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82439233))
            Dim tmpModelName As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442456))
            ' The resource substring is removed before HexToString runs, so the conversion never
            ' sees it. The serial value on the next line is handled the same way.
            Dim tmpModelHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tmpSerialHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Coleta IdDevice da Impressora...
            Dim tmpCuting() As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Commas are first turned into semicolons and only index 1 is kept. For "a,b;c" the
            ' split gives a, b, c, and the ID is b. A reply with no separator has no index 1 and
            ' gives an empty ID.
            Dim tmpDeviceID As String = If(tmpCuting.Length > 1, tmpCuting(1), String.Empty)

            'Data e Hora para utilizar nos eventos...
            tmpTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' DateTime.Now is read a second time, in a different resource format. tmpTimestamp
            ' goes into the report lines, the XML and the inventory, while tmpData goes only to
            ' PollPrinterStatus. Because there are two reads, the two values can fall on either
            ' side of a clock tick.
            tmpData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The first four variants use the same keys for the code and the device type.
            ' CollectSupplyLevels uses other keys.
            Dim tmpCode As String = ResourceStrings.GetString(82439336)
            Dim tmpDeviceType As String = ResourceStrings.GetString(82437233)

            'Coleta Numero de Paginas Impressas...
            '################################################
            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379703))
            ' The total is read first because later steps reuse it: it is passed twice to every
            ' PollPrinterStatus call and once to _deviceEvents.GetDeviceAlerts.
            tmpTotalPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365557))
            Dim tmpCounterA As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82363924))
            Dim tmpCounterB As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365965))
            ' The two readings are added as Integer, so 1200 and 300 give 1500. A sum above
            ' Integer.MaxValue raises OverflowException, which the SnmpException handler does not
            ' catch.
            Dim tmpCounterE As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82370410)) + QueryValueInt(ip, com, ver, ResourceStrings.GetString(82370463))
            Dim tmpCounterC As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366089))

            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379679))
            tmpStatus = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442432))
            Select Case tmpStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Every line has the same prefix: device name, device serial, timestamp and SNMP
            ' serial, joined by one separator resource. A label resource that differs per counter
            ' comes next, then the number, which & turns into text. A total of 1500 therefore ends
            ' the line with 1500. The order of the Add calls sets the order of the lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82436922) & tmpTotalPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437526) & tmpCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437538) & tmpCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380239) & tmpCounterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82396728) & tmpCounterE)

            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379655))
            ' Each call passes three resource keys that pick the supply, then a supply kind and a
            ' colour from _dh. This variant passes the total as both page-count arguments.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)

            'Coleta de Alerta do Sistema...
            Alertas = GetDeviceAlerts(ip, com, ver)

            ' There are two alert reads. The class's own GetDeviceAlerts takes only the connection
            ' values and fills Alertas. The _deviceEvents version also receives both serials, the
            ' device name and the total, and fills Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, tmpSerial, _deviceName, _deviceSerial, tmpTotalPrint)

            ' These writes run only after the report lines, the supply polls and both alert fields
            ' are complete. They are not guarded here, so any exception from them that is not an
            ' SnmpException leaves the method.
            WriteXMLData(ip, com, ver, tmpGroup, tmpAgent, tmpSerial, tmpTimestamp)

            'Grava Log via Layout Novo..
            SaveInventoryReport(_deviceName, _deviceSerial, tmpTimestamp, tmpGroup, tmpAgent, tmpSerial, tmpDeviceID, tmpModelName, String.Empty, tmpModelHex.Replace(","c, "#"c), tmpSerialHex.Replace(","c, "#"c), ip, tmpDeviceInfo.Replace(","c, "#"c), tmpCode, tmpDeviceType)

        Catch sex As SnmpException
            ' The SNMP message is appended to a resource prefix and traced. Nothing is rethrown,
            ' so the method returns normally after an SNMP failure.
            _logger.TraceLog(ResourceStrings.GetString(82359987), ResourceStrings.GetString(82379631) & sex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mono variant: it writes only the total line and polls two supplies, toner and drum, both
    ''' with Color_Black. Otherwise it follows the order of CollectCounterData3, and toner is again
    ''' not read.
    ''' </summary>
    Private Sub CollectMonoCounterData(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal toner As Boolean)

        Try
            'Inicializa Objetos do tipo ArrayList e String para seu uso
            _logger.TraceLog(ResourceStrings.GetString(82359967), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing before any query keeps the lines of an earlier device out of this run, as
            ' in the other variants.
            _reportLines.Clear()
            _detailLines.Clear()

            'Limpa dados do ARRAY
            _logger.TraceLog(ResourceStrings.GetString(82359967), ResourceStrings.GetString(82379712))

            '___Declaração de Constantes___'
            Dim tmpSerial As String
            Dim tmpTotalPrint As Integer
            Dim tmpStatus As String
            ' The group key is shared with every variant. The agent key matches this method's
            ' trace source.
            Dim tmpGroup As String = ResourceStrings.GetString(82364652)
            Dim tmpAgent As String = ResourceStrings.GetString(82359967)

            'Coleta Serial Number Via SNMP
            tmpSerial = QueryValueText(ip, com, ver, ResourceStrings.GetString(82390088))

            Dim tmpTimestamp As String
            Dim tmpData As String
            ' These identity reads match CollectCounterData3 key for key. Their results are used
            ' only by SaveInventoryReport.
            Dim tmpDeviceInfo As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82439233))
            Dim tmpModelName As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442456))
            Dim tmpModelHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tmpSerialHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Coleta IdDevice da Impressora...
            Dim tmpCuting() As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Same as in CollectCounterData3: an ID reply with no comma or semicolon gives an
            ' empty ID.
            Dim tmpDeviceID As String = If(tmpCuting.Length > 1, tmpCuting(1), String.Empty)

            'Data e Hora para utilizar nos eventos...
            tmpTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Separate clock read, as in CollectCounterData3. tmpData reaches only the two
            ' PollPrinterStatus calls.
            tmpData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim tmpCode As String = ResourceStrings.GetString(82439336)
            Dim tmpDeviceType As String = ResourceStrings.GetString(82437233)

            'Coleta Numero de Paginas Impressas...
            '################################################
            _logger.TraceLog(ResourceStrings.GetString(82359967), ResourceStrings.GetString(82379703))
            ' Only the total counter is read in this variant.
            tmpTotalPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82359967), ResourceStrings.GetString(82379679))
            ' The status read uses the same key and the same five compared values as the other
            ' variants.
            tmpStatus = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442432))
            Select Case tmpStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Same prefix and total label as the first line of the other variants.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82436922) & tmpTotalPrint)

            _logger.TraceLog(ResourceStrings.GetString(82359967), ResourceStrings.GetString(82379655))
            ' The toner call uses the same three keys as every other variant's black-toner call.
            ' The drum call uses the keys that CollectPageCountData also uses for its drum.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)

            'Coleta de Alerta do Sistema...
            Alertas = GetDeviceAlerts(ip, com, ver)

            ' Eventos gets the total counter, the only counter this variant reads.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, tmpSerial, _deviceName, _deviceSerial, tmpTotalPrint)

            ' Unguarded, as in CollectCounterData3, so a failure here that is not an SnmpException
            ' reaches the caller.
            WriteXMLData(ip, com, ver, tmpGroup, tmpAgent, tmpSerial, tmpTimestamp)

            'Grava Log via Layout Novo..
            SaveInventoryReport(_deviceName, _deviceSerial, tmpTimestamp, tmpGroup, tmpAgent, tmpSerial, tmpDeviceID, tmpModelName, String.Empty, tmpModelHex.Replace(","c, "#"c), tmpSerialHex.Replace(","c, "#"c), ip, tmpDeviceInfo.Replace(","c, "#"c), tmpCode, tmpDeviceType)

        Catch sex As SnmpException
            ' The handler only traces, so an SNMP failure ends the run with a partly filled
            ' _reportLines and no XML or inventory write.
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379631) & sex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes five counter lines: the total and four more counters. It polls the same two supplies
    ''' as CollectMonoCounterData, with the same keys, and has the same SnmpException-only handling.
    ''' </summary>
    Private Sub CollectPageCountData(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal toner As Boolean)

        Try
            'Inicializa Objetos do tipo ArrayList e String para seu uso
            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Same reset of the shared lists before any SNMP query.
            _reportLines.Clear()
            _detailLines.Clear()

            'Limpa dados do ARRAY
            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379712))

            '___Declaração de Constantes___'
            Dim tmpSerial As String
            Dim tmpTimestamp As String
            Dim tmpTotalPrint As Integer
            Dim tmpStatus As String
            ' Same group key. The agent key matches this method's trace calls.
            Dim tmpGroup As String = ResourceStrings.GetString(82364652)
            Dim tmpAgent As String = ResourceStrings.GetString(82359928)

            'Coleta Serial Number Via SNMP
            tmpSerial = QueryValueText(ip, com, ver, ResourceStrings.GetString(82390088))

            Dim tmpData As String
            ' Same identity reads as the other variants. Their results go only to
            ' SaveInventoryReport.
            Dim tmpDeviceInfo As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82439233))
            Dim tmpModelName As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442456))
            Dim tmpModelHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tmpSerialHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Coleta IdDevice da Impressora...
            Dim tmpCuting() As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A reply with no comma or semicolon gives an empty ID, as in the other variants.
            Dim tmpDeviceID As String = If(tmpCuting.Length > 1, tmpCuting(1), String.Empty)

            'Data e Hora para utilizar nos eventos...
            tmpTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' tmpData is formatted from its own DateTime.Now read and is passed only to
            ' PollPrinterStatus.
            tmpData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim tmpCode As String = ResourceStrings.GetString(82439336)
            Dim tmpDeviceType As String = ResourceStrings.GetString(82437233)

            'Coleta Numero de Paginas Impressas...
            '################################################
            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379703))
            ' The total is read with the same key as in every variant.
            tmpTotalPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365557))
            ' Counter A is read with a different key than in CollectCounterData3. Its line at the
            ' end still uses the same label resource.
            Dim tmpCounterA As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366386))
            Dim tmpCounterB As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365965))
            Dim tmpCounterC As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366089))
            ' Counter D is one reading here. CollectDataWithErrorLog builds its D line from two
            ' readings.
            Dim tmpCounterD As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379679))
            ' Same status key and the same five compared values as the other variants.
            tmpStatus = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442432))
            Select Case tmpStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Same line layout as in CollectCounterData3, built from this variant's own counter
            ' values.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82436922) & tmpTotalPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437526) & tmpCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437538) & tmpCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380239) & tmpCounterC)
            ' The fifth line uses the label resource that the D lines of CollectDataWithErrorLog
            ' and CollectSupplyLevels also use.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437485) & tmpCounterD)

            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379655))
            ' Two supply polls with the same keys as CollectMonoCounterData. The total is passed
            ' as both page-count arguments.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)

            'Coleta de Alerta do Sistema...
            Alertas = GetDeviceAlerts(ip, com, ver)

            ' _deviceEvents receives the same identity values and total as in the other variants.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, tmpSerial, _deviceName, _deviceSerial, tmpTotalPrint)

            ' Unguarded, so a failure here that is not an SnmpException reaches the caller.
            WriteXMLData(ip, com, ver, tmpGroup, tmpAgent, tmpSerial, tmpTimestamp)

            'Grava Log via Layout Novo..
            SaveInventoryReport(_deviceName, _deviceSerial, tmpTimestamp, tmpGroup, tmpAgent, tmpSerial, tmpDeviceID, tmpModelName, String.Empty, tmpModelHex.Replace(","c, "#"c), tmpSerialHex.Replace(","c, "#"c), ip, tmpDeviceInfo.Replace(","c, "#"c), tmpCode, tmpDeviceType)

        Catch sex As SnmpException
            ' Traces the SNMP message. The method then returns normally with whatever lines were
            ' already added.
            _logger.TraceLog(ResourceStrings.GetString(82359928), ResourceStrings.GetString(82379631) & sex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as CollectCounterData3, but counters after the total are converted with CInt. XML
    ''' and log writes are wrapped so that a save failure goes to the error log instead of the
    ''' caller.
    ''' </summary>
    Private Sub CollectDataWithErrorLog(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal toner As Boolean)

        ' The outer handler catches only SnmpException. The exceptions that CInt can raise below
        ' leave the method.
        Try
            'Inicializa Objetos do tipo ArrayList e String para seu uso
            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379739))
            ' Same DeviceHomolog value and the same list reset as in the other variants.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            'Limpa dados do ARRAY
            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379712))

            '___Declaração de Constantes___'
            Dim tmpSerial As String
            Dim tmpTotalPrint As Integer
            Dim tmpTimestamp As String
            ' Same group key as the other variants. The agent key matches this method's trace
            ' calls.
            Dim tmpGroup As String = ResourceStrings.GetString(82364652)
            Dim tmpAgent As String = ResourceStrings.GetString(82359896)

            'Coleta Serial Number Via SNMP
            tmpSerial = QueryValueText(ip, com, ver, ResourceStrings.GetString(82390088))

            Dim tmpStatus As String
            Dim tmpData As String
            ' Identity reads are the same as in the other variants and feed only
            ' SaveInventoryReport.
            Dim tmpDeviceInfo As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82439233))
            Dim tmpModelName As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442456))
            Dim tmpModelHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tmpSerialHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Coleta IdDevice da Impressora...
            Dim tmpCuting() As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Same index 1 rule as the other variants: no separator gives an empty ID.
            Dim tmpDeviceID As String = If(tmpCuting.Length > 1, tmpCuting(1), String.Empty)

            'Data e Hora para utilizar nos eventos...
            tmpTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' tmpData comes from a second clock read and goes only to PollPrinterStatus.
            tmpData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim tmpCode As String = ResourceStrings.GetString(82439336)
            Dim tmpDeviceType As String = ResourceStrings.GetString(82437233)

            'Coleta Numero de Paginas Impressas...
            '################################################
            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379703))
            ' QueryValueInt needs numeric text. "1500" gives 1500, and an empty or non-numeric
            ' reply gives 0. Fractional text is rounded to even, so "2.5" becomes 2.
            tmpTotalPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365557))
            ' CInt converts the text reply itself. "1500" gives 1500 and "2.5" gives 2, because
            ' CInt rounds halves to even. An empty or non-numeric reply throws
            ' InvalidCastException, and a value above Integer.MaxValue throws OverflowException.
            ' Either exception ends the method before any report line is added.
            Dim tmpCounterA As Integer = CInt(QueryValueText(ip, com, ver, ResourceStrings.GetString(82368459)))
            Dim tmpCounterB As Integer = CInt(QueryValueText(ip, com, ver, ResourceStrings.GetString(82365965)))
            Dim tmpCounterC As Integer = CInt(QueryValueText(ip, com, ver, ResourceStrings.GetString(82366089)))
            ' Two text replies are each converted with CInt and then added, so "700" and "50" give
            ' 750. The conversion rules above apply to each reply.
            Dim tmpCounterD As Integer = CInt(QueryValueText(ip, com, ver, ResourceStrings.GetString(82370045))) + CInt(QueryValueText(ip, com, ver, ResourceStrings.GetString(82369992)))

            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379679))
            ' Same status key and the same five compared values as the other variants.
            tmpStatus = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442432))
            Select Case tmpStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The five lines use the same prefix and labels as CollectPageCountData, but carry
            ' this variant's readings.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82436922) & tmpTotalPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437526) & tmpCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437538) & tmpCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380239) & tmpCounterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437485) & tmpCounterD)

            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379655))
            ' The four supply polls use the same keys, supply kinds and colours as
            ' CollectCounterData3, with the total passed twice.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpTotalPrint, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)

            'Coleta de Alerta do Sistema...
            Alertas = GetDeviceAlerts(ip, com, ver)

            ' Both alert fields are set before the guarded writes, so they hold values even if a
            ' write then fails.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, tmpSerial, _deviceName, _deviceSerial, tmpTotalPrint)

            ' Both writes share one Try. If WriteXMLData throws, SaveInventoryReport is skipped
            ' for this device.
            Try
                WriteXMLData(ip, com, ver, tmpGroup, tmpAgent, tmpSerial, tmpTimestamp)

                'Grava Log via Layout Novo..
                SaveInventoryReport(_deviceName, _deviceSerial, tmpTimestamp, tmpGroup, tmpAgent, tmpSerial, tmpDeviceID, tmpModelName, String.Empty, tmpModelHex.Replace(","c, "#"c), tmpSerialHex.Replace(","c, "#"c), ip, tmpDeviceInfo.Replace(","c, "#"c), tmpCode, tmpDeviceType)
            Catch ex As Exception
                ' Four entries are added: the same resource line first and last, around two lines
                ' that each carry their own timestamp. The second of those lines also carries
                ' ex.Message. After the handler the method returns normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all four entries are in _errorLog.
                GravaLogError()
            End Try

        Catch sex As SnmpException
            ' Only SNMP failures reach this trace. Failures from CInt and from the writes are
            ' handled elsewhere or leave the method.
            _logger.TraceLog(ResourceStrings.GetString(82359896), ResourceStrings.GetString(82379631) & sex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The widest variant. It reads three page counts and several counters, computes three
    ''' differences and writes thirteen report lines. It polls twelve supplies and passes
    ''' tmpSecondPrint, not the total, as the second page-count argument. It also uses its own code
    ''' and device-type keys.
    ''' </summary>
    Private Sub CollectSupplyLevels(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal toner As Boolean)

        Try
            'Inicializa Objetos do tipo ArrayList e String para seu uso
            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379739))
            ' Same DeviceHomolog value and the same shared-list reset as in the other variants.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            'Limpa dados do ARRAY
            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379712))

            '___Declaração de Constantes___'
            Dim tmpSerial As String
            Dim tmpTimestamp As String
            Dim tmpTotalPrint As Integer
            ' Same group key. The agent key matches this method's trace calls.
            Dim tmpGroup As String = ResourceStrings.GetString(82364652)
            Dim tmpAgent As String = ResourceStrings.GetString(82359877)

            'Coleta Serial Number Via SNMP
            tmpSerial = QueryValueText(ip, com, ver, ResourceStrings.GetString(82390088))

            ' These are declared ahead and given values in the counter block. Each one is assigned
            ' before its first use.
            Dim tmpSecondPrint As Integer
            Dim tmpData As String
            Dim tmpStatus As String
            Dim tmpThirdPrint As Integer
            Dim tmpCounterC As Integer
            Dim tmpCounterF As Integer
            Dim tmpCounterG As Integer
            ' Same identity reads as the other variants. They feed only SaveInventoryReport.
            Dim tmpDeviceInfo As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82439233))
            Dim tmpModelName As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442456))
            Dim tmpModelHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tmpSerialHex As String = HexToString(QueryValueText(ip, com, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Coleta IdDevice da Impressora...
            Dim tmpCuting() As String = QueryValueText(ip, com, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Same rule: an ID reply with no comma or semicolon gives an empty ID.
            Dim tmpDeviceID As String = If(tmpCuting.Length > 1, tmpCuting(1), String.Empty)

            'Data e Hora para utilizar nos eventos...
            tmpTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            tmpData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Unlike the other four variants, tmpCode and tmpDeviceType come from different
            ' resource keys here.
            Dim tmpCode As String = ResourceStrings.GetString(82443000)
            Dim tmpDeviceType As String = ResourceStrings.GetString(82439333)

            'Coleta Numero de Paginas Impressas...
            '################################################
            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379703))
            ' The total, third and second counts are read in that order. The report lines list the
            ' second count before the third.
            tmpTotalPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365557))
            tmpThirdPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365784))
            tmpSecondPrint = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365748))
            ' B and A are each the sum of two readings, so 800 and 200 give 1000. As Integer sums,
            ' they raise OverflowException beyond Integer.MaxValue.
            Dim tmpCounterB As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365965)) + QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366438))
            Dim tmpCounterA As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82363674)) + QueryValueInt(ip, com, ver, ResourceStrings.GetString(82364150))
            tmpCounterC = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366089))
            tmpCounterF = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366001))
            tmpCounterG = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366053))
            Dim tmpCounterH As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82439498))
            ' Each difference subtracts one counter from one count: total minus C, third minus G,
            ' second minus F. A total of 5000 with C at 1200 gives 3800. If the counter is larger,
            ' the result is negative and is written as is.
            Dim tmpDiffTotal As Integer = tmpTotalPrint - tmpCounterC
            Dim tmpDiffThird As Integer = tmpThirdPrint - tmpCounterG
            Dim tmpDiffSecond As Integer = tmpSecondPrint - tmpCounterF
            ' D is the sum of two further readings and is written as the last report line.
            Dim tmpCounterD As Integer = QueryValueInt(ip, com, ver, ResourceStrings.GetString(82365696)) + QueryValueInt(ip, com, ver, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379679))
            ' Same status key and the same five compared values as the other variants.
            tmpStatus = QueryValueText(ip, com, ver, ResourceStrings.GetString(82442432))
            Select Case tmpStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The thirteen lines run in this order: total, second, third, B, A, C, F, G, H, the
            ' three differences (total, third, second), and D. All share the same prefix.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82436922) & tmpTotalPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82443870) & tmpSecondPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82443894) & tmpThirdPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437538) & tmpCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437526) & tmpCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380239) & tmpCounterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380196) & tmpCounterF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380222) & tmpCounterG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82381431) & tmpCounterH)
            ' The difference lines use their own label resources, which differ from those of the
            ' counters they are computed from.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82379870) & tmpDiffTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380173) & tmpDiffThird)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82380147) & tmpDiffSecond)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpTimestamp & ResourceStrings.GetString(82438990) & tmpSerial & ResourceStrings.GetString(82437485) & tmpCounterD)

            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379655))
            ' Each poll gets the total and tmpSecondPrint. The twelve calls cover toner in four
            ' colours, drum in four colours, fuser, waste toner, and the two _dh members below.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            ' These two _dh members are passed through CStr, unlike the other supply kinds, which
            ' are passed as they are.
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)
            PollPrinterStatus(ip, com, ver, tmpData, tmpTotalPrint, tmpSecondPrint, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, tmpAgent, tmpGroup, _deviceSerial, tmpSerial)

            'Coleta de Alerta do Sistema...
            Alertas = GetDeviceAlerts(ip, com, ver)

            ' Eventos gets the total, not tmpSecondPrint.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, tmpSerial, _deviceName, _deviceSerial, tmpTotalPrint)

            ' One Try covers both writes, as in CollectDataWithErrorLog, so an XML failure also
            ' skips the inventory write.
            Try
                WriteXMLData(ip, com, ver, tmpGroup, tmpAgent, tmpSerial, tmpTimestamp)

                'Grava Log via Layout Novo..
                SaveInventoryReport(_deviceName, _deviceSerial, tmpTimestamp, tmpGroup, tmpAgent, tmpSerial, tmpDeviceID, tmpModelName, String.Empty, tmpModelHex.Replace(","c, "#"c), tmpSerialHex.Replace(","c, "#"c), ip, tmpDeviceInfo.Replace(","c, "#"c), tmpCode, tmpDeviceType)
            Catch ex As Exception
                ' Same four-entry error block as in CollectDataWithErrorLog, each entry stamped
                ' with its own clock read.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs after the four entries are added. The method then continues
                ' past the inner handler and returns normally.
                GravaLogError()
            End Try

        Catch sex As SnmpException
            ' Only SNMP failures are traced here. An overflow in the sums above is not caught by
            ' this handler.
            _logger.TraceLog(ResourceStrings.GetString(82359877), ResourceStrings.GetString(82379631) & sex.Message)
        End Try
    End Sub

End Class
