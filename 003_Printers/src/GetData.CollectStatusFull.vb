' Collects one printer's status over SNMP and turns it into report output, in four variants that
' differ only in which counters and supplies they read. Each variant resets the shared
' _reportLines and _detailLines, reads identification text, tray data and counters through
' QueryValueText and QueryValueInt, and appends one report line per counter. It then calls
' PollPrinterStatus once per consumable and fetches alerts through two sources. It finishes with
' WriteXMLData and SaveInventoryReport. An SnmpException anywhere in a variant ends that variant
' with a trace entry, and the rest of that device's output is not produced.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads seven counters, four toner levels, four drums and four further parts. Each part is
    ''' polled with the raw color counter, so this variant does no counter adjustment. IsNetSnmp is
    ''' accepted but not read in the body.
    ''' </summary>
    Private Sub CollectStatusFull(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal IsNetSnmp As Boolean)
        Try
            ' The first TraceLog argument is the same resource as item below, so every trace entry
            ' from this method carries that tag.
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379739))
            ' All four variants assign the same value to DeviceHomolog before any SNMP query, so
            ' it is set even when a later query throws.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are class fields shared by the variants, so clearing them first means
            ' this run's lines are not mixed with a previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379712))
            Dim serie As String
            ' grupo is the same resource in every variant, while item differs per variant. Both go
            ' to every PollPrinterStatus call, WriteXMLData and SaveInventoryReport.
            Dim grupo As String = ResourceStrings.GetString(82364652)
            Dim item As String = ResourceStrings.GetString(82361858)
            ' serie comes from the device itself, while _deviceSerial is a class field. Every
            ' report line and poll carries both values.
            serie = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim contadorTotal, contadorCor As Integer
            Dim dataatual, hoje, status As String
            ' descricaoEquip and infoEquip are only passed on to SaveInventoryReport. Commas are
            ' replaced in descricaoEquip there, but infoEquip is passed unchanged.
            Dim descricaoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim infoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            ' The reply has a resource substring removed before HexToString converts it. Its
            ' commas become '#' only at the SaveInventoryReport call, so the saved value holds no
            ' commas.
            Dim textoHex1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoHex2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            'Leitura de bandeja e extensoes do equipamento
            Dim printerTray() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Commas become semicolons so either separator splits the reply. For example, "a,b;c"
            ' gives a, b and c, and Bandeja is b. A reply with no separator yields a one-element
            ' array, and Bandeja is then empty.
            Dim Bandeja As String = If(printerTray.Length > 1, printerTray(1), String.Empty)
            ' hoje uses the same format resource as the timestamps in the error log below. It
            ' stamps the report lines, WriteXMLData and SaveInventoryReport.
            hoje = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' dataatual uses a different format and is passed only to PollPrinterStatus.
            dataatual = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' parametro1 comes from one resource in the Full and WithAdjust variants and another
            ' in Basic and Minimal. parametro2 is the same in all four.
            Dim parametro1 As String = ResourceStrings.GetString(82443000)
            Dim parametro2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379703))
            'Declaração das variaveis de leitura
            contadorTotal = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            ' As in the other variants, a failed read is left to QueryValueInt.
            Dim contadorPb As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365784))
            ' contadorCor is the second counter argument of every PollPrinterStatus call here,
            ' including parts read with Color_Na.
            contadorCor = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365748))
            ' These three second-set counters are only written to the report, never added into the
            ' first set in this variant.
            Dim contadorPb2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366053))
            Dim contadorCor2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366001))
            Dim contadorTotal2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366089))
            ' Two separate reads are summed, for example 1200 and 300 give 1500. Integer addition
            ' is overflow-checked under default project settings, and an OverflowException is not
            ' caught by this method's SnmpException handler.
            Dim contadorSoma As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365696)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82366175))
            'leitura do status do equipamento
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379679))
            ' status is compared against five resource values just below, but no other line in
            ' this method reads it.
            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            'Verificação das situações
            If status = ResourceStrings.GetString(82437027) OrElse status = ResourceStrings.GetString(82437019) OrElse status = ResourceStrings.GetString(82437011) OrElse status = ResourceStrings.GetString(82437003) OrElse status = ResourceStrings.GetString(82436995) Then
            End If
            ' Every report line has the same shape: device name, field serial, hoje and the
            ' device's serial, joined by one separator resource, followed by a per-counter label
            ' resource and the value. For example, a total of 48210 ends the line with the label
            ' and "48210".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82436922) & CStr(contadorTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82443894) & CStr(contadorPb))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82443870) & CStr(contadorCor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380222) & CStr(contadorPb2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380196) & CStr(contadorCor2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380239) & CStr(contadorTotal2))
            ' The summed counter gets its own label. It is the seventh and last line, after the
            ' six single-read counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437485) & CStr(contadorSoma))
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379655))
            ' Each call passes three per-supply resource keys, a supply kind and a color from _dh,
            ' plus the shared counters and identifiers. The supply kind and color, not the keys,
            ' set which part a call reports.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, item, grupo, _deviceSerial, serie)
            ' The four drum calls reuse contadorTotal and contadorCor, the same counters passed
            ' for the toners.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, item, grupo, _deviceSerial, serie)
            ' Parts with no single toner color are passed _dh.Color_Na.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            ' These two supply kinds go through CStr, unlike the _dh members passed directly in
            ' the calls above.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, item, grupo, _deviceSerial, serie)
            ' Alertas comes from this class's own GetDeviceAlerts, Eventos from _deviceEvents,
            ' which is also handed serie, both names and contadorTotal.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serie, _deviceName, _deviceSerial, contadorTotal)
            ' The nested handler keeps a failure in WriteXMLData or SaveInventoryReport from
            ' reaching the outer SnmpException handler. It catches every exception type, so
            ' neither call's failure leaves this method.
            Try
                'Cria arquivo e grava o conteudo recebido do SNMP
                WriteXMLData(ip, community, version, grupo, item, serie, hoje)
                ' Commas in textoHex1, textoHex2 and descricaoEquip become '#'. Bandeja is passed
                ' as read, and an empty string fills the ninth argument.
                SaveInventoryReport(_deviceName, _deviceSerial, hoje, grupo, item, serie, Bandeja, infoEquip, String.Empty, textoHex1.Replace(","c, "#"c), textoHex2.Replace(","c, "#"c), ip, descricaoEquip.Replace(","c, "#"c), parametro1, parametro2)
            Catch ex As Exception
                ' The error record is four entries: a delimiter, two lines prefixed with a
                ' timestamp in hoje's format (the second holding ex.Message), and the same
                ' delimiter again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only after all four entries are added, so it sees the
                ' complete record.
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is caught here, and it is traced with its message under this
            ' variant's tag. Any other exception from the queries or report building propagates to
            ' the caller.
            _logger.TraceLog(ResourceStrings.GetString(82361858), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This variant writes five counter lines and polls four supplies.
    ''' </summary>
    Private Sub CollectStatusBasic(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal IsNetSnmp As Boolean)
        ' Compared with the Full variant, this one reads two partial counters instead of the black
        ' and color pairs. It passes contadorTotal for both counter arguments of
        ' PollPrinterStatus.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379712))
            Dim serie As String
            Dim contadorTotal As Integer
            Dim hoje As String
            Dim grupo As String = ResourceStrings.GetString(82364652)
            ' item, and so the trace tag, are the same resource, which differs from the other
            ' three variants.
            Dim item As String = ResourceStrings.GetString(82362350)
            serie = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim status, dataatual As String
            Dim descricaoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim infoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim textoHex1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoHex2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            'Leitura de bandeja e extensoes do equipamento
            Dim printerTray() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' The same separator rule applies here: without a comma or semicolon in the reply,
            ' Bandeja is empty.
            Dim Bandeja As String = If(printerTray.Length > 1, printerTray(1), String.Empty)
            hoje = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataatual = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' This parametro1 resource is shared with CollectStatusMinimal, not with the Full
            ' variant.
            Dim parametro1 As String = ResourceStrings.GetString(82439336)
            Dim parametro2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379703))
            'Declaração das variaveis de leitura
            contadorTotal = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            ' The two partial counters use keys that differ from the Full variant's black and
            ' color keys, and they get their own labels in the report.
            Dim contadorParcial1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82363674))
            Dim contadorParcial2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365965))
            Dim contadorTotal2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366089))
            ' The sum uses the same two keys as the Full variant, so both report the same summed
            ' quantity, for example 900 and 100 giving 1000.
            Dim contadorSoma As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365696)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82366175))
            'leitura do status do equipamento
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379679))
            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            'Verificação das situações
            If status = ResourceStrings.GetString(82437027) OrElse status = ResourceStrings.GetString(82437019) OrElse status = ResourceStrings.GetString(82437011) OrElse status = ResourceStrings.GetString(82437003) OrElse status = ResourceStrings.GetString(82436995) Then
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82436922) & CStr(contadorTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437526) & CStr(contadorParcial1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437538) & CStr(contadorParcial2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380239) & CStr(contadorTotal2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437485) & CStr(contadorSoma))
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379655))
            ' With no color counter read here, contadorTotal fills both counter arguments of every
            ' poll.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            ' This call reuses the key triple the Full variant uses for cyan toner, but it reports
            ' a black drum because the supply kind and color arguments differ.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            ' Transfer_Roller appears only in this variant.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serie, _deviceName, _deviceSerial, contadorTotal)
            ' As in the Full variant, failures of the two output calls are logged to _errorLog and
            ' do not stop the method.
            Try
                'Cria arquivo e grava o conteudo recebido do SNMP
                WriteXMLData(ip, community, version, grupo, item, serie, hoje)
                SaveInventoryReport(_deviceName, _deviceSerial, hoje, grupo, item, serie, Bandeja, infoEquip, String.Empty, textoHex1.Replace(","c, "#"c), textoHex2.Replace(","c, "#"c), ip, descricaoEquip.Replace(","c, "#"c), parametro1, parametro2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is handled, with the same trace message resource as the other
            ' variants.
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Full variant's counters and, for one device name, adds the second set into the
    ''' first before reporting and polling. Its summed counter uses a different pair of keys.
    ''' IsNetSnmp is not read.
    ''' </summary>
    Private Sub CollectStatusWithAdjust(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal IsNetSnmp As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379712))
            Dim serie As String
            Dim contadorTotal, contadorCor As Integer
            Dim grupo As String = ResourceStrings.GetString(82364652)
            Dim item As String = ResourceStrings.GetString(82362315)
            serie = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim dataatual, hoje, status As String
            ' These four are assigned only further down. The adjustment below needs them as
            ' variables because it reassigns contadorPb.
            Dim contadorPb, contadorPb2, contadorCor2, contadorTotal2 As Integer
            Dim descricaoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim infoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim textoHex1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoHex2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            'Leitura de bandeja e extensoes do equipamento
            Dim printerTray() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' As in the other variants, Bandeja is the second field of the split reply, or empty
            ' without a separator.
            Dim Bandeja As String = If(printerTray.Length > 1, printerTray(1), String.Empty)
            hoje = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataatual = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim parametro1 As String = ResourceStrings.GetString(82443000)
            Dim parametro2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379703))
            'Declaração das variaveis de leitura
            contadorTotal = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            contadorPb = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365784))
            contadorCor = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365748))
            contadorPb2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366053))
            contadorCor2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366001))
            contadorTotal2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366089))
            ' The summed counter reads a key pair distinct from the Full and Basic variants,
            ' though it is written under the same label.
            Dim contadorSoma As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370160)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82370124))
            'leitura do status do equipamento
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379679))
            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            'Verificação das situações
            If status = ResourceStrings.GetString(82437027) OrElse status = ResourceStrings.GetString(82437019) OrElse status = ResourceStrings.GetString(82437011) OrElse status = ResourceStrings.GetString(82437003) OrElse status = ResourceStrings.GetString(82436995) Then
            End If
            ' The stored name's letter case is removed by ToUpper before an exact ordinal Equals.
            ' A Nothing _deviceName would throw NullReferenceException, which the SnmpException
            ' handler does not catch.
            Dim ajustaContadores As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            If ajustaContadores Then
                ' When the name matches, each first-set counter absorbs its second-set partner.
                ' For example, contadorTotal 10000 and contadorTotal2 2500 give 12500.
                contadorTotal = contadorTotal + contadorTotal2
                contadorCor = contadorCor + contadorCor2
                contadorPb = contadorPb + contadorPb2
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82436922) & CStr(contadorTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82443894) & CStr(contadorPb))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82443870) & CStr(contadorCor))
            ' The second-set lines still carry their unadjusted values, so after an adjustment the
            ' first and sixth lines both include contadorTotal2.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380222) & CStr(contadorPb2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380196) & CStr(contadorCor2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380239) & CStr(contadorTotal2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437485) & CStr(contadorSoma))
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379655))
            ' The polls receive the adjusted contadorTotal and contadorCor whenever
            ' ajustaContadores was True.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, item, grupo, _deviceSerial, serie)
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorCor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, item, grupo, _deviceSerial, serie)
            Alertas = GetDeviceAlerts(ip, community, version)
            ' _deviceEvents also receives the adjusted contadorTotal.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serie, _deviceName, _deviceSerial, contadorTotal)
            Try
                'Cria arquivo e grava o conteudo recebido do SNMP
                WriteXMLData(ip, community, version, grupo, item, serie, hoje)
                SaveInventoryReport(_deviceName, _deviceSerial, hoje, grupo, item, serie, Bandeja, infoEquip, String.Empty, textoHex1.Replace(","c, "#"c), textoHex2.Replace(","c, "#"c), ip, descricaoEquip.Replace(","c, "#"c), parametro1, parametro2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82362315), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The smallest variant reads a total, two partials, a three-read sum and a second total, and
    ''' polls two supplies. Its output calls are not wrapped in their own handler. IsNetSnmp is not
    ''' read.
    ''' </summary>
    Private Sub CollectStatusMinimal(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal IsNetSnmp As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379712))
            Dim serie, hoje As String
            Dim contadorTotal As Integer
            Dim status As String
            Dim grupo As String = ResourceStrings.GetString(82364652)
            Dim item As String = ResourceStrings.GetString(82362295)
            serie = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim dataatual As String
            Dim descricaoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim infoEquip As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim textoHex1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoHex2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            'Leitura de bandeja e extensoes do equipamento
            Dim printerTray() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Bandeja is the second field, or empty when the reply holds no comma or semicolon.
            Dim Bandeja As String = If(printerTray.Length > 1, printerTray(1), String.Empty)
            hoje = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataatual = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim parametro1 As String = ResourceStrings.GetString(82439336)
            Dim parametro2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379703))
            'Declaração das variaveis de leitura
            contadorTotal = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            ' The first partial counter uses a key different from the Basic variant's, while the
            ' second partial and contadorTotal2 keys match it.
            Dim contadorParcial1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366386))
            Dim contadorParcial2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365965))
            ' Three reads are summed, for example 700, 200 and 50 give 950. Any one read's value
            ' shifts the total, and the sum is overflow-checked under default settings.
            Dim contadorSoma As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82369499)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82369449)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82367862))
            ' contadorTotal2 is read after the sum here, unlike the other variants. It still goes
            ' on the fourth report line, before the sum's line.
            Dim contadorTotal2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366089))
            'leitura do status do equipamento
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379679))
            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            'Verificação das situações
            If status = ResourceStrings.GetString(82437027) OrElse status = ResourceStrings.GetString(82437019) OrElse status = ResourceStrings.GetString(82437011) OrElse status = ResourceStrings.GetString(82437003) OrElse status = ResourceStrings.GetString(82436995) Then
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82436922) & CStr(contadorTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437526) & CStr(contadorParcial1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82437538) & CStr(contadorParcial2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82380239) & CStr(contadorTotal2))
            ' The sum is written under a label resource used by no other variant.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hoje & ResourceStrings.GetString(82438990) & serie & ResourceStrings.GetString(82396728) & CStr(contadorSoma))
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379655))
            ' Only black toner and black drum are polled, both with contadorTotal for both counter
            ' arguments.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            ' The drum call reuses the key triple the Full variant uses for the cyan drum.
            PollPrinterStatus(ip, community, version, dataatual, contadorTotal, contadorTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, item, grupo, _deviceSerial, serie)
            Alertas = GetDeviceAlerts(ip, community, version)
            ' _deviceEvents receives contadorTotal, since this variant has no adjusted total.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serie, _deviceName, _deviceSerial, contadorTotal)
            'Cria arquivo e grava o conteudo recebido do SNMP
            WriteXMLData(ip, community, version, grupo, item, serie, hoje)
            ' Without a nested handler, an SnmpException from WriteXMLData or SaveInventoryReport
            ' reaches the catch below. Any other exception leaves the method with no _errorLog
            ' entry or GravaLogError call.
            SaveInventoryReport(_deviceName, _deviceSerial, hoje, grupo, item, serie, Bandeja, infoEquip, String.Empty, textoHex1.Replace(","c, "#"c), textoHex2.Replace(","c, "#"c), ip, descricaoEquip.Replace(","c, "#"c), parametro1, parametro2)
        Catch ex As SnmpException
            ' The trace uses this variant's tag and the same message resource as the other three.
            _logger.TraceLog(ResourceStrings.GetString(82362295), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub
End Class
