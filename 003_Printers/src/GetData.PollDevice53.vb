' Polls one network device over SNMP with a single Get request, turns the reply into report lines,
' supply-level lines and saved records, and logs failures. PollDevice53 clears and then fills the
' shared _reportLines and _detailLines lists. It reads the reply by position, so the order of the
' entries added to the request decides which value each later read receives. Extra counters come
' from eleven Web_Request calls to the device address, and the model text may be swapped or
' queried again along the way. The final model feeds the supply, XML, inventory and event steps,
' and errors go to _errorLog followed by GravaLogError, or to _logger for supply failures.
Partial Public Class GetData


    ''' <summary>
    ''' Only SnmpSharpNet.SnmpException is caught at the outer level. Other failures outside the
    ''' inner Try blocks leave the method and reach the caller. Examples are a reply value at
    ''' position 0 that has no ";" or a page count that is not numeric.
    ''' </summary>
    Private Sub PollDevice53(ByVal deviceIp As String, ByVal SNMPComm As String, ByVal SNMPVer As String, ByVal OnNet As Boolean)


        Try

            ' The community given by the caller becomes the only credential in the agent
            ' parameters used for the request below.
            Dim community As New SnmpSharpNet.OctetString(SNMPComm)
            Dim agentParams As New SnmpSharpNet.AgentParameters(community)

            ' These two fixed texts are not used for the SNMP request. They are only passed on to
            ' the accounting call and to SaveInventoryReport.
            Dim contextName As String = ResourceStrings.GetString(82439336)
            Dim userName As String = ResourceStrings.GetString(82437233)

            ' Both stamps are taken once, so every line written by this poll carries the same
            ' time. timeStamp goes into the report and detail lines, the XML and the inventory
            ' record, while logTimeStamp is used only by SaveSupplyLevel. The _errorLog entries
            ' below call Date.Now again for each entry instead.
            Dim timeStamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim logTimeStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The lists are instance fields shared by the class. Clearing them here means they
            ' hold only this device's lines, so the caller must use them before the next poll.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim response As Object

            ' SNMPVer is upper-cased and trimmed before matching, so case and surrounding spaces
            ' in the caller's value do not matter. The chosen branch sets the protocol version on
            ' agentParams and creates a matching packet object.
            Select Case SNMPVer.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet
            End Select


            Dim address As New SnmpSharpNet.IpAddress(deviceIp)
            ' The target uses UDP port 161, a 2000 ms timeout and 1 retry. The CType uses the
            ' library's conversion from its own IpAddress type to System.Net.IPAddress.
            Dim target As New SnmpSharpNet.UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The 15 entries added here line up with the positions 0 to 14 read from the reply
            ' further down. Inserting, removing or reordering an Add call shifts the value that
            ' every later positional read receives.
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82403079))
            pdu.VbList.Add(ResourceStrings.GetString(82399398))
            pdu.VbList.Add(ResourceStrings.GetString(82399447))

            Try
                ' The packet returned by Request replaces whatever response held before. The
                ' Finally block closes the target even when Request throws, and that exception
                ' then reaches the outer SnmpException handler.
                response = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try


            ' This fixed text fills the same argument slot in SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            Dim unknownText As String = ResourceStrings.GetString(82402837)

            ' Each CallByName chain reads one entry of the reply: it gets a property of response,
            ' then an indexed property at the given position, then a property of that entry. Here
            ' position 0 is split on ";". For example, "A;B" gives firstIdField "A" and
            ' secondIdField "B", while text without ";" makes idParts(1) throw.
            Dim idParts As String() = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(CType(";", Char))

            Dim firstIdField As String = idParts(0)
            Dim secondIdField As String = idParts(1)
            ' Positions 3, 2 and 1 give extraInfo, alternateModel and model. Only model is
            ' trimmed, so alternateModel keeps any surrounding spaces when it is substituted below
            ' or passed on.
            Dim extraInfo As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim alternateModel As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim model As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            ' For certain device names, some model texts are replaced by the position 2 value. The
            ' first device name is checked against two different model texts, and two other device
            ' names against one text each. Every check sees the model as changed by the checks
            ' before it.
            If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                If (model.Equals(ResourceStrings.GetString(82405434))) Then
                    model = alternateModel
                End If
            End If
            If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                If (model.Equals(ResourceStrings.GetString(82405408))) Then
                    model = alternateModel
                End If
            End If
            If (_deviceName.Equals(ResourceStrings.GetString(82405398)) And model.Equals(ResourceStrings.GetString(82405434))) Then
                model = alternateModel
            End If
            If (_deviceName.Equals(ResourceStrings.GetString(82405380)) And model.Equals(ResourceStrings.GetString(82405434))) Then
                model = alternateModel
            End If

            ' CInt throws if position 5 is not numeric. That exception is not an SnmpException, so
            ' it leaves the method.
            Dim pageCount As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' This call runs before the suffix is stripped below, so it receives the model with
            ' that suffix still in place.
            Me.SamsungDirectAccounting(model.Trim, firstIdField.Trim, alternateModel, deviceIp, contextName)

            ' Replace removes every occurrence of the text, not only the trailing one that
            ' EndsWith tested. For example, a model that contains the suffix twice loses both
            ' copies.
            If model.EndsWith(ResourceStrings.GetString(82402764)) Then
                model = model.Replace(ResourceStrings.GetString(82402764), String.Empty)
            End If

            Dim statusText As String = String.Empty

            ' The position 4 value is mapped to one of five texts. Any other value leaves
            ' statusText empty, and that empty text is what SaveInventoryReport receives.
            Select Case CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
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

            ' Every report line starts with name, serial, time and model joined by the same
            ' separator, followed by a label text and a number. This first line carries the page
            ' count from position 5.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & pageCount)
            Try

                ' All eleven requests go to the same address built from deviceIp and differ only
                ' in their second argument. Each result is split on carriage returns, and only
                ' element 1, the text after the first CR, is used later. If any request throws,
                ' the Catch below skips all the counter lines and the model re-query.
                Dim SNMPCounterTotalPrints As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831))).ToString.Split(CType(vbCr, Char))
                Dim SNMPCounterScanPrints As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778))).ToString.Split(CType(vbCr, Char))
                Dim SNMPCounterCopyPrints As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742))).ToString.Split(CType(vbCr, Char))
                Dim SNMPCounterFaxPrints As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691))).ToString.Split(CType(vbCr, Char))
                Dim SNMPtotalImpressao As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405641))).ToString.Split(CType(vbCr, Char))
                Dim SNMPPagesPrinted As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105))).ToString.Split(CType(vbCr, Char))
                Dim SNMP1stENVPageCount As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066))).ToString.Split(CType(vbCr, Char))
                Dim SNMPTotalsfromTray2 As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029))).ToString.Split(CType(vbCr, Char))
                Dim SNMPTotalsfromTray1 As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988))).ToString.Split(CType(vbCr, Char))
                Dim SNMPPagesCopied As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951))).ToString.Split(CType(vbCr, Char))
                Dim SNMPPagesFax As String() = (Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405899))).ToString.Split(CType(vbCr, Char))


                Try
                    ' Each counter has its own empty Catch, so a missing or non-numeric element
                    ' only drops that one report line. For example, a result with no CR has no
                    ' element 1 and produces no line.
                    Dim TotalPrints As Integer = CInt(SNMPCounterTotalPrints(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & TotalPrints)
                Catch
                End Try
                Try
                    Dim ScanPrints As Integer = CInt(SNMPCounterScanPrints(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & ScanPrints)
                Catch
                End Try
                Try
                    Dim CopyPrints As Integer = CInt(SNMPCounterCopyPrints(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437499) & CopyPrints)
                Catch
                End Try
                Try
                    Dim FaxPrints As Integer = CInt(SNMPCounterFaxPrints(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82406371) & FaxPrints)
                Catch
                End Try

                ' One device name sums six counters, and every other name sums those six plus
                ' SNMPtotalImpressao. If any part fails to parse, or the Integer sum overflows,
                ' the whole total line is dropped without logging.
                If (_deviceName.Equals(ResourceStrings.GetString(82406358))) Then
                    Try
                        Dim TotalPrintsCounterBrother As Integer = CInt(SNMPPagesPrinted(1).Trim) + _
                        CInt(SNMP1stENVPageCount(1).Trim) + _
                        CInt(SNMPTotalsfromTray2(1).Trim) + _
                        CInt(SNMPTotalsfromTray1(1).Trim) + _
                        CInt(SNMPPagesCopied(1).Trim) + _
                        CInt(SNMPPagesFax(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & TotalPrintsCounterBrother)
                    Catch
                    End Try
                Else
                    Try
                        Dim TotalPrintsCounterSmallerBrother As Integer = CInt(SNMPtotalImpressao(1).Trim) + _
                        CInt(SNMPPagesPrinted(1).Trim) + _
                        CInt(SNMP1stENVPageCount(1).Trim) + _
                        CInt(SNMPTotalsfromTray2(1).Trim) + _
                        CInt(SNMPTotalsfromTray1(1).Trim) + _
                        CInt(SNMPPagesCopied(1).Trim) + _
                        CInt(SNMPPagesFax(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & TotalPrintsCounterSmallerBrother)
                    Catch
                    End Try
                End If

                ' For one device name and two model texts, the model is queried again by
                ' QueryValueText. The report lines above have already been written with the old
                ' model, while the supply lines, saves, events and XML below use the new one.
                If _deviceName.Equals(ResourceStrings.GetString(82393135)) And model.Equals(ResourceStrings.GetString(82405434)) Then
                    model = QueryValueText(deviceIp, SNMPComm, SNMPVer, ResourceStrings.GetString(82439233))
                End If

                If _deviceName.Equals(ResourceStrings.GetString(82393135)) And model.Equals(ResourceStrings.GetString(82406329)) Then
                    model = QueryValueText(deviceIp, SNMPComm, SNMPVer, ResourceStrings.GetString(82439233))
                End If

            Catch ex As Exception
                ' A failure in the web counter block is written as a block framed by the same
                ' separator text at start and end, with timestamped lines for the message text,
                ' the IP and the exception. GravaLogError is then called, and polling continues
                ' with the supply readings.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406319))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These defaults appear in the error line below when the Try fails partway. For
            ' example, if position 12 cannot be read, supplyState is still empty and supplyPercent
            ' is still 0 in that line.
            Dim supplyStatus As String = String.Empty
            Dim supplyDescription As String = String.Empty
            Dim supplyPercent As Integer = 0
            Dim supplyState As String = String.Empty
            Dim supplyLevel As Integer = 0

            Try
                supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
                supplyStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyState = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The ratio uses VB floating-point "/" and is then rounded by CInt. For example,
                ' 3000 of 12000 gives 25, and 7 of 9 gives 77.78, which becomes 78. A zero at
                ' position 7 gives NaN or Infinity, and CInt then throws, which the Catch below
                ' handles.
                supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyStatus & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)

                ' SaveSupplyLevel runs after the detail line is added. If it throws, the Catch
                ' adds an error line as well, so the list then holds two lines for this supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, logTimeStamp, firstIdField, unknownText, model, _dh.Toner, _dh.Color_Black, supplyStatus, pageCount, supplyLevel, supplyDescription, supplyPercent)
            Catch ex As Exception
                ' This error line puts ex.Message in place of the status and description fields,
                ' and _logger receives the model twice, once with a fixed text and once with the
                ' message.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                _logger.SPL_Error(model, ResourceStrings.GetString(82401029))
                _logger.SPL_Error(model, ex.Message)
            End Try

            ' The values are reset so that nothing from the first supply leaks into the second
            ' supply's lines or error line. supplyState becomes the text "0" through CStr.
            supplyStatus = String.Empty
            supplyDescription = String.Empty
            supplyPercent = 0
            supplyState = CStr(0)
            supplyLevel = 0
            Try
                supplyStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' This second supply takes only its status and ratio from the reply. Description
                ' and state are a fixed text, and the level is the fixed number -100.
                supplyDescription = ResourceStrings.GetString(82392178)
                supplyState = ResourceStrings.GetString(82392178)
                supplyLevel = -100
                ' The same rounding as the first supply applies, with positions 11 over 10. For
                ' example, 50 of 200 gives 25.
                supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyStatus & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, logTimeStamp, firstIdField, unknownText, model, _dh.Fuser, _dh.Color_Na, supplyStatus, pageCount, supplyLevel, supplyDescription, supplyPercent)
            Catch ex As Exception
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82405594) & ex.Message & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                _logger.SPL_Error(model, ResourceStrings.GetString(82405575))
                _logger.SPL_Error(model, ex.Message)
            End Try

            ' Both alert calls sit outside any inner Try, so a failure other than an SnmpException
            ' here leaves the method before the XML and inventory writes. Only the second call
            ' receives the model, name, serial and page count.
            Alertas = GetDeviceAlerts(deviceIp, SNMPComm, SNMPVer)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, SNMPComm, SNMPVer, model, _deviceName, _deviceSerial, pageCount)


            ' Both writes share one Try, so a failure in the XML write also skips SaveInventoryReport.
            Try
                WriteXMLData(deviceIp, SNMPComm, SNMPVer, unknownText, firstIdField, model, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, unknownText, firstIdField, model, secondIdField, extraInfo, statusText, String.Empty, String.Empty, deviceIp, alternateModel, contextName, userName)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This handler catches an SnmpException from anywhere in the method, including one
            ' from the request. It writes the same framed block as the counter failure, and that
            ' block reuses the same message text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406319))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

End Class
