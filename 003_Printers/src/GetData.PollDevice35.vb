' Polls one printer over SNMP and turns its replies into counter report lines, supply detail
' lines, supply-level records, alerts and an inventory record, all inside the partial GetData
' class. PollDevice35 sends one Get request for seven values and reads them back by index. It then
' runs further single-value queries through QueryValueText and QueryValueInt for the serial
' number, the five counters and the toner and drum levels. It shares class state: it clears and
' refills _reportLines and _detailLines, puts _deviceName and _deviceSerial at the start of every
' line, and assigns Alertas and Eventos. Toner and drum each sit in their own try block, so a
' failure in one still lets the other, the alerts and the inventory save run.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "DeclarationsPrivate"

#End Region

#Region "NetPort"
    ''' <summary>
    ''' Only SnmpException is caught at this level. Other exceptions raised outside the inner try
    ''' blocks propagate to the caller, for example a MissingMemberException from a late-bound
    ''' CallByName read or an exception from the alert calls.
    ''' </summary>
    Private Sub PollDevice35(ByVal ipaddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, ResourceStrings.GetString(82339181))

            Dim printerModel As String
            Dim response As Object
            Dim contadorTotal As String
            Dim pdu As SnmpSharpNet.Pdu
            Dim statusText As String
            Dim contadorTotalValue As Integer
            Dim description As String
            Dim deviceType As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim versionText As String
            Dim tonerSerial As String
            Dim tonerName As String
            Dim tonerLevel As Integer
            Dim tonerColor As String
            Dim drumSerial As String
            Dim drumName As String
            Dim drumLevel As Integer
            Dim drumColor As String
            Dim readingDate As String
            Dim value1 As String
            Dim value2 As String
            Dim printerSN As String
            Dim decodedText1 As String
            Dim decodedText2 As String
            Dim tonerPartNumber As String
            Dim tonerDescription As String
            Dim drumPartNumber As String
            Dim drumDescription As String

            ' The community text is wrapped in an OctetString to build the agent parameters. The
            ' protocol version is set further down, once the version text has been matched.
            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)

            ' contadorTotal holds the current time formatted with a resource pattern, not a count.
            ' It is the timestamp field of every report and detail line and is also passed to
            ' WriteXMLData and SaveInventoryReport. readingDate uses a second pattern and goes
            ' only to SaveSupplyLevel.
            contadorTotal = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared across polls. Clearing them first means a
            ' completed call leaves only this device's lines in them. An exception that ends the
            ' method early leaves whatever was added up to that point.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match ignore case and surrounding spaces. If none
            ' of the three cases matches, Version keeps the value it had when AgentParameters was
            ' constructed.
            versionText = snmpVersion.ToUpper().Trim()

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(ipaddress)
            ' The UdpTarget constructor arguments give port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            ' Seven bindings are added to a single Get request. The reads below use indexes 0
            ' through 6 of the response.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82339158))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))

            ' Close is in Finally so the UDP target is released even when Request throws, for
            ' example on a timeout. An SnmpException from here goes to the outer handler.
            Try
                response = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, ResourceStrings.GetString(82339106))

            ' The response is typed as Object, so CallByName resolves the member names from
            ' resource strings at run time. Index 0 is passed to the middle member, and ToString
            ' gives the text. Lines below repeat this chain with indexes 1 to 6.
            description = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, description)

            ' deviceType is a fixed resource string, not a value read from the device. It is
            ' logged and passed to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            deviceType = ResourceStrings.GetString(82335435)

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, deviceType)

            value1 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, value1)

            value2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, value2)

            ' statusText starts empty, so any code outside the five cases below leaves it empty.
            ' That empty text is then logged and saved in the inventory record.
            statusText = String.Empty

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

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, statusText)

            printerModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, printerModel)

            ' The serial number comes from a separate helper query rather than from the batched
            ' response.
            printerSN = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82339095))

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, printerSN)

            ' A resource substring is removed from the index 5 text before HexToString converts
            ' it. Index 6 below gets the same treatment.
            decodedText1 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, decodedText1)

            decodedText2 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, decodedText2)

            _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, ResourceStrings.GetString(82339559))

            ' Five counters are read one by one. contadorTotalValue is also reused in each detail
            ' line, in both SaveSupplyLevel calls and in the events call.
            contadorTotalValue = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82338528))
            Dim faxPages As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82337935))
            Dim monoImpressions As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82337873))
            Dim monoPagesPrinted As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82338293))
            Dim pagesComplex As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82337827))

            ' Each of the five lines repeats device name, device serial, timestamp and model,
            ' separated by the same resource string. A per-counter resource string comes before
            ' the value, so the lines differ only in that tail.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82436922) + contadorTotalValue.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82437526) + faxPages.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82437538) + monoImpressions.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82437499) + monoPagesPrinted.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82437485) + pagesComplex.ToString())

            Try
                tonerSerial = String.Empty
                tonerPartNumber = String.Empty
                tonerDescription = String.Empty
                tonerName = String.Empty
                tonerLevel = 0
                tonerColor = String.Empty
                ' The supply name and color come from _dh, not from the device.
                tonerName = _dh.Toner
                tonerSerial = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442369))
                ' The level is current divided by maximum, times 100. VB's / operator yields a
                ' Double, and CInt rounds half to even: 30/120*100 = 25, and 1/8*100 = 12.5
                ' becomes 12. A maximum of 0 gives Infinity or NaN, so CInt throws
                ' OverflowException, which the Catch below handles.
                tonerLevel = CInt(QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442309)) / QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442339)) * 100)
                tonerColor = _dh.Color_Black
                ' Part number and description are never filled, so those detail fields and the
                ' part number passed to SaveSupplyLevel stay empty.
                tonerDescription = String.Empty
                ' The detail line is added before SaveSupplyLevel. If the save throws, the line
                ' stays in the list and only a trace is written.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82438990) + contadorTotalValue.ToString() + ResourceStrings.GetString(82438990) + tonerSerial + ResourceStrings.GetString(82438990) + tonerPartNumber + ResourceStrings.GetString(82438990) + tonerDescription + ResourceStrings.GetString(82438990) + tonerName + ResourceStrings.GetString(82438990) + tonerLevel.ToString() + ResourceStrings.GetString(82438990) + tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, description, deviceType, printerModel, tonerName, tonerColor, tonerSerial, contadorTotalValue, tonerPartNumber, tonerLevel)
            Catch ex As Exception
                ' Any failure in the toner steps only writes a trace. Nothing is added to
                ' _errorLog, and the drum block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            Try
                drumSerial = String.Empty
                drumPartNumber = String.Empty
                drumDescription = String.Empty
                drumName = String.Empty
                drumLevel = 0
                drumColor = String.Empty
                drumName = _dh.Drum_Photoconductor
                drumSerial = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442279))
                ' This uses the same percentage formula with the drum values: 450/500*100 = 90. A
                ' zero maximum throws here too and ends only the drum block.
                drumLevel = CInt(QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442715)) / QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442745)) * 100)
                drumColor = _dh.Color_Black
                drumDescription = String.Empty
                ' The detail line has eleven fields joined by the same separator string. Its first
                ' five fields match the report lines plus the total counter, followed by serial,
                ' part number, description, name, level and color.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + contadorTotal + ResourceStrings.GetString(82438990) + printerModel + ResourceStrings.GetString(82438990) + contadorTotalValue.ToString() + ResourceStrings.GetString(82438990) + drumSerial + ResourceStrings.GetString(82438990) + drumPartNumber + ResourceStrings.GetString(82438990) + drumDescription + ResourceStrings.GetString(82438990) + drumName + ResourceStrings.GetString(82438990) + drumLevel.ToString() + ResourceStrings.GetString(82438990) + drumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, description, deviceType, printerModel, drumName, drumColor, drumSerial, contadorTotalValue, drumPartNumber, drumLevel)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344449) + ipaddress, ResourceStrings.GetString(82339606) + ex.Message)
            End Try

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from
            ' _deviceEvents, which also receives the model, name, serial and total counter.
            ' Neither call is inside an inner try.
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, printerModel, _deviceName, _deviceSerial, contadorTotalValue)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error block below runs.
                WriteXMLData(ipaddress, community, snmpVersion, deviceType, description, printerModel, contadorTotal)
                ' The text read at indexes 1, 2, 5 and 6, the status text and the serial number
                ' all end up here, together with the two extra resource fields read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, contadorTotal, deviceType, description, printerModel, printerSN, value2, statusText, decodedText1, decodedText2, ipaddress, value1, extraField1, extraField2)
            Catch ex As Exception
                ' The error entry is five lines: a framing line, then three timestamped lines for
                ' the header, the IP address and the message, then the framing line again.
                ' GravaLogError is called after _errorLog is filled.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipaddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The same five-line layout with a different header handles any SnmpException not
            ' caught by an inner block, such as one from the Get request, the helper queries or
            ' the alert calls.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82344944))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipaddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
