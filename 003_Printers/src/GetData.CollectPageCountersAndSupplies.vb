' Collects one printer's identity values, page counters and supply readings, then hands them to
' the class's report, XML, alert and inventory writers. Each of the five procedures runs the same
' steps in the same order: trace, clear the shared _reportLines and _detailLines, read identity
' values, read counters, add one report line per counter, poll supplies through PollPrinterStatus,
' fetch alerts and events, write XML, and save the inventory record. They differ only in which
' counters and supplies they read and in the resource keys chosen for them. An SnmpException at
' any step is traced and ends the procedure, and anything already added to the lists stays there.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads four counters (total, black, copy, and scan as the sum of two queries) and adds a
    ''' report line for each. It then polls toner and drum through PollPrinterStatus before the
    ''' alert, XML and inventory steps.
    ''' </summary>
    Private Sub CollectPageCountersAndSupplies(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal forceRead As Boolean)
        ' Only SnmpException is handled here. Any other exception, such as an overflow when the
        ' two scan counters are added, leaves the procedure and reaches the caller.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379739))
            ' All five procedures set DeviceHomolog from the same resource key, so this property
            ' reads the same whichever collector ran.
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are instance state shared with the other collectors of this class.
            ' Clearing them first keeps lines from an earlier device out of this run. A failure
            ' later in the Try leaves the lists holding only the lines added before it.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379712))
            ' Brand and model are fixed resource values, not device replies. Brand comes from the
            ' same key in every procedure. Model uses this procedure's own trace category key, so
            ' each procedure reports its own fixed model.
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim model As String = ResourceStrings.GetString(82361797)
            ' Every QueryValueText call takes the same ip, community and version, plus a resource
            ' key that selects which value is read. Replies are used as returned, except where a
            ' line below trims or converts them.
            Dim deviceId As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim locationText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            ' The resource substring is removed from the raw reply before HexToString converts it.
            ' The removal therefore acts on the unconverted text. Swapping the two steps would
            ' apply it to the converted result instead.
            Dim contactText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nameText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas become semicolons first, so either character splits the reply. For example,
            ' "a,b;c" becomes "a;b;c" and splits into three parts, and the value taken is "b". Any
            ' parts after the second are dropped.
            Dim addressParts() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' addressValue is the second part. A reply with no separator gives one part, and
            ' addressValue is then empty.
            Dim addressValue As String = If(addressParts.Length > 1, addressParts(1), String.Empty)
            ' DateTime.Now is read twice, once per format, so the two strings can fall on
            ' different sides of a clock tick. dateText goes into the report lines, WriteXMLData
            ' and SaveInventoryReport, while timestamp goes only to PollPrinterStatus.
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both status values are constants from ResourceStrings rather than device replies.
            ' They only reach SaveInventoryReport.
            Dim statusCode As String = ResourceStrings.GetString(82439336)
            Dim statusKind As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379703))
            ' Counters come back as Integer from QueryValueInt. totalPages is reused below for a
            ' report line, for both counter arguments of each PollPrinterStatus call, and for the
            ' events query.
            Dim totalPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            Dim blackPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82362566))
            Dim copyPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365965))
            ' Scan pages are the sum of two separate counter reads. Integer addition raises
            ' OverflowException under default Visual Basic settings when the sum passes
            ' Integer.MaxValue, and the SnmpException handler does not catch it.
            Dim scanPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370551)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82370499))
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            ' Each report line joins name, serial, date and deviceId with one separator key, then
            ' a counter-specific key, then the count turned to text by &. For example, totalPages
            ' 1200 gives a line ending with that key followed by "1200". The four lines differ
            ' only in that key and count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & blackPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379655))
            ' Each supply poll passes the connection values, the timestamp, totalPages twice,
            ' three resource keys specific to that supply, then a supply type and color from _dh,
            ' followed by model, brand, serial and deviceId. The toner call uses the same three
            ' keys in all five procedures.
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            ' Alertas comes from this class's GetDeviceAlerts. The next line fills Eventos from
            ' the _deviceEvents object, which is given the identity values and totalPages as well.
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            ' WriteXMLData gets the connection values again along with brand, model, deviceId and
            ' dateText. It runs after the supply polls and the alert queries.
            WriteXMLData(ip, community, version, brand, model, deviceId, dateText)
            ' Commas in contact, name and location are replaced with '#', so no comma from these
            ' fields reaches SaveInventoryReport. The firmware and address values are passed
            ' unchanged.
            SaveInventoryReport(_deviceName, _deviceSerial, dateText, brand, model, deviceId, addressValue, firmwareText, String.Empty, contactText.Replace(","c, "#"c), nameText.Replace(","c, "#"c), ip, locationText.Replace(","c, "#"c), statusCode, statusKind)
        Catch ex As SnmpException
            ' Only the exception message is appended to the trace text, under the same category
            ' key as this procedure's other trace entries. Nothing is rethrown, so the caller sees
            ' the call return normally.
            _logger.TraceLog(ResourceStrings.GetString(82361797), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same order of steps as CollectPageCountersAndSupplies, but only the total counter is read.
    ''' So only one report line is added before the toner and drum polls.
    ''' </summary>
    Private Sub CollectBasicPageCount(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal forceRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379712))
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim model As String = ResourceStrings.GetString(82361761)
            Dim deviceId As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim locationText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim contactText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nameText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim addressParts() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' addressValue is the second part of the address reply. Without a comma or
            ' semicolon it is empty.
            Dim addressValue As String = If(addressParts.Length > 1, addressParts(1), String.Empty)
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim statusCode As String = ResourceStrings.GetString(82439336)
            Dim statusKind As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379703))
            Dim totalPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            ' This is the only report line here, since no black, copy or scan counters are read.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379655))
            ' Toner and drum are polled with the same resource keys as in
            ' CollectPageCountersAndSupplies, so those supplies are read the same way.
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            WriteXMLData(ip, community, version, brand, model, deviceId, dateText)
            SaveInventoryReport(_deviceName, _deviceSerial, dateText, brand, model, deviceId, addressValue, firmwareText, String.Empty, contactText.Replace(","c, "#"c), nameText.Replace(","c, "#"c), ip, locationText.Replace(","c, "#"c), statusCode, statusKind)
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82361761), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the total counter, like CollectBasicPageCount. The drum poll uses its own three
    ''' resource keys, while toner keeps the keys shared with the other procedures.
    ''' </summary>
    Private Sub CollectAlternateSupplies(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal forceRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379712))
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim model As String = ResourceStrings.GetString(82361737)
            Dim deviceId As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim locationText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim contactText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nameText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim addressParts() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' addressValue is the second part of the address reply. Without a comma or
            ' semicolon it is empty.
            Dim addressValue As String = If(addressParts.Length > 1, addressParts(1), String.Empty)
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim statusCode As String = ResourceStrings.GetString(82439336)
            Dim statusKind As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379703))
            Dim totalPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379655))
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            ' These three drum keys differ from the drum keys in the other four procedures. The
            ' supply type and color passed are the same.
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            WriteXMLData(ip, community, version, brand, model, deviceId, dateText)
            SaveInventoryReport(_deviceName, _deviceSerial, dateText, brand, model, deviceId, addressValue, firmwareText, String.Empty, contactText.Replace(","c, "#"c), nameText.Replace(","c, "#"c), ip, locationText.Replace(","c, "#"c), statusCode, statusKind)
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82361737), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same four counters as CollectPageCountersAndSupplies. The black and scan counters
    ''' use different resource keys, and scan comes from a single query rather than a sum.
    ''' </summary>
    Private Sub CollectCounterSupplies(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal forceRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379712))
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim model As String = ResourceStrings.GetString(82361714)
            Dim deviceId As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim locationText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim contactText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nameText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim addressParts() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' addressValue is the second part of the address reply. Without a comma or
            ' semicolon it is empty.
            Dim addressValue As String = If(addressParts.Length > 1, addressParts(1), String.Empty)
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim statusCode As String = ResourceStrings.GetString(82439336)
            Dim statusKind As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379703))
            Dim totalPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            ' The black counter key differs from the ones in CollectPageCountersAndSupplies and
            ' CollectFullSupplyReport. Copy and total use the shared keys.
            Dim blackPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82367133))
            Dim copyPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365965))
            ' Scan comes from one query here, so unlike the summed versions there is no addition
            ' and no overflow case.
            Dim scanPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82367006))
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            ' The four lines are added in the order total, black, copy, scan. Any reader of
            ' _reportLines that expects this order gets it from these four calls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & blackPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379655))
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            WriteXMLData(ip, community, version, brand, model, deviceId, dateText)
            SaveInventoryReport(_deviceName, _deviceSerial, dateText, brand, model, deviceId, addressValue, firmwareText, String.Empty, contactText.Replace(","c, "#"c), nameText.Replace(","c, "#"c), ip, locationText.Replace(","c, "#"c), statusCode, statusKind)
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The widest collector: it reads total, black, copy, scan as a sum of two queries, and duplex.
    ''' It adds five report lines and polls four supplies: toner, drum, fuser and transfer roller.
    ''' </summary>
    Private Sub CollectFullSupplyReport(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal forceRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379739))
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379712))
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim model As String = ResourceStrings.GetString(82361694)
            Dim deviceId As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim locationText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim firmwareText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim contactText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nameText As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim addressParts() As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' addressValue is the second part of the address reply. Without a comma or
            ' semicolon it is empty.
            Dim addressValue As String = If(addressParts.Length > 1, addressParts(1), String.Empty)
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim statusCode As String = ResourceStrings.GetString(82439336)
            Dim statusKind As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379703))
            Dim totalPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365557))
            ' The black counter key here is a third variant, unlike the other two procedures that
            ' read black pages.
            Dim blackPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82363924))
            Dim copyPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82365965))
            ' The two scan keys differ from those in CollectPageCountersAndSupplies, but the
            ' result is still a sum. The same overflow case applies, and it is not caught here.
            Dim scanPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370410)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82370463))
            ' The duplex counter is read only in this procedure.
            Dim duplexPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82366089))
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & blackPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyPages)
            ' The duplex line is placed between the copy and scan lines, so here scan is the fifth
            ' line rather than the fourth.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & duplexPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379655))
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, model, brand, _deviceSerial, deviceId)
            ' The fuser and transfer roller polls pass _dh.Color_Na instead of _dh.Color_Black.
            ' Like the other polls, they also get totalPages for both counter arguments.
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, model, brand, _deviceSerial, deviceId)
            PollPrinterStatus(ip, community, version, timestamp, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, model, brand, _deviceSerial, deviceId)
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceId, _deviceName, _deviceSerial, totalPages)
            WriteXMLData(ip, community, version, brand, model, deviceId, dateText)
            ' The inventory record is saved last with the same arguments as in the other
            ' procedures, including String.Empty in the ninth position. It is therefore written
            ' only after every earlier step has finished without an SnmpException.
            SaveInventoryReport(_deviceName, _deviceSerial, dateText, brand, model, deviceId, addressValue, firmwareText, String.Empty, contactText.Replace(","c, "#"c), nameText.Replace(","c, "#"c), ip, locationText.Replace(","c, "#"c), statusCode, statusKind)
        Catch ex As SnmpException
            ' Same handling as the other collectors: the message is traced under this procedure's
            ' category key. Any lines already added to _reportLines stay in place.
            _logger.TraceLog(ResourceStrings.GetString(82361694), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
