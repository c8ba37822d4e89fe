' Four private GetData routines read values from one device, given its address, community string
' and SNMP version, and turn the replies into report lines, consumable polls, alerts and saved
' records. Each routine reads a different set of keys, but they all follow the same sequence:
' reset DeviceHomolog and the _reportLines and _detailLines lists, then read identity and
' descriptive values, then page counters. Next they append one report line per counter, call
' PollPrinterStatus once per consumable, fill Alertas and Eventos, and finally call WriteXMLData
' and then SaveInventoryReport. They share instance state: _deviceName, _deviceSerial, _dh,
' _logger, _errorLog and _deviceEvents are read here, never set, so _deviceName and _deviceSerial
' must already describe the current device. An SnmpException raised before the final write is
' traced and ends the routine early without reaching the caller.
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Text
Imports System.Math
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' Reads five counters and polls five consumables, all with the black color or the no-color
    ''' value from _dh: toner, drum, fuser, a transfer roll and the maintenance kit.
    ''' </summary>
    Private Sub CollectFullStatus(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            ' The first TraceLog argument is the same resource string that is later stored in
            ' modelName, so every trace entry of this routine carries that value.
            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are emptied first, so after a full run _reportLines holds only this
            ' device's lines. If an SnmpException hits before the report lines are added, the list
            ' stays empty. _detailLines is only cleared in these routines, never added to.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379712))

            Dim deviceId As String
            Dim totalCount As Integer
            ' manufacturer uses the same resource string in all four routines, while modelName
            ' uses the routine's own trace value. Both go to every PollPrinterStatus call, to
            ' WriteXMLData and to SaveInventoryReport.
            Dim manufacturer As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82362181)
            ' deviceId is read before anything else because it appears in every report line, in
            ' the second alert call and in both saved records.
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim timestamp As String
            Dim dateStamp As String
            Dim descriptionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim versionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            ' Every occurrence of a resource-string fragment is stripped from the raw reply before
            ' HexToString decodes it. The decoded text later has its commas swapped for '#'.
            Dim decodedInfo1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are first turned into semicolons so that one Split handles either separator.
            ' For example, a reply "A,B;C" becomes "A;B;C" and then {"A", "B", "C"}.
            Dim parts As String() = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)

            ' A reply with no comma or semicolon leaves only parts(0), and secondPart is empty.
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            ' timestamp and dateStamp each read DateTime.Now on their own and use different
            ' resource-string formats. timestamp goes into the report lines, WriteXMLData and
            ' SaveInventoryReport; dateStamp goes only to PollPrinterStatus.
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))


            ' recordType and recordGroup are passed unchanged as the last two SaveInventoryReport
            ' arguments. CollectBasicStatus and CollectStatusWithCounters use this same pair;
            ' CollectColorStatus uses another.
            Dim recordType As String = ResourceStrings.GetString(82439336)
            Dim recordGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379703))

            ' totalCount is used several times below: as the first report line, as both count
            ' arguments of every PollPrinterStatus call in this routine, and as an argument to
            ' _deviceEvents.GetDeviceAlerts.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82363674))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))

            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82367812))
            ' counter4 adds three separate readings; for example, replies of 1200, 300 and 0 give
            ' 1500. Under Visual Basic's default overflow checking, a sum above Integer.MaxValue
            ' throws OverflowException, which the SnmpException handler below does not catch, so
            ' it reaches the caller.
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365696)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366175)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82364351))

            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379679))


            Dim statusCode As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each report line joins _deviceName, _deviceSerial, timestamp and deviceId with one
            ' separator string, then appends a label string and the value. For example, a
            ' totalCount of 4521 ends the line with its label followed by "4521". The lines are
            ' added in the order total, then counter1 to counter4.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437499) + CStr(counter3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) + CStr(counter4))


            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379655))

            ' Each call passes three resource-string keys for one consumable, then a _dh type and
            ' a _dh color. totalCount fills both count parameters because this routine reads no
            ' separate color count.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, modelName, manufacturer, _deviceSerial, deviceId)
            ' Unlike the other four calls, this one wraps its _dh type member in CStr, so that
            ' member is converted to a String before it is passed.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), CStr(_dh.Xerox_Bias_Transfer_Roll), _dh.Color_Na, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Maintenance_Kit, _dh.Color_Na, modelName, manufacturer, _deviceSerial, deviceId)

            ' Alerts come from two sources. GetDeviceAlerts of this class fills Alertas.
            ' _deviceEvents.GetDeviceAlerts, which also receives the device identity and
            ' totalCount, fills Eventos.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)


            ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped. This handler
            ' catches any exception type, while the outer one takes only SnmpException.
            Try
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, modelName, deviceId, timestamp)
                ' The ninth argument is String.Empty in every routine. Commas in the two decoded
                ' values and in the description become '#', so "Floor 2, Room 5" is saved as
                ' "Floor 2# Room 5".
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, modelName, deviceId, secondPart, versionText, String.Empty, decodedInfo1.Replace(","c, "#"c), decodedInfo2.Replace(","c, "#"c), ipAddress, descriptionText.Replace(","c, "#"c), recordType, recordGroup)
            Catch ex As Exception
                ' The error entry is four lines. The same resource string opens and closes it;
                ' between them are a timestamped line and a timestamped line ending with
                ' ex.Message. GravaLogError is called only after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch e As SnmpSharpNet.SnmpException
            ' Only an SnmpException thrown before the inner Try lands here, and then WriteXMLData
            ' and SaveInventoryReport never run. One thrown inside those two calls is taken by the
            ' inner Exception handler instead. The exception is traced with its message and not
            ' rethrown.
            _logger.TraceLog(ResourceStrings.GetString(82362181), ResourceStrings.GetString(82379631) + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads four counters and polls only toner and drum. Its third counter is the sum of two
    ''' readings, and its counter1 key and drum keys differ from those of CollectFullStatus.
    ''' </summary>
    Private Sub CollectBasicStatus(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            ' The trace value and modelName share a resource string of their own, distinct from
            ' the other three routines.
            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379712))

            Dim deviceId, timestamp As String
            Dim totalCount As Integer
            Dim statusCode As String
            Dim manufacturer As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82362144)
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim dateStamp As String
            Dim descriptionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim versionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            Dim decodedInfo1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim parts As String() = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)

            ' secondPart is element 1 after the split, so a reply "X;Y,Z" gives parts {"X", "Y",
            ' "Z"} and secondPart "Y".
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))


            Dim recordType As String = ResourceStrings.GetString(82439336)
            Dim recordGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379703))

            ' totalCount reads the same key in every routine. counter1 here reads a different key
            ' from CollectFullStatus's counter1 but is reported under the same label.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366386))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))

            ' counter3 adds two readings; for example, 40 and 15 give 55. It is reported under a
            ' label that only this routine uses.
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(counter2))
            ' Only four report lines are written here, against five in CollectFullStatus and
            ' CollectStatusWithCounters and six in CollectColorStatus.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82396728) + CStr(counter3))

            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379655))
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)
            ' The drum call uses the same three keys as CollectStatusWithCounters and the black
            ' drum call of CollectColorStatus, not those used by CollectFullStatus.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)

            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)

            ' This routine has no handler of its own around these two calls, so a failure in
            ' either is never added to _errorLog. Only SnmpException is caught below; any other
            ' exception reaches the caller. If WriteXMLData throws, SaveInventoryReport does not run.
            WriteXMLData(ipAddress, community, snmpVersion, manufacturer, modelName, deviceId, timestamp)
            ' SaveInventoryReport gets the same arguments as in the other routines, including the
            ' '#' substitution for commas.
            SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, modelName, deviceId, secondPart, versionText, String.Empty, decodedInfo1.Replace(","c, "#"c), decodedInfo2.Replace(","c, "#"c), ipAddress, descriptionText.Replace(","c, "#"c), recordType, recordGroup)

        Catch e As SnmpSharpNet.SnmpException
            ' Because WriteXMLData and SaveInventoryReport sit directly in the outer Try here, an
            ' SnmpException from either of them is traced at this point rather than written to
            ' _errorLog.
            _logger.TraceLog(ResourceStrings.GetString(82362144), ResourceStrings.GetString(82379631) + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as CollectFullStatus, except that only toner and drum are polled.
    ''' </summary>
    Private Sub CollectStatusWithCounters(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        ' Compared with CollectFullStatus, counter1 and counter3 read other keys and counter4 sums
        ' four readings instead of three. The five report labels stay the same.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379712))

            Dim deviceId, timestamp As String
            Dim totalCount As Integer
            Dim statusCode As String
            Dim manufacturer As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82362125)
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim dateStamp As String
            Dim descriptionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim versionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            Dim decodedInfo1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim parts As String() = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)

            ' Same selection as in the other routines: without a second field, secondPart is
            ' String.Empty.
            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))


            ' This is the same record pair used by CollectFullStatus and CollectBasicStatus.
            Dim recordType As String = ResourceStrings.GetString(82439336)
            Dim recordGroup As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379703))

            ' Each counter reads 0 for an empty or non-numeric reply. A fractional reply
            ' is rounded to even: "12.5" gives 12 and "13.5" gives 14.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366386))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82367183))

            ' counter4 is the sum of four readings, for example 100 + 50 + 0 + 25 = 175. Its first
            ' two keys are the same pair that CollectBasicStatus adds into its counter3.
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369449)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82367763)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82368225))

            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' This line and the four that follow use the same labels in the same order as
            ' CollectFullStatus, so the two routines produce report lines of the same shape.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437499) + CStr(counter3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) + CStr(counter4))


            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379655))
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)

            ' The drum keys match those of CollectBasicStatus. totalCount again fills both count
            ' parameters.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)


            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' Eventos is filled before the write calls, so it is set even when WriteXMLData or
            ' SaveInventoryReport later fails.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)


            Try

                ' Same order and error entry as in CollectFullStatus. An exception of any type
                ' from either call goes to _errorLog and GravaLogError rather than to the caller.
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, modelName, deviceId, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, modelName, deviceId, secondPart, versionText, String.Empty, decodedInfo1.Replace(","c, "#"c), decodedInfo2.Replace(","c, "#"c), ipAddress, descriptionText.Replace(","c, "#"c), recordType, recordGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpSharpNet.SnmpException
            ' Reached only for an SnmpException raised before the inner Try. Once the write calls
            ' start, their SnmpExceptions go to the inner handler.
            _logger.TraceLog(ResourceStrings.GetString(82362125), ResourceStrings.GetString(82379631) + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles separate color and mono counts: it reads six counter values, writes six report lines
    ''' and polls toner and drum for each of black, yellow, magenta and cyan.
    ''' </summary>
    Private Sub CollectColorStatus(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379712))

            Dim deviceId As String
            Dim manufacturer As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82358506)
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            ' colorCount is set after totalCount and, unlike in the other routines, is passed as
            ' the second count argument to PollPrinterStatus.
            Dim totalCount, colorCount As Integer
            Dim timestamp, dateStamp, statusCode As String
            Dim descriptionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim versionText As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            Dim decodedInfo1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim parts As String() = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)

            Dim secondPart As String = If(parts.Length > 1, parts(1), String.Empty)
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))


            ' This routine saves its records with a recordType and recordGroup pair that differs
            ' from the other three routines.
            Dim recordType As String = ResourceStrings.GetString(82443000)
            Dim recordGroup As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379703))

            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))
            ' monoCount and colorCount come from separate keys and are reported as read. Nothing
            ' here relates them to totalCount, so total 1000, color 300 and mono 650 would all be
            ' written unchanged.
            Dim monoCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365784))
            colorCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365748))
            ' counter1, counter2 and counter3 each add two readings; for example, 12 and 8 give
            ' 20. Each pair is read with two separate queries.
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366438))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366386)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366337))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366251)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369037))

            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select


            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(totalCount))
            ' The order here is total, color, mono, counter1, counter2, counter3, which differs
            ' from the fixed total-then-counters order of the mono routines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82443870) + CStr(colorCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82443894) + CStr(monoCount))
            ' Labels follow the keys read, not the variable names. counter1 here shares its first
            ' key and its label with counter2 of CollectFullStatus.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) + CStr(counter3))


            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379655))
            ' colorCount is the second count argument in all eight calls, where the other routines
            ' pass totalCount twice.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)
            ' This call and the next two reuse the three-key sets that CollectFullStatus passes
            ' for drum, fuser and the transfer roll, paired here with the toner type and a color.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, modelName, manufacturer, _deviceSerial, deviceId)
            ' The four drum calls follow in the same black, yellow, magenta, cyan order as the
            ' toner calls, each with its own three keys.
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, manufacturer, _deviceSerial, deviceId)
            PollPrinterStatus(ipAddress, community, snmpVersion, dateStamp, totalCount, colorCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, manufacturer, _deviceSerial, deviceId)

            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' _deviceEvents receives totalCount here, not colorCount.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalCount)


            Try

                ' As in CollectFullStatus, WriteXMLData runs first. An exception from either call
                ' becomes a four-line _errorLog entry followed by GravaLogError.
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, modelName, deviceId, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, modelName, deviceId, secondPart, versionText, String.Empty, decodedInfo1.Replace(","c, "#"c), decodedInfo2.Replace(","c, "#"c), ipAddress, descriptionText.Replace(","c, "#"c), recordType, recordGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpSharpNet.SnmpException
            ' Only an SnmpException raised before the inner Try is traced here. The routine then
            ' returns normally, and Alertas and Eventos keep whatever they held before.
            _logger.TraceLog(ResourceStrings.GetString(82358506), ResourceStrings.GetString(82379631) + e.Message)
        End Try
    End Sub

End Class
