' Four private readers poll one device over SNMP through QueryValueText and QueryValueInt. Each
' one builds report lines from the replies, polls supply levels, gathers alerts and events, and
' then writes XML data and an inventory record. They share instance state. Every reader sets
' DeviceHomolog, clears _reportLines and _detailLines, reads _deviceName, _deviceSerial, _dh and
' _deviceEvents, and replaces Alertas and Eventos, so each run overwrites what the previous reader
' left. The order is the same in all four: identity queries, counter queries, report lines,
' PollPrinterStatus calls, alerts and events, then WriteXMLData before SaveInventoryReport. They
' differ in which counters they read, how many supplies they poll, and whether the final write and
' save have their own handler that records failures in _errorLog.
Partial Public Class GetData
	Inherits Object

    ''' <summary>
    ''' Reads a device whose supply polling covers two entries, both under the black color key. A
    ''' total, four more counter values and a derived difference go into six report lines before
    ''' supplies, alerts, events, XML data and the inventory record follow. The report lines are
    ''' built only from values queried earlier, and WriteXMLData runs only after every poll has
    ''' finished.
    ''' </summary>
    Private Sub ReadMonochromeSupplies(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal bResp As Boolean)
        ' An SnmpException from any query ends the method at that point, so the counters, report
        ' lines, polls and save after the failing query are all skipped for this run.
        Try
            ' Trace entries here use the same first tag as sHomolog below, so a log entry can be
            ' matched to the record this reader stores.
            _logger.TraceLog(ResourceStrings.GetString(82361972), ResourceStrings.GetString(82379739))
            ' DeviceHomolog gets the same resource value in all four readers and is set before any
            ' network query, so it is in place even when the first query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are cleared before anything is queried, so lines from an earlier device
            ' never mix with this one. If a query fails partway, the lists hold only what this run
            ' added before the failure.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82367876), ResourceStrings.GetString(82379712))
            Dim bModelo, sDataLeitura As String
            Dim iTotal As Integer
            Dim s_Function As String
            Dim sDeviceType As String = ResourceStrings.GetString(82364652)
            ' sHomolog is passed to every poll, to WriteXMLData and to the save, so it tags
            ' everything this reader produces.
            Dim sHomolog As String = ResourceStrings.GetString(82361972)
            ' The model reply is queried once and reused in every report line, every
            ' PollPrinterStatus call, the event fetch, WriteXMLData and SaveInventoryReport.
            bModelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))
            Dim sDatatmp As String
            Dim iPartial, iDifference As Integer
            ' bSerial is the serial the device reports. Report lines and polls use _deviceSerial
            ' instead, and bSerial reaches only the saved record.
            Dim bSerial As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim sSystem As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            ' Every occurrence of a resource-defined substring is removed from the raw reply
            ' before HexToString converts what is left. bChip and bData feed only the saved
            ' record, after their commas are replaced.
            Dim bChip As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bData As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DataHora() As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Commas become semicolons before the split, so both count as separators. For "a,b;c"
            ' the split gives three parts, and the second, "b", is kept. If the reply has no
            ' separator, dataHoraPart2 is empty.
            Dim dataHoraPart2 As String = If(DataHora.Length > 1, DataHora(1), String.Empty)
            ' Two timestamps come from separate DateTime.Now calls in two formats. sDataLeitura
            ' goes into the report lines, WriteXMLData and the save, and sDatatmp goes only to
            ' PollPrinterStatus. Near a second boundary the two calls can give different seconds.
            sDataLeitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sDatatmp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' sExtra1 and sExtra2 are fixed resource values used only as the last two save
            ' arguments. This reader and ReadBasicSupplies share one pair, and the other two
            ' readers share a different pair.
            Dim sExtra1 As String = ResourceStrings.GetString(82439336)
            Dim sExtra2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361972), ResourceStrings.GetString(82379703))
            ' iTotal comes from the same resource query in all four readers. Here it fills the
            ' first report line, is passed as both counts to each PollPrinterStatus call, and goes
            ' to the event fetch.
            iTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            Dim iCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82369225))
            Dim iCount2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365965))
            ' iCount3 adds two separate replies. Under Visual Basic's default overflow checking, a
            ' sum past the Integer range, such as 2,000,000,000 plus 500,000,000, throws
            ' OverflowException before any report line is added.
            Dim iCount3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82369499)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82369449))
            ' The partial counter is queried for every device and always gets its own report line.
            ' It changes iDifference only when the name test below passes.
            iPartial = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            iDifference = 0
            ' The upper-cased device name must equal a resource value exactly, or iDifference
            ' stays 0. For a match with iTotal 12000 and iPartial 9500, iDifference is 2500. If
            ' the partial counter exceeds the total, the result is negative and is reported that
            ' way. A Nothing _deviceName throws NullReferenceException here, which the
            ' SnmpException handler does not catch.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                iDifference = iTotal - iPartial
            End If
            _logger.TraceLog(ResourceStrings.GetString(82361972), ResourceStrings.GetString(82379679))
            s_Function = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            Select Case s_Function
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each report line joins device name, serial, read time and model with one shared
            ' separator resource. It then appends a per-counter label resource and the number from
            ' CStr, which adds no digit grouping, so a total of 12000 ends the line with the label
            ' followed by 12000. The six lines are added in a fixed order, total first.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82436922) & CStr(iTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437526) & CStr(iCount1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437538) & CStr(iCount2))
            ' The partial counter uses the same label resource as the counter queried with the
            ' same resource id in ReadColorSupplies and ReadExtendedCounters, so lines for that
            ' counter read alike across readers.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380239) & CStr(iPartial))
            ' The difference line is added for every device. It shows 0 when the name test above
            ' did not match.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82379870) & CStr(iDifference))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82396728) & CStr(iCount3))
            _logger.TraceLog(ResourceStrings.GetString(82361972), ResourceStrings.GetString(82379655))

            ' Each poll passes the connection values, sDatatmp, two counts, three resource strings
            ' specific to that supply, a supply kind from _dh and a color key from _dh. Here both
            ' counts are iTotal, and the two polls run in order, toner first and then drum.
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            ' Alertas is built from the connection values alone, while Eventos also gets the
            ' model, name, serial and iTotal. Both are replaced on every run that gets this far.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, bModelo, _deviceName, _deviceSerial, iTotal)

            ' WriteXMLData runs first, so if it throws, SaveInventoryReport never runs and the
            ' record is not stored. Neither call is wrapped here, and only an SnmpException from
            ' them would be caught below.
            WriteXMLData(ipAddress, community, version, sDeviceType, sHomolog, bModelo, sDataLeitura)

            ' Commas in the chip, data and serial values become '#' before saving, so none of
            ' these three puts a comma into the record. sSystem and the model go unchanged. dataHoraPart2
            ' cannot hold a comma or semicolon because it came from that split. The ninth argument
            ' is always empty.
            SaveInventoryReport(_deviceName, _deviceSerial, sDataLeitura, sDeviceType, sHomolog, bModelo, dataHoraPart2, sSystem, String.Empty, bChip.Replace(","c, "#"c), bData.Replace(","c, "#"c), ipAddress, bSerial.Replace(","c, "#"c), sExtra1, sExtra2)
        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled. Overflow and save exceptions reach the caller.
            ' Any report lines already added stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82361972), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a device polled under four color keys. A total and seven more counter values, one of
    ''' them a sum, go into eight report lines, and then thirteen supply polls run before alerts,
    ''' events and storage. Unlike the monochrome reader, the XML write and save have their own
    ''' handler, so their failures are recorded in _errorLog instead of leaving the method.
    ''' </summary>
    Private Sub ReadColorSupplies(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal bResp As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' As in the other readers, both lists are emptied before the first query, so a failed
            ' run leaves no lines from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379712))
            Dim bModelo As String
            Dim sDeviceType As String = ResourceStrings.GetString(82364652)
            ' sHomolog matches this reader's trace tag, so log entries and stored data carry the
            ' same value.
            Dim sHomolog As String = ResourceStrings.GetString(82361936)
            bModelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))
            ' iCount2 is declared beside iTotal because it is used twice: on its own report line
            ' and as the second count handed to every PollPrinterStatus call in this reader.
            Dim iTotal, iCount2 As Integer
            Dim sDatatmp, sDataLeitura, s_Function As String
            Dim bSerial As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim sSystem As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            Dim bChip As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bData As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DataHora() As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Same rule as the other readers: without a comma or semicolon, dataHoraPart2 is empty.
            Dim dataHoraPart2 As String = If(DataHora.Length > 1, DataHora(1), String.Empty)
            sDataLeitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sDatatmp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This pair of extra save values is shared with ReadExtendedCounters and differs from
            ' the pair used by the monochrome and basic readers.
            Dim sExtra1 As String = ResourceStrings.GetString(82443000)
            Dim sExtra2 As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379703))
            ' iTotal is the first report line, the first count for every poll, and the counter
            ' given to the event fetch.
            iTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            Dim iCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365784))
            iCount2 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365748))
            Dim iCount3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            Dim iCount4 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366001))
            Dim iCount5 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366053))
            Dim iCount6 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))
            ' iCount7 sums two replies. An Integer overflow here throws OverflowException before
            ' any report line is added, and neither handler in this method catches it, because the
            ' inner handler wraps only the write and save.
            Dim iCount7 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379679))
            s_Function = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            Select Case s_Function
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The report order differs from the query order: total first, then iCount2, then
            ' iCount1, then iCount3 through iCount7, each with its own label resource.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82436922) & CStr(iTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82443870) & CStr(iCount2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82443894) & CStr(iCount1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380239) & CStr(iCount3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380196) & CStr(iCount4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380222) & CStr(iCount5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82381431) & CStr(iCount6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437485) & CStr(iCount7))
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379655))

            ' Thirteen polls run in a fixed order: toner for black, cyan, magenta and yellow, drum
            ' for the same four colors, then five supplies under the Color_Na key. Every call
            ' passes iTotal and iCount2 as the two counts.
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            ' The last three supply kinds are converted with CStr before being passed, while the
            ' other kinds go in unchanged.
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), CStr(_dh.Xerox_Fan_Filter), _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            ' Alerts and events are fetched only after all thirteen polls have finished without an
            ' SnmpException.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, bModelo, _deviceName, _deviceSerial, iTotal)

            ' The inner handler catches every exception from WriteXMLData and SaveInventoryReport,
            ' including an SnmpException, so none of them reach the outer handler. A failure in
            ' WriteXMLData still skips SaveInventoryReport.
            Try
                WriteXMLData(ipAddress, community, version, sDeviceType, sHomolog, bModelo, sDataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, sDataLeitura, sDeviceType, sHomolog, bModelo, dataHoraPart2, sSystem, String.Empty, bChip.Replace(","c, "#"c), bData.Replace(","c, "#"c), ipAddress, bSerial.Replace(","c, "#"c), sExtra1, sExtra2)
            Catch exLog As Exception
                ' Four entries are appended in order: a separator line, a timestamped fixed
                ' message, a timestamped line with the exception text, and the separator again.
                ' GravaLogError is then called with these entries in place. An exception from
                ' GravaLogError itself leaves the method unless it is an SnmpException.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exLog.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' This entry is logged under the reader's own tag with the exception message. Report
            ' lines added before the failure stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82361936), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as ReadMonochromeSupplies but with different counter queries. A
    ''' total, two counters and one summed pair give four report lines, with no partial or
    ''' difference line. Two supply polls under the black key, alerts, events and an unguarded XML
    ''' write and save follow.
    ''' </summary>
    Private Sub ReadBasicSupplies(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal bResp As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379712))
            Dim bModelo, sDataLeitura As String
            Dim iTotal As Integer
            Dim s_Function As String
            Dim sDeviceType As String = ResourceStrings.GetString(82364652)
            ' sHomolog equals this reader's trace tag and is passed to both polls, WriteXMLData
            ' and the save.
            Dim sHomolog As String = ResourceStrings.GetString(82361917)
            bModelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))
            Dim sDatatmp As String
            Dim bSerial As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim sSystem As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            Dim bChip As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bData As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DataHora() As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' With one field (no comma or semicolon), dataHoraPart2 is empty.
            Dim dataHoraPart2 As String = If(DataHora.Length > 1, DataHora(1), String.Empty)
            sDataLeitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sDatatmp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The extra save values are the same pair the monochrome reader uses.
            Dim sExtra1 As String = ResourceStrings.GetString(82439336)
            Dim sExtra2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379703))
            iTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            ' iCount1 and the summed iCount3 use different query resources from the monochrome
            ' reader, but their report labels match that reader's first counter line and its last
            ' line.
            Dim iCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82362566))
            Dim iCount2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365965))
            ' This sum of two replies can overflow Integer and throw OverflowException before any
            ' report line is added. That exception is not an SnmpException, so it leaves the
            ' method.
            Dim iCount3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82370551)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82370499))
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379679))
            s_Function = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            Select Case s_Function
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Four lines are added in order: total, iCount1, iCount2 and the summed iCount3, each
            ' built the same way as in the other readers.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82436922) & CStr(iTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437526) & CStr(iCount1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437538) & CStr(iCount2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82396728) & CStr(iCount3))
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379655))

            ' Both polls pass iTotal as both counts, as in the monochrome reader, and both use the
            ' black color key.
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            ' Alertas and Eventos are replaced only if both polls finished without an
            ' SnmpException.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, bModelo, _deviceName, _deviceSerial, iTotal)

            ' A failure in WriteXMLData skips SaveInventoryReport. Neither call is wrapped, and
            ' any exception except SnmpException passes to the caller.
            WriteXMLData(ipAddress, community, version, sDeviceType, sHomolog, bModelo, sDataLeitura)

            SaveInventoryReport(_deviceName, _deviceSerial, sDataLeitura, sDeviceType, sHomolog, bModelo, dataHoraPart2, sSystem, String.Empty, bChip.Replace(","c, "#"c), bData.Replace(","c, "#"c), ipAddress, bSerial.Replace(","c, "#"c), sExtra1, sExtra2)
        Catch ex As SnmpSharpNet.SnmpException
            ' The message is logged under this reader's tag. Any lines already added stay in
            ' _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82361917), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the widest set of counters. A total and twelve more counter values, three of them sums
    ''' of two replies, give thirteen report lines, followed by twelve supply polls, alerts, events
    ''' and a guarded XML write and save. The poll list matches ReadColorSupplies except that the
    ''' last poll there is absent here.
    ''' </summary>
    Private Sub ReadExtendedCounters(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal bResp As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361881), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82360744), ResourceStrings.GetString(82379712))
            Dim bModelo, sDataLeitura As String
            Dim sDeviceType As String = ResourceStrings.GetString(82364652)
            ' sHomolog uses this reader's main trace tag and goes to every poll, WriteXMLData and
            ' the save.
            Dim sHomolog As String = ResourceStrings.GetString(82361881)
            bModelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))
            ' iCount2 is used on its own report line and as the second count in every
            ' PollPrinterStatus call here, as in ReadColorSupplies.
            Dim iTotal, iCount2 As Integer
            Dim sDatatmp, s_Function As String
            Dim bSerial As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim sSystem As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            Dim bChip As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bData As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DataHora() As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' DataHora(1) is the second field after a comma or semicolon. Without one,
            ' dataHoraPart2 is empty.
            Dim dataHoraPart2 As String = If(DataHora.Length > 1, DataHora(1), String.Empty)
            sDataLeitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sDatatmp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The extra save values are the same pair ReadColorSupplies uses.
            Dim sExtra1 As String = ResourceStrings.GetString(82443000)
            Dim sExtra2 As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82361881), ResourceStrings.GetString(82379703))
            iTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            ' iCount1 and iCount2 use the same query resources and labels as in ReadColorSupplies,
            ' and their lines appear in the same swapped order, iCount2 before iCount1.
            Dim iCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365784))
            iCount2 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365748))
            ' iCount3, iCount4 and iCount12 each add two replies. Any of these sums can overflow
            ' Integer and throw OverflowException before any report line is added, and neither
            ' handler here catches it.
            Dim iCount3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365965)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366438))
            Dim iCount4 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82363674)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82364150))
            ' iCount5 through iCount8 use the same query resources and label resources as iCount3
            ' through iCount6 in ReadColorSupplies, so these lines match across the two readers.
            Dim iCount5 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            Dim iCount6 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366001))
            Dim iCount7 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366053))
            Dim iCount8 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))
            Dim iCount9 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365938))
            Dim iCount10 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365889))
            Dim iCount11 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365852))
            Dim iCount12 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361881), ResourceStrings.GetString(82379679))
            s_Function = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            Select Case s_Function
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Thirteen lines are added in order: total, iCount2, iCount1, then iCount3 through
            ' iCount12.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82436922) & CStr(iTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82443870) & CStr(iCount2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82443894) & CStr(iCount1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437538) & CStr(iCount3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437526) & CStr(iCount4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380239) & CStr(iCount5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380196) & CStr(iCount6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380222) & CStr(iCount7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82381431) & CStr(iCount8))
            ' iCount9 shares its label resource with the monochrome difference line, but here the
            ' value is queried directly and not derived.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82379870) & CStr(iCount9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380173) & CStr(iCount10))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82380147) & CStr(iCount11))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDataLeitura & ResourceStrings.GetString(82438990) & bModelo & ResourceStrings.GetString(82437485) & CStr(iCount12))
            _logger.TraceLog(ResourceStrings.GetString(82361881), ResourceStrings.GetString(82379655))

            ' Twelve polls each pass iTotal and iCount2: toner and drum for four colors, then
            ' fuser, waste toner and two CStr-converted kinds under Color_Na.
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            PollPrinterStatus(ipAddress, community, version, sDatatmp, iTotal, iCount2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, sHomolog, sDeviceType, _deviceSerial, bModelo)
            ' Alertas and Eventos are replaced only after all twelve polls have finished.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, bModelo, _deviceName, _deviceSerial, iTotal)

            ' As in ReadColorSupplies, every exception from the write or save is caught here,
            ' including an SnmpException. A failure in WriteXMLData skips SaveInventoryReport.
            Try
                WriteXMLData(ipAddress, community, version, sDeviceType, sHomolog, bModelo, sDataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, sDataLeitura, sDeviceType, sHomolog, bModelo, dataHoraPart2, sSystem, String.Empty, bChip.Replace(","c, "#"c), bData.Replace(","c, "#"c), ipAddress, bSerial.Replace(","c, "#"c), sExtra1, sExtra2)
            Catch exLog As Exception
                ' The same four entries as in ReadColorSupplies are appended before GravaLogError
                ' is called. An exception from GravaLogError itself leaves the method unless it is
                ' an SnmpException.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exLog.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The failure is logged under this reader's tag with the exception message, and lines
            ' already added stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82361881), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
