' Polls one network printer over SNMP with a single Get request, turns the returned values into
' page counters and four toner levels, and records them. It fills the class's shared _reportLines
' and _detailLines buffers, clearing them first, and passes each toner reading to SaveSupplyLevel.
' After the toner step it gathers alerts and events, then writes XML data and the inventory
' report. The toner stage and the XML stage each have their own Try block that adds to _errorLog
' and calls GravaLogError, so a failure in either doesn't stop the steps after it. An
' SnmpException raised outside those blocks ends the whole poll.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Printer Functions"

    ''' <summary>
    ''' Results are read by position in the response VbList, so the order of the VbList.Add calls
    ''' must match the indexes read after the request; adding or removing an OID shifts every later
    ''' index.
    ''' </summary>
    Private Sub PollDevice38(ByVal host As String, _
                    ByVal community As String, _
                    ByVal protocolVersion As String, _
                    ByVal flag As Boolean)

        Try

            Dim response As Object
            Dim request As Pdu
            Dim deviceId As String
            Dim currentDate As String
            Dim supplyName As String
            Dim supplyPartNumber As String

            Dim supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor As String

            Dim totalPages As Integer
            Dim supplyExtra As String
            Dim sysDescription As String
            Dim deviceModel As String
            Dim statusText As String
            Dim statusCode As String

            Dim communityString As OctetString = New OctetString(community)

            Dim agentParams As AgentParameters = New AgentParameters(communityString)

            Dim systemCode As String = "DTS"
            Dim operatorName As String = "Teodoro"

            Dim currentTime As String
            Dim colorPages As Integer
            Dim versionKey As String
            Dim monoPages As Integer
            Dim copyPages As Integer
            Dim printPages As Integer

            ' currentDate is the full stamp written into report and detail lines, while
            ' currentTime goes to SaveSupplyLevel without leading zeros, so 09:05:03 becomes
            ' "9:5:3".
            currentDate = Format(Date.Now, "yyyy/MM/dd HH:mm:ss")
            currentTime = Format(Date.Now, "H:m:s")

            ' Clearing first means that after a poll the buffers hold only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Trimming and upper-casing lets " v2 " match "V2"; any other value matches no case,
            ' so Version keeps its constructor value and response stays unset until Request
            ' assigns it.
            versionKey = protocolVersion.ToUpper.Trim
            Select Case versionKey
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentAddress As IpAddress = New IpAddress(host)

            ' Queries port 161 with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            request = New Pdu(PduType.Get)

            ' One Get PDU carries 23 OIDs, at positions 0 to 22 in the order added here.
            request.VbList.Add("1.3.6.1.2.1.1.1.0")
            request.VbList.Add("1.3.6.1.2.1.1.2.0")
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.3.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.11.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.9.2.1.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.14.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.9.2.1.1.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.9.2.1.6.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.4")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.4")

            ' Finally closes the target even when Request throws; an SnmpException then goes to
            ' the outer Catch.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' deviceModel is never read from the device; every call passes the fixed "ND" on.
            sysDescription = response.Pdu.VbList(0).Value.ToString
            deviceModel = "ND"
            Dim sysObjectId As String = response.Pdu.VbList(1).Value.ToString
            Dim counterValue As String = response.Pdu.VbList(2).Value.ToString
            statusText = String.Empty

            ' The status is compared as text, so "10" gives "Printing" while a value not listed,
            ' such as "3", leaves statusText empty.
            statusCode = response.Pdu.VbList(3).Value.ToString
            Select Case statusCode
                Case "18"
                    statusText = "Other"
                Case "04"
                    statusText = "Unknown"
                Case "08"
                    statusText = "Idle"
                Case "10"
                    statusText = "Printing"
                Case "12"
                    statusText = "Warming Up"
            End Select

            deviceId = response.Pdu.VbList(4).Value.ToString
            Dim extraInfo As String = String.Empty
            ' Dashes are removed before HexToString, so "AB-CD" is passed as "ABCD".
            Dim firstHexValue As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace("-", String.Empty))
            Dim secondHexValue As String = HexToString(response.Pdu.VbList(7).Value.ToString.Replace("-", String.Empty))
            ' The string is converted to Integer implicitly; non-numeric text raises
            ' InvalidCastException, which the outer Catch doesn't take because it only catches
            ' SnmpException.
            totalPages = response.Pdu.VbList(2).Value.ToString
            monoPages = response.Pdu.VbList(9).Value.ToString
            ' Colour pages are derived, not read: 1000 total and 600 mono give 400.
            colorPages = totalPages - monoPages
            copyPages = response.Pdu.VbList(10).Value.ToString
            Dim scanPages As Integer = response.Pdu.VbList(11).Value.ToString
            printPages = response.Pdu.VbList(12).Value.ToString
            ' Other pages are what print and copy don't cover: 1000 total, 700 print and 200 copy
            ' give 100.
            Dim otherPages As Integer = totalPages - (printPages + copyPages)
            ' Fax is the sum of positions 13 and 14; each is converted with CInt before adding, so
            ' the values are added as numbers, not joined as text.
            Dim faxPages As Integer = CInt(response.Pdu.VbList(13).Value.ToString) + CInt(response.Pdu.VbList(14).Value.ToString)

            ' Each of these eight lines is name, serial, date and deviceId joined by pipes, then a
            ' character code that differs for each counter, then that counter's value.
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(29) + CStr(totalPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(30) + CStr(monoPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(31) + CStr(colorPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(33) + CStr(copyPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(32) + CStr(printPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(51) + CStr(scanPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(52) + CStr(otherPages))
            _reportLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(20) + CStr(faxPages))

            ' Four blocks read a name and level pair each: positions 15 and 16 for cyan, 17 and 18
            ' for magenta, 19 and 20 for yellow, 21 and 22 for black. An exception in one block
            ' skips the blocks after it, but lines already added stay.
            Try
                supplyName = response.Pdu.VbList(15).Value.ToString
                supplyPartNumber = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = response.Pdu.VbList(16).Value.ToString
                supplyColor = _dh.Color_Cyan
                ' The detail line holds eleven pipe-separated fields; part number and extra are
                ' always empty here.
                _detailLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(124) + CStr(totalPages) + Chr(124) + supplyName + Chr(124) + supplyPartNumber + Chr(124) + supplyExtra + Chr(124) + supplyType + Chr(124) + CStr(supplyLevel) + Chr(124) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, sysDescription, deviceModel, deviceId, supplyType, supplyColor, supplyName, colorPages, supplyPartNumber, supplyLevel)

                supplyName = response.Pdu.VbList(17).Value.ToString
                supplyPartNumber = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = response.Pdu.VbList(18).Value.ToString
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(124) + CStr(totalPages) + Chr(124) + supplyName + Chr(124) + supplyPartNumber + Chr(124) + supplyExtra + Chr(124) + supplyType + Chr(124) + CStr(supplyLevel) + Chr(124) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, sysDescription, deviceModel, deviceId, supplyType, supplyColor, supplyName, colorPages, supplyPartNumber, supplyLevel)

                supplyName = response.Pdu.VbList(19).Value.ToString
                supplyPartNumber = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = response.Pdu.VbList(20).Value.ToString
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(124) + CStr(totalPages) + Chr(124) + supplyName + Chr(124) + supplyPartNumber + Chr(124) + supplyExtra + Chr(124) + supplyType + Chr(124) + CStr(supplyLevel) + Chr(124) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, sysDescription, deviceModel, deviceId, supplyType, supplyColor, supplyName, colorPages, supplyPartNumber, supplyLevel)

                supplyName = response.Pdu.VbList(21).Value.ToString
                supplyPartNumber = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = response.Pdu.VbList(22).Value.ToString
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName + Chr(124) + _deviceSerial + Chr(124) + currentDate + Chr(124) + deviceId + Chr(124) + CStr(totalPages) + Chr(124) + supplyName + Chr(124) + supplyPartNumber + Chr(124) + supplyExtra + Chr(124) + supplyType + Chr(124) + CStr(supplyLevel) + Chr(124) + supplyColor)
                ' Black passes totalPages to SaveSupplyLevel, where the three colour toners pass
                ' colorPages.
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, sysDescription, deviceModel, deviceId, supplyType, supplyColor, supplyName, totalPages, supplyPartNumber, supplyLevel)

            Catch err As Exception

                ' The entry is framed by blank lines and records a tagged heading, the host and
                ' the message before GravaLogError is called.
                _errorLog.Add(vbNullString)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + Chr(29) + " Toner em GetData (PollDevice38)")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + " | " + host)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + " | " + err.Message)
                _errorLog.Add(vbNullString)
                GravaLogError()

            End Try

            ' Alerts come from this class's own GetDeviceAlerts, using only the connection
            ' settings.
            Alertas = GetDeviceAlerts(host, community, protocolVersion)

            ' Events come from _deviceEvents and also receive the deviceId, name, serial and total
            ' page count read above.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, protocolVersion, deviceId, _deviceName, _deviceSerial, totalPages)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
            Try

                WriteXMLData(host, community, protocolVersion, deviceModel, sysDescription, deviceId, currentDate)
                ' extraInfo is still empty at this point, and counterValue is the raw text at
                ' position 2, the same value totalPages was converted from.
                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, deviceModel, sysDescription, deviceId, extraInfo, counterValue, statusText, firstHexValue, secondHexValue, host, sysObjectId, systemCode, operatorName)

            Catch err As Exception

                _errorLog.Add(vbNullString)
                ' This heading has no host line, unlike the toner and SNMP entries.
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + Chr(29) + " Dados XML em GetData (PollDevice38)")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + " | " + err.Message)
                _errorLog.Add(vbNullString)
                GravaLogError()

            End Try

        Catch err As SnmpException

            ' Reached for an SnmpException from the request or from any step outside the two inner
            ' Try blocks; the steps after the point of failure don't run for this poll.
            _errorLog.Add(vbNullString)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + Chr(29) + " SNMP em GetData (PollDevice38)")
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + " | " + host)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") + " | " + err.Message)
            _errorLog.Add(vbNullString)
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
