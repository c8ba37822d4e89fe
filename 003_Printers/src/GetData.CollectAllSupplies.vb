' Polls one printer over SNMP and turns its counters and supply readings into delimited report
' lines, XML data and a saved inventory record. The four collectors differ in which keys they read
' and which lines they emit. Each one follows the same order: it clears the shared _reportLines,
' reads identity and status values, and adds one line per counter. It then passes each supply to
' ReadSnmpSample or QueryPrinterCountersWithFallback, calls WriteXMLData and SaveInventoryReport,
' and finally refreshes Alertas and Eventos. All four read instance state set elsewhere in the
' class: _deviceName, _deviceSerial, _reportLines and _errorLog.
Imports System.Text
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Collects the counters and eleven supply readings. One device name gets a separate branch,
    ''' whose black, copy and print counters come from other keys. This method catches only
    ''' SnmpException. Any other exception from a query or a supply read leaves the method to the
    ''' caller, and _reportLines may then hold only some of this run's lines.
    ''' </summary>
    Private Sub CollectAllSupplies(host As String, community As String, snmpVersion As String)
        Try
            Dim deviceId, modelName As String
            Dim totalCount As Integer
            Dim timeStamp As String
            Dim colorCount As Integer
            Dim dateStamp, statusText, statusCode As String
            Dim blackCount, copyBlack, copyColor, printBlack, printColor As Integer
            Dim dataSource As String
            Dim pageTotal, copyTotal, printTotal As Integer
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' reportKind and reportGroup are passed unchanged to SaveInventoryReport.
            ' CollectPageCounts uses a different group resource, so the saved records of the
            ' two collectors can be told apart.
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            ' timeStamp is taken once and shared by every report line, WriteXMLData and
            ' SaveInventoryReport, so all output of one run carries the same stamp. dateStamp
            ' comes from a second reading of the clock and goes only to ReadSnmpSample.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is instance state shared by all collectors, so it is emptied before
            ' this run adds to it. Otherwise lines from an earlier collection on the same instance
            ' would remain in the list alongside this run's.
            _reportLines.Clear()
            modelName = ResourceStrings.GetString(82384636)
            ' deviceId goes into every report line and is passed to ReadSnmpSample, WriteXMLData,
            ' SaveInventoryReport and the event query, so it is read before any counter.
            deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387172))
            ' descriptionText, locationText and contactText are not used in any report line. They
            ' are passed straight to SaveInventoryReport.
            Dim descriptionText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))
            Dim locationText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82393683))
            Dim contactText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436187))
            QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436163))
            statusText = String.Empty
            ' statusCode is compared with five known values, and each match picks a readable
            ' status text. A code that matches none leaves statusText empty, and
            ' SaveInventoryReport then receives the empty text.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            ' dataSource is handed to WriteXMLData and SaveInventoryReport. The supply reads below
            ' are given the same resource string directly rather than this variable.
            dataSource = ResourceStrings.GetString(82390056)
            ' totalCount and pageTotal hold the same reading. pageTotal feeds the first report
            ' line and the colour subtraction, while totalCount goes to every ReadSnmpSample call
            ' and to the event query.
            totalCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387018))
            pageTotal = totalCount
            blackCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82394688))
            Dim scanCount As Integer
            ' For the device name matched here, the black count just read is replaced by a reading
            ' from another key. colorCount below is therefore derived from that alternate value.
            If _deviceName.Equals(ResourceStrings.GetString(82393959)) Then
                blackCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82390916))
            End If
            ' Colour pages are derived rather than read: a total of 1000 with a black count of 700
            ' gives a colorCount of 300. The difference is not clamped, so a black reading above
            ' the total yields a negative count.
            colorCount = pageTotal - blackCount
            ' copyTotal adds the two copy readings, so 120 black and 30 colour copies give 150.
            ' The same two keys are then read again into copyBlack and copyColor.
            copyTotal = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82388726)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82388767))
            copyBlack = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82388726))
            copyColor = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82388767))
            ' printTotal is built the same way from the two print keys. For example, 400 black
            ' plus 80 colour gives 480.
            printTotal = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82394648)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82390836))
            printBlack = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82394648))
            printColor = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82390836))
            ' The scan count comes from the same key in CollectAllSupplies, CollectTonerLevels and
            ' CollectWasteReport.
            scanCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387216))
            ' For the same device name, the copy and print parts are re-read from alternate keys.
            ' Both totals are then recomputed from the new parts, replacing the sums taken above.
            If _deviceName.Equals(ResourceStrings.GetString(82393959)) Then
                copyBlack = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82393936))
                copyColor = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82393896))
                copyTotal = copyColor + copyBlack
                printBlack = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82394869))
                printColor = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82395120))
                printTotal = printColor + printBlack
            End If
            ' Every report line has one layout: device name, serial, timeStamp and deviceId joined
            ' by the same separator string, then a per-counter label string and the value
            ' converted with CStr. Only the label string and the value differ from line to line,
            ' so the label is what tells the counters apart.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(pageTotal))
            ' The two branches emit different sets. The matched name gets eight lines: total,
            ' three copy, three print and scan. Any other name gets seven: total, black, colour,
            ' three copy and scan.
            If Not _deviceName.Equals(ResourceStrings.GetString(82393959)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(blackCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(colorCount))
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & CStr(copyTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & CStr(copyBlack))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & CStr(copyColor))
            If _deviceName.Equals(ResourceStrings.GetString(82393959)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & CStr(printTotal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & CStr(printBlack))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & CStr(printColor))
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & CStr(scanCount))
            ' Each ReadSnmpSample call handles one supply: three key strings, a supply kind and a
            ' colour. Four toners, waste toner, four drums, the fuser and the ADF kit make eleven
            ' calls. Here colorCount is the second count argument, where the other collectors that
            ' call ReadSnmpSample pass totalCount twice.
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' WriteXMLData and SaveInventoryReport share one handler that catches every exception
            ' type, so a failure in WriteXMLData also skips SaveInventoryReport. Either way the
            ' failure is logged and the method moves on to the alert reads. An SnmpException
            ' raised in this block is caught here rather than by the outer handler, so its log
            ' entry does not include the host.
            Try
                WriteXMLData(host, community, snmpVersion, dataSource, modelName, deviceId, timeStamp)
                ' The two String.Empty arguments in the middle are empty in all four collectors.
                ' reportKind and reportGroup are the values fixed at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, dataSource, modelName, deviceId, descriptionText, contactText, statusText, String.Empty, String.Empty, host, locationText, reportKind, reportGroup)
            Catch ex As Exception
                ' The entry is framed by the same delimiter string at both ends, with a
                ' timestamped message and the timestamped exception message in between.
                ' GravaLogError is called only after the whole block has been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are refreshed after the save whether or not it succeeded. If
            ' GetDeviceAlerts throws an SnmpException, the Eventos assignment is not reached and
            ' Eventos keeps whatever value it had before.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            ' This entry also records the host, so the log shows which device failed. Reaching
            ' this handler ends the collection, skipping any supply reads, the save and the alert
            ' refresh that had not yet run.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as CollectAllSupplies but without the device-name branch. The black and colour
    ''' counts are each read from their own key rather than colour being derived by subtraction. It
    ''' always writes four report lines, total, black, colour and scan, and every supply read
    ''' receives totalCount in both count positions.
    ''' </summary>
    Private Sub CollectTonerLevels(host As String, community As String, snmpVersion As String)
        Try
            Dim totalCount As Integer
            Dim deviceId, modelName, dateStamp, timeStamp, statusText, statusCode, dataSource As String
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' modelName is a different resource string from the other collectors. It travels with
            ' every supply read and with the XML data and the saved record.
            modelName = ResourceStrings.GetString(82384432)
            deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387172))
            Dim descriptionText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))
            ' Location is read from a different key than in CollectAllSupplies. CollectWasteReport
            ' uses the same key as here.
            Dim locationText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim contactText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            statusText = String.Empty
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            ' The total comes from a key of its own. It feeds the first report line, both count
            ' arguments of every supply read and the event query.
            totalCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387072))
            Dim blackCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82386978))
            ' Because colour is read directly here, the black and colour values need not add up to
            ' totalCount. For example, 700 black and 250 colour against a total of 1000 are
            ' written as read.
            Dim colorCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387410))
            Dim scanCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387216))
            dataSource = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(blackCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & CStr(scanCount))
            ' These are the same eleven supply calls as in CollectAllSupplies, with the same key
            ' strings, kinds and colours. The only difference is that totalCount is passed where
            ' that method passes colorCount.
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' As in CollectAllSupplies, a failure in WriteXMLData skips SaveInventoryReport.
            ' Either failure is logged here and does not stop the alert reads that follow.
            Try
                WriteXMLData(host, community, snmpVersion, dataSource, modelName, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, dataSource, modelName, deviceId, descriptionText, contactText, statusText, String.Empty, String.Empty, host, locationText, reportKind, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A counters-only collector. It reads no status, description, location or contact, and it
    ''' reads only the black toner, through QueryPrinterCountersWithFallback, rather than
    ''' per-supply readings.
    ''' </summary>
    Private Sub CollectPageCounts(host As String, community As String, snmpVersion As String)
        ' The trace entry is written before any SNMP query, so it is recorded even if the first
        ' query fails.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82395080), ResourceStrings.GetString(82395066))
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName As String
            Dim blackCount As Integer
            Dim dataSource As String
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            ' reportGroup is the one value here that differs from the other three collectors,
            ' which all share one group resource. reportKind is the same in all four.
            Dim reportGroup As String = ResourceStrings.GetString(82439333)
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            modelName = ResourceStrings.GetString(82384590)
            ' The identifier, total and black counts come from keys different from the ones
            ' CollectAllSupplies and CollectTonerLevels use for those values.
            deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387537))
            totalCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387596))
            blackCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82388094))
            ' Colour is derived by subtraction as in CollectAllSupplies. A total of 5000 with 3200
            ' black gives 1800, and the result is not clamped if black exceeds the total.
            Dim colorCount As Integer = totalCount - blackCount
            dataSource = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount))
            ' The black and colour lines use label strings of their own rather than the labels the
            ' other collectors use for those counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395043) & CStr(blackCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395018) & CStr(colorCount))
            ' totalCount fills both count positions, so the colorCount computed above reaches only
            ' the report line.
            QueryPrinterCountersWithFallback(host, community, snmpVersion, modelName, deviceId, totalCount, totalCount)
            Try
                WriteXMLData(host, community, snmpVersion, dataSource, modelName, deviceId, timeStamp)
                ' Description, contact, status and location go in as empty strings because this
                ' collector reads none of them. The host is still recorded.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, dataSource, modelName, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, reportKind, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The alert refresh runs even after a failed save, because the handler above swallows
            ' that exception.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same identity and status values as CollectTonerLevels, but derives colour by
    ''' subtraction and reads one combined copy count and one combined print count. It writes six
    ''' report lines: total, black, colour, print, copy and scan. Seven supplies go to
    ''' ReadSnmpSample, each with totalCount in both count positions.
    ''' </summary>
    Private Sub CollectWasteReport(host As String, community As String, snmpVersion As String)
        Try
            Dim totalCount As Integer
            Dim deviceId, modelName, timeStamp, dateStamp, statusText, statusCode As String
            Dim blackCount As Integer
            Dim dataSource As String
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            modelName = ResourceStrings.GetString(82384553)
            deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387172))
            Dim descriptionText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))
            ' Location uses the same key as CollectTonerLevels, unlike CollectAllSupplies.
            Dim locationText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim contactText As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            statusText = String.Empty
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            ' The total key is the one CollectPageCounts uses, while black comes from a key of its
            ' own.
            totalCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387596))
            blackCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387746))
            ' With a total of 2000 and 1500 black, colorCount is 500. The value is unclamped, as
            ' in the other collectors.
            Dim colorCount As Integer = totalCount - blackCount
            ' Copy and print are each read as a single figure, with no black and colour split as
            ' in CollectAllSupplies.
            Dim copyCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82393637))
            Dim scanCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387216))
            Dim printCount As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82394107))
            dataSource = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(blackCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(colorCount))
            ' The print and copy lines use their own label strings. Print is added before copy
            ' even though copy is read first.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & CStr(printCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & CStr(scanCount))
            ' Only seven supplies are read here: four toners, waste toner, the fuser and the ADF
            ' kit. No drum readings are taken.
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Fuser, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.ADF_Maintenance_Kit, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' A failure in WriteXMLData skips SaveInventoryReport, and the failure is logged
            ' without stopping the alert reads.
            Try
                WriteXMLData(host, community, snmpVersion, dataSource, modelName, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, dataSource, modelName, deviceId, descriptionText, contactText, statusText, String.Empty, String.Empty, host, locationText, reportKind, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            ' As in the other collectors, this handler logs the host and the exception message,
            ' and it ends the run at the first SNMP failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
