Imports SnmpSharpNet

Partial Public Class GetData

#Region "SNMP Functions"

    Private Sub PollPrinter2(ByVal IpAddress As String, ByVal CommunityName As String, ByVal SnmpVersionType As String,
                             showVerboseParam As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, "Begin getHPPrinterData")

        Try

            Dim item As Object
            Dim DeviceSerial As String
            Dim result1 As String
            Dim dateTime As String
            Dim Date_Str As String
            Dim vPageCountBlack, vPageCountColor, vGroupCountA, vGroupCountB As Integer
            Dim osnmp As Object
            Dim pdu As Pdu
            Dim vDeviceStatus As String
            Dim vDeviceStatusCode As String
            Dim vTotalCount As Integer
            Dim webText As String
            Dim Param As AgentParameters
            Dim Test As String
            Dim vCounterA, vCounterB, vCounterC, vCounterD, vCounterE As Integer
            Dim webLines As ArrayList
            Dim mString As String
            Dim mString1 As String
            Dim DeviceMacAddress As String
            Dim vGroupCountTotal, vCounterF As Integer

            Dim Octal As OctetString = New OctetString(CommunityName)

            Param = New AgentParameters(Octal)

            Dim snmpVersionText As String = ResourceStrings.GetString(82443000)
            Dim snmpCommunityText As String = ResourceStrings.GetString(82437233)

            dateTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Date_Str = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            Select Case SnmpVersionType.ToUpper.Trim

                Case Is = "V1"
                    Param.Version = SnmpVersion.Ver1
                    osnmp = New SnmpV1Packet
                Case Is = "V2"
                    Param.Version = SnmpVersion.Ver2
                    osnmp = New SnmpV2Packet
                Case Is = "V3"
                    Param.Version = SnmpVersion.Ver3
                    osnmp = New SnmpV3Packet
            End Select

            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IpAddress)
            Dim t As UdpTarget = New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                osnmp = t.Request(pdu, Param)
            Finally
                t.Close()
            End Try

            result1 = osnmp.Pdu.VbList(0).Value.ToString()
            Test = ResourceStrings.GetString(82433432)
            mString = osnmp.Pdu.VbList(1).Value.ToString()
            mString1 = osnmp.Pdu.VbList(2).Value.ToString()

            DeviceSerial = HexToString(osnmp.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            DeviceMacAddress = HexToString(osnmp.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, result1)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, Test)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, mString)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, mString1)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, DeviceMacAddress)

            vDeviceStatus = String.Empty
            vDeviceStatusCode = osnmp.Pdu.VbList(3).Value.ToString()

            Select Case vDeviceStatusCode

                Case Is = ResourceStrings.GetString(82437027)
                    vDeviceStatus = ResourceStrings.GetString(82436987)

                Case Is = ResourceStrings.GetString(82437019)
                    vDeviceStatus = ResourceStrings.GetString(82436983)

                Case Is = ResourceStrings.GetString(82437011)
                    vDeviceStatus = ResourceStrings.GetString(82436965)

                Case Is = ResourceStrings.GetString(82437003)
                    vDeviceStatus = ResourceStrings.GetString(82436958)

                Case Is = ResourceStrings.GetString(82436995)
                    vDeviceStatus = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, vDeviceStatus)

            Try

                vTotalCount = 0
                vCounterA = 0
                vCounterB = 0
                vCounterC = 0
                vCounterD = 0
                vCounterE = 0
                vGroupCountTotal = 0
                vGroupCountA = 0
                vGroupCountB = 0
                vCounterF = 0

                vPageCountBlack = QueryValueInt(IpAddress, CommunityName, SnmpVersionType, ResourceStrings.GetString(82439498))
                vPageCountColor = QueryValueInt(IpAddress, CommunityName, SnmpVersionType, ResourceStrings.GetString(82372784))
                Dim vPageTotalPrint As Integer = QueryValueInt(IpAddress, CommunityName, SnmpVersionType, ResourceStrings.GetString(82372839))
                Dim webCountsRead As Boolean = False

                Try

                    Dim client As System.Net.WebClient = New DeviceWebClient(
                        Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None OrElse
                            (TypeOf sender Is System.Net.HttpWebRequest AndAlso
                             String.Equals(DirectCast(sender, System.Net.HttpWebRequest).RequestUri.Host, IpAddress, StringComparison.OrdinalIgnoreCase)))
                    webText = client.DownloadString(ResourceStrings.GetString(82381403) & IpAddress & ResourceStrings.GetString(82375531))
                    webText = webText.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, webText)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, ResourceStrings.GetString(82319628))

                    webLines = New ArrayList
                    webLines.Clear()
                    webLines.AddRange(webText.Split("|"c))

                    For Each item In webLines

                        _logger.TraceLog(ResourceStrings.GetString(82318265) & item, webText)

                        Dim hasKey1 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82321349))
                        Dim keyParts1() As String
                        If hasKey1 Then
                            keyParts1 = item.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vTotalCount = vTotalCount + CInt(keyParts1(0).Trim())
                        End If

                        Dim hasKey2 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82317928))
                        Dim keyParts2() As String
                        If hasKey2 Then
                            keyParts2 = item.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterB = vCounterB + CInt(keyParts2(0).Trim())
                        End If

                        Dim hasKey3 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82317855))
                        Dim keyParts3() As String
                        If hasKey3 Then
                            keyParts3 = item.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterA = vCounterA + CInt(keyParts3(0).Trim())
                        End If

                        Dim hasKey4 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82321256))
                        Dim keyParts4() As String
                        If hasKey4 Then
                            keyParts4 = item.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterD = vCounterD + CInt(keyParts4(0).Trim())
                        End If

                        Dim hasKey5 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82321180))
                        Dim keyParts5() As String
                        If hasKey5 Then
                            keyParts5 = item.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterF = vCounterF + CInt(keyParts5(0).Trim())
                        End If

                        Dim hasKey6 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82317505))
                        Dim keyParts6() As String
                        If hasKey6 Then
                            keyParts6 = item.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterC = vCounterC + CInt(keyParts6(0).Trim())
                        End If

                        Dim hasKey7 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318236))
                        Dim keyParts7() As String
                        If hasKey7 Then
                            keyParts7 = item.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountB = vGroupCountB + CInt(keyParts7(0).Trim())
                        End If

                        Dim hasKey8 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318143))
                        Dim keyParts8() As String
                        If hasKey8 Then
                            keyParts8 = item.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountB = vGroupCountB + CInt(keyParts8(0).Trim())
                        End If

                        Dim hasKey9 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318556))
                        Dim keyParts9() As String
                        If hasKey9 Then
                            keyParts9 = item.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountB = vGroupCountB + CInt(keyParts9(0).Trim())
                        End If

                        Dim hasKey10 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318458))
                        Dim keyParts10() As String
                        If hasKey10 Then
                            keyParts10 = item.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountB = vGroupCountB + CInt(keyParts10(0).Trim())
                        End If

                        Dim hasKey11 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318361))
                        Dim keyParts11() As String
                        If hasKey11 Then
                            keyParts11 = item.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountA = vGroupCountA + CInt(keyParts11(0).Trim())
                        End If

                        Dim hasKey12 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318789))
                        Dim keyParts12() As String
                        If hasKey12 Then
                            keyParts12 = item.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountA = vGroupCountA + CInt(keyParts12(0).Trim())
                        End If

                        Dim hasKey13 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318703))
                        Dim keyParts13() As String
                        If hasKey13 Then
                            keyParts13 = item.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountA = vGroupCountA + CInt(keyParts13(0).Trim())
                        End If

                        Dim hasKey14 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82318614))
                        Dim keyParts14() As String
                        If hasKey14 Then
                            keyParts14 = item.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vGroupCountA = vGroupCountA + CInt(keyParts14(0).Trim())
                        End If

                        Dim hasKey15 As Boolean = item.ToString().Contains(ResourceStrings.GetString(82320604))
                        Dim keyParts15() As String
                        If hasKey15 Then
                            keyParts15 = item.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            vCounterE = vCounterE + CInt(keyParts15(0).Trim())
                        End If

                    Next
                    webCountsRead = True

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, ex.Message)
                End Try

                vGroupCountTotal = vGroupCountA + vGroupCountB

                If webCountsRead Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82436922) & vTotalCount)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82443894) & vCounterA)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82443870) & vCounterB)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82437526) & vCounterD)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82437538) & vCounterC)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82380239) & vGroupCountTotal)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82380196) & vGroupCountA)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82380222) & vGroupCountB)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82437485) & vCounterE)
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82381431) & vPageCountBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82319590) & vPageTotalPrint)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTime & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82319553) & vPageCountColor)

                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vPageCountBlack, vPageCountColor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                If webCountsRead Then
                    StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vTotalCount, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                    StoreTonerPercent(IpAddress, CommunityName, SnmpVersionType, Date_Str, vTotalCount, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, result1, ResourceStrings.GetString(82433432), _deviceSerial, DeviceSerial)
                End If

                WriteXMLData(IpAddress, CommunityName, SnmpVersionType, Test, result1, DeviceSerial, dateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, dateTime, Test, result1, DeviceSerial, DeviceMacAddress, mString1, vDeviceStatus, String.Empty, String.Empty, IpAddress, mString, snmpVersionText, snmpCommunityText)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch Ex_1 As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82318265) & IpAddress, Ex_1.Message)

        End Try

    End Sub

#End Region

End Class
