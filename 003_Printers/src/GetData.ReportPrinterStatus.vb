' Polls one printer over SNMP through the shared QueryValueText and QueryValueInt helpers and
' turns the replies into report lines, consumable status records, alerts and an inventory record.
' Three variants share one layout: ReportPrinterStatus reads a smaller set of counters and two
' consumables, while ReportPrinterStatusExtended and ReportPrinterStatusBasic read six counters
' and twelve consumables. Each variant first resets the class-level _reportLines and _detailLines,
' then reads identity fields, then counters, then adds the optional extra counts, and only then
' builds output. That way every output carries the final counter values. Storage runs last, inside
' its own Try, so a storage failure is logged to _errorLog without losing the SNMP results, while
' an SnmpException ends the whole variant.
Imports System.Management
Imports System.Text
Imports SnmpSharpNet


Partial Public Class GetData

    ''' <summary>
    ''' Single-counter variant: the counters are read as one black count plus print, copy, extra and
    ''' scan counts, and only black consumables are polled. The homolog argument does not affect the
    ''' flow below; DeviceHomolog is always set from a fixed resource string.
    ''' </summary>
    Private Sub ReportPrinterStatus(ByVal sDeviceIP As String, ByVal sCommunity As String, ByVal sDeviceUnique As String, ByVal homolog As Boolean)
        Try
            ' Every trace call in this method uses the same first resource string, which is also
            ' the value given to Modelo, and a second resource string that marks the step reached.
            ' The same step strings are used in the other two variants.
            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379739))

            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists belong to the class and are shared across calls, so they are cleared
            ' before anything is added. Without this, lines from the device polled before would be
            ' mixed into this device's report.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379712))

            Dim Identificador As String
            Dim CounterBlack As Integer
            Dim DataVerificacao As String
            Dim TotalScan As Integer
            Dim Status As String
            ' Marca and Modelo are fixed resource strings rather than values read from the device,
            ' so every printer handled by this method reports the same brand and model text.
            Dim Marca As String = ResourceStrings.GetString(82364652)
            Dim Modelo As String = ResourceStrings.GetString(82358943)
            ' Identificador is read first because it is written into every report line, every
            ' PollPrinterStatus call, the event query and the inventory record.
            Identificador = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82390088))
            Dim Horario As String
            Dim CounterBlackExtra As Integer
            Dim Tipo As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82439233))
            Dim Firmware As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442456))
            ' A fixed resource substring is stripped from the raw reply before HexToString
            ' converts it, and Contato below gets the same treatment. If the reply does not
            ' contain that substring, Replace leaves it unchanged and HexToString receives the
            ' whole reply.
            Dim Localizacao As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Contato As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons first, so the reply splits on either separator.
            ' Fornecedor is the second field. A reply with no separator leaves only texto(0), and
            ' Fornecedor is then empty.
            Dim texto() As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Fornecedor As String = If(texto.Length > 1, texto(1), String.Empty)

            ' DataVerificacao stamps every report line, the XML data and the inventory record, so
            ' they share one date. Horario is formatted from a separate DateTime.Now call and goes
            ' only to PollPrinterStatus.
            DataVerificacao = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Horario = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Classificacao here comes from a different resource string than in the two
            ' colour-capable variants below. Homologacao uses the same resource string in all
            ' three.
            Dim Classificacao As String = ResourceStrings.GetString(82439336)
            Dim Homologacao As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379703))

            ' Each counter is a separate QueryValueInt round trip to the device. An SnmpException
            ' from any of them skips everything that follows, down to the outer Catch.
            CounterBlack = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365557))
            Dim CounterPrintBlack As Integer = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366386))
            Dim CounterCopyBlack As Integer = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365965))
            ' In this variant the extra black count is read with the same resource key that the
            ' other two variants use for their extra total count.
            CounterBlackExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366053))
            ' TotalScan is the sum of four separate scan queries. For example, replies of 120, 30,
            ' 0 and 5 give 155. That sum is then written as a single report line.
            TotalScan = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82367862))
            TotalScan = TotalScan + QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82369499))
            TotalScan = TotalScan + QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82369449))
            TotalScan = TotalScan + QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82369037))

            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379679))

            ' Status is read after the counters, so a device that fails here has already answered
            ' all the counter queries above.
            Status = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442432))

            ' The device name is upper-cased before the comparison, so the lower or mixed casing
            ' of _deviceName does not change the outcome; only an exact match with the resource
            ' string turns on the extra summing.
            Dim somaExtra As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            If somaExtra Then
                ' When the name matches, the extra count is folded into the main count. For
                ' example, CounterBlack 1000 and CounterBlackExtra 250 give 1250. The first report
                ' line, both PollPrinterStatus calls and the event query then all see 1250.
                CounterBlack = CounterBlack + CounterBlackExtra
            End If

            ' Each report line joins device name, serial, date and Identificador with the same
            ' resource string between them, then appends a second resource string that labels the
            ' counter and the counter value. The five lines here differ only in that label and
            ' value.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82436922) & CounterBlack)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82437526) & CounterPrintBlack)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82437538) & CounterCopyBlack)

            ' The extra count is reported as read from the device, even when it has already been
            ' added into CounterBlack. With the numbers above, this line shows 250 while the first
            ' line shows 1250.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380239) & CounterBlackExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82437485) & TotalScan)

            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379655))

            ' This variant passes CounterBlack in both counter positions of PollPrinterStatus,
            ' because it keeps no separate colour count. Each call names one consumable with three
            ' resource keys, plus a consumable type and colour from _dh.
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterBlack, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterBlack, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)

            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents helper. The helper also receives device identity and the CounterBlack
            ' value after any extra summing.
            Alertas = GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique)
            Eventos = _deviceEvents.GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique, Identificador, _deviceName, _deviceSerial, CounterBlack)

            ' Storage failures are handled apart from SNMP failures. An exception from
            ' WriteXMLData or SaveInventoryReport is written to _errorLog and flushed by
            ' GravaLogError, and the report lines built above are kept. SaveInventoryReport runs
            ' only if WriteXMLData returned without throwing.
            Try
                WriteXMLData(sDeviceIP, sCommunity, sDeviceUnique, Marca, Modelo, Identificador, DataVerificacao)
                ' Commas in Localizacao, Contato and Tipo are replaced with '#' before saving, so
                ' none of these free-text values carries a comma into the inventory record.
                ' Firmware and Fornecedor are passed without that replacement.
                SaveInventoryReport(_deviceName, _deviceSerial, DataVerificacao, Marca, Modelo, Identificador, Fornecedor, Firmware, String.Empty, Localizacao.Replace(","c, "#"c), Contato.Replace(","c, "#"c), sDeviceIP, Tipo.Replace(","c, "#"c), Classificacao, Homologacao)
            Catch ex As Exception
                ' The error entry is four lines: the same resource string opens and closes it, and
                ' the two middle lines start with a timestamp in the DataVerificacao format. The
                ' last of these lines also carries the exception message.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after the entry is added, so each storage failure
                ' is written out at once rather than at the end of a batch.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is caught here; other exception types leave the method. Any
            ' report lines already added before the failure stay in _reportLines, because the
            ' lists are cleared only at the start of the next call.
            _logger.TraceLog(ResourceStrings.GetString(82358943), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Colour variant: reads black, total and colour counters with their extra counts, plus two
    ''' scan counts, and polls four toners, four drums, the fuser, waste toner and two further
    ''' parts. Apart from its trace and Modelo resource string, its body matches
    ''' ReportPrinterStatusBasic.
    ''' </summary>
    Private Sub ReportPrinterStatusExtended(ByVal sDeviceIP As String, ByVal sCommunity As String, ByVal sDeviceUnique As String, ByVal homolog As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379739))

            ' As in the first variant, DeviceHomolog and both shared lists are reset before any
            ' query, so a failing device never reports leftovers from the previous one.
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379712))

            Dim Identificador As String
            Dim CounterBlack, CounterColor As Integer
            Dim Marca As String = ResourceStrings.GetString(82364652)
            ' Modelo is the same resource string used as this method's trace tag, so the model
            ' text and the log tag always agree for this variant.
            Dim Modelo As String = ResourceStrings.GetString(82358907)
            Identificador = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82390088))
            Dim Horario, DataVerificacao, Status As String
            Dim CounterTotal, CounterTotalExtra, CounterColorExtra, CounterBlackExtra As Integer
            Dim Tipo As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82439233))
            Dim Firmware As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442456))
            Dim Localizacao As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Contato As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim texto() As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Fornecedor As String = If(texto.Length > 1, texto(1), String.Empty)

            DataVerificacao = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Horario = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This resource string for Classificacao is shared with ReportPrinterStatusBasic and
            ' differs from the one used in ReportPrinterStatus.
            Dim Classificacao As String = ResourceStrings.GetString(82443000)
            Dim Homologacao As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379703))

            ' Six counters are read, each with its own key. CounterBlackExtra uses a different key
            ' here than in ReportPrinterStatus, and the key used there for black extra is the one
            ' used here for CounterTotalExtra.
            CounterBlack = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365557))
            CounterTotal = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365784))
            CounterColor = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365748))
            CounterTotalExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366053))
            CounterColorExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366001))
            CounterBlackExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366089))
            ' Only two scan queries are summed in this variant, in one expression. For example, 40
            ' and 12 give TotalScan 52.
            Dim TotalScan As Integer = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82370160)) + QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82370124))

            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379679))

            Status = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442432))

            ' When the name matches, all three main counters take their extras at once. For
            ' example, black 800 plus 100, colour 300 plus 50 and total 1100 plus 150 become 900,
            ' 350 and 1250.
            Dim somaExtra As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            If somaExtra Then
                CounterBlack = CounterBlack + CounterBlackExtra
                CounterColor = CounterColor + CounterColorExtra
                CounterTotal = CounterTotal + CounterTotalExtra
            End If

            ' Seven report lines follow in a fixed order: black, total and colour after summing,
            ' then the three raw extras, then TotalScan. Each counter is tagged by its own label
            ' resource string.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82436922) & CounterBlack)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82443894) & CounterTotal)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82443870) & CounterColor)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380222) & CounterTotalExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380196) & CounterColorExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380239) & CounterBlackExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82437485) & TotalScan)

            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379655))

            ' Unlike the single-counter variant, the real CounterColor is passed in the second
            ' counter position, so each consumable record sees both the black and colour totals
            ' after summing.
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, Modelo, Marca, _deviceSerial, Identificador)
            ' The fuser and the three calls after it use _dh.Color_Na as their colour, because
            ' these parts are not tied to one toner colour.
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            ' These two _dh members are wrapped in CStr, so they are not string-typed like the
            ' other consumable types passed above.
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)

            Alertas = GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique)
            ' Eventos receives CounterBlack after any extra summing, matching the value written to
            ' the first report line.
            Eventos = _deviceEvents.GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique, Identificador, _deviceName, _deviceSerial, CounterBlack)

            ' Storage is guarded the same way as in ReportPrinterStatus: a failure adds a
            ' four-line entry to _errorLog and calls GravaLogError, while Alertas, Eventos and the
            ' report lines stay set.
            Try
                WriteXMLData(sDeviceIP, sCommunity, sDeviceUnique, Marca, Modelo, Identificador, DataVerificacao)
                SaveInventoryReport(_deviceName, _deviceSerial, DataVerificacao, Marca, Modelo, Identificador, Fornecedor, Firmware, String.Empty, Localizacao.Replace(","c, "#"c), Contato.Replace(","c, "#"c), sDeviceIP, Tipo.Replace(","c, "#"c), Classificacao, Homologacao)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SnmpException at any query above ends this variant with a trace entry only.
            ' Nothing is added to _errorLog, and storage is not attempted.
            _logger.TraceLog(ResourceStrings.GetString(82358907), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps, keys, counters and twelve consumable polls as ReportPrinterStatusExtended; only
    ''' the trace tag and the Modelo text, which share one resource string, differ. A change to one
    ''' of these two methods has to be copied to the other to keep them matching.
    ''' </summary>
    Private Sub ReportPrinterStatusBasic(ByVal sDeviceIP As String, ByVal sCommunity As String, ByVal sDeviceUnique As String, ByVal homolog As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379739))

            ' The shared state is reset here as in the other variants, so each call starts with
            ' empty report and detail lists.
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379712))

            Dim Identificador As String
            Dim CounterBlack, CounterColor As Integer
            Dim Marca As String = ResourceStrings.GetString(82364652)
            ' Modelo and the trace tag come from the same resource string, which is what tells
            ' this variant's output apart from ReportPrinterStatusExtended's.
            Dim Modelo As String = ResourceStrings.GetString(82358887)
            Identificador = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82390088))
            Dim Horario, DataVerificacao, Status As String
            Dim CounterTotal, CounterTotalExtra, CounterColorExtra, CounterBlackExtra As Integer
            Dim Tipo As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82439233))
            Dim Firmware As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442456))
            Dim Localizacao As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Contato As String = HexToString(QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim texto() As String = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Fornecedor As String = If(texto.Length > 1, texto(1), String.Empty)

            DataVerificacao = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Horario = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Classificacao and Homologacao use the same resource strings as in
            ' ReportPrinterStatusExtended.
            Dim Classificacao As String = ResourceStrings.GetString(82443000)
            Dim Homologacao As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379703))

            CounterBlack = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365557))
            CounterTotal = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365784))
            CounterColor = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82365748))
            CounterTotalExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366053))
            CounterColorExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366001))
            CounterBlackExtra = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82366089))
            ' As in the extended variant, TotalScan is the sum of just two scan replies, for
            ' example 7 and 3 giving 10.
            Dim TotalScan As Integer = QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82370160)) + QueryValueInt(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82370124))

            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379679))

            Status = QueryValueText(sDeviceIP, sCommunity, sDeviceUnique, ResourceStrings.GetString(82442432))

            Dim somaExtra As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            ' The summing is triggered by the same device-name resource string as in the other two
            ' variants, and all three counters change together.
            If somaExtra Then
                CounterBlack = CounterBlack + CounterBlackExtra
                CounterColor = CounterColor + CounterColorExtra
                CounterTotal = CounterTotal + CounterTotalExtra
            End If

            ' The labels and order of these seven lines match the extended variant exactly, so
            ' reports from the two variants line up field for field.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82436922) & CounterBlack)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82443894) & CounterTotal)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82443870) & CounterColor)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380222) & CounterTotalExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380196) & CounterColorExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82380239) & CounterBlackExtra)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataVerificacao & ResourceStrings.GetString(82438990) & Identificador & ResourceStrings.GetString(82437485) & TotalScan)

            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379655))

            ' Each of the twelve calls pairs three resource keys with a consumable type and colour
            ' from _dh. The order of the calls decides the order in which consumable records are
            ' produced.
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)
            PollPrinterStatus(sDeviceIP, sCommunity, sDeviceUnique, Horario, CounterBlack, CounterColor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, Modelo, Marca, _deviceSerial, Identificador)

            ' Alerts and events are gathered only after every consumable poll has returned; an
            ' SNMP failure in a poll leaves both unset for this call.
            Alertas = GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique)
            Eventos = _deviceEvents.GetDeviceAlerts(sDeviceIP, sCommunity, sDeviceUnique, Identificador, _deviceName, _deviceSerial, CounterBlack)

            ' WriteXMLData runs before SaveInventoryReport, so if it throws, no inventory record
            ' is saved and the error entry is written instead.
            Try
                WriteXMLData(sDeviceIP, sCommunity, sDeviceUnique, Marca, Modelo, Identificador, DataVerificacao)
                SaveInventoryReport(_deviceName, _deviceSerial, DataVerificacao, Marca, Modelo, Identificador, Fornecedor, Firmware, String.Empty, Localizacao.Replace(","c, "#"c), Contato.Replace(","c, "#"c), sDeviceIP, Tipo.Replace(","c, "#"c), Classificacao, Homologacao)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled here. Any report lines added before the failing query
            ' remain in _reportLines until the next call clears them.
            _logger.TraceLog(ResourceStrings.GetString(82358887), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
