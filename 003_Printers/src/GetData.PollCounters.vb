Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Management
Imports System.Net
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.Math
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class GetData

    Private Shared ReadOnly _trustedPrinterHosts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function AcceptPollCountersCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal policyErrors As SslPolicyErrors) As Boolean
        If policyErrors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        If request Is Nothing Then Return False
        SyncLock _trustedPrinterHosts
            Return _trustedPrinterHosts.Contains(request.RequestUri.Host)
        End SyncLock
    End Function

    'Sub de captura de backlog
    Private Sub PollCounters(ByVal printerAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, ResourceStrings.GetString(82358185))
        Try
            Dim serialText As String
            Dim packet As Object
            Dim reportDate As String
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim supplyCount1 As Integer
            Dim reply As String
            Dim agentParams As AgentParameters
            Dim value0 As String
            Dim baseKey As String
            Dim supplyCount4 As Integer
            Dim supplyCount2 As Integer
            Dim supplyCount6 As Integer
            Dim supplyCount5 As Integer
            Dim supplyParts As ArrayList
            Dim value1 As String
            Dim value2 As String
            Dim typeText As String
            Dim supplyCount3 As Integer

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim sampleTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            'Getting version
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim printerIp As New SnmpSharpNet.IpAddress(printerAddress)
            Dim target As New UdpTarget(CType(printerIp, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))
            requestPdu.VbList.Add(ResourceStrings.GetString(82314850))

            ' Make SNMP request
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            value0 = packet.Pdu.VbList(0).Value.ToString()
            baseKey = ResourceStrings.GetString(82433432)
            value1 = packet.Pdu.VbList(1).Value.ToString()
            value2 = packet.Pdu.VbList(2).Value.ToString()

            serialText = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            typeText = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, value0)
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, baseKey)
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, value1)
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, value2)
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, serialText)
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, typeText)

            statusText = String.Empty
            statusCode = packet.Pdu.VbList(3).Value.ToString()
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
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, statusText)
            Try
                supplyCount1 = 0
                supplyCount4 = 0
                supplyCount2 = 0
                supplyCount6 = 0
                supplyCount5 = 0
                supplyCount3 = 0

                Dim queriedCount As Integer = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82439498))

                SyncLock _trustedPrinterHosts
                    _trustedPrinterHosts.Add(printerAddress)
                End SyncLock
                Dim client As System.Net.WebClient = New DeviceWebClient(AddressOf AcceptPollCountersCertificate)
                reply = client.DownloadString(ResourceStrings.GetString(82381403) & printerAddress & ResourceStrings.GetString(82375531))
                reply = reply.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, reply)
                _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, ResourceStrings.GetString(82319628))

                supplyParts = New ArrayList
                supplyParts.Clear()

                supplyParts.AddRange(reply.Split("|"c))

                For Each line As Object In supplyParts

                    _logger.TraceLog(ResourceStrings.GetString(82329117) & line, reply)

                    If line.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount1 = supplyCount1 + CInt(tokens(0).Trim())
                    End If

                    If line.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount2 = supplyCount2 + CInt(tokens(0).Trim())
                    End If

                    If line.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount3 = supplyCount3 + CInt(tokens(0).Trim())
                    End If

                    If line.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount4 = supplyCount4 + CInt(tokens(0).Trim())
                    End If

                    If line.ToString().Contains(ResourceStrings.GetString(82317779)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount5 = supplyCount5 + CInt(tokens(0).Trim())
                    End If

                    If line.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                        Dim tokens() As String = line.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        supplyCount6 = supplyCount6 + CInt(tokens(0).Trim())
                    End If

                Next

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82436922) & supplyCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437526) & supplyCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82443870) & supplyCount3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437538) & supplyCount4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82380239) & supplyCount5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437485) & supplyCount6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82381431) & queriedCount)

                StoreTonerPercent(printerAddress, community, versionText, sampleTime, supplyCount1, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, value0, ResourceStrings.GetString(82433432), _deviceSerial, serialText)

                WriteXMLData(printerAddress, community, versionText, baseKey, value0, serialText, reportDate)

                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, baseKey, value0, serialText, typeText, value2, statusText, String.Empty, String.Empty, printerAddress, value1, extraField1, extraField2)
                Eventos = _deviceEvents.GetDeviceAlerts(printerAddress, community, versionText, serialText, _deviceName, _deviceSerial, supplyCount1)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex3 As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82329117) & printerAddress, ex3.Message)
        End Try
    End Sub
    'Sub de captura de SensitityBox
    Private Sub PollStatus(ByVal printerAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379712))
            Dim serialText As String
            Dim reportDate As String
            Dim baseKey As String = ResourceStrings.GetString(82433432)
            Dim modelText As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328254))
            serialText = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82368311))
            Dim counter1 As Integer
            Dim rawText As String
            Dim startIndex As Integer
            Dim statusCode As String
            Dim counter3 As Integer
            Dim deviceText As String
            Dim sampleTime As String
            Dim endIndex As Integer
            Dim infoText As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim detailText As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82442456))
            Dim hexText1 As String = HexToString(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText2 As String = HexToString(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            deviceText = HexToString(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            Dim extraField1 As String
            Dim extraField2 As String
            If deviceText.Equals(ResourceStrings.GetString(82373180)) Then
                rawText = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82329095))
                If rawText.Contains(ResourceStrings.GetString(82329564)) Then
                    startIndex = rawText.IndexOf(ResourceStrings.GetString(82329564)) + 3
                    endIndex = rawText.IndexOf(ResourceStrings.GetString(82414314), startIndex)
                    If endIndex > startIndex Then
                        deviceText = rawText.Substring(startIndex, endIndex - startIndex).Trim()
                    Else
                        deviceText = rawText.Substring(startIndex).Trim()
                    End If
                End If
            End If
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            extraField1 = ResourceStrings.GetString(82443000)
            extraField2 = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379679))
            statusCode = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82442432))
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379655))
            Try
                Dim counter9 As Integer = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82439498))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328201)))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328166)))
                Dim counter5 As Integer = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328119)))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328071)))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328532)))
                Dim counter4 As Integer = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328485)))
                counter1 = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328437)))
                Dim counter2 As Integer = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328387)))
                counter3 = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328350)))
                Dim counter7 As Integer = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328813)))
                Dim counter8 As Integer = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82328763))
                Dim counter6 As Integer = ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328713)))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328665)))
                ParseNumberFromBytes(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82328630)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82436922) & counter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82443894) & counter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82443870) & counter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437538) & counter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437526) & counter5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437499) & counter6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82328583) & counter7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82390642) & counter8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82381431) & counter9)
                StoreTonerPercent(printerAddress, community, versionText, sampleTime, counter1, counter3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), String.Empty, _dh.Toner, _dh.Color_Black, modelText, baseKey, _deviceSerial, serialText)
                StoreTonerPercent(printerAddress, community, versionText, sampleTime, counter1, counter3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Toner, _dh.Color_Cyan, modelText, baseKey, _deviceSerial, serialText)
                StoreTonerPercent(printerAddress, community, versionText, sampleTime, counter1, counter3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Toner, _dh.Color_Magenta, modelText, baseKey, _deviceSerial, serialText)
                StoreTonerPercent(printerAddress, community, versionText, sampleTime, counter1, counter3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), String.Empty, _dh.Toner, _dh.Color_Yellow, modelText, baseKey, _deviceSerial, serialText)
                Alertas = GetDeviceAlerts(printerAddress, community, versionText)
                Eventos = _deviceEvents.GetDeviceAlerts(printerAddress, community, versionText, serialText, _deviceName, _deviceSerial, counter1)
                WriteXMLData(printerAddress, community, versionText, baseKey, modelText, serialText, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, baseKey, modelText, serialText, deviceText, detailText, String.Empty, hexText1.Replace(","c, "#"c), hexText2.Replace(","c, "#"c), printerAddress, infoText.Replace(","c, "#"c), extraField1, extraField2)

            Catch ex2 As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82319531) & ex2.Message)
            End Try
        Catch ex3 As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379631) & ex3.Message)
        End Try
    End Sub

End Class
