' Reads identity values, page counters and supply levels from a networked printing device over
' SNMP, then turns them into report lines, supply polls, alerts, events and a saved inventory
' record. Each of the three Process methods works the same way: it empties the shared _reportLines
' and _detailLines lists, queries the device through QueryValueText and QueryValueInt, and adds
' one report line per counter. It then calls PollPrinterStatus once per supply before
' GetDeviceAlerts, the event lookup, WriteXMLData and SaveInventoryReport. ProcessInkDevice and
' ProcessInkDeviceAlt run identical steps and differ only in the resource string used as trace tag
' and TotalLife. ProcessTonerDevice adds summed counters and more supplies, and has its own guard
' around the final writes. Each outer Try catches only SnmpException, so other exception types
' raised outside the inner guards leave the method and reach its caller.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Fills the shared report state for a device whose four colour supplies are polled as
    ''' _dh.Solid_Ink, followed by a single _dh.Maintenance_Kit entry. Nothing is returned. On
    ''' success _reportLines holds ten lines, PollPrinterStatus has run five times, Alertas and
    ''' Eventos are replaced, and WriteXMLData and SaveInventoryReport have each run once.
    ''' </summary>
    Private Sub ProcessInkDevice(ByVal Ip As String, ByVal Community As String, ByVal SNMPVersion As String,
                                 ByVal Homol As Boolean)
        ' Lines already added to _reportLines stay there when an exception leaves this Try
        ' partway, whether it is caught below or passes to the caller.
        Try
            ' Every trace call in this method passes the same first argument, which is also the
            ' resource string that TotalLife takes below.
            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379739))
            ' DeviceHomolog gets the same resource string in all three methods of this file,
            ' before any device query runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are emptied before the first query, so after a full run _reportLines
            ' holds only this device's lines. If an SnmpException stops the method partway, the
            ' lists keep just the lines added before it.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379712))
            Dim Serial, DataHora As String
            ' DevInkUltraVioleta and TotalLife are fixed resource strings rather than device
            ' replies, and they reach every PollPrinterStatus call, WriteXMLData and
            ' SaveInventoryReport unchanged.
            Dim DevInkUltraVioleta As String = ResourceStrings.GetString(82364652)
            Dim TotalLife As String = ResourceStrings.GetString(82360346)
            ' Serial is the value the device reports, kept apart from the _deviceSerial field.
            ' Both go into every report line, the event lookup and the final writes, with
            ' _deviceSerial placed before DataHora and Serial after it.
            Serial = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82390088))
            Dim TotalImpTotal, TotalImpColor As Integer
            Dim DataCod, sModelo As String
            Dim TotalReplaceTonerBlack, TotalReplaceTonerCyan, TotalReplaceTonerMagenta, TotalReplaceTonerYellow As Integer
            ' Device_Model and NomeDevice are read as text. Only Device_Model has its commas
            ' turned into '#' before SaveInventoryReport, while NomeDevice is passed as read.
            Dim Device_Model As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82439233))
            Dim NomeDevice As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442456))
            ' Each occurrence of one resource string is stripped from the raw reply before
            ' HexToString converts what is left. HddSerial on the next line is read the same way,
            ' and both results later have commas changed to '#'.
            Dim EnderecoMac As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HddSerial As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons so a single Split treats both as separators, and
            ' element 1 is the second field. For example, "A;B,C" gives {"A","B","C"} and
            ' FwVersion "B". A reply with neither separator yields one element, and FwVersion
            ' is then empty.
            Dim FwVersions() As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim FwVersion As String = If(FwVersions.Length > 1, FwVersions(1), String.Empty)

            ' DateTime.Now is read twice with two different format strings. DataHora is stamped
            ' into each report line and passed to WriteXMLData and SaveInventoryReport, while
            ' DataCod goes only to the PollPrinterStatus calls.
            DataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataCod = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' sDeviceDescription and sHostNetbiosName come from resource strings, not from the
            ' device, and are used only as the last two SaveInventoryReport arguments.
            Dim sDeviceDescription As String = ResourceStrings.GetString(82443000)
            Dim sHostNetbiosName As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379703))
            ' TotalImpTotal and TotalImpColor must be read before the supply polls and the event
            ' call, which take them as arguments. Each counter reads 0 for an empty, non-numeric or
            ' out-of-range reply.
            TotalImpTotal = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365557))
            ' TotalImpMono and the three extra counters appear only in report lines. TotalImpTotal
            ' and TotalImpColor also feed PollPrinterStatus, and the total also goes to the event
            ' lookup.
            Dim TotalImpMono As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365784))
            TotalImpColor = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365748))
            Dim TotalImpExtra1 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368617))
            Dim TotalImpExtra2 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368581))
            Dim TotalImpExtra3 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368529))

            ' The four replacement counters start at 0, so any that the Try below leaves unread
            ' still hold a number when the report lines are built.
            TotalReplaceTonerBlack = 0
            TotalReplaceTonerCyan = 0
            TotalReplaceTonerMagenta = 0
            TotalReplaceTonerYellow = 0
            ' The four CInt conversions run in order, and the first failure skips the rest. For
            ' example, a cyan reply of "abc" throws InvalidCastException: black keeps its parsed
            ' value, and cyan, magenta and yellow stay 0. An empty reply also throws, and a
            ' decimal reply is rounded to even, so "12.5" gives 12. Because this Catch takes every
            ' Exception, an SnmpException from these four queries is logged here and the method
            ' goes on.
            Try
                TotalReplaceTonerBlack = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82370361)))
                TotalReplaceTonerCyan = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82370324)))
                TotalReplaceTonerMagenta = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366691)))
                TotalReplaceTonerYellow = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366654)))
            Catch ex As Exception
                ' The logged text is a fixed prefix followed by the exception message. No report
                ' line marks which counters fell back to 0.
                _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82366605) & ex.Message)
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379679))
            sModelo = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442432))
            If sModelo <> ResourceStrings.GetString(82437027) AndAlso sModelo <> ResourceStrings.GetString(82437019) AndAlso
               sModelo <> ResourceStrings.GetString(82437011) AndAlso sModelo <> ResourceStrings.GetString(82437003) Then
                If sModelo <> ResourceStrings.GetString(82436995) Then
                    'nao faz nada
                End If
            End If

            ' Every report line has the same shape: _deviceName, _deviceSerial and DataHora joined
            ' by one separator resource string, then Serial, then a per-counter label string and
            ' the number. A total of 15230 thus ends the first line with Serial, the label and
            ' then "15230". The ten lines keep a fixed order: total, mono, colour, the three extra
            ' counters, then the black, cyan, magenta and yellow replacement counts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82436922) & TotalImpTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443894) & TotalImpMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443870) & TotalImpColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363843) & TotalImpExtra1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363823) & TotalImpExtra2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363787) & TotalImpExtra3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366562) & TotalReplaceTonerBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366535) & TotalReplaceTonerCyan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366493) & TotalReplaceTonerMagenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366960) & TotalReplaceTonerYellow)
            ' Each of the five PollPrinterStatus calls that follow passes its own three resource
            ' strings and a _dh supply kind and colour. All five share DataCod, both page
            ' counters, TotalLife, DevInkUltraVioleta and both serials. The replacement counters
            ' read above are not passed to them.
            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379655))

            'Consumables and Kits
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                              _dh.Solid_Ink, _dh.Color_Black, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' The polls run in a fixed order, black, cyan, magenta and then yellow, so an
            ' exception thrown from one leaves the later supplies unpolled.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Solid_Ink, _dh.Color_Cyan, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                              _dh.Solid_Ink, _dh.Color_Magenta, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                              _dh.Solid_Ink, _dh.Color_Yellow, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' The maintenance kit is the only supply in this method polled with _dh.Color_Na as
            ' its colour.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                              _dh.Maintenance_Kit, _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)

            ' Two alert sources are kept apart. Alertas comes from this class's GetDeviceAlerts,
            ' which gets only connection details. Eventos comes from _deviceEvents, which also
            ' receives Serial, _deviceName, _deviceSerial and TotalImpTotal. If an SnmpException
            ' ends the method before this point, both fields keep their values from the previous
            ' run.
            Alertas = GetDeviceAlerts(Ip, Community, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, SNMPVersion, Serial, _deviceName, _deviceSerial, TotalImpTotal)
            ' WriteXMLData runs before SaveInventoryReport. Unlike in ProcessTonerDevice, neither
            ' call has a guard beyond the outer SnmpException catch.
            WriteXMLData(Ip, Community, SNMPVersion, DevInkUltraVioleta, TotalLife, Serial, DataHora)
            ' The ninth argument is String.Empty in this call. Commas in the MAC address,
            ' HddSerial and Device_Model become '#', so "AA,BB" is saved as "AA#BB". FwVersion and
            ' NomeDevice are passed as read.
            SaveInventoryReport(_deviceName, _deviceSerial, DataHora, DevInkUltraVioleta, TotalLife, Serial, FwVersion, NomeDevice, String.Empty,
                                        EnderecoMac.Replace(","c, "#"c), HddSerial.Replace(","c, "#"c), Ip, Device_Model.Replace(","c, "#"c),
                                        sDeviceDescription, sHostNetbiosName)
        Catch ex As SnmpException
            ' After logging, the method returns normally, and the caller gets no return value that
            ' shows the run was cut short.
            _logger.TraceLog(ResourceStrings.GetString(82360346), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same steps as ProcessInkDevice, in the same order and with the same resource ids
    ''' for queries, labels and supplies. The only difference is the resource string used as the
    ''' trace tag and as TotalLife. Keep the two methods in step when editing either, or their
    ''' output will drift apart.
    ''' </summary>
    Private Sub ProcessInkDeviceAlt(ByVal Ip As String, ByVal Community As String, ByVal SNMPVersion As String,
                                    ByVal Homol As Boolean)
        Try
            ' This trace tag, also used for TotalLife below, is what sets this method's output
            ' apart from ProcessInkDevice's.
            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379712))
            Dim Serial, DataHora As String
            Dim DevInkUltraVioleta As String = ResourceStrings.GetString(82364652)
            ' TotalLife takes this method's trace-tag string, so the PollPrinterStatus calls,
            ' WriteXMLData and SaveInventoryReport receive a different value here than in
            ' ProcessInkDevice.
            Dim TotalLife As String = ResourceStrings.GetString(82360327)
            Serial = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82390088))
            Dim TotalImpTotal, TotalImpColor As Integer
            Dim DataCod, sModelo As String
            Dim TotalReplaceTonerBlack, TotalReplaceTonerCyan, TotalReplaceTonerMagenta, TotalReplaceTonerYellow As Integer
            Dim Device_Model As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82439233))
            Dim NomeDevice As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442456))
            Dim EnderecoMac As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HddSerial As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This uses the same split as ProcessInkDevice, so FwVersion is empty when the reply
            ' holds no comma or semicolon.
            Dim FwVersions() As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim FwVersion As String = If(FwVersions.Length > 1, FwVersions(1), String.Empty)

            DataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataCod = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim sDeviceDescription As String = ResourceStrings.GetString(82443000)
            Dim sHostNetbiosName As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379703))
            TotalImpTotal = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365557))
            Dim TotalImpMono As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365784))
            TotalImpColor = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365748))
            Dim TotalImpExtra1 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368617))
            Dim TotalImpExtra2 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368581))
            Dim TotalImpExtra3 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82368529))

            ' As in ProcessInkDevice, zeroing first means that a failed conversion leaves that
            ' counter and the ones after it at 0 in the report lines.
            TotalReplaceTonerBlack = 0
            TotalReplaceTonerCyan = 0
            TotalReplaceTonerMagenta = 0
            TotalReplaceTonerYellow = 0
            ' Any Exception is caught and traced here, including an SnmpException from these four
            ' queries, so the method still goes on to build the report lines.
            Try
                TotalReplaceTonerBlack = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82370361)))
                TotalReplaceTonerCyan = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82370324)))
                TotalReplaceTonerMagenta = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366691)))
                TotalReplaceTonerYellow = CInt(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366654)))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82366605) & ex.Message)
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379679))
            sModelo = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442432))
            If sModelo <> ResourceStrings.GetString(82437027) AndAlso sModelo <> ResourceStrings.GetString(82437019) AndAlso
               sModelo <> ResourceStrings.GetString(82437011) AndAlso sModelo <> ResourceStrings.GetString(82437003) Then
                If sModelo <> ResourceStrings.GetString(82436995) Then
                    'nao faz nada
                End If
            End If

            ' These ten report lines match ProcessInkDevice in shape, labels and order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82436922) & TotalImpTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443894) & TotalImpMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443870) & TotalImpColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363843) & TotalImpExtra1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363823) & TotalImpExtra2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82363787) & TotalImpExtra3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366562) & TotalReplaceTonerBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366535) & TotalReplaceTonerCyan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366493) & TotalReplaceTonerMagenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82366960) & TotalReplaceTonerYellow)
            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379655))

            'Consumables and Kits
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                              _dh.Solid_Ink, _dh.Color_Black, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Solid_Ink, _dh.Color_Cyan, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                              _dh.Solid_Ink, _dh.Color_Magenta, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                              _dh.Solid_Ink, _dh.Color_Yellow, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' The last poll is the maintenance kit with _dh.Color_Na, as in ProcessInkDevice.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                              _dh.Maintenance_Kit, _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)

            ' Both alert fields are overwritten only when the method reaches this point.
            Alertas = GetDeviceAlerts(Ip, Community, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, SNMPVersion, Serial, _deviceName, _deviceSerial, TotalImpTotal)
            WriteXMLData(Ip, Community, SNMPVersion, DevInkUltraVioleta, TotalLife, Serial, DataHora)
            ' Neither final write is guarded here, so a non-SNMP exception from them leaves the
            ' method, as in ProcessInkDevice.
            SaveInventoryReport(_deviceName, _deviceSerial, DataHora, DevInkUltraVioleta, TotalLife, Serial, FwVersion, NomeDevice, String.Empty,
                                        EnderecoMac.Replace(","c, "#"c), HddSerial.Replace(","c, "#"c), Ip, Device_Model.Replace(","c, "#"c),
                                        sDeviceDescription, sHostNetbiosName)
        Catch ex As SnmpException
            ' The trace carries the exception message after a fixed prefix, and the method then
            ' returns normally.
            _logger.TraceLog(ResourceStrings.GetString(82360327), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the report for a toner device. Unlike the ink methods, it reads no replacement
    ''' counters and adds three counters that are each the sum of two queries. It also writes three
    ''' extra lines for one device name, polls twelve supplies, and guards the final XML and
    ''' inventory writes with its own catch. On success _reportLines holds nine lines, or twelve
    ''' when the name check matches.
    ''' </summary>
    Private Sub ProcessTonerDevice(ByVal Ip As String, ByVal Community As String, ByVal SNMPVersion As String,
                                   ByVal Homol As Boolean)
        Try
            ' Every trace in this method uses this tag, which is the same string TotalLife takes
            ' below.
            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379712))
            Dim Serial As String
            Dim TotalImpTotal As Integer
            Dim DevInkUltraVioleta As String = ResourceStrings.GetString(82364652)
            Dim TotalLife As String = ResourceStrings.GetString(82361201)
            Serial = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82390088))
            Dim DataHora As String
            Dim TotalImpColor As Integer
            Dim DataCod, sModelo As String
            Dim TotalImpMono As Integer
            Dim Device_Model As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82439233))
            Dim NomeDevice As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442456))
            Dim EnderecoMac As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HddSerial As String = HexToString(QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This uses the same split as ProcessInkDevice, so FwVersion is empty when the reply
            ' holds no comma or semicolon.
            Dim FwVersions() As String = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim FwVersion As String = If(FwVersions.Length > 1, FwVersions(1), String.Empty)

            DataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataCod = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim sDeviceDescription As String = ResourceStrings.GetString(82443000)
            ' sHostNetbiosName uses a different resource string here than in the two ink methods,
            ' so toner inventory records carry a different value in that field.
            Dim sHostNetbiosName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379703))
            ' This method reads no replacement counters; its report holds the summed counters
            ' built below instead.
            TotalImpTotal = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365557))
            TotalImpMono = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365784))
            TotalImpColor = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365748))
            ' The three extra counters use different resource ids from the ink methods, and their
            ' report lines carry different label strings.
            Dim TotalImpExtra1 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366053))
            Dim TotalImpExtra2 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366001))
            Dim TotalImpExtra3 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366089))
            ' Each combined counter adds two separate queries. Replies of 1200 and 300 give 1500,
            ' and a reply read as 0 leaves the other value unchanged. With VB's default overflow
            ' checking, a sum past Integer.MaxValue throws OverflowException, which the
            ' SnmpException catch does not handle.
            Dim TotalImpCombined1 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82364298)) +
                                               QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82364249))
            Dim TotalImpCombined2 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82365965)) +
                                               QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366438))
            Dim TotalImpCombined3 As Integer = QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366932)) +
                                               QueryValueInt(Ip, Community, SNMPVersion, ResourceStrings.GetString(82366880))

            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379679))
            sModelo = QueryValueText(Ip, Community, SNMPVersion, ResourceStrings.GetString(82442432))
            If sModelo <> ResourceStrings.GetString(82437027) AndAlso sModelo <> ResourceStrings.GetString(82437019) AndAlso
               sModelo <> ResourceStrings.GetString(82437011) AndAlso sModelo <> ResourceStrings.GetString(82437003) Then
                If sModelo <> ResourceStrings.GetString(82436995) Then
                    'nao faz nada
                End If
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82436922) & TotalImpTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443894) & TotalImpMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82443870) & TotalImpColor)
            ' The upper-cased _deviceName must equal the resource string exactly, so case is
            ' ignored only on the device-name side, and ToUpper uses the current culture. A
            ' Nothing _deviceName would throw NullReferenceException here. When the name matches,
            ' three more lines repeat the total, mono and colour values under other labels.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82406358)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                                 ResourceStrings.GetString(82379870) & TotalImpTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                                 ResourceStrings.GetString(82380173) & TotalImpMono)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                                 ResourceStrings.GetString(82380147) & TotalImpColor)
            End If
            ' These six lines are added every time, in this order: second combined counter, third
            ' combined counter, the three extra counters, and the first combined counter last.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82437538) & TotalImpCombined2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82437526) & TotalImpCombined3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82380222) & TotalImpExtra1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82380196) & TotalImpExtra2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82380239) & TotalImpExtra3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial &
                             ResourceStrings.GetString(82437485) & TotalImpCombined1)
            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379655))

            'Consumables and Kits
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                              _dh.Toner, _dh.Color_Black, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Toner, _dh.Color_Cyan, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                              _dh.Toner, _dh.Color_Magenta, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                              _dh.Toner, _dh.Color_Yellow, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' The four drum polls come after the four toner polls. The black drum reuses the three
            ' resource strings that the ink methods pass for the maintenance kit.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                              _dh.Drum_Photoconductor, _dh.Color_Black, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                              _dh.Drum_Photoconductor, _dh.Color_Cyan, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                              _dh.Drum_Photoconductor, _dh.Color_Magenta, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                              _dh.Drum_Photoconductor, _dh.Color_Yellow, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' Fuser and waste toner are polled with _dh.Color_Na, as are the two CStr-converted
            ' kinds that follow.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                              _dh.Fuser, _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557),
                              _dh.Waste_Toner, _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            ' These last two supply kinds go through CStr, which turns them into String before the
            ' call.
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925),
                              CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)
            PollPrinterStatus(Ip, Community, SNMPVersion, DataCod, TotalImpTotal, TotalImpColor,
                              ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257),
                              CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, TotalLife, DevInkUltraVioleta, _deviceSerial, Serial)

            ' Alertas and Eventos are filled the same way as in the ink methods and before the
            ' guarded writes below, so they are set even when a write fails.
            Alertas = GetDeviceAlerts(Ip, Community, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, SNMPVersion, Serial, _deviceName, _deviceSerial, TotalImpTotal)
            ' Only the XML and record writes are guarded here. A failure in either is logged and
            ' the method returns normally, and the report lines, alerts and events built above
            ' stay in place. If WriteXMLData throws, SaveInventoryReport does not run.
            Try
                WriteXMLData(Ip, Community, SNMPVersion, DevInkUltraVioleta, TotalLife, Serial, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, DevInkUltraVioleta, TotalLife, Serial, FwVersion, NomeDevice, String.Empty,
                                            EnderecoMac.Replace(","c, "#"c), HddSerial.Replace(","c, "#"c), Ip, Device_Model.Replace(","c, "#"c),
                                            sDeviceDescription, sHostNetbiosName)
            Catch ex As Exception
                ' The error entry is four lines: a framing string, a timestamped line, a
                ' timestamped line ending with ex.Message, and the framing string again. Each
                ' timestamp reads DateTime.Now afresh with the same format as DataHora, so it
                ' marks the failure time, not the collection time. GravaLogError is called only
                ' after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from the counter, report or poll steps lands here. One thrown by
            ' the final writes is caught by the inner Catch instead.
            _logger.TraceLog(ResourceStrings.GetString(82361201), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
