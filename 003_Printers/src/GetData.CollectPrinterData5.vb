' Four collectors read one printer over SNMP and turn the readings into report lines,
' per-component detail records, alerts, events, an XML snapshot and an inventory record. Each
' collector follows the same order of steps. It resets the shared lists `_reportLines` and
' `_detailLines`. It reads the model and the identity text fields, then reads a set of integer
' counters. It appends semicolon-separated lines built from `_deviceName` and `_deviceSerial`,
' then calls `RecordDeviceDetail` once per component and colour pair. It fills `Alertas` and
' `Eventos`, and finally calls `WriteXMLData` and `SaveInventoryReport`. The collectors differ in
' which counter keys they query, how the total is derived and which component and colour pairs
' they record.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"
#End Region

#Region "Lectura de datos"

    ''' <summary>
    ''' Collects a single-colour device: seven report lines and five detail records (black toner,
    ''' waste toner, drum, developer, fuser). It is the only collector that replaces a zero total
    ''' with a sum of other counters. `developerMode` is accepted but not read in this body.
    ''' </summary>
    Private Sub CollectPrinterData5(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal developerMode As Boolean)
        ' Only SnmpException is caught. A failed query ends the run at that point. Report lines
        ' already added stay in _reportLines, and the alerts, events, XML snapshot and
        ' SaveInventoryReport steps are skipped. Any other exception type reaches the caller.
        Try

            ' The log category is the same resource key that is later stored in `sourceKey`, so
            ' trace entries and saved records from this collector share one identifier.
            _logger.TraceLog(ResourceStrings.GetString(82430747), ResourceStrings.GetString(82379739))

            ' All four collectors assign `DeviceHomolog` the same resource value, so it does not
            ' tell the collectors apart.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists are class-level and only ever appended to below. Clearing them first
            ' keeps lines from a previously read device out of this device's report.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430747), "Cargado mibs")

            Dim deviceModel As String
            Dim tonerLevel As Integer
            Dim readDate As String
            ' `fallbackValue` is passed unchanged to every `RecordDeviceDetail` call, to
            ' `WriteXMLData` and to `SaveInventoryReport`. It is fetched once here so that all of
            ' those calls receive the same value.
            Dim fallbackValue As String = ResourceStrings.GetString(82433345)
            Dim sourceKey As String = ResourceStrings.GetString(82430747)

            ' The model is the first SNMP read. If it throws `SnmpException`, nothing has been
            ' added to `_reportLines` yet, so the report stays empty after the clear above.
            deviceModel = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim readDateTime As String
            Dim level1 As Integer
            Dim level2 As Integer
            Dim level3 As Integer
            ' `systemInfo` and `deviceId` are used only as arguments to `SaveInventoryReport` at
            ' the end. They are read up front, so a failure here also stops the counter reads.
            Dim systemInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceId As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Colons are stripped before `HexToString` sees the text. For example, a reply written
            ' as AB:CD:EF reaches it as ABCDEF.
            Dim hexText1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(":", String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(":", String.Empty))
            Dim extraInfo As String = String.Empty
            ' In a custom format string, `/` stands for the current culture's date separator, so
            ' the separator in the output can differ between machines. The date and the date-time
            ' come from two separate reads of the clock.
            readDate = Format(Date.Now, "dd/MM/yyyy")
            readDateTime = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            ' Both values are only passed through as the last two arguments of
            ' `SaveInventoryReport`.
            Dim placeholder1 As String = ResourceStrings.GetString(82439336)
            Dim placeholder2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430747), "Chequeo modo de desarrollador")

            ' Each counter is its own SNMP query, run in this order. The first query that throws
            ' `SnmpException` skips every later query and all report building.
            tonerLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            level1 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342855))
            level2 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            ' `level4` is read between `level2` and `level3`. It is not part of the zero-total
            ' fallback below, and it has its own report line.
            Dim level4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343239))
            level3 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342800))
            Dim level5 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345430))
            Dim level6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))

            ' The fallback applies only when the device reports exactly 0. For example, `level1` =
            ' 1200, `level2` = 300 and `level3` = 50 give `tonerLevel` = 1550, while `level4`,
            ' `level5` and `level6` are left out. The adjusted value feeds the first report line,
            ' every `RecordDeviceDetail` call and the events call.
            If tonerLevel.Equals(0) Then
                tonerLevel = level1 + level2 + level3
            End If

            _logger.TraceLog(ResourceStrings.GetString(82430775), "Verificando si el valor retorno correctamente o SNMP es soportado")
            Dim billingCode As String
            billingCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If Not billingCode = "3003" AndAlso Not billingCode = "3002" AndAlso Not billingCode = "3001" AndAlso Not billingCode = "3000" Then
                If Not billingCode = "2000" Then
                End If
            End If

            ' Each line is name;serial;date;model, then a resource text, then the number with
            ' nothing between them, so any separator before the number must come from the resource
            ' text. Neither the name nor the model is escaped, so a `;` inside either one adds an
            ' extra field.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82436922) + tonerLevel.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437526) + level1.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437538) + level2.ToString)
            ' `level4` is written between `level2` and `level3`, matching the order in which they
            ' were queried.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82342316) + level4.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437499) + level3.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437485) + level5.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82390642) + level6.ToString)

            ' `RecordDeviceDetail` gets `tonerLevel` as both its fifth and sixth argument in this
            ' collector. The colour collectors pass `level2` as the sixth.
            _logger.TraceLog(ResourceStrings.GetString(82430747), "seteando valores del maintenance kit")
            ' Each call takes three resource keys plus a component and a colour from `_dh`. The
            ' same first triple is given to black toner in every collector.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            ' Waste toner and fuser use `_dh.Color_Na` rather than a colour. The drum and
            ' developer records in this collector are black.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' `Alertas` comes from this class's own alert query. `Eventos` comes from
            ' `_deviceEvents`, which also receives model, name, serial and the adjusted
            ' `tonerLevel`.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceModel, _deviceName, _deviceSerial, tonerLevel)


            ' The XML snapshot and SaveInventoryReport run last, so they only happen when every earlier
            ' query in this method has succeeded.
            WriteXMLData(ipAddress, community, snmpVersion, fallbackValue, sourceKey, deviceModel, readDate)

            ' Commas in the device-supplied text fields are replaced with '#', so none of these
            ' values reaches SaveInventoryReport containing a comma. The ninth argument is always empty
            ' here.
            SaveInventoryReport(_deviceName, _deviceSerial, readDate, fallbackValue, sourceKey, deviceModel, extraInfo, deviceId, String.Empty, hexText1.Replace(","c, "#"c), hexText2.Replace(","c, "#"c), ipAddress, systemInfo.Replace(","c, "#"c), placeholder1, placeholder2)
        Catch ex As SnmpException
            ' The exception message is logged under this collector's key and the method returns
            ' normally, so the caller sees no error apart from the log entry and a partly filled
            ' `_reportLines`.
            _logger.TraceLog(ResourceStrings.GetString(82430747), "Error al cargar datos:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects a four-colour device: ten report lines and 17 detail records covering toner, drum
    ''' and developer in cyan, magenta, yellow and black, plus waste toner, fuser, two maintenance
    ''' items and the transfer unit. The total line is a sum of four counters, not the device's own
    ''' total. `developerMode` is not read.
    ''' </summary>
    Private Sub CollectColorPrinterData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal developerMode As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82430734), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430734), "Cargado mibs")

            Dim deviceModel As String
            Dim fallbackValue As String = ResourceStrings.GetString(82433345)
            ' `sourceKey` differs from the other collectors and is also the logging category, so
            ' log entries and saved records can be traced to this collector.
            Dim sourceKey As String = ResourceStrings.GetString(82430734)

            ' The same text fields as the other collectors are read with the same keys, so only
            ' the counters and detail records set this collector apart.
            deviceModel = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim tonerLevel As Integer
            Dim readDateTime As String
            Dim level1 As Integer
            Dim level2 As Integer
            Dim level3 As Integer
            Dim level4 As Integer

            Dim readDate As String
            Dim systemInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceId As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim hexText1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(":", String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(":", String.Empty))
            Dim extraInfo As String = String.Empty
            readDate = Format(Date.Now, "dd/MM/yyyy")
            readDateTime = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            Dim placeholder1 As String = ResourceStrings.GetString(82439336)
            Dim placeholder2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430734), "Chequeo modo de desarrollador")

            ' `tonerLevel` is read but never written to a report line here. It goes only to
            ' `RecordDeviceDetail` and the events call, and it has no zero fallback.
            tonerLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            ' `level1` to `level4` are the four counters that are summed for the first report
            ' line. Each also gets a line of its own.
            level1 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345173))
            level2 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342247))
            level3 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342558))
            level4 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342507))
            Dim level5 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))
            Dim level6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            ' `level7` adds two separate counters into one figure, for example 40 + 60 gives 100.
            ' If either query fails, the whole run stops.
            Dim level7 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342675)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343151))
            Dim level8 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            ' `level9` is also the sum of two queries. Its report line comes before `level7`'s,
            ' although it is queried after it.
            Dim level9 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343099))

            _logger.TraceLog(ResourceStrings.GetString(82430734), "Verificando si el valor retorno correctamente o SNMP es soportado")
            Dim billingCode As String
            billingCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If Not billingCode = "3003" AndAlso Not billingCode = "3002" AndAlso Not billingCode = "3001" AndAlso Not billingCode = "3000" Then
                If Not billingCode = "2000" Then
                End If
            End If

            ' The total is `level1` + `level2` + `level3` + `level4`, for example 100 + 200 + 300
            ' + 400 = 1000. Under VB's default overflow checking, a sum beyond the Integer range
            ' throws `OverflowException`, which the `SnmpException` handler does not catch.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82436922) + (level2 + level1 + level3 + level4).ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82443894) + level1.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82443870) + level2.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82343060) + level3.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82343037) + level4.ToString)

            ' The following report lines use resource keys shared with `CollectPrinterData5` for
            ' `level5`, `level6`, `level7` and `level8`, plus one extra key for `level9`.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437526) + level5.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437538) + level6.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82397900) + level9.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437485) + level7.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82390642) + level8.ToString)

            _logger.TraceLog(ResourceStrings.GetString(82430734), "seteando valores del maintenance kit")
            ' In every color detail call, `tonerLevel` is the fifth argument and `level2` the
            ' sixth. The mono collectors pass `tonerLevel` in both places.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            ' Waste toner gets a key triple that differs from the one used for waste toner in
            ' `CollectPrinterData5`.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Toner, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' Drum records follow in the order cyan, magenta, yellow, black, the same colour order
            ' as the toner and developer groups.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Drum_Photoconductor, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Developer, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' Fuser, the two maintenance items and the transfer unit all use `_dh.Color_Na`. The
            ' maintenance and transfer records appear only in this collector.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Fuser, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Maintenance_TA, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Maintenance_CA, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410865), ResourceStrings.GetString(82410834), ResourceStrings.GetString(82410807), _dh.Transfer_Unit, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' Alerts and events are requested only after all 17 detail records have been written,
            ' so an SNMP failure inside those calls leaves the detail records in place.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' The events call receives the raw `tonerLevel`, not the four-counter total written to
            ' the first report line.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceModel, _deviceName, _deviceSerial, tonerLevel)

            ' The XML snapshot and the inventory record are the last two steps, so they run only
            ' when every query above has succeeded.
            WriteXMLData(ipAddress, community, snmpVersion, fallbackValue, sourceKey, deviceModel, readDate)

            ' The ninth argument is empty here too. The three device-supplied text fields go
            ' through the same comma-to-hash replacement as in the other collectors.
            SaveInventoryReport(_deviceName, _deviceSerial, readDate, fallbackValue, sourceKey, deviceModel, extraInfo, deviceId, String.Empty, hexText1.Replace(","c, "#"c), hexText2.Replace(","c, "#"c), ipAddress, systemInfo.Replace(","c, "#"c), placeholder1, placeholder2)
        Catch ex As SnmpException
            ' Only `SnmpException` is handled. Report lines added before the failure remain in
            ' `_reportLines` after the method returns.
            _logger.TraceLog(ResourceStrings.GetString(82430734), "Error al cargar datos:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects a single-colour device without the zero-total fallback: seven report lines and four
    ''' detail records (toner, drum, developer, fuser), with no waste toner record. `developerMode`
    ''' is not read.
    ''' </summary>
    Private Sub CollectMonoPrinterData(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal developerMode As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82431221), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82431221), "Cargado mibs")

            Dim deviceModel As String
            Dim tonerLevel As Integer
            Dim readDate As String
            Dim fallbackValue As String = ResourceStrings.GetString(82433345)
            Dim sourceKey As String = ResourceStrings.GetString(82431221)

            ' The identity fields, date formats and placeholders are read the same way, with the
            ' same keys, as in the other collectors.
            deviceModel = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            Dim readDateTime As String
            Dim systemInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceId As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim hexText1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(":", String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(":", String.Empty))
            Dim extraInfo As String = String.Empty
            readDate = Format(Date.Now, "dd/MM/yyyy")
            readDateTime = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            Dim placeholder1 As String = ResourceStrings.GetString(82439336)
            Dim placeholder2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82431221), "Chequeo modo de desarrollador")

            ' The total is reported exactly as the device returns it, so a reply of 0 stays 0 in
            ' the report line, the detail records and the events call.
            tonerLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim level1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))
            Dim level2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            Dim level3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343239))
            ' `level4` is the sum of two counters. The first key is the one `CollectPrinterData5`
            ' uses on its own for `level5`.
            Dim level4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345430)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342056))
            Dim level5 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            ' The key read last here is the one `CollectPrinterData5` uses for its `level3`. In
            ' this collector it is not added to any total.
            Dim level6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342800))

            _logger.TraceLog(ResourceStrings.GetString(82431221), "Verificando si el valor retorno correctamente o SNMP es soportado")
            Dim billingCode As String
            billingCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If Not billingCode = "3003" AndAlso Not billingCode = "3002" AndAlso Not billingCode = "3001" AndAlso Not billingCode = "3000" Then
                If Not billingCode = "2000" Then
                End If
            End If
            ' The line layout matches the other collectors: name;serial;date;model, then the
            ' resource text and the number.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82436922) + tonerLevel.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437526) + level1.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437538) + level2.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82342316) + level3.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437485) + level4.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82390642) + level5.ToString)
            ' This seventh line uses a resource key that no other collector in this class uses,
            ' and it carries `level6`.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82342960) + level6.ToString)

            _logger.TraceLog(ResourceStrings.GetString(82431221), "seteando valores del maintenance kit")
            ' As in `CollectPrinterData5`, `tonerLevel` fills both value arguments of every detail
            ' call.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            ' This triple is the one `CollectPrinterData5` uses for waste toner. Here it is given
            ' to the black drum, so each key triple's meaning depends on the collector.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            ' The last detail record is the fuser, with `_dh.Color_Na`. Developer and drum are
            ' recorded only in black.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, tonerLevel, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Events receive the unadjusted `tonerLevel`, because this collector has no fallback.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceModel, _deviceName, _deviceSerial, tonerLevel)

            WriteXMLData(ipAddress, community, snmpVersion, fallbackValue, sourceKey, deviceModel, readDate)

            SaveInventoryReport(_deviceName, _deviceSerial, readDate, fallbackValue, sourceKey, deviceModel, extraInfo, deviceId, String.Empty, hexText1.Replace(","c, "#"c), hexText2.Replace(","c, "#"c), ipAddress, systemInfo.Replace(","c, "#"c), placeholder1, placeholder2)
        Catch ex As SnmpException
            ' A failed query is only logged under this collector's key. The caller gets no
            ' exception and no return value to signal it.
            _logger.TraceLog(ResourceStrings.GetString(82431221), "Error al cargar datos:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Queries the same counters with the same keys as `CollectColorPrinterData`. Its first report
    ''' line uses `tonerLevel` directly instead of a four-counter sum. It writes 14 detail records,
    ''' with no maintenance or transfer records, and the key triples are assigned to different
    ''' components. `developerMode` is not read.
    ''' </summary>
    Private Sub CollectColorPrinterDataAlternate(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal developerMode As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82431192), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82431192), "Cargado mibs")

            Dim deviceModel As String
            Dim fallbackValue As String = ResourceStrings.GetString(82433345)
            ' `sourceKey`, which is also the log category, is what separates this collector's
            ' records from those of `CollectColorPrinterData`.
            Dim sourceKey As String = ResourceStrings.GetString(82431192)

            deviceModel = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim tonerLevel As Integer
            Dim readDateTime As String
            Dim level2 As Integer

            Dim readDate As String
            Dim systemInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceId As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim hexText1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(":", String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(":", String.Empty))
            Dim extraInfo As String = String.Empty
            readDate = Format(Date.Now, "dd/MM/yyyy")
            readDateTime = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            Dim placeholder1 As String = ResourceStrings.GetString(82439336)
            Dim placeholder2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82431192), "Chequeo modo de desarrollador")

            ' Unlike `CollectColorPrinterData`, this `tonerLevel` appears in the first report line
            ' as well as in the detail and events calls.
            tonerLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim level1 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345173))
            level2 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342247))
            Dim level3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342558))
            Dim level4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342507))
            Dim level5 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))
            Dim level6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            ' As in `CollectColorPrinterData`, `level7` and `level9` are each the sum of two
            ' queries, so each combined line needs both reads to succeed.
            Dim level7 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342675)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343151))
            Dim level8 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            Dim level9 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343099))

            _logger.TraceLog(ResourceStrings.GetString(82431192), "Verificando si el valor retorno correctamente o SNMP es soportado")
            Dim billingCode As String
            billingCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If Not billingCode = "3003" AndAlso Not billingCode = "3002" AndAlso Not billingCode = "3001" AndAlso Not billingCode = "3000" Then
                If Not billingCode = "2000" Then
                End If
            End If

            ' The first line carries the device's own total. For example, a device reporting 5000
            ' gets 5000 even if `level1` to `level4` add up to something else.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82436922) + tonerLevel.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82443894) + level1.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82443870) + level2.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82343060) + level3.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82343037) + level4.ToString)

            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437526) + level5.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437538) + level6.ToString)
            ' The order of report lines matches `CollectColorPrinterData`: `level9` comes before
            ' `level7`.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82397900) + level9.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82437485) + level7.ToString)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readDate & ";" & deviceModel & ResourceStrings.GetString(82390642) + level8.ToString)

            _logger.TraceLog(ResourceStrings.GetString(82431192), "seteando valores del maintenance kit")
            ' The detail calls pass `tonerLevel` and `level2` as the two value arguments, as in
            ' the other colour collector.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            ' Waste toner uses the triple that `CollectPrinterData5` gives to the fuser.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' From here on, each triple is the one `CollectColorPrinterData` uses one position
            ' earlier. For example, this cyan drum triple is the waste toner triple there.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' The developer group takes its triples from the last drum triple and the first three
            ' developer triples of `CollectColorPrinterData`.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Cyan, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Magenta, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Yellow, sourceKey, fallbackValue, _deviceSerial, deviceModel)
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Black, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' The fuser triple is the one `CollectColorPrinterData` gives to the black developer.
            ' No maintenance or transfer records follow.
            RecordDeviceDetail(ipAddress, community, snmpVersion, readDateTime, tonerLevel, level2, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, sourceKey, fallbackValue, _deviceSerial, deviceModel)

            ' Alerts and events are requested after the 14 detail records. `Eventos` receives the
            ' same `tonerLevel` that was written to the first report line.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceModel, _deviceName, _deviceSerial, tonerLevel)

            ' Like the other collectors, the XML snapshot runs after every query above has
            ' succeeded and before `SaveInventoryReport`.
            WriteXMLData(ipAddress, community, snmpVersion, fallbackValue, sourceKey, deviceModel, readDate)

            ' The arguments match the other collectors, including the empty ninth argument and the
            ' comma-to-hash replacement of the three device-supplied text fields.
            SaveInventoryReport(_deviceName, _deviceSerial, readDate, fallbackValue, sourceKey, deviceModel, extraInfo, deviceId, String.Empty, hexText1.Replace(","c, "#"c), hexText2.Replace(","c, "#"c), ipAddress, systemInfo.Replace(","c, "#"c), placeholder1, placeholder2)
        Catch ex As SnmpException
            ' The handler logs under this collector's key. Any exception other than
            ' `SnmpException` is passed on to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82431192), "Error al cargar datos:" & ex.Message)
        End Try
    End Sub

#End Region


End Class
