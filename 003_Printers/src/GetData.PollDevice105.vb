' Polls one device with a single SNMP Get of thirteen values, turns them into report and detail
' lines, and then hands the collected values to alert, event, XML and inventory routines.
' _reportLines and _detailLines are cleared at the start, so afterwards they hold only this poll's
' lines. Each later stage (web counters, supply level, XML plus inventory) has its own Try, so a
' failure there is logged through _errorLog and GravaLogError and the next stage still runs. The
' outer handler catches only SnmpException; any other exception outside those inner blocks leaves
' the method.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Management

Partial Public Class GetData

#Region "MIBII"

    ''' <summary>
    ''' Reads the device over SNMP at hostAddress with the given community and version name, using
    ''' the shared fields _deviceName, _deviceSerial, _dh and _deviceEvents for the text it builds.
    ''' </summary>
    Private Sub PollDevice105(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        Try

            Dim result As Object

            'Parametros do SNMP
            Dim key As New OctetString(community)

            Dim agentParams As New AgentParameters(key)

            Dim request As Pdu

            Dim deviceId As String
            Dim dateText As String
            Dim statusText As String
            Dim statusCode As String

            Dim pageCount As Integer
            Dim deviceInfo As String
            Dim deviceLabel As String
            Dim versionText As String
            Dim secondCount As Integer
            Dim thirdCount As Integer

            Dim webFields() As String
            Dim supplyValue As String
            Dim serialDoc As String
            Dim tonerName As String
            Dim supplyLevel As Integer
            Dim colorName As String


            Dim fixedValue1 As String = ResourceStrings.GetString(82439336)
            Dim fixedValue2 As String = ResourceStrings.GetString(82439333)

            ' The date and time are taken once here, so every line from this poll has the same
            ' timestamp. The error entries below call DateTime.Now again at the moment of failure.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timeText As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            versionText = versionName.ToUpper.Trim

            ' The version name is upper-cased and trimmed before matching. The packet assigned in
            ' each branch is later replaced by the object that target.Request returns.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()

            End Select

            Dim agentAddress As New IpAddress(hostAddress)

            ' In the SnmpSharpNet UdpTarget constructor these arguments are port 161, a 2000 ms
            ' timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The position of each Add sets the index used to read its reply below. For example,
            ' VbList(8) is the ninth Add. Inserting or reordering an Add shifts every later index.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82345987))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346689))
            request.VbList.Add(ResourceStrings.GetString(82346419))
            request.VbList.Add(ResourceStrings.GetString(82346378))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82346611))

            Try
                ' The Finally closes the target whether Request returns or throws, so the socket
                ' is released before any exception reaches the outer handler.
                result = target.Request(request, CType(agentParams, IAgentParameters))
            Finally
                target.Close()
            End Try

            deviceInfo = result.Pdu.VbList(0).Value.ToString
            deviceLabel = ResourceStrings.GetString(82433510)
            Dim value1 As String = result.Pdu.VbList(1).Value.ToString
            Dim value2 As String = result.Pdu.VbList(2).Value.ToString
            statusText = String.Empty
            statusCode = result.Pdu.VbList(3).Value.ToString
            ' Maps the status code to one of five texts. A code that matches no case leaves
            ' statusText as the empty string set just above.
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

            deviceId = result.Pdu.VbList(4).Value.ToString
            Dim value5 As String = result.Pdu.VbList(5).Value.ToString


            ' A resource-string substring is removed from the value text before HexToString
            ' converts it. Both values get the same treatment.
            Dim hexValue6 As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))


            ' CInt throws on non-numeric text. That is not an SnmpException, so the outer handler
            ' does not catch it and the method exits without writing any report lines.
            pageCount = CInt(result.Pdu.VbList(8).Value.ToString)
            secondCount = CInt(result.Pdu.VbList(11).Value.ToString)
            thirdCount = CInt(result.Pdu.VbList(12).Value.ToString)
            ' All report lines share one prefix: name, serial, date and deviceId joined by the
            ' same separator. A distinct label string and a count follow.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(pageCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(secondCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(thirdCount))

            ' Only when the upper-cased device name equals this resource string is a fourth line
            ' added. Its value is the sum of the two extra counters, for example 1200 + 300 gives
            ' 1500.
            Dim isSpecialDevice As Boolean = _deviceName.ToUpper.Equals(ResourceStrings.GetString(82346573))

            If isSpecialDevice = True Then
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82443833) + CStr(thirdCount + secondCount))

            End If

            Try
                ' The web response is split on carriage returns, and fields 10 and 4 are parsed. A
                ' response with fewer than eleven fields, or non-numeric text in them, lands in
                ' the Catch. The SNMP report lines added above are kept.
                webFields = CType(Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)).Split(ControlChars.Cr), String())
                Dim webCount10 As Integer = CInt(webFields(10))
                Dim webCount4 As Integer = CInt(webFields(4))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437499) + CStr(webCount10))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) + CStr(webCount4))
            Catch ex As Exception
                ' Every handler writes the same shape of entry: a separator line, a timestamped
                ' context line, a timestamped message line, then a closing separator.
                ' GravaLogError runs after that.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82346968))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' Indices 9 and 10 are read inside this Try, so a missing or non-numeric supply
                ' value skips only the supply step.
                supplyValue = result.Pdu.VbList(9).Value.ToString
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                Dim emptyText As String = String.Empty
                tonerName = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(10).Value.ToString)
                colorName = _dh.Color_Black

                ' SaveSupplyLevel runs before the detail line is added. If SaveSupplyLevel throws, no detail line is
                ' written.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceInfo, deviceLabel, deviceId, tonerName, colorName, supplyValue, pageCount, serialDoc, supplyLevel)
                ' The detail line has eleven fields joined by ten separators. emptyText keeps a
                ' blank column in the eighth position.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82438990) + CStr(pageCount) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + serialDoc + ResourceStrings.GetString(82438990) + emptyText + ResourceStrings.GetString(82438990) + tonerName + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + colorName)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82346882))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These two calls sit outside any inner Try. An SnmpException from either one reaches
            ' the outer handler, and WriteXMLData and SaveInventoryReport are then skipped.
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, deviceId, _deviceName, _deviceSerial, pageCount)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
                Call WriteXMLData(hostAddress, community, versionName, deviceLabel, deviceInfo, deviceId, dateText)
                ' SaveInventoryReport receives fifteen positional arguments, so changing their
                ' order changes what each parameter receives.
                Call SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceLabel, deviceInfo, deviceId, value5, value2, statusText, hexValue6, hexValue7, hostAddress, value1, fixedValue1, fixedValue2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82346803))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
