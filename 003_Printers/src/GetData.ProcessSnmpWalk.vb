Imports System.Net
Imports System.Net.Security
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub ProcessSnmpWalk(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82439333)

            Dim captureDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            Dim snmpVersionLabel As String = ResourceStrings.GetString(82391832)

            Dim deviceModel As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82386066))
            Dim supplyName As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82390088))
            Dim infoText1 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82392673))
            Dim infoText5 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82439233))
            Dim infoText2 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442456))
            Dim infoText3 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436163))
            Dim infoText4 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436187))

            Dim statusText As String = String.Empty
            Dim statusCode As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442432))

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

            Dim totalCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82439498))
            Dim partCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392781))
            Dim baseCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392361))

            If (partCount + baseCount).Equals(totalCount) Then
            Else
                partCount = totalCount - baseCount
            End If

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443894) + CStr(baseCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443870) + CStr(partCount))

            QueryInkLevels(deviceIp, community, versionText, deviceModel, supplyName, baseCount, partCount)

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, supplyName, _deviceName, _deviceSerial, totalCount)

            Try
                WriteXMLData(deviceIp, community, versionText, snmpVersionLabel, deviceModel, supplyName, captureDate)
                SaveInventoryReport(_deviceName, _deviceSerial, captureDate, snmpVersionLabel, deviceModel, supplyName, infoText1, infoText2, statusText, infoText3, infoText4, deviceIp, infoText5, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub ProcessCsvDownload(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim communityOctet As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityOctet)
            Dim snmpResult As Object = Nothing

            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82439333)

            Dim captureDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    snmpResult = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    snmpResult = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    snmpResult = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(deviceIp)

            Dim udpTarget As New SnmpSharpNet.UdpTarget(targetAddress, 161, 2000, 1)

            Dim requestPdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82396021))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                snmpResult = udpTarget.Request(requestPdu, agentParams)
            Finally
                udpTarget.Close()
            End Try

            Dim statusText As String = String.Empty
            Dim statusCode As String = snmpResult.Pdu.VbList(7).Value.ToString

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

            Dim totalCount As Integer = CInt(snmpResult.Pdu.VbList(8).Value.ToString)
            Dim partCount As Integer = 0
            Dim baseCount As Integer = 0
            Dim pendingCount As Integer = 0

            Dim snmpVersionLabel As String = ResourceStrings.GetString(82391832)
            Dim deviceModel As String = snmpResult.Pdu.VbList(0).Value.ToString
            Dim supplyName As String = snmpResult.Pdu.VbList(1).Value.ToString
            Dim infoText1 As String = snmpResult.Pdu.VbList(2).Value.ToString
            Dim infoText5 As String = snmpResult.Pdu.VbList(3).Value.ToString
            Dim infoText2 As String = snmpResult.Pdu.VbList(4).Value.ToString
            Dim infoText3 As String = snmpResult.Pdu.VbList(5).Value.ToString
            Dim infoText4 As String = snmpResult.Pdu.VbList(6).Value.ToString

            Try
                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim csvPrefix As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135)
                Dim csvFolder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(csvPrefix + "_"))
                Dim csvPath As String = System.IO.Path.GetFullPath(csvPrefix + supplyName)

                If String.Equals(System.IO.Path.GetDirectoryName(csvPath), csvFolder, StringComparison.OrdinalIgnoreCase) Then
                    Using client As New DeviceWebClient(Function(sender, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(CType(sender, HttpWebRequest).RequestUri.Host, deviceIp, StringComparison.OrdinalIgnoreCase)))
                        client.DownloadFile(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82396159), csvPath)
                    End Using

                    Dim fileLines As New ArrayList
                    fileLines.Clear()

                    Dim fileCulture As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

                    Dim reader As New System.IO.StreamReader(csvPath, System.Text.Encoding.GetEncoding(fileCulture.TextInfo.ANSICodePage))

                    Do While Not (reader.EndOfStream)
                        fileLines.Add(reader.ReadLine())
                    Loop

                    reader.Close()
                    reader.Dispose()

                    Dim fields() As String
                    If fileLines.Count > 1 Then
                        fields = fileLines(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                        baseCount = CInt(fields(10).Trim)
                        partCount = CInt(fields(9).Trim)
                        Try
                            pendingCount = CInt(fields(69).Trim)
                        Catch
                        End Try

                        QueryTonerLevels(deviceIp, community, versionText, deviceModel, supplyName, totalCount, partCount)
                    End If
                    Try
                        System.IO.File.Delete(csvPath)
                    Catch
                    End Try
                End If

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443894) + CStr(baseCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443870) + CStr(partCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82437485) + CStr(pendingCount))

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, supplyName, _deviceName, _deviceSerial, totalCount)

            Try
                WriteXMLData(deviceIp, community, versionText, snmpVersionLabel, deviceModel, supplyName, captureDate)
                SaveInventoryReport(_deviceName, _deviceSerial, captureDate, snmpVersionLabel, deviceModel, supplyName, infoText1, infoText2, statusText, infoText3, infoText4, deviceIp, infoText5, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub ProcessSnmpTable(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            DeviceHomolog = String.Empty

            Dim statusText, supplyName, captureDate As String
            Dim totalCount, partCount As Integer
            Dim deviceModel As String
            Dim baseCount, baseSingle, partSingle As Integer
            Dim snmpVersionLabel As String
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)

            captureDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            statusText = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442432))

            Select Case statusText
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

            totalCount = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82439498))
            baseCount = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392361)) + QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392827))
            partCount = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392781)) + QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392735))
            baseSingle = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392361))
            partSingle = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82392781))

            Dim singleSum As Integer = baseSingle + partSingle
            Dim combinedCount As Integer = partCount + baseCount

            snmpVersionLabel = ResourceStrings.GetString(82391832)
            deviceModel = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82386066))
            supplyName = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82390088))

            Dim infoText1 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82392673))
            Dim infoText5 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82439233))
            Dim infoText2 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442456))
            Dim infoText3 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436163))
            Dim infoText4 As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436187))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443894) + CStr(baseCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443870) + CStr(partCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82380239) + CStr(singleSum))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82380222) + CStr(baseSingle))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82380196) + CStr(partSingle))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + captureDate + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82443833) + CStr(combinedCount))

            QueryInkLevels(deviceIp, community, versionText, deviceModel, supplyName, totalCount, partCount)

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, supplyName, _deviceName, _deviceSerial, totalCount)

            Try
                WriteXMLData(deviceIp, community, versionText, snmpVersionLabel, deviceModel, supplyName, captureDate)
                SaveInventoryReport(_deviceName, _deviceSerial, captureDate, snmpVersionLabel, deviceModel, supplyName, infoText1, infoText2, statusText, infoText3, infoText4, deviceIp, infoText5, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
