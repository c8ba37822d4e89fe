' Four private routines of GetData each poll one printer over SNMP and fill the object's report
' state, each for a different set of device values. Every routine takes the same path. It sets
' DeviceHomolog and clears _reportLines and _detailLines. It then reads text with QueryValueText
' and integers with QueryValueInt, using keys fetched from ResourceStrings, and adds one line per
' reported value to _reportLines. After that it calls PollPrinterStatus once per entry of a fixed
' list, replaces Alertas and Eventos, and hands the collected text to WriteXMLData and then
' SaveInventoryReport. The routines share those fields, so each call overwrites what the previous
' poll left; they differ in the keys read, the lines written, the PollPrinterStatus list and the
' handling of storage failures.
Imports TorneRo.Resources
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net.Sockets
Imports System.Text

Partial Public Class GetData


    ''' <summary>
    ''' Reads pageCount, sixteen numbered counters and two reported pair sums, writes nineteen lines
    ''' to _reportLines and makes ten PollPrinterStatus calls. It returns nothing; its results are
    ''' the shared fields it fills and whatever WriteXMLData and SaveInventoryReport keep. The
    ''' modelo, snmpComm and printerIP arguments are passed unchanged to every query and call, so
    ''' all reads in one run target the same printerIP with the same snmpComm.
    ''' </summary>
    Private Sub BuildFullReport(ByVal modelo As String, ByVal snmpComm As String, ByVal printerIP As String, ByVal activateTrapFinder As Boolean)

        Try

            ' This is the first of five progress markers (keys 82379739, 82379712, 82379703,
            ' 82379679, 82379655). All four routines log them in this order, each under its own
            ' first key, so the last marker in a trace shows which stage a poll reached before an
            ' SnmpException ended it.
            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is set before any device read, to the same resource string in all four
            ' routines. It therefore holds this value even when the poll fails at its first query.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists are emptied before the first SNMP read. If a read then throws,
            ' _reportLines holds only this poll's partial lines and never lines left from an
            ' earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379712))

            Dim serial, popDateTime As String
            ' status and contact are fixed strings, not device reads, and are passed unchanged to
            ' every PollPrinterStatus call, WriteXMLData and SaveInventoryReport. contact uses key
            ' 82362093, the same key this routine passes as the first argument of its trace calls;
            ' each other routine likewise pairs contact with its own trace key.
            Dim status As String = ResourceStrings.GetString(82364652)
            Dim contact As String = ResourceStrings.GetString(82362093)

            ' The device serial is read with key 82367466 here, while the other three routines use
            ' 82390088. It is written into every report line after popDateTime and passed to
            ' Eventos and to storage. It sits next to _deviceSerial, which comes from the object's
            ' state rather than from this read.
            serial = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367466))

            Dim pageCount, counter2 As Integer
            Dim strDateTime, statusT As String

            ' statusTemp and version are read once and used only when SaveInventoryReport is
            ' called at the end, where statusTemp has its commas turned into '#'.
            Dim statusTemp As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82439233))
            Dim version As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442456))
            ' Each description is read, then every occurrence of the resource string under key
            ' 82412121 is removed, and only then is the remainder passed to HexToString. If the
            ' reply does not contain that string, Replace returns it unchanged. Both description
            ' fields use the same removal key.
            Dim description As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim description2 As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim models() As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' The model reply is split on both commas and semicolons, and the second field is
            ' used. If the reply has no separator, Split gives one element and model is empty.
            ' For example, "A;B,C" gives {"A", "B", "C"} and model is "B".
            Dim model As String = If(models.Length > 1, models(1), String.Empty)

            ' DateTime.Now is read twice with two format keys. popDateTime goes into every report
            ' line, WriteXMLData and SaveInventoryReport, while strDateTime goes only to
            ' PollPrinterStatus. Because the clock is read separately for each, the two values can
            ' fall on different sides of a second boundary.
            popDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' logcommit and DHCP are constant resource strings handed to SaveInventoryReport, not
            ' device reads. BuildCounterReport2 uses the same two keys, BuildBlackReport and
            ' BuildTonerReport use 82439336 for logcommit, and BuildBlackReport alone uses
            ' 82437233 for DHCP.
            Dim logcommit As String = ResourceStrings.GetString(82443000)
            Dim DHCP As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379703))

            ' Integers are read in the order below, which is not the order the report lines are
            ' written further down. If one of these reads throws an SnmpException, every later
            ' read and every Add is skipped, so _reportLines stays empty after the Clear above.
            pageCount = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365784))
            counter2 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365748))

            ' total1 is built from its own two QueryValueInt calls on keys 82365965 and 82366438,
            ' and counter3 and counter4 below read the same keys again in separate calls. The
            ' report carries the sum and both parts, so changing one of these keys means changing
            ' it in both places, or total1 will no longer correspond to the two lines written
            ' after it.
            Dim total1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365965)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366438))
            Dim counter3 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365965))
            Dim counter4 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366438))

            ' total2 follows the same pattern as total1: keys 82366386 and 82366337 are read once
            ' for the sum and again for counter5 and counter6.
            Dim total2 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366386)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366337))
            Dim counter5 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366386))
            Dim counter6 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366337))

            Dim total3 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369499)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369449))

            ' counter7 to counter16 each come from one key. Several of these keys are read under
            ' other local names elsewhere in this class: 82366089, 82366001 and 82366053 are
            ' counter3, counter4 and counter5 in BuildCounterReport2, so a local's number says
            ' nothing about which device value it holds.
            Dim counter7 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366089))
            Dim counter8 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366053))
            Dim counter9 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366001))
            Dim counter10 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367425))
            Dim counter11 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367388))
            Dim counter12 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367339))
            Dim counter13 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365938))
            Dim counter14 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367302))
            Dim counter15 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367253))
            Dim counter16 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367712))

            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379679))

            statusT = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442432))

            ' Every report line has the same shape. _deviceName, _deviceSerial, popDateTime and
            ' serial are joined by the resource string under key 82438990, then comes a label
            ' string that differs per line, then the value. The integer is appended with &, which
            ' turns it into decimal text, so a pageCount of 1523 ends the line with "1523".
            ' Repeating the first four fields lets each line be read on its own.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82436922) & pageCount)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82443870) & counter2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82443894) & counter1)

            ' The sum and its two parts are written as three consecutive lines with labels
            ' 82437538, 82407803 and 82407778. The same pattern follows for total2 with its own
            ' three labels.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82437538) & total1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82407803) & counter3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82407778) & counter4)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82437526) & total2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82407848) & counter5)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82407824) & counter6)

            ' From here the lines do not follow counter numbering: counter9's line comes before
            ' counter8's, counter12's before counter11's, and counter16's before counter15's.
            ' Anything that reads _reportLines by position sees the order of these Add calls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367679) & counter7)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367651) & counter9)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367629) & counter8)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367604) & counter10)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367583) & counter12)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367548) & counter11)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367514) & counter13)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367494) & counter14)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367982) & counter16)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82367948) & counter15)

            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379655))

            ' Ten PollPrinterStatus calls follow. Each one passes the same connection arguments,
            ' strDateTime, pageCount, counter2, contact, status, _deviceSerial and serial, and
            ' differs in its three resource keys and its two _dh members. The calls run in
            ' sequence, so if one throws an SnmpException the later calls, Alertas, Eventos and
            ' storage are all skipped for this poll.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Toner, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                              _dh.Toner, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                              _dh.Toner, _dh.Color_Cyan, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885),
                              _dh.Toner, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292),
                              _dh.Toner, _dh.Color_Black_K2, contact, status, _deviceSerial, serial)
            ' This entry passes _dh.Waste_Toner with _dh.Color_Na. BuildTonerReport ties the key
            ' triple starting 82442826 to _dh.Drum_Photoconductor and _dh.Color_Black instead. The
            ' pairing of keys and _dh members is therefore set per routine and must be edited in
            ' each routine separately.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                              _dh.Waste_Toner, _dh.Color_Na, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                              _dh.Drum_Photoconductor, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                              _dh.Drum_Photoconductor, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                              _dh.Drum_Photoconductor, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                              _dh.Drum_Photoconductor, _dh.Color_Cyan, contact, status, _deviceSerial, serial)

            ' Alertas and Eventos are replaced only after every PollPrinterStatus call has
            ' returned. Alertas comes from this class's own GetDeviceAlerts, which receives the
            ' connection arguments alone. Eventos comes from the method of the same name on
            ' _deviceEvents, which also receives serial, _deviceName, _deviceSerial and pageCount.
            Alertas = GetDeviceAlerts(modelo, snmpComm, printerIP)
            Eventos = _deviceEvents.GetDeviceAlerts(modelo, snmpComm, printerIP, serial, _deviceName, _deviceSerial, pageCount)

            ' In this routine a storage failure is contained. Any exception from WriteXMLData or
            ' SaveInventoryReport goes to the error log, and the method returns normally. BuildBlackReport
            ' and BuildTonerReport have no such block, so there the same failure leaves the
            ' method.
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is not called for
                ' this poll, and control goes straight to the error block below.
                WriteXMLData(modelo, snmpComm, printerIP, status, contact, serial, popDateTime)

                ' The ninth argument is String.Empty at every call site in this file. description,
                ' description2 and statusTemp have each comma replaced with '#', so a reply such
                ' as "Ready, idle" is stored as "Ready# idle". model holds no comma because it was
                ' split on commas above, and version is passed as read.
                SaveInventoryReport(_deviceName, _deviceSerial, popDateTime, status, contact, serial, model, version, String.Empty,
                           description.Replace(","c, "#"c), description2.Replace(","c, "#"c), modelo, statusTemp.Replace(","c, "#"c), logcommit,
                           DHCP)
            Catch ex As Exception
                ' The error block adds four lines. The string under key 82438662 goes at both
                ' ends, and between them come two lines stamped with a fresh DateTime.Now in the
                ' format popDateTime uses, the second carrying ex.Message. GravaLogError is called
                ' after all four lines are in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSnmp As SnmpException
            ' Only SnmpException is caught here. Anything else thrown before the inner Try, such
            ' as an OverflowException from a sum,
            ' leaves the method. In either case _reportLines keeps the lines added before the
            ' failure, and Alertas and Eventos keep their values from the previous poll.
            _logger.TraceLog(ResourceStrings.GetString(82362093), ResourceStrings.GetString(82379631) & exSnmp.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads pageCount, six counters and one pair sum, derives three differences, and writes eleven
    ''' lines to _reportLines. Its PollPrinterStatus list is that of BuildFullReport without the
    ''' _dh.Waste_Toner entry, with the same key triples and _dh pairings, plus one _dh.Fuser entry
    ''' at the end. Its storage step is guarded the same way as in BuildFullReport.
    ''' </summary>
    Private Sub BuildCounterReport2(ByVal modelo As String, ByVal snmpComm As String, ByVal printerIP As String,
                   ByVal activateTrapFinder As Boolean)
        Try

            ' The first key 82362076 is also the key of contact below, as in the other routines.
            _logger.TraceLog(ResourceStrings.GetString(82362076), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362076), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim pageCount As Integer
            Dim popDateTime As String
            Dim status As String = ResourceStrings.GetString(82364652)
            Dim contact As String = ResourceStrings.GetString(82362076)

            ' This routine reads serial with key 82390088, like BuildBlackReport and
            ' BuildTonerReport and unlike BuildFullReport.
            serial = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82390088))

            Dim counter2 As Integer
            Dim strDateTime, statusT As String
            Dim counter1, counter3, counter4, counter5 As Integer

            Dim statusTemp As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82439233))
            Dim version As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442456))
            Dim description As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim description2 As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim models() As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim model As String = If(models.Length > 1, models(1), String.Empty)

            popDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim logcommit As String = ResourceStrings.GetString(82443000)
            Dim DHCP As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82362076), ResourceStrings.GetString(82379703))

            ' pageCount, counter1 and counter2 use the same keys as in BuildFullReport. counter3,
            ' counter4 and counter5 read 82366089, 82366001 and 82366053, which BuildFullReport
            ' reads as counter7, counter9 and counter8. counter6 reads 82439498, which none of the
            ' other three routines reads.
            pageCount = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365557))
            counter1 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365784))
            counter2 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365748))
            counter3 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366089))
            counter4 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366001))
            counter5 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366053))
            Dim counter6 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82439498))

            ' Each difference subtracts one read from another with no clamping: diff1 = pageCount
            ' − counter3, diff2 = counter1 − counter5, diff3 = counter2 − counter4. For example,
            ' pageCount 5000 and counter3 1200 give diff1 3800, while a counter3 larger than
            ' pageCount gives a negative value that is written to the report as it is.
            Dim diff1 As Integer = pageCount - counter3
            Dim diff2 As Integer = counter1 - counter5
            Dim diff3 As Integer = counter2 - counter4
            ' total1 sums keys 82369499 and 82369449, the same pair BuildFullReport sums into
            ' total3, and its line carries the label key 82437485, which appears nowhere else in
            ' these routines.
            Dim total1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369499)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82362076), ResourceStrings.GetString(82379679))

            statusT = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442432))

            ' The first three lines reuse BuildFullReport's labels for pageCount, counter2 and
            ' counter1, in the same order. The remaining eight use labels of their own, and the
            ' three differences come after the raw counters they are derived from.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82436922) & pageCount)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82443870) & counter2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82443894) & counter1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82380239) & counter3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82380196) & counter4)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82380222) & counter5)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82381431) & counter6)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82379870) & diff1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82380173) & diff2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82380147) & diff3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82437485) & total1)

            _logger.TraceLog(ResourceStrings.GetString(82362076), ResourceStrings.GetString(82379655))

            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Toner, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                              _dh.Toner, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                              _dh.Toner, _dh.Color_Cyan, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885),
                              _dh.Toner, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292),
                              _dh.Toner, _dh.Color_Black_K2, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                              _dh.Drum_Photoconductor, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                              _dh.Drum_Photoconductor, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                              _dh.Drum_Photoconductor, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                              _dh.Drum_Photoconductor, _dh.Color_Cyan, contact, status, _deviceSerial, serial)
            ' This last call passes pageCount where the nine calls above pass counter2, and pairs
            ' _dh.Fuser with _dh.Color_Na.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, pageCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257),
                              _dh.Fuser, _dh.Color_Na, contact, status, _deviceSerial, serial)

            ' As in BuildFullReport, Alertas and Eventos are replaced only once every
            ' PollPrinterStatus call, including the _dh.Fuser one, has returned.
            Alertas = GetDeviceAlerts(modelo, snmpComm, printerIP)

            Eventos = _deviceEvents.GetDeviceAlerts(modelo, snmpComm, printerIP, serial, _deviceName, _deviceSerial, pageCount)

            ' A failure in WriteXMLData or SaveInventoryReport is logged to _errorLog in the same
            ' four-line form as in BuildFullReport, so this routine also returns normally after a
            ' storage failure.
            Try

                WriteXMLData(modelo, snmpComm, printerIP, status, contact, serial, popDateTime)

                SaveInventoryReport(_deviceName, _deviceSerial, popDateTime, status, contact, serial, model, version, String.Empty,
                           description.Replace(","c, "#"c), description2.Replace(","c, "#"c), modelo, statusTemp.Replace(","c, "#"c), logcommit,
                           DHCP)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSnmp As SnmpException
            ' This trace call uses key 82408122 as its first argument, while the routine's
            ' progress markers use 82362076. The SnmpException entry is therefore logged under a
            ' different first value than the other entries of this poll.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379631) & exSnmp.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Reads pageCount, two counters and one pair sum, writes four lines to _reportLines and makes
    ''' two PollPrinterStatus calls. WriteXMLData and SaveInventoryReport run directly inside the
    ''' outer Try, which catches SnmpException alone.
    ''' </summary>
    Private Sub BuildBlackReport(ByVal modelo As String, ByVal snmpComm As String, ByVal printerIP As String,
                   ByVal activateTrapFinder As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379712))

            Dim serial, popDateTime As String
            Dim pageCount As Integer
            Dim statusT As String
            Dim status As String = ResourceStrings.GetString(82364652)
            ' contact again uses the routine's trace key, 82362011.
            Dim contact As String = ResourceStrings.GetString(82362011)

            serial = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82390088))

            Dim strDateTime As String

            Dim statusTemp As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82439233))
            Dim version As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442456))
            Dim description As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim description2 As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim models() As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim model As String = If(models.Length > 1, models(1), String.Empty)

            popDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim logcommit As String = ResourceStrings.GetString(82439336)
            Dim DHCP As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379703))

            pageCount = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365557))
            ' counter1 reads key 82367915, which no other routine reads. counter2 reads 82365965,
            ' the key BuildFullReport reads as counter3 and as half of its total1. total1 here
            ' sums 82365696 and 82366175, a pair read nowhere else.
            Dim counter1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367915))
            Dim counter2 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365965))
            Dim total1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365696)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379679))

            statusT = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82436922) & pageCount)

            ' The labels on these two lines, 82437526 and 82437538, are the ones BuildFullReport
            ' puts on total2 and total1. A line with a given label therefore carries a different
            ' quantity depending on which routine wrote it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82437526) & counter1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82437538) & counter2)

            ' The label key 82396728 on this sum line appears only in this routine.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) &
                             serial & ResourceStrings.GetString(82396728) & total1)

            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379655))

            ' Both calls pass pageCount in both counter positions, where the other routines pass
            ' pageCount and counter2. The key triple starting 82442279 goes with _dh.Toner and
            ' _dh.Color_Yellow in BuildFullReport but with _dh.Drum_Photoconductor and
            ' _dh.Color_Black in the second call here.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                              _dh.Toner, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                              _dh.Drum_Photoconductor, _dh.Color_Black, contact, status, _deviceSerial, serial)

            ' Alertas and Eventos are replaced only after both PollPrinterStatus calls have
            ' returned.
            Alertas = GetDeviceAlerts(modelo, snmpComm, printerIP)

            Eventos = _deviceEvents.GetDeviceAlerts(modelo, snmpComm, printerIP, serial, _deviceName, _deviceSerial, pageCount)

            ' Here storage has no inner guard. If WriteXMLData throws, SaveInventoryReport is
            ' skipped while Alertas and Eventos already hold this poll's values.
            WriteXMLData(modelo, snmpComm, printerIP, status, contact, serial, popDateTime)

            ' The arguments are built as in BuildFullReport, including the comma-to-'#'
            ' replacement on description, description2 and statusTemp.
            SaveInventoryReport(_deviceName, _deviceSerial, popDateTime, status, contact, serial, model, version, String.Empty,
                       description.Replace(","c, "#"c), description2.Replace(","c, "#"c), modelo, statusTemp.Replace(","c, "#"c), logcommit, DHCP)

        Catch exSnmp As SnmpException
            ' The SnmpException trace uses the same first key as this routine's progress markers.
            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379631) & exSnmp.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads pageCount, counter1 and counter2 for its three report lines and makes eleven
    ''' PollPrinterStatus calls, the longest list of the four routines, including _dh.Fuser,
    ''' _dh.Waste_Toner and _dh.Maintenance_Kit entries. Like BuildBlackReport, it has no guard
    ''' around storage.
    ''' </summary>
    Private Sub BuildTonerReport(ByVal modelo As String, _
                    ByVal snmpComm As String, _
                    ByVal printerIP As String, _
                    ByVal activateTrapFinder As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim status As String = ResourceStrings.GetString(82364652)
            ' contact uses key 82361994, the routine's trace key.
            Dim contact As String = ResourceStrings.GetString(82361994)

            ' serial is read with the same key as in BuildBlackReport and BuildCounterReport2.
            serial = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82390088))

            Dim pageCount, counter2 As Integer
            Dim strDateTime, popDateTime, statusT As String

            Dim statusTemp As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82439233))
            Dim version As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442456))
            Dim description As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim description2 As String = HexToString(QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim models() As String = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim model As String = If(models.Length > 1, models(1), String.Empty)

            popDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' This routine is the only one that combines logcommit key 82439336 with DHCP key
            ' 82439333.
            Dim logcommit As String = ResourceStrings.GetString(82439336)
            Dim DHCP As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379703))

            pageCount = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365784))
            counter2 = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365748))

            ' These reads reach the device before any line is added, so an SnmpException from any
            ' of them stops the routine with _reportLines empty.
            Dim total1 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366386)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366337))
            Dim total2 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82365965)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82366438))
            QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82367183))
            Dim total3 As Integer = QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369499)) + QueryValueInt(modelo, snmpComm, printerIP, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379679))

            statusT = QueryValueText(modelo, snmpComm, printerIP, ResourceStrings.GetString(82442432))

            ' Only three lines are written, in the order pageCount, counter1, counter2, whereas
            ' BuildFullReport writes counter2 before counter1. Each value keeps the same label key
            ' in both routines, so only the positions differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & popDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & counter2)

            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379655))

            ' All eleven calls pass pageCount and counter2. The triple starting 82442279 goes with
            ' _dh.Color_Cyan here and _dh.Color_Yellow in BuildFullReport, and 82442932 goes with
            ' _dh.Color_Yellow here and _dh.Color_Cyan there. 82437954 is _dh.Color_Magenta in
            ' both routines.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            ' The later triples are paired differently from BuildFullReport. 82442826 is
            ' _dh.Drum_Photoconductor with _dh.Color_Black here, but _dh.Waste_Toner there.
            ' 82443206, 82443058 and 82443438 go with _dh.Color_Cyan, _dh.Color_Magenta and
            ' _dh.Color_Yellow here, but with _dh.Color_Black, _dh.Color_Yellow and
            ' _dh.Color_Magenta there. 82443290 goes to _dh.Fuser rather than a drum entry.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, contact, status, _deviceSerial, serial)
            ' The triples starting 82443670 and 82443526 appear only in this routine, for
            ' _dh.Waste_Toner and _dh.Maintenance_Kit, both with _dh.Color_Na.
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, contact, status, _deviceSerial, serial)
            PollPrinterStatus(modelo, snmpComm, printerIP, strDateTime, pageCount, counter2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Maintenance_Kit, _dh.Color_Na, contact, status, _deviceSerial, serial)

            ' Alertas, Eventos and WriteXMLData follow in the same order as in the other routines.
            ' With no inner Try, an exception from WriteXMLData leaves Alertas and Eventos updated
            ' but skips SaveInventoryReport.
            Alertas = GetDeviceAlerts(modelo, snmpComm, printerIP)
            Eventos = _deviceEvents.GetDeviceAlerts(modelo, snmpComm, printerIP, serial, _deviceName, _deviceSerial, pageCount)
            WriteXMLData(modelo, snmpComm, printerIP, status, contact, serial, popDateTime)

            ' The arguments match those of the other routines, with this routine's logcommit and
            ' DHCP values and the same comma-to-'#' replacement.
            SaveInventoryReport(_deviceName, _deviceSerial, popDateTime, status, contact, serial, model, version, String.Empty, description.Replace(","c, "#"c), description2.Replace(","c, "#"c), modelo, statusTemp.Replace(","c, "#"c), logcommit, DHCP)


        Catch exSnmp As SnmpException
            ' The SnmpException trace is filed under 82361994, the same first key as the routine's
            ' progress markers.
            _logger.TraceLog(ResourceStrings.GetString(82361994), ResourceStrings.GetString(82379631) & exSnmp.Message)
        End Try

    End Sub


End Class
