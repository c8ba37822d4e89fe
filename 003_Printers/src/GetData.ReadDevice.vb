' Polls one network printer over SNMP and turns the replies into summary rows, per-supply detail
' rows, saved supply levels, alert data and an inventory record. ReadDevice first fetches seven
' identity and status values in one GET. It then calls QueryValueText and QueryValueInt for the
' counters and for each of ten consumables, and wraps each consumable in its own Try so one
' failing item does not stop the rest. It clears and refills the shared _reportLines and
' _detailLines lists and uses the _deviceName and _deviceSerial fields as the leading columns of
' every row, so those fields must be set before the call. SNMP failures are written to _errorLog
' as a framed block and then handed to GravaLogError.
Partial Public Class GetData


#Region " Get Values for Network devices "


    '//Get Values and add to ArrayList Object
    Private Sub ReadDevice(ByVal deviceIp As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        ' The outer Try catches only SnmpSharpNet.SnmpException. Any other exception raised
        ' outside the inner Try blocks leaves this method unhandled, for example one from reading
        ' a VbList index or from the alert calls.
        Try
            ' Every trace entry in this method uses the same resource prefix joined to the device
            ' address as its first argument, so all entries for one printer share that key.
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339181))
            Dim serialText, dateText As String
            Dim totalCount As Integer
            Dim hostName, extraInfo As String
            Dim response As Object
            Dim timeStamp As String
            Dim request As SnmpSharpNet.Pdu
            Dim copiedCount As Integer
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As SnmpSharpNet.AgentParameters

            ' Each consumable gets its own Serial, Name, Level and Color locals, plus Info and
            ' Note locals declared further down; Level holds a whole-number percentage.
            Dim blackTonerSerial As String
            Dim blackTonerName As String
            Dim blackTonerLevel As Integer
            Dim blackTonerColor As String

            Dim cyanTonerSerial As String
            Dim cyanTonerName As String
            Dim cyanTonerLevel As Integer
            Dim cyanTonerColor As String

            Dim magentaTonerSerial As String
            Dim magentaTonerName As String
            Dim magentaTonerLevel As Integer
            Dim magentaTonerColor As String

            Dim yellowTonerSerial As String
            Dim yellowTonerName As String
            Dim yellowTonerLevel As Integer
            Dim yellowTonerColor As String

            Dim blackDrumSerial As String
            Dim blackDrumName As String
            Dim blackDrumLevel As Integer
            Dim blackDrumColor As String

            Dim cyanDrumSerial As String
            Dim cyanDrumName As String
            Dim cyanDrumLevel As Integer
            Dim cyanDrumColor As String

            Dim magentaDrumSerial As String
            Dim magentaDrumName As String
            Dim magentaDrumLevel As Integer
            Dim magentaDrumColor As String

            Dim yellowDrumSerial As String
            Dim yellowDrumName As String
            Dim yellowDrumLevel As Integer
            Dim yellowDrumColor As String

            Dim beltSerial As String
            Dim beltName As String
            Dim beltLevel As Integer
            Dim beltColor As String

            Dim fuserSerial As String
            Dim fuserName As String
            Dim fuserLevel As Integer
            Dim fuserColor As String
            Dim printerName As String
            Dim printerInfo As String
            Dim infoValue As String
            Dim firstHexText As String
            Dim secondHexText As String

            Dim printedCount As Integer
            Dim blackTonerInfo As String
            Dim blackTonerNote As String
            Dim cyanTonerInfo As String
            Dim cyanTonerNote As String
            Dim magentaTonerInfo As String
            Dim magentaTonerNote As String
            Dim yellowTonerInfo As String
            Dim yellowTonerNote As String
            Dim blackDrumInfo As String
            Dim blackDrumNote As String
            Dim cyanDrumInfo As String
            Dim cyanDrumNote As String
            Dim magentaDrumInfo As String
            Dim magentaDrumNote As String
            Dim yellowDrumInfo As String
            Dim yellowDrumNote As String
            Dim beltInfo As String
            Dim beltNote As String
            Dim fuserInfo As String
            Dim fuserNote As String


            ' The community string is the only credential placed on agentParams; the plain
            ' community and versionName are passed again to every QueryValue call and to both
            ' alert methods.
            Dim communityString As New SnmpSharpNet.OctetString(community)

            ' AgentParameters starts with only the community. Its Version is set in the Select
            ' below, which must stay ahead of the Request call so the GET goes out with the chosen
            ' version.
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            ' Latitude and longitude are fixed resource values, not device readings. They are
            ' passed only to SaveInventoryReport.
            Dim latitude As String = ResourceStrings.GetString(82443000)
            Dim longitude As String = ResourceStrings.GetString(82437233)

            ' Now is read twice, so dateText and timeStamp can fall on different ticks. dateText
            ' goes into the report lines and SaveInventoryReport; timeStamp goes into SaveSupplyLevel.
            dateText = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared fields. Clearing them here means they hold only this device's
            ' rows afterwards, and rows from the previous device are gone even if this call fails
            ' at the first request.
            Me._reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so case and surrounding
            ' spaces do not matter. The packet object created in each branch is replaced by the
            ' return value of target.Request, so the branch matters mainly for
            ' agentParams.Version.
            Select Case versionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim address As New SnmpSharpNet.IpAddress(deviceIp)
            ' Port 161 is the standard SNMP agent port; the target waits 2000 milliseconds per
            ' attempt and retries once.
            Dim target As New SnmpSharpNet.UdpTarget(address, 161, 2000, 1)

            ' One GET carries seven variable bindings, and the reply's VbList is read by index 0
            ' to 6 below. Those indexes follow the order of these Add calls, so inserting or
            ' reordering one shifts every later read.
            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82339158))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))

            ' The Finally closes the UDP target whether Request returns or throws. If the failure
            ' is an SnmpException, the outer Catch logs it and nothing below runs for this device.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' This trace runs only after Request has returned without throwing, so its presence in
            ' the log shows the device answered the batched GET.
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339106))

            ' response is typed As Object, so .Pdu and VbList are resolved by late binding at run
            ' time.
            hostName = response.Pdu.VbList(0).Value.ToString

            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, hostName)

            ' extraInfo is a fixed resource value rather than a device reading, yet it is passed
            ' to SaveSupplyLevel, WriteXMLData and SaveInventoryReport like the device values.
            extraInfo = ResourceStrings.GetString(82335435)

            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, extraInfo)

            ' Bindings 1 and 2 are taken as plain text and used only for tracing and for
            ' SaveInventoryReport.
            printerName = response.Pdu.VbList(1).Value.ToString

            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, printerName)

            printerInfo = response.Pdu.VbList(2).Value.ToString

            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, printerInfo)

            statusText = String.Empty
            ' The status value is compared as text against five resource strings. A value matching
            ' none leaves statusText empty, and that empty string is what gets logged and saved.
            statusCode = response.Pdu.VbList(3).Value.ToString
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


            ' The mapped text is logged rather than the raw code, so an unmatched code shows up as
            ' an empty trace entry.
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, statusText)

            ' serialText, taken from binding 4, becomes the fourth column of every summary and
            ' detail row and is passed to each save call and to the event query.
            serialText = response.Pdu.VbList(4).Value.ToString

            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, serialText)

            ' infoValue comes from a separate query rather than from the batched GET, and it is
            ' used only in the trace and in SaveInventoryReport.
            infoValue = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, infoValue)

            ' Bindings 5 and 6 are read as text, a fixed resource substring is removed from them,
            ' and the remainder goes to HexToString. Both results are kept only for
            ' SaveInventoryReport.
            firstHexText = HexToString(response.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, firstHexText)
            secondHexText = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, secondHexText)

            '//GET PAGE COUNT
            _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339559))

            ' Each counter is fetched by its own QueryValueInt call after the batched GET has
            ' finished.
            printedCount = QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82338528))
            copiedCount = QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82338483))

            ' totalCount is the sum of the two counters; for example, 1200 printed plus 300 copied
            ' gives 1500. scanCount is read afterwards and is not added in.
            totalCount = copiedCount + printedCount

            ' scanCount appears only in the fourth summary row and is not passed to any save call.
            Dim scanCount As Integer = QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82339739))

            ' The four summary rows share the same leading columns (device name, device serial,
            ' date text, serial text) joined by one separator resource. They differ only in the
            ' label resource and the count appended, in the order total, printed, copied, then
            ' scanned.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82443894) + CStr(printedCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82443870) + CStr(copiedCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82437485) + CStr(scanCount))

            ' Each of the ten consumable blocks follows one pattern. It resets its locals, reads a
            ' serial with QueryValueText, computes a percentage from two QueryValueInt results,
            ' then adds a detail row and calls SaveSupplyLevel. If any step throws, the Catch logs
            ' a block-specific message and execution moves on to the next block.
            Try
                '//BLACK TONER
                blackTonerSerial = String.Empty
                ' Info and Note are reset here and never filled later in the block, so they stay
                ' empty in both the detail row and the save.
                blackTonerInfo = String.Empty
                blackTonerNote = String.Empty
                blackTonerName = String.Empty
                blackTonerLevel = 0
                blackTonerColor = String.Empty

                ' The name and colour labels come from properties of _dh rather than from the
                ' printer.
                blackTonerName = _dh.Toner
                blackTonerSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82442369))
                ' The first query is divided by the second and scaled by 100; Integer / Integer
                ' yields a Double here, and CInt rounds half to even. For example, 3000 of 6000
                ' gives 0.5 * 100 = 50, and 1 of 8 gives 12.5, which becomes 12. If the second
                ' value is 0 the quotient is infinite or NaN, so CInt throws OverflowException and
                ' the Catch skips this item.
                blackTonerLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442309)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442339)) * 100)
                blackTonerColor = _dh.Color_Black
                blackTonerNote = String.Empty

                ' A detail row repeats the four leading columns, then adds totalCount, serial,
                ' info, note, name, level and colour, all joined by the same separator resource.
                ' Anything that reads _detailLines depends on this column order.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + blackTonerSerial + ResourceStrings.GetString(82438990) + blackTonerInfo + ResourceStrings.GetString(82438990) + blackTonerNote + ResourceStrings.GetString(82438990) + blackTonerName + ResourceStrings.GetString(82438990) + CStr(blackTonerLevel) + ResourceStrings.GetString(82438990) + blackTonerColor)
                ' The save runs after the detail row has been added, so if SaveSupplyLevel throws,
                ' the row stays in _detailLines while the Catch logs the failure.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, blackTonerName, blackTonerColor, blackTonerSerial, totalCount, blackTonerInfo, blackTonerLevel)

            Catch ex As Exception
                ' Each block's Catch puts its own resource message before ex.Message, so the trace
                ' shows which consumable failed.
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            Try
                '//CYAN TONER
                cyanTonerSerial = String.Empty
                cyanTonerInfo = String.Empty
                cyanTonerNote = String.Empty
                cyanTonerName = String.Empty
                cyanTonerLevel = 0
                cyanTonerColor = String.Empty

                ' The cyan block repeats the black toner pattern with its own query keys and the
                ' cyan colour label.
                cyanTonerName = _dh.Toner
                cyanTonerSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82442279))
                cyanTonerLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442715)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442745)) * 100)
                cyanTonerColor = _dh.Color_Cyan
                cyanTonerNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + cyanTonerSerial + ResourceStrings.GetString(82438990) + cyanTonerInfo + ResourceStrings.GetString(82438990) + cyanTonerNote + ResourceStrings.GetString(82438990) + cyanTonerName + ResourceStrings.GetString(82438990) + CStr(cyanTonerLevel) + ResourceStrings.GetString(82438990) + cyanTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, cyanTonerName, cyanTonerColor, cyanTonerSerial, copiedCount, cyanTonerInfo, cyanTonerLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339699) + ex.Message)
            End Try

            Try
                '//MAGENTA TONER
                magentaTonerSerial = String.Empty
                magentaTonerInfo = String.Empty
                magentaTonerNote = String.Empty
                magentaTonerName = String.Empty
                magentaTonerLevel = 0
                magentaTonerColor = String.Empty

                magentaTonerName = _dh.Toner
                magentaTonerSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82437954))
                magentaTonerLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82437894)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82437924)) * 100)
                magentaTonerColor = _dh.Color_Magenta
                magentaTonerNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + magentaTonerSerial + ResourceStrings.GetString(82438990) + magentaTonerInfo + ResourceStrings.GetString(82438990) + magentaTonerNote + ResourceStrings.GetString(82438990) + magentaTonerName + ResourceStrings.GetString(82438990) + CStr(magentaTonerLevel) + ResourceStrings.GetString(82438990) + magentaTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, magentaTonerName, magentaTonerColor, magentaTonerSerial, copiedCount, magentaTonerInfo, magentaTonerLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339667) + ex.Message)
            End Try

            Try
                '//YELLOW TONER
                yellowTonerSerial = String.Empty
                yellowTonerInfo = String.Empty
                yellowTonerNote = String.Empty
                yellowTonerName = String.Empty
                yellowTonerLevel = 0
                yellowTonerColor = String.Empty

                yellowTonerName = _dh.Toner
                yellowTonerSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82442932))
                yellowTonerLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442856)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442902)) * 100)
                yellowTonerColor = _dh.Color_Yellow
                yellowTonerNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + yellowTonerSerial + ResourceStrings.GetString(82438990) + yellowTonerInfo + ResourceStrings.GetString(82438990) + yellowTonerNote + ResourceStrings.GetString(82438990) + yellowTonerName + ResourceStrings.GetString(82438990) + CStr(yellowTonerLevel) + ResourceStrings.GetString(82438990) + yellowTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, yellowTonerName, yellowTonerColor, yellowTonerSerial, copiedCount, yellowTonerInfo, yellowTonerLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339636) + ex.Message)
            End Try

            Try
                '//BLACK DRUM
                blackDrumSerial = String.Empty
                blackDrumInfo = String.Empty
                blackDrumNote = String.Empty
                blackDrumName = String.Empty
                blackDrumLevel = 0
                blackDrumColor = String.Empty

                ' The drum blocks use the Drum_Photoconductor label as the name and reuse the
                ' toner colour labels, so name plus colour tell the eight toner and drum rows
                ' apart.
                blackDrumName = _dh.Drum_Photoconductor
                blackDrumSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82442826))
                blackDrumLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443236)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82442754)) * 100)
                blackDrumColor = _dh.Color_Black
                blackDrumNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + blackDrumSerial + ResourceStrings.GetString(82438990) + blackDrumInfo + ResourceStrings.GetString(82438990) + blackDrumNote + ResourceStrings.GetString(82438990) + blackDrumName + ResourceStrings.GetString(82438990) + CStr(blackDrumLevel) + ResourceStrings.GetString(82438990) + blackDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, blackDrumName, blackDrumColor, blackDrumSerial, totalCount, blackDrumInfo, blackDrumLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82339606) + ex.Message)
            End Try

            Try
                '//CYAN DRUM
                cyanDrumSerial = String.Empty
                cyanDrumInfo = String.Empty
                cyanDrumNote = String.Empty
                cyanDrumName = String.Empty
                cyanDrumLevel = 0
                cyanDrumColor = String.Empty

                cyanDrumName = _dh.Drum_Photoconductor
                cyanDrumSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82443206))
                cyanDrumLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443088)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443134)) * 100)
                cyanDrumColor = _dh.Color_Cyan
                cyanDrumNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + cyanDrumSerial + ResourceStrings.GetString(82438990) + cyanDrumInfo + ResourceStrings.GetString(82438990) + cyanDrumNote + ResourceStrings.GetString(82438990) + cyanDrumName + ResourceStrings.GetString(82438990) + CStr(cyanDrumLevel) + ResourceStrings.GetString(82438990) + cyanDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, cyanDrumName, cyanDrumColor, cyanDrumSerial, copiedCount, cyanDrumInfo, cyanDrumLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82344182) + ex.Message)
            End Try

            Try
                '//MAGENTA DRUM
                magentaDrumSerial = String.Empty
                magentaDrumInfo = String.Empty
                magentaDrumNote = String.Empty
                magentaDrumName = String.Empty
                magentaDrumLevel = 0
                magentaDrumColor = String.Empty

                magentaDrumName = _dh.Drum_Photoconductor
                magentaDrumSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82443058))
                magentaDrumLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443468)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443498)) * 100)
                magentaDrumColor = _dh.Color_Magenta
                magentaDrumNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + magentaDrumSerial + ResourceStrings.GetString(82438990) + magentaDrumInfo + ResourceStrings.GetString(82438990) + magentaDrumNote + ResourceStrings.GetString(82438990) + magentaDrumName + ResourceStrings.GetString(82438990) + CStr(magentaDrumLevel) + ResourceStrings.GetString(82438990) + magentaDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, magentaDrumName, magentaDrumColor, magentaDrumSerial, copiedCount, magentaDrumInfo, magentaDrumLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82344151) + ex.Message)
            End Try

            Try
                '//YELLOW DRUM
                yellowDrumSerial = String.Empty
                yellowDrumInfo = String.Empty
                yellowDrumNote = String.Empty
                yellowDrumName = String.Empty
                yellowDrumLevel = 0
                yellowDrumColor = String.Empty

                yellowDrumName = _dh.Drum_Photoconductor
                yellowDrumSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82443438))
                yellowDrumLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443320)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443366)) * 100)
                yellowDrumColor = _dh.Color_Yellow
                yellowDrumNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + yellowDrumSerial + ResourceStrings.GetString(82438990) + yellowDrumInfo + ResourceStrings.GetString(82438990) + yellowDrumNote + ResourceStrings.GetString(82438990) + yellowDrumName + ResourceStrings.GetString(82438990) + CStr(yellowDrumLevel) + ResourceStrings.GetString(82438990) + yellowDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, yellowDrumName, yellowDrumColor, yellowDrumSerial, copiedCount, yellowDrumInfo, yellowDrumLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82344105) + ex.Message)
            End Try

            Try
                '//OTHERS (BELT)
                beltSerial = String.Empty
                beltInfo = String.Empty
                beltNote = String.Empty
                beltName = String.Empty
                beltLevel = 0
                beltColor = String.Empty

                ' The belt and fuser blocks take the Color_Na label instead of a colour.
                beltName = _dh.Belt
                beltSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82443290))
                beltLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443700)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443730)) * 100)
                beltColor = _dh.Color_Na
                beltNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + beltSerial + ResourceStrings.GetString(82438990) + beltInfo + ResourceStrings.GetString(82438990) + beltNote + ResourceStrings.GetString(82438990) + beltName + ResourceStrings.GetString(82438990) + CStr(beltLevel) + ResourceStrings.GetString(82438990) + beltColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, beltName, beltColor, beltSerial, totalCount, beltInfo, beltLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82344072) + ex.Message)
            End Try

            Try
                '//OTHERS (FUSER)
                fuserSerial = String.Empty
                fuserInfo = String.Empty
                fuserNote = String.Empty
                fuserName = String.Empty
                fuserLevel = 0
                fuserColor = String.Empty

                fuserName = _dh.Fuser
                fuserSerial = QueryValueText(deviceIp, community, versionName, ResourceStrings.GetString(82443670))
                ' The fuser level uses the same ratio formula. This is the last consumable block,
                ' so _detailLines ends with at most ten rows, one for each consumable whose block
                ' did not throw before its Add.
                fuserLevel = CInt(QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443557)) / QueryValueInt(deviceIp, community, versionName, ResourceStrings.GetString(82443584)) * 100)
                fuserColor = _dh.Color_Na
                fuserNote = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialText + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + fuserSerial + ResourceStrings.GetString(82438990) + fuserInfo + ResourceStrings.GetString(82438990) + fuserNote + ResourceStrings.GetString(82438990) + fuserName + ResourceStrings.GetString(82438990) + CStr(fuserLevel) + ResourceStrings.GetString(82438990) + fuserColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, hostName, extraInfo, serialText, fuserName, fuserColor, fuserSerial, totalCount, fuserInfo, fuserLevel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344021) + deviceIp, ResourceStrings.GetString(82341093) + ex.Message)
            End Try

            ' Both alert reads run outside any inner Try. An SnmpException here goes to the outer
            ' Catch and skips the XML write and the inventory save.
            Alertas = GetDeviceAlerts(deviceIp, community, versionName)
            ' Eventos comes from a method on _deviceEvents, which receives the serial text, both
            ' device fields and totalCount in addition to the connection values.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionName, serialText, _deviceName, _deviceSerial, totalCount)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and the failure is
            ' logged as one block.
            Try

                ' WriteXMLData receives dateText, so the XML output and the inventory record carry
                ' the same date text.
                WriteXMLData(deviceIp, community, versionName, extraInfo, hostName, serialText, dateText)

                ' SaveInventoryReport is the only consumer of the status text, the two HexToString
                ' results, infoValue, printerInfo, printerName and the fixed coordinates.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, extraInfo, hostName, serialText, infoValue, printerInfo, statusText, firstHexText, secondHexText, deviceIp, printerName, latitude, longitude)

            Catch ex As Exception
                ' The error entry is framed by the same marker resource at start and end. Each
                ' inner line gets its own Format(Now) stamp, so the three stamps may differ
                ' slightly.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called once all five entries are in _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This block matches the one above except for its message resource. An SNMP failure
            ' anywhere in the method, including the first GET, therefore produces the same
            ' five-line framed entry.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
