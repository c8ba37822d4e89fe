' Collects one printer's counters, identity values and supply states in three variants of the same
' sequence, each catching SnmpSharpNet.SnmpException. Each collector first empties the shared
' _reportLines and _detailLines. It then reads text and integer values through QueryValueText and
' QueryValueInt with the caller's ip, comm and version, and stamps the poll with two Date.Now
' formats. It appends one delimited line per counter, calls PollPrinterStatus once per supply
' entry, refreshes Alertas and Eventos, and ends with WriteXMLData followed by
' SaveInventoryReport. _deviceName, _deviceSerial and _dh must be set before a collector runs,
' because every report line, supply poll and save reads them. CollectLegacyData reports three
' counters and eight supply entries; CollectExtendedData and CollectBasicData add three
' sub-counters, a summed counter and, for one device name, three difference lines, with Extended
' polling twelve entries and Basic eight.
Option Strict Off
Option Explicit On

Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Polls the total, colour and mono counters and eight toner and drum entries, then writes the
    ''' XML data and the inventory report. Each query runs in sequence on the caller's thread, so
    ''' the whole poll takes as long as all the device replies together.
    ''' </summary>
    Private Sub CollectLegacyData(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal pagina As Boolean)
        ' One Try spans every step, so an SnmpException in any query abandons the rest of the
        ' poll, including both saves. Lines already added to _reportLines by then stay in the
        ' buffer.
        Try
            ' The first TraceLog argument is the same resource that is read into SourceName below,
            ' so trace entries and supply polls from this method share one source tag. The other
            ' two collectors each use their own.
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379739))
            ' All three collectors set DeviceHomolog to the same resource value before any query
            ' runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            'declaradas no início da classe
            _reportLines.Clear()
            ' Together with the line above, this empties both shared buffers before anything is
            ' added, so lines from a device polled earlier can't mix with this one's.
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379712))
            Dim model As String
            ' StatusRet starts as a fixed resource value and is handed to every PollPrinterStatus
            ' call, to WriteXMLData and to SaveInventoryReport. Nothing in this method reassigns
            ' it.
            Dim StatusRet As String = ResourceStrings.GetString(82364652)
            Dim SourceName As String = ResourceStrings.GetString(82361256)
            ' The model text is read once and reused in every report line, every supply poll, the
            ' event query and both saves, so it must be fetched before any of them.
            model = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))
            Dim TotalPrintCounter As Integer
            Dim TotalPrintCounter_mono_box As Integer
            Dim Data_e_Hora_do_Syslog As String
            Dim Data_e_Hora_do_Scaneamento As String
            Dim DeviceState As String
            ' HRS_IND2 and SDeviceName keep the raw query text; only HRS_OF and HRS_IND1 below go
            ' through HexToString.
            Dim HRS_IND2 As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            Dim SDeviceName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            ' A fixed resource substring is removed from the reply before HexToString sees it.
            ' HRS_IND1 on the next line is built the same way from a different query key.
            Dim HRS_OF As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HRS_IND1 As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DeviceModels() As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Device_Model2 is the second field. Commas and semicolons both split, so "A,B;C"
            ' gives {"A","B","C"} and Device_Model2 is "B". A reply with a single field (no comma
            ' or semicolon, or empty) gives an empty Device_Model2.
            Dim Device_Model2 As String = If(DeviceModels.Length > 1, DeviceModels(1), String.Empty)
            ' The two timestamps come from separate Date.Now calls with different format
            ' resources. If a second boundary falls between them, the report and the supply polls
            ' can show different seconds. The scan stamp feeds the report lines and both saves;
            ' the syslog stamp goes only to PollPrinterStatus.
            Data_e_Hora_do_Scaneamento = Format(Date.Now, ResourceStrings.GetString(82439080))
            Data_e_Hora_do_Syslog = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' EventCategory is the same resource in all three collectors, while EventSource here
            ' uses a key the other two don't share. Both values are consumed only by
            ' SaveInventoryReport.
            Dim EventCategory As String = ResourceStrings.GetString(82443000)
            Dim EventSource As String = ResourceStrings.GetString(82439333)
            ' The TraceLog calls mark the phases with fixed message resources in the same order in
            ' all three collectors. A trace that stops after a marker therefore shows which phase
            ' the SnmpException came from.
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379703))
            ' Each of the three counters reads 0 for empty, non-numeric or out-of-range text.
            TotalPrintCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            ' The colour counter is read between the total and the mono counter. The three are
            ' independent queries, and each becomes exactly one report line below.
            Dim TotalPrintCounter_color_box As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365784))
            TotalPrintCounter_mono_box = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365748))
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379679))
            DeviceState = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))
            Select Case DeviceState
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each line joins device name, serial, scan timestamp and model with one shared
            ' separator resource, then adds a per-counter label resource and the number via CStr.
            ' With TotalPrintCounter at 12345, this first line ends in the total label followed by
            ' "12345". The order is always total, colour, mono.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(TotalPrintCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(TotalPrintCounter_color_box))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(TotalPrintCounter_mono_box))
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379655))

            ' Every call passes the same syslog stamp, total and mono counters, source, status,
            ' serial and model. Calls differ only in three query keys and the supply and colour
            ' pair taken from _dh. This collector polls four toner entries, then four drum
            ' entries.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)
            ' The drum entries pass _dh.Drum_Photoconductor. Because the calls are sequential, an
            ' SnmpException in any one of them skips the remaining entries and everything after
            ' them.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)

            ' Alertas and Eventos are overwritten on every poll. They are set before WriteXMLData
            ' and SaveInventoryReport run.
            Alertas = GetDeviceAlerts(ip, comm, version)
            ' Eventos comes from _deviceEvents rather than from this class. It receives the model,
            ' name, serial and total counter, so those must already be read, and the total is the
            ' same value written to the first report line.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, model, _deviceName, _deviceSerial, TotalPrintCounter)

            ' Unlike the other two collectors, WriteXMLData and SaveInventoryReport have no inner
            ' handler here. A failure other than SnmpException leaves the method and writes
            ' nothing to _errorLog.
            WriteXMLData(ip, comm, version, StatusRet, SourceName, model, Data_e_Hora_do_Scaneamento)

            ' Commas in the three HRS values become "#" first, so none of them reaches
            ' SaveInventoryReport with a comma in it. Device_Model2 and SDeviceName are passed
            ' unchanged.
            SaveInventoryReport(_deviceName, _deviceSerial, Data_e_Hora_do_Scaneamento, StatusRet, SourceName, model, Device_Model2, SDeviceName, String.Empty, HRS_OF.Replace(","c, "#"c), HRS_IND1.Replace(","c, "#"c), ip, HRS_IND2.Replace(","c, "#"c), EventCategory, EventSource)

        Catch pe As SnmpSharpNet.SnmpException
            ' The trace reuses this collector's source resource and appends pe.Message to a fixed
            ' prefix resource. This path leaves no XML or inventory save for the poll.
            _logger.TraceLog(ResourceStrings.GetString(82361256), ResourceStrings.GetString(82379631) & pe.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads six counters plus a summed pair, adds difference lines for one device name, polls
    ''' twelve supply entries, and guards only the two saves with an inner handler that records
    ''' failures in _errorLog. It takes the same parameters as the other two collectors and keeps
    ''' the same outer SnmpException handling.
    ''' </summary>
    Private Sub CollectExtendedData(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal pagina As Boolean)
        ' The outer Try catches only SnmpException. An exception of another type raised before the
        ' inner Try, in a query, a subtraction or a supply poll, leaves the method.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            'declaradas no início da classe
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379712))
            Dim model As String
            Dim TotalPrintCounter As Integer
            Dim StatusRet As String = ResourceStrings.GetString(82364652)
            ' SourceName uses this collector's own resource, so its trace entries and supply polls
            ' can be told apart from the other two collectors' entries.
            Dim SourceName As String = ResourceStrings.GetString(82361237)
            model = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))
            Dim TotalPrintCounter_mono_box As Integer
            Dim Data_e_Hora_do_Scaneamento As String
            Dim Data_e_Hora_do_Syslog As String
            Dim DeviceState As String
            Dim TotalPrintCounter_color_box As Integer
            ' Each sub-counter pairs with one box counter: ColorSubCounter with colour,
            ' MonoSubCounter with mono, TotalSubCounter with total. The difference lines below
            ' rely on that pairing.
            Dim ColorSubCounter As Integer
            Dim MonoSubCounter As Integer
            Dim TotalSubCounter As Integer
            Dim HRS_IND2 As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            Dim SDeviceName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            Dim HRS_OF As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HRS_IND1 As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DeviceModels() As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Besides the single-field case, an empty middle field also yields empty text: "X;;Z"
            ' splits to {"X","","Z"}, so Device_Model2 is "".
            Dim Device_Model2 As String = If(DeviceModels.Length > 1, DeviceModels(1), String.Empty)
            Data_e_Hora_do_Scaneamento = Format(Date.Now, ResourceStrings.GetString(82439080))
            Data_e_Hora_do_Syslog = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim EventCategory As String = ResourceStrings.GetString(82443000)
            ' EventSource here is the same key CollectBasicData uses, but it differs from
            ' CollectLegacyData's.
            Dim EventSource As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379703))
            TotalPrintCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            TotalPrintCounter_color_box = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365784))
            TotalPrintCounter_mono_box = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365748))
            ' The three sub-counters use the same query keys as in CollectBasicData, so both
            ' collectors report them identically.
            ColorSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366053))
            MonoSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366001))
            TotalSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366089))
            ' The two values come from separate queries and are added as Integers. For example,
            ' 150 and 30 give 180 on one report line. CollectBasicData reads its sum from two
            ' different keys.
            Dim ExtraCounterSum As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82370463)) + QueryValueInt(ip, comm, version, ResourceStrings.GetString(82370410))
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379679))
            DeviceState = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))
            Select Case DeviceState
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Seven lines are added in a fixed order: total, colour, mono, colour sub, mono sub,
            ' total sub, then the sum. The first three use the same label keys as
            ' CollectLegacyData, so their lines have the same layout.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(TotalPrintCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(TotalPrintCounter_color_box))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(TotalPrintCounter_mono_box))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(ColorSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(MonoSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(TotalSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(ExtraCounterSum))

            ' Only _deviceName is upper-cased before the exact Equals, so a resource value holding
            ' any lower-case letter could never match. A device whose name matches gets three
            ' extra lines.
            Dim isMatchingDevice As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580))
            If isMatchingDevice Then
                ' Each difference subtracts a sub-counter from its box counter. A total of 10000
                ' and a sub-total of 9400 give 600. A sub-counter larger than its box gives a
                ' negative number, which is written as is.
                Dim TotalDifference As Integer = TotalPrintCounter - TotalSubCounter
                Dim ColorDifference As Integer = TotalPrintCounter_color_box - ColorSubCounter
                Dim MonoDifference As Integer = TotalPrintCounter_mono_box - MonoSubCounter
                ' These lines follow the seven standard ones, so a poll adds either seven or ten
                ' lines to _reportLines, depending on the name match.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82379870) & CStr(TotalDifference))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380173) & CStr(ColorDifference))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380147) & CStr(MonoDifference))
            End If
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379655))

            ' This collector runs four toner entries, four drum entries, then four single-supply
            ' entries. Its colour order is black, cyan, magenta, yellow.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)
            ' The four non-colour entries pass _dh.Color_Na. The last two convert their supply
            ' value with CStr, while the other ten pass the _dh fields directly.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, SourceName, StatusRet, _deviceSerial, model)

            Alertas = GetDeviceAlerts(ip, comm, version)
            ' These queries still sit under the outer handler only, because the inner Try begins
            ' after this line. An SnmpException here skips both saves without writing to
            ' _errorLog.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, model, _deviceName, _deviceSerial, TotalPrintCounter)

            ' Only WriteXMLData and SaveInventoryReport are guarded here. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this poll and the failure goes to _errorLog rather
            ' than to the SnmpException handler.
            Try
                ' WriteXMLData receives the scan stamp, not the syslog one, so its timestamp
                ' matches the report lines.
                WriteXMLData(ip, comm, version, StatusRet, SourceName, model, Data_e_Hora_do_Scaneamento)

                ' The arguments run in this order: name, serial, scan stamp, status, source,
                ' model, Device_Model2, SDeviceName and an empty string. Then come HRS_OF and
                ' HRS_IND1, the ip, HRS_IND2, and finally the event category and source.
                SaveInventoryReport(_deviceName, _deviceSerial, Data_e_Hora_do_Scaneamento, StatusRet, SourceName, model, Device_Model2, SDeviceName, String.Empty, HRS_OF.Replace(","c, "#"c), HRS_IND1.Replace(","c, "#"c), ip, HRS_IND2.Replace(","c, "#"c), EventCategory, EventSource)
            Catch ex As Exception
                ' The same resource line opens and closes the block and frames two timestamped
                ' lines; the second of them carries ex.Message. Each timestamp is a fresh Date.Now
                ' in the scan format, so it marks the failure, not the poll.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called inside the handler right after the four lines are
                ' appended, so the entries are in place when it runs. An exception it raises would
                ' leave the method.
                GravaLogError()
            End Try

        Catch pe As SnmpSharpNet.SnmpException
            ' As in the other collectors, the SnmpException is traced under this method's source
            ' tag and the poll ends without saves.
            _logger.TraceLog(ResourceStrings.GetString(82361237), ResourceStrings.GetString(82379631) & pe.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same counters as CollectExtendedData, also through QueryValueInt. Only toner and
    ''' drum supplies are polled.
    ''' </summary>
    Private Sub CollectBasicData(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal pagina As Boolean)
        Try
            ' This collector uses a third source resource, distinct from the other two, for its
            ' traces and SourceName.
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            'declaradas no início da classe
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379712))
            Dim model As String
            Dim Data_e_Hora_do_Scaneamento As String
            Dim TotalPrintCounter As Integer
            Dim StatusRet As String = ResourceStrings.GetString(82364652)
            Dim SourceName As String = ResourceStrings.GetString(82360800)
            ' The model comes from the same query key in all three collectors, so all three report
            ' the same model text for one device.
            model = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))
            Dim TotalPrintCounter_mono_box As Integer
            Dim Data_e_Hora_do_Syslog As String
            Dim DeviceState As String
            Dim TotalPrintCounter_color_box As Integer
            Dim ColorSubCounter As Integer
            Dim MonoSubCounter As Integer
            Dim TotalSubCounter As Integer
            Dim HRS_IND2 As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            ' The identity values are read in the same order and from the same keys as in the
            ' other two collectors, so SaveInventoryReport gets comparable fields from each.
            Dim SDeviceName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            Dim HRS_OF As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HRS_IND1 As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DeviceModels() As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Device_Model2 As String = If(DeviceModels.Length > 1, DeviceModels(1), String.Empty)
            ' The scan stamp is taken after all identity queries but before any counter query, so
            ' slow counter replies don't shift it.
            Data_e_Hora_do_Scaneamento = Format(Date.Now, ResourceStrings.GetString(82439080))
            Data_e_Hora_do_Syslog = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim EventCategory As String = ResourceStrings.GetString(82443000)
            Dim EventSource As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379703))
            ' Each counter reads 0 for empty, non-numeric or out-of-range text.
            TotalPrintCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            TotalPrintCounter_color_box = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365784))
            TotalPrintCounter_mono_box = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365748))
            ' The sub-counter keys match CollectExtendedData's, but the summed pair below reads
            ' two other keys.
            ColorSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366053))
            MonoSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366001))
            TotalSubCounter = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366089))
            ' Both values are converted before they are added, and the sum is overflow-checked.
            Dim ExtraCounterSum As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82369499)) + QueryValueInt(ip, comm, version, ResourceStrings.GetString(82369449))
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379679))
            ' DeviceState is read from the same key as in the other collectors, after all
            ' counters.
            DeviceState = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))
            Select Case DeviceState
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The layout of these seven lines matches CollectExtendedData's: the same separator,
            ' the same label keys and the same order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(TotalPrintCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(TotalPrintCounter_color_box))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(TotalPrintCounter_mono_box))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(ColorSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(MonoSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(TotalSubCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(ExtraCounterSum))

            ' The device name check and the three difference lines work as in CollectExtendedData.
            ' Only a name equal to the resource after upper-casing adds them.
            Dim isMatchingDevice As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580))
            If isMatchingDevice Then
                ' With a mono box of 800 and a mono sub-counter of 850, MonoDifference is -50 and
                ' is written with its sign.
                Dim TotalDifference As Integer = TotalPrintCounter - TotalSubCounter
                Dim ColorDifference As Integer = TotalPrintCounter_color_box - ColorSubCounter
                Dim MonoDifference As Integer = TotalPrintCounter_mono_box - MonoSubCounter
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82379870) & CStr(TotalDifference))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380173) & CStr(ColorDifference))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_e_Hora_do_Scaneamento & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380147) & CStr(MonoDifference))
            End If
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379655))

            ' Basic stops after the eight toner and drum entries. Its toner calls use the same
            ' keys, colours and order as CollectExtendedData's first four calls.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)
            ' The four drum calls use the same query keys as CollectLegacyData's drum calls, each
            ' paired with _dh.Drum_Photoconductor.
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, SourceName, StatusRet, _deviceSerial, model)
            PollPrinterStatus(ip, comm, version, Data_e_Hora_do_Syslog, TotalPrintCounter, TotalPrintCounter_mono_box, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, SourceName, StatusRet, _deviceSerial, model)

            ' Both values are replaced on every run, after all supply polls and before the saves.
            ' An SnmpException here still reaches the outer handler.
            Alertas = GetDeviceAlerts(ip, comm, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, model, _deviceName, _deviceSerial, TotalPrintCounter)

            ' If WriteXMLData throws, SaveInventoryReport does not run for this poll. The failure is
            ' written to _errorLog instead of reaching the outer handler.
            Try
                ' If WriteXMLData and SaveInventoryReport both succeed, _errorLog gets nothing
                ' from this poll.
                WriteXMLData(ip, comm, version, StatusRet, SourceName, model, Data_e_Hora_do_Scaneamento)

                SaveInventoryReport(_deviceName, _deviceSerial, Data_e_Hora_do_Scaneamento, StatusRet, SourceName, model, Device_Model2, SDeviceName, String.Empty, HRS_OF.Replace(","c, "#"c), HRS_IND1.Replace(","c, "#"c), ip, HRS_IND2.Replace(","c, "#"c), EventCategory, EventSource)
            Catch ex As Exception
                ' The error block has the same four-line shape as in CollectExtendedData, so a log
                ' holding entries from both collectors keeps one layout.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs once per failed save attempt, right after its four lines are
                ' added.
                GravaLogError()
            End Try

        Catch pe As SnmpSharpNet.SnmpException
            ' The trace carries this collector's source tag, so a failure here can be told apart
            ' from the same failure in the other two.
            _logger.TraceLog(ResourceStrings.GetString(82360800), ResourceStrings.GetString(82379631) & pe.Message)
        End Try
    End Sub
End Class
