Imports System.Net.Mail
Imports System.Net
Imports System.Management
Imports System.Text
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.ServiceProcess

Partial Public Class GetData
    Private Sub PollPrinter6(ByVal IpAddress As String, ByVal Community As String, ByVal SnmpVersion As String, ByVal DebugSnmp As Boolean)
        Dim currentItem As Object
        _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ResourceStrings.GetString(82358185))

        Try

            Dim localString As OctetString
            Dim agentParam As AgentParameters
            localString = New OctetString(Community)

            agentParam = New AgentParameters(localString)
            Dim tempModel As String = ResourceStrings.GetString(82443000)
            Dim resultFW As String = ResourceStrings.GetString(82437233)
            Dim resultDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim resultTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case SnmpVersion.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    agentParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    currentItem = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    currentItem = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    currentItem = New SnmpV3Packet()

            End Select

            ' Construct target
            Dim target As New UdpTarget(CType(New SnmpSharpNet.IpAddress(IpAddress), System.Net.IPAddress), 161, 2000, 1)
            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                currentItem = target.Request(pdu, agentParam)
            Finally
                target.Close()
            End Try

            Dim resultModelName As String = currentItem.Pdu.VbList(0).Value.ToString()
            Dim deviceBrand As String = ResourceStrings.GetString(82433432)
            Dim resultMacAddress As String = currentItem.Pdu.VbList(1).Value.ToString()
            Dim resultSerialNumber As String = currentItem.Pdu.VbList(2).Value.ToString()
            Dim resultDecodedName As String = HexToString(currentItem.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim resultDecodedInfo As String = HexToString(currentItem.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, resultModelName)
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, deviceBrand)
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, resultMacAddress)
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, resultSerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, resultDecodedName)
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, resultDecodedInfo)

            Dim deviceStatus As String = String.Empty
            Dim statusCode As String = currentItem.Pdu.VbList(3).Value.ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, deviceStatus)

            Try

                Dim totalPages As Integer = 0
                Dim printPages As Integer = 0
                Dim copyPages As Integer = 0
                Dim scanPages As Integer = 0
                Dim faxPages As Integer = 0
                Dim otherPages As Integer = 0
                Dim colorMonoPages As Integer = 0
                Dim colorPages As Integer = 0
                Dim monoPages As Integer = 0
                Dim extraPages As Integer = 0

                Dim snmpCounter1 As Integer = QueryValueInt(IpAddress, Community, SnmpVersion, ResourceStrings.GetString(82439498))
                Dim snmpCounter2 As Integer = QueryValueInt(IpAddress, Community, SnmpVersion, ResourceStrings.GetString(82372784))
                Dim snmpCounter3 As Integer = QueryValueInt(IpAddress, Community, SnmpVersion, ResourceStrings.GetString(82372839))

                Dim supply1Total As Integer = 0
                Dim supply1Rest As Integer = 0
                Dim supply1Used As Integer = 0
                Dim supply3Total As Integer = 0
                Dim supply3Rest As Integer = 0
                Dim supply3Used As Integer = 0
                Dim supply2Rest As Integer = 0
                Dim supply2Used As Integer = 0
                Dim supply2Total As Integer = 0
                Dim supply4Total As Integer = 0
                Dim supply4Rest As Integer = 0
                Dim supply4Used As Integer = 0
                Dim supply5Total As Integer = 0
                Dim supply5Rest As Integer = 0
                Dim supply5Used As Integer = 0

                Try

                    Dim http As System.Net.WebClient = New DeviceWebClient(Function(sender, certificate, chain, sslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, IpAddress, StringComparison.OrdinalIgnoreCase)))
                    Dim pageText As String = http.DownloadString(ResourceStrings.GetString(82381403) + IpAddress + ResourceStrings.GetString(82375531))
                    pageText = pageText.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, pageText)
                    _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ResourceStrings.GetString(82319628))

                    Dim pageItems As New ArrayList()
                    pageItems.Clear()
                    pageItems.AddRange(pageText.Split("|"c))

                    Dim itemX As Object

                    For Each itemX In pageItems

                        _logger.TraceLog(ResourceStrings.GetString(82328955) & itemX, pageText)

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPages = totalPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            copyPages = copyPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            printPages = printPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxPages = faxPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            extraPages = extraPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            scanPages = scanPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318236)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            monoPages = monoPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318143)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            monoPages = monoPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            monoPages = monoPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318458)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            monoPages = monoPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318361)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            colorPages = colorPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318789)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            colorPages = colorPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            colorPages = colorPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82318614)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            colorPages = colorPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            otherPages = otherPages + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82319168)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Total = supply1Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323695)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323695), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Total = supply1Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323599)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323599), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Total = supply1Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323499)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Total = supply1Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323913)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323913), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Used = supply1Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323829)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323829), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Used = supply1Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82323731)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82323731), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Used = supply1Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324158)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324158), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply1Used = supply1Used + CInt(tmpArray1x(0).Trim())
                        End If

                        supply1Rest = supply1Total - supply1Used

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324062)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Total = supply2Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324473)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324473), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Total = supply2Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324389)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324389), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Total = supply2Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324301)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324301), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Total = supply2Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324727)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324727), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Used = supply2Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324639)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324639), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Used = supply2Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324537)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Used = supply2Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324960)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324960), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply2Used = supply2Used + CInt(tmpArray1x(0).Trim())
                        End If

                        supply2Rest = supply2Total - supply2Used

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324876)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324876), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Total = supply3Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82324779)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82324779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Total = supply3Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82317428)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Total = supply3Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82325195)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82325195), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Total = supply3Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82325097)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82325097), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Used = supply3Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82325013)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82325013), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Used = supply3Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82325427)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82325427), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Used = supply3Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82325342)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82325342), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply3Used = supply3Used + CInt(tmpArray1x(0).Trim())
                        End If

                        supply3Rest = supply3Total - supply3Used

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321662)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321662), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Total = supply4Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321566)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321566), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Total = supply4Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321459)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321459), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Total = supply4Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321872)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321872), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Total = supply4Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321779)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Used = supply4Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82321680)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82321680), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Used = supply4Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322099)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322099), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Used = supply4Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322003)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322003), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply4Used = supply4Used + CInt(tmpArray1x(0).Trim())
                        End If

                        supply4Rest = supply4Total - supply4Used

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322420)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322420), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Total = supply5Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322312)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322312), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Total = supply5Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322209)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322209), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Total = supply5Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322626)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322626), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Total = supply5Total + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322521)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322521), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Used = supply5Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322938)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322938), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Used = supply5Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322833)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322833), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Used = supply5Used + CInt(tmpArray1x(0).Trim())
                        End If

                        If itemX.ToString().Contains(ResourceStrings.GetString(82322741)) Then
                            Dim tmpArray1x() As String = itemX.ToString().Replace(ResourceStrings.GetString(82322741), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            supply5Used = supply5Used + CInt(tmpArray1x(0).Trim())
                        End If

                        supply5Rest = supply5Total - supply5Used

                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ex.Message)
                    Return
                End Try

                colorMonoPages = colorPages + monoPages

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82436922) & CStr(totalPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82443894) & CStr(printPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82443870) & CStr(copyPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82437526) & CStr(faxPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82437538) & CStr(scanPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82380239) & CStr(colorMonoPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82380196) & CStr(colorPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82380222) & CStr(monoPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82437485) & CStr(otherPages))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82381431) & CStr(snmpCounter1))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82319590) & CStr(snmpCounter3))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82319553) & CStr(snmpCounter2))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82377512) & CStr(supply1Total))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323146) & CStr(supply1Used))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323127) & CStr(supply1Rest))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82379870) & CStr(supply2Total))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82380147) & CStr(supply2Used))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82380173) & CStr(supply2Rest))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82317326) & CStr(supply3Total))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323089) & CStr(supply3Used))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323066) & CStr(supply3Rest))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323044) & CStr(supply4Total))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323020) & CStr(supply4Used))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82322986) & CStr(supply4Rest))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82322953) & CStr(supply5Total))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323444) & CStr(supply5Used))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & resultDate & ResourceStrings.GetString(82438990) & resultDecodedName & ResourceStrings.GetString(82323401) & CStr(supply5Rest))

                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), ResourceStrings.GetString(82328926), _dh.Fuser, _dh.Color_Na, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), ResourceStrings.GetString(82328864), _dh.Transfer_Unit, _dh.Color_Na, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), ResourceStrings.GetString(82329333), _dh.Waste_Toner, _dh.Color_Na, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), ResourceStrings.GetString(82329286), _dh.Document_Feeder, _dh.Color_Na, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)
                StoreTonerPercent(IpAddress, Community, SnmpVersion, resultTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), ResourceStrings.GetString(82329227), _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, resultModelName, ResourceStrings.GetString(82433432), _deviceSerial, resultDecodedName)

                WriteXMLData(IpAddress, Community, SnmpVersion, deviceBrand, resultModelName, resultDecodedName, resultDate)
                SaveInventoryReport(_deviceName, _deviceSerial, resultDate, deviceBrand, resultModelName, resultDecodedName, resultDecodedInfo, resultSerialNumber, deviceStatus, String.Empty, String.Empty, IpAddress, resultMacAddress, tempModel, resultFW)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ResourceStrings.GetString(82371497) + ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82328955) + IpAddress, ex.Message)
        End Try

    End Sub
End Class
