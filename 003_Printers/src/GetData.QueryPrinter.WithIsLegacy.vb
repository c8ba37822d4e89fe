Imports TorneRo.Resources.Library
Imports System.Management
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Net.Mail
Imports SnmpSharpNet
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data.SqlClient

Imports System.Net
Imports System.Media
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

    Private Sub QueryPrinter(ipAddress As String, community As String, varVersion As String, isLegacy As Boolean)
        _logger.TraceLog("Start Collecting Data: " & ipAddress, "StartHttpRFC")
        Try
            Dim packet As Object

            Dim BaseVersionParam As OctetString = New OctetString(community)
            Dim BaseViewParams As AgentParameters = New AgentParameters(BaseVersionParam)
            Dim connection_error As String = "HTTP Disabled and RFC1213 is not available"
            Dim Firmware_Download_Status As String = "No"
            Dim sAllDay = Format(DateTime.Now, "dddddddddddddd")
            Dim sAllTime = Format(DateTime.Now, "dd MMMM,yyyy")

            _reportLines.Clear()

            Select Case varVersion.ToUpper().Trim()
                Case "V1"
                    BaseViewParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "V2"
                    BaseViewParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "V3"
                    BaseViewParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            'Connect to the specified IP
            Dim Agent2 As New SnmpSharpNet.IpAddress(ipAddress)
            Dim target2 As New UdpTarget(Agent2, 161, 2000, 1)
            Dim pdu5 As New Pdu(PduType.Get)

            'Query RFC1213 Stuf
            pdu5.VbList.Add(".1.3.6.1.2.1.1.5.0")
            pdu5.VbList.Add(".1.3.6.1.2.1.43.5.1.1.16.1")
            pdu5.VbList.Add(".1.3.6.1.2.1.43.5.1.1.21.1")
            pdu5.VbList.Add(".1.3.6.1.2.1.43.10.2.1.4.1.1")
            pdu5.VbList.Add(".1.3.6.1.2.1.43.5.1.1.1.1.")
            pdu5.VbList.Add(".1.3.6.1.2.1.1.1.0")
            pdu5.VbList.Add(".1.3.6.1.2.1.43.5.1.1.2.1")

            Try
                packet = target2.Request(pdu5, BaseViewParams)
            Finally
                target2.Close()
            End Try

            'Start building the data returned
            Dim result As String = packet.Pdu.VbList(0).Value.ToString()
            Dim check_result As String = "SNMP Ok"
            Dim snmpResultBW As String = packet.Pdu.VbList(1).Value.ToString()
            Dim snmpResultCl As String = packet.Pdu.VbList(2).Value.ToString()
            Dim resultClean As String = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace(" ", String.Empty).Replace(Chr(13), String.Empty).Replace(Chr(10), String.Empty).Replace(vbCrLf, String.Empty).Replace(Chr(32), String.Empty))
            Dim snmpResultVersion As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(" ", String.Empty).Replace(Chr(13), String.Empty).Replace(Chr(10), String.Empty).Replace(vbCrLf, String.Empty).Replace(Chr(32), String.Empty))

            _logger.TraceLog("Start Collecting Data: " & ipAddress, result)
            _logger.TraceLog("Start Collecting Data: " & ipAddress, check_result)
            _logger.TraceLog("Start Collecting Data: " & ipAddress, snmpResultBW)
            _logger.TraceLog("Start Collecting Data: " & ipAddress, snmpResultCl)
            _logger.TraceLog("Start Collecting Data: " & ipAddress, resultClean)
            _logger.TraceLog("Start Collecting Data: " & ipAddress, snmpResultVersion)

            Dim snmpResultPrinterStatus As String
            Dim PrinerStatus As String = String.Empty

            'Determine Printer Status
            snmpResultPrinterStatus = packet.Pdu.VbList(3).Value.ToString()
            Select Case snmpResultPrinterStatus
                Case ResourceStrings.GetString(82437027)
                    PrinerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinerStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog("Start Collecting Data: " & ipAddress, PrinerStatus)

            Try

                Dim bwComp As Integer = 0
                Dim AltBwComp As Integer = 0
                Dim ClComp As Integer = 0
                Dim AltClComp As Integer = 0
                Dim FaxBwComp As Integer = 0
                Dim FaxClComp As Integer = 0
                Dim TotalComp As Integer = 0
                Dim TotalScanComp As Integer = 0
                Dim ScanClComp As Integer = 0
                Dim ScanBwComp As Integer = 0
                Dim FaxPrintsBwComp As Integer = 0
                Dim FaxPrintsClComp As Integer = 0
                Dim FaxScanClComp As Integer = 0

                Dim SnmpCounterA As Integer = QueryValueInt(ipAddress, community, varVersion, ResourceStrings.GetString(82439498))
                Dim SnmpCounterB As Integer = QueryValueInt(ipAddress, community, varVersion, ResourceStrings.GetString(82372784))
                Dim SnmpCounterC As Integer = QueryValueInt(ipAddress, community, varVersion, ResourceStrings.GetString(82372839))

                Dim FaxScanBwComp As Integer = 0
                Dim CopyScanComp As Integer = 0
                Dim CopyPrintsComp As Integer = 0
                Dim CopyScanPrintsComp As Integer = 0

                Try
                    Dim certCallback As RemoteCertificateValidationCallback =
                        Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                            If policyErrors = SslPolicyErrors.None Then Return True
                            Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                            Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, ipAddress.Trim(), StringComparison.OrdinalIgnoreCase)
                        End Function

                    Dim pageClient As New DeviceWebClient(certCallback)
                    Dim strHttpResult As String = pageClient.DownloadString(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82375531))
                    strHttpResult = strHttpResult.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog("Start Collecting Data: " & ipAddress, strHttpResult)
                    _logger.TraceLog("Start Collecting Data: " & ipAddress, ResourceStrings.GetString(82319628))

                    Dim strLinesList As ArrayList = New ArrayList()
                    strLinesList.Clear()
                    strLinesList.AddRange(strHttpResult.Split("|"c))

                    For Each strLine As Object In strLinesList

                        _logger.TraceLog("Start Collecting Data: " & strLine, strHttpResult)
                        If strLine.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            bwComp = bwComp + CInt(strResultArray(0).Trim())

                        End If

                        If strLine.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            ClComp = ClComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            AltBwComp = AltBwComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            FaxBwComp = FaxBwComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            FaxScanClComp = FaxScanClComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            AltClComp = AltClComp + CInt(strResultArray(0).Trim())

                        End If
                        If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                            If strLine.ToString.Contains(ResourceStrings.GetString(82329499)) Then
                                Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82329499), String.Empty) _
                                    .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                                TotalComp = TotalComp + CInt(strResultArray(0).Trim())

                            End If
                        Else
                            If strLine.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                                Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty) _
                                    .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                                TotalComp = TotalComp + CInt(strResultArray(0).Trim())

                            End If
                        End If
                        If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                            If strLine.ToString.Contains(ResourceStrings.GetString(82324062)) Then
                                Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82324062), String.Empty) _
                                    .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                                ScanBwComp = ScanBwComp + CInt(strResultArray(0).Trim())

                            End If
                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            FaxClComp = FaxClComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82320263)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82320263), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            FaxScanBwComp = FaxScanBwComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82320001)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82320001), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            CopyScanComp = CopyScanComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82320107)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82320107), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            CopyPrintsComp = CopyPrintsComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82320336)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82320336), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            CopyScanPrintsComp = CopyScanPrintsComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            TotalScanComp = TotalScanComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            ScanClComp = ScanClComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82324537)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82324537), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            _logger.TraceLog(ResourceStrings.GetString(82329410), CInt(strResultArray(0).Trim).ToString)

                            FaxPrintsClComp = FaxPrintsClComp + CInt(strResultArray(0).Trim())

                        End If
                        If strLine.ToString.Contains(ResourceStrings.GetString(82329395)) Then
                            Dim strResultArray As String() = strLine.ToString.Replace(ResourceStrings.GetString(82329395), String.Empty) _
                                .Replace("::", String.Empty).Replace("|", String.Empty).Split(".")

                            _logger.TraceLog(ResourceStrings.GetString(82329410), CInt(strResultArray(0).Trim).ToString)

                            FaxPrintsBwComp = FaxPrintsBwComp + CInt(strResultArray(0).Trim())

                        End If
                    Next

                Catch ex As Exception
                    _logger.TraceLog("Start Collecting Data: " & ipAddress, ex.Message)
                End Try

                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82436922) & bwComp)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82443894) & AltBwComp)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82443870) & ClComp)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82437526) & FaxBwComp)

                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82349153) & CopyScanComp)
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82349142) & FaxScanBwComp)
                End If

                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82437538) & AltClComp)

                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82325713) & CopyPrintsComp)
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82325689) & CopyScanPrintsComp)
                End If

                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82380239) & TotalComp)

                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82380222) & TotalScanComp)
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82380196) & ScanClComp)
                End If

                If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82379870) & ScanBwComp)
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82380173) & FaxPrintsBwComp)
                    _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82380147) & FaxPrintsClComp)
                End If

                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82437485) & FaxClComp)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82381431) & SnmpCounterA)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82319590) & SnmpCounterC)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & sAllDay & "|" & resultClean & ResourceStrings.GetString(82319553) & SnmpCounterB)

                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, SnmpCounterA, SnmpCounterB, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, SnmpCounterA, SnmpCounterB, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, SnmpCounterA, SnmpCounterB, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, SnmpCounterA, SnmpCounterB, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, bwComp, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, bwComp, 0, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Document_Feeder, _dh.Color_Na, result, "SNMP Ok", _deviceSerial, resultClean)
                StoreTonerPercent(ipAddress, community, varVersion, sAllTime, bwComp, 0, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, result, "SNMP Ok", _deviceSerial, resultClean)

                WriteXMLData(ipAddress, community, varVersion, check_result, result, resultClean, sAllDay)

                SaveInventoryReport(_deviceName, _deviceSerial, sAllDay, check_result, result, resultClean, snmpResultVersion, snmpResultCl, PrinerStatus, String.Empty, String.Empty, ipAddress, snmpResultBW, connection_error, Firmware_Download_Status)

            Catch ex As Exception
                _logger.TraceLog("Start Collecting Data: " & ipAddress, "Error: " & ex.Message)
            End Try

        Catch e As SnmpSharpNet.SnmpException
            _logger.TraceLog("Start Collecting Data: " & ipAddress, "Collecting Data Exception: Host Down ")
            _logger.TraceLog("Start Collecting Data: " & ipAddress, e.Message)
        End Try
    End Sub

End Class
