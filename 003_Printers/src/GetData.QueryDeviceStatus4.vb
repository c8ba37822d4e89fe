Imports SnmpSharpNet
Imports System.Management
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net

Partial Public Class GetData

    Private Sub QueryDeviceStatus4(address As String, community As String, version As String, flag As Boolean)
        Try
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            Dim response As Object
            Dim request As Pdu
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82392851))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82397360))
            request.VbList.Add(ResourceStrings.GetString(82397317))
            request.VbList.Add(ResourceStrings.GetString(82397317))
            request.VbList.Add(ResourceStrings.GetString(82397317))
            request.VbList.Add(ResourceStrings.GetString(82397575))
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim statusText As String = String.Empty
            Select Case CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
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
            Dim value0 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceId As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value3 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value4 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim text5 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim text6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter1 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter2 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter3 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim column20 As Integer = 0
            Dim columnSum As Integer = 0
            Dim column26 As Integer = 0
            Dim supplyData As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim sourceTag As String = ResourceStrings.GetString(82391832)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82436922) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437538) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437526) + CStr(counter3))
            Try
                Dim slot As String = ResourceStrings.GetString(82391830)
                Dim productCode As String = CStr(_dh.Spl_Serial_Doc)
                Dim supplyCode As String = ResourceStrings.GetString(82392178)
                Dim description As String = _dh.Toner
                Dim level As Integer = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                Dim color As String = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + slot + ResourceStrings.GetString(82438990) + productCode + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, sourceTag, deviceId, description, color, slot, counter1, productCode, level)
                description = _dh.Drum_Photoconductor
                slot = ResourceStrings.GetString(82395878)
                productCode = CStr(_dh.Spl_Serial_Doc)
                color = _dh.Color_Black
                supplyCode = ResourceStrings.GetString(82392178)
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + slot + ResourceStrings.GetString(82438990) + productCode + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, sourceTag, deviceId, description, color, slot, counter1, productCode, level)
                description = _dh.Laser
                slot = ResourceStrings.GetString(82392282)
                productCode = CStr(_dh.Spl_Serial_Doc)
                color = _dh.Color_Na
                supplyCode = ResourceStrings.GetString(82392178)
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + slot + ResourceStrings.GetString(82438990) + productCode + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, sourceTag, deviceId, description, color, slot, counter1, productCode, level)
                description = _dh.Fuser
                slot = ResourceStrings.GetString(82397805)
                productCode = CStr(_dh.Spl_Serial_Doc)
                color = _dh.Color_Na
                supplyCode = ResourceStrings.GetString(82392178)
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + slot + ResourceStrings.GetString(82438990) + productCode + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, sourceTag, deviceId, description, color, slot, counter1, productCode, level)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Try
                If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If
                Dim reportFile As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + String.Join("_", deviceId.Split(Path.GetInvalidFileNameChars()))
                Using client As New DeviceWebClient(New System.Net.Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, address, StringComparison.OrdinalIgnoreCase))))
                    client.DownloadFile(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82396159), reportFile)
                End Using
                Dim lines As New ArrayList
                lines.Clear()
                Dim culture As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                Using objReader As New StreamReader(reportFile, System.Text.Encoding.GetEncoding(culture.TextInfo.ANSICodePage))
                    Do While Not objReader.EndOfStream
                        lines.Add(objReader.ReadLine)
                    Loop
                End Using
                If lines.Count > 1 Then
                    Dim fields() As String = lines.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(CChar(","))
                    column20 = CInt(fields(20).Trim)
                    columnSum = CInt(fields(29).Trim) + CInt(fields(30).Trim) + CInt(fields(31).Trim)
                    column26 = CInt(fields(26).Trim)
                End If
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82397900) + CStr(column20))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437499) + CStr(column26))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + deviceId + ResourceStrings.GetString(82437485) + CStr(columnSum))
                Try
                    File.Delete(reportFile)
                Catch
                End Try
            Catch
            End Try
            Try
                WriteXMLData(address, community, version, sourceTag, value0, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceTag, value0, deviceId, value2, value4, statusText, text6, text5, address, value3, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceId, _deviceName, _deviceSerial, counter1)
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
