' Four private collectors in the partial GetData class each poll one device over SNMP using the
' given address, community and version, and all follow the same sequence. Each sets DeviceHomolog
' and clears _reportLines and _detailLines. It then reads the host name, location, contact, two
' hex-decoded values and an identifier field, followed by a set of page counters. It adds one line
' per counter to _reportLines, built from the shared _deviceName, _deviceSerial and the host name.
' Next it makes a fixed series of poll calls, one per consumable, fills Alertas and Eventos, and
' finally calls WriteXMLData and then SaveInventoryReport. The variants differ in which counters
' and consumables they read, in the resource keys they pass, and in how failures of the final
' writes are handled.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData
    Inherits System.Object


#Region "Private Properties"

#End Region

#Region "Public Properties"

#End Region


#Region "CollectStandardReport2"

    ''' <summary>
    ''' Reads a total plus four counters, writes five report lines and polls two consumables, both
    ''' paired with _dh.Color_Black. It reads _deviceName, _deviceSerial, _dh and _deviceEvents but
    ''' never assigns them, so the caller must set them before calling.
    ''' </summary>
    Private Sub CollectStandardReport2(ipAddress As String, comunidade As String, versao As String, ByVal forceFullInventory As Boolean)

        ' Only SnmpException is caught here. Any other exception raised before the inner Try, such
        ' as a failed CInt conversion of a counter, leaves this method for the caller.
        Try

            ' Every trace call passes a category key first and a step key second. The step keys
            ' are shared by all four collectors, so the first argument is what tells their traces
            ' apart.
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set before any query, so it keeps this value even when the very
            ' first query throws.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are cleared before anything is read. If a later query throws, they stay
            ' empty instead of holding lines from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379712))

            ' Print_Part and Part_Name are passed unchanged to every poll call, to WriteXMLData
            ' and to SaveInventoryReport. Part_Name uses the same resource key as this method's
            ' trace category.
            Dim Print_Part As String = ResourceStrings.GetString(82364652)
            Dim Part_Name As String = ResourceStrings.GetString(82359727)

            ' The three identity strings are kept as returned. Only the location is edited later,
            ' when its commas are replaced by '#' for SaveInventoryReport.
            Dim prnHostName As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82390088))
            Dim locationInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82439233))
            Dim contactInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is removed from the reply before HexToString
            ' decodes what remains. The next line gives the second value the same treatment.
            Dim valoriUp1 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valoriUp2 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are first turned into semicolons, so both characters act as separators. A
            ' reply of a,b;c becomes a;b;c, splits into three fields, and idPart takes the second
            ' one, b.
            Dim idParts As String() = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A reply with fewer than two fields leaves idPart empty.
            Dim idPart As String = If(idParts.Length > 1, idParts(1), String.Empty)

            'Create DeviceStatus Time Variable
            Dim strDataPrinter As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'Create Lastupd Time Variable
            Dim strdataLastupd As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both client values come from resources, not from the device, and are used only by
            ' SaveInventoryReport.
            Dim nomeCliente As String = ResourceStrings.GetString(82439336)
            Dim siglaCliente As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379703))
            ' QueryValueInt gives 0 for empty, non-numeric or out-of-range text. Fractional
            ' text is rounded half to even, so "2.5" gives 2.
            Dim totalPages As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365557))
            ' Each counter query has its own trace step before it. The last step traced therefore
            ' shows which query a failure stopped at.
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82368496))
            ' CInt on the raw reply throws InvalidCastException for empty or non-numeric text and
            ' OverflowException beyond Integer range. Neither is an SnmpException, so such a reply
            ' ends the method before any report line is added. Fractional text is rounded, so 3.5
            ' becomes 4.
            Dim counter1 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82365965)))
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82368494))
            Dim counter2 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82366089)))
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82368479))
            ' counter3 is read third but reported second, right after the total.
            Dim counter3 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82366386)))
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82368423))
            Dim counter4 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82366251)))
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379679))
            ' The status text is read after all counters, so a failure in any counter query means
            ' it is never requested.
            Dim deviceStatus As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442432))

            ' Each report line joins _deviceName, _deviceSerial, strDataPrinter and prnHostName
            ' with one separator key, then appends a label key and the value. With totalPages of
            ' 12345, the line ends with that label followed by 12345, since CStr adds no digit
            ' grouping.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            ' The lines are not in counter order: after the total come counter3, counter1,
            ' counter2 and counter4, each with its own label key.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437526) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437538) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82380239) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437485) & CStr(counter4))

            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379655))
            ' totalPages is passed in both page-count positions here, while CollectFullColorReport
            ' passes a separate second total. Each call also takes three resource keys, a part
            ' kind from _dh and a color from _dh.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' The drum call uses the same three keys as the black drum call in
            ' CollectFullColorReport.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)

            'Get Alerts DB
            Alertas = GetDeviceAlerts(ipAddress, comunidade, versao)
            'Get Events DB
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, comunidade, versao, prnHostName, _deviceName, _deviceSerial, totalPages)

            'Insert Data
            Try
                ' WriteXMLData runs first inside the same Try as SaveInventoryReport. If it
                ' throws, SaveInventoryReport is skipped for this device and only the error log
                ' records the failure.
                WriteXMLData(ipAddress, comunidade, versao, Print_Part, Part_Name, prnHostName, strDataPrinter)

                ' Commas in the device's free-text values become '#' before they reach
                ' SaveInventoryReport. The ninth argument is always empty here.
                SaveInventoryReport(_deviceName, _deviceSerial, strDataPrinter, Print_Part, Part_Name, prnHostName, idPart, contactInfo, String.Empty, valoriUp1.Replace(","c, "#"c), valoriUp2.Replace(","c, "#"c), ipAddress, locationInfo.Replace(","c, "#"c), nomeCliente, siglaCliente)
            Catch ex As Exception
                ' Each error entry is four lines: a framing line, a timestamped line, a
                ' timestamped line with the exception message, and the framing line again.
                ' GravaLogError is called only after all four have been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The timestamps use the same format key as strDataPrinter but a fresh Date.Now,
                ' so they show when the failure happened rather than when polling began.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch generatedExceptionName As SnmpSharpNet.SnmpException
            ' An SNMP failure before the inner Try only produces this trace with the exception
            ' message. Nothing goes to _errorLog, and any report lines added before the failure
            ' stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82359727), ResourceStrings.GetString(82379631) & generatedExceptionName.Message)
        End Try

    End Sub

#End Region


#Region "CollectBasicReport4"

    ''' <summary>
    ''' Reads a total and three counters, all through QueryValueInt, writes four report lines and
    ''' polls toner and drum, both with _dh.Color_Black. As in the other collectors, _deviceName,
    ''' _deviceSerial, _dh and _deviceEvents must be set before the call.
    ''' </summary>
    Private Sub CollectBasicReport4(ipAddress As String, comunidade As String, versao As String, ByVal forceFullInventory As Boolean)

        ' This is the only handler in the method, and it catches only SnmpException.
        Try

            ' The method category key here matches the key used for Part_Name below.
            _logger.TraceLog(ResourceStrings.GetString(82359691), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361714), ResourceStrings.GetString(82379712))

            Dim Print_Part As String = ResourceStrings.GetString(82364652)
            Dim Part_Name As String = ResourceStrings.GetString(82359691)

            ' The identity and identifier reads use the same keys and handling as
            ' CollectStandardReport2.
            Dim prnHostName As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82390088))
            Dim locationInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82439233))
            Dim contactInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442456))
            Dim valoriUp1 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valoriUp2 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim idParts As String() = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim idPart As String = If(idParts.Length > 1, idParts(1), String.Empty)

            'Create DeviceStatus Time Variable
            Dim strDataPrinter As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'Create Lastupd Time Variable
            Dim strdataLastupd As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The client values use the same keys as CollectStandardReport2 and
            ' CollectMixedReport.
            Dim nomeCliente As String = ResourceStrings.GetString(82439336)
            Dim siglaCliente As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359691), ResourceStrings.GetString(82379703))
            ' These counters use QueryValueInt, not CInt on the reply text as the standard and
            ' mixed reports do for all but the total.
            Dim totalPages As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365557))
            ' These counter keys differ from CollectStandardReport2. counter2 here reads the key
            ' that CollectStandardReport2 uses for its counter1, while counter1 and counter3 use
            ' keys not read by that method.
            Dim counter1 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82367133))
            Dim counter2 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365965))
            Dim counter3 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82367006))

            _logger.TraceLog(ResourceStrings.GetString(82359691), ResourceStrings.GetString(82379679))
            ' As in the other collectors, the status text is read only after every counter query
            ' succeeds.
            Dim deviceStatus As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            ' The second line carries counter1 under the label key that CollectStandardReport2
            ' pairs with its counter3. The third line carries counter2 under the label that method
            ' pairs with the same counter key.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437526) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437538) & CStr(counter2))
            ' The fourth line has a label key that no other collector uses.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82396728) & CStr(counter3))

            _logger.TraceLog(ResourceStrings.GetString(82359691), ResourceStrings.GetString(82379655))
            ' This toner call is identical to the one in CollectStandardReport2.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' The drum call uses different resource keys from CollectStandardReport2. The same
            ' keys appear here in CollectMixedReport, and in CollectFullColorReport for yellow
            ' toner.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)

            'Get Alerts DB
            Alertas = GetDeviceAlerts(ipAddress, comunidade, versao)
            'Get Events DB
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, comunidade, versao, prnHostName, _deviceName, _deviceSerial, totalPages)

            'Insert Data
            WriteXMLData(ipAddress, comunidade, versao, Print_Part, Part_Name, prnHostName, strDataPrinter)

            ' Without an inner Try, an exception from WriteXMLData or SaveInventoryReport is not
            ' written to _errorLog. Unless it is an SnmpException, it leaves this method for
            ' the caller.
            SaveInventoryReport(_deviceName, _deviceSerial, strDataPrinter, Print_Part, Part_Name, prnHostName, idPart, contactInfo, String.Empty, valoriUp1.Replace(","c, "#"c), valoriUp2.Replace(","c, "#"c), ipAddress, locationInfo.Replace(","c, "#"c), nomeCliente, siglaCliente)

        Catch generatedExceptionName As SnmpSharpNet.SnmpException
            ' An SnmpException from any query, poll or write in this method ends here as a trace
            ' line. Work already done, such as report lines added, is kept.
            _logger.TraceLog(ResourceStrings.GetString(82359691), ResourceStrings.GetString(82379631) & generatedExceptionName.Message)
        End Try

    End Sub

#End Region


#Region "CollectMixedReport"

    ''' <summary>
    ''' Reads a total and four counters, the last as a sum of two replies, writes five report lines
    ''' and polls five consumables. The last three of those polls pass _dh.Color_Na. counter1 and
    ''' counter2 use the same keys as in CollectStandardReport2, while counter3 and counter4 use
    ''' other keys.
    ''' </summary>
    Private Sub CollectMixedReport(ipAddress As String, comunidade As String, versao As String, ByVal forceFullInventory As Boolean)

        Try

            ' The category key is repeated in every trace of this method and as Part_Name.
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379712))

            Dim Print_Part As String = ResourceStrings.GetString(82364652)
            Dim Part_Name As String = ResourceStrings.GetString(82359671)

            ' The identity reads use the same keys and handling as the other collectors.
            Dim prnHostName As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82390088))
            Dim locationInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82439233))
            Dim contactInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442456))
            Dim valoriUp1 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valoriUp2 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim idParts As String() = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim idPart As String = If(idParts.Length > 1, idParts(1), String.Empty)

            'Create DeviceStatus Time Variable
            Dim strDataPrinter As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'Create Lastupd Time Variable
            Dim strdataLastupd As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim nomeCliente As String = ResourceStrings.GetString(82439336)
            Dim siglaCliente As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379703))
            ' The total goes through QueryValueInt, but the four counters that follow use CInt on
            ' the reply text.
            Dim totalPages As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82368496))
            ' A counter reply that CInt cannot convert ends the method before the status read and
            ' before any report line is added.
            Dim counter1 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82365965)))
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82368494))
            Dim counter2 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82366089)))
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82368479))
            ' counter3 uses a key not read by CollectStandardReport2, yet it is reported under the
            ' same label key and in the same position.
            Dim counter3 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82368459)))
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82368423))
            ' counter4 adds two separate CInt conversions: replies of 1500 and 250 give 1750. If
            ' either conversion fails, or the sum exceeds Integer.MaxValue with overflow checks
            ' on, the method ends before any report line is added.
            Dim counter4 As Integer = CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82370045))) + CInt(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82369992)))
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442432))

            ' The label keys and line order match CollectStandardReport2: total, counter3,
            ' counter1, counter2, then the summed counter4.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437526) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437538) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82380239) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437485) & CStr(counter4))

            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379655))
            ' The first two calls match the toner and drum calls in CollectBasicReport4.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' From here on each call pairs a part kind with _dh.Color_Na, and the keys differ call
            ' by call.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Waste_Toner, _dh.Color_Na, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' The last two part kinds are converted with CStr before being passed.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Bias_Transfer_Roll), _dh.Color_Na, Part_Name, Print_Part, _deviceSerial, prnHostName)

            'Get Alerts DB
            Alertas = GetDeviceAlerts(ipAddress, comunidade, versao)
            'Get Events DB
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, comunidade, versao, prnHostName, _deviceName, _deviceSerial, totalPages)

            'Insert Data
            Try
                ' A throw from WriteXMLData skips SaveInventoryReport. Either failure is written
                ' to _errorLog as four lines, after which GravaLogError runs.
                WriteXMLData(ipAddress, comunidade, versao, Print_Part, Part_Name, prnHostName, strDataPrinter)

                SaveInventoryReport(_deviceName, _deviceSerial, strDataPrinter, Print_Part, Part_Name, prnHostName, idPart, contactInfo, String.Empty, valoriUp1.Replace(","c, "#"c), valoriUp2.Replace(","c, "#"c), ipAddress, locationInfo.Replace(","c, "#"c), nomeCliente, siglaCliente)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch generatedExceptionName As SnmpSharpNet.SnmpException
            ' This handler catches only SnmpException. A CInt failure among the counters is not
            ' caught here.
            _logger.TraceLog(ResourceStrings.GetString(82359671), ResourceStrings.GetString(82379631) & generatedExceptionName.Message)
        End Try

    End Sub

#End Region


#Region "CollectFullColorReport"

    ''' <summary>
    ''' Reads eight counters, one of them a sum of two replies, writes eight report lines, and makes
    ''' ten PollPrinterStatus calls plus one PollPrinterCounters call. Every poll passes secondTotal
    ''' as its second page count instead of repeating totalPages.
    ''' </summary>
    Private Sub CollectFullColorReport(ipAddress As String, comunidade As String, versao As String, ByVal forceFullInventory As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82359632), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82368367), ResourceStrings.GetString(82379712))

            ' Print_Part uses the same key as in the other three collectors, while Part_Name uses
            ' this method's category key.
            Dim Print_Part As String = ResourceStrings.GetString(82364652)
            Dim Part_Name As String = ResourceStrings.GetString(82359632)

            Dim prnHostName As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82390088))
            Dim locationInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82439233))
            Dim contactInfo As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442456))
            Dim valoriUp1 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valoriUp2 As String = HexToString(QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim idParts As String() = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim idPart As String = If(idParts.Length > 1, idParts(1), String.Empty)

            'Create DeviceStatus Time Variable
            Dim strDataPrinter As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'Create Lastupd Time Variable
            Dim strdataLastupd As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Unlike the other three collectors, both client values here come from different
            ' resource keys.
            Dim nomeCliente As String = ResourceStrings.GetString(82443000)
            Dim siglaCliente As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359632), ResourceStrings.GetString(82379703))
            ' Every counter in this block goes through QueryValueInt, so no CInt conversion can
            ' throw here.
            Dim totalPages As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365784))
            ' secondTotal is read third but reported second, and it becomes the sixth argument of
            ' every poll call below.
            Dim secondTotal As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365748))
            ' counter2 reads the same key as counter2 in CollectStandardReport2 and is reported
            ' under the same label key.
            Dim counter2 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82366089))
            Dim counter3 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82366001))
            Dim counter4 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82366053))
            Dim counter5 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82439498))
            ' counter6 sums two QueryValueInt results: readings of 800 and 200 give 1000.
            Dim counter6 As Integer = QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, comunidade, versao, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82359632), ResourceStrings.GetString(82379679))
            Dim deviceStatus As String = QueryValueText(ipAddress, comunidade, versao, ResourceStrings.GetString(82442432))

            ' Lines follow a fixed order: totalPages, secondTotal, then counter1 through counter6.
            ' Each pairs its value with its own label key after the shared device, serial, time
            ' and host prefix.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82443870) & CStr(secondTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82443894) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82380239) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82380196) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82380222) & CStr(counter4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82381431) & CStr(counter5))
            ' The summed counter6 uses the label key that CollectStandardReport2 and
            ' CollectMixedReport use for their summed or last counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataPrinter & ResourceStrings.GetString(82438990) & prnHostName & ResourceStrings.GetString(82437485) & CStr(counter6))

            _logger.TraceLog(ResourceStrings.GetString(82359632), ResourceStrings.GetString(82379655))
            ' The first five calls poll _dh.Toner for yellow, magenta, cyan and two black values.
            ' Several of their keys are ones the other collectors pass for drum or other parts.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black_K1, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' Four drum calls follow, black first, then yellow, magenta and cyan. The black one
            ' uses the same keys as the drum call in CollectStandardReport2.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, Part_Name, Print_Part, _deviceSerial, prnHostName)
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' This single call goes to PollPrinterCounters rather than PollPrinterStatus. It
            ' passes _dh.Waste_Toner with the three keys that CollectMixedReport uses for its last
            ' part kind.
            PollPrinterCounters(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, Part_Name, Print_Part, _deviceSerial, prnHostName)
            ' The fuser call comes last, after the counters call, so a failure in any earlier call
            ' skips it.
            PollPrinterStatus(ipAddress, comunidade, versao, strdataLastupd, totalPages, secondTotal, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Fuser, _dh.Color_Na, Part_Name, Print_Part, _deviceSerial, prnHostName)

            'Get Alerts DB
            Alertas = GetDeviceAlerts(ipAddress, comunidade, versao)
            'Get Events DB
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, comunidade, versao, prnHostName, _deviceName, _deviceSerial, totalPages)

            'Insert Data
            Try
                ' WriteXMLData runs before SaveInventoryReport in the same Try, so a failure in it
                ' skips the inventory save for this device.
                WriteXMLData(ipAddress, comunidade, versao, Print_Part, Part_Name, prnHostName, strDataPrinter)

                SaveInventoryReport(_deviceName, _deviceSerial, strDataPrinter, Print_Part, Part_Name, prnHostName, idPart, contactInfo, String.Empty, valoriUp1.Replace(","c, "#"c), valoriUp2.Replace(","c, "#"c), ipAddress, locationInfo.Replace(","c, "#"c), nomeCliente, siglaCliente)
            Catch ex As Exception
                ' The same four-line error entry as in the other collectors is written here,
                ' followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch generatedExceptionName As SnmpSharpNet.SnmpException
            ' An SnmpException at any earlier step lands here as a trace with the message. Report
            ' lines already added stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82359632), ResourceStrings.GetString(82379631) & generatedExceptionName.Message)
        End Try

    End Sub

#End Region


End Class
