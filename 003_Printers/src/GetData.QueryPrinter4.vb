Imports TorneRo.Resources.Library
Imports System.Net
Imports System.Net.Security

Partial Public Class GetData

#Region "Private Variables"
#End Region

#Region "SNMP Requests"
    Private Sub QueryPrinter4(ByVal printerIp As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ResourceStrings.GetString(82358185))
        Try
            Dim item As Object
            Dim decodedValue4, value0, dateAdded, dateScanned As String
            Dim queriedValue1, queriedValue2, groupTotal1, groupTotal2 As Integer
            Dim packet As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim statusText, statusValue As String
            Dim countA As Integer
            Dim webResponse As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim deviceLabel As String
            Dim countB, countC, countD, countE, countF As Integer
            Dim entries As ArrayList
            Dim value1, value2, decodedValue5 As String
            Dim grandTotal, countG As Integer

            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            dateAdded = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateScanned = Format(Date.Now, ResourceStrings.GetString(82413824))

            'clear the array list for each SNMPRequest
            _reportLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    'Set SNMP and security
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    'Set SNMP and security
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    'Set SNMP and security
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()
            End Select

            '---------------------------------------------------------------------------------------------
            'GET
            Dim agentIp As New SnmpSharpNet.IpAddress(printerIp)
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentIp, IPAddress), 161, 2000, 1)  'Timeout is 2 seconds
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))
            requestPdu.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            value0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceLabel = ResourceStrings.GetString(82433432)
            value1 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            value2 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            decodedValue4 = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedValue5 = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, value0)
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, deviceLabel)
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, value1)
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, value2)
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, decodedValue4)
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, decodedValue5)

            statusText = String.Empty
            statusValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case statusValue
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
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, statusText)

            Try
                countA = 0
                countB = 0
                countC = 0
                countD = 0
                countE = 0
                countF = 0
                grandTotal = 0
                groupTotal1 = 0
                groupTotal2 = 0
                countG = 0
                Dim countsValid As Boolean = False
                queriedValue1 = QueryValueInt(printerIp, community, version, ResourceStrings.GetString(82439498))
                queriedValue2 = QueryValueInt(printerIp, community, version, ResourceStrings.GetString(82372784))
                Dim queriedValue3 As Integer = QueryValueInt(printerIp, community, version, ResourceStrings.GetString(82372839))

                Try
                    Dim client As New DeviceWebClient(Function(sender, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, printerIp, StringComparison.OrdinalIgnoreCase)))
                    webResponse = client.DownloadString(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531))
                    webResponse = webResponse.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & printerIp, webResponse)
                    _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ResourceStrings.GetString(82319628))
                    entries = New ArrayList()
                    entries.Clear()
                    entries.AddRange(webResponse.Split("|"c))

                    For Each item In entries
                        _logger.TraceLog(ResourceStrings.GetString(82326364) & item, webResponse)
                        If item.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countA = countA + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countC = countC + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countB = countB + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countE = countE + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countG = countG + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countD = countD + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318236)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal2 = groupTotal2 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318143)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal2 = groupTotal2 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal2 = groupTotal2 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318458)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal2 = groupTotal2 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318361)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal1 = groupTotal1 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318789)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal1 = groupTotal1 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal1 = groupTotal1 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82318614)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTotal1 = groupTotal1 + CInt(parts(0).Trim())
                        End If
                        If item.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            Dim parts As String() = item.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countF = countF + CInt(parts(0).Trim())
                        End If
                    Next
                    countsValid = True
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ex.Message)
                End Try

                grandTotal = groupTotal1 + groupTotal2
                If countsValid Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82436922) & countA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443894) & countB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443870) & countC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437526) & countE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437538) & countD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82380239) & grandTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82380196) & groupTotal1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82380222) & groupTotal2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437485) & countF)
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82381431) & queriedValue1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82319590) & queriedValue3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAdded & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82319553) & queriedValue2)

                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, queriedValue1, queriedValue2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                If countsValid Then
                StoreTonerPercent(printerIp, community, version, dateScanned, countA, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                StoreTonerPercent(printerIp, community, version, dateScanned, countA, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, value0, ResourceStrings.GetString(82433432), _deviceSerial, decodedValue4)
                End If
                WriteXMLData(printerIp, community, version, deviceLabel, value0, decodedValue4, dateAdded)
                SaveInventoryReport(_deviceName, _deviceSerial, dateAdded, deviceLabel, value0, decodedValue4, decodedValue5, value2, statusText, String.Empty, String.Empty, printerIp, value1, extraField1, extraField2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326364) & printerIp, ex.Message)
        End Try
    End Sub

#End Region


End Class
