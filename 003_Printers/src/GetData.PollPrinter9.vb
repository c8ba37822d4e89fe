Imports System.Net
Imports System.Net.Security
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollPrinter9(ByVal printerIp As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, ResourceStrings.GetString(82358185))
        Try
            Dim entry As Object
            Dim text4 As String
            Dim timeStamp As String
            Dim value0 As String
            Dim response As Object
            Dim requestPdu As Pdu
            Dim dateText As String
            Dim mappedText As String
            Dim counter1 As Integer
            Dim value3 As String
            Dim counter2 As Integer
            Dim queryValue1 As Integer
            Dim queryValue2 As Integer
            Dim pageText As String
            Dim agentParams As AgentParameters
            Dim fixedText As String
            Dim versionKey As String
            Dim counter3 As Integer
            Dim counter4 As Integer
            Dim counter5 As Integer
            Dim counter6 As Integer
            Dim counter7 As Integer
            Dim counter8 As Integer
            Dim counter9 As Integer
            Dim counter10 As Integer
            Dim counter11 As Integer
            Dim counter12 As Integer
            Dim counter13 As Integer
            Dim counter14 As Integer
            Dim counter15 As Integer
            Dim counter16 As Integer
            Dim entries As ArrayList
            Dim value1 As String
            Dim value2 As String
            Dim text5 As String
            Dim counter17 As Integer
            Dim parts2() As String
            Dim parts() As String
            Dim communityText As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityText)
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            versionKey = snmpVersion.ToUpper().Trim()
            Select Case versionKey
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

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(printerIp)
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))
            requestPdu.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            value0 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            fixedText = ResourceStrings.GetString(82433432)
            value1 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            value2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            text4 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty) _
                        .Replace(ResourceStrings.GetString(82368270), String.Empty) _
                        .Replace(ResourceStrings.GetString(82372857), String.Empty) _
                        .Replace(ResourceStrings.GetString(82396521), String.Empty) _
                        .Replace(ResourceStrings.GetString(82412121), String.Empty))
            text5 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty) _
                        .Replace(ResourceStrings.GetString(82368270), String.Empty) _
                        .Replace(ResourceStrings.GetString(82372857), String.Empty) _
                        .Replace(ResourceStrings.GetString(82396521), String.Empty) _
                        .Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, value0)
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, fixedText)
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, value1)
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, value2)
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, text4)
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, text5)

            mappedText = String.Empty
            value3 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case value3
                Case ResourceStrings.GetString(82437027)
                    mappedText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mappedText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mappedText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mappedText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mappedText = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, mappedText)
            Try
                counter1 = 0
                counter3 = 0
                counter4 = 0
                counter5 = 0
                counter6 = 0
                counter7 = 0
                counter2 = 0
                counter8 = 0
                counter9 = 0
                counter10 = 0
                counter11 = 0
                counter12 = 0
                counter17 = 0
                queryValue1 = QueryValueInt(printerIp, community, snmpVersion, ResourceStrings.GetString(82439498))
                queryValue2 = QueryValueInt(printerIp, community, snmpVersion, ResourceStrings.GetString(82372784))
                Dim queryValue3 As Integer = QueryValueInt(printerIp, community, snmpVersion, ResourceStrings.GetString(82372839))
                counter13 = 0
                counter14 = 0
                counter15 = 0
                counter16 = 0
                Try
                    Dim client As WebClient = New DeviceWebClient(New RemoteCertificateValidationCallback(
                        Function(sender, certificate, chain, sslErrors)
                            If sslErrors = SslPolicyErrors.None Then
                                Return True
                            End If
                            Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                            Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, printerIp, StringComparison.OrdinalIgnoreCase)
                        End Function))
                    pageText = client.DownloadString(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531))
                    pageText = pageText.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(Chr(34), Chr(39))
                    _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, pageText)
                    _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, ResourceStrings.GetString(82319628))
                    entries = New ArrayList
                    entries.Clear()
                    entries.AddRange(pageText.Split("|"c))
                    For Each entry In entries
                        _logger.TraceLog(ResourceStrings.GetString(82326490) & entry, pageText)
                        If entry.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter1 = counter1 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter4 = counter4 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter3 = counter3 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter6 = counter6 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter17 = counter17 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter5 = counter5 + CInt(parts(0).Trim())
                        End If
                        If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                            If entry.ToString().Contains(ResourceStrings.GetString(82329499)) Then
                                parts = entry.ToString().Replace(ResourceStrings.GetString(82329499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                                counter2 = counter2 + CInt(parts(0).Trim())
                            End If
                        Else
                            If entry.ToString().Contains(ResourceStrings.GetString(82317779)) Then
                                parts = entry.ToString().Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                                counter2 = counter2 + CInt(parts(0).Trim())
                            End If
                        End If
                        If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                            If entry.ToString().Contains(ResourceStrings.GetString(82324062)) Then
                                parts = entry.ToString().Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                                counter10 = counter10 + CInt(parts(0).Trim())
                            End If
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter7 = counter7 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82320263)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82320263), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter13 = counter13 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82320001)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82320001), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter14 = counter14 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82320107)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82320107), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter15 = counter15 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82320336)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82320336), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter16 = counter16 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter8 = counter8 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            counter9 = counter9 + CInt(parts(0).Trim())
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82324537)) Then
                            parts2 = entry.ToString().Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            _logger.TraceLog(ResourceStrings.GetString(82329410), (CInt(parts2(0).Trim())).ToString)
                            counter12 = counter12 + (CInt(parts2(0).Trim()))
                        End If
                        If entry.ToString().Contains(ResourceStrings.GetString(82329395)) Then
                            parts = entry.ToString().Replace(ResourceStrings.GetString(82329395), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            _logger.TraceLog(ResourceStrings.GetString(82329410), (CInt(parts(0).Trim())).ToString)
                            counter11 = counter11 + (CInt(parts(0).Trim()))
                        End If
                    Next
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, ex.Message)
                End Try
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82436922) & counter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82443894) & counter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82443870) & counter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82437526) & counter6)
                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82349153) & counter14)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82349142) & counter13)
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82437538) & counter5)
                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82325713) & counter15)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82325689) & counter16)
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82380239) & counter2)
                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82380222) & counter8)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82380196) & counter9)
                End If
                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82379870) & counter10)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82380173) & counter11)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82380147) & counter12)
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82437485) & counter7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82381431) & queryValue1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82319590) & queryValue3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & text4 & ResourceStrings.GetString(82319553) & queryValue2)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, queryValue1, queryValue2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, queryValue1, queryValue2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, queryValue1, queryValue2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, queryValue1, queryValue2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, counter1, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, counter1, 0, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Document_Feeder, _dh.Color_Na, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                Call StoreTonerPercent(printerIp, community, snmpVersion, dateText, counter1, 0, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, value0, ResourceStrings.GetString(82433432), _deviceSerial, text4)
                WriteXMLData(printerIp, community, snmpVersion, fixedText, value0, text4, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, fixedText, value0, text4, text5, value2, mappedText, String.Empty, String.Empty, printerIp, value1, extraText1, extraText2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch eSnmp As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326490) & printerIp, eSnmp.Message)
        End Try
    End Sub
End Class
