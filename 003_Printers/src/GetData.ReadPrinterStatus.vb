Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub ReadPrinterStatus(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        _logger.TraceLog("SNMPv3==> " & host, "Start GetCanonLBP_SNMPv3")
        Try
            Dim item As Object
            Dim interfaceText, sysDescription, timeStamp, dayStamp As String
            Dim firstCounter, secondCounter, faxColorTotal, faxBlackTotal As Integer
            Dim snmpResult As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim statusText, statusCode As String
            Dim printedBlack As Integer
            Dim pageContent As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim sourceTag As String
            Dim copiedBlack, printedColor, faxSent, copiedColor, blackAndColor As Integer
            Dim lines As ArrayList
            Dim sysName, upTime, macAddress As String
            Dim faxTotal, faxBase As Integer
            Dim communityString As OctetString
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim typeOfPoint As String = "Printer"
            Dim printerType As String = "Canon"

            timeStamp = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dayStamp = Format(Date.Now, "yyyy-MM-dd 19:00:00")
            _reportLines.Clear()
            Select Case version.ToUpper.Trim
                Case "1"
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet
                Case "2"
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet
                Case "3"
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(host)
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(".1.3.6.1.2.1.1.1.0")  ' Description
            requestPdu.VbList.Add(".1.3.6.1.2.1.1.5.0") 'Nom
            requestPdu.VbList.Add(".1.3.6.1.2.1.1.3.0") ' Up Time
            requestPdu.VbList.Add(".1.3.6.1.2.1.1.4.0") ' Contact
            requestPdu.VbList.Add(".1.3.6.1.2.1.2.2.1.2.3") ' Ethernet (si pas ethernet genre un canon USB .1.3.6.1.2.1.2.2.1.2.8)
            requestPdu.VbList.Add(".1.3.6.1.2.1.2.2.1.6.3") ' MAC Address (si pas ethernet genre un canon USB .1.3.6.1.2.1.2.2.1.6.8)
            requestPdu.VbList.Add(".1.3.6.1.2.1.4.20.1.1") ' IP Address

            Try
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            sysDescription = snmpResult.Pdu.VbList(0).Value.ToString
            sourceTag = ResourceStrings.GetString(82433432)
            sysName = snmpResult.Pdu.VbList(1).Value.ToString
            upTime = snmpResult.Pdu.VbList(2).Value.ToString

            interfaceText = HexToString(snmpResult.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            macAddress = HexToString(snmpResult.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog("SNMPv3==> " & host, sysDescription)
            _logger.TraceLog("SNMPv3==> " & host, sourceTag)
            _logger.TraceLog("SNMPv3==> " & host, sysName)
            _logger.TraceLog("SNMPv3==> " & host, upTime)
            _logger.TraceLog("SNMPv3==> " & host, interfaceText)
            _logger.TraceLog("SNMPv3==> " & host, macAddress)
            statusText = String.Empty
            statusCode = snmpResult.Pdu.VbList(3).Value.ToString
            Select Case statusCode
                Case "3" : statusText = "UNKNOWN "
                Case "4" : statusText = "INCOMING CALL "
                Case "5" : statusText = "EXPRESS PRINTING "
                Case "6" : statusText = "PRINTING "
                Case "7" : statusText = "READY "
            End Select
            _logger.TraceLog("SNMPv3==> " & host, statusText)
            Try
                printedBlack = 0
                copiedBlack = 0
                printedColor = 0
                faxSent = 0
                copiedColor = 0
                blackAndColor = 0
                faxTotal = 0
                faxColorTotal = 0
                faxBlackTotal = 0
                faxBase = 0
                firstCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))
                secondCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82372784))
                Dim thirdCounter As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82372839))
                Dim countersRead As Boolean = False
                Try
                    Dim client As New DeviceWebClient(Function(sender, certificate, chain, sslPolicyErrors) sslPolicyErrors = Global.System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, host, StringComparison.OrdinalIgnoreCase)))
                    pageContent = client.DownloadString("https://" & host & "/include/mibselect.xgi?mode=Status&tarmode=prn_counter&mib=mibs-PrinterMIB")
                    pageContent = pageContent.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog("SNMPv3==> " & host, pageContent)
                    _logger.TraceLog("SNMPv3==> " & host, ResourceStrings.GetString(82319628))
                    lines = New ArrayList
                    lines.Clear()
                    lines.AddRange(pageContent.Split("|"c))
                    For Each item In lines
                        _logger.TraceLog("SNMPv3==> " & item, pageContent)
                        If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            printedBlack = printedBlack + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            printedColor = printedColor + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            copiedBlack = copiedBlack + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            copiedColor = copiedColor + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxBase = faxBase + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxSent = faxSent + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxBlackTotal = faxBlackTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxBlackTotal = faxBlackTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxBlackTotal = faxBlackTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxBlackTotal = faxBlackTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxColorTotal = faxColorTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxColorTotal = faxColorTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxColorTotal = faxColorTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            faxColorTotal = faxColorTotal + CInt(parts(0).Trim)
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim parts() As String = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            blackAndColor = blackAndColor + CInt(parts(0).Trim)
                        End If
                    Next
                    countersRead = True
                Catch ex As Exception
                    _logger.TraceLog("SNMPv3==> " & host, ex.Message)
                End Try

                faxTotal = faxColorTotal + faxBlackTotal
                If countersRead Then

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82436922) & printedBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82443894) & copiedBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82443870) & printedColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82437526) & copiedColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82437538) & faxSent)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82380239) & faxTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82380196) & faxColorTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82380222) & faxBlackTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82437485) & blackAndColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82381431) & firstCounter)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82319590) & thirdCounter)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & interfaceText & ResourceStrings.GetString(82319553) & secondCounter)
                End If

                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)

                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)

                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, firstCounter, secondCounter, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)

                If countersRead Then
                StoreTonerPercent(host, community, version, dayStamp, printedBlack, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                StoreTonerPercent(host, community, version, dayStamp, printedBlack, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, sysDescription, ResourceStrings.GetString(82433432), _deviceSerial, interfaceText)
                End If

                WriteXMLData(host, community, version, sourceTag, sysDescription, interfaceText, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceTag, sysDescription, interfaceText, macAddress, upTime, statusText, String.Empty, String.Empty, host, sysName, typeOfPoint, printerType)

            Catch ex As Exception
                _logger.TraceLog("SNMPv3==> " & host, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SNMPv3==> " & host, ResourceStrings.GetString(82378750))
            _logger.TraceLog("SNMPv3==> " & host, ex.Message)
        End Try
    End Sub
End Class
