' Each of these GetData methods polls one printer over SNMP for a different set of counters and
' supplies, and builds a report for it in the same order of steps. First it clears the shared
' _reportLines and _detailLines lists. It then reads identity text and integer counters through
' QueryValueText and QueryValueInt and adds one delimited line per counter to _reportLines. Next
' it calls PollPrinterStatus once per supply, stores alerts and events in the Alertas and Eventos
' fields, and finally calls WriteXMLData and then SaveInventoryReport. An
' SnmpSharpNet.SnmpException at any step is caught, logged as a trace entry, and ends the run
' early. The first two methods also guard the two writes against exceptions of any type; the last
' two do not.
Imports System.Text
Imports SnmpSharpNet
Imports System.Net
Imports TorneRo.Resources.Library

Partial Public Class GetData
    'Alertas

    Private Sub ReportFullSupplies(ByVal ipAddress As String, ByVal community As String, ByVal version As String,
                                   ByVal firstRead As Boolean)
        ' This outer Try catches only SnmpSharpNet.SnmpException. When a query throws one, every
        ' later step is skipped, including PollPrinterStatus, the alert reads and both writes.
        ' _reportLines is left cleared or only partly filled, depending on how far the run got.
        Try

            ' Every TraceLog call in this method passes the same first argument, and modelName is
            ' assigned from that same resource string below. The trace entries and the model
            ' handed to PollPrinterStatus, WriteXMLData and SaveInventoryReport therefore carry
            ' one label.
            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379739))
            ' All four methods set DeviceHomolog to the same resource value. It is set before any
            ' SNMP query, so it keeps this value even when a query later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' These lists are class fields shared by all four methods. Clearing them first keeps
            ' lines from a previously polled device out of this report. This method adds its
            ' counter lines only to _reportLines and does not add to _detailLines directly.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379712))

            Dim serialNumber As String
            Dim monoTotal As Integer

            ' defaultAccess and modelName are fixed resource values, not device readings. They are
            ' passed unchanged to every PollPrinterStatus call and to both writers at the end.
            Dim defaultAccess As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82359097)

            ' serialNumber is read from the device and is separate from the _deviceSerial field.
            ' Both appear in every report line, every PollPrinterStatus call and the event read.
            serialNumber = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))

            Dim printTotal As Integer
            Dim DataProcesso, dtProcesso, modelId As String
            Dim colorTotal, monoCopies, colorCopies As Integer

            ' Commas in deviceLocation are replaced with '#' only when the value is passed to
            ' SaveInventoryReport.
            Dim deviceLocation As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource substring is removed from the raw reply before it
            ' goes through HexToString. Commas in the result are later turned into '#' for
            ' SaveInventoryReport; for example, "Room 2, Floor 1" is saved as "Room 2# Floor 1".
            Dim decodedName As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim fieldParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Commas become semicolons before the split, so either character separates fields. For
            ' "a,b;c" the parts are "a", "b" and "c", and fieldValue is "b". A value with neither
            ' separator gives one part, and fieldValue is then empty.
            Dim fieldValue As String = If(fieldParts.Length > 1, fieldParts(1), String.Empty)

            'Set Variables 
            dtProcesso = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both stamps read DateTime.Now separately and use different resource formats, so the
            ' two may straddle a clock tick. dtProcesso goes into the report lines, WriteXMLData
            ' and SaveInventoryReport, while DataProcesso is passed only to PollPrinterStatus.
            DataProcesso = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' ReportFullSupplies and ReportTonerSupplies use this pair of class and group
            ' resources. ReportBasicCounters and ReportExtendedCounters use a different pair.
            Dim deviceClass As String = ResourceStrings.GetString(82443000)
            Dim deviceGroup As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379703))

            'Counters
            printTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            ' Each QueryValueInt call is a separate SNMP request. An exception from any one of
            ' them skips all the counters after it and all report lines.
            colorTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365784))
            monoTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365748))
            Dim pageCount As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            monoCopies = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366001))
            colorCopies = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366053))
            Dim sheetCount As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))
            ' scanTotal is the sum of two separate readings; for example, 1200 and 300 give 1500.
            ' It is reported under a single label.
            Dim scanTotal As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82369037)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379679))

            modelId = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            ' The ToUpper call applies only to _deviceName, so the resource value matches only if
            ' it is itself upper case. For a match with monoTotal 1000 and monoCopies 250,
            ' monoTotal becomes 1250. The adjusted totals go into the report lines and into
            ' PollPrinterStatus, while the separate copy lines below still report the raw copy
            ' counts.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then
                monoTotal = monoTotal + monoCopies
                colorTotal = colorTotal + colorCopies
            End If

            ' Every line has the same layout: _deviceName, _deviceSerial, dtProcesso and
            ' serialNumber joined by one separator resource, then a per-counter label resource,
            ' then the integer turned into text by the & operator. With printTotal 1500, this
            ' first line ends with its label followed by "1500". The eight lines are always added
            ' in this fixed order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & monoTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & colorTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380196) & monoCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380222) & colorCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82381431) & sheetCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & scanTotal)

            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379655))

            'Toner
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, modelName, defaultAccess, _deviceSerial, serialNumber)
            ' This call and the fuser call pass _dh.Color_Na, while the other supply calls pass a
            ' specific color member.
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelName, defaultAccess, _deviceSerial, serialNumber)
            'Toner Drum
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, defaultAccess, _deviceSerial, serialNumber)
            ''Fusor
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Fuser, _dh.Color_Na, modelName, defaultAccess, _deviceSerial, serialNumber)
            'Toner
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black_K1, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, modelName, defaultAccess, _deviceSerial, serialNumber)

            ' Alertas and Eventos are class-level fields that are overwritten on each run. Alertas
            ' comes from this class's own GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents object, which also receives both serials, the device name and
            ' printTotal.
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, serialNumber, _deviceName, _deviceSerial, printTotal)

            ' Only the XML write and the save are guarded. An exception of any type from either is
            ' written to the error log instead of ending the run. SaveInventoryReport is skipped when
            ' WriteXMLData throws.
            Try
                ' WriteXMLData runs before SaveInventoryReport. The comma-to-'#' replacements on
                ' the next line apply only to the values saved, not to the variables themselves.
                WriteXMLData(ipAddress, community, version, defaultAccess, modelName, serialNumber, dtProcesso)
                SaveInventoryReport(_deviceName, _deviceSerial, dtProcesso, defaultAccess, modelName, serialNumber, fieldValue, deviceDescription, String.Empty, decodedName.Replace(","c, "#"c), decodedText.Replace(","c, "#"c), ipAddress, deviceLocation.Replace(","c, "#"c), deviceClass, deviceGroup)

            Catch ex As Exception
                ' The error log entry is four lines: a framing resource line, a timestamped
                ' resource line, a timestamped line ending with the exception message, and the
                ' framing line again. Only then does GravaLogError run. The timestamps use the
                ' same format as dtProcesso but read the clock again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch pEx As SnmpSharpNet.SnmpException
            ' An SNMP failure is recorded only as a trace entry with the exception message.
            ' Nothing is added to _errorLog and neither writer runs.
            _logger.TraceLog(ResourceStrings.GetString(82359097), ResourceStrings.GetString(82379631) & pEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ReportTonerSupplies repeats ReportFullSupplies step for step up to the report lines,
    ''' including the guarded writes. It differs only in its trace and model label and in polling
    ''' just four toner supplies.
    ''' </summary>
    Private Sub ReportTonerSupplies(ByVal ipAddress As String, ByVal community As String, ByVal version As String,
                                    ByVal firstRead As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379739))
            ' DeviceHomolog gets the same resource value here as in the other three methods.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' These are the same shared lists ReportFullSupplies clears, so a report from either
            ' method replaces whatever the previous device left in them.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379712))

            Dim serialNumber, dtProcesso As String
            Dim monoTotal As Integer

            Dim defaultAccess As String = ResourceStrings.GetString(82364652)
            ' modelName is taken from the same resource string that every TraceLog call in this
            ' method uses as its first argument.
            Dim modelName As String = ResourceStrings.GetString(82359087)

            serialNumber = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))

            Dim printTotal As Integer
            Dim modelId, DataProcesso As String
            Dim colorTotal, monoCopies, colorCopies As Integer

            Dim deviceLocation As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            ' As in ReportFullSupplies, a resource substring is stripped before HexToString, and
            ' commas become '#' only in the SaveInventoryReport call.
            Dim decodedName As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim fieldParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' fieldValue is empty here too when the value has no comma or semicolon.
            Dim fieldValue As String = If(fieldParts.Length > 1, fieldParts(1), String.Empty)

            'Set Variables 
            dtProcesso = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' The same two clock reads and formats as in ReportFullSupplies: dtProcesso is used
            ' for the lines and writers, and DataProcesso only for PollPrinterStatus.
            DataProcesso = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim deviceClass As String = ResourceStrings.GetString(82443000)
            Dim deviceGroup As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379703))

            'Counters
            printTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            colorTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365784))
            monoTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365748))
            Dim pageCount As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            monoCopies = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366001))
            colorCopies = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366053))
            Dim sheetCount As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))
            ' scanTotal again adds the two readings that ReportFullSupplies sums; for example, 80
            ' and 20 give 100.
            Dim scanTotal As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82369037)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379679))

            modelId = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            ' The same one-sided, case-sensitive name match folds copy counts into the totals.
            ' With colorTotal 400 and colorCopies 100, colorTotal becomes 500 before it is
            ' reported.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then
                monoTotal = monoTotal + monoCopies
                colorTotal = colorTotal + colorCopies
            End If

            ' The eight lines use the same labels and order as ReportFullSupplies, so both methods
            ' produce reports with identical line layouts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & monoTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & colorTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380196) & monoCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380222) & colorCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82381431) & sheetCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & scanTotal)

            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379655))

            'Toner
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, defaultAccess, _deviceSerial, serialNumber)
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, monoTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, modelName, defaultAccess, _deviceSerial, serialNumber)

            Alertas = GetDeviceAlerts(ipAddress, community, version)

            ' Eventos receives printTotal as read from the device, with no copy adjustment.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, serialNumber, _deviceName, _deviceSerial, printTotal)

            ' As in ReportFullSupplies, an exception of any type from either write goes to
            ' _errorLog and GravaLogError instead of ending the run, and SaveInventoryReport is
            ' skipped when WriteXMLData throws.
            Try
                WriteXMLData(ipAddress, community, version, defaultAccess, modelName, serialNumber, dtProcesso)
                SaveInventoryReport(_deviceName, _deviceSerial, dtProcesso, defaultAccess, modelName, serialNumber, fieldValue, deviceDescription, String.Empty, decodedName.Replace(","c, "#"c), decodedText.Replace(","c, "#"c), ipAddress, deviceLocation.Replace(","c, "#"c), deviceClass, deviceGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch pEx As SnmpSharpNet.SnmpException
            ' An SNMP failure leaves _reportLines as far as the run got, and nothing is written.
            _logger.TraceLog(ResourceStrings.GetString(82359087), ResourceStrings.GetString(82379631) & pEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ReportBasicCounters reads four counters instead of eight, does no copy-count adjustment, and
    ''' polls only black toner and the black drum. Its two writes have no inner Try, so an exception
    ''' other than SnmpException from them leaves this method, and GravaLogError is not called here.
    ''' </summary>
    Private Sub ReportBasicCounters(ByVal ipAddress As String, ByVal community As String, ByVal version As String,
                                    ByVal firstRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' The shared lists are cleared here too, before any query, so a failed poll still
            ' empties the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379712))

            Dim serialNumber, dtProcesso As String
            Dim printTotal As Integer
            Dim modelId As String
            Dim defaultAccess As String = ResourceStrings.GetString(82364652)
            ' modelName again matches the first argument of every TraceLog call in this method.
            Dim modelName As String = ResourceStrings.GetString(82359051)

            serialNumber = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))

            Dim DataProcesso As String
            Dim deviceLocation As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            Dim decodedName As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' When the value holds neither a comma nor a semicolon, Split returns one part and
            ' fieldValue stays empty.
            Dim fieldParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim fieldValue As String = If(fieldParts.Length > 1, fieldParts(1), String.Empty)

            'Set Variables 
            dtProcesso = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataProcesso = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This class and group pair is shared with ReportExtendedCounters and differs from the
            ' pair the first two methods use.
            Dim deviceClass As String = ResourceStrings.GetString(82439336)
            Dim deviceGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379703))

            'Counters
            printTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            ' This print-page reading uses a different resource from the one
            ' ReportExtendedCounters uses for its own printPages, although both are reported under
            ' the same label.
            Dim printPages As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82367915))
            Dim copyPages As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365965))
            ' extraPages sums two readings that no other method queries; for example, 40 and 60
            ' give 100.
            Dim extraPages As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82370160)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82370124))

            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379679))

            modelId = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            ' The four lines use the same separator and prefix as the other methods. Only the
            ' printTotal label is shared with the first two methods, while the printPages and
            ' copyPages labels are shared with ReportExtendedCounters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & printPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82396728) & extraPages)

            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379655))

            'Toner
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, printTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)
            'Toner Drum
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, printTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)

            ' Alertas and Eventos are overwritten exactly as in the other methods.
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, serialNumber, _deviceName, _deviceSerial, printTotal)

            ' These two calls have no inner Try. A non-SNMP exception from either one propagates
            ' to the caller, and when WriteXMLData throws, SaveInventoryReport does not run.
            WriteXMLData(ipAddress, community, version, defaultAccess, modelName, serialNumber, dtProcesso)
            SaveInventoryReport(_deviceName, _deviceSerial, dtProcesso, defaultAccess, modelName, serialNumber, fieldValue, deviceDescription, String.Empty, decodedName.Replace(","c, "#"c), decodedText.Replace(","c, "#"c), ipAddress, deviceLocation.Replace(","c, "#"c), deviceClass, deviceGroup)

        Catch pEx As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled here, so it is the one failure this method logs
            ' itself.
            _logger.TraceLog(ResourceStrings.GetString(82359051), ResourceStrings.GetString(82379631) & pEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ReportExtendedCounters follows ReportBasicCounters, with the same supplies, the same class
    ''' and group pair and unguarded writes. It reads print pages through a different resource and
    ''' adds pageCount and a single-reading scanTotal in place of extraPages.
    ''' </summary>
    Private Sub ReportExtendedCounters(ByVal ipAddress As String, ByVal community As String, ByVal version As String,
                                       ByVal firstRead As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' The shared lists are cleared before the first query, as in the other three methods.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379712))

            Dim serialNumber, dtProcesso As String
            Dim printTotal As Integer
            Dim modelId As String
            Dim defaultAccess As String = ResourceStrings.GetString(82364652)
            ' modelName again matches the first argument of every TraceLog call in this method.
            Dim modelName As String = ResourceStrings.GetString(82359546)

            serialNumber = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))

            Dim DataProcesso As String
            Dim deviceLocation As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            ' The hex-field handling matches the other methods: strip the resource substring, pass
            ' the result through HexToString, and replace commas with '#' only in the
            ' SaveInventoryReport call.
            Dim decodedName As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim fieldParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim fieldValue As String = If(fieldParts.Length > 1, fieldParts(1), String.Empty)

            'Set Variables 
            dtProcesso = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both stamps come from separate clock reads, as in the other methods.
            DataProcesso = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim deviceClass As String = ResourceStrings.GetString(82439336)
            Dim deviceGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379703))

            'Counters
            printTotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365557))
            ' This reading uses a different resource from ReportBasicCounters, but it is reported
            ' under the same printPages label.
            Dim printPages As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366386))
            Dim copyPages As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82365965))
            ' pageCount uses the same reading and label as the first two methods.
            Dim pageCount As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366089))
            ' Here scanTotal is one reading, the second of the two that ReportFullSupplies adds
            ' together. It is reported under the same label, so for the same device this figure
            ' can be lower than the summed one.
            Dim scanTotal As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379679))

            modelId = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            ' Five lines in a fixed order: printTotal, printPages, copyPages, pageCount and
            ' scanTotal, each in the shared prefix layout.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & printPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtProcesso & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & scanTotal)

            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379655))

            'Toner
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, printTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)
            'Toner Drum
            PollPrinterStatus(ipAddress, community, version, DataProcesso, printTotal, printTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, defaultAccess, _deviceSerial, serialNumber)

            Alertas = GetDeviceAlerts(ipAddress, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, serialNumber, _deviceName, _deviceSerial, printTotal)

            ' As in ReportBasicCounters, the writes are unguarded. Any non-SNMP exception from
            ' them reaches the caller, and no entry is made in _errorLog.
            WriteXMLData(ipAddress, community, version, defaultAccess, modelName, serialNumber, dtProcesso)
            SaveInventoryReport(_deviceName, _deviceSerial, dtProcesso, defaultAccess, modelName, serialNumber, fieldValue, deviceDescription, String.Empty, decodedName.Replace(","c, "#"c), decodedText.Replace(","c, "#"c), ipAddress, deviceLocation.Replace(","c, "#"c), deviceClass, deviceGroup)

        Catch pEx As SnmpSharpNet.SnmpException
            ' The trace message appends pEx.Message to a resource prefix, the same pattern all
            ' four methods use for SNMP failures.
            _logger.TraceLog(ResourceStrings.GetString(82359546), ResourceStrings.GetString(82379631) & pEx.Message)
        End Try
    End Sub
End Class
