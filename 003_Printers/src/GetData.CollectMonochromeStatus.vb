' Polls printers over SNMP (SnmpSharpNet) and turns each reply into report lines, supply readings,
' alerts, events, an XML write and an inventory record. Three methods do this for three device
' profiles, and each runs in the same order. First it clears the shared _reportLines and
' _detailLines lists and reads identity values. Next it reads the usage counters and adds one
' report line per counter. Then it calls PollPrinterStatus once per supply, fills Alertas and
' Eventos, and ends with WriteXMLData and SaveInventoryReport. Every method passes the same ip,
' comm and version to each query, and an SnmpException at any step stops the rest of the sequence
' and is only traced.
Imports SnmpSharpNet
Imports TorneRo.Resources

Partial Public Class GetData

    ''' <summary>
    ''' Collects the monochrome profile: five counters, four supply polls, alerts, events, XML and
    ''' inventory. An SnmpException anywhere in the outer Try ends the run at that step, so later
    ''' steps such as the report lines or the supply polls are skipped for this device. Errors
    ''' raised by WriteXMLData or SaveInventoryReport are caught by the inner Try and written to
    ''' _errorLog instead.
    ''' </summary>
    Private Sub CollectMonochromeStatus(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal SemAlerta As Boolean)
        Try
            ' Each TraceLog call in this method passes the same first argument that becomes
            ' mydevicename below, so the trace entries and the device name share one resource
            ' string.
            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379739))

            ' All three methods set DeviceHomolog to the same resource string before any query
            ' runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists are emptied before anything is added, so lines left from the previous
            ' device never mix with this one. If an SnmpException is raised before the first
            ' _reportLines.Add, the list stays empty for this call.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379712))

            ' The MAC and name are fixed resource strings, not values read from the device. Only
            ' the serial below comes from an SNMP query.
            Dim mydevicemac As String = ResourceStrings.GetString(82364652)
            Dim mydevicename As String = ResourceStrings.GetString(82359854)
            ' The queried serial is appended to every report line and passed to PollPrinterStatus,
            ' _deviceEvents, WriteXMLData and SaveInventoryReport, alongside the class fields
            ' _deviceName and _deviceSerial.
            Dim mydeviceserial As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))

            Dim strAjuda As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            Dim ModelName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is removed from the raw reply before
            ' HexToString sees it. The same steps build deviceDescription on the next line from a
            ' different query.
            Dim ModelHomolog As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceDescription As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are first turned into semicolons, so either separator splits the reply. For
            ' example "A,B;C" becomes "A;B;C" and splits into {"A","B","C"}, and index 1 gives
            ' "B".
            Dim firmwareParts As String() = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A firmware reply with no comma or semicolon has no index 1, and mydevicefirmware is
            ' empty.
            Dim mydevicefirmware As String = If(firmwareParts.Length > 1, firmwareParts(1), String.Empty)

            ' Both dates come from DateTime.Now, each in its own format. currentDate goes into the
            ' report lines, WriteXMLData and SaveInventoryReport, while minDate is passed only to
            ' PollPrinterStatus.
            Dim currentDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim minDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' deviceClass and deviceGroup are used only by SaveInventoryReport. The monochrome
            ' profile reads different resource strings here than the color and Xerox methods,
            ' which share theirs.
            Dim deviceClass As String = ResourceStrings.GetString(82439336)
            Dim deviceGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379703))

            ' mypagecount reads 0 for a reply that is not a number. The CInt reads below throw
            ' InvalidCastException on such a reply. That is not an SnmpException, so it leaves
            ' this method.
            Dim mypagecount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            Dim mycopiescount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82363674)))
            Dim myprintscount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82365965)))
            Dim myfaxscount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82366089)))
            ' The scan total is the sum of two separate queries, each converted with CInt. For
            ' example, replies of "120" and "30" give 150. Either conversion alone can throw.
            Dim myscanscount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82365696))) + _
                                            CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82366175)))

            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379679))

            Dim mydevicestate As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))

            ' Each report line joins _deviceName, _deviceSerial, currentDate and the queried
            ' serial with the same separator, then adds a per-counter label and the counter. The &
            ' operator turns the Integer into text, so a page count of 1500 ends the line with
            ' "1500".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82436922) & mypagecount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82437526) & mycopiescount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82437538) & myprintscount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380239) & myfaxscount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82437485) & myscanscount)

            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379655))

            ' The monochrome profile passes mypagecount in both count positions, where the color
            ' profiles pass the color count second. Each call names three resource strings, a
            ' supply kind from _dh and a color, with Color_Na for fuser and transfer roller. The
            ' calls run in order, so an SnmpException in one skips the remaining polls.
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mypagecount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mypagecount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mypagecount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mypagecount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from
            ' _deviceEvents, which also receives the serial, both class identity fields and the
            ' total page count.
            Alertas = GetDeviceAlerts(ip, comm, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, mydeviceserial, _deviceName, _deviceSerial, mypagecount)

            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory record
                ' is not saved for this device and the inner Catch below records the error.
                WriteXMLData(ip, comm, version, mydevicemac, mydevicename, mydeviceserial, currentDate)
                ' Commas in the model, description and strAjuda text are replaced with '#', so
                ' these fields reach SaveInventoryReport without commas.
                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, mydevicemac, mydevicename, mydeviceserial, mydevicefirmware, ModelName, String.Empty, ModelHomolog.Replace(","c, "#"c), deviceDescription.Replace(","c, "#"c), ip, strAjuda.Replace(","c, "#"c), deviceClass, deviceGroup)

            Catch ex As Exception
                ' The error entry is four lines. The same resource string opens and closes it, and
                ' the two middle lines start with the time of the failure; the second one ends
                ' with ex.Message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called only after all four entries are in _errorLog.
                GravaLogError()

            End Try

        Catch Exception As SnmpException
            ' Only SnmpException is handled here, and it is traced with its message. Nothing is
            ' added to _errorLog and no report or inventory step runs after the failing query.
            _logger.TraceLog(ResourceStrings.GetString(82359854), ResourceStrings.GetString(82379631) & Exception.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Collects the color profile: total, black and color counters, then eight supply polls
    ''' covering four toners and four drums. SNMP failures are traced as in the other methods. These
    ''' steps sit in a single Try, so any other exception, including one from WriteXMLData or
    ''' SaveInventoryReport, leaves the method and nothing is written to _errorLog.
    ''' </summary>
    Private Sub CollectColorStatus2(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal SemAlerta As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359819), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359819), ResourceStrings.GetString(82379712))

            Dim mydevicemac As String = ResourceStrings.GetString(82364652)
            Dim mydevicename As String = ResourceStrings.GetString(82359819)
            Dim mydeviceserial As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))

            Dim strAjuda As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            Dim ModelName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            Dim ModelHomolog As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceDescription As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareParts As String() = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' The firmware is split the same way as in the monochrome method: commas become
            ' semicolons, the reply is split, and index 1 is taken when there is one.
            Dim mydevicefirmware As String = If(firmwareParts.Length > 1, firmwareParts(1), String.Empty)

            Dim currentDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim minDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' These two resource strings are the same ones used by the Xerox method, and they
            ' differ from the monochrome profile's.
            Dim deviceClass As String = ResourceStrings.GetString(82443000)
            Dim deviceGroup As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359819), ResourceStrings.GetString(82379703))

            Dim mypagecount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            ' Only the black and color counters go through CInt here. The total page count uses
            ' QueryValueInt, as in every method.
            Dim myblackcount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82365784)))
            Dim mycolorcount As Integer = CInt(QueryValueText(ip, comm, version, ResourceStrings.GetString(82365748)))

            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379679))

            Dim mydevicestate As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))

            ' Three report lines are built, for total, black and color, in that order and with the
            ' same prefix layout as the monochrome lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82436922) & mypagecount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82443894) & myblackcount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82443870) & mycolorcount)

            _logger.TraceLog(ResourceStrings.GetString(82368330), ResourceStrings.GetString(82379655))

            ' All eight calls pass mycolorcount as the second count. The first four poll toner in
            ' black, yellow, magenta and cyan, and the last four poll drums in the same color
            ' order, each with its own resource strings.
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)

            ' The alerts and events are read after every supply poll has finished, and they
            ' receive the same serial and page count.
            Alertas = GetDeviceAlerts(ip, comm, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, mydeviceserial, _deviceName, _deviceSerial, mypagecount)

            ' These two calls run directly inside the outer Try. If WriteXMLData throws a non-SNMP
            ' exception, SaveInventoryReport is skipped and the exception leaves the method.
            WriteXMLData(ip, comm, version, mydevicemac, mydevicename, mydeviceserial, currentDate)
            SaveInventoryReport(_deviceName, _deviceSerial, currentDate, mydevicemac, mydevicename, mydeviceserial, mydevicefirmware, ModelName, String.Empty, ModelHomolog.Replace(","c, "#"c), deviceDescription.Replace(","c, "#"c), ip, strAjuda.Replace(","c, "#"c), deviceClass, deviceGroup)

        Catch Exception As SnmpException
            ' SnmpException from any query above ends the method here with a trace entry. The
            ' report lines added before the failure stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82359819), ResourceStrings.GetString(82379631) & Exception.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Collects the Xerox profile, the largest of the three: eleven counter lines and thirteen
    ''' supply polls, including fuser, waste toner, transfer belt, second bias transfer roll and fan
    ''' filter. Structure and error handling match the monochrome method. An inner Try sends
    ''' failures from WriteXMLData and SaveInventoryReport to _errorLog, and the outer Try traces
    ''' SnmpException.
    ''' </summary>
    Private Sub CollectXeroxStatus(ByVal ip As String, ByVal comm As String, ByVal version As String, ByVal SemAlerta As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82360309), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360309), ResourceStrings.GetString(82379712))

            Dim mydevicemac As String = ResourceStrings.GetString(82364652)
            Dim mydevicename As String = ResourceStrings.GetString(82360309)
            Dim mydeviceserial As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82390088))

            Dim strAjuda As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82439233))
            Dim ModelName As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442456))
            Dim ModelHomolog As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceDescription As String = HexToString(QueryValueText(ip, comm, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareParts As String() = QueryValueText(ip, comm, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' As in the other methods, a firmware reply without a separator leaves
            ' mydevicefirmware empty.
            Dim mydevicefirmware As String = If(firmwareParts.Length > 1, firmwareParts(1), String.Empty)

            Dim currentDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim minDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim deviceClass As String = ResourceStrings.GetString(82443000)
            Dim deviceGroup As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82360309), ResourceStrings.GetString(82379703))

            ' Every counter here is read with QueryValueInt, so no CInt conversion takes part in
            ' this block.
            Dim mypagecount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365557))
            Dim myblackcount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365784))
            Dim mycolorcount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365748))
            Dim myfaxscount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366089))
            Dim extraCount1 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366001))
            Dim extraCount2 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366053))
            Dim extraCount3 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365938))
            Dim extraCount4 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365852))
            Dim extraCount5 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365889))
            Dim extraCount6 As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82439498))
            ' The scan total is the sum of the same two queries used in the monochrome method. For
            ' example, 200 and 50 give 250.
            Dim myscanscount As Integer = QueryValueInt(ip, comm, version, ResourceStrings.GetString(82365696)) + _
                                            QueryValueInt(ip, comm, version, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82360309), ResourceStrings.GetString(82379679))

            Dim mydevicestate As String = QueryValueText(ip, comm, version, ResourceStrings.GetString(82442432))

            ' Eleven report lines follow, in this order: total, color, black, fax, the six extra
            ' counters and scans. Color comes before black here, which is the reverse of the color
            ' method's order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82436922) & mypagecount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82443870) & mycolorcount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82443894) & myblackcount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380239) & myfaxscount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380196) & extraCount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380222) & extraCount2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82379870) & extraCount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380147) & extraCount4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82380173) & extraCount5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82381431) & extraCount6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & mydeviceserial & ResourceStrings.GetString(82437485) & myscanscount)

            _logger.TraceLog(ResourceStrings.GetString(82360309), ResourceStrings.GetString(82379655))

            ' All thirteen calls pass mypagecount and mycolorcount. The toner and drum calls run
            ' in the order black, cyan, magenta, yellow, and then come single calls for fuser,
            ' waste toner and three Xerox-specific parts, all with Color_Na.
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            ' These three _dh members are passed through CStr, while the other supply kinds are
            ' passed as they are.
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)
            PollPrinterStatus(ip, comm, version, minDate, mypagecount, mycolorcount, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), CStr(_dh.Xerox_Fan_Filter), _dh.Color_Na, mydevicename, mydevicemac, _deviceSerial, mydeviceserial)

            ' Alerts and events are read after all thirteen polls, so an SnmpException in any poll
            ' skips them.
            Alertas = GetDeviceAlerts(ip, comm, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, version, mydeviceserial, _deviceName, _deviceSerial, mypagecount)

            ' As in the monochrome method, this inner Try keeps failures in the XML and inventory
            ' steps from reaching the SnmpException handler. They are recorded in _errorLog and
            ' GravaLogError is called.
            Try
                WriteXMLData(ip, comm, version, mydevicemac, mydevicename, mydeviceserial, currentDate)
                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, mydevicemac, mydevicename, mydeviceserial, mydevicefirmware, ModelName, String.Empty, ModelHomolog.Replace(","c, "#"c), deviceDescription.Replace(","c, "#"c), ip, strAjuda.Replace(","c, "#"c), deviceClass, deviceGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch Exception As SnmpException
            ' Only SnmpException is handled here. The trace entry carries the exception message
            ' after a fixed resource string.
            _logger.TraceLog(ResourceStrings.GetString(82359782), ResourceStrings.GetString(82379631) & Exception.Message)
        End Try

    End Sub

End Class
