Option Strict Off
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub QueryDevice(as_ip As String, co_comu As String, co_ver As String, if_data As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320493))

        Try
            _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320450) & ResourceStrings.GetString(82414481) & co_ver)

            Dim communityString As New OctetString(co_comu)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            Dim processDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim processStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim packet As Object

            _reportLines.Clear()
            _detailLines.Clear()

            With agentParams
                Select Case co_ver.ToUpper.Trim()
                    Case ResourceStrings.GetString(82414588)
                        .Version = SnmpVersion.Ver1
                        packet = New SnmpV1Packet
                    Case ResourceStrings.GetString(82414568)
                        .Version = SnmpVersion.Ver2
                        packet = New SnmpV2Packet
                    Case ResourceStrings.GetString(82414564)
                        .Version = SnmpVersion.Ver3
                        packet = New SnmpV3Packet
                    Case Else
                End Select
            End With

            'Construct target
            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(as_ip)
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            Dim request As Pdu = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82370789))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82370678))

            _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320403))

            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82320391) & as_ip, ResourceStrings.GetString(82320856))

            Dim descriptionLabel As String = ResourceStrings.GetString(82427583)
            Dim contactLabel As String = ResourceStrings.GetString(82433432)

            Dim descriptionText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim uptimeText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim deviceType As String = String.Empty
            Dim objectIdText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case objectIdText
                Case ResourceStrings.GetString(82437027)
                    deviceType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceType = ResourceStrings.GetString(82436943)
            End Select

            Dim serialNumber As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim nickName As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).
                                 Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceTitle As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).
                                 Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelName As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).
                                 Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Try
                _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320835))

                Dim memoryValue As Integer, malfunction0Value As Integer, malfunctionValue As Integer, sheetsValue As Integer, dpoValue As Integer, deviceNameValue As Integer
                memoryValue = 0 : malfunction0Value = 0 : malfunctionValue = 0 : sheetsValue = 0 : dpoValue = 0 : deviceNameValue = 0

                Dim webClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, as_ip))
                Dim pageText As String = webClient.DownloadString(ResourceStrings.GetString(82389888) & as_ip & ResourceStrings.GetString(82405877)) _
                    .Replace(ResourceStrings.GetString(82401921), String.Empty).Replace(ResourceStrings.GetString(82411673), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty)

                webClient.Dispose()

                Dim folderMissing As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If folderMissing Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim filePath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Format(DateTime.Now, ResourceStrings.GetString(82414900))

                Dim writer As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(filePath, True)
                writer.Write(pageText)
                writer.Close()

                'Read Txt File
                Dim lines As ArrayList = New ArrayList
                lines.Clear()
                lines.AddRange(IO.File.ReadAllLines(filePath))

                For Each line As Object In lines
                    If line.ToString.Contains(ResourceStrings.GetString(82320807)) Then
                        Dim memoryParts() As String = line.ToString.Split(":"c)
                        memoryValue = CInt(memoryParts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82320774)) Then
                        Dim sheetParts() As String = line.ToString.Split(":"c)
                        sheetsValue = CInt(sheetParts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82320734)) Then
                        Dim nameParts() As String = line.ToString.Split(":"c)
                        deviceNameValue = CInt(nameParts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82320734)) Then
                        Dim nameParts() As String = line.ToString.Split(":"c)
                        deviceNameValue = CInt(nameParts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82320693)) Then
                        Dim malfunctionParts() As String = line.ToString.Split(":"c)
                        malfunctionValue = CInt(malfunctionParts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82320651)) Then
                        Dim malfunction0Parts() As String = line.ToString.Split(":"c)
                        malfunction0Value = CInt(malfunction0Parts(1))
                    End If

                    If line.ToString.Contains(ResourceStrings.GetString(82321120)) Then
                        Dim dpoParts As String() = line.ToString.Split(":"c)
                        dpoValue = CInt(dpoParts(1))
                    End If
                Next

                'Delete File
                Try
                    IO.File.Delete(filePath)
                    _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82321095))
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82321058) & ex.Message)
                End Try

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & memoryValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & malfunction0Value)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & malfunctionValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & deviceNameValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82406371) & sheetsValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82396728) & dpoValue)

                Dim supplyCode As String, supplyLabel As String, supplyPercent As Integer, supplyReference As String, supplyCounter As Integer

                supplyCode = String.Empty
                supplyLabel = String.Empty
                supplyPercent = 0
                supplyReference = String.Empty
                supplyCounter = 0

                _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82321016))

                Try
                    supplyLabel = QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82403079))
                    supplyCode = QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442369))
                    supplyReference = String.Empty
                    supplyCounter = memoryValue
                    supplyPercent = CInt(CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442309))) / CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442339))) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyLabel & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    SaveSupplyLevel(_deviceName, _deviceSerial, processStamp, descriptionLabel, contactLabel, serialNumber, _dh.Toner, _dh.Color_Black, supplyCode, memoryValue, supplyCounter, supplyLabel, supplyPercent)
                Catch ex As Exception
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    _logger.SPL_Error(serialNumber, ResourceStrings.GetString(82401029))
                    _logger.SPL_Error(serialNumber, ex.Message)
                End Try

                supplyCode = String.Empty
                supplyLabel = String.Empty
                supplyPercent = 0
                supplyReference = 0
                supplyCounter = 0
                Try
                    supplyCode = QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442279))

                    If supplyCode.Contains(ResourceStrings.GetString(82402819)) Then
                        Dim value() As String = supplyCode.Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82414465)).Split("|"c)
                        supplyLabel = value(1).Trim
                    End If
                    supplyReference = String.Empty
                    supplyCounter = memoryValue
                    supplyPercent = CInt(CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442715))) / CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442745))) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyLabel & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Drum_Photoconductor & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    SaveSupplyLevel(_deviceName, _deviceSerial, processStamp, descriptionLabel, contactLabel, serialNumber, _dh.Drum_Photoconductor, _dh.Color_Black, supplyCode, memoryValue, supplyCounter, supplyLabel, supplyPercent)
                Catch ex As Exception
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    _logger.SPL_Error(serialNumber, ResourceStrings.GetString(82401029))
                    _logger.SPL_Error(serialNumber, ex.Message)
                End Try

                supplyCode = String.Empty
                supplyLabel = String.Empty
                supplyPercent = 0
                supplyReference = 0
                supplyCounter = 0

                Try
                    supplyLabel = ResourceStrings.GetString(82413855)
                    supplyCode = QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82437954))
                    supplyReference = String.Empty
                    supplyCounter = memoryValue
                    supplyPercent = CInt(CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82437894))) / CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82437924))) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyLabel & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                    SaveSupplyLevel(_deviceName, _deviceSerial, processStamp, descriptionLabel, contactLabel, serialNumber, _dh.Fuser, _dh.Color_Na, supplyCode, memoryValue, supplyCounter, supplyLabel, supplyPercent)
                Catch ex As Exception
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    _logger.SPL_Error(serialNumber, ResourceStrings.GetString(82401029))
                    _logger.SPL_Error(serialNumber, ex.Message)
                End Try

                supplyCode = String.Empty
                supplyLabel = String.Empty
                supplyPercent = 0
                supplyReference = 0
                supplyCounter = 0
                Try
                    supplyLabel = ResourceStrings.GetString(82413855)
                    supplyCode = QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442932))
                    supplyReference = String.Empty
                    supplyCounter = memoryValue
                    supplyPercent = CInt(CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442856))) / CInt(QueryValueText(as_ip, co_comu, co_ver, ResourceStrings.GetString(82442902))) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyLabel & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Transfer_Roller & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                    SaveSupplyLevel(_deviceName, _deviceSerial, processStamp, descriptionLabel, contactLabel, serialNumber, _dh.Transfer_Roller, _dh.Color_Na, supplyCode, memoryValue, supplyCounter, supplyLabel, supplyPercent)
                Catch ex As Exception
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & processDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & memoryValue & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & supplyReference & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    _logger.SPL_Error(serialNumber, ResourceStrings.GetString(82401029))
                    _logger.SPL_Error(serialNumber, ex.Message)
                End Try

                WriteXMLData(as_ip, co_comu, co_ver, contactLabel, descriptionLabel, serialNumber, processDate)

                SaveInventoryReport(_deviceName, _deviceSerial, processDate, contactLabel, descriptionLabel, serialNumber, nickName, uptimeText, deviceType, deviceTitle, modelName, as_ip, descriptionText, extraField1, extraField2)

                Alertas = GetDeviceAlerts(as_ip, co_comu, co_ver)
                Eventos = _deviceEvents.GetDeviceAlerts(as_ip, co_comu, co_ver, serialNumber, _deviceName, _deviceSerial, memoryValue)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320998) & ex.Message)
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82320512) & as_ip, ResourceStrings.GetString(82320963) & ex.Message)
        End Try
    End Sub

End Class
