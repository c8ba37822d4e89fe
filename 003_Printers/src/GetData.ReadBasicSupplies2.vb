' Reads supply levels and page counters from a printer over SNMP and turns them into report lines,
' supply polls, alerts and events, an XML snapshot and an inventory record. Each of the four
' readers runs the same steps in order: it clears the shared _reportLines and _detailLines
' buffers, queries identity values and counters through QueryValueText and QueryValueInt, and
' appends one report line per counter. It then calls PollPrinterStatus once per supply, fills
' Alertas and Eventos, and calls WriteXMLData and SaveInventoryReport. The readers differ in which
' counters they sum, which query keys they bind to which supply type and color, and how they
' handle exceptions. All four use the class fields _deviceName, _deviceSerial, _logger, _dh and
' _deviceEvents.
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.Runtime.InteropServices.Marshal
Imports System.Management
Imports System.ServiceProcess
Partial Public Class GetData
    ''' <summary>
    ''' Reports black toner, black drum and the fuser together with five counters. It has no
    ''' separate capacity value for the supply polls, so totalCount fills both counter slots of
    ''' PollPrinterStatus, after the name-based adjustment below.
    ''' </summary>
    Private Sub ReadBasicSupplies2(snmpVersion As String, host As String, community As String, extended As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared buffers are emptied first, so the lines appended below describe only
            ' this device. If an exception escapes later, the buffers hold only the lines added
            ' before it.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379712))
            Dim deviceId As String
            Dim totalCount As Integer
            Dim actualDateTime As String
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim sourceName As String = ResourceStrings.GetString(82358529)
            ' deviceId is queried once, before everything else, so every report line, supply poll,
            ' event call and inventory record of this run carries the same value.
            deviceId = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82390088))
            Dim status, timeStamp As String
            Dim monoCount As Integer
            Dim total As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource substring is removed from the reply before
            ' HexToString converts it. The memory value on the next line goes through the same two
            ' steps.
            Dim infoDevice As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim memory As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareSplit() As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Commas were turned into semicolons above, so both act as separators and this takes
            ' the second field: "A;B,C" yields "B". A reply with no separator has one element, and
            ' firmware is then empty.
            Dim firmware As String = If(firmwareSplit.Length > 1, firmwareSplit(1), String.Empty)
            ' actualDateTime and timeStamp come from two separate reads of Date.Now with different
            ' format strings, so they can differ if the clock ticks between them. actualDateTime
            ' stamps the report lines, the XML and the inventory record, and timeStamp goes only
            ' to PollPrinterStatus.
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim serialLabel As String = ResourceStrings.GetString(82439336)
            Dim brandSnmp As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379703))
            ' The counters are read after the identity values. totalCount can still be raised
            ' below, before anything uses it.
            totalCount = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365557))
            Dim usageCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82370249))
            Dim maxCapacity As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365965))
            monoCount = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366053))
            ' printCount is the sum of two counters, so 300 and 200 give 500. Visual Basic checks
            ' Integer addition for overflow by default, so a sum above Integer.MaxValue throws
            ' OverflowException, which the SnmpException handler does not catch.
            Dim printCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82370463)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82370410))
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379679))
            status = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442432))
            Select Case status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select
            ' The device name is upper-cased and then compared with an exact, case-sensitive
            ' Equals. On a match, monoCount is added to totalCount, so 1000 and 250 give 1250. The
            ' adjusted value feeds the first report line, all three supply polls and the event
            ' call, while the fourth report line still shows monoCount alone.
            Dim isMono As Boolean = _deviceName.ToUpper.Equals(ResourceStrings.GetString(82362617))
            If isMono Then
                totalCount = (totalCount + monoCount)
            End If
            ' Each report line joins the device name, serial, actualDateTime and deviceId with the
            ' same separator, then adds a per-counter label and the value. With totalCount at
            ' 1250, this line ends with its label followed by 1250. The five lines are added in
            ' the order total, usage, capacity, mono, print.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & usageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & maxCapacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & printCount)
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379655))
            ' There is one call per supply, in the order toner, drum, fuser. Each call passes its
            ' own trio of query keys plus a supply type and a color from _dh, and the fuser call
            ' passes Color_Na in place of a color.
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, sourceName, brand, _deviceSerial, deviceId)
            ' Alertas comes from this class's GetDeviceAlerts and Eventos from _deviceEvents,
            ' which also receives the identity values and totalCount. Both are set before the XML
            ' and inventory steps, so they keep their values even if those steps fail.
            Alertas = GetDeviceAlerts(snmpVersion, host, community)
            Eventos = _deviceEvents.GetDeviceAlerts(snmpVersion, host, community, deviceId, _deviceName, _deviceSerial, totalCount)
            ' This handler logs a failure of the XML snapshot or the inventory insert and then
            ' returns normally, so the report lines, Alertas and Eventos already set are kept. If
            ' WriteXMLData throws, SaveInventoryReport is not called.
            Try
                WriteXMLData(snmpVersion, host, community, brand, sourceName, deviceId, actualDateTime)
                ' Commas in the device info, memory and total replies become '#', so none of these
                ' three values passes a comma to SaveInventoryReport. An empty string fills the ninth
                ' argument.
                SaveInventoryReport(_deviceName, _deviceSerial, actualDateTime, brand, sourceName, deviceId, firmware, model, String.Empty, infoDevice.Replace(","c, "#"c), memory.Replace(","c, "#"c), snmpVersion, total.Replace(","c, "#"c), serialLabel, brandSnmp)
            Catch ex2 As Exception
                ' The error block writes four entries: a border line, a timestamped header, a
                ' timestamped line with the exception message, and the border again. It then calls
                ' GravaLogError. These timestamps use a fresh Date.Now, so they record when the
                ' failure happened, not actualDateTime.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex3 As SnmpException
            ' An SnmpException at any earlier step ends the run with a single trace entry. Lines
            ' already in _reportLines stay, and every step after the failing call is skipped.
            _logger.TraceLog(ResourceStrings.GetString(82358529), ResourceStrings.GetString(82379631) & ex3.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reports four-color toner and drum levels with three counters. Unlike ReadTonerAndDrumLevels,
    ''' it converts the usage and capacity replies with CInt, computes no copy, print or other sums,
    ''' and runs WriteXMLData and SaveInventoryReport without an inner handler.
    ''' </summary>
    Private Sub ReadTonerAndDrumLevelsParsed(snmpVersion As String, host As String, community As String, extended As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379712))
            Dim deviceId As String
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim sourceName As String = ResourceStrings.GetString(82359021)
            deviceId = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82390088))
            Dim totalCount, maxCapacity As Integer
            Dim timeStamp, actualDateTime, status As String
            Dim total As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442456))
            Dim infoDevice As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim memory As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareSplit() As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Without a comma or semicolon in the reply, firmware is empty.
            Dim firmware As String = If(firmwareSplit.Length > 1, firmwareSplit(1), String.Empty)
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' serialLabel and brandSnmp use different keys here than in ReadBasicSupplies2. Both
            ' values go only to SaveInventoryReport.
            Dim serialLabel As String = ResourceStrings.GetString(82443000)
            Dim brandSnmp As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379703))
            ' Read through QueryValueInt, as in the other readers, so an empty or non-numeric reply
            ' gives 0. A fractional reply is rounded to even, so "12.5" becomes 12.
            totalCount = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365557))
            ' CInt converts the text reply of this counter and of maxCapacity on the next line. An
            ' empty or non-numeric reply throws InvalidCastException, which the SnmpException
            ' handler below does not catch. A fractional reply is rounded to even.
            Dim usageCount As Integer = CInt(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82365784)))
            maxCapacity = CInt(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82365748)))
            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379679))
            status = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442432))
            Select Case status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select
            ' Only three report lines are added, in the order total, usage, capacity. Usage and
            ' capacity use different labels here than in ReadBasicSupplies2.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & usageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & maxCapacity)
            _logger.TraceLog(ResourceStrings.GetString(82368056), ResourceStrings.GetString(82379655))
            ' maxCapacity, not a second copy of totalCount, fills the second counter slot of these
            ' polls. The calls cover toner and then drum, each in the order black, yellow,
            ' magenta, cyan. The second and third key trios are the same ones ReadBasicSupplies2
            ' binds to drum and fuser, but here they are read as yellow and magenta toner.
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, sourceName, brand, _deviceSerial, deviceId)
            ' Alertas and Eventos are set before the unguarded XML and inventory calls, so they
            ' keep their values even when one of those calls throws.
            Alertas = GetDeviceAlerts(snmpVersion, host, community)
            Eventos = _deviceEvents.GetDeviceAlerts(snmpVersion, host, community, deviceId, _deviceName, _deviceSerial, totalCount)
            ' No handler wraps these two calls, so any exception they raise that is not an
            ' SnmpException leaves this method. An exception from WriteXMLData also skips
            ' SaveInventoryReport.
            WriteXMLData(snmpVersion, host, community, brand, sourceName, deviceId, actualDateTime)
            SaveInventoryReport(_deviceName, _deviceSerial, actualDateTime, brand, sourceName, deviceId, firmware, model, String.Empty, infoDevice.Replace(","c, "#"c), memory.Replace(","c, "#"c), snmpVersion, total.Replace(","c, "#"c), serialLabel, brandSnmp)
        Catch ex3 As SnmpException
            ' Only SnmpException is caught. A conversion failure above propagates to
            ' the caller with the report buffers partly filled.
            _logger.TraceLog(ResourceStrings.GetString(82359021), ResourceStrings.GetString(82379631) & ex3.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reports six counters and eight supplies: toner in the order cyan, magenta, yellow, black,
    ''' then image unit, waste toner, fuser and belt. The four non-toner supplies are polled with
    ''' Color_Na. Every counter is read through QueryValueInt, and the copy, print and other counts
    ''' are each the sum of two replies.
    ''' </summary>
    Private Sub ReadAllSupplies(snmpVersion As String, host As String, community As String, extended As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379712))
            Dim deviceId As String
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim sourceName As String = ResourceStrings.GetString(82358997)
            deviceId = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82390088))
            Dim totalCount, maxCapacity As Integer
            Dim actualDateTime, timeStamp, status As String
            Dim total As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442456))
            Dim infoDevice As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim memory As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareSplit() As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Without a comma or semicolon in the reply, firmware is empty.
            Dim firmware As String = If(firmwareSplit.Length > 1, firmwareSplit(1), String.Empty)
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim serialLabel As String = ResourceStrings.GetString(82443000)
            Dim brandSnmp As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379703))
            ' Reads the same usage and capacity keys as ReadTonerAndDrumLevelsParsed, but through
            ' QueryValueInt instead of CInt on the text reply.
            totalCount = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365557))
            Dim usageCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365784))
            maxCapacity = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365748))
            ' Each of these three values is the sum of a pair of counters, so 120 and 80 give a
            ' copyCount of 200. The additions are overflow-checked, and an OverflowException is
            ' not an SnmpException, so it leaves the method before any report line is added.
            Dim copyCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365965)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366438))
            Dim printCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366386)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366337))
            ' The key pair for otherCount differs from the one ReadTonerAndDrumLevels uses, while
            ' the copy and print pairs are the same in both methods.
            Dim otherCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82369499)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82369449))
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379679))
            status = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442432))
            Select Case status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select
            ' Six lines are added in the order total, capacity, usage, copy, print, other. The
            ' copy and print labels are the ones ReadBasicSupplies2 uses for capacity and usage,
            ' and the last label is the one it uses for print.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & maxCapacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & usageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & printCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & otherCount)
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379655))
            ' The first four key trios are the same as in ReadTonerAndDrumLevels, but they are
            ' bound to colors in the opposite order. The first trio is read as cyan here and as
            ' black there, and the fourth trio is the reverse.
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            ' These last four trios are the ones ReadTonerAndDrumLevels uses for its four drums.
            ' Here they feed the image unit, waste toner, fuser and belt polls instead.
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Image_Unit, _dh.Color_Na, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Waste_Toner, _dh.Color_Na, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Fuser, _dh.Color_Na, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Belt, _dh.Color_Na, sourceName, brand, _deviceSerial, deviceId)
            Alertas = GetDeviceAlerts(snmpVersion, host, community)
            Eventos = _deviceEvents.GetDeviceAlerts(snmpVersion, host, community, deviceId, _deviceName, _deviceSerial, totalCount)
            ' As in ReadBasicSupplies2, a failure in either call is written to _errorLog and the
            ' method returns normally. An exception from WriteXMLData skips SaveInventoryReport.
            Try
                WriteXMLData(snmpVersion, host, community, brand, sourceName, deviceId, actualDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, actualDateTime, brand, sourceName, deviceId, firmware, model, String.Empty, infoDevice.Replace(","c, "#"c), memory.Replace(","c, "#"c), snmpVersion, total.Replace(","c, "#"c), serialLabel, brandSnmp)
            Catch ex2 As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex3 As SnmpException
            ' An SNMP failure leaves one trace line under this method's source key. Any other
            ' exception raised before the inner block reaches the caller.
            _logger.TraceLog(ResourceStrings.GetString(82358997), ResourceStrings.GetString(82379631) & ex3.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same flow and counters as ReadAllSupplies, but uses a different key pair for
    ''' otherCount and polls toner and drum in the order black, yellow, magenta, cyan. Unlike
    ''' ReadTonerAndDrumLevelsParsed, it reads usage and capacity through QueryValueInt, adds the
    ''' copy, print and other sums, and wraps the XML and inventory steps in a logging handler.
    ''' </summary>
    Private Sub ReadTonerAndDrumLevels(snmpVersion As String, host As String, community As String, extended As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379712))
            Dim deviceId As String
            Dim brand As String = ResourceStrings.GetString(82364652)
            Dim sourceName As String = ResourceStrings.GetString(82358963)
            deviceId = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82390088))
            Dim totalCount, maxCapacity As Integer
            Dim actualDateTime, timeStamp, status As String
            Dim total As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442456))
            Dim infoDevice As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim memory As String = HexToString(QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim firmwareSplit() As String = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Without a comma or semicolon in the reply, firmware is empty.
            Dim firmware As String = If(firmwareSplit.Length > 1, firmwareSplit(1), String.Empty)
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim serialLabel As String = ResourceStrings.GetString(82443000)
            Dim brandSnmp As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379703))
            ' totalCount and maxCapacity reach each of the eight supply polls unchanged, so values
            ' of 5000 and 20000 arrive in every call. totalCount also reaches the event call, and
            ' only ReadBasicSupplies2 adjusts it first.
            totalCount = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365557))
            Dim usageCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365784))
            maxCapacity = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365748))
            Dim copyCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82365965)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366438))
            Dim printCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366386)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366337))
            ' otherCount is a sum like the copy and print counts, so 40 and 10 give 50. Its key
            ' pair differs from the one in ReadAllSupplies.
            Dim otherCount As Integer = QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82366251)) + QueryValueInt(snmpVersion, host, community, ResourceStrings.GetString(82369037))
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379679))
            status = QueryValueText(snmpVersion, host, community, ResourceStrings.GetString(82442432))
            Select Case status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select
            ' These six lines use the same labels and order as ReadAllSupplies, so both methods
            ' produce report lines of the same shape.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & maxCapacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & usageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & printCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & actualDateTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & otherCount)
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379655))
            ' The calls bind the same key trios, supply types and colors, in the same order, as
            ' ReadTonerAndDrumLevelsParsed. Only the counter values they receive can differ.
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sourceName, brand, _deviceSerial, deviceId)
            PollPrinterStatus(snmpVersion, host, community, timeStamp, totalCount, maxCapacity, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, sourceName, brand, _deviceSerial, deviceId)
            Alertas = GetDeviceAlerts(snmpVersion, host, community)
            Eventos = _deviceEvents.GetDeviceAlerts(snmpVersion, host, community, deviceId, _deviceName, _deviceSerial, totalCount)
            Try
                ' An exception from either call goes to the logging handler below instead of the
                ' caller, and an exception from WriteXMLData skips SaveInventoryReport.
                WriteXMLData(snmpVersion, host, community, brand, sourceName, deviceId, actualDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, actualDateTime, brand, sourceName, deviceId, firmware, model, String.Empty, infoDevice.Replace(","c, "#"c), memory.Replace(","c, "#"c), snmpVersion, total.Replace(","c, "#"c), serialLabel, brandSnmp)
            Catch ex2 As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex3 As SnmpException
            ' As in ReadAllSupplies, only an SnmpException becomes a trace entry. Any other
            ' exception raised before the inner block reaches the caller with the buffers partly
            ' filled.
            _logger.TraceLog(ResourceStrings.GetString(82358963), ResourceStrings.GetString(82379631) & ex3.Message)
        End Try
    End Sub
End Class
