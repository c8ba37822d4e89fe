' Reads one printer's identity fields, page counters and supply status over SNMP and turns them
' into report lines, status polls, alert and event lists, an XML document and an inventory record.
' The three methods follow the same path: clear the shared line lists, query text values, query
' integer counters, append one line per value to _reportLines, call PollPrinterStatus once per
' item, read alerts and events, then write the XML and the inventory record. They differ in which
' counters they read and how they combine them: one adds pairs of queries, one subtracts counters
' from each other, one reads a single summed pair. All results go into class fields such as
' _reportLines, Alertas, Eventos and _errorLog rather than return values. Because each call clears
' those lists, calls for different devices must not overlap, and _deviceName and _deviceSerial
' must already hold the current device before a call.
Imports TorneRo.Resources.Library.BaseClasses
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Utilities
Imports TorneRo.Resources.Library.Enumerations
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarações"

#End Region

    ''' <summary>
    ''' Gathers the widest counter set: seven single counters, three values that each add two
    ''' separate queries, ten report lines and twelve status polls, including fuser, waste toner and
    ''' two further parts. address, strCommunity and ActualPath go unchanged to every query, so all
    ''' reads target the same device. IpInRange is accepted but not read in this body.
    ''' </summary>
    Private Sub ReadDeviceCountersFull(ByVal address As String, ByVal strCommunity As String, ByVal ActualPath As String, ByVal IpInRange As Boolean)

        ' The outer block catches only SnmpException. Any other exception type raised by a query,
        ' by report building or by a status poll leaves the method and reaches the caller.
        ' Failures in the final write step are handled by the inner block instead.
        Try

            ' Every trace in this method passes the same first argument, and customerName below is
            ' set to that same string. Log entries and records from this method therefore share
            ' one tag, and the second arguments mark the progress stages.
            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379739))
            ' All three methods set DeviceHomolog to the same fixed string before any query, so it
            ' keeps that value even when a later query throws.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared lists are emptied first so that lines kept from a previous device cannot
            ' mix into this one. _reportLines is refilled below, while _detailLines is only
            ' cleared in this method. If a query throws before the report lines are added,
            ' _reportLines stays empty.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379712))
            Dim toTable As String

            ' TypeDocument and customerName are fixed strings, not device replies. Both are passed
            ' to every status poll, to WriteXMLData and to SaveInventoryReport.
            Dim TypeDocument As String = ResourceStrings.GetString(82364652)
            Dim customerName As String = ResourceStrings.GetString(82362259)
            ' toTable is read first because it becomes the fourth field of every report line. It
            ' is also passed to each status poll, to the event reader, to WriteXMLData and to
            ' SaveInventoryReport.
            toTable = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82390088))
            Dim name As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82439233))
            Dim para As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442456))
            ' Every occurrence of a fixed resource string is removed from the reply before
            ' HexToString converts it. obj on the next line goes through the same two steps with a
            ' different query.
            Dim hPdl As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim obj As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons so that both separators split alike. For example,
            ' the reply "x,y;z" becomes "x;y;z", splits into three fields, and dirIP below takes
            ' "y".
            Dim v As String() = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A reply with fewer than two fields gives an empty dirIP.
            Dim dirIP As String = If(v.Length > 1, v(1), String.Empty)
            ' theDay is the date field of every report line and the date given to WriteXMLData and
            ' SaveInventoryReport. theTime goes only to PollPrinterStatus. Each reads DateTime.Now
            ' on its own and formats it with its own resource format string.
            Dim theDay As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim theTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' paper and button are fixed resource strings rather than queried values, and they are
            ' used only as the last two arguments to SaveInventoryReport.
            Dim paper As String = ResourceStrings.GetString(82443000)
            Dim button As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379703))

            ' Each counter comes from one integer query. counterA and counterC also go to every
            ' PollPrinterStatus call, and counterA also goes to the event reader, so changing
            ' either one affects more than the report.
            Dim counterA As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365557))
            Dim counterB As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365784))
            Dim counterC As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365748))
            ' sumA adds the results of two separate queries rather than reading a single value.
            ' For example, replies of 1200 and 300 give 1500. sumB and sumTotal are built the same
            ' way, each from its own pair.
            Dim sumA As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365965)) + QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366438))
            Dim sumB As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366932)) + QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366880))
            Dim counterD As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366089))
            Dim counterE As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366001))
            Dim counterF As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366053))
            Dim counterG As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82439498))
            Dim sumTotal As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82364298)) + QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82364249))
            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379679))

            Dim strErrorLog As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442432))

            ' Each line joins the device name, serial, theDay and toTable with the same separator
            ' string, then adds a label string and the value: name, sep, serial, sep, day, sep,
            ' table, label, value. Lines are added in the fixed order shown, and counterC's line
            ' comes before counterB's.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82436922) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443870) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443894) & counterB)
            ' The two summed values and sumTotal get their own labels. This method adds ten lines
            ' in all, one for each value read or summed above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82437538) & sumA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82437526) & sumB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380239) & counterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380196) & counterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380222) & counterF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82381431) & counterG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82437485) & sumTotal)
            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379655))

            ' Twelve calls poll one item each. Between calls, only the three resource strings, the
            ' component member of _dh and the color member change. Toner comes first for black,
            ' cyan, magenta and yellow, then drums in the same color order, then fuser, waste
            ' toner and two parts that use Color_Na. The last two component members are passed
            ' through CStr, while the others are passed as they are.
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)

            ' Alertas comes from this class's own GetDeviceAlerts, which receives only the
            ' connection arguments. Eventos comes from the _deviceEvents object, which also
            ' receives toTable, the device name, serial and counterA. Both are stored in shared
            ' fields.
            Alertas = GetDeviceAlerts(address, strCommunity, ActualPath)
            Eventos = _deviceEvents.GetDeviceAlerts(address, strCommunity, ActualPath, toTable, _deviceName, _deviceSerial, counterA) '< INC0136210 - PROJETO ALERTAS >

            ' The inner block catches every exception type, so a failed write is logged and the
            ' method returns normally instead of reaching the outer handler. An SnmpException
            ' raised during writing is caught here, not by the outer SnmpException handler.
            Try

                ' The XML is written before the inventory record. If WriteXMLData throws,
                ' SaveInventoryReport is skipped.
                WriteXMLData(address, strCommunity, ActualPath, TypeDocument, customerName, toTable, theDay)
                ' Commas in hPdl, obj and name are replaced with "#" so that no comma from these
                ' device replies reaches SaveInventoryReport. The ninth argument is always an
                ' empty string, and dirIP may be empty when its reply had fewer than two fields.
                SaveInventoryReport(_deviceName, _deviceSerial, theDay, TypeDocument, customerName, toTable, dirIP, para, String.Empty, hPdl.Replace(","c, "#"c), obj.Replace(","c, "#"c), address, name.Replace(","c, "#"c), paper, button)

            Catch ex As Exception
                ' Each error entry is four lines: a separator string, a timestamped fixed message,
                ' a timestamped message with the exception text, and the separator again. The
                ' timestamps use the same format string as theDay. GravaLogError is called only
                ' after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This path traces the exception message under the method's tag and writes nothing to
            ' _errorLog. Whatever was already stored in _reportLines or other fields before the
            ' failure is left as it was.
            _logger.TraceLog(ResourceStrings.GetString(82362259), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads seven single counters and reports three differences between them, plus one total built
    ''' from a pair of queries that the other two methods do not use. It adds eleven report lines
    ''' and polls only toner and drum items, eight calls in all. For example, counterA 5000 and
    ''' counterD 1200 give diffAD 3800. When the second counter is larger, the difference is
    ''' negative and is reported as it is.
    ''' </summary>
    Private Sub ReadDeviceCountersDelta(ByVal address As String, ByVal strCommunity As String, ByVal ActualPath As String, ByVal IpInRange As Boolean)

        Try

            ' Setup matches ReadDeviceCountersFull step for step: the same DeviceHomolog value,
            ' list clearing and identity queries. Only the tag passed first to every trace
            ' differs.
            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379712))
            Dim toTable As String

            Dim TypeDocument As String = ResourceStrings.GetString(82364652)
            ' customerName again equals this method's trace tag, so records written by this method
            ' carry a different customerName than those from the other two methods.
            Dim customerName As String = ResourceStrings.GetString(82362236)
            toTable = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82390088))
            Dim name As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82439233))
            Dim para As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442456))
            Dim hPdl As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim obj As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The same split applies as in ReadDeviceCountersFull: commas become semicolons, and
            ' dirIP takes the second field when there is one.
            Dim v As String() = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Here too a reply with fewer than two fields gives an empty dirIP.
            Dim dirIP As String = If(v.Length > 1, v(1), String.Empty)
            Dim theDay As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim theTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim paper As String = ResourceStrings.GetString(82443000)
            Dim button As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379703))

            ' Unlike ReadDeviceCountersFull, no summed pairs are queried here. The seven single
            ' counters use the same queries as in that method, so their report lines match it.
            Dim counterA As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365557))
            Dim counterB As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365784))
            Dim counterC As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365748))
            Dim counterD As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366089))
            Dim counterE As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366001))
            Dim counterF As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366053))
            Dim counterG As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82439498))
            ' Each difference uses two counters already read above, with no new query. diffBF
            ' pairs counterB with counterF, and diffCE pairs counterC with counterE. For example,
            ' counterB 900 and counterF 250 give diffBF 650.
            Dim diffAD As Integer = counterA - counterD
            Dim diffBF As Integer = counterB - counterF
            Dim diffCE As Integer = counterC - counterE
            ' sumTotal adds a pair of queries different from both the pair in
            ' ReadDeviceCountersFull and the pair in ReadDeviceCountersTotal, yet its report line
            ' uses the same total label as both.
            Dim sumTotal As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82369499)) + QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82369449))
            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379679))

            Dim strErrorLog As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442432))

            ' Eleven lines are added: the seven counters in the same order as
            ' ReadDeviceCountersFull, with counterC before counterB, then the three differences
            ' under their own labels, then the total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82436922) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443870) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443894) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380239) & counterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380196) & counterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380222) & counterF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82381431) & counterG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82379870) & diffAD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380173) & diffBF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380147) & diffCE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82437485) & sumTotal)
            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379655))

            ' Only eight polls run: four toner items, then four drum items. The drums come in the
            ' order black, yellow, magenta, cyan, which differs from the other two methods. No
            ' fuser, waste toner or CStr-converted items are polled here.
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)

            ' Alerts and events are read exactly as in ReadDeviceCountersFull, with counterA
            ' passed to the event reader.
            Alertas = GetDeviceAlerts(address, strCommunity, ActualPath)
            Eventos = _deviceEvents.GetDeviceAlerts(address, strCommunity, ActualPath, toTable, _deviceName, _deviceSerial, counterA) '< INC0136210 - PROJETO ALERTAS >

            ' Writing follows the same order and catch-all handling as in ReadDeviceCountersFull,
            ' so a failure in WriteXMLData also skips SaveInventoryReport here.
            Try

                WriteXMLData(address, strCommunity, ActualPath, TypeDocument, customerName, toTable, theDay)
                SaveInventoryReport(_deviceName, _deviceSerial, theDay, TypeDocument, customerName, toTable, dirIP, para, String.Empty, hPdl.Replace(","c, "#"c), obj.Replace(","c, "#"c), address, name.Replace(","c, "#"c), paper, button)

            Catch ex As Exception
                ' This produces the same four-line error entry as the other methods, and
                ' GravaLogError is called once after it is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is traced here. Any other exception from the queries or polls
            ' propagates to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82362236), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same seven single counters as the other methods, plus one total from a third pair
    ''' of queries, and adds eight report lines. It runs the same twelve status polls as
    ''' ReadDeviceCountersFull, in the same order.
    ''' </summary>
    Private Sub ReadDeviceCountersTotal(ByVal address As String, ByVal strCommunity As String, ByVal ActualPath As String, ByVal IpInRange As Boolean)

        Try

            ' The setup steps match the other two methods. This method's own tag is passed first
            ' to every trace and is also reused as customerName.
            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379712))
            Dim toTable As String

            Dim TypeDocument As String = ResourceStrings.GetString(82364652)
            ' This customerName value differs from the one set by the other two methods, so
            ' records from each method can be told apart by it.
            Dim customerName As String = ResourceStrings.GetString(82362200)
            toTable = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82390088))
            Dim name As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82439233))
            Dim para As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442456))
            ' hPdl and obj go through the same strip-then-convert steps as in the other methods,
            ' and later have their commas replaced before the inventory record.
            Dim hPdl As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim obj As String = HexToString(QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim v As String() = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A reply with fewer than two fields gives an empty dirIP.
            Dim dirIP As String = If(v.Length > 1, v(1), String.Empty)
            Dim theDay As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim theTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim paper As String = ResourceStrings.GetString(82443000)
            Dim button As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379703))

            ' These seven queries are the same as in the other methods. Again, counterA and
            ' counterC feed every status poll, and counterA feeds the event reader.
            Dim counterA As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365557))
            Dim counterB As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365784))
            Dim counterC As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365748))
            Dim counterD As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366089))
            Dim counterE As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366001))
            Dim counterF As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366053))
            Dim counterG As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82439498))
            ' sumTotal adds its own pair of queries. For example, replies of 40000 and 2500 give
            ' 42500, which is reported under the same total label the other methods use.
            Dim sumTotal As Integer = QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82365696)) + QueryValueInt(address, strCommunity, ActualPath, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379679))

            Dim strErrorLog As String = QueryValueText(address, strCommunity, ActualPath, ResourceStrings.GetString(82442432))

            ' Eight lines are added: the seven counters in the shared order, with counterC before
            ' counterB, then the total. There are no summed-pair or difference lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82436922) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443870) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82443894) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380239) & counterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380196) & counterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82380222) & counterF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82381431) & counterG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & theDay & ResourceStrings.GetString(82438990) & toTable & ResourceStrings.GetString(82437485) & sumTotal)
            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379655))

            ' These twelve polls match ReadDeviceCountersFull call for call. Toner and drums go
            ' black, cyan, magenta, yellow, followed by fuser, waste toner and the two
            ' CStr-converted items with Color_Na.
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)
            PollPrinterStatus(address, strCommunity, ActualPath, theTime, counterA, counterC, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, customerName, TypeDocument, _deviceSerial, toTable)

            ' Alertas and Eventos are filled as in the other methods, overwriting whatever values
            ' the previous call left in them.
            Alertas = GetDeviceAlerts(address, strCommunity, ActualPath)
            Eventos = _deviceEvents.GetDeviceAlerts(address, strCommunity, ActualPath, toTable, _deviceName, _deviceSerial, counterA) '< INC0136210 - PROJETO ALERTAS >

            ' A failure from either write call is caught below and logged to _errorLog, so this
            ' method returns normally after a write error.
            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped and the failure is
                ' logged below.
                WriteXMLData(address, strCommunity, ActualPath, TypeDocument, customerName, toTable, theDay)
                SaveInventoryReport(_deviceName, _deviceSerial, theDay, TypeDocument, customerName, toTable, dirIP, para, String.Empty, hPdl.Replace(","c, "#"c), obj.Replace(","c, "#"c), address, name.Replace(","c, "#"c), paper, button)

            Catch ex As Exception
                ' The four-line error entry is the same as in the other methods: a separator, a
                ' timestamped fixed message, a timestamped exception message, and the separator
                ' again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from the queries or polls ends the method here with a trace under
            ' this method's tag. Report lines already added stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82362200), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
