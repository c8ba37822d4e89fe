' Reads a printer's counters and supply states over SNMP and turns them into report lines, an XML
' write and an inventory record. There are four variants, which differ in which counters they read
' and which supplies they poll. Each reader clears the shared _reportLines and _detailLines lists,
' reads identity values and counters, and writes one report line per counter. It then calls
' PollPrinterStatus once per supply, gathers alerts and events, and ends with WriteXMLData and
' SaveInventoryReport. Working state lives in instance fields such as _reportLines, _deviceName,
' Alertas and Eventos, so two readers running at once on one instance would mix their output.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Management
Imports System.Text
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads identity values and a fixed set of counters, writes eight counter lines, polls four
    ''' toner and four drum supplies, collects alerts, and then writes the XML and the device
    ''' record. Only SnmpException is caught at this level, so exceptions from HexToString or
    ''' arithmetic leave the method.
    ''' </summary>
    Private Sub ReadFullSupplyReport(ByVal ipaddress As String, ByVal community As String, ByVal sAssetID As String, ByVal bBufferEmpty As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are instance fields shared by every reader. Clearing them first keeps
            ' lines from an earlier device out of this report.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379712))

            Dim strDeviceModel As String
            Dim X1 As Integer
            Dim X As String = ResourceStrings.GetString(82364652)
            ' bError is read from the same resource key that this method passes as the first
            ' TraceLog argument. The string it carries therefore differs per reader variant.
            Dim bError As String = ResourceStrings.GetString(82361443)

            ' The model text is used untrimmed here. It appears in every report line, every poll
            ' and the events call, whereas ReadBasicCounters trims it.
            strDeviceModel = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82390088))

            Dim strDateTime As String
            Dim X3 As Integer
            Dim cPgsA4 As String
            Dim xDeviceStatus As String
            Dim X4 As Integer

            ' The barcode, system name, MAC, serial and network values are read before any
            ' counter. An SnmpException on these first queries ends the read before a single
            ' report line is added.
            Dim sBarCode As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82439233))
            Dim ssysName As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442456))
            ' The MAC and serial values get the same clean-up: every occurrence of one resource
            ' substring is deleted, then HexToString converts the rest. Neither value is used
            ' again until SaveInventoryReport.
            Dim sMacAddressConv As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sSerialNumber As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Commas and semicolons both act as field separators. For example, "a,b;c" gives three
            ' fields and devicename becomes "b". A value with a single field gives an empty
            ' devicename.
            Dim strNetworkConfig() As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' The Length check guards the index. A reply with no comma or semicolon, including an
            ' empty one, splits into one element, and index 1 would then throw. Because the split
            ' consumes both separators, devicename can never contain a comma.
            Dim devicename As String = If(strNetworkConfig.Length > 1, strNetworkConfig(1), String.Empty)


            ' Formatted once, so every report line of this run carries the same timestamp however
            ' long the queries take. The error-log entries further down call DateTime.Now again
            ' and get a later time.
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' cPgsA4 also comes from DateTime.Now but uses a different format key. It goes only to
            ' the PollPrinterStatus calls, while report lines and the save steps use strDateTime.
            cPgsA4 = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' iRegisterID and sRegisterRND are fixed resource strings, not device values, and go
            ' only to SaveInventoryReport.
            Dim iRegisterID As String = ResourceStrings.GetString(82443000)
            Dim sRegisterRND As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379703))

            ' X1 uses the same key in all four readers. It feeds the first report line, every
            ' PollPrinterStatus call and the events call.
            X1 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365557))
            ' The keys used here for X2 and X3 are the ones ReadTransferKitReport adds together
            ' into its X4.
            Dim X2 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365965))
            X3 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366438))
            X4 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366089))
            Dim X5 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366001))
            Dim X6 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366053))
            Dim X7 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82439498))

            ' X8 is a plain difference, so X1 = 12000 and X4 = 3500 give 8500. When X4 is the
            ' larger value the result is negative and is written that way. When both queries
            ' return 0 the result is 0.
            Dim X8 As Integer = X1 - X4

            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379679))

            xDeviceStatus = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442432))

            ' Each line joins _deviceName, _deviceSerial, strDateTime and strDeviceModel with one
            ' separator key, then adds a per-counter label key and the number, which concatenation
            ' turns into text. _deviceName and _deviceSerial are not set in this method, so they
            ' hold whatever values they had on entry.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82436922) & X1)
            ' X3 is written before X2, giving the order X1, X3, X2, X4, X5, X6, X7, X8.
            ' ReadFuserSupplyReport reuses these labels in the same order, and
            ' ReadTransferKitReport reuses the first three.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443870) & X3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443894) & X2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380239) & X4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380196) & X5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380222) & X6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82381431) & X7)
            ' The last line carries the derived X8, so it is written even when both of its inputs
            ' read as 0.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82379870) & X8)

            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379655))

            ' Each call takes three resource keys, a supply type and a colour from _dh. The same X
            ' and bError go to every poll and then on to WriteXMLData and SaveInventoryReport.
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, bError, X, _deviceSerial, strDeviceModel)

            ' Two alert sources are stored separately. Alertas comes from this class's
            ' GetDeviceAlerts, and Eventos from _deviceEvents, which also receives the model,
            ' name, serial and X1. Both are assigned before WriteXMLData runs.
            Alertas = GetDeviceAlerts(ipaddress, community, sAssetID)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, sAssetID, strDeviceModel, _deviceName, _deviceSerial, X1)

            'Create xml file
            Try

                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is never
                ' attempted. If SaveInventoryReport throws, the XML step has already completed.
                WriteXMLData(ipaddress, community, sAssetID, X, bError, strDeviceModel, strDateTime)
                ' Commas in the MAC, serial and barcode become '#', so "A1,B2" turns into "A1#B2".
                ' ssysName is passed without this replacement, and the argument after it is always
                ' an empty string.
                SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, X, bError, strDeviceModel, devicename, ssysName, String.Empty, sMacAddressConv.Replace(","c, "#"c), sSerialNumber.Replace(","c, "#"c), ipaddress, sBarCode.Replace(","c, "#"c), iRegisterID, sRegisterRND)
            Catch exNg As Exception

                ' This catch takes every exception type, including an SnmpException from the two
                ' calls, so those failures go to _errorLog instead of the outer trace log. Four
                ' entries are added: a framing entry, a timestamped entry, a timestamped entry
                ' with the exception message, and the same framing entry again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exNg.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only after all four entries are in _errorLog.
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException reaching this handler was thrown before the XML step. It is traced
            ' with its message and swallowed, so the caller returns normally with no XML or
            ' inventory record written for this device.
            _logger.TraceLog(ResourceStrings.GetString(82361443), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Extends the full supply report with three more counters and a fuser poll. X2 and X3 come
    ''' from different keys than in ReadFullSupplyReport, and black toner is polled with its own
    ''' keys plus a second call using _dh.Color_Black_K2. Error handling has the same two levels: a
    ''' catch-all around the save steps and an outer catch for SnmpException only.
    ''' </summary>
    Private Sub ReadFuserSupplyReport(ByVal ipaddress As String, ByVal community As String, ByVal sAssetID As String, ByVal bBufferEmpty As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379712))

            Dim strDeviceModel As String
            Dim X1 As Integer
            Dim strDateTime As String
            Dim X As String = ResourceStrings.GetString(82364652)
            ' As in every reader, bError takes the key used as this method's trace-log tag.
            Dim bError As String = ResourceStrings.GetString(82408122)

            strDeviceModel = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82390088))

            Dim X3 As Integer
            Dim cPgsA4 As String
            Dim xDeviceStatus As String
            Dim X2 As Integer
            Dim X4 As Integer
            Dim X5 As Integer
            Dim X6 As Integer

            Dim sBarCode As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82439233))
            Dim ssysName As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442456))
            Dim sMacAddressConv As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sSerialNumber As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim strNetworkConfig() As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim devicename As String = If(strNetworkConfig.Length > 1, strNetworkConfig(1), String.Empty)


            ' One timestamp is shared by all eleven report lines of this run.
            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            cPgsA4 = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim iRegisterID As String = ResourceStrings.GetString(82443000)
            Dim sRegisterRND As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379703))

            ' X1, X4, X5, X6 and X7 use the same keys as in ReadFullSupplyReport. X2 and X3 use
            ' the keys that ReadTransferKitReport uses for its own X2 and X3.
            X1 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365557))
            X2 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365784))
            X3 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365748))
            X4 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366089))
            X5 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366001))
            X6 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366053))
            Dim X7 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82439498))

            ' Three differences pair the counters as X1 - X4, X2 - X6 and X3 - X5. For example, X2
            ' = 5000 and X6 = 1200 give X9 = 3800. A larger second operand yields a negative value
            ' in the report.
            Dim X8 As Integer = X1 - X4
            Dim X9 As Integer = X2 - X6
            Dim X10 As Integer = X3 - X5
            ' X11 sums two separate queries. It uses the same key pair and the same report label
            ' as X6 in ReadTransferKitReport. If one query returns 0, X11 is just the other value,
            ' so 0 + 250 gives 250.
            Dim X11 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82369499)) + QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379679))

            xDeviceStatus = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442432))

            ' Eleven lines are written: the eight of ReadFullSupplyReport with the same labels and
            ' order, then X9, X10 and X11.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82436922) & X1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443870) & X3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443894) & X2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380239) & X4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380196) & X5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380222) & X6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82381431) & X7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82379870) & X8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380173) & X9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82380147) & X10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82437485) & X11)

            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379655))

            ' The polling order differs from ReadFullSupplyReport. Yellow, magenta and cyan toner
            ' come first with the same keys as there. Black toner follows with keys of its own,
            ' then the _dh.Color_Black_K2 call, then the four drums with the same keys as there.
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, bError, X, _deviceSerial, strDeviceModel)
            ' The fuser poll passes X1 in both counter positions, where every other poll in this
            ' method passes X1 and X3. It uses _dh.Color_Na as the colour.
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X1, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Fuser, _dh.Color_Na, bError, X, _deviceSerial, strDeviceModel)

            Alertas = GetDeviceAlerts(ipaddress, community, sAssetID)
            ' Events are gathered only after all ten polls, with X1 as the only counter passed.
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, sAssetID, strDeviceModel, _deviceName, _deviceSerial, X1)

            'Create xml file
            Try

                ' A failure in WriteXMLData skips SaveInventoryReport, and any exception type from
                ' either call goes to _errorLog rather than leaving the method.
                WriteXMLData(ipaddress, community, sAssetID, X, bError, strDeviceModel, strDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, X, bError, strDeviceModel, devicename, ssysName, String.Empty, sMacAddressConv.Replace(","c, "#"c), sSerialNumber.Replace(","c, "#"c), ipaddress, sBarCode.Replace(","c, "#"c), iRegisterID, sRegisterRND)
            Catch exNg As Exception

                ' The four-entry block matches the other readers entry for entry and does not
                ' include bError, so only the exception message tells the readers apart in
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exNg.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException raised before the save steps ends the read here, so no later poll,
            ' alert or file is produced for this device.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Minimal variant. It reads one counter, writes one line and polls only black toner.
    ''' WriteXMLData and SaveInventoryReport sit outside any inner Try here, so their failures reach the
    ''' caller instead of _errorLog, unless the failure is an SnmpException.
    ''' </summary>
    Private Sub ReadBasicCounters(ByVal ipaddress As String, ByVal community As String, ByVal sAssetID As String, ByVal bBufferEmpty As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379712))

            Dim strDeviceModel As String
            Dim xDeviceStatus As String
            Dim X1 As Integer
            Dim X As String = ResourceStrings.GetString(82364652)
            Dim bError As String = ResourceStrings.GetString(82361423)

            ' Only this reader trims the model text. Leading or trailing spaces from the device
            ' therefore never reach its report line, poll or events call, although the other
            ' readers keep them.
            strDeviceModel = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82390088)).Trim()

            Dim strDateTime As String

            Dim sBarCode As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82439233))
            Dim ssysName As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442456))
            ' The identity values are still read in full even though only one counter is
            ' collected, since SaveInventoryReport receives all of them.
            Dim sMacAddressConv As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sSerialNumber As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim strNetworkConfig() As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim devicename As String = If(strNetworkConfig.Length > 1, strNetworkConfig(1), String.Empty)


            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim cPgsA4 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' iRegisterID comes from a different resource key than in the other three readers.
            ' sRegisterRND uses the same key as theirs.
            Dim iRegisterID As String = ResourceStrings.GetString(82439336)
            Dim sRegisterRND As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379703))

            ' Read through QueryValueInt, as in the other three readers, so an empty or non-numeric
            ' reply gives 0 instead of an exception that is not caught here.
            X1 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379679))

            xDeviceStatus = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442432))

            ' The single report line uses the same label key as the first line of every other
            ' reader.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82436922) & X1)

            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379655))

            ' X1 fills both counter positions because X3 is not read in this variant. The three
            ' keys match the black toner poll of ReadFullSupplyReport and ReadTransferKitReport.
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X1, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)

            Alertas = GetDeviceAlerts(ipaddress, community, sAssetID)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, sAssetID, strDeviceModel, _deviceName, _deviceSerial, X1)

            'Create xml file
            WriteXMLData(ipaddress, community, sAssetID, X, bError, strDeviceModel, strDateTime)
            ' If SaveInventoryReport is reached, WriteXMLData finished without throwing. This
            ' method never writes to _errorLog or calls GravaLogError.
            SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, X, bError, strDeviceModel, devicename, ssysName, String.Empty, sMacAddressConv.Replace(","c, "#"c), sSerialNumber.Replace(","c, "#"c), ipaddress, sBarCode.Replace(","c, "#"c), iRegisterID, sRegisterRND)

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException from WriteXMLData or SaveInventoryReport also lands here. In the
            ' other readers the inner catch takes it first, but here it ends up in the trace log.
            _logger.TraceLog(ResourceStrings.GetString(82361423), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads six counters, three of them as sums of two queries, plus one extra counter for a
    ''' single device name. It polls four toner colours and the image transfer kit. The reset,
    ''' identity reads, timestamps, alert collection and two-level error handling are the same as in
    ''' ReadFullSupplyReport.
    ''' </summary>
    Private Sub ReadTransferKitReport(ByVal ipaddress As String, ByVal community As String, ByVal sAssetID As String, ByVal bBufferEmpty As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379712))

            Dim strDeviceModel As String
            Dim strDateTime As String
            Dim X As String = ResourceStrings.GetString(82364652)
            Dim bError As String = ResourceStrings.GetString(82361399)

            strDeviceModel = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82390088))

            Dim X1 As Integer
            Dim X3 As Integer
            Dim cPgsA4 As String
            Dim xDeviceStatus As String
            Dim X7 As Integer

            Dim sBarCode As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82439233))
            Dim ssysName As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442456))
            Dim sMacAddressConv As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sSerialNumber As String = HexToString(QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim strNetworkConfig() As String = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim devicename As String = If(strNetworkConfig.Length > 1, strNetworkConfig(1), String.Empty)


            strDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            cPgsA4 = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim iRegisterID As String = ResourceStrings.GetString(82443000)
            Dim sRegisterRND As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379703))

            X1 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365557))
            Dim X2 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365784))
            X3 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365748))
            ' X4 adds the two counters that ReadFullSupplyReport reports separately as X2 and X3,
            ' so 4000 + 1500 gives 5500. X5 and X6 are sums of two further key pairs, and X6 uses
            ' the same pair as X11 in ReadFuserSupplyReport.
            Dim X4 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82365965)) + QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366438))
            Dim X5 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366386)) + QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82366337))
            Dim X6 As Integer = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82369499)) + QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82369449))

            ' X7 stays 0 unless _deviceName equals one resource string exactly. String.Equals
            ' compares ordinally and case-sensitively, so a name that differs only in case skips
            ' the query.
            X7 = 0
            If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                X7 = QueryValueInt(ipaddress, community, sAssetID, ResourceStrings.GetString(82369037))
            End If

            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379679))

            xDeviceStatus = QueryValueText(ipaddress, community, sAssetID, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82436922) & X1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443870) & X3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82443894) & X2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82437538) & X4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82437526) & X5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82437485) & X6)

            ' The same test decides whether a seventh report line is written. For other devices
            ' the report has six lines, and X7's initial 0 never appears.
            If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & strDeviceModel & ResourceStrings.GetString(82369335) & X7)
            End If

            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379655))

            ' The four toner polls use the same keys and colours as in ReadFullSupplyReport. The
            ' fifth poll targets the image transfer kit with _dh.Color_Na. All five receive X1 and
            ' X3.
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, bError, X, _deviceSerial, strDeviceModel)
            PollPrinterStatus(ipaddress, community, sAssetID, cPgsA4, X1, X3, ResourceStrings.GetString(82366772), ResourceStrings.GetString(82366729), ResourceStrings.GetString(82367210), _dh.Image_Transfer_Kit, _dh.Color_Na, bError, X, _deviceSerial, strDeviceModel)

            Alertas = GetDeviceAlerts(ipaddress, community, sAssetID)
            ' Alerts and events are gathered after all five polls, with X1 as the only counter
            ' passed to the events call.
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, sAssetID, strDeviceModel, _deviceName, _deviceSerial, X1)

            'Create xml file
            Try

                ' An exception from WriteXMLData skips SaveInventoryReport. Any failure of either
                ' call is recorded in _errorLog and then GravaLogError is called.
                WriteXMLData(ipaddress, community, sAssetID, X, bError, strDeviceModel, strDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, X, bError, strDeviceModel, devicename, ssysName, String.Empty, sMacAddressConv.Replace(","c, "#"c), sSerialNumber.Replace(","c, "#"c), ipaddress, sBarCode.Replace(","c, "#"c), iRegisterID, sRegisterRND)
            Catch exNg As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exNg.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException from any step before the inner Try ends the read here. The device
            ' gets no XML and no inventory record from this call.
            _logger.TraceLog(ResourceStrings.GetString(82361399), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub


End Class
