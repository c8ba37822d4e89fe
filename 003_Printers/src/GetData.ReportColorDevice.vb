' Four routines query one networked printer over SNMP, each for a different set of counters and
' supplies, and publish what they read. Each one runs the same sequence: set DeviceHomolog, clear
' the shared _reportLines and _detailLines lists, read identity and text values, read counters,
' append one report line per counter, call PollPrinterStatus once per supply, fill Alertas and
' Eventos, then call WriteXMLData before SaveInventoryReport. Every report line and supply call is
' keyed by the class-level _deviceName and _deviceSerial together with the SerialNumber read from
' the device. All four trace and swallow SnmpException. ReportColorDevice and
' ReportImageTransferDevice also wrap the XML write and the save in a general handler that records
' failures in _errorLog and calls GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"
#End Region

#Region "SEC_Status"

    ''' <summary>
    ''' Reads raw, sub and net counters plus three paired sums, writes thirteen report lines, and
    ''' polls twelve supplies: four toners, four drums, then four more whose color argument is
    ''' _dh.Color_Na. The trace category string and ModelName come from the same resource key, so
    ''' both carry the same text.
    ''' </summary>
    Private Sub ReportColorDevice(Report As String, IP As String, Community As String, isPortaria As Boolean)

        ' This Try catches only SnmpException. Such an exception from any query skips every later
        ' step, including the supply polls, alerts, events, XML write and save. Any other
        ' exception type raised before the inner Try reaches the caller.
        Try

            'create log register
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379739))

            'clear list values
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are cleared before any query runs. If a query fails later, _reportLines
            ' therefore holds only the lines this call added before the failure, which may be
            ' none, and nothing from a previous device.
            _reportLines.Clear()
            _detailLines.Clear()
            '---------------------------------------------------------------------------------------

            'collecting values by SNMP Server
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379712))
            Dim SerialNumber, StatusDate As String
            Dim TotalCounter As Integer
            ' Manufacturer and ModelName are fixed resource strings, not values read from the
            ' device. They are passed on to every PollPrinterStatus call, to WriteXMLData and to
            ' SaveInventoryReport.
            Dim Manufacturer As String = ResourceStrings.GetString(82364652)
            Dim ModelName As String = ResourceStrings.GetString(82360744)
            ' SerialNumber is read from the device and is separate from the _deviceSerial field.
            ' Both are placed in every report line and passed to every supply poll, so a change to
            ' either alters all of those records.
            SerialNumber = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82390088))
            Dim BlackCounter As Integer
            Dim RecordDate, DeviceStatus As String
            Dim ColorCounter, TotalSubCounter, BlackSubCounter, ColorSubCounter As Integer
            ' TotalMono and DeviceDescription are used only in the final SaveInventoryReport call.
            ' TotalMono has its commas turned into '#' there, while DeviceDescription is passed
            ' unchanged.
            Dim TotalMono As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82439233))
            Dim DeviceDescription As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442456))
            ' A resource substring is removed from the raw reply before HexToString converts it.
            ' Each of the two results is used only once, with commas replaced by '#', in the
            ' SaveInventoryReport call.
            Dim BlackTonerText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim FuserText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The reply is split on both commas and semicolons, because commas become semicolons
            ' before the split. TotalPages takes the second field. If the reply has neither
            ' separator, Fields has one element and TotalPages is empty.
            Dim Fields() As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Worked example: a reply of "A,120;B" becomes "A;120;B", which splits into
            ' {"A","120","B"}, so TotalPages is "120". A reply of "120" gives a single field and
            ' TotalPages stays empty.
            Dim TotalPages As String = If(Fields.Length > 1, Fields(1), String.Empty)

            'base variables
            StatusDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            RecordDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' EventoSend and StatusLog are passed to SaveInventoryReport without change.
            ' ReportMonoDevice uses a different EventoSend key and ReportSolidInkDevice a
            ' different StatusLog key, so these values tell the device routines apart in the saved
            ' report.
            Dim EventoSend As String = ResourceStrings.GetString(82443000)
            Dim StatusLog As String = ResourceStrings.GetString(82439333)

            'getting counters
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379703))
            ' Each counter is fetched by its own QueryValueInt call with a separate resource key.
            ' The three main counters are read before their sub-counters, and the net values are
            ' derived from both.
            TotalCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365557))
            ColorCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365784))
            BlackCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365748))
            ' Each PairSum adds two separate readings. For example, readings of 120 and 30 give a
            ' PairSum1 of 150. The sums are only reported, never used in other calculations.
            Dim PairSum1 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365965)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366438))
            Dim PairSum2 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82363674)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82364150))
            TotalSubCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366089))
            BlackSubCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366001))
            ColorSubCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366053))
            Dim ExtraCounter As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82439498))
            ' Each net value is raw minus sub. For example, TotalCounter 5000 and TotalSubCounter
            ' 1200 give a NetTotal of 3800. There is no clamping, so a sub-counter larger than its
            ' raw counter gives a negative value in the report line.
            Dim NetTotal As Integer = TotalCounter - TotalSubCounter
            Dim NetColor As Integer = ColorCounter - ColorSubCounter
            Dim NetBlack As Integer = BlackCounter - BlackSubCounter
            Dim PairSum3 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365696)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366175))

            'getting device status
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379679))
            DeviceStatus = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442432))

            'mounting registers
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & CStr(TotalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443870) & CStr(BlackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443894) & CStr(ColorCounter))
            ' The PairSum lines are written between the main counters and the sub-counters. Lines
            ' are appended in the fixed order the Add calls appear, so reordering these calls
            ' changes the order of the report.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437538) & CStr(PairSum1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437526) & CStr(PairSum2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82380239) & CStr(TotalSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82380196) & CStr(BlackSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82380222) & CStr(ColorSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82381431) & CStr(ExtraCounter))
            ' The three net lines repeat their labels from the values computed above, so they stay
            ' consistent with the sub-counter lines only if both are changed together.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82379870) & CStr(NetTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82380173) & CStr(NetColor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82380147) & CStr(NetBlack))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437485) & CStr(PairSum3))

            'supply records
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379655))
            ' Each call passes three resource keys plus a supply type and a color from _dh.
            ' RecordDate, both counters, the model, the manufacturer and both serials are the same
            ' across all calls. The other routines reuse several of these key triples with a
            ' different type or color, so only the _dh arguments separate the supplies.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            ' These two _dh members are wrapped in CStr before being passed, unlike the other
            ' supply types in this method.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)

            ' get alerts
            Alertas = GetDeviceAlerts(Report, IP, Community)

            ' get events
            Eventos = _deviceEvents.GetDeviceAlerts(Report, IP, Community, SerialNumber, _deviceName, _deviceSerial, TotalCounter)

            'Begin call XML file for Models
            Try

                ' The XML is written before sending. If writing throws, SaveInventoryReport is skipped and
                ' the exception is logged below. Any exception type is caught here, including an
                ' SnmpException raised by either call, so the outer handler never sees failures
                ' from this block.
                WriteXMLData(Report, IP, Community, Manufacturer, ModelName, SerialNumber, StatusDate)

                ' SaveInventoryReport runs only if WriteXMLData returns normally. The ninth
                ' argument is always String.Empty here. Commas in the three text values become
                ' '#', so "12,5" would be sent as "12#5".
                Call SaveInventoryReport(
                    _deviceName,
                    _deviceSerial,
                    StatusDate,
                    Manufacturer,
                    ModelName,
                    SerialNumber,
                    TotalPages,
                    DeviceDescription,
                    String.Empty,
                    BlackTonerText.Replace(","c, "#"c),
                    FuserText.Replace(","c, "#"c),
                    Report,
                    TotalMono.Replace(","c, "#"c),
                    EventoSend,
                    StatusLog
                )

            Catch ex As Exception
                ' Four entries are added in order: a separator line, a timestamped fixed message,
                ' a timestamped label with ex.Message, and the same separator again. They use the
                ' same date pattern as StatusDate but with a fresh DateTime.Now.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after the four entries are added, so it runs with this
                ' failure already present in _errorLog.
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            'generated by SNMP Errors
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This routine reads one counter, writes one report line and polls only two supplies, a black
    ''' toner and a black drum. Unlike ReportColorDevice, it has no inner handler around
    ''' WriteXMLData and SaveInventoryReport.
    ''' </summary>
    Private Sub ReportMonoDevice(Report As String, IP As String, Community As String, isPortaria As Boolean)

        ' Only SnmpException is caught. It is traced, and every step after the failing query is
        ' skipped.
        Try

            'create log register
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379739))

            'clear list values
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing first means an SNMP failure leaves _reportLines with only this call's
            ' lines, at most the single TotalCounter line.
            _reportLines.Clear()
            _detailLines.Clear()
            '---------------------------------------------------------------------------------------

            'collecting values by SNMP Server
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379712))
            Dim SerialNumber As String
            Dim TotalCounter As Integer
            Dim DeviceStatus As String
            ' The trace category string and ModelName come from the same resource key in this
            ' routine.
            Dim Manufacturer As String = ResourceStrings.GetString(82364652)
            Dim ModelName As String = ResourceStrings.GetString(82361658)
            SerialNumber = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82390088))
            Dim StatusDate, RecordDate As String
            ' These text values follow the same rules as in ReportColorDevice. They feed only
            ' SaveInventoryReport, with commas turned into '#'.
            Dim TotalMono As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82439233))
            Dim DeviceDescription As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442456))
            Dim BlackTonerText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim FuserText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons so both act as separators, and TotalPages is the
            ' second field. If the reply has no separator, TotalPages is empty.
            Dim Fields() As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Worked example: "X;900,Y" becomes "X;900;Y", so TotalPages is "900".
            Dim TotalPages As String = If(Fields.Length > 1, Fields(1), String.Empty)

            'base variables
            StatusDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            RecordDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This EventoSend key differs from the one used by the other three routines. StatusLog
            ' matches ReportColorDevice and ReportImageTransferDevice.
            Dim EventoSend As String = ResourceStrings.GetString(82439336)
            Dim StatusLog As String = ResourceStrings.GetString(82439333)

            'getting counters
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379703))
            ' TotalCounter is the only counter read here. It feeds the report line, both supply
            ' polls and the event lookup.
            TotalCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365557))

            'getting device status
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379679))
            DeviceStatus = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442432))

            'mounting registers
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & CStr(TotalCounter))

            'supply records
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379655))
            ' TotalCounter fills both counter arguments, since no separate black counter is read.
            ' This key triple is the one ReportColorDevice uses for black toner.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, TotalCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            ' These keys match ReportColorDevice's cyan-toner triple, but here they are paired
            ' with _dh.Drum_Photoconductor and _dh.Color_Black. The _dh arguments decide how
            ' PollPrinterStatus labels this supply.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, TotalCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)

            ' get alerts
            Alertas = GetDeviceAlerts(Report, IP, Community)

            ' get events
            Eventos = _deviceEvents.GetDeviceAlerts(Report, IP, Community, SerialNumber, _deviceName, _deviceSerial, TotalCounter)

            ' There is no inner Try in this method. A non-SNMP exception from WriteXMLData or
            ' SaveInventoryReport goes to the caller instead of the error log. If WriteXMLData throws,
            ' SaveInventoryReport is not called.
            WriteXMLData(Report, IP, Community, Manufacturer, ModelName, SerialNumber, StatusDate)

            ' If WriteXMLData throws, this call is skipped. The arguments follow the same layout
            ' as in ReportColorDevice, including the empty ninth argument.
            Call SaveInventoryReport(
                _deviceName,
                _deviceSerial,
                StatusDate,
                Manufacturer,
                ModelName,
                SerialNumber,
                TotalPages,
                DeviceDescription,
                String.Empty,
                BlackTonerText.Replace(","c, "#"c),
                FuserText.Replace(","c, "#"c),
                Report,
                TotalMono.Replace(","c, "#"c),
                EventoSend,
                StatusLog
            )

        Catch ex As SnmpException
            'generated by SNMP Errors
            _logger.TraceLog(ResourceStrings.GetString(82361658), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This routine reads five counters, writes six report lines, and polls four solid-ink colors
    ''' plus two supplies whose color argument is _dh.Color_Na. It uses its own StatusLog key and
    ''' has no inner handler around the XML write and save.
    ''' </summary>
    Private Sub ReportSolidInkDevice(Report As String, IP As String, Community As String, isPortaria As Boolean)

        ' Only SnmpException is handled here. Conversion errors from the counter reads and any
        ' failure in WriteXMLData or SaveInventoryReport reach the caller.
        Try

            'create log register
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379739))

            'clear list values
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The lists are emptied before any query, so a failure partway through leaves only the
            ' lines added by this call.
            _reportLines.Clear()
            _detailLines.Clear()
            '---------------------------------------------------------------------------------------

            'collecting values by SNMP Server
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379712))
            Dim SerialNumber As String
            Dim Manufacturer As String = ResourceStrings.GetString(82364652)
            ' ModelName and the trace category share this resource key.
            Dim ModelName As String = ResourceStrings.GetString(82361636)
            SerialNumber = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82390088))
            Dim StatusDate As String
            Dim TotalCounter, BlackCounter As Integer
            Dim RecordDate, DeviceStatus As String
            Dim TotalMono As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82439233))
            Dim DeviceDescription As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442456))
            Dim BlackTonerText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim FuserText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas and semicolons are both treated as separators, and the second field becomes
            ' TotalPages. If there is only one field, TotalPages is empty.
            Dim Fields() As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Worked example: "P,42" becomes {"P","42"}, so TotalPages is "42".
            Dim TotalPages As String = If(Fields.Length > 1, Fields(1), String.Empty)

            'base variables
            StatusDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            RecordDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim EventoSend As String = ResourceStrings.GetString(82443000)
            ' This StatusLog key differs from the one used by the other three routines, while
            ' EventoSend matches ReportColorDevice and ReportImageTransferDevice.
            Dim StatusLog As String = ResourceStrings.GetString(82437233)

            'getting counters
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379703))
            ' TotalCounter is read through QueryValueInt, so an empty or non-numeric reply gives 0.
            ' The other counters are read as text and converted with CInt rather than QueryValueInt.
            ' An empty or non-numeric reply makes CInt throw InvalidCastException, and a value
            ' outside the Integer range throws OverflowException. Neither is an SnmpException, so
            ' either one leaves this method uncaught.
            TotalCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365557))
            ' The color and black counters use the same resource keys as in ReportColorDevice.
            ' Only the way they are read differs.
            Dim ColorCounter As Integer = CInt(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82365784)))
            BlackCounter = CInt(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82365748)))
            Dim ExtraCounter1 As Integer = CInt(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82363507)))
            Dim ExtraCounter2 As Integer = CInt(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82363895)))
            Dim ExtraCounter3 As Integer = CInt(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82369724)))

            'getting device status
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379679))
            DeviceStatus = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442432))

            'mounting registers
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & CStr(TotalCounter))
            ' Color is listed before black here, the reverse of ReportColorDevice. Each line keeps
            ' its own label, so the order of lines differs but the meaning of each line does not.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443894) & CStr(ColorCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443870) & CStr(BlackCounter))
            ' The three extra counters have label keys not used by the other routines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82363843) & CStr(ExtraCounter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82363823) & CStr(ExtraCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82363787) & CStr(ExtraCounter3))

            'supply records
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379655))
            ' The four ink calls reuse ReportColorDevice's four toner key triples with the same
            ' colors. The supply type is _dh.Solid_Ink for all four instead of toner.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Solid_Ink, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Solid_Ink, _dh.Color_Cyan, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Solid_Ink, _dh.Color_Magenta, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Solid_Ink, _dh.Color_Yellow, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            ' This key triple is ReportColorDevice's black-drum triple, and the next call reuses
            ' the cyan-drum triple. Both calls change the supply type and set the color argument
            ' to _dh.Color_Na. Only this member is wrapped in CStr.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Waste_Tray), _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Cleaner_Unit, _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)

            ' get alerts
            Alertas = GetDeviceAlerts(Report, IP, Community)

            ' get events
            Eventos = _deviceEvents.GetDeviceAlerts(Report, IP, Community, SerialNumber, _deviceName, _deviceSerial, TotalCounter)

            ' There is no inner Try here, so a non-SNMP failure while writing or sending reaches
            ' the caller. A failure in WriteXMLData skips SaveInventoryReport.
            WriteXMLData(Report, IP, Community, Manufacturer, ModelName, SerialNumber, StatusDate)

            ' This save runs only after WriteXMLData completes. It sends the same fields as the
            ' other routines, apart from the StatusLog value set above.
            Call SaveInventoryReport(
                _deviceName,
                _deviceSerial,
                StatusDate,
                Manufacturer,
                ModelName,
                SerialNumber,
                TotalPages,
                DeviceDescription,
                String.Empty,
                BlackTonerText.Replace(","c, "#"c),
                FuserText.Replace(","c, "#"c),
                Report,
                TotalMono.Replace(","c, "#"c),
                EventoSend,
                StatusLog
            )

        Catch ex As SnmpException
            'generated by SNMP Errors
            _logger.TraceLog(ResourceStrings.GetString(82361636), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This routine reads the main counters and several paired readings, writes three report lines,
    ''' and polls four toners plus one supply whose color argument is _dh.Color_Na. Like
    ''' ReportColorDevice, it wraps the XML write and save in a general handler.
    ''' </summary>
    Private Sub ReportImageTransferDevice(Report As String, IP As String, Community As String, isPortaria As Boolean)

        ' The outer handler catches only SnmpException. Failures from the XML write or the save
        ' are handled by the inner Try below.
        Try

            'create log register
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379739))

            'clear list values
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing before the first query ensures _reportLines never carries lines from a
            ' previous device into this report.
            _reportLines.Clear()
            _detailLines.Clear()
            '---------------------------------------------------------------------------------------

            'collecting values by SNMP Server
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379712))
            Dim SerialNumber As String
            Dim Manufacturer As String = ResourceStrings.GetString(82364652)
            ' ModelName and the trace category share this resource key.
            Dim ModelName As String = ResourceStrings.GetString(82361600)
            SerialNumber = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82390088))
            Dim TotalCounter, BlackCounter As Integer
            Dim StatusDate, RecordDate, DeviceStatus As String
            Dim TotalMono As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82439233))
            Dim DeviceDescription As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442456))
            Dim BlackTonerText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim FuserText As String = HexToString(QueryValueText(Report, IP, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Both commas and semicolons split the reply, and TotalPages is the second field. A
            ' reply with no separator leaves TotalPages empty.
            Dim Fields() As String = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Worked example: "Q;75;R" splits into three fields, so TotalPages is "75".
            Dim TotalPages As String = If(Fields.Length > 1, Fields(1), String.Empty)

            'base variables
            StatusDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            RecordDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim EventoSend As String = ResourceStrings.GetString(82443000)
            Dim StatusLog As String = ResourceStrings.GetString(82439333)

            'getting counters
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379703))
            ' These three counters use the same keys as ReportColorDevice, and they are queried in
            ' the same total, color, black order.
            TotalCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365557))
            Dim ColorCounter As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365784))
            BlackCounter = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365748))
            Dim PairSum1 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82365965)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366438))
            Dim PairSum2 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366386)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82366337))
            Dim PairSum3 As Integer = QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82369499)) + QueryValueInt(Report, IP, Community, ResourceStrings.GetString(82369449))

            'getting device status
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379679))
            DeviceStatus = QueryValueText(Report, IP, Community, ResourceStrings.GetString(82442432))

            'mounting registers
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & CStr(TotalCounter))
            ' Black comes before color, matching ReportColorDevice and using the same label keys.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443870) & CStr(BlackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & StatusDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443894) & CStr(ColorCounter))

            'supply records
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379655))
            ' All five calls share RecordDate, both counters, the model, the manufacturer and both
            ' serials. Only the keys and the _dh type and color vary.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, ModelName, Manufacturer, _deviceSerial, SerialNumber)
            ' This supply has its own key triple, not used by the other routines.
            PollPrinterStatus(Report, IP, Community, RecordDate, TotalCounter, BlackCounter, ResourceStrings.GetString(82366772), ResourceStrings.GetString(82366729), ResourceStrings.GetString(82367210), _dh.Image_Transfer_Kit, _dh.Color_Na, ModelName, Manufacturer, _deviceSerial, SerialNumber)

            ' get alerts
            Alertas = GetDeviceAlerts(Report, IP, Community)

            ' get events
            Eventos = _deviceEvents.GetDeviceAlerts(Report, IP, Community, SerialNumber, _deviceName, _deviceSerial, TotalCounter)

            'Begin call XML file for Models
            Try

                ' This handler works as in ReportColorDevice. Any exception from this call or from
                ' the save is written to _errorLog and passed to GravaLogError, and a failure here
                ' means the save does not run.
                WriteXMLData(Report, IP, Community, Manufacturer, ModelName, SerialNumber, StatusDate)

                ' The arguments match ReportColorDevice's call field for field, including the
                ' empty ninth argument and the '#' replacement of commas.
                Call SaveInventoryReport(
                    _deviceName,
                    _deviceSerial,
                    StatusDate,
                    Manufacturer,
                    ModelName,
                    SerialNumber,
                    TotalPages,
                    DeviceDescription,
                    String.Empty,
                    BlackTonerText.Replace(","c, "#"c),
                    FuserText.Replace(","c, "#"c),
                    Report,
                    TotalMono.Replace(","c, "#"c),
                    EventoSend,
                    StatusLog
                )

            Catch ex As Exception
                ' These are the same four entries as in ReportColorDevice: separator, timestamped
                ' message, timestamped ex.Message, separator. GravaLogError then runs with these
                ' entries already in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            'generated by SNMP Errors
            _logger.TraceLog(ResourceStrings.GetString(82361600), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

#End Region

End Class
