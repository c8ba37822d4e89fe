' Polls one printer over SNMP for a fixed set of values, then turns them into report lines and
' inventory fields and stores them. The method picks the protocol version from a name, sends one
' Get request with ten variable entries, and reads the reply by position, so the order of the adds
' fixes what each index means. It rebuilds the shared _reportLines and _detailLines lists on each
' call and reads _deviceName and _deviceSerial, which this method does not set. Protocol errors
' and storage errors each go to _errorLog and then to GravaLogError.
Imports TorneRo.Resources.DataBase
Imports SnmpSharpNet
Partial Public Class GetData

    Private Sub QueryPrinterCounters(ByVal agentHost As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        ' These are declared outside the Try blocks, so each keeps its default of 0 when its parse
        ' below fails, and the difference then uses 0 for that side.
        Dim firstCounter, secondCounter As Integer
        _logger.TraceLog(agentHost, ResourceStrings.GetString(82345601))
        Try
            Dim response As Object
            Dim request As Pdu
            Dim statusText, timestamp, counterValue, statusCode As String
            Dim agentParams As AgentParameters
            Dim versionText, firstValue, readingType As String
            Dim communityString As New OctetString(community)
            ' Logs a fixed mask after the label instead of the community text.
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345563) & "****")
            agentParams = New AgentParameters(communityString)
            Dim defaultValue1 As String = ResourceStrings.GetString(82443000)
            Dim defaultValue2 As String = ResourceStrings.GetString(82437233)
            ' Taken once, so every report line and the saved record share one timestamp, while
            ' error entries each format a fresh Date.Now.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Both lists are class state, and clearing them here means they hold only this
            ' device's output after the call.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Upper-cased and trimmed before matching, so letter case and surrounding spaces in
            ' versionName do not affect the match against the three resource names.
            versionText = versionName.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    ' This packet only fills the slot until the request below replaces response
                    ' with the reply; because response is Object, its members are resolved at run
                    ' time.
                    response = New SnmpV1Packet
                    _logger.TraceLog(agentHost, ResourceStrings.GetString(82345559))
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                    _logger.TraceLog(agentHost, ResourceStrings.GetString(82345529))
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
                    _logger.TraceLog(agentHost, ResourceStrings.GetString(82345515))
            End Select
            Dim agentAddress As New IpAddress(agentHost)
            ' Targets port 161 with a 2000 ms timeout and 2 retries, per SnmpSharpNet's
            ' UdpTarget(peer, port, timeout, retry).
            Dim target As New UdpTarget(agentAddress, 161, 2000, 2)
            request = New Pdu(PduType.Get)
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345501))
            ' The reply is read by position, so the first add here is VbList(0) below, the ninth
            ' is VbList(8) and the tenth is VbList(9); inserting or removing an add shifts every
            ' later index.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345479))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82345953))
            Try
                response = target.Request(request, agentParams)
            Finally
                ' Closing in Finally releases the socket even when the request throws, and an
                ' SnmpException then reaches the outer handler.
                target.Close()
            End Try
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345914))
            firstValue = response.VbList(0).Value.ToString
            readingType = ResourceStrings.GetString(82433345)
            Dim secondValue As String = response.VbList(1).Value.ToString
            Dim thirdValue As String = response.VbList(2).Value.ToString
            statusText = String.Empty
            statusCode = response.VbList(3).Value.ToString
            ' Maps the fourth reply value to one of five texts by exact string comparison, and any
            ' other code leaves statusText empty.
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
            counterValue = response.VbList(4).Value.ToString
            Dim emptyValue As String = String.Empty
            ' A resource-defined substring is stripped from the value's text before HexToString
            ' decodes it.
            Dim decodedText1 As String = HexToString(response.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(response.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345890))
            Dim difference As Integer
            Try
                ' CInt throws on non-numeric text or on values beyond Integer range; the catch
                ' logs the message, skips this report line and leaves firstCounter at 0.
                firstCounter = CInt(response.VbList(8).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & counterValue & ResourceStrings.GetString(82436922) & CStr(firstCounter))
            Catch ex As Exception
                _logger.TraceLog(agentHost, ex.Message)
            End Try
            Try
                secondCounter = CInt(response.VbList(9).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & counterValue & ResourceStrings.GetString(82443894) & CStr(secondCounter))
            Catch ex As Exception
                _logger.TraceLog(agentHost, ex.Message)
            End Try
            Try
                ' Example: a first counter of 1500 with a second that failed to parse gives 1500 -
                ' 0 = 1500; an Integer overflow here is caught in the same way as the parse
                ' errors.
                difference = firstCounter - secondCounter
                ' Each report line joins name, serial, timestamp and the fifth reply value with
                ' the same separator, then adds a per-counter label and number.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & counterValue & ResourceStrings.GetString(82443870) & CStr(difference))
            Catch ex As Exception
                _logger.TraceLog(agentHost, ex.Message)
            End Try
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345870))
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345847))
            _logger.TraceLog(agentHost, ResourceStrings.GetString(82345811))
            ' If WriteXMLData throws, SaveInventoryReport is not reached, and neither is stored.
            Try
                WriteXMLData(agentHost, community, versionName, readingType, firstValue, counterValue, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, readingType, firstValue, counterValue, emptyValue, thirdValue, statusText, decodedText1, decodedText2, agentHost, secondValue, defaultValue1, defaultValue2)
            Catch ex As Exception
                ' The entry is framed by the same marker line before and after, and each inner
                ' line is prefixed with the current time.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is handled here, including one raised by the request; other
            ' exception types raised outside the inner handlers propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            ' Unlike the storage-error entry, this one also records agentHost.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & agentHost)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
