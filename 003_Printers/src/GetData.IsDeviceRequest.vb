Imports TorneRo.Resources.Library
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

    Private Shared Function IsDeviceRequest(ByVal sender As Object, ByVal ipAddress As String) As Boolean
        Dim webRequest As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return webRequest IsNot Nothing AndAlso ipAddress IsNot Nothing AndAlso String.Equals(webRequest.Address.Host, ipAddress.Trim, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub PollDevice(ByVal ipAddress As String, ByVal communityName As String, ByVal snmpVersion As String, ByVal pollFlag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ResourceStrings.GetString(82358185))

        Try

            Dim item As Object

            Dim deviceId, statusValue, timeStamp, dateStamp As String
            Dim counterTotal, counterSecond, groupOneCount, groupTwoCount As Integer
            Dim packet As Object
            Dim request As Pdu
            Dim statusDescription, statusCode As String
            Dim countA As Integer
            Dim response As String

            Dim agentParams As SnmpSharpNet.AgentParameters

            Dim labelValue As String

            Dim countB, countC, countD, countE, countF As Integer
            Dim responseParts As ArrayList
            Dim nameValue, descriptionValue, deviceInfo As String
            Dim groupTotal, countG As Integer

            ' Create SNMP community parameters
            Dim communityOctets As New OctetString(communityName)
            agentParams = New AgentParameters(communityOctets)

            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            ' Time stamps
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clear all data in array
            _reportLines.Clear()

            ' Determine SNMP version
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Create Version 1 packet
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Create Version 2 packet
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Create Version 3 packet
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            ' Create target peer
            Dim targetAddress As New SnmpSharpNet.IpAddress(ipAddress)
            Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)

            request = New Pdu(PduType.Get)

            ' Variables
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82368311))
            request.VbList.Add(ResourceStrings.GetString(82371372))
            request.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            statusValue = packet.Pdu.VbList(0).Value.ToString

            labelValue = ResourceStrings.GetString(82433432)

            nameValue = packet.Pdu.VbList(1).Value.ToString

            descriptionValue = packet.Pdu.VbList(2).Value.ToString

            deviceId = HexToString(packet.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            deviceInfo = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, statusValue)

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, labelValue)

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, nameValue)

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, descriptionValue)

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, deviceId)

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, deviceInfo)

            statusDescription = String.Empty

            statusCode = packet.Pdu.VbList(3).Value.ToString

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusDescription = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDescription = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDescription = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDescription = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDescription = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, statusDescription)

            Try

                ' Reset all variables
                countA = 0
                countB = 0
                countC = 0
                countD = 0
                countE = 0
                countF = 0
                groupTotal = 0
                groupOneCount = 0
                groupTwoCount = 0
                countG = 0

                counterTotal = Me.QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82439498))
                counterSecond = Me.QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82372784))
                Dim counterThird As Integer = Me.QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82372839))

                Try

                    Dim wClient As New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) policyErrors = SslPolicyErrors.None OrElse IsDeviceRequest(sender, ipAddress))
                    response = wClient.DownloadString(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82375531))
                    response = response.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, response)
                    _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ResourceStrings.GetString(82319628))

                    responseParts = New ArrayList
                    responseParts.Clear()
                    responseParts.AddRange(response.Split("|"c))

                    For Each item In responseParts
                        _logger.TraceLog(ResourceStrings.GetString(82319317) & item, response)
                        If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countA = countA + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countC = countC + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countB = countB + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countE = countE + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countG = countG + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countD = countD + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTwoCount = groupTwoCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTwoCount = groupTwoCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTwoCount = groupTwoCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupTwoCount = groupTwoCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupOneCount = groupOneCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupOneCount = groupOneCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupOneCount = groupOneCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            groupOneCount = groupOneCount + CType(parts(0).Trim, Integer)
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            countF = countF + CType(parts(0).Trim, Integer)
                        End If

                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ex.Message)

                End Try

                groupTotal = groupOneCount + groupTwoCount

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(countA))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(countB))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(countC))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & CStr(countE))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & CStr(countD))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & CStr(groupTotal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & CStr(groupOneCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & CStr(groupTwoCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & CStr(countF))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82381431) & CStr(counterTotal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82319590) & CStr(counterThird))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82319553) & CStr(counterSecond))

                ' ####### TONER ######

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)

                ' ####### DRUM / PHOTOCONDUCTOR ######

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)

                ' ####### DEVELOPER ######

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, counterTotal, counterSecond, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)

                ' ####### BELT ######

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, countA, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)

                ' ####### FUSER ######

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dateStamp, countA, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, statusValue, ResourceStrings.GetString(82433432), _deviceSerial, deviceId)

                WriteXMLData(ipAddress, communityName, snmpVersion, labelValue, statusValue, deviceId, timeStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, labelValue, statusValue, deviceId, deviceInfo, descriptionValue, statusDescription, String.Empty, String.Empty, ipAddress, nameValue, fixedValue1, fixedValue2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319317) & ipAddress, ex.Message)
        End Try

    End Sub

End Class
