' Three variants read one printer's counters, build report lines and save them, using the
' connection arguments as400, Campo and deviceId. Each variant clears _reportLines and
' _detailLines and sets DeviceHomolog. It then reads identity and counter values through
' QueryValueText and QueryValueInt and appends one formatted line per counter to _reportLines,
' with extra lines for some device names. Next it polls consumables through PollPrinterStatus,
' stores Alertas and Eventos, and ends with WriteXMLData followed by SaveInventoryReport. The
' variants differ in which counters they read, how they adjust them by device name, and how they
' handle save failures.
Imports Printers.DO
Imports System.Text
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports Printers.Classes
Imports System.Data
Imports System.Data.OleDb


Partial Public Class GetData

    ''' <summary>
    ''' Reads the full counter set for one device and then saves it. This covers page totals, color
    ''' and mono counts, their extras and a summed count. It also polls toner and drum for four
    ''' colors plus four single consumables, and collects alerts and events. Only SnmpException is
    ''' caught at this level. Any other exception goes to the caller.
    ''' </summary>
    Private Sub ReadFullReport(ByVal as400 As String, ByVal Campo As String, ByVal deviceId As String, ByVal Col As Boolean)
        ' Everything after the two Clear calls runs inside this Try, so an SnmpException from any
        ' query ends the method early. In that case _reportLines keeps whatever lines were added
        ' before the failure, and nothing is saved.
        Try

            ' Every trace call in this method passes the same first key, 82358851. The same key is
            ' also used as methodName below, so trace entries and saved data carry the same method
            ' label.
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set from the same resource key in all three read methods, before
            ' any query runs.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing both lists first keeps lines from the previously read device out of this
            ' device's report. The fields are shared by the whole GetData class.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379712))
            Dim deviceCode As String
            Dim totalCount, monoCount As Integer
            ' moduleText and methodName are passed unchanged to every PollPrinterStatus call,
            ' WriteXMLData and SaveInventoryReport, so all records from one run share them.
            Dim moduleText As String = ResourceStrings.GetString(82364652)
            Dim methodName As String = ResourceStrings.GetString(82358851)
            ' deviceCode is part of every report line and is also passed to the polls, the event
            ' reader and the save.
            deviceCode = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82390088))
            Dim timestamp, dateStamp, statusText As String
            Dim colorCount, colorExtra, monoExtra, totalExtra As Integer
            Dim descriptionText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442456))
            ' The queried text has every occurrence of one resource string removed before
            ' HexToString converts it. The next line does the same with a second key.
            Dim firstHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim secondHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are first turned into semicolons so that both act as separators. For example,
            ' "a,b;c" becomes "a;b;c" and splits into three parts, giving secondPart "b".
            Dim parts() As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Without a comma or semicolon in the queried text, secondPart is empty.
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            ' timestamp and dateStamp come from two separate DateTime.Now calls. If a clock
            ' boundary falls between the calls, the two can describe different instants. timestamp
            ' goes into the report lines and the save, while dateStamp goes only to the polls.
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' extraText1 and extraText2 are fixed resource strings passed as the last two
            ' SaveInventoryReport arguments. ReadBasicReport uses a different key for the first
            ' one, and ReadAlternateReport uses a different key for the second.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365557))
            colorCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365784))
            monoCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365748))
            colorExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366053))
            monoExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366001))
            totalExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366089))
            ' sumCount is the sum of two separately queried counters. It is computed once here and
            ' is never adjusted by the device-name branches below.
            Dim sumCount As Integer = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82370160)) + QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82370124))
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379679))
            statusText = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442432))

            ' This is an ordinal match of the upper-cased device name against one resource string.
            ' When it matches, the extra counters are folded into the base counts before any line
            ' is written. For example, totalCount 1000 and totalExtra 200 become 1200, and the
            ' same 1200 is then passed to the polls and the event reader.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then
                totalCount = totalCount + totalExtra
                monoCount = monoCount + monoExtra
                colorCount = colorCount + colorExtra
            End If

            ' Every line has the same shape: name, serial, timestamp and deviceCode joined by the
            ' separator key, then a per-counter label key and the integer value. This method
            ' always writes these seven lines, in this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443894) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443870) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380222) & colorExtra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380196) & monoExtra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380239) & totalExtra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82437485) & sumCount)

            ' This check uses a different resource key from the one above. The net values subtract
            ' the extras from the current counts. For example, totalCount 1000 and totalExtra 200
            ' give totalNet 800. If the earlier name check also matched, the net equals the
            ' originally queried count, since the extra was added and then subtracted.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                Dim totalNet As Integer = totalCount - totalExtra
                Dim colorNet As Integer = colorCount - colorExtra
                Dim monoNet As Integer = monoCount - monoExtra
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82379870) & totalNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380173) & colorNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380147) & monoNet)
            End If

            ' Each PollPrinterStatus call receives three resource keys, a consumable constant from
            ' _dh and a colour constant. The same dateStamp, counts and identity values go to
            ' every call. The first four poll toner for four colours and the next four poll the
            ' drum for the same four colours.
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379655))
            ' monoCount is passed here after any adjustment made in the device-name branch above.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, methodName, moduleText, _deviceSerial, deviceCode)
            ' The last four polls pair their keys with _dh.Color_Na instead of a colour.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, methodName, moduleText, _deviceSerial, deviceCode)
            ' These two _dh members are passed through CStr, unlike the other consumable
            ' arguments.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, methodName, moduleText, _deviceSerial, deviceCode)

            ' Alertas comes from this class's GetDeviceAlerts, and Eventos from
            ' _deviceEvents.GetDeviceAlerts. The second call also receives deviceCode, the name,
            ' the serial and totalCount, including any extras added earlier.
            Alertas = GetDeviceAlerts(as400, Campo, deviceId)
            Eventos = _deviceEvents.GetDeviceAlerts(as400, Campo, deviceId, deviceCode, _deviceName, _deviceSerial, totalCount)

            ' Failures in the XML write or the save are logged and swallowed here, so the caller
            ' is not told. If WriteXMLData fails, SaveInventoryReport is not called.
            Try
                ' The inner Catch accepts every Exception, so an SnmpException from these two
                ' calls is written to _errorLog and does not reach the outer SnmpException
                ' handler.
                WriteXMLData(as400, Campo, deviceId, moduleText, methodName, deviceCode, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, moduleText, methodName, deviceCode, secondPart, firmwareText, String.Empty, firstHexValue.Replace(","c, "#"c), secondHexValue.Replace(","c, "#"c), as400, descriptionText.Replace(","c, "#"c), extraText1, extraText2)
            Catch ex As Exception
                ' The error entry is framed by the same resource line above and below. Each of the
                ' two middle lines gets its own DateTime.Now stamp, and the second also carries
                ' ex.Message. GravaLogError runs after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The trace message appends ex.Message to a fixed resource string. No error-log entry
            ' is written on this path, and nothing is saved.
            _logger.TraceLog(ResourceStrings.GetString(82358851), ResourceStrings.GetString(82379631) & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Reads a smaller counter set than ReadFullReport: a total, two further counts, a total extra
    ''' and a summed count. It polls only the black toner and a black drum, then writes XML and
    ''' saves. Unlike the other two variants, it has no inner handler around the save. An
    ''' SnmpException there is traced by the outer Catch, and any other exception reaches the
    ''' caller.
    ''' </summary>
    Private Sub ReadBasicReport(ByVal as400 As String, ByVal Campo As String, ByVal deviceId As String, ByVal Col As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82358831), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            ' This trace call passes a different first key from the other trace calls in this
            ' method.
            _logger.TraceLog(ResourceStrings.GetString(82362011), ResourceStrings.GetString(82379712))
            Dim deviceCode, timestamp As String
            Dim totalCount As Integer
            Dim statusText As String
            Dim moduleText As String = ResourceStrings.GetString(82364652)
            Dim methodName As String = ResourceStrings.GetString(82358831)
            deviceCode = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82390088))
            Dim dateStamp As String
            Dim firstCount, totalExtra As Integer
            Dim descriptionText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442456))
            Dim firstHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim secondHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim parts() As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim extraText1 As String = ResourceStrings.GetString(82439336)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82358831), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365557))
            ' firstCount is always queried here, even when the name check below replaces its
            ' value.
            firstCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369225))
            Dim secondCount, sumCount As Integer
            ' Unlike the other name checks, this one compares the device name without ToUpper. The
            ' match is therefore exact and case-sensitive, and on a match firstCount is re-read
            ' with a different key.
            If _deviceName.Equals(ResourceStrings.GetString(82368035)) Then
                firstCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366386))
            End If
            secondCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365965))
            ' As in ReadFullReport, sumCount adds two queried counters, but here it uses different
            ' keys.
            sumCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369499)) + QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369449))
            totalExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366089))
            _logger.TraceLog(ResourceStrings.GetString(82358831), ResourceStrings.GetString(82379679))
            statusText = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442432))

            ' This method writes five lines, using label keys that partly differ from
            ' ReadFullReport's. No extra counts are folded into the base counts here.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82437526) & firstCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82437538) & secondCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380239) & totalExtra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82396728) & sumCount)

            ' This name check writes only totalNet, computed as totalCount minus totalExtra. For
            ' example, 1000 and 200 give 800. No colour or mono net is produced here.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                Dim totalNet As Integer = totalCount - totalExtra
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82379870) & totalNet)
            End If

            _logger.TraceLog(ResourceStrings.GetString(82358831), ResourceStrings.GetString(82379655))
            ' No mono count is read in this method, so totalCount is passed for both count
            ' parameters.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)
            ' This drum poll uses the key triple that ReadFullReport pairs with the cyan drum, but
            ' passes Color_Black.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)

            Alertas = GetDeviceAlerts(as400, Campo, deviceId)
            Eventos = _deviceEvents.GetDeviceAlerts(as400, Campo, deviceId, deviceCode, _deviceName, _deviceSerial, totalCount)
            ' Without a local Try, WriteXMLData must succeed before SaveInventoryReport runs. An
            ' SnmpException from either call is traced at the outer Catch, and other exceptions
            ' are not caught here.
            WriteXMLData(as400, Campo, deviceId, moduleText, methodName, deviceCode, timestamp)
            SaveInventoryReport(_deviceName, _deviceSerial, timestamp, moduleText, methodName, deviceCode, secondPart, firmwareText, String.Empty, firstHexValue.Replace(","c, "#"c), secondHexValue.Replace(","c, "#"c), as400, descriptionText.Replace(","c, "#"c), extraText1, extraText2)

        Catch ex As SnmpException
            ' The trace message appends ex.Message to the same fixed resource string used by the
            ' other two variants.
            _logger.TraceLog(ResourceStrings.GetString(82358831), ResourceStrings.GetString(82379631) & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Reads counters like ReadFullReport but picks them per device name. One name reads an
    ''' alternate total and colour count and derives mono by subtraction. Other names read colour
    ''' and mono directly. Net counters are read or derived for certain names only and stay zero
    ''' otherwise. It then polls four toner and four drum entries, stores alerts and events, and
    ''' saves inside a local handler.
    ''' </summary>
    Private Sub ReadAlternateReport(ByVal as400 As String, ByVal Campo As String, ByVal deviceId As String, ByVal Col As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379712))
            Dim deviceCode, timestamp As String
            Dim monoCount, totalCount As Integer
            Dim moduleText As String = ResourceStrings.GetString(82364652)
            Dim methodName As String = ResourceStrings.GetString(82358795)
            deviceCode = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82390088))
            Dim dateStamp As String
            ' The net values start at zero and stay zero unless one of the name checks below sets
            ' them.
            Dim colorCount, totalNet, colorNet, monoNet As Integer
            Dim statusText As String
            Dim totalExtra, monoExtra, colorExtra, altTotal, otherCount, sumCount As Integer
            Dim descriptionText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442456))
            Dim firstHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim secondHexValue As String = HexToString(QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim parts() As String = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            ' extraText2 uses a different key from the other two variants, while extraText1 uses
            ' the same key as ReadFullReport.
            Dim extraText2 As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365557))
            ' These zeros are always replaced by one of the two branches below.
            colorCount = 0
            monoCount = 0
            totalExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366089))
            monoExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366001))
            colorExtra = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366053))
            ' altTotal is queried for every device, but only the first name check below uses it.
            altTotal = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365938))
            otherCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82439498))
            totalNet = 0
            colorNet = 0
            monoNet = 0
            ' For this name, mono is derived by subtraction. For example, altTotal 5000 and
            ' colorCount 1800 give monoCount 3200, and the result is negative if the colour count
            ' exceeds altTotal. Other names read colour and mono directly with the same keys
            ' ReadFullReport uses.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368019)) Then
                colorCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365889))
                monoCount = altTotal - colorCount
            Else
                colorCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365784))
                monoCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365748))
            End If
            ' This repeats the previous condition, so both branches run for the same device names.
            ' For those names, the three net counters are read with their own keys.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368019)) Then
                totalNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369186))
                colorNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369137))
                monoNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82369100))
            End If
            ' For this second name, the net counters are read with the same keys as altTotal and
            ' the alternate colour count, plus a third key. totalNet therefore matches altTotal
            ' for these devices.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368003)) Then
                totalNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365938))
                colorNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365889))
                monoNet = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82365852))
            End If
            ' Unlike the other variants, sumCount here is a single queried counter.
            sumCount = QueryValueInt(as400, Campo, deviceId, ResourceStrings.GetString(82366251))
            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379679))
            statusText = QueryValueText(as400, Campo, deviceId, ResourceStrings.GetString(82442432))

            ' For the alternate-total name, the total line carries altTotal instead of totalCount,
            ' under the same label key. This block also includes the three net lines. Both blocks
            ' list mono before colour, the reverse of ReadFullReport, and add the otherCount line.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368019)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82436922) & altTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443870) & monoCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443894) & colorCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380239) & totalExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380196) & monoExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380222) & colorExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82381431) & otherCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82379870) & totalNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380173) & colorNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380147) & monoNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82437485) & sumCount)
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82436922) & totalCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443870) & monoCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82443894) & colorCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380239) & totalExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380196) & monoExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380222) & colorExtra)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82381431) & otherCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82437485) & sumCount)
            End If

            ' This block recomputes the nets from the current counts. It overwrites any net values
            ' read earlier, then appends three net lines after the main block.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                totalNet = totalCount - totalExtra
                colorNet = colorCount - colorExtra
                monoNet = monoCount - monoExtra
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82379870) & totalNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380173) & colorNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380147) & monoNet)
            End If

            ' This block appends the nets for the second name, using the values read in the branch
            ' at 235.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368003)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82379870) & totalNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380173) & colorNet)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceCode & ResourceStrings.GetString(82380147) & monoNet)
            End If

            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379655))
            ' The calls pair key triples with colour constants differently from ReadFullReport.
            ' The triple used there for cyan toner goes with Color_Yellow here, and the yellow
            ' triple goes with Color_Cyan. The drum calls also use different triples for the same
            ' colours, so editing keys in one method does not update the others.
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, methodName, moduleText, _deviceSerial, deviceCode)
            PollPrinterStatus(as400, Campo, deviceId, dateStamp, totalCount, monoCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, methodName, moduleText, _deviceSerial, deviceCode)

            ' totalCount passed to the event reader is the queried total, not altTotal, even for
            ' the alternate-total name.
            Alertas = GetDeviceAlerts(as400, Campo, deviceId)
            Eventos = _deviceEvents.GetDeviceAlerts(as400, Campo, deviceId, deviceCode, _deviceName, _deviceSerial, totalCount)

            ' As in ReadFullReport, save failures are logged and swallowed here. A failed XML
            ' write skips SaveInventoryReport.
            Try
                ' Because the inner Catch accepts every Exception, an SnmpException raised here is
                ' logged to _errorLog rather than traced by the outer handler.
                WriteXMLData(as400, Campo, deviceId, moduleText, methodName, deviceCode, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, moduleText, methodName, deviceCode, secondPart, firmwareText, String.Empty, firstHexValue.Replace(","c, "#"c), secondHexValue.Replace(","c, "#"c), as400, descriptionText.Replace(","c, "#"c), extraText1, extraText2)
            Catch ex As Exception
                ' The error block follows the same four-line layout as ReadFullReport's, with each
                ' middle line taking its own timestamp before GravaLogError runs.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException from the query and poll stage reaches this handler, and any lines
            ' already added remain in _reportLines unsaved.
            _logger.TraceLog(ResourceStrings.GetString(82358795), ResourceStrings.GetString(82379631) & ex.Message)
        End Try


    End Sub

End Class
