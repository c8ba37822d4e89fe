' Reads one device's state, page counters and supply levels over SNMP through QueryValueText and
' QueryValueInt, with three variants for different kinds of device, and records the results. Each
' variant first clears the shared _reportLines and _detailLines lists. It then fills report lines
' with counters and detail lines with supplies, and ends with the two alert calls, WriteXMLData
' and SaveInventoryReport, in that order. Query keys, field separators, date formats and fixed
' labels all come from ResourceStrings.GetString. An SnmpException in the outer body ends the
' reading and is logged, while a failure inside a supply block skips only that supply.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Drivers"

    ''' <summary>
    ''' Queries description, location, model, state, status, serial, two hex values and five
    ''' counters. It adds four report lines, then a detail line and a SaveSupplyLevel call for each
    ''' of three supplies. Each supply level is a percentage computed from two queried integers.
    ''' Only SnmpException is caught at this level. An exception of any other type raised outside
    ''' the inner Try blocks leaves the method to the caller.
    ''' </summary>
    Private Sub RecordPrinterStatus(ByVal host As String, ByVal community As String, ByVal deviceAddress As String, ByVal enabled As Boolean)

        Try
            Dim printerStatus, deviceState, readDate As String
            Dim pageCount As Integer
            Dim description, manufacturer, readTime, tonerDescription, tonerPart, tonerType As String
            Dim tonerLevel As Integer
            Dim tonerColor, secondTonerDescription, secondTonerPart, secondTonerType As String
            Dim secondTonerLevel As Integer
            Dim secondTonerColor, kitDescription, kitPart, kitType As String
            Dim kitLevel As Integer
            Dim kitColor As String
            ' Both values are passed unchanged to SaveInventoryReport. The keys used for them
            ' differ between the three methods.
            Dim extraInfo1 As String = ResourceStrings.GetString(82439336)
            Dim extraInfo2 As String = ResourceStrings.GetString(82437233)

            ' readDate uses one format and goes into every report and detail line, WriteXMLData
            ' and SaveInventoryReport. readTime uses a second format and is only passed to
            ' SaveSupplyLevel.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are shared fields. Clearing them first means that after this call they
            ' hold only the current device's lines, never lines left over from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Description is read from the device here. The other two methods use a fixed resource
            ' string instead. Manufacturer is a fixed resource string in all three.
            description = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82343716))
            manufacturer = ResourceStrings.GetString(82433310)
            Dim location As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442456))
            deviceState = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442432))

            ' Maps the raw state text to a replacement text. A value that matches none of the five
            ' cases keeps the raw queried text.
            Select Case deviceState
                Case ResourceStrings.GetString(82437027)
                    deviceState = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceState = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceState = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceState = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceState = ResourceStrings.GetString(82436943)
            End Select

            'DEFINE O STATUS DA IMPRESSORA
            printerStatus = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82343882))
            Dim serialNumber As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82544880))
            ' Every occurrence of one resource string is removed from the queried text before
            ' HexToString decodes it. The same steps are repeated for the second value with a
            ' different query key.
            Dim decodedValue1 As String = HexToString(QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82436187)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            pageCount = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82343833))
            Dim secondCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544844))
            Dim thirdCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544797))
            ' summedCounter is the sum of two separate counter queries, and it gets its own report
            ' line.
            Dim summedCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82340812)) + QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544652))

            ' Each report line joins four fields with the common separator: the class fields
            ' _deviceName and _deviceSerial (not the host), readDate and printerStatus. A label
            ' string and one counter value follow. Only the label and the counter differ between
            ' the four lines, so each line carries its own counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82437526) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82437538) & thirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82396728) & summedCounter)

            'TONER
            Try
                ' Each supply has its own Try with an empty Catch. A failing query or division
                ' skips only that supply's detail line and SaveSupplyLevel call; the other supplies, the alerts
                ' and the XML still run.
                tonerDescription = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442369))
                ' Part number and extra field stay empty for this supply, so its detail line has
                ' two empty fields in those positions.
                tonerPart = String.Empty
                Dim tonerExtra As String = String.Empty
                tonerType = _dh.Toner
                ' Dividing two Integers with / gives a Double, which is scaled to a percentage and
                ' then rounded by CInt. For example, 3000 / 12000 * 100 gives 25. If the second
                ' query returns 0, the quotient is infinite or NaN and CInt throws
                ' OverflowException. The empty Catch absorbs it, so no line is added and nothing
                ' is saved for this supply. A level above its maximum yields a value over 100,
                ' which is kept as is.
                tonerLevel = CInt(QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82442309)) / QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82442339)) * 100)
                tonerColor = _dh.Color_Black

                ' The detail line is added before SaveSupplyLevel is called, so it stays in the list even when
                ' SaveSupplyLevel throws.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerPart & ResourceStrings.GetString(82438990) & tonerExtra & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
                ' SaveSupplyLevel gets readTime while the detail line carries readDate.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, description, manufacturer, printerStatus, tonerType, tonerColor, tonerDescription, pageCount, tonerPart, tonerLevel)
            Catch ex As Exception
            End Try

            Try
                ' The second supply uses its own query keys and gets the same toner type and black
                ' colour as the first.
                secondTonerDescription = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442279))
                ' Unlike the other two supplies, this part number is read from the device rather
                ' than left empty.
                secondTonerPart = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82436427))
                Dim secondTonerExtra As String = String.Empty
                secondTonerType = _dh.Toner
                ' Same percentage formula as the first supply, with its own key pair and the same
                ' division-by-zero behaviour.
                secondTonerLevel = CInt(QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82442715)) / QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82442745)) * 100)
                secondTonerColor = _dh.Color_Black

                ' Detail lines have eleven separator-joined fields: device name, serial, date,
                ' status, page count, description, part, extra, type, level and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & secondTonerDescription & ResourceStrings.GetString(82438990) & secondTonerPart & ResourceStrings.GetString(82438990) & secondTonerExtra & ResourceStrings.GetString(82438990) & secondTonerType & ResourceStrings.GetString(82438990) & secondTonerLevel & ResourceStrings.GetString(82438990) & secondTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, description, manufacturer, printerStatus, secondTonerType, secondTonerColor, secondTonerDescription, pageCount, secondTonerPart, secondTonerLevel)
            Catch ex As Exception
            End Try

            Try
                ' The third supply is stored as a maintenance kit, with the colour field set to
                ' _dh.Color_Na.
                kitDescription = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82437954))
                kitPart = String.Empty
                Dim kitExtra As String = String.Empty
                kitType = _dh.Maintenance_Kit
                ' A zero maximum again makes CInt throw, and the Catch below skips this supply.
                kitLevel = CInt(QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82437894)) / QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82437924)) * 100)
                kitColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & kitDescription & ResourceStrings.GetString(82438990) & kitPart & ResourceStrings.GetString(82438990) & kitExtra & ResourceStrings.GetString(82438990) & kitType & ResourceStrings.GetString(82438990) & kitLevel & ResourceStrings.GetString(82438990) & kitColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, description, manufacturer, printerStatus, kitType, kitColor, kitDescription, pageCount, kitPart, kitLevel)
            Catch ex As Exception
            End Try

            ' Both alert calls run after all supplies and outside any inner Try. An SnmpException
            ' here goes to the outer handler, which skips WriteXMLData and SaveInventoryReport.
            ' The second call also receives printerStatus and pageCount.
            Alertas = GetDeviceAlerts(host, community, deviceAddress)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, deviceAddress, printerStatus, _deviceName, _deviceSerial, pageCount)

            Try
                ' WriteXMLData and SaveInventoryReport share one Try, so if WriteXMLData throws, SaveInventoryReport is skipped and
                ' the failure goes to the error log.
                WriteXMLData(host, community, deviceAddress, manufacturer, description, printerStatus, readDate)
                ' This method passes the queried serial, model, state, the two decoded values,
                ' host and location, so the inventory report carries everything gathered above.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, description, printerStatus, serialNumber, model, deviceState, decodedValue1, decodedValue2, host, location, extraInfo1, extraInfo2)
            Catch ex As Exception
                ' The block is framed by the same resource line at start and end, and its inner
                ' lines are timestamped with the readDate format. GravaLogError is called after
                ' the block is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpE As SnmpException

            ' An SnmpException at this level ends the method, so no supply line, alert, XML or SaveInventoryReport
            ' call runs after it. The host is logged along with the message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Differs from the inner handler's block by its message key, and it adds a line with
            ' the host before the exception message.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpE.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' A four-supply variant that delegates each supply to QuerySupply. It reports a net count, the
    ''' page count minus a secondary count, alongside the other counters. Its description is fixed
    ''' rather than queried, and it sends an empty serial number to the inventory report. Only
    ''' SnmpException is caught at the outer level.
    ''' </summary>
    Private Sub RecordTonerLevels(ByVal host As String, ByVal community As String, ByVal deviceAddress As String, ByVal enabled As Boolean)

        Try
            Dim printerStatus, deviceState, readDate As String
            Dim pageCount As Integer
            Dim description, manufacturer As String
            Dim netCount As Integer
            Dim readTime As String
            Dim secondaryCount As Integer
            ' This extraInfo1 uses a different key from the other two methods, so inventory
            ' reports from this variant can be told apart.
            Dim extraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim extraInfo2 As String = ResourceStrings.GetString(82437233)

            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            ' Fixed description: every device read by this method is recorded with the same
            ' description text.
            description = ResourceStrings.GetString(82343563)
            manufacturer = ResourceStrings.GetString(82433310)
            Dim location As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442456))
            deviceState = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442432))

            Select Case deviceState
                Case ResourceStrings.GetString(82437027)
                    deviceState = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceState = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceState = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceState = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceState = ResourceStrings.GetString(82436943)
            End Select

            'DEFINE O STATUS DA IMPRESSORA
            printerStatus = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82343882))
            ' No serial number is queried here, so SaveInventoryReport always gets an empty serial number from this
            ' method.
            Dim serialNumber As String = String.Empty
            Dim decodedValue1 As String = HexToString(QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82436187)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            pageCount = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82343833))
            ' secondaryCount is reported on its own line and subtracted from pageCount.
            secondaryCount = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82340481))
            ' Example: a page count of 10000 and a secondary count of 2500 give a netCount of
            ' 7500. No check is made, so a secondary count larger than the page count gives a
            ' negative netCount.
            netCount = pageCount - secondaryCount
            Dim secondCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544844))
            Dim thirdCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544797))
            Dim summedCounter As Integer = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82340812)) + QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544652))

            ' Six report lines are written here instead of four. The order is page count,
            ' secondary count, net count, third counter, second counter, summed counter, which
            ' puts the third counter before the second, unlike RecordPrinterStatus.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82443894) & secondaryCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82443870) & netCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82437538) & thirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82437526) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82396728) & summedCounter)

            'TONER
            QuerySupply(host, community, deviceAddress, readTime, pageCount, netCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, description, manufacturer, _deviceSerial, printerStatus)
            ' The second and third supplies use the same description and level keys as the second
            ' toner and maintenance kit in RecordPrinterStatus. Here they are recorded as cyan and
            ' magenta toner.
            QuerySupply(host, community, deviceAddress, readTime, pageCount, netCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, description, manufacturer, _deviceSerial, printerStatus)
            QuerySupply(host, community, deviceAddress, readTime, pageCount, netCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, description, manufacturer, _deviceSerial, printerStatus)
            ' None of the QuerySupply calls is inside its own Try. An exception escaping one of
            ' them skips the remaining supplies, the alerts, the XML and the inventory report. For
            ' an SnmpException it lands in the outer handler, and for other types it leaves the
            ' method.
            QuerySupply(host, community, deviceAddress, readTime, pageCount, netCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, description, manufacturer, _deviceSerial, printerStatus)

            ' Runs only after all four QuerySupply calls return normally.
            Alertas = GetDeviceAlerts(host, community, deviceAddress)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, deviceAddress, printerStatus, _deviceName, _deviceSerial, pageCount)

            Try
                ' Same pairing as in RecordPrinterStatus: if WriteXMLData throws,
                ' SaveInventoryReport is skipped and the failure is logged below.
                WriteXMLData(host, community, deviceAddress, manufacturer, description, printerStatus, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, description, printerStatus, serialNumber, model, deviceState, decodedValue1, decodedValue2, host, location, extraInfo1, extraInfo2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpE As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The message key differs from the one RecordPrinterStatus uses, so the two variants'
            ' SNMP failures are distinguishable in the error log.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82343798))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpE.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' A two-supply variant for a toner and a drum that reads levels directly, without dividing by
    ''' a maximum. Several fields are left empty: location, state, serial and both decoded values.
    ''' Failures are written through _logger.TraceLog instead of _errorLog.
    ''' </summary>
    Private Sub RecordDrumStatus(ByVal host As String, ByVal community As String, ByVal deviceAddress As String, ByVal enabled As Boolean)

        Try

            ' The same resource key serves as the trace category here and as the fixed description
            ' below.
            _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82339181))

            Dim deviceState, printerStatus As String
            Dim pageCount As Integer
            Dim readDate, description, manufacturer As String
            Dim tonerLevel, drumLevel As Integer
            Dim readTime, tonerDescription, tonerPart, tonerType, tonerColor, drumDescription, drumPart, drumType, drumColor As String
            Dim extraInfo1 As String = ResourceStrings.GetString(82439336)
            ' extraInfo2 uses a different key here than in the other two methods.
            Dim extraInfo2 As String = ResourceStrings.GetString(82439333)

            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            description = ResourceStrings.GetString(82430627)
            manufacturer = ResourceStrings.GetString(82545117)
            ' Location and state are not queried. The inventory report gets an empty location and
            ' whatever the Select below makes of an empty state.
            Dim location As String = String.Empty
            Dim model As String = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82442456))
            deviceState = String.Empty

            Select Case deviceState
                Case ResourceStrings.GetString(82437027)
                    deviceState = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceState = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceState = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceState = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceState = ResourceStrings.GetString(82436943)
            End Select

            'DEFINE O STATUS DA IMPRESSORA
            printerStatus = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82545096))
            Dim serialNumber As String = String.Empty
            Dim decodedValue1 As String = String.Empty
            Dim decodedValue2 As String = String.Empty

            ' The same adjusted page count goes into the report line, both detail lines, both SaveSupplyLevel
            ' calls and the device events.
            pageCount = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82545064))
            ' String.Equals is an exact, case-sensitive comparison, so only that one device name
            ' gets the adjustment. Example: a raw count of 5002 becomes 5000 for that name, while
            ' every other name keeps 5002.
            If _deviceName.Equals(ResourceStrings.GetString(82368035)) Then
                pageCount = pageCount - 2
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82436922) & pageCount)

            'TONER
            Try
                tonerDescription = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82545035))
                tonerPart = String.Empty
                Dim tonerExtra As String = String.Empty
                tonerType = _dh.Toner
                ' The level is the raw integer from the device. No division is done, so a zero
                ' value cannot throw here as it can in the other methods.
                tonerLevel = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82545003))
                tonerColor = _dh.Color_Black

                ' Only a reading of exactly -3 is stored as 1. Any other value, including other
                ' negatives, passes through unchanged into the detail line and SaveSupplyLevel.
                If tonerLevel.Equals(-3) Then
                    tonerLevel = 1
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerPart & ResourceStrings.GetString(82438990) & tonerExtra & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, description, manufacturer, printerStatus, tonerType, tonerColor, tonerDescription, pageCount, tonerPart, tonerLevel)
            Catch ex As Exception
            End Try

            'CILINDRO
            Try
                ' The drum reads description and level from its own keys and is typed as a
                ' photoconductor drum with black colour.
                drumDescription = QueryValueText(host, community, deviceAddress, ResourceStrings.GetString(82544972))
                drumPart = String.Empty
                Dim drumExtra As String = String.Empty
                drumType = _dh.Drum_Photoconductor
                drumLevel = QueryValueInt(host, community, deviceAddress, ResourceStrings.GetString(82544938))
                drumColor = _dh.Color_Black

                ' Same substitution as for the toner: exactly -3 becomes 1, and every other value
                ' is kept.
                If drumLevel.Equals(-3) Then
                    drumLevel = 1
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & drumDescription & ResourceStrings.GetString(82438990) & drumPart & ResourceStrings.GetString(82438990) & drumExtra & ResourceStrings.GetString(82438990) & drumType & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & drumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, description, manufacturer, printerStatus, drumType, drumColor, drumDescription, pageCount, drumPart, drumLevel)
            Catch ex As Exception
            End Try

            ' Both alert calls get the adjusted page count, since pageCount was changed above for
            ' the one device name.
            Alertas = GetDeviceAlerts(host, community, deviceAddress)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, deviceAddress, printerStatus, _deviceName, _deviceSerial, pageCount)

            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped and only a trace entry is written.
                WriteXMLData(host, community, deviceAddress, manufacturer, description, printerStatus, readDate)

                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, description, printerStatus, serialNumber, model, deviceState, decodedValue1, decodedValue2, host, location, extraInfo1, extraInfo2)

            Catch ex As Exception

                ' Here the failure is only traced with its message. Unlike the other two methods,
                ' nothing is added to _errorLog and GravaLogError is not called.
                _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82544904) & ex.Message)

            End Try

        Catch snmpE As SnmpException

            ' An SNMP failure anywhere in the outer body ends this reading with a single trace
            ' entry, without the host and without calling GravaLogError.
            _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82545386) & snmpE.Message)

        End Try

    End Sub

#End Region
End Class
