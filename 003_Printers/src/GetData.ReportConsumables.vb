' Gathers printer data from one device and turns it into report lines, stored supply levels, an
' XML write, an inventory record, and alert and event lists. Three private variants share one
' flow: stamp the time, clear the shared buffers, read the model and counters, format lines into
' _reportLines, record each supply, then call WriteXMLData and SaveInventoryReport, and finally
' fill Alertas and Eventos. Two variants read everything over SNMP through QueryValueText,
' QueryValueInt and ReadSnmpSampleRounded. The ink variant also reads its page count from an HTTP
' response. _deviceName, _deviceSerial, _dh, _errorLog and _deviceEvents are read here but never
' assigned, so the caller must prepare them before any of these methods runs.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "GetData"

    ''' <summary>
    ''' Reports a device with six counters and four supply samples. Only SnmpException is caught at
    ''' this level, so any other exception from the queries or the line building reaches the caller.
    ''' Report lines added before a failure stay in _reportLines.
    ''' </summary>
    Private Sub ReportConsumables(ByVal IP As String, CommunityString As String, TrapsCommunityString As String)
        Try
            Dim model As String
            Dim totalCount As Integer
            Dim currentDateTime, brand, realTimeResolution, status As String
            ' deviceFlag and deviceOption are only passed through to SaveInventoryReport.
            ' ReportSupplyCounts uses the same keys, and ReportInkLevels uses a different key for
            ' the flag.
            Dim deviceFlag As String = ResourceStrings.GetString(82439336)
            Dim deviceOption As String = ResourceStrings.GetString(82439333)
            ' The two timestamps come from separate Date.Now calls with different formats, so they
            ' can differ slightly. currentDateTime goes into the report lines, the XML and the
            ' inventory record, while realTimeResolution goes only to the supply samples.
            currentDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            realTimeResolution = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is a shared class field. Clearing it first means each call holds lines
            ' for this device only, with none left from a previous device.
            _reportLines.Clear()
            brand = ResourceStrings.GetString(82384311)
            ' Each query below is a separate round trip to the device. The first SNMP failure
            ' throws SnmpException and jumps to the outer Catch, so no later line, sample, save or
            ' alert step runs for this device.
            model = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387172))
            totalCount = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387072))
            ' counter1 reads the same key as totalCount, so it is a second read of that value.
            Dim counter1 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387072))
            Dim counter2 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82390956))
            Dim counter3 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82390876))
            Dim counter4 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82386978))
            Dim counter5 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387216))
            ' status is a fixed resource string, not a value read from the device. The same key is
            ' passed directly as an argument to every ReadSnmpSampleRounded call.
            status = ResourceStrings.GetString(82390056)
            ' Every report line shares one prefix: name, serial, timestamp and model joined by the
            ' same separator string. A per-line label string and the counter value follow. For
            ' example, with totalCount 1520, the line ends with the first label followed by 1520.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & counter5)
            ' Four supply samples are taken in a fixed order. Each gets three resource keys plus a
            ' supply type and a color from _dh, and totalCount is passed in two argument
            ' positions. In ReportInkLevels, each of the same key triplets is read as description,
            ' maximum and current value.
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The XML write and the device update share one Try. If WriteXMLData throws,
            ' SaveInventoryReport is skipped and the failure is logged, and the method still goes on to
            ' collect alerts.
            Try
                ' WriteXMLData runs before SaveInventoryReport, so the inventory record is saved
                ' only after the XML write returns normally. The inventory record gets empty
                ' strings in the unused positions and the IP near the end.
                WriteXMLData(IP, CommunityString, TrapsCommunityString, status, brand, model, currentDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, currentDateTime, status, brand, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, IP, String.Empty, deviceFlag, deviceOption)
            Catch ex As Exception
                ' The failure block is framed by the same separator entry at its start and end,
                ' holds a timestamped header and a timestamped exception message, and is then
                ' handed to GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are reached whenever no SnmpException occurred earlier, even if
            ' the XML write or the save failed. Eventos also receives totalCount along with the
            ' model and identity.
            Alertas = GetDeviceAlerts(IP, CommunityString, TrapsCommunityString)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, CommunityString, TrapsCommunityString, model, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            ' The SNMP failure block records the IP and the exception message on separate
            ' timestamped entries between two separator entries, then calls GravaLogError. The
            ' method then returns without alerts or events for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A lighter variant of ReportConsumables. It has a different brand key, four counters instead
    ''' of five (the key used for counter2 there is never read here), and only the first two supply
    ''' samples, with the drum and fuser samples left out. Its error handling and closing steps are
    ''' the same.
    ''' </summary>
    Private Sub ReportSupplyCounts(ByVal IP As String, CommunityString As String, TrapsCommunityString As String)
        Try
            Dim model, currentDateTime As String
            Dim totalCount As Integer
            Dim brand, realTimeResolution, status As String
            Dim deviceFlag As String = ResourceStrings.GetString(82439336)
            Dim deviceOption As String = ResourceStrings.GetString(82439333)
            currentDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            realTimeResolution = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Clears the shared _reportLines so the five lines below describe only this device.
            ' _detailLines is left untouched by this variant.
            _reportLines.Clear()
            brand = ResourceStrings.GetString(82384275)
            model = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387172))
            totalCount = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387072))
            ' As in ReportConsumables, counter1 repeats the query key used for totalCount.
            Dim counter1 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387072))
            Dim counter2 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82390876))
            Dim counter3 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82386978))
            Dim counter4 As Integer = QueryValueInt(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387216))
            status = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & counter1)
            ' The label strings pair with different keys than in ReportConsumables. Here counter2
            ' (read with the key of counter3 there) gets the label of counter3 there, and the
            ' later lines shift the same way.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & counter4)
            ' Only the toner and waste toner samples are taken, with the same key triplets, types
            ' and colors as the first two samples in ReportConsumables.
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleRounded(IP, CommunityString, TrapsCommunityString, realTimeResolution, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, brand, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Try
                ' WriteXMLData and SaveInventoryReport share a Try, as in the other variants. A
                ' failure in either is logged here and does not stop the alert collection below.
                WriteXMLData(IP, CommunityString, TrapsCommunityString, status, brand, model, currentDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, currentDateTime, status, brand, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, IP, String.Empty, deviceFlag, deviceOption)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Runs after the inventory step whether it succeeded or not. Alertas comes from this
            ' class and Eventos from _deviceEvents, which receives totalCount.
            Alertas = GetDeviceAlerts(IP, CommunityString, TrapsCommunityString)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, CommunityString, TrapsCommunityString, model, _deviceName, _deviceSerial, totalCount)
        Catch snmpEx As SnmpException
            ' Same framed SNMP failure block as in ReportConsumables, written with the IP and the
            ' message, then flushed through GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reports an ink device. The page count comes from an HTTP response rather than SNMP, and six
    ''' cartridge levels are computed from maximum and current values, each written as a detail line
    ''' and saved through SaveSupplyLevel. Each cartridge has its own Try that swallows every
    ''' exception, so a bad cartridge is simply missing from the output.
    ''' </summary>
    Private Sub ReportInkLevels(ByVal IP As String, CommunityString As String, TrapsCommunityString As String)
        Try
            Dim model As String
            Dim pageCount As Integer
            Dim realTimeResolution, brand As String
            Dim index As Integer
            Dim currentDateTime As String
            Dim messages() As String
            Dim estimatedCount As Integer
            Dim status, cyanDescription, cyanPartNumber, cyanColor, cyanType As String
            Dim cyanLevel As Integer
            Dim magentaDescription, magentaPartNumber, magentaColor, magentaType As String
            Dim magentaLevel As Integer
            Dim yellowDescription, yellowPartNumber, yellowColor, yellowType As String
            Dim yellowLevel As Integer
            Dim blackMb1Description, blackMb1PartNumber, blackMb1Color, blackMb1Type As String
            Dim blackMb1Level As Integer
            Dim blackMb2Description, blackMb2PartNumber, blackMb2Color, blackMb2Type As String
            Dim blackMb2Level As Integer
            Dim wasteDescription, wastePartNumber, wasteColor, wasteType As String
            Dim wasteLevel As Integer
            ' The flag key differs from the other two variants, while the option key is the same.
            Dim deviceFlag As String = ResourceStrings.GetString(82443000)
            Dim deviceOption As String = ResourceStrings.GetString(82439333)
            currentDateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            realTimeResolution = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' This variant is the only one of the three that fills _detailLines, so it also clears
            ' that buffer before adding one line per readable cartridge.
            _detailLines.Clear()
            brand = ResourceStrings.GetString(82394709)
            ' The model comes from a different key than in the other two variants. If this query
            ' throws SnmpException, the outer Catch handles it before any HTTP request is made.
            model = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82387537))
            ' Both counts start at 0, so if no response line matches below, the two report lines
            ' and Eventos carry 0.
            pageCount = 0
            estimatedCount = 0
            status = ResourceStrings.GetString(82390056)
            ' Builds a URL from the IP, issues Web_Request, then late-binds a method named by a
            ' resource string on the result, passing a carriage return. The result is cast to a
            ' string array, and a failed cast throws InvalidCastException, which the outer
            ' SnmpException handler does not catch.
            messages = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82387510), ResourceStrings.GetString(82387472)), ResourceStrings.GetString(82381822), CallType.Method, ControlChars.Cr), String())

            ' Every response line is traced with its index. A line matches when its lowercased
            ' text contains the marker string, so only a marker with no uppercase letters can
            ' match. Each later matching line overwrites the counts from an earlier one.
            For index = 0 To messages.Count - 1
                _logger.TraceLog(model, ResourceStrings.GetString(82387461) & index & ResourceStrings.GetString(82387955) & messages(index))
                If messages(index).ToLower.Contains(ResourceStrings.GetString(82387936)) Then
                    Try
                        ' The marker is removed from the lowercased line and the rest is trimmed
                        ' and converted. If the rest is not numeric, CInt throws, the empty Catch
                        ' keeps the previous pageCount and estimatedCount, and the loop continues.
                        pageCount = CInt(messages(index).ToLower.Replace(ResourceStrings.GetString(82387936), String.Empty).Trim)
                        ' Integer division isn't used: pageCount / 8 yields a Double before
                        ' halving and flooring. For example, 1000 gives 1000 / 8 = 125, times 0.5
                        ' = 62.5, floored to 62, and 7 gives 0.4375, floored to 0.
                        estimatedCount = CInt(Math.Floor(pageCount / 8 * 0.5))
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' The two summary lines use currentDateTime, while the detail lines below use
            ' realTimeResolution. The first line carries pageCount and the second carries
            ' estimatedCount under their own labels.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDateTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82387932) & estimatedCount)

            ' Each cartridge block is independent. A timeout, a non-numeric reply or a zero
            ' maximum throws inside the block, and the empty Catch skips only that cartridge's
            ' detail line and save. Because Catch ex As Exception also catches SnmpException, SNMP
            ' failures here never reach the outer handler or the error log.
            Try
                cyanDescription = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442369))
                ' Part number and serial are always empty for ink cartridges, but they still fill
                ' their positions in the detail line and the save call so the field layout stays
                ' fixed.
                cyanPartNumber = String.Empty
                cyanColor = _dh.Color_Cyan
                cyanType = _dh.Ink_Cartridge
                Dim cyanSerial As String = String.Empty
                ' These keys are the same triplet that ReportConsumables passes for its toner
                ' sample, read here as plain text and converted with CInt, which throws on text
                ' that isn't numeric.
                Dim cyanMax As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442339)))
                Dim cyanCurrent As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442309)))
                ' Integer / Integer gives a Double, and CInt rounds half to even. For example, 37
                ' of 80 gives 46.25, rounded to 46, and 1 of 8 gives 12.5, rounded to 12. A zero
                ' maximum gives infinity or NaN, CInt throws, and the cartridge is skipped.
                cyanLevel = CInt(cyanCurrent / cyanMax * 100)
                ' Each detail line has eleven fields with one separator: name, serial, sample
                ' time, model, pageCount, description, part number, serial, type, level, color.
                ' The detail line is added before the save, so a failing save still leaves the
                ' line in _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & cyanDescription & ResourceStrings.GetString(82438990) & cyanPartNumber & ResourceStrings.GetString(82438990) & cyanSerial & ResourceStrings.GetString(82438990) & cyanType & ResourceStrings.GetString(82438990) & cyanLevel & ResourceStrings.GetString(82438990) & cyanColor)
                ' The SaveSupplyLevel argument order differs from the detail line: the status key
                ' comes after the brand, type and color come before the description, and pageCount
                ' sits between description and part number.
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, cyanType, cyanColor, cyanDescription, pageCount, cyanPartNumber, cyanLevel)
            Catch ex As Exception
            End Try

            Try
                ' Same steps as the cyan block, using the key triplet of the second sample in
                ' ReportConsumables and the magenta color.
                magentaDescription = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442279))
                magentaPartNumber = String.Empty
                magentaColor = _dh.Color_Magenta
                magentaType = _dh.Ink_Cartridge
                Dim magentaSerial As String = String.Empty
                Dim magentaMax As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442745)))
                Dim magentaCurrent As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442715)))
                magentaLevel = CInt(magentaCurrent / magentaMax * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & magentaDescription & ResourceStrings.GetString(82438990) & magentaPartNumber & ResourceStrings.GetString(82438990) & magentaSerial & ResourceStrings.GetString(82438990) & magentaType & ResourceStrings.GetString(82438990) & magentaLevel & ResourceStrings.GetString(82438990) & magentaColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, magentaType, magentaColor, magentaDescription, pageCount, magentaPartNumber, magentaLevel)
            Catch ex As Exception
            End Try

            Try
                ' The yellow block reads the triplet that ReportConsumables uses for its drum
                ' sample.
                yellowDescription = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82437954))
                yellowPartNumber = String.Empty
                yellowColor = _dh.Color_Yellow
                yellowType = _dh.Ink_Cartridge
                Dim yellowSerial As String = String.Empty
                Dim yellowMax As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82437924)))
                Dim yellowCurrent As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82437894)))
                yellowLevel = CInt(yellowCurrent / yellowMax * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & yellowDescription & ResourceStrings.GetString(82438990) & yellowPartNumber & ResourceStrings.GetString(82438990) & yellowSerial & ResourceStrings.GetString(82438990) & yellowType & ResourceStrings.GetString(82438990) & yellowLevel & ResourceStrings.GetString(82438990) & yellowColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, yellowType, yellowColor, yellowDescription, pageCount, yellowPartNumber, yellowLevel)
            Catch ex As Exception
            End Try

            Try
                ' The first black block reads the triplet that ReportConsumables uses for its
                ' fuser sample, with its own color value Color_Black_MB1.
                blackMb1Description = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442932))
                blackMb1PartNumber = String.Empty
                blackMb1Color = _dh.Color_Black_MB1
                blackMb1Type = _dh.Ink_Cartridge
                Dim blackMb1Serial As String = String.Empty
                Dim blackMb1Max As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442902)))
                Dim blackMb1Current As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442856)))
                blackMb1Level = CInt(blackMb1Current / blackMb1Max * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & blackMb1Description & ResourceStrings.GetString(82438990) & blackMb1PartNumber & ResourceStrings.GetString(82438990) & blackMb1Serial & ResourceStrings.GetString(82438990) & blackMb1Type & ResourceStrings.GetString(82438990) & blackMb1Level & ResourceStrings.GetString(82438990) & blackMb1Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, blackMb1Type, blackMb1Color, blackMb1Description, pageCount, blackMb1PartNumber, blackMb1Level)
            Catch ex As Exception
            End Try

            Try
                ' The second black block and the waste block use key triplets that appear in
                ' neither of the other variants.
                blackMb2Description = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442826))
                blackMb2PartNumber = String.Empty
                blackMb2Color = _dh.Color_Black_MB2
                blackMb2Type = _dh.Ink_Cartridge
                Dim blackMb2Serial As String = String.Empty
                Dim blackMb2Max As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82442754)))
                Dim blackMb2Current As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82443236)))
                blackMb2Level = CInt(blackMb2Current / blackMb2Max * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & blackMb2Description & ResourceStrings.GetString(82438990) & blackMb2PartNumber & ResourceStrings.GetString(82438990) & blackMb2Serial & ResourceStrings.GetString(82438990) & blackMb2Type & ResourceStrings.GetString(82438990) & blackMb2Level & ResourceStrings.GetString(82438990) & blackMb2Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, blackMb2Type, blackMb2Color, blackMb2Description, pageCount, blackMb2PartNumber, blackMb2Level)
            Catch ex As Exception
            End Try

            Try
                wasteDescription = QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82443058))
                wastePartNumber = String.Empty
                ' The waste block differs only in its values: color is Color_Na and type is
                ' Waste_Ink instead of an ink cartridge. Level is still current over maximum times
                ' 100, rounded the same way.
                wasteColor = _dh.Color_Na
                wasteType = _dh.Waste_Ink
                Dim wasteSerial As String = String.Empty
                Dim wasteMax As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82443498)))
                Dim wasteCurrent As Integer = CInt(QueryValueText(IP, CommunityString, TrapsCommunityString, ResourceStrings.GetString(82443468)))
                wasteLevel = CInt(wasteCurrent / wasteMax * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & realTimeResolution & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & wasteDescription & ResourceStrings.GetString(82438990) & wastePartNumber & ResourceStrings.GetString(82438990) & wasteSerial & ResourceStrings.GetString(82438990) & wasteType & ResourceStrings.GetString(82438990) & wasteLevel & ResourceStrings.GetString(82438990) & wasteColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, realTimeResolution, brand, ResourceStrings.GetString(82390056), model, wasteType, wasteColor, wasteDescription, pageCount, wastePartNumber, wasteLevel)
            Catch ex As Exception
            End Try

            Try
                ' These run after all six cartridge blocks, whatever their outcome, and get
                ' currentDateTime rather than the sample time.
                WriteXMLData(IP, CommunityString, TrapsCommunityString, status, brand, model, currentDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, currentDateTime, status, brand, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, IP, String.Empty, deviceFlag, deviceOption)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Eventos receives pageCount from the web response, which is 0 when no response line
            ' matched or parsed.
            Alertas = GetDeviceAlerts(IP, CommunityString, TrapsCommunityString)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, CommunityString, TrapsCommunityString, model, _deviceName, _deviceSerial, pageCount)
        Catch snmpEx As SnmpException
            ' Catches only SnmpException raised outside the cartridge blocks: the model query or
            ' an exception from the alert calls. It writes the same framed block with the IP and
            ' the message as the other variants.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
