' Gathers one device's identity, counters and supply data over SNMP, reads a fixed set of values
' from an HTTP status response, and turns them into report lines, metric records, alerts and
' inventory output. CollectDeviceReport2 works on shared fields of the partial GetData class: it
' clears _reportLines and _detailLines, appends to _reportLines using _deviceName and
' _deviceSerial, and sets DeviceHomolog, Alertas and Eventos. The steps run in a fixed order:
' identity and counter queries, the three counter lines, the web status values, twenty-two
' RecordDeviceMetrics calls, alerts and events, then XML and inventory writing. The outer handler
' catches only SnmpException, while the web status block and the output block each have their own
' handler, so a failure there is logged without ending the method.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' address, community and version are passed unchanged to every query and metric call; address
    ''' is also placed inside the status request URL and handed to SaveInventoryReport.
    ''' </summary>
    Private Sub CollectDeviceReport2(ByVal address As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)


        ' Any SnmpException from a query aborts the rest of the method, and by then _reportLines
        ' has already been cleared, so a device whose first query fails leaves no lines at all;
        ' exceptions of other types are not caught here and leave the method.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are shared class state, so they are emptied first to keep lines from an
            ' earlier device out of this one's output.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82407545), ResourceStrings.GetString(82379712))
            Dim model As String
            Dim source As String = ResourceStrings.GetString(82402837)
            ' deviceId and model are reused below in every report line, every RecordDeviceMetrics
            ' call, the events query, WriteXMLData and SaveInventoryReport.
            Dim deviceId As String = QueryValueText(address, community, version, ResourceStrings.GetString(82407517))
            model = QueryValueText(address, community, version, ResourceStrings.GetString(82407472))
            Dim countA As Integer
            Dim totalCount As Integer
            Dim timeText As String
            Dim dateText As String
            Dim statusLines As String()
            Dim manufacturer As String
            Dim i As Integer
            Dim countB As Integer
            Dim value1 As Integer
            Dim value2 As Integer
            Dim value3 As Integer
            Dim value4 As Integer
            Dim value5 As Integer
            Dim value6 As Integer
            Dim value7 As Integer
            Dim value8 As Integer
            Dim value9 As Integer
            Dim value10 As Integer
            Dim textValue1 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))
            Dim textValue2 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))
            ' The raw query text has every occurrence of one resource substring removed before
            ' HexToString converts it; hexValue2 on the next line goes through the same steps for
            ' a different query.
            Dim hexValue1 As String = HexToString(QueryValueText(address, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue2 As String = HexToString(QueryValueText(address, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas become semicolons so this value holds no comma when it reaches
            ' SaveInventoryReport.
            Dim textValue3 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82411047)).Replace(","c, ";"c)
            ' dateText goes into each report line, WriteXMLData and SaveInventoryReport, while
            ' timeText is only passed to RecordDeviceMetrics.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim notAvailable1 As String = ResourceStrings.GetString(82443000)
            Dim notAvailable2 As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82379703))
            countB = QueryValueInt(address, community, version, ResourceStrings.GetString(82407447))
            countA = QueryValueInt(address, community, version, ResourceStrings.GetString(82407905))
            ' The total is the plain sum of the two queried counters, for example countA 1200 and
            ' countB 300 give 1500; a sum beyond Integer range raises OverflowException, which the
            ' outer SnmpException handler does not catch.
            totalCount = countA + countB
            _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82379679))
            manufacturer = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            ' Each report line is device name, serial, date and model joined by the same separator
            ' resource, followed by a per-metric resource string and the value; these three lines
            ' carry the total, countA and countB in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(countA))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(countB))

            Try
                ' The object returned by Web_Request has a member fetched late-bound by name, with
                ' a carriage return as its argument, and the result must be a String array or
                ' CType throws into the handler below.
                statusLines = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())
                ' Every element is traced with its index before any is read, so the log shows the
                ' whole response even when a later conversion fails.
                For i = 0 To statusLines.Count() - 1
                    _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82387461) & CStr(i) & ResourceStrings.GetString(82407867) & statusLines(i))
                Next
                value1 = 0
                value2 = 0
                value3 = 0
                value4 = 0
                value5 = 0
                value6 = 0
                value7 = 0
                value8 = 0
                value9 = 0
                value10 = 0
                ' Fixed positions are read, the highest being 51, so the response needs at least
                ' 52 elements; with only 40 elements, indexes 39, 15, 33, 38, 14 and 32 succeed
                ' but index 41 throws, and a non-numeric element makes CInt throw as well.
                value1 = CInt(statusLines(39))
                value2 = CInt(statusLines(15))
                value3 = CInt(statusLines(33))
                value4 = CInt(statusLines(38))
                value5 = CInt(statusLines(14))
                value6 = CInt(statusLines(32))
                value7 = CInt(statusLines(41))
                value8 = CInt(statusLines(17))
                value9 = CInt(statusLines(35))
                value10 = CInt(statusLines(51))
                ' The ten lines are added only after all ten conversions succeed, so any failure
                ' above leaves none of them in _reportLines rather than a partial set.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(value1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407848) & CStr(value2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407824) & CStr(value3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(value4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407803) & CStr(value5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407778) & CStr(value6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82406371) & CStr(value7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407756) & CStr(value8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82407734) & CStr(value9))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(value10))
            Catch ex As Exception
                ' Only the message is traced; the counter lines already added stay, and the method
                ' goes on to the metric calls.
                _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82407699) & ex.Message)
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82426911), ResourceStrings.GetString(82379655))
            ' Each call receives the same counters, timeText, deviceId, source, serial and model,
            ' plus four resource strings, a part kind from _dh and a color from _dh; the calls run
            ' in a fixed sequence covering four colors each of toner, drum and developer, then
            ' single parts with _dh.Color_Na.
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82399337), _dh.Toner, _dh.Color_Cyan, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82399565), _dh.Toner, _dh.Color_Magenta, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82399707), _dh.Toner, _dh.Color_Yellow, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82403079), _dh.Toner, _dh.Color_Black, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82400161), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82400389), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82400019), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82399807), _dh.Drum_Photoconductor, _dh.Color_Black, deviceId, source, _deviceSerial, model)
            ' From here on the fourth resource argument is the same string in every remaining
            ' call, while the three before it still differ per call.
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), ResourceStrings.GetString(82408169), _dh.Developer, _dh.Color_Cyan, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), ResourceStrings.GetString(82408169), _dh.Developer, _dh.Color_Magenta, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), ResourceStrings.GetString(82408169), _dh.Developer, _dh.Color_Yellow, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), ResourceStrings.GetString(82408169), _dh.Developer, _dh.Color_Black, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), ResourceStrings.GetString(82408169), _dh.Transfer_Unit, _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), ResourceStrings.GetString(82408169), _dh.Cleaner_Unit, _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), ResourceStrings.GetString(82408169), _dh.Fuser, _dh.Color_Na, deviceId, source, _deviceSerial, model)
            ' This _dh member, like the others wrapped in CStr below, is converted to a string
            ' before being passed as the part kind.
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_T2_Roller), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), ResourceStrings.GetString(82408169), _dh.Waste_Toner, _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410676), ResourceStrings.GetString(82410633), ResourceStrings.GetString(82410602), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_ADF_Roller), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410575), ResourceStrings.GetString(82410528), ResourceStrings.GetString(82410501), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_ADF_Rubber_Pad), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410982), ResourceStrings.GetString(82410939), ResourceStrings.GetString(82410908), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_MP_Roller), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410865), ResourceStrings.GetString(82410834), ResourceStrings.GetString(82410807), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_Tray_1_Roller), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            RecordDeviceMetrics(address, community, version, timeText, totalCount, countA, ResourceStrings.GetString(82410760), ResourceStrings.GetString(82411245), ResourceStrings.GetString(82411214), ResourceStrings.GetString(82408169), CStr(_dh.Samsung_Tray_2_Roller), _dh.Color_Na, deviceId, source, _deviceSerial, model)
            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos on the next line
            ' comes from _deviceEvents, which also receives model, name, serial and the computed
            ' total.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, model, _deviceName, _deviceSerial, totalCount)
            ' XML and summary writing share one handler. If WriteXMLData throws, SaveInventoryReport
            ' is not called for this device.
            Try
                WriteXMLData(address, community, version, source, deviceId, model, dateText)
                ' Commas in both converted hex values and in textValue1 become '#' here, while
                ' textValue3 already had its commas turned into ';' when it was read.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, source, deviceId, model, textValue3, textValue2, String.Empty, hexValue1.Replace(","c, "#"c), hexValue2.Replace(","c, "#"c), address, textValue1.Replace(","c, "#"c), notAvailable1, notAvailable2)
            Catch ex As Exception
                ' The error entry is framed by the same resource line at start and end, and the
                ' two middle entries carry the current time in the same format used for dateText.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after the four entries are added, so it sees the
                ' complete block for this failure.
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            ' Only the message is traced under a different category from the progress traces;
            ' whatever was added to _reportLines before the failure stays there.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub
End Class
