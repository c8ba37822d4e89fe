' Polls one printer over SNMP for identity, status, page capacities and four ink levels, adds a
' page total fetched over HTTP and a waste-ink level, and records the results as delimited report
' rows, per-supply detail rows, saved supply levels, alerts and an inventory report. A single Get
' request carries all 19 items, and every later read picks a value by its position in that
' request, so the order of the Add calls is part of the contract. The shared _reportLines and
' _detailLines lists are cleared at the start and refilled by this call, while problems are
' appended to _errorLog and written out with GravaLogError. After the SNMP request, the page
' total, the supply rows and the report writing each run in their own Try block, so a failure in
' one of them does not stop the stages that follow.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"
#End Region

#Region "Pre-Leitura"
    ''' <summary>
    ''' Queries the device at host, given as an IP address string, using the community string and
    ''' the SNMP version named by protocol. Results are not returned; they land in the class lists,
    ''' in Alertas and Eventos, and in the save and report calls below.
    ''' </summary>
    Private Sub QueryPrinterStatus6(ByVal host As String, ByVal community As String, ByVal protocol As String, ByVal flag As Boolean)

        Try
            Dim response As Object
            Dim request As Pdu
            Dim model As String
            Dim supplyName As String
            Dim level As Integer
            Dim dateText As String
            Dim serialDoc As String
            Dim extraInfo As String
            Dim colorName As String
            Dim capacityBlack As Integer
            Dim printerName As String
            Dim location As String
            Dim statusText As String
            Dim timeStamp As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim supplyType As String
            Dim capacitySecond As Integer
            Dim capacityColor As Integer
            Dim protocolText As String
            Dim lines() As String
            Dim counter As Integer
            Dim communityString As New OctetString(community)

            ' The community string is the only credential placed in the agent parameters; the same
            ' community and protocol are passed on unchanged to QueryValueInt and the alert
            ' queries.
            agentParams = New AgentParameters(communityString)
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            ' The current time is formatted twice with different patterns: dateText goes into
            ' every delimited row and the inventory report, while timeStamp goes only to
            ' SaveSupplyLevel.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before any query, so after the call they hold only this
            ' device's rows, even when a later stage fails part way.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the version match ignore case and surrounding spaces.
            ' The packet object picked in each case is replaced by whatever Request returns, so
            ' the Select mainly sets agentParams.Version.
            protocolText = protocol.ToUpper.Trim()

            Select Case protocolText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim agentAddress As New IpAddress(host)
            ' The target sends to UDP port 161 with a 2000 millisecond timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU batches all the items. Their positions, from 0 for the first Add to 18
            ' for the last, are the indexes used by every read below, so inserting, removing or
            ' reordering an Add shifts every value that follows it.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82331539))
            request.VbList.Add(ResourceStrings.GetString(82337553))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))
            request.VbList.Add(ResourceStrings.GetString(82442715))
            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437894))
            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally closes the UDP socket whether or not Request throws. An
                ' SnmpException raised here skips everything else and is handled by the outer
                ' Catch at the end.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Each value is read late-bound through three chained CallByName calls, with the
            ' middle call taking the item index. Index 0 gives printerName, 1 the description, 2
            ' the contact and 3 the status code, in the same order the items were added.
            printerName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            location = ResourceStrings.GetString(82433320)
            Dim descriptionText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim contactText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The raw status code is compared with five known codes, and each maps to its own
            ' text. Any other code leaves statusText empty, and the empty text is passed to
            ' SaveInventoryReport as is.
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
            model = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim serialNumber As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Items 6 and 7 have a resource-defined substring removed from their text before
            ' HexToString converts them, so the converter receives only the remaining characters.
            Dim decodedValue1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Items 8, 9 and 10 must be numeric text. CInt throws InvalidCastException otherwise,
            ' and because these reads sit outside every inner Try and the error is not an
            ' SnmpException, it leaves this method to the caller.
            capacityBlack = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            capacitySecond = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            capacityColor = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each report row joins device name, device serial, date and model with the same
            ' separator string, then appends a suffix and a count. For example, a capacityBlack of
            ' 5230 ends the first row with its suffix followed by 5230. The second and third rows
            ' always carry 0.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82436922) + CStr(capacityBlack))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443894) + CStr(0))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443870) + CStr(0))
            Try
                ' The HTTP reply text is split on carriage returns, and each piece is traced with
                ' its zero-based index, which shows which positions hold the numbers read next.
                lines = Web_Request(ResourceStrings.GetString(82389888) & host & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(CChar(vbCr))
                counter = 0

                For Each line As String In lines
                    _logger.TraceLog(ResourceStrings.GetString(82334091), ResourceStrings.GetString(82337744) & counter & ResourceStrings.GetString(82337743) & line)
                    counter += 1
                Next

                ' The total is the sum of the sixth and seventh pieces; for example, pieces "1200"
                ' and "300" give a total of 1500. A reply with fewer than seven pieces, or pieces
                ' CInt cannot convert, jumps to the Catch, and the total row is then left out.
                Dim total As Integer = CInt(lines(5)) + CInt(lines(6))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437485) + CStr(total))
            Catch
            End Try

            ' serialDoc and supplyType are set once and shared by all four ink rows, while
            ' supplyName, level, colorName and extraInfo are set again for each supply.
            Try
                supplyName = String.Empty
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                extraInfo = String.Empty
                supplyType = _dh.Ink_Cartridge
                level = 0
                colorName = String.Empty
                ' Items 11 and 12 give the black cartridge's name and level. Removing the row
                ' separator from the name keeps every detail row at the same number of fields.
                supplyName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Black
                extraInfo = String.Empty

                ' A detail row has eleven fields: device name, device serial, date, model,
                ' capacityBlack, supply name, serialDoc, extraInfo, supply type, level and colour.
                ' An exception at any cartridge ends the block, so the rows and saves already done
                ' remain while later supplies are skipped.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) + CStr(capacityBlack) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + extraInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorName)
                ' Black and waste ink are saved against capacityBlack, while the cyan, magenta and
                ' yellow saves below pass capacityColor.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, location, model, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, capacityBlack, serialDoc, level)

                ' Cyan uses items 13 and 14, magenta 15 and 16, and yellow 17 and 18, each
                ' following the same pattern of name, level, row and save.
                supplyName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Cyan
                extraInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) + CStr(capacityBlack) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + extraInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, location, model, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, capacityColor, serialDoc, level)

                supplyName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Magenta
                extraInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) + CStr(capacityBlack) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + extraInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, location, model, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, capacityColor, serialDoc, level)

                supplyName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorName = _dh.Color_Yellow
                extraInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) + CStr(capacityBlack) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + extraInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, location, model, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, capacityColor, serialDoc, level)

                supplyName = _dh.Waste_Ink
                ' The waste-ink level is not part of the batched request. It comes from a separate
                ' QueryValueInt call with the same connection settings, and the supply name is a
                ' fixed value rather than one read from the device.
                level = QueryValueInt(host, community, protocol, ResourceStrings.GetString(82336463))
                colorName = _dh.Color_Na
                extraInfo = String.Empty

                ' In this row the supply-type field holds _dh.Waste_Ink instead of supplyType, so
                ' waste ink is told apart by that field as well as by the name.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) + CStr(capacityBlack) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + extraInfo + ResourceStrings.GetString(82438990) + _dh.Waste_Ink + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, location, model, _dh.Waste_Ink, _dh.Color_Na, supplyName, capacityBlack, serialDoc, level)
            Catch ex As System.Exception
                ' The error entry is five lines: an opening marker, a stage-specific message, the
                ' host, the exception text and the same marker again. GravaLogError is called only
                ' after all five are appended.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' The alert queries run whether or not the supply stage failed. Eventos also receives
            ' the model and capacityBlack read earlier, so it depends on the batched request
            ' having succeeded.
            Alertas = GetDeviceAlerts(host, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, protocol, model, _deviceName, _deviceSerial, capacityBlack)

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for this
                ' printer.
                WriteXMLData(host, community, protocol, location, printerName, model, dateText)
                ' serialNumber, contactText, descriptionText, statusText and the two converted
                ' values all come from the batched request and are used only in this call.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, location, printerName, model, serialNumber, contactText, statusText, decodedValue1, decodedValue2, host, descriptionText, extraText1, extraText2)
            Catch xmlEx As System.Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & xmlEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub
#End Region

End Class
