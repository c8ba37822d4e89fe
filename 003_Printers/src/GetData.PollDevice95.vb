Imports SnmpSharpNet
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions

Partial Public Class GetData

    Private Sub PollDevice95(ByVal address As String, ByVal communityName As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim packet As Object
            Dim pdu As Pdu
            Dim result As String
            Dim readTime As String
            Dim result3 As String
            Dim total As Integer
            Dim statusCode As String
            Dim tentas, j As Integer
            Dim param As AgentParameters
            Dim ips As String
            Dim aly As String
            Dim firstCount, secondCount As Integer
            Dim read As String()
            Dim res As String
            Dim div As String()
            Dim webCount As Integer
            Dim detail As String
            Dim statuspc As Integer
            Dim community As OctetString = New OctetString(communityName)
            param = New AgentParameters(community)
            Dim datidc As String = ResourceStrings.GetString(82439336)
            Dim computer As String = ResourceStrings.GetString(82437233)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim readDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim ip As IpAddress = New IpAddress(address)
            Dim target As UdpTarget = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82386131))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82357710))
            pdu.VbList.Add(ResourceStrings.GetString(82357666))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                packet = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            ips = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            aly = ResourceStrings.GetString(82433409)
            Dim result1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim result2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            result3 = String.Empty
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    result3 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    result3 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    result3 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    result3 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    result3 = ResourceStrings.GetString(82436943)
            End Select
            result = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim result5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim hexText1 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText2 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            total = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + result + ResourceStrings.GetString(82436922) + CStr(total))
            Try
                firstCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                secondCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                If total < (firstCount + secondCount) And _deviceName.Equals(ResourceStrings.GetString(82348032)) Then
                    total = firstCount + secondCount
                End If
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + result + ResourceStrings.GetString(82437538) + CStr(secondCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + result + ResourceStrings.GetString(82437526) + CStr(firstCount))
                Try
                    Dim cliente5 As New DeviceWebClient(Function(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal errors As SslPolicyErrors) errors = SslPolicyErrors.None OrElse
                        (TypeOf sender Is System.Net.HttpWebRequest AndAlso String.Equals(DirectCast(sender, System.Net.HttpWebRequest).RequestUri.Host, address, StringComparison.OrdinalIgnoreCase)))

                    res = cliente5.DownloadString(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82354785))

                    div = res.Split(ControlChars.Cr)
                    For tentas = 0 To div.Count - 1
                        _logger.TraceLog(result, ResourceStrings.GetString(82387461) + CStr(tentas) + ResourceStrings.GetString(82387955) + div(tentas))
                    Next

                    webCount = 0
                    Dim r As Regex = New Regex(ResourceStrings.GetString(82402011))
                    ' Replace the matched text in the InputText using the replacement pattern
                    Dim Resul As String = r.Replace(res, ResourceStrings.GetString(82414465))
                    Resul = Resul.Replace(ResourceStrings.GetString(82402756), ResourceStrings.GetString(82414465))
                    Resul = Resul.Replace(ResourceStrings.GetString(82402756), String.Empty)
                    Resul = Resul.Trim

                    read = Resul.Split("|"c)
                    For j = 0 To read.Count - 1
                        If read(j).ToLower.Contains(ResourceStrings.GetString(82354765)) = True Then
                            webCount = CInt(read(j + 1))
                        End If
                    Next

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + result + ResourceStrings.GetString(82437485) + CStr(webCount))

                Catch ex As Exception

                End Try

            Catch ex1 As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex1.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                detail = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim toner As String = String.Empty
                Dim color As String = String.Empty
                Dim tonerLevel As String = Me._dh.Toner
                statuspc = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim colorBlack As String = Me._dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + result + ResourceStrings.GetString(82438990) + CStr(total) + ResourceStrings.GetString(82438990) + detail + ResourceStrings.GetString(82438990) + toner + ResourceStrings.GetString(82438990) + color + ResourceStrings.GetString(82438990) + tonerLevel + ResourceStrings.GetString(82438990) + CStr(statuspc) + ResourceStrings.GetString(82438990) + colorBlack)

                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, ips, aly, result, Me._dh.Toner, Me._dh.Color_Black, detail, total, CStr(Me._dh.Spl_Serial_Doc), statuspc)
            Catch ex1 As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex1.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(address, communityName, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(address, communityName, versionText, result, _deviceName, _deviceSerial, total)
            Try
                WriteXMLData(address, communityName, versionText, aly, ips, result, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, aly, ips, result, result5, result2, result3, hexText1, hexText2, address, result1, datidc, computer)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpError As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + snmpError.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
