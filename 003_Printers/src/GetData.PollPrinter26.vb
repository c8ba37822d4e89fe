' Polls one printer over SNMP and turns its answers into report, supply-detail and inventory
' records. A single Get request carries seven OIDs, and their values are read back by position.
' Page counters and supply levels each come from a further call to QueryValueInt or
' QueryValueText. The shared lists _reportLines and _detailLines are cleared and then refilled for
' this printer. Each supply is also passed to SaveSupplyLevel, device alerts and events are
' gathered, and the general data goes to WriteXMLData and SaveInventoryReport, with failures
' written to _errorLog.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' strVersion is upper-cased and trimmed, then matched against three resource strings that pick
    ''' the SNMP version; strCommunity is used both for this method's request and for every
    ''' QueryValue call.
    ''' </summary>
    Private Sub PollPrinter26(ByVal ipAdd As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal blnIsTraceLogEnabled As Boolean)

        Try

            ' Every trace entry in this method uses the same prefix plus ipAdd as its key, so one
            ' printer's whole poll can be grouped in the log.
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, ResourceStrings.GetString(82339181))

            Dim deviceId As String
            Dim response As Object
            Dim dateText As String
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim counter1 As Integer
            Dim description As String
            Dim model As String
            Dim statusCode As String
            Dim Black As String
            Dim Toner As String
            Dim tonerPercent As Integer
            Dim tonerColor As String
            Dim drumLevel As String
            Dim drumType As String
            Dim drumPercent As Integer
            Dim drumColor As String
            Dim transactionDate As String
            Dim responseText1 As String
            Dim responseText2 As String
            Dim extraValue As String
            Dim decodedText1 As String
            Dim decodedText2 As String
            Dim tonerInfo As String
            Dim tonerComment As String
            Dim drumInfo As String
            Dim drumComment As String
            Dim community As New OctetString(strCommunity)
            Dim agentParams As New AgentParameters(community)
            Dim fileParam1 As String = ResourceStrings.GetString(82439336)
            Dim fileParam2 As String = ResourceStrings.GetString(82437233)

            ' dateText goes into the report and detail lines, while transactionDate, in a
            ' different format, is handed only to SaveSupplyLevel.
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            transactionDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' These lists are shared class state, so anything left from the previous printer is
            ' discarded here; callers must read them before polling the next device.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            ' If no case matches, agentParams keeps the version it was constructed with; the
            ' packet object created here is replaced by the result of Request anyway.
            Select Case strVersion.ToUpper.Trim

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

            Dim ipAddr As New SnmpSharpNet.IpAddress(ipAdd)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            ' The order of these seven OIDs matters, because the value reads below index the
            ' response by position 0 through 6.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82339158))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))

            ' The Finally closes the UDP target even when Request throws. The exception then
            ' reaches the outer handler, which catches only SnmpException.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, ResourceStrings.GetString(82339106))

            ' A late-bound chain of three property reads, the middle one indexed, yields the value
            ' at position 0; the same pattern with indices 1 to 6 fills the variables below.
            description = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, description)

            ' model is a fixed resource string, not a value read from the printer.
            model = ResourceStrings.GetString(82335435)
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, model)

            responseText1 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, responseText1)

            responseText2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, responseText2)

            statusText = String.Empty
            ' The raw status value at position 3 is translated by the Select below. Any code
            ' outside the five listed cases leaves statusText as the empty string set just above.
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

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

            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, statusText)

            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, deviceId)

            ' Fetched through its own request rather than the batched Get, and passed only to
            ' SaveInventoryReport.
            extraValue = QueryValueText(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82339095))
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, extraValue)

            ' A resource substring is removed from the raw value before HexToString decodes it;
            ' position 6 below is handled the same way.
            decodedText1 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, decodedText1)

            decodedText2 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, decodedText2)

            Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, ResourceStrings.GetString(82339559))

            ' Five counters, each read by a separate request. counter1 is reused in every detail
            ' line, both SaveSupplyLevel calls and the event lookup.
            counter1 = QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82338528))
            Dim counter2 As Integer = QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82337935))
            Dim counter3 As Integer = QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82337873))
            Dim counter4 As Integer = QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82338293))
            Dim counter5 As Integer = QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82344330))

            ' Each report line shares the prefix name, serial, date and deviceId, joined by the
            ' common separator; only the resource label in front of the counter differs.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437499) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counter5)

            '########################################
            'Black
            '########################################

            Try
                ' Every field is reset first, so nothing from an earlier value is reused if a
                ' query fails partway through.
                Black = String.Empty
                tonerInfo = String.Empty
                tonerComment = String.Empty
                Toner = String.Empty

                tonerPercent = 0
                tonerColor = String.Empty

                Toner = _dh.Toner
                Black = QueryValueText(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442369))

                ' The / operator yields a Double, so the ratio is not truncated. For example, 300
                ' of 1200 gives 25, and 1 of 8 gives 12.5, which CInt rounds to even as 12. A zero
                ' denominator gives an infinite or NaN quotient, CInt throws, and the catch below
                ' logs the error and skips this supply.
                tonerPercent = CInt(QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442309)) / QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442339)) * 100)
                tonerColor = _dh.Color_Black

                tonerComment = String.Empty

                ' Detail line field order: name, serial, date, deviceId, counter1, level text,
                ' info, comment, supply type, percent, color, all joined by the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & Black & ResourceStrings.GetString(82438990) & tonerInfo & ResourceStrings.GetString(82438990) & tonerComment & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & tonerPercent & ResourceStrings.GetString(82438990) & tonerColor)

                ' If SaveSupplyLevel throws, the detail line above has already been added, so a
                ' detail line can exist without its transaction.
                SaveSupplyLevel(_deviceName, _deviceSerial, transactionDate, description, model, deviceId, Toner, tonerColor, Black, counter1, tonerInfo, tonerPercent)

            Catch ex As Exception

                ' A failure here is only traced, so the drum block and the later steps still run.
                Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, ResourceStrings.GetString(82340654) & ex.Message)

            End Try

            '########################################
            'Drum
            '########################################

            Try
                ' The drum block mirrors the toner block, using its own OIDs for the level text
                ' and the two numbers that form the percentage.
                drumLevel = String.Empty
                drumInfo = String.Empty
                drumComment = String.Empty
                drumType = String.Empty
                drumPercent = 0
                drumColor = String.Empty

                drumType = _dh.Drum_Photoconductor
                ' As in the toner block, a failure in any query or in the percentage calculation
                ' skips both the detail line and the SaveSupplyLevel call.
                drumLevel = QueryValueText(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442279))
                drumPercent = CInt(QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442715)) / QueryValueInt(ipAdd, strCommunity, strVersion, ResourceStrings.GetString(82442745)) * 100)
                drumColor = _dh.Color_Black

                drumComment = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & drumInfo & ResourceStrings.GetString(82438990) & drumComment & ResourceStrings.GetString(82438990) & drumType & ResourceStrings.GetString(82438990) & drumPercent & ResourceStrings.GetString(82438990) & drumColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, transactionDate, description, model, deviceId, drumType, drumColor, drumLevel, counter1, drumInfo, drumPercent)

            Catch ex As Exception

                ' The drum failure is traced with its own resource message, which tells it apart
                ' from the toner failure in the log.
                Me._logger.TraceLog(ResourceStrings.GetString(82344347) & ipAdd, ResourceStrings.GetString(82339606) & ex.Message)

            End Try

            ' The two alert sources are stored in class members; the second also receives
            ' deviceId, name, serial and counter1 to describe the events.
            Alertas = GetDeviceAlerts(ipAdd, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAdd, strCommunity, strVersion, deviceId, _deviceName, _deviceSerial, counter1)

            '########################################

            'GRAVA DADOS 
            Try

                'Escreve Informações Gerais do Device
                WriteXMLData(ipAdd, strCommunity, strVersion, model, description, deviceId, dateText)

                ' responseText1, responseText2, the decoded texts and statusText appear in the
                ' inventory record only, not in the report or detail lines.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, model, description, deviceId, extraValue, responseText2, statusText, decodedText1, decodedText2, ipAdd, responseText1, fileParam1, fileParam2)

            Catch ex As Exception

                'LogError
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The error entry is bracketed by the same delimiter line, and each inner line is
                ' timestamped with the dateText format.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAdd)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            'LogError
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Only SnmpException is handled here, so any other exception thrown outside the inner
            ' Try blocks leaves this method. The entry differs from the inner one only by its
            ' message resource.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82344284))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAdd)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' Called after the entry is complete, in the same way as in the inner handler.
            GravaLogError()

        End Try

    End Sub


End Class
