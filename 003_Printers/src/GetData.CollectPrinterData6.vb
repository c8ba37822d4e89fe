' Collects counters and supply readings from one networked printer and records them through shared
' members of GetData. Each of the three methods reads a status, the model and a total count over
' SNMP through QueryValueText and QueryValueInt. It then clears and refills the shared
' _reportLines and _detailLines lists and stores toner and drum levels through SaveSupplyLevel.
' Next it refreshes Alertas and Eventos and ends with WriteXMLData followed by
' SaveInventoryReport. CollectPrinterData6 also downloads three pages from the device over HTTP
' and parses extra counters from them with RegexPantum, while CollectPrinterDataSimple and
' CollectPrinterDataLegacy use the same query keys and differ only in their trace source and
' sourceName strings.
Imports TorneRo.Resources.Library
Imports System.IO
Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData
#Region "XeroxConnections"
    ''' <summary>
    ''' Merges SNMP values with counters read from three HTTP pages served at ipAddress, derives an
    ''' adjusted and a combined count, and writes eleven report lines plus one toner and one drum
    ''' detail line. The outer Try catches only SnmpException, so an SNMP failure in the first
    ''' queries ends the method with both lists already cleared and nothing saved. Any other
    ''' exception that escapes the inner handlers, for example from GetDeviceAlerts, reaches the
    ''' caller.
    ''' </summary>
    Private Sub CollectPrinterData6(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal isManual As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82339181))
            Dim modelName As String
            Dim firstItem As String
            Dim reportDate As String
            Dim statusText As String
            Dim totalCount As Integer
            Dim thirdItem As String
            Dim sourceName As String
            Dim reportType As String
            Dim adjustedCount As Integer
            Dim counter1 As Integer
            Dim counter2 As Integer
            Dim counter3 As Integer
            Dim counter4 As Integer
            Dim counter5 As Integer
            Dim counter6 As Integer
            Dim counter7 As Integer
            Dim secondCounter As Integer
            Dim firstResponseText As String
            Dim firstResponse As HttpWebResponse
            Dim secondResponseText As String
            Dim secondResponse As HttpWebResponse
            Dim thirdResponseText As String
            Dim thirdResponse As HttpWebResponse
            Dim tonerStatus As Integer
            Dim drumStatus As Integer
            Dim timeStamp As String
            Dim combinedCount As Integer
            Dim thirdCounterA As Integer
            Dim thirdCounterB As Integer
            Dim firstRequest As HttpWebRequest
            Dim firstReader As StreamReader
            Dim firstParts As String()
            Dim secondRequest As HttpWebRequest
            Dim secondReader As StreamReader
            Dim secondParts As String()
            Dim secondItem As String
            Dim thirdRequest As HttpWebRequest
            Dim thirdReader As StreamReader
            Dim thirdParts As String()
            Dim tonerDescription As String
            Dim tonerExtra As String
            Dim tonerName As String
            Dim tonerColor As String
            Dim drumDescription As String
            Dim drumExtra As String
            Dim drumName As String
            Dim drumColor As String
            ' alertFlag and alertCategory go unchanged to SaveInventoryReport; the category string
            ' here differs from the one the other two methods use.
            Dim alertFlag As String = ResourceStrings.GetString(82439336)
            Dim alertCategory As String = ResourceStrings.GetString(82437233)
            ' Both values come from separate DateTime.Now calls with different format strings;
            ' reportDate goes into every list line and SaveInventoryReport, timeStamp only into
            ' SaveSupplyLevel.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The lists are cleared before any query, so lines from a previous device are gone
            ' even if this call fails right after.
            _reportLines.Clear()
            _detailLines.Clear()
            ' sourceName reuses the same resource string as the trace source of this method.
            sourceName = ResourceStrings.GetString(82428340)
            reportType = ResourceStrings.GetString(82545117)
            Dim commentText As String = String.Empty
            ' statusCode is passed to SaveInventoryReport exactly as the SNMP query returned it.
            Dim statusCode As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusText = String.Empty
            ' Maps the raw status reply to one of five texts; a reply that matches none of the
            ' five cases leaves statusText empty.
            Select Case QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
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
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545096))
            ' These three fields and commentText stay empty and are passed as they are to
            ' SaveInventoryReport.
            Dim extraField1 As String = String.Empty
            Dim extraField2 As String = String.Empty
            Dim extraField3 As String = String.Empty
            ' This SNMP total is only a first value: a matching item on the first page can replace
            ' it, and it is read again further down if it ends up 0.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            ' Every counter starts at 0, so a page that fails or has no matching item puts 0 into
            ' the report lines.
            counter1 = 0
            counter2 = 0
            counter3 = 0
            counter4 = 0
            counter5 = 0
            counter6 = 0
            counter7 = 0
            secondCounter = 0
            combinedCount = 0
            thirdCounterA = 0
            thirdCounterB = 0
            adjustedCount = 0
            Try
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545347))

                ' Each URL is a shared prefix, then ipAddress, then a page-specific suffix; all
                ' three requests use the same method string.
                firstRequest = DirectCast(Net.WebRequest.Create(ResourceStrings.GetString(82381403) + ipAddress + _
                 ResourceStrings.GetString(82545327)), HttpWebRequest)

                firstRequest.Method = ResourceStrings.GetString(82545281)
                firstResponseText = String.Empty

                ' GetResponse throws a WebException on a connection failure or an HTTP error
                ' status; the Catch below logs it and leaves the counters at their current values.
                firstResponse = DirectCast(firstRequest.GetResponse(), HttpWebResponse)
                ' The Using blocks dispose the reader and the response even when ReadToEnd throws.
                Using firstResponse
                    firstReader = New StreamReader(firstResponse.GetResponseStream())
                    Using firstReader
                        firstResponseText = firstReader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82428340), firstResponseText)
                    End Using
                End Using

                ' The body is split on Chr(59) and every piece is tested against eight keys with
                ' independent Ifs. A piece containing two keys sets both counters to the same
                ' parsed value, and when two pieces contain the same key the later piece wins.
                firstParts = firstResponseText.Split(New Char() {Chr(59)})
                For Each firstItem In firstParts
                    ' Each piece is traced here, while the second and third pages only trace the
                    ' whole body.
                    _logger.TraceLog(ResourceStrings.GetString(82428340), firstItem)
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545258)) Then
                        totalCount = RegexPantum(firstItem)
                    End If

                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545238)) Then
                        counter1 = RegexPantum(firstItem)
                    End If

                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545204)) Then
                        counter2 = RegexPantum(firstItem)
                    End If
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545183)) Then
                        counter3 = RegexPantum(firstItem)
                    End If
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545158)) Then
                        counter4 = RegexPantum(firstItem)
                    End If
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545634)) Then
                        counter5 = RegexPantum(firstItem)
                    End If
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545613)) Then
                        counter6 = RegexPantum(firstItem)
                    End If
                    If firstItem.ToString().Contains(ResourceStrings.GetString(82545588)) Then
                        counter7 = RegexPantum(firstItem)
                    End If
                Next
            Catch firstEx As Exception
                ' Failures from RegexPantum partway through the loop also land here; counters set
                ' from earlier pieces keep their values.
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545552) + firstEx.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545522))

                ' The second page only supplies secondCounter, which is subtracted from the total
                ' further down.
                secondRequest = DirectCast(Net.WebRequest.Create(ResourceStrings.GetString(82381403) + ipAddress + ResourceStrings.GetString(82545503)), HttpWebRequest)
                secondRequest.Method = ResourceStrings.GetString(82545281)
                secondResponseText = String.Empty
                secondResponse = DirectCast(secondRequest.GetResponse(), HttpWebResponse)

                Using secondResponse
                    secondReader = New StreamReader(secondResponse.GetResponseStream())
                    Using secondReader
                        secondResponseText = secondReader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82428340), secondResponseText)
                    End Using
                End Using

                ' With several matching pieces, the last one sets secondCounter.
                secondParts = secondResponseText.Split(New Char() {Chr(59)})
                For Each secondItem In secondParts
                    If secondItem.ToString().Contains(ResourceStrings.GetString(82545470)) Then
                        secondCounter = RegexPantum(secondItem)
                    End If
                Next
            Catch secondEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545552) + secondEx.Message)
            End Try


            Try
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545435))
                ' The third page supplies thirdCounterA and thirdCounterB, which are summed into
                ' combinedCount.
                thirdRequest = DirectCast(Net.WebRequest.Create(ResourceStrings.GetString(82381403) + ipAddress + ResourceStrings.GetString(82545412)), HttpWebRequest)
                thirdRequest.Method = ResourceStrings.GetString(82545281)
                thirdResponseText = String.Empty
                thirdResponse = DirectCast(thirdRequest.GetResponse(), HttpWebResponse)
                Using thirdResponse
                    thirdReader = New StreamReader(thirdResponse.GetResponseStream())
                    Using thirdReader
                        thirdResponseText = thirdReader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82428340), thirdResponseText)
                    End Using
                End Using
                ' Four keys are tested, but only the second and fourth set variables.
                thirdParts = thirdResponseText.Split(New Char() {Chr(59)})
                For Each thirdItem In thirdParts
                    If thirdItem.ToString().Contains(ResourceStrings.GetString(82545895)) Then
                        RegexPantum(thirdItem)
                    End If

                    If thirdItem.ToString().Contains(ResourceStrings.GetString(82545858)) Then
                        thirdCounterA = RegexPantum(thirdItem)
                    End If

                    If thirdItem.ToString().Contains(ResourceStrings.GetString(82545825)) Then
                        RegexPantum(thirdItem)
                    End If

                    If thirdItem.ToString().Contains(ResourceStrings.GetString(82545800)) Then
                        thirdCounterB = RegexPantum(thirdItem)
                    End If
                Next
            Catch thirdEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545552) + thirdEx.Message)
            End Try

            ' Fallback when neither the first SNMP read nor the first page gave a non-zero total;
            ' the same key is queried once more, and a second 0 stays 0.
            If totalCount.Equals(0) Then
                totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            End If

            ' Example: totalCount 12000 and secondCounter 3000 give adjustedCount 9000;
            ' thirdCounterB 250 and thirdCounterA 400 give combinedCount 650. If the second page
            ' failed, secondCounter is 0 and adjustedCount equals totalCount.
            adjustedCount = totalCount - secondCounter
            combinedCount = thirdCounterB + thirdCounterA

            ' For a device whose upper-cased name equals this resource string, adjustedCount
            ' becomes the plain total (12000 in the example) and the seven first-page counters are
            ' zeroed, so their report lines show 0. secondCounter and combinedCount are kept. The
            ' other two methods compare the name without upper-casing.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368035)) Then
                adjustedCount = totalCount
                totalCount = adjustedCount
                counter3 = 0
                counter1 = 0
                counter2 = 0
                counter5 = 0
                counter6 = 0
                counter4 = 0
                counter7 = 0
            End If

            '+++++++++++++Alerts++++++++++++++++++

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalCount)
            ' Each report line joins name, serial, reportDate and model with one separator string,
            ' then appends a per-value label string and the value. The eleven lines follow a fixed
            ' order that starts with the total and does not follow the counter numbering.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437538) & adjustedCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & combinedCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82379870) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82392937) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82395569) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82545779) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82395528) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82401323) & counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & counter1)

            '++++++++++++++Currentstatus+++++++++++++++++++++++++++

            Try
                ' Any exception in this block skips the toner detail line and its save without a
                ' trace entry.
                tonerDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545762))
                tonerExtra = String.Empty
                Dim tonerNote As String = String.Empty

                ' The supply name and colour come from _dh, not from the device.
                tonerName = _dh.Toner
                tonerStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545723))
                tonerColor = _dh.Color_Black
                ' Example: a reported -3 is stored as 1, while 0 or 80 pass through unchanged.
                If tonerStatus.Equals(-3) Then tonerStatus = 1

                ' The detail line has eleven fields: name, serial, reportDate, model, totalCount,
                ' description, extra, note, supply name, status and colour. Extra and note are
                ' empty here, and the count field is totalCount, not adjustedCount.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & _
                               tonerExtra & ResourceStrings.GetString(82438990) & tonerNote & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerStatus & ResourceStrings.GetString(82438990) & tonerColor)
                ' If SaveSupplyLevel throws, the detail line above has already been added and
                ' stays in the list. The empty Catch lets the drum block run either way, and an
                ' error in the toner reads skips only the toner line.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, tonerName, tonerColor, tonerDescription, totalCount, tonerExtra, tonerStatus)
            Catch tonerEx As Exception
            End Try

            ' The drum block mirrors the toner block with its own query keys, and a failure here
            ' is likewise swallowed without a trace entry.
            Try
                drumDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545680))
                drumExtra = String.Empty
                Dim drumNote As String = String.Empty

                drumName = _dh.Drum_Photoconductor
                drumStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82546167))
                drumColor = _dh.Color_Black
                ' Same remapping as for toner: -3 becomes 1 and every other status is kept.
                If drumStatus.Equals(-3) Then drumStatus = 1
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & drumDescription & ResourceStrings.GetString(82438990) & _
                               drumExtra & ResourceStrings.GetString(82438990) & drumNote & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & drumStatus & ResourceStrings.GetString(82438990) & drumColor)

                ' SaveSupplyLevel gets timeStamp rather than reportDate and the total rather than
                ' adjustedCount.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, drumName, drumColor, drumDescription, totalCount, drumExtra, drumStatus)
            Catch drumEx As Exception
            End Try


            '+++++++++++++++++++++++++++++++++++++++++++

            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' The events query also receives totalCount, so a total read again after a 0 is what
            ' it sees; both alert calls sit outside any inner Try.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, totalCount)


            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only a
                ' trace line is written.
                WriteXMLData(ipAddress, community, snmpVersion, reportType, sourceName, modelName, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportType, sourceName, modelName, extraField1, statusCode, statusText, extraField2, extraField3, ipAddress, commentText, alertFlag, alertCategory)
            Catch fifthEx As Exception
                ' A failure in either WriteXMLData or SaveInventoryReport is logged with this
                ' prefix plus the exception message, and the method then returns normally.
                _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82544904) + fifthEx.Message)
            End Try
        Catch ex As SnmpException
            ' Lines already added before the SNMP failure stay in the lists, but no later save
            ' runs.
            _logger.TraceLog(ResourceStrings.GetString(82428340), ResourceStrings.GetString(82545999) + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads everything over SNMP only and writes a single report line holding the total, plus the
    ''' toner and drum detail lines. Error handling matches CollectPrinterData6: only SnmpException
    ''' is caught at the outer level.
    ''' </summary>
    Private Sub CollectPrinterDataSimple(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal isManual As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82339181))
            Dim statusText As String
            Dim modelName As String
            Dim totalCount As Integer
            Dim reportDate As String
            Dim sourceName As String
            Dim reportType As String
            Dim tonerStatus As Integer
            Dim drumStatus As Integer
            Dim timeStamp As String
            Dim tonerDescription As String
            Dim tonerExtra As String
            Dim tonerName As String
            Dim tonerColor As String
            Dim drumDescription As String
            Dim drumExtra As String
            Dim drumName As String
            Dim drumColor As String
            ' This alert category string is shared with CollectPrinterDataLegacy and differs from
            ' the one in CollectPrinterData6.
            Dim alertFlag As String = ResourceStrings.GetString(82439336)
            Dim alertCategory As String = ResourceStrings.GetString(82439333)
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' Here sourceName and the trace source are different strings, unlike in
            ' CollectPrinterDataLegacy.
            sourceName = ResourceStrings.GetString(82434450)
            reportType = ResourceStrings.GetString(82545117)
            Dim commentText As String = String.Empty
            ' The status code goes to SaveInventoryReport as the SNMP query returned it.
            Dim statusCode As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusText = String.Empty
            ' Same five-way mapping as in CollectPrinterData6; an unmatched reply leaves
            ' statusText empty.
            Select Case QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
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
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545096))
            Dim extraField1 As String = String.Empty
            Dim extraField2 As String = String.Empty
            Dim extraField3 As String = String.Empty
            ' There is no HTTP source here, so this SNMP read is the only total and is never read
            ' again on 0.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            ' String.Equals compares case-sensitively. Example: for a matching device name an SNMP
            ' total of 1500 becomes 1498, and any other name keeps 1500.
            If _deviceName.Equals(ResourceStrings.GetString(82368035)) Then
                totalCount = totalCount - 2
            End If
            ' The adjusted total also flows into both detail lines, SaveSupplyLevel and the
            ' events query below.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalCount)
            ' The toner keys here differ from those in CollectPrinterData6, and any exception in
            ' this block skips the toner line and its save silently.
            Try
                tonerDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545035))
                tonerExtra = String.Empty
                Dim tonerNote As String = String.Empty
                tonerName = _dh.Toner
                tonerStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545003))
                tonerColor = _dh.Color_Black
                ' A reported -3 is stored as 1; other values are kept.
                If tonerStatus.Equals(-3) Then tonerStatus = 1
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & _
                              tonerExtra & ResourceStrings.GetString(82438990) & tonerNote & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerStatus & ResourceStrings.GetString(82438990) & tonerColor)
                ' SaveSupplyLevel receives the possibly reduced total.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, tonerName, tonerColor, tonerDescription, totalCount, tonerExtra, tonerStatus)
            Catch tonerEx As Exception
            End Try

            ' Drum counterpart of the toner block, with its own keys; failures are swallowed the
            ' same way.
            Try
                drumDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544972))
                drumExtra = String.Empty
                Dim drumNote As String = String.Empty
                drumName = _dh.Drum_Photoconductor
                drumStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544938))
                drumColor = _dh.Color_Black
                ' A reported -3 is stored as 1; other values are kept.
                If drumStatus.Equals(-3) Then drumStatus = 1
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & drumDescription & ResourceStrings.GetString(82438990) & _
                              drumExtra & ResourceStrings.GetString(82438990) & drumNote & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & drumStatus & ResourceStrings.GetString(82438990) & drumColor)
                ' Receives timeStamp and the same total as the detail line above.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, drumName, drumColor, drumDescription, totalCount, drumExtra, drumStatus)
            Catch drumEx As Exception
            End Try

            ' Both alert calls sit outside any inner Try, so an exception other than SnmpException
            ' from them reaches the caller.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, totalCount)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped.
                WriteXMLData(ipAddress, community, snmpVersion, reportType, sourceName, modelName, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportType, sourceName, modelName, extraField1, statusCode, statusText, extraField2, extraField3, ipAddress, commentText, alertFlag, alertCategory)
            Catch fifthEx As Exception
                ' The message uses the same prefix string as in the other two methods.
                _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82544904) + fifthEx.Message)
            End Try
        Catch ex As SnmpException
            ' This error prefix is shared with CollectPrinterDataLegacy and differs from the one
            ' in CollectPrinterData6.
            _logger.TraceLog(ResourceStrings.GetString(82430627), ResourceStrings.GetString(82545386) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same steps and query keys as CollectPrinterDataSimple. The only differences are the
    ''' strings used as trace source and sourceName, so a change to a query key in one of the two
    ''' methods leaves the other unchanged.
    ''' </summary>
    Private Sub CollectPrinterDataLegacy(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal isManual As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82434432), ResourceStrings.GetString(82339181))
            Dim statusText As String
            Dim modelName As String
            Dim totalCount As Integer
            Dim reportDate As String
            Dim sourceName As String
            Dim reportType As String
            Dim tonerStatus As Integer
            Dim drumStatus As Integer
            Dim timeStamp As String
            Dim tonerDescription As String
            Dim tonerExtra As String
            Dim tonerName As String
            Dim tonerColor As String
            Dim drumDescription As String
            Dim drumExtra As String
            Dim drumName As String
            Dim drumColor As String
            Dim alertFlag As String = ResourceStrings.GetString(82439336)
            ' Same alert flag and category strings as in CollectPrinterDataSimple.
            Dim alertCategory As String = ResourceStrings.GetString(82439333)
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' sourceName and the trace source are the same string in this method.
            sourceName = ResourceStrings.GetString(82434432)
            reportType = ResourceStrings.GetString(82545117)
            Dim commentText As String = String.Empty
            ' The status code goes to SaveInventoryReport as the SNMP query returned it.
            Dim statusCode As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusText = String.Empty
            ' Same five-way mapping as in the other methods; an unmatched reply leaves statusText
            ' empty.
            Select Case QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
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
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545096))
            Dim extraField1 As String = String.Empty
            Dim extraField2 As String = String.Empty
            Dim extraField3 As String = String.Empty
            ' The only source of the total; a 0 reply is kept as 0.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            ' Case-sensitive name match: a total of 1500 becomes 1498 for that device, and other
            ' devices keep the value read.
            If _deviceName.Equals(ResourceStrings.GetString(82368035)) Then
                totalCount = totalCount - 2
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalCount)
            ' Toner block with the same keys as CollectPrinterDataSimple; any exception skips the
            ' toner line and its save without a trace entry.
            Try
                tonerDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545035))
                tonerExtra = String.Empty
                Dim tonerNote As String = String.Empty
                tonerName = _dh.Toner
                tonerStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545003))
                tonerColor = _dh.Color_Black
                ' A reported -3 is stored as 1; other values are kept.
                If tonerStatus.Equals(-3) Then tonerStatus = 1
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & _
                              tonerExtra & ResourceStrings.GetString(82438990) & tonerNote & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerStatus & ResourceStrings.GetString(82438990) & tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, tonerName, tonerColor, tonerDescription, totalCount, tonerExtra, tonerStatus)
            Catch tonerEx As Exception
            End Try

            ' Drum block; a failure here does not stop the alert, XML and inventory steps below.
            Try
                drumDescription = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544972))
                drumExtra = String.Empty
                Dim drumNote As String = String.Empty
                drumName = _dh.Drum_Photoconductor
                drumStatus = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544938))
                drumColor = _dh.Color_Black
                ' A reported -3 is stored as 1; other values are kept.
                If drumStatus.Equals(-3) Then drumStatus = 1
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & drumDescription & ResourceStrings.GetString(82438990) & _
                              drumExtra & ResourceStrings.GetString(82438990) & drumNote & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & drumStatus & ResourceStrings.GetString(82438990) & drumColor)
                ' Receives timeStamp and the possibly reduced total.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sourceName, reportType, modelName, drumName, drumColor, drumDescription, totalCount, drumExtra, drumStatus)
            Catch drumEx As Exception
            End Try

            ' Both alert calls sit outside any inner Try, so an exception other than SnmpException
            ' from them reaches the caller.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' The events query receives the same possibly reduced total as the report and detail
            ' lines.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, totalCount)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped.
                WriteXMLData(ipAddress, community, snmpVersion, reportType, sourceName, modelName, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportType, sourceName, modelName, extraField1, statusCode, statusText, extraField2, extraField3, ipAddress, commentText, alertFlag, alertCategory)
            Catch fifthEx As Exception
                ' A failure in WriteXMLData or SaveInventoryReport is logged here with the same
                ' prefix as in the other methods.
                _logger.TraceLog(ResourceStrings.GetString(82434432), ResourceStrings.GetString(82544904) + fifthEx.Message)
            End Try
        Catch ex As SnmpException
            ' Lines added before the SNMP failure remain in the lists, but nothing after the
            ' failing query is saved.
            _logger.TraceLog(ResourceStrings.GetString(82434432), ResourceStrings.GetString(82545386) + ex.Message)
        End Try
    End Sub

#End Region

End Class
