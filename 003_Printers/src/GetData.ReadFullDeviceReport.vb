' Reads one networked printing device over SNMP and turns the answers into report lines,
' per-supply detail records, alert lists, an XML snapshot and one saved inventory record. Four
' routines share one sequence and differ only in which counter keys they query, how many counters
' they combine, how many report lines they build and how many supply records they pass to
' RecordDeviceDetail. All four depend on shared class state: they reset _reportLines and
' _detailLines, set DeviceHomolog, Alertas and Eventos, and read _deviceName and _deviceSerial.
' Only SnmpException is caught; it is logged, and any other exception reaches the caller.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads one device over SNMP in a single pass, in this order: identity text, page counters,
    ''' report lines, supply records, alerts, XML snapshot, saved record. SaveInventoryReport runs last,
    ''' so an SnmpException raised at any earlier step means nothing is saved for this pass.
    ''' </summary>
    Private Sub ReadFullDeviceReport(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal enabled As Boolean)
        ' Every query and write below sits in this one Try, so the first SnmpException skips all
        ' later steps. Exceptions of any other type, such as an overflow from the Integer sums,
        ' are not caught here.
        Try

            ' Each counter comes from one QueryValueInt call or a sum of several. Being Integer,
            ' the sums are overflow-checked by default in VB.
            Dim total_pages As Integer
            Dim color_pages As Integer
            Dim total_mono_right_pages As Integer
            Dim total_color_right_pages As Integer
            Dim total_color_left_pages As Integer
            Dim right_duplex_pages As Integer

            Dim mibID As String

            ' dateStamp goes into the report lines, WriteXMLData and SaveInventoryReport.
            ' recordDate goes only to RecordDeviceDetail, and the two use different format keys.
            Dim dateStamp As String
            Dim recordDate As String

            Dim brandName As String
            Dim modelName As String

            Dim deviceId As String

            Dim deviceLocation As String
            ' emptyField is never changed after it is set to String.Empty; it only fills
            ' SaveInventoryReport's seventh argument.
            Dim emptyField As String
            Dim deviceDescription As String
            Dim decodedText1 As String
            Dim decodedText2 As String

            ' The first TraceLog argument here is the same resource key later used for modelName.
            ' Each TraceLog in this routine passes it, so all of the routine's trace entries share
            ' that first argument.
            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set before any network query, so it keeps this value even when a
            ' later SNMP call fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared lists are emptied before any query, so no lines from an earlier call
            ' stay in them. If the pass then fails, they hold only the lines built before the
            ' failure.
            Me._reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379712))
            ' brandName uses the same key in all four routines. modelName uses the key that also
            ' serves as this routine's log category.
            brandName = ResourceStrings.GetString(82433345)
            modelName = ResourceStrings.GetString(82430917)
            ' deviceId is read first because every report line, every RecordDeviceDetail call,
            ' both alert lookups, the XML snapshot and the saved record use it.
            deviceId = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            deviceLocation = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            deviceDescription = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' The raw text has every occurrence of one resource substring removed before
            ' HexToString sees it. The decoded result goes to SaveInventoryReport after its commas
            ' are changed to '#'.
            decodedText1 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedText2 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            emptyField = String.Empty
            ' Date.Now is read separately for each string. The two stamps therefore come from two
            ' clock readings, formatted with different resource patterns.
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            recordDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both values are resource strings passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379703))
            ' total_pages feeds the first report line, both count arguments of every
            ' RecordDeviceDetail call below, and _deviceEvents.GetDeviceAlerts.
            total_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            total_mono_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345083))
            total_color_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            total_color_left_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468))

            ' Four separate queries are added into one value. For example, 10, 0, 25 and 5 give
            ' 40, and a sum past Integer.MaxValue throws an OverflowException that the Catch below
            ' does not handle.
            right_duplex_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342765)) + Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342726)) + _
                    Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342021)) + Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82341969))
            color_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379679))
            mibID = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If mibID = ResourceStrings.GetString(82437027) Then

            ElseIf mibID = ResourceStrings.GetString(82437019) Then
            ElseIf mibID = ResourceStrings.GetString(82437011) Then
            ElseIf mibID = ResourceStrings.GetString(82437003) Then
            ElseIf mibID = ResourceStrings.GetString(82436995) Then

            End If
            ' In VB, + binds tighter than &, so the whole string with its three separators and
            ' label is joined first, and the count is then appended as text. For example, counts
            ' of 1234 end the line with the label followed by "1234". Turning that & into + would
            ' make VB try to read the whole string as a number.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) & total_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) & total_mono_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) & total_color_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82397900) & total_color_left_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) & right_duplex_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82390642) & color_pages)

            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379655))
            ' Every supply record here gets total_pages as both its fifth and sixth arguments. The
            ' calls differ only in their three resource keys and the two values that follow them.
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)

            ' Alertas comes from this class's own three-argument lookup. Eventos comes from
            ' _deviceEvents, which also receives the identity values and total_pages read above.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, total_pages)

            ' WriteXMLData gets the same dateStamp as the report lines, so the snapshot and the
            ' lines carry one timestamp.
            WriteXMLData(ipAddress, community, snmpVersion, brandName, modelName, deviceId, dateStamp)

            ' Each comma in the two decoded texts and the location becomes '#'; for example,
            ' "Floor 2, Room 5" is saved as "Floor 2# Room 5". deviceDescription and the other
            ' values are passed without this change.
            SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateStamp, brandName, modelName, deviceId, emptyField, deviceDescription, String.Empty, decodedText1.Replace(",", "#"), decodedText2.Replace(",", "#"), ipAddress, deviceLocation.Replace(",", "#"), extraValue1, extraValue2)

        Catch snmpEx As SnmpException
            ' The exception message is appended to a fixed resource prefix and logged. It is not
            ' rethrown, so the caller sees the call return normally.
            _logger.TraceLog(ResourceStrings.GetString(82430917), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as ReadFullDeviceReport, but for a device queried for per-colour
    ''' counters. It builds ten report lines and fourteen supply records. Unlike the other three
    ''' routines, it passes total_black_right_pages rather than total_pages as the sixth
    ''' RecordDeviceDetail argument.
    ''' </summary>
    Private Sub ReadColorDeviceReport(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal enabled As Boolean)
        Try
            Dim color_pages As Integer
            Dim total_right_pages As Integer

            Dim total_cyan_right_pages As Integer
            Dim total_magenta_right_pages As Integer
            Dim total_yellow_right_pages As Integer
            Dim total_black_right_pages As Integer

            Dim total_color_right_pages As Integer

            Dim total_color_left_pages As Integer
            Dim total_mono_left_pages As Integer

            Dim total_pages As Integer

            Dim mibID As String

            Dim dateStamp As String
            Dim recordDate As String

            Dim brandName As String
            Dim modelName As String

            Dim deviceId As String

            Dim deviceLocation As String
            Dim emptyField As String
            Dim deviceDescription As String
            Dim decodedText1 As String
            Dim decodedText2 As String

            ' This routine's log category key is also its modelName key, so its trace entries can
            ' be told apart from those of the other three routines.
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Emptying the shared lists first keeps this pass's ten report lines and its supply
            ' records from mixing with those of an earlier device.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379712))
            brandName = ResourceStrings.GetString(82433345)
            modelName = ResourceStrings.GetString(82430888)
            ' Identity reads use the same keys as the other routines, so only the counter and
            ' supply keys set this routine apart.
            deviceId = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            deviceLocation = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            deviceDescription = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' The resource substring is removed before HexToString runs, and the decoded text
            ' later has its commas changed to '#' for SaveInventoryReport.
            decodedText1 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedText2 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            emptyField = String.Empty
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            recordDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379703))
            ' total_pages is not part of any report line in this routine. It is passed only to
            ' RecordDeviceDetail and _deviceEvents.GetDeviceAlerts.
            total_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            ' Each per-colour counter below is one QueryValueInt result, kept separate so that
            ' each can fill its own report line.
            total_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345173))

            total_black_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342247))

            total_cyan_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342558))
            total_magenta_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342507))
            total_yellow_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))

            ' This key matches the one used for total_color_right_pages in ReadFullDeviceReport
            ' and ReadMonoDeviceReport.
            total_color_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))

            ' Two queries are added for each of the two left counters. For example, 300 and 45
            ' give total_mono_left_pages 345, and an Integer overflow would escape the
            ' SnmpException handler.
            total_mono_left_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342675)) + Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343151))
            color_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            total_color_left_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468)) + Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343099))

            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379679))
            mibID = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If mibID = ResourceStrings.GetString(82437027) Then

            ElseIf mibID = ResourceStrings.GetString(82437019) Then
            ElseIf mibID = ResourceStrings.GetString(82437011) Then
            ElseIf mibID = ResourceStrings.GetString(82437003) Then
            ElseIf mibID = ResourceStrings.GetString(82436995) Then

            End If
            ' The parentheses make the four Integer counters add before & turns the result into
            ' text. For example, 100, 20, 5 and 7 end the line with 132. A sum above
            ' Integer.MaxValue throws before the line is added.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) & _
                (total_black_right_pages + total_right_pages + _
                total_cyan_right_pages + total_magenta_right_pages))
            ' Each line below has the same name, serial, date and id prefix joined by one
            ' separator key, followed by its own label key and one counter.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82443894) & total_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82443870) & total_black_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82343060) & total_cyan_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82343037) & total_magenta_right_pages)

            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) & total_yellow_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) & total_color_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82397900) & total_color_left_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) & total_mono_left_pages)
            ' The last line reuses the label key that ends the report in the other routines,
            ' followed by color_pages.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + _
                dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82390642) & color_pages)

            ' Fourteen supply records follow. Each gets total_pages and total_black_right_pages as
            ' its counts and differs from the others only in its three resource keys and the two
            ' values after them.
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379655))

            ' The call order sets the order in which RecordDeviceDetail runs, so any list it fills
            ' follows this sequence.
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                _dh.Toner, _dh.Color_Cyan, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                _dh.Toner, _dh.Color_Magenta, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                _dh.Toner, _dh.Color_Yellow, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                _dh.Toner, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                _dh.Waste_Toner, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                _dh.Drum_Photoconductor, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557),
                _dh.Developer, _dh.Color_Cyan, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925),
                _dh.Developer, _dh.Color_Magenta, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257),
                _dh.Developer, _dh.Color_Yellow, modelName, brandName, Me._deviceSerial, deviceId)

            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111),
                _dh.Developer, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)

            ' The last record uses the same three keys as the fifth record of ReadFullDeviceReport
            ' but is placed fourteenth here.
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_black_right_pages,
                ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006),
                _dh.Fuser, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)

            'get device alerts
            Me.Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' _deviceEvents receives total_pages here, not the black counter used for the supply
            ' records.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, total_pages)

            ' The XML snapshot uses the dateStamp already written into the report lines, so both
            ' share one timestamp.
            Me.WriteXMLData(ipAddress, community, snmpVersion, brandName, modelName, deviceId, dateStamp)

            ' The arguments match the other routines exactly, so the saved record has the same
            ' field layout whichever routine produced it.
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateStamp, brandName, modelName, deviceId, emptyField, deviceDescription, String.Empty, decodedText1.Replace(",", "#"), decodedText2.Replace(",", "#"), ipAddress, deviceLocation.Replace(",", "#"), extraValue1, extraValue2)

        Catch snmpEx As SnmpException
            ' Only SnmpException is logged here. Nothing is rethrown, and steps not yet reached,
            ' such as saving, are skipped.
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence for a device with fewer counters. It builds five report lines and
    ''' four supply records, and it adds no counters together.
    ''' </summary>
    Private Sub ReadMonoDeviceReport(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal enabled As Boolean)

        Try

            Dim total_pages As Integer
            Dim color_pages As Integer
            Dim total_mono_right_pages As Integer
            Dim total_color_right_pages As Integer
            Dim total_color_left_pages As Integer

            Dim mibID As String

            Dim dateStamp As String
            Dim recordDate As String

            Dim brandName As String
            Dim modelName As String

            Dim deviceId As String

            Dim deviceLocation As String
            Dim emptyField As String
            Dim deviceDescription As String
            Dim decodedText1 As String
            Dim decodedText2 As String

            ' The log category key again doubles as modelName, which separates this routine's
            ' trace entries from the others.
            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The shared lists are emptied first, so after this pass _reportLines holds only these
            ' five lines.
            Me._reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379712))
            brandName = ResourceStrings.GetString(82433345)
            modelName = ResourceStrings.GetString(82430879)

            ' deviceId is read before the counters because every report line and every supply
            ' record includes it.
            deviceId = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            deviceLocation = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            deviceDescription = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' The same strip-then-decode step as the other routines: the resource substring is
            ' removed before HexToString is called.
            decodedText1 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedText2 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            emptyField = String.Empty
            ' Two separate Date.Now readings, formatted with different keys, give the report stamp
            ' and the supply-record stamp.
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            recordDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379703))
            total_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            ' These mono-right and color-left keys differ from the ones ReadFullDeviceReport uses
            ' for the same variable names. Changing a key here affects only this routine.
            total_mono_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82341933))
            total_color_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            total_color_left_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82341894))

            color_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379679))
            mibID = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If mibID = ResourceStrings.GetString(82437027) Then

            ElseIf mibID = ResourceStrings.GetString(82437019) Then
            ElseIf mibID = ResourceStrings.GetString(82437011) Then
            ElseIf mibID = ResourceStrings.GetString(82437003) Then
            ElseIf mibID = ResourceStrings.GetString(82436995) Then

            End If
            ' + joins the string parts before & appends the Integer. For example, a total of 5000
            ' ends the first line with "5000".
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) & total_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) & total_mono_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) & total_color_right_pages)
            ' This line uses the label key that ReadFullDeviceReport pairs with
            ' right_duplex_pages, but here it carries total_color_left_pages.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) & total_color_left_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82390642) & color_pages)

            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379655))
            ' Four supply records follow, each with total_pages as both of its counts. The three
            ' resource keys of each call are the ones used by the first four calls in
            ' ReadFullDeviceReport.
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)

            ' Both alert results are stored in shared fields before the XML snapshot and the save,
            ' so they are set even if one of those later steps fails.
            Me.Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, total_pages)

            ' WriteXMLData is given the identity values read at the start, plus the same dateStamp
            ' as the report lines.
            Me.WriteXMLData(ipAddress, community, snmpVersion, brandName, modelName, deviceId, dateStamp)

            ' The two decoded texts and the location have their commas changed to '#' before
            ' saving; for example, "A,B" becomes "A#B".
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateStamp, brandName, modelName, deviceId, emptyField, deviceDescription, String.Empty, decodedText1.Replace(",", "#"), decodedText2.Replace(",", "#"), ipAddress, deviceLocation.Replace(",", "#"), extraValue1, extraValue2)

        Catch snmpEx As SnmpException
            ' The logged message is a fixed resource prefix followed by the SnmpException text,
            ' and the method then returns normally.
            _logger.TraceLog(ResourceStrings.GetString(82430879), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same sequence, reading a single-query right duplex counter as well as a summed
    ''' duplex counter. It builds seven report lines and five supply records, each record using
    ''' total_pages as both of its counts.
    ''' </summary>
    Private Sub ReadStandardDeviceReport(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal enabled As Boolean)

        Try

            Dim total_pages As Integer
            Dim color_pages As Integer
            Dim total_duplex_pages As Integer
            Dim total_mono_right_pages As Integer
            Dim total_color_right_pages As Integer
            Dim total_color_left_pages As Integer
            Dim right_duplex_pages As Integer

            Dim mibID As String

            Dim dateStamp As String
            Dim recordDate As String

            Dim brandName As String
            Dim modelName As String

            Dim deviceId As String

            Dim deviceLocation As String
            Dim emptyField As String
            Dim deviceDescription As String
            Dim decodedText1 As String
            Dim decodedText2 As String

            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The shared lists are emptied first, so any lines in them before this call are gone.
            Me._reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379712))
            brandName = ResourceStrings.GetString(82433345)
            modelName = ResourceStrings.GetString(82430851)

            ' As in the other routines, deviceId is read before the counters so every later line
            ' and record can include it.
            deviceId = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            deviceLocation = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            deviceDescription = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' The resource substring is removed from the queried text before HexToString runs on
            ' it.
            decodedText1 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedText2 = Me.HexToString(Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            emptyField = String.Empty
            ' dateStamp and recordDate come from two separate Date.Now readings with different
            ' format keys.
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            recordDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379703))
            total_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            ' The keys for these two right counters are the ones other routines use for yellow and
            ' color right pages. Each value is shown under the label key that follows it below.
            total_color_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))
            total_mono_right_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            total_color_left_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468))

            ' right_duplex_pages is one query. total_duplex_pages adds the two keys that end
            ' ReadFullDeviceReport's four-term sum. For example, 70 and 30 give 100, and an
            ' Integer overflow would not be caught by the SnmpException handler.
            right_duplex_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343015))
            total_duplex_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342021)) + Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82341969))
            color_pages = Me.QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379679))
            mibID = Me.QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If mibID = ResourceStrings.GetString(82437027) Then

            ElseIf mibID = ResourceStrings.GetString(82437019) Then
            ElseIf mibID = ResourceStrings.GetString(82437011) Then
            ElseIf mibID = ResourceStrings.GetString(82437003) Then
            ElseIf mibID = ResourceStrings.GetString(82436995) Then

            End If
            ' The prefix of name, serial, date and id is built the same way for every line. Only
            ' the label key and the appended counter change.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) & total_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) & total_color_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) & total_mono_right_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82397900) & total_color_left_pages)
            ' This label key appears only in this routine, paired with the single-query
            ' right_duplex_pages.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82342960) & right_duplex_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) & total_duplex_pages)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82390642) & color_pages)

            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379655))
            ' The five supply records use the same resource keys, in the same order, as
            ' ReadFullDeviceReport.
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, modelName, brandName, Me._deviceSerial, deviceId)
            Me.RecordDeviceDetail(ipAddress, community, snmpVersion, recordDate, total_pages, total_pages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, modelName, brandName, Me._deviceSerial, deviceId)

            ' Alertas and Eventos are set here, before the XML snapshot and the save, so an SNMP
            ' failure in those later steps leaves both already updated.
            Me.Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, total_pages)

            ' The XML snapshot gets the same dateStamp as the seven report lines.
            Me.WriteXMLData(ipAddress, community, snmpVersion, brandName, modelName, deviceId, dateStamp)

            ' Commas in the decoded texts and the location become '#'; for example, "Hall, East"
            ' becomes "Hall# East".
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateStamp, brandName, modelName, deviceId, emptyField, deviceDescription, String.Empty, decodedText1.Replace(",", "#"), decodedText2.Replace(",", "#"), ipAddress, deviceLocation.Replace(",", "#"), extraValue1, extraValue2)

        Catch snmpEx As SnmpException
            ' The SnmpException message is logged under this routine's category and not rethrown,
            ' so the save above is skipped without the caller being told.
            _logger.TraceLog(ResourceStrings.GetString(82430851), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try

    End Sub

End Class
