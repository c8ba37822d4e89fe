Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library.Secrets
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub QueryPrinter5(ByVal pvPrinterIPaddress As String, _
                              ByVal pvCommunity As String, _
                              ByVal pvSnmpVersion As String, _
                              ByVal pvUseSSL As Boolean)

        'Debug the session
        _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ResourceStrings.GetString(82358185))

        Try

            'Initialize varibles
            Dim lvItem As Object
            Dim pvTonerLifeBlack As String
            Dim pvPrinterModel As String
            Dim pvCurColDate As String
            Dim pvCurColTime As String
            Dim pvBasePrinterCounter As Integer
            Dim pvBaseColorCounter As Integer
            Dim pvTonerLowBlack As Integer
            Dim pvTonerLowColor As Integer
            Dim packet As Object
            Dim pvTargetResponse As SnmpSharpNet.Pdu
            Dim pvTargetBrand As String
            Dim pvBW As Integer
            Dim lvStatusPage As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim pvPrinterPrefix As String
            Dim pvColor As Integer
            Dim pvBaseDuplexCounter As Integer
            Dim pvTonerLowYellow As Integer
            Dim pvTonerLowMagenta As Integer
            Dim pvTonerLow As Integer
            Dim lvStatusLines As System.Collections.ArrayList
            Dim pvSerialNumber As String
            Dim pvPrinterLife As String
            Dim pvTonerLifeColor As String
            Dim pvTonerLifeLow As Integer
            Dim pvDrumCounter As Integer

            ' SNMP community name
            Dim community As New SnmpSharpNet.OctetString(pvCommunity)

            ' Define agent parameters class
            param = New SnmpSharpNet.AgentParameters(community)

            Dim pvRoSerialNumber As String = ResourceStrings.GetString(82443000)
            Dim pvRoPrinterModel As String = ResourceStrings.GetString(82437233)

            pvCurColDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            pvCurColTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Mass wipe of the array
            _reportLines.Clear()

            Select Case pvSnmpVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim pvIpAddress As New SnmpSharpNet.IpAddress(pvPrinterIPaddress)

            ' UDP target (remote pvTarget)
            Dim pvTarget As New SnmpSharpNet.UdpTarget(CType(pvIpAddress, System.Net.IPAddress), 161, 2000, 1)

            pvTargetResponse = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82412720))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82391976))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82439209))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82436139))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82368311))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82371372))
            pvTargetResponse.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                packet = pvTarget.Request(pvTargetResponse, param)
            Finally
                pvTarget.Close()
            End Try
            pvPrinterModel = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            pvPrinterPrefix = ResourceStrings.GetString(82433432)
            pvSerialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            pvPrinterLife = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            pvTonerLifeBlack = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            pvTonerLifeColor = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvPrinterModel)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvPrinterPrefix)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvSerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvPrinterLife)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvTonerLifeBlack)
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvTonerLifeColor)

            pvTargetBrand = String.Empty
            Select Case CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    pvTargetBrand = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    pvTargetBrand = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    pvTargetBrand = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    pvTargetBrand = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    pvTargetBrand = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, pvTargetBrand)


            Try
                pvBW = 0
                pvColor = 0
                pvBaseDuplexCounter = 0
                pvTonerLowYellow = 0
                pvTonerLowMagenta = 0
                pvTonerLow = 0
                pvTonerLifeLow = 0
                pvTonerLowBlack = 0
                pvTonerLowColor = 0
                pvDrumCounter = 0
                pvBasePrinterCounter = QueryValueInt(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, ResourceStrings.GetString(82439498))
                pvBaseColorCounter = QueryValueInt(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, ResourceStrings.GetString(82372784))
                Dim pvTonerRemovalSensor As Integer = QueryValueInt(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, ResourceStrings.GetString(82372839))

                Try
                    Dim lvCertCallback As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) As Boolean
                                                                                  If policyErrors = SslPolicyErrors.None Then
                                                                                      Return True
                                                                                  End If
                                                                                  Dim lvRequest As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                                  Return lvRequest IsNot Nothing AndAlso String.Equals(lvRequest.RequestUri.Host, pvPrinterIPaddress, StringComparison.OrdinalIgnoreCase)
                                                                              End Function
                    Using lvWebClient As New DeviceWebClient(lvCertCallback)
                        lvStatusPage = lvWebClient.DownloadString(ResourceStrings.GetString(82381403) & pvPrinterIPaddress & ResourceStrings.GetString(82375531))
                    End Using
                    lvStatusPage = lvStatusPage.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, lvStatusPage)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ResourceStrings.GetString(82319628))
                    lvStatusLines = New System.Collections.ArrayList()
                    lvStatusLines.Clear()
                    lvStatusLines.AddRange(lvStatusPage.Split("|"c))

                    For Each lvItem In lvStatusLines
                        _logger.TraceLog(ResourceStrings.GetString(82318265) & lvItem, lvStatusPage)

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvBW += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvBaseDuplexCounter += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvColor += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowMagenta += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvDrumCounter += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowYellow += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318236)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowColor += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318143)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowColor += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowColor += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318458)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowColor += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318361)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowBlack += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318789)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowBlack += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowBlack += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82318614)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLowBlack += CInt(lvValues(0).Trim())
                        End If

                        If lvItem.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            Dim lvValues As String() = lvItem.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pvTonerLow += CInt(lvValues(0).Trim())
                        End If
                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ex.Message)
                End Try

                pvTonerLifeLow = pvTonerLowBlack + pvTonerLowColor

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82436922) & CStr(pvBW))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82443894) & CStr(pvColor))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82443870) & CStr(pvBaseDuplexCounter))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82437526) & CStr(pvTonerLowMagenta))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82437538) & CStr(pvTonerLowYellow))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82380239) & CStr(pvTonerLifeLow))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82380196) & CStr(pvTonerLowBlack))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82380222) & CStr(pvTonerLowColor))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82437485) & CStr(pvTonerLow))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82381431) & CStr(pvBasePrinterCounter))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82319590) & CStr(pvTonerRemovalSensor))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pvCurColDate & ResourceStrings.GetString(82438990) & pvTonerLifeBlack & ResourceStrings.GetString(82319553) & CStr(pvBaseColorCounter))

                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBasePrinterCounter, pvBaseColorCounter, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBW, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)
                StoreTonerPercent(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvCurColTime, pvBW, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, pvPrinterModel, ResourceStrings.GetString(82433432), _deviceSerial, pvTonerLifeBlack)

                WriteXMLData(pvPrinterIPaddress, pvCommunity, pvSnmpVersion, pvPrinterPrefix, pvPrinterModel, pvTonerLifeBlack, pvCurColDate)
                SaveInventoryReport(_deviceName, _deviceSerial, pvCurColDate, pvPrinterPrefix, pvPrinterModel, pvTonerLifeBlack, pvTonerLifeColor, pvPrinterLife, pvTargetBrand, String.Empty, String.Empty, pvPrinterIPaddress, pvSerialNumber, pvRoSerialNumber, pvRoPrinterModel)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ResourceStrings.GetString(82378750))

            _logger.TraceLog(ResourceStrings.GetString(82318265) & pvPrinterIPaddress, ex.Message)
        End Try

    End Sub

End Class
