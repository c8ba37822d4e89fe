Imports System.Net
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Text.RegularExpressions

Partial Public Class GetData
#Region "Private Methods"


    Private Sub QueryDevice14(address As String, community As String, version As String, flag As Boolean)
        Try
            Dim result As Object
            Dim requestPdu As Pdu
            Dim deviceId, timestamp, statusText, statusCode As String
            Dim lineIndex, fieldIndex As Integer
            Dim agentParams As AgentParameters
            Dim pageCount As Integer
            Dim modelName, manufacturer, versionText As String
            Dim fields() As String
            Dim pageContent, lines() As String
            Dim webCounter As Integer
            Dim supplyDescription As String
            Dim supplyLevel As Integer
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim reservedValue1 As String = ResourceStrings.GetString(82439336)
            Dim reservedValue2 As String = ResourceStrings.GetString(82437233)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = version.ToUpper().Trim()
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
            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386131))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357710))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357666))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            modelName = result.Pdu.VbList(0).Value.ToString()
            manufacturer = ResourceStrings.GetString(82433409)
            Dim oidValue1 As String = result.Pdu.VbList(1).Value.ToString()
            Dim oidValue2 As String = result.Pdu.VbList(2).Value.ToString()
            statusText = String.Empty
            statusCode = result.Pdu.VbList(3).Value.ToString()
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
            deviceId = result.Pdu.VbList(4).Value.ToString()
            Dim oidValue5 As String = result.Pdu.VbList(5).Value.ToString()
            Dim decodedValue6 As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue7 As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            pageCount = CInt(result.Pdu.VbList(8).Value.ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
            Try
                Dim firstCounter As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
                Dim secondCounter As Integer = CInt(result.Pdu.VbList(10).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & secondCounter)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & firstCounter)
                Try
                    Dim client As WebClient = New DeviceWebClient(Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslErrors As System.Net.Security.SslPolicyErrors) sslErrors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(CType(sender, HttpWebRequest).RequestUri.Host, address.Trim(), StringComparison.OrdinalIgnoreCase)))
                    pageContent = client.DownloadString(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82354785))
                    lines = pageContent.Split(vbCr)
                    For lineIndex = 0 To lines.Count() - 1
                        _logger.TraceLog(deviceId, ResourceStrings.GetString(82387461) & CStr(lineIndex) & ResourceStrings.GetString(82387955) & lines(lineIndex))
                    Next

                    webCounter = 0
                    fields = Regex.Replace(pageContent, ResourceStrings.GetString(82402011), ResourceStrings.GetString(82414465)).Replace(ResourceStrings.GetString(82402756), ResourceStrings.GetString(82414465)).Replace(ResourceStrings.GetString(82402756), String.Empty).Trim().Split("|"c)
                    For fieldIndex = 0 To fields.Count() - 1
                        If fields(fieldIndex).ToLower().Contains(ResourceStrings.GetString(82354765)) Then
                            webCounter = fields(fieldIndex + 1)
                        End If
                    Next

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & webCounter)
                Catch webEx As Exception
                    _logger.TraceLog(deviceId, webEx.Message)
                End Try
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                supplyDescription = result.Pdu.VbList(11).Value.ToString()
                Dim emptyField1 As String = String.Empty
                Dim emptyField2 As String = String.Empty
                Dim supplyType As String = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(12).Value.ToString())
                Dim supplyColor As String = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & emptyField1 & ResourceStrings.GetString(82438990) & emptyField2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, modelName, manufacturer, deviceId, _dh.Toner, _dh.Color_Black, supplyDescription, pageCount, _dh.Spl_Serial_Doc, supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceId, _deviceName, _deviceSerial, pageCount)
            Try
                WriteXMLData(address, community, version, manufacturer, modelName, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, modelName, deviceId, oidValue5, oidValue2, statusText, decodedValue6, decodedValue7, address, oidValue1, reservedValue1, reservedValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch [error] As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & [error].Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


#End Region


End Class
