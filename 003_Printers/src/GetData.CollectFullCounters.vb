' Collects one printer's counters and supply levels over SNMP through three templates of
' increasing depth, and turns them into report lines, stored data, alerts and events. Each
' template stamps the collection date and time, clears the shared _reportLines and _detailLines
' buffers, and reads identity and counter values with QueryValueText and QueryValueInt. It then
' appends delimited report lines and polls each supply with PollSnmpDevice. Storage runs
' WriteXMLData before SaveInventoryReport, and only after that are Alertas and Eventos filled. An
' SnmpException that no inner handler catches is logged with the printer address and ends that
' template.
Imports SnmpSharpNet

Partial Public Class GetData


#Region "Declarations"

#End Region

#Region "Template functions"

    ''' <summary>
    ''' Runs the deepest template. Besides the total and its split, it finds indexed entries by type
    ''' code, sums two counters for each entry, sums the sheet entries and polls the largest set of
    ''' supplies. _deviceName and _deviceSerial must be set before the call, because every report
    ''' line and the storage and event calls read them. PrintAddr, PrintOID and PrintOIDValue pass
    ''' unchanged to every query and poll. Exceptions other than SnmpException that escape the inner
    ''' handlers propagate to the caller.
    ''' </summary>
    Private Sub CollectFullCounters(ByVal PrintAddr As String, ByVal PrintOID As String, ByVal PrintOIDValue As String)

        ' DeviceHomolog is assigned before the Try, so it keeps this value even when the
        ' collection then fails with an SNMP error.
        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            ' SnmpDate and SnmpHour come straight from resources, not from the clock; only
            ' CollectDate and CollectTime reflect the moment of collection.
            Dim SnmpDate As String = ResourceStrings.GetString(82443000)
            Dim SnmpHour As String = ResourceStrings.GetString(82437233)

            ' The date goes into every report line and both storage calls, while the time goes
            ' only to PollSnmpDevice; DateTime.Now is read separately for each.
            Dim CollectDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim CollectTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both buffers are instance state shared by all three templates, so they are emptied
            ' first to keep an earlier device's lines out of this run. If an SnmpException ends
            ' the run, they hold only the lines added before it.
            _reportLines.Clear()
            _detailLines.Clear()
            ' SerialNumber is the value read from the device, and it is kept apart from the
            ' _deviceSerial field that prefixes the report lines; both reach the storage calls.
            Dim SerialNumber As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82433742))
            Dim HostName As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439309))
            Dim CounterPageToner As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439279))
            Dim CounterPageNonPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439233))
            Dim CounterPageReportPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442456))
            ' These two stay empty in every template and are passed to SaveInventoryReport unchanged.
            Dim TonerNearEndMono As String = String.Empty
            Dim TonerNearEndColor As String = String.Empty

            ' CounterPageB is derived, not read: with a total of 1000 and CounterPageA of 400 it
            ' is 600. Nothing bounds the subtraction, so a CounterPageA above the total gives a
            ' negative figure.
            Dim CounterPageTotal As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82444192))
            Dim CounterPageA As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82440652))
            Dim CounterPageB As Integer = CounterPageTotal - CounterPageA

            ' These accumulators start at zero, so a list with no indexes reports 0 on its total,
            ' part and page lines.
            Dim CounterPageA3BW As Integer = 0
            Dim CounterPartA3BW As Integer = 0
            Dim CounterPartA4BW As Integer = 0
            Dim CounterPageA4BW As Integer = 0

            ' ArrayList stores the indexes as Object, so in the loops below Item is an Object and
            ' & turns it back into its decimal text when building each key.
            Dim ListCounterA3BW As New ArrayList
            Dim ListCounterA4BW As New ArrayList

            ' Scans up to 200 indexed entries and reads the type code at a resource prefix with
            ' the index appended. It records the index, not the code, in one of two lists; codes
            ' other than 67 and 68 are skipped and the scan goes on. Because the query sits inside
            ' the Try, an SnmpException here ends only the scan, not the template.
            For i As Integer = 1 To 200
                Dim TypeOfPage As Integer
                Try
                    TypeOfPage = CInt(QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379841) & i))
                    ' An index lands in at most one list, since each entry has a single code. For
                    ' example, codes 67, 68, 67 at indexes 1 to 3 give ListCounterA3BW = {1, 3}
                    ' and ListCounterA4BW = {2}.
                    If TypeOfPage.Equals(67) Then
                        ListCounterA3BW.Add(i)
                    End If
                    If TypeOfPage.Equals(68) Then
                        ListCounterA4BW.Add(i)
                    End If
                Catch ex As Exception
                    ' The first read that fails, or that CInt cannot convert (such as an empty or
                    ' non-numeric value), is traced and ends the scan. Indexes past that point are
                    ' never examined, and the lists keep the indexes recorded before it.
                    _logger.TraceLog(ResourceStrings.GetString(82438534), ResourceStrings.GetString(82379812) & ex.Message)
                    Exit For
                End Try
            Next

            ' Each recorded index is appended to a key prefix to read that entry. This loop sums
            ' the part counters and the next loop sums the page counters under another prefix, so
            ' with indexes {1, 3} the part sum is the reading at 1 plus the reading at 3. The same
            ' two prefixes are reused for the second list below.
            For Each Item In ListCounterA3BW
                CounterPartA3BW += QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379797) & Item)
            Next

            For Each Item In ListCounterA3BW
                CounterPageA3BW += QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82380264) & Item)
            Next

            ' The combined figure for the first list is part plus page; for example, parts of 120
            ' and pages of 880 give 1000.
            Dim CounterPageA3BWTotal As Integer = (CounterPageA3BW + CounterPartA3BW)

            For Each Item In ListCounterA4BW
                CounterPartA4BW += QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379797) & Item)
            Next

            For Each Item In ListCounterA4BW
                CounterPageA4BW += QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82380264) & Item)
            Next

            ' Same part-plus-page combination for the second list, built from the same two
            ' prefixes.
            Dim CounterPageA4BWTotal As Integer = (CounterPageA4BW + CounterPartA4BW)

            Dim CounterPageSheets As Integer = 0

            ' Sums up to 150 indexed sheet entries and stops at the first value CInt rejects, so a
            ' device with 12 entries contributes 12 readings and the loop ends on the 13th. Unlike
            ' the type scan, the query sits outside the Try, so an SnmpException from it escapes
            ' to the outer handler and ends the template.
            For i As Integer = 1 To 150
                Dim SheetValue As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82440447) & i)
                Try
                    CounterPageSheets += CInt(SheetValue)
                Catch
                    Exit For
                End Try
            Next

            ' The raw counter type is compared with five resource values, and the first equal case
            ' picks the TonerType text. When no case matches, TonerType stays empty and is stored
            ' that way by SaveInventoryReport.
            Dim TonerType As String = String.Empty
            Dim TypeOfTonerCounter As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442432))
            Select Case TypeOfTonerCounter
                Case ResourceStrings.GetString(82437027)
                    TonerType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerType = ResourceStrings.GetString(82436943)
            End Select

            ' ReportStatus is a fixed resource value, passed to every PollSnmpDevice call and to
            ' both storage calls.
            Dim ReportStatus As String = ResourceStrings.GetString(82439669)

            ' Every report line shares one prefix: device name, serial, collection date and host
            ' joined by the same separator. A label and the value follow, so only the last two
            ' parts change from line to line, and lines are kept in the order they are added.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82436922) & CounterPageTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82443894) & CounterPageB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82443870) & CounterPageA)
            ' Each list gets three lines: the combined total first, then the part sum, then the
            ' page sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380239) & CounterPageA3BWTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380222) & CounterPartA3BW)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380196) & CounterPageA3BW)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82379870) & CounterPageA4BWTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380173) & CounterPartA4BW)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380147) & CounterPageA4BW)
            ' The summed sheet entries close the counter lines of this template.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82437485) & CounterPageSheets)

            ' The sheet helper gets the same device name, serial, collection date and host that
            ' prefix the report lines above.
            LexmarkGetCounters_sheets(PrintAddr, PrintOIDValue, PrintOID, _deviceName, _deviceSerial, CollectDate, HostName)

            ' Each PollSnmpDevice call covers one supply, with four resource strings of its own
            ' and a _dh kind and color. The counters, collection time, serial, status and host
            ' repeat in every call. The calls run in sequence, so an SnmpException escaping one
            ' skips all later supplies, storage, alerts and events.
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577),
                        _dh.HCF_Maintenance_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427),
                        _dh.MPF_Maintenance_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789),
                        _dh.Maintenance_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            ' Supplies with colored variants are polled once for each color, black first, and each
            ' color's drum and toner are separate calls.
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436665), ResourceStrings.GetString(82437109), ResourceStrings.GetString(82437066), ResourceStrings.GetString(82436639),
                        _dh.Developer, _dh.Color_Black, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796),
                        _dh.Drum_Photoconductor, _dh.Color_Black, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736), ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160),
                        _dh.Toner, _dh.Color_Black, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098), ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028),
                        _dh.Color_Developer_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460), ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392),
                        _dh.Drum_Photoconductor, _dh.Color_Cyan, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441378), ResourceStrings.GetString(82441310), ResourceStrings.GetString(82441271), ResourceStrings.GetString(82443772),
                        _dh.Toner, _dh.Color_Cyan, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441228), ResourceStrings.GetString(82441658), ResourceStrings.GetString(82441618), ResourceStrings.GetString(82443627),
                        _dh.Fuser, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441578), ResourceStrings.GetString(82441496), ResourceStrings.GetString(82441968), ResourceStrings.GetString(82443995),
                        _dh.Drum_Photoconductor, _dh.Color_Magenta, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441928), ResourceStrings.GetString(82441823), ResourceStrings.GetString(82441783), ResourceStrings.GetString(82441889),
                        _dh.Toner, _dh.Color_Magenta, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82441743), ResourceStrings.GetString(82442130), ResourceStrings.GetString(82442090), ResourceStrings.GetString(82442212),
                        _dh.Waste_Toner, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82442050), ResourceStrings.GetString(82381001), ResourceStrings.GetString(82380961), ResourceStrings.GetString(82442011),
                        _dh.Drum_Photoconductor, _dh.Color_Yellow, SerialNumber, ReportStatus, _deviceSerial, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82380921), ResourceStrings.GetString(82380812), ResourceStrings.GetString(82381284), ResourceStrings.GetString(82380894),
                        _dh.Toner, _dh.Color_Yellow, SerialNumber, ReportStatus, _deviceSerial, HostName)

            ' A storage failure is logged and the collection still continues to alerts and events.
            ' If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                WriteXMLData(PrintAddr, PrintOID, PrintOIDValue, ReportStatus, SerialNumber, HostName, CollectDate)

                ' SaveInventoryReport receives the raw text counters read at the start rather than
                ' the integer sums built above, plus the fixed SnmpDate and SnmpHour.
                SaveInventoryReport(_deviceName, _deviceSerial, CollectDate, ReportStatus, SerialNumber, HostName,
                          CounterPageToner, CounterPageReportPrint,
                          TonerType, TonerNearEndColor,
                          TonerNearEndMono, PrintAddr,
                          CounterPageNonPrint, SnmpDate, SnmpHour)
            Catch ex As Exception
                ' The storage failure is written between two banner lines with a timestamp in the
                ' collection-date format. GravaLogError is called at once, before the alert and
                ' event queries run.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Reached after storage whether or not it succeeded. When an SnmpException ends the
            ' template earlier, neither Alertas nor Eventos is assigned, so both keep the values
            ' from the previous run.
            Alertas = GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue)

            ' The event query also receives the host, the device identity and the page total read
            ' above.
            Eventos = _deviceEvents.GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue, HostName, _deviceName, _deviceSerial, CounterPageTotal)
        Catch ex As SnmpException
            ' Only SnmpException is handled here. The entry records the printer address as well as
            ' the message so the failing device can be found; other exception types propagate to
            ' the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & PrintAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Middle template. It reads the total and two page groups, each built from two readings, and
    ''' reconciles the groups when they do not add up to the total. It also adds the sheet entries
    ''' and, for one device name, three extra counters, then polls three supplies. CounterPageA is
    ''' fixed at 0 here, so every poll receives zero for it.
    ''' </summary>
    Private Sub CollectBasicCounters(ByVal PrintAddr As String, ByVal PrintOID As String, ByVal PrintOIDValue As String)

        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            ' Declared without values, so these stay 0 unless the device-name check below assigns
            ' them; they are reported only under that same check.
            Dim SpecificCounter1 As Integer
            Dim SpecificCounter2 As Integer
            Dim SpecificCounter3 As Integer

            Dim SnmpDate As String = ResourceStrings.GetString(82443000)
            Dim SnmpHour As String = ResourceStrings.GetString(82437233)

            Dim CollectDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim CollectTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()
            ' Same identity and raw text reads as in the full template, in the same order and with
            ' the same keys.
            Dim SerialNumber As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82433742))
            Dim HostName As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439309))
            Dim CounterPageToner As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439279))
            Dim CounterPageNonPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439233))
            Dim CounterPageReportPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442456))
            Dim TonerNearEndMono As String = String.Empty
            Dim TonerNearEndColor As String = String.Empty

            Dim CounterPageTotal As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82444192))
            ' Held at 0 only to fill the PollSnmpDevice argument; this template reads no split of
            ' the total.
            Dim CounterPageA As Integer = 0

            ' Each group sums two readings; for example, 300 + 20 and 600 + 30 give groups of 320
            ' and 630.
            Dim CounterPageGroup1 As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379598)) +
                                               QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82444151))
            Dim CounterPageGroup2 As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379559)) +
                                               QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82380120))

            Dim CounterPageSheets As Integer = 0

            ' Same stop-at-first-unconvertible sheet scan as the full template, with the query
            ' again outside the Try.
            For i As Integer = 1 To 150
                Dim SheetValue As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82440447) & i)
                Try
                    CounterPageSheets += CInt(SheetValue)
                Catch
                    Exit For
                End Try
            Next

            Dim TonerType As String = String.Empty
            Dim TypeOfTonerCounter As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442432))
            Select Case TypeOfTonerCounter
                Case ResourceStrings.GetString(82437027)
                    TonerType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerType = ResourceStrings.GetString(82436943)
            End Select

            Dim ReportStatus As String = ResourceStrings.GetString(82439669)

            ' When the groups do not add to the total, Group2 is rebuilt from a different first
            ' reading plus the second reading used in Group1, and Group1 becomes the remainder, so
            ' the pair then sums to the total. With a total of 1000, groups of 320 and 630 (950)
            ' trigger this; a new Group2 of 700 sets Group1 to 300.
            If CounterPageGroup1 + CounterPageGroup2 <> CounterPageTotal Then
                Try
                    CounterPageGroup2 = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442601)) +
                                        QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82444151))
                    CounterPageGroup1 = CounterPageTotal - CounterPageGroup2
                    _logger.TraceLog(ResourceStrings.GetString(82380081), ResourceStrings.GetString(82380057) & HostName)
                Catch ex As Exception
                    ' If a fallback read throws, the original sums are kept and reported even
                    ' though they disagree with the total. A failing SNMP read is caught here as
                    ' an Exception rather than by the outer handler.
                    _logger.TraceLog(ResourceStrings.GetString(82380046), ResourceStrings.GetString(82380530) & ex.Message)
                End Try
            Else
                ' When the groups already match the total, only a trace with the host is written
                ' and the readings stay as they are.
                _logger.TraceLog(ResourceStrings.GetString(82380081), ResourceStrings.GetString(82380506) & HostName)
            End If

            ' String.Equals is an exact, case-sensitive match against one resource value. The
            ' second extra reading uses the same key as the fallback Group2 above.
            If _deviceName.Equals(ResourceStrings.GetString(82379918)) Then
                SpecificCounter1 = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442643))
                SpecificCounter2 = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442601))
                SpecificCounter3 = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82379896))
            End If

            ' Lines follow the full template's layout: the total first, then Group2, Group1 and
            ' the sheet sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82436922) & CounterPageTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82437526) & CounterPageGroup2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82437538) & CounterPageGroup1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82437485) & CounterPageSheets)

            ' The same device-name check is repeated, so the three extra lines appear only when
            ' their values were read and never as zeros for other devices.
            If _deviceName.Equals(ResourceStrings.GetString(82379918)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380494) & SpecificCounter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82380460) & SpecificCounter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82379870) & SpecificCounter3)
            End If

            LexmarkGetCounters_sheets(PrintAddr, PrintOIDValue, PrintOID, _deviceName, _deviceSerial, CollectDate, HostName)

            ' The three calls use the same resource strings as the first three in the full
            ' template; the first two carry different _dh kinds and colors, and the third is the
            ' same maintenance kit.
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577),
                        _dh.Image_Unit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427),
                        _dh.Toner, _dh.Color_Black, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789),
                        _dh.Maintenance_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            ' Same storage sequence and failure entry as in the full template.
            Try
                WriteXMLData(PrintAddr, PrintOID, PrintOIDValue, ReportStatus, SerialNumber, HostName, CollectDate)

                SaveInventoryReport(_deviceName, _deviceSerial, CollectDate, ReportStatus, SerialNumber, HostName,
                          CounterPageToner, CounterPageReportPrint,
                          TonerType, TonerNearEndColor,
                          TonerNearEndMono, PrintAddr,
                          CounterPageNonPrint, SnmpDate, SnmpHour)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in the full template, these are assigned only when no SnmpException ended the
            ' template earlier.
            Alertas = GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue)

            Eventos = _deviceEvents.GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue, HostName, _deviceName, _deviceSerial, CounterPageTotal)
        Catch ex As SnmpException
            ' Same SNMP failure entry as the full template, including the printer address.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & PrintAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Lightest template. It reads identity, the raw text counters and the total, writes a single
    ''' total line, then polls the same three supplies with the same strings, kinds and colors as
    ''' the basic template. Storage, alerts and events follow the same sequence and error handling
    ''' as the other two.
    ''' </summary>
    Private Sub CollectMinimalCounters(ByVal PrintAddr As String, ByVal PrintOID As String, ByVal PrintOIDValue As String)

        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            Dim SnmpDate As String = ResourceStrings.GetString(82443000)
            Dim SnmpHour As String = ResourceStrings.GetString(82437233)

            Dim CollectDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim CollectTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()
            Dim SerialNumber As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82433742))
            Dim HostName As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439309))
            Dim CounterPageToner As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439279))
            Dim CounterPageNonPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82439233))
            Dim CounterPageReportPrint As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442456))
            Dim TonerNearEndMono As String = String.Empty
            Dim TonerNearEndColor As String = String.Empty

            Dim CounterPageTotal As Integer = QueryValueInt(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82444192))
            ' Held at 0, as in the basic template, only to fill the poll argument.
            Dim CounterPageA As Integer = 0

            ' Same five-way toner-type mapping; with no match, TonerType stays empty.
            Dim TonerType As String = String.Empty
            Dim TypeOfTonerCounter As String = QueryValueText(PrintAddr, PrintOID, PrintOIDValue, ResourceStrings.GetString(82442432))
            Select Case TypeOfTonerCounter
                Case ResourceStrings.GetString(82437027)
                    TonerType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerType = ResourceStrings.GetString(82436943)
            End Select

            Dim ReportStatus As String = ResourceStrings.GetString(82439669)

            ' Only the total line is added, so after this template _reportLines holds one counter
            ' line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CollectDate & ResourceStrings.GetString(82438990) & HostName & ResourceStrings.GetString(82436922) & CounterPageTotal)

            ' The sheet helper still runs even though this template sums no sheet entries itself.
            LexmarkGetCounters_sheets(PrintAddr, PrintOIDValue, PrintOID, _deviceName, _deviceSerial, CollectDate, HostName)

            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577),
                        _dh.Image_Unit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427),
                        _dh.Toner, _dh.Color_Black, SerialNumber, ReportStatus, _deviceSerial, HostName)
            PollSnmpDevice(PrintAddr, PrintOID, PrintOIDValue, CollectTime, CounterPageTotal, CounterPageA,
                        ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789),
                        _dh.Maintenance_Kit, _dh.Color_Na, SerialNumber, ReportStatus, _deviceSerial, HostName)

            ' Same storage sequence as the other templates; a WriteXMLData failure also skips
            ' SaveInventoryReport here.
            Try
                WriteXMLData(PrintAddr, PrintOID, PrintOIDValue, ReportStatus, SerialNumber, HostName, CollectDate)

                SaveInventoryReport(_deviceName, _deviceSerial, CollectDate, ReportStatus, SerialNumber, HostName,
                          CounterPageToner, CounterPageReportPrint,
                          TonerType, TonerNearEndColor,
                          TonerNearEndMono, PrintAddr,
                          CounterPageNonPrint, SnmpDate, SnmpHour)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Assigned only when no SnmpException ended the template first; otherwise the previous
            ' values stay.
            Alertas = GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue)

            Eventos = _deviceEvents.GetDeviceAlerts(PrintAddr, PrintOID, PrintOIDValue, HostName, _deviceName, _deviceSerial, CounterPageTotal)
        Catch ex As SnmpException
            ' Same SNMP failure entry as the other templates, with the address and the message
            ' between banner lines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & PrintAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
