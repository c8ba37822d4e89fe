' Builds printer reports over SNMP in four variants, which differ in the counters and supplies
' they read. Each method resets DeviceHomolog and clears _reportLines and _detailLines. It reads
' identity text and page counters through QueryValueText and QueryValueInt, and adds one line per
' counter to _reportLines, each line starting with the same prefix. It then calls
' PollPrinterStatus once per supply, fills Alertas and Eventos, and calls WriteXMLData and then
' SaveInventoryReport. A failure in those last two calls goes to _errorLog and GravaLogError. An
' SnmpException raised earlier ends the method with only a trace message.
Imports System.Text.RegularExpressions

Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Full report: reads six page counters and derives three difference counters for one device
    ''' name. It writes nine report lines, then polls four toners, four image units and five other
    ''' components before the alert, event and save steps.
    ''' </summary>
    Private Sub WriteFullReport2(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal home As Boolean)

        Try

            ' Both trace calls and txtlog use the same resource key, so every trace message from
            ' this method and the txtlog value passed to PollPrinterStatus, WriteXMLData and
            ' SaveInventoryReport share one category.
            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is reset to a fixed resource value on every run, whatever an earlier
            ' device left in it.
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing both lists first means _reportLines holds lines for this device only. If an
            ' exception stops the method partway, the lines added before it stay in the list.
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim pagesPrinter As Integer
            ' local is a fixed resource value, not read from the device. It is passed unchanged to
            ' every PollPrinterStatus call, to WriteXMLData and to SaveInventoryReport.
            Dim local As String = ResourceStrings.GetString(82364652)
            Dim txtlog As String = ResourceStrings.GetString(82359315)

            ' This serial is read from the device and is separate from the _deviceSerial field.
            ' Every report line carries both, with the field first.
            serial = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82390088))
            Dim pagesPrinter3 As Integer
            Dim dataHora As String
            Dim dateTimeFormat As String
            Dim tipoPrinter As String
            Dim pagesPrinter2 As Integer
            Dim pagesPrinter4 As Integer
            Dim pagesPrinter5 As Integer
            Dim pagesPrinter6 As Integer
            Dim CMtotal_pages_cor As Integer
            Dim CMtotal_pages_pb As Integer
            Dim CMtotal_pages As Integer
            ' description and command are kept exactly as returned. Only description has its
            ' commas replaced later, at save time.
            Dim description As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82439233))
            Dim command As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is removed from the reply before HexToString
            ' decodes it. local2 on the next line is built the same way from a different query
            ' key.
            Dim nome As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim local2 As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim infoDevice() As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' The reply is split on commas and semicolons alike, so "a,b;c" gives three parts and
            ' iDevice takes "b". A reply with no comma or semicolon gives a single part, and
            ' iDevice is then empty.
            Dim iDevice As String = If(infoDevice.Length > 1, infoDevice(1), String.Empty)

            ' dateTimeFormat and dataHora come from two separate reads of Date.Now with different
            ' format strings. dateTimeFormat stamps the report lines and the save calls, and
            ' dataHora goes only to PollPrinterStatus. Across a second or minute boundary the two
            ' can show different times.
            dateTimeFormat = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHora = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' link and fabricante are fixed resource values used only by SaveInventoryReport. The
            ' toner and counter reports use a different link value, and the counter report a
            ' different fabricante value.
            Dim link As String = ResourceStrings.GetString(82443000)
            Dim fabricante As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379703))

            ' pagesPrinter is the first page count for every PollPrinterStatus call and the only
            ' counter given to the event lookup. pagesPrinter3 is the second page count for the
            ' polls.
            pagesPrinter = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365557))
            pagesPrinter2 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365784))
            pagesPrinter3 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365748))
            pagesPrinter4 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366089))
            pagesPrinter5 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366053))
            pagesPrinter6 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366001))
            ' The three derived counters start at zero, so for any device whose name does not
            ' match, their three report lines still print 0.
            CMtotal_pages_cor = 0
            CMtotal_pages_pb = 0
            CMtotal_pages = 0

            ' ToUpper changes only _deviceName, so the resource string must itself be upper case
            ' for this ever to be true. A _deviceName of Nothing throws NullReferenceException,
            ' which the SnmpException handler does not catch.
            Dim EquivToners As Boolean = Me._deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580))
            If EquivToners Then
                ' Each derived counter is a plain difference: the first reading minus the fourth,
                ' the second minus the fifth, the third minus the sixth. With pagesPrinter 1500
                ' and pagesPrinter4 300, CMtotal_pages_cor is 1200. There is no clamping, so a
                ' larger second reading gives a negative value.
                CMtotal_pages_cor = pagesPrinter - pagesPrinter4
                CMtotal_pages_pb = pagesPrinter2 - pagesPrinter5
                CMtotal_pages = pagesPrinter3 - pagesPrinter6
            End If

            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379679))
            tipoPrinter = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442432))
            Select Case tipoPrinter
                Case ResourceStrings.GetString(82437027),
                     ResourceStrings.GetString(82437019),
                     ResourceStrings.GetString(82437011),
                     ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            ' Every report line has the same shape. With device name N, device serial D, timestamp
            ' T, queried serial S, separator X, label L and value 1500, the line is N X D X T X S,
            ' then L, then 1500.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & pagesPrinter)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & pagesPrinter3)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & pagesPrinter2)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & pagesPrinter4)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380222) & pagesPrinter5)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380196) & pagesPrinter6)
            ' These three lines are written even when EquivToners is false, and then each shows 0.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82379870) & CMtotal_pages_cor)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380173) & CMtotal_pages_pb)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380147) & CMtotal_pages)

            ' Each PollPrinterStatus call passes three resource keys for one component, plus a
            ' component type and a colour from _dh. Every call shares the same timestamp, the two
            ' page counters, txtlog, local and both serials.
            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379655))
            'Black
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, txtlog, local, _deviceSerial, serial)
            'Cyan
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, txtlog, local, _deviceSerial, serial)
            'Magenta
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, txtlog, local, _deviceSerial, serial)
            'Yellow
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, txtlog, local, _deviceSerial, serial)

            ' The image unit calls reuse the four colour values from _dh with the image unit type,
            ' one call per colour.
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Image_Unit, _dh.Color_Black, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Image_Unit, _dh.Color_Cyan, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Image_Unit, _dh.Color_Magenta, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Image_Unit, _dh.Color_Yellow, txtlog, local, _deviceSerial, serial)

            ' These five components take _dh.Color_Na in place of a colour.
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Transfer_Roller, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Belt_Cleaner, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Suction_Filter, _dh.Color_Na, txtlog, local, _deviceSerial, serial)

            ' Alertas comes from this class's own GetDeviceAlerts with only the connection data.
            ' Eventos comes from _deviceEvents, which also gets both serials, the device name and
            ' pagesPrinter. Both calls run before the inner Try, so an SnmpException from either
            ' one skips saving.
            Me.Alertas = GetDeviceAlerts(ip, comm, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, ver, serial, _deviceName, _deviceSerial, pagesPrinter)

            Try

                ' WriteXMLData runs before SaveInventoryReport, so if it throws, this reading is not
                ' stored in the database. Any exception from either call is handled by the inner
                ' catch, including an SnmpException, and the outer handler never sees it.
                WriteXMLData(ip, comm, ver, local, txtlog, serial, dateTimeFormat)

                ' Commas in nome, local2 and description become '#', so a name "A,B" is saved as
                ' "A#B". command is passed unchanged. iDevice cannot contain a comma because it
                ' comes from a comma split.
                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeFormat, local, txtlog, serial, iDevice, command, String.Empty, nome.Replace(","c, "#"c), local2.Replace(","c, "#"c), ip, description.Replace(","c, "#"c), link, fabricante)

            Catch ex As Exception
                ' The error block adds four entries: a marker, a timestamped fixed message, a
                ' timestamped message with the exception text, and the same marker again. Date.Now
                ' is read again here, so these stamps show when the failure happened, not
                ' dateTimeFormat.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only after all four entries are in _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled at this level. Any other exception raised before the
            ' inner Try, such as from ToUpper, passes to the caller with _reportLines partly
            ' filled.
            _logger.TraceLog(ResourceStrings.GetString(82359315), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Toner report: reads one page counter, writes a single report line and polls only the black
    ''' toner, then runs the same alert, event and save steps as the full report.
    ''' </summary>
    Private Sub WriteTonerReport(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal home As Boolean)

        Try

            ' As in the other reports, this method's trace key is also its txtlog value.
            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim tipoPrinter As String
            Dim pagesPrinter As Integer
            Dim local As String = ResourceStrings.GetString(82364652)
            Dim txtlog As String = ResourceStrings.GetString(82359805)

            ' Here the serial comes from a different query key than in the other three reports.
            ' Regex.Replace removes every match of a resource pattern, and the cleaned serial is
            ' what reaches the report line, the poll and both save calls.
            serial = Regex.Replace(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82367466)), ResourceStrings.GetString(82406660), String.Empty)
            Dim dateTimeFormat As String
            Dim description As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82439233))
            Dim command As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442456))
            Dim nome As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim local2 As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim infoDevice() As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim iDevice As String = If(infoDevice.Length > 1, infoDevice(1), String.Empty)

            dateTimeFormat = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataHora As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' link uses a different resource value than the full and consumables reports, while
            ' fabricante matches theirs.
            Dim link As String = ResourceStrings.GetString(82439336)
            Dim fabricante As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379703))

            ' Only this one counter is read, and it fills both page-count arguments of
            ' PollPrinterStatus below.
            pagesPrinter = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379679))
            tipoPrinter = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442432))
            Select Case tipoPrinter
                Case ResourceStrings.GetString(82437027),
                     ResourceStrings.GetString(82437019),
                     ResourceStrings.GetString(82437011),
                     ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            ' The single report line uses the same label as the first line of the full report.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & pagesPrinter)

            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379655))
            'Black
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, txtlog, local, _deviceSerial, serial)

            ' The alert, event and save steps follow the same order and error handling as in
            ' WriteFullReport2.
            Me.Alertas = GetDeviceAlerts(ip, comm, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, ver, serial, _deviceName, _deviceSerial, pagesPrinter)

            Try

                WriteXMLData(ip, comm, ver, local, txtlog, serial, dateTimeFormat)

                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeFormat, local, txtlog, serial, iDevice, command, String.Empty, nome.Replace(","c, "#"c), local2.Replace(","c, "#"c), ip, description.Replace(","c, "#"c), link, fabricante)

            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SnmpException from any read before the inner Try, including the serial read, ends
            ' the method here and nothing is saved.
            _logger.TraceLog(ResourceStrings.GetString(82359805), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Consumables report: reads eight counter values from nine queries and writes eight report
    ''' lines. It then polls four toners, four drum units and five other components.
    ''' </summary>
    Private Sub WriteConsumablesReport(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal home As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim local As String = ResourceStrings.GetString(82364652)
            Dim txtlog As String = ResourceStrings.GetString(82359782)

            ' The serial uses the same query key as the full report and skips the regex cleanup of
            ' the toner report.
            serial = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82390088))
            Dim pagesPrinter As Integer
            Dim pagesPrinter3 As Integer
            Dim dataHora As String
            Dim dateTimeFormat As String
            Dim tipoPrinter As String
            Dim description As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82439233))
            Dim command As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442456))
            Dim nome As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim local2 As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim infoDevice() As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim iDevice As String = If(infoDevice.Length > 1, infoDevice(1), String.Empty)

            dateTimeFormat = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHora = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim link As String = ResourceStrings.GetString(82443000)
            Dim fabricante As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379703))

            pagesPrinter = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365557))
            Dim pagesPrinter2 As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365784))
            pagesPrinter3 = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365748))
            Dim pagesPrinter4 As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366089))
            ' pagesPrinter6 is read before pagesPrinter5 here, and the report lines below keep
            ' that order, unlike the full report.
            Dim pagesPrinter6 As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366001))
            Dim pagesPrinter5 As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366053))
            Dim pagesPrinter7 As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82439498))
            ' pagesSum adds two separately read counters, so readings of 800 and 200 give 1000.
            ' The sum is an Integer, so a total beyond Integer.MaxValue raises OverflowException
            ' unless the project disables overflow checks.
            Dim pagesSum As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365696)) + QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379679))
            tipoPrinter = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442432))
            Select Case tipoPrinter
                Case ResourceStrings.GetString(82437027),
                     ResourceStrings.GetString(82437019),
                     ResourceStrings.GetString(82437011),
                     ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            ' The first three lines reuse the full report's labels for pagesPrinter, pagesPrinter3
            ' and pagesPrinter2.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & pagesPrinter)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & pagesPrinter3)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & pagesPrinter2)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & pagesPrinter4)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380196) & pagesPrinter6)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380222) & pagesPrinter5)
            ' pagesPrinter7 and pagesSum appear only in the report. Neither is passed to
            ' PollPrinterStatus or to the event lookup.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82381431) & pagesPrinter7)
            ' The pagesSum line uses the same label resource as the last line of
            ' WriteCounterReport.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & pagesSum)

            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379655))
            'Black
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, txtlog, local, _deviceSerial, serial)
            'Cyan
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, txtlog, local, _deviceSerial, serial)
            'Magenta
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, txtlog, local, _deviceSerial, serial)
            'Yellow
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, txtlog, local, _deviceSerial, serial)

            ' The drum calls use the same resource keys as the image unit calls in
            ' WriteFullReport2, but pass _dh.Drum_Photoconductor as the component type.
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, txtlog, local, _deviceSerial, serial)

            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            ' These three component types are converted with CStr before the call, while the other
            ' component arguments are passed as they are.
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, txtlog, local, _deviceSerial, serial)
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter3, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), CStr(_dh.Xerox_Fan_Filter), _dh.Color_Na, txtlog, local, _deviceSerial, serial)

            Me.Alertas = GetDeviceAlerts(ip, comm, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, ver, serial, _deviceName, _deviceSerial, pagesPrinter)

            Try

                WriteXMLData(ip, comm, ver, local, txtlog, serial, dateTimeFormat)

                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeFormat, local, txtlog, serial, iDevice, command, String.Empty, nome.Replace(","c, "#"c), local2.Replace(","c, "#"c), ip, description.Replace(","c, "#"c), link, fabricante)

            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Counter report: reads five counters and writes five report lines. It polls the black toner
    ''' and one drum unit, passing pagesPrinter as both page counts.
    ''' </summary>
    Private Sub WriteCounterReport(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal home As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim dateTimeFormat As String
            Dim pagesPrinter As Integer
            Dim tipoPrinter As String
            Dim local As String = ResourceStrings.GetString(82364652)
            Dim txtlog As String = ResourceStrings.GetString(82359747)

            serial = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82390088))
            Dim dataHora As String
            Dim description As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82439233))
            Dim command As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442456))
            Dim nome As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim local2 As String = HexToString(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim infoDevice() As String = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim iDevice As String = If(infoDevice.Length > 1, infoDevice(1), String.Empty)

            dateTimeFormat = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHora = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim link As String = ResourceStrings.GetString(82439336)
            ' fabricante uses a different resource value than the other three reports, and link
            ' matches the toner report.
            Dim fabricante As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379703))

            ' pagesPrinter is read through QueryValueInt, as in the other reports, so empty or
            ' non-numeric text gives 0. The counters after it are read as text and converted with
            ' CInt. Empty or non-numeric text throws InvalidCastException, which the SnmpException
            ' handler does not catch. Each read is followed by its own trace message, so the last
            ' message in the trace shows the last read that succeeded.
            pagesPrinter = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82368496))
            ' CInt also accepts decimal text and rounds a tie to the even integer, so a reply of
            ' 12.5 becomes 12 and 13.5 becomes 14. The text is parsed with the current culture.
            Dim pagesPrinter8 As Integer = CInt(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82365965)))
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82368494))
            ' pagesPrinter4 uses the same query key as in the full and consumables reports, but
            ' here it goes through CInt instead of QueryValueInt.
            Dim pagesPrinter4 As Integer = CInt(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82366089)))
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82368479))
            Dim pagesPrinter9 As Integer = CInt(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82366386)))
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82368423))
            Dim pagesPrinter10 As Integer = CInt(QueryValueText(ip, comm, ver, ResourceStrings.GetString(82366251)))
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379679))
            tipoPrinter = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442432))
            Select Case tipoPrinter
                Case ResourceStrings.GetString(82437027),
                     ResourceStrings.GetString(82437019),
                     ResourceStrings.GetString(82437011),
                     ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            ' The report lines appear in the order pagesPrinter, pagesPrinter9, pagesPrinter8,
            ' pagesPrinter4, pagesPrinter10, which is not the order in which they were read.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & pagesPrinter)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & pagesPrinter9)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & pagesPrinter8)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & pagesPrinter4)
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeFormat & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & pagesPrinter10)

            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379655))
            'Black
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, txtlog, local, _deviceSerial, serial)
            ' This second poll is a drum unit in black, and like the toner poll it passes
            ' pagesPrinter as both page counts.
            PollPrinterStatus(ip, comm, ver, dataHora, pagesPrinter, pagesPrinter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, txtlog, local, _deviceSerial, serial)

            ' Only pagesPrinter reaches the event lookup. The four converted counters appear only
            ' in the report lines.
            Me.Alertas = GetDeviceAlerts(ip, comm, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, ver, serial, _deviceName, _deviceSerial, pagesPrinter)

            Try

                WriteXMLData(ip, comm, ver, local, txtlog, serial, dateTimeFormat)

                ' Apart from its fabricante value, this report builds its save arguments the same
                ' way as the other three reports.
                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeFormat, local, txtlog, serial, iDevice, command, String.Empty, nome.Replace(","c, "#"c), local2.Replace(","c, "#"c), ip, description.Replace(","c, "#"c), link, fabricante)

            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' A reply too large for Integer makes CInt throw OverflowException, which also passes
            ' this handler. The caller then gets the exception with _reportLines cleared and
            ' partly filled.
            _logger.TraceLog(ResourceStrings.GetString(82359747), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

End Class
