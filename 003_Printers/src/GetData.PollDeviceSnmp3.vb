Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Security.Permissions
Imports System.Management
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

#Region "Lector HP Toner Jet Pro 300 Color 375 - XML"

    Private Sub PollDeviceSnmp3(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal extraFlag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ResourceStrings.GetString(82358185))
        Try
            Dim baseLevel As Integer
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim infoA As String = ResourceStrings.GetString(82439336)
            Dim infoB As String = ResourceStrings.GetString(82437233)
            Dim reportDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim sampleDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Dim packet As Object = Nothing
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim agentAddress As IpAddress
            agentAddress = New IpAddress(hostAddress)
            Dim target As UdpTarget
            target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim request As Pdu = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82368311))
            request.VbList.Add(ResourceStrings.GetString(82371372))
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim value0 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim constantText As String = ResourceStrings.GetString(82433432)
            Dim value1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim decodedText4 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText5 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, value0)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, constantText)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, value1)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, value2)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, decodedText4)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, decodedText5)
            Dim statusText As String = String.Empty
            Dim statusCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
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
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, statusText)

            Try

                Dim level As Integer = 0
                Dim secondLevel As Integer = 0
                Dim countA As Integer = 0
                Dim countB As Integer = 0
                Dim xmlPath As String
                'Consulta XML en Web 
                Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                Dim content As String
                Try
                    content = client.DownloadString(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82370850))
                Finally
                    client.Dispose()
                End Try
                Dim folderMissing As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If folderMissing Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                xmlPath = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & hostAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                System.IO.File.WriteAllText(xmlPath, content.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))


                Dim document As New XmlDocument()
                document.Load(xmlPath)

                level = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82372839))
                Dim extraValue As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82370678))

                Try
                    baseLevel = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                Catch

                End Try
                Try
                    countA = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                Catch exCount As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ResourceStrings.GetString(82371497) & exCount.Message)

                End Try
                Try
                    countB = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText) + CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText)
                Catch exCount As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ResourceStrings.GetString(82371497) & exCount.Message)
                End Try
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And level < baseLevel Then
                    level = baseLevel
                End If
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And level < baseLevel Then
                    level = baseLevel
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & decodedText4 & ResourceStrings.GetString(82436922) & level)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & decodedText4 & ResourceStrings.GetString(82437526) & countA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & decodedText4 & ResourceStrings.GetString(82437485) & countB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & decodedText4 & ResourceStrings.GetString(82381431) & extraValue)

                Finally
                    System.IO.File.Delete(xmlPath)
                End Try

                HP_Toner_LaserJet_XML(hostAddress, sampleDate, value0, decodedText4, level, secondLevel)
                WriteXMLData(hostAddress, community, versionText, constantText, value0, decodedText4, reportDate)

                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, constantText, value0, decodedText4, decodedText5, value2, statusText, String.Empty, String.Empty, hostAddress, value1, infoA, infoB)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ResourceStrings.GetString(82371497) & ex.Message)

            End Try
        Catch ex As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319491) & hostAddress, ex.Message)

        End Try
    End Sub
    Private Sub PollDeviceCounters2(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal extraFlag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, ResourceStrings.GetString(82358185))
        Try
            Dim infoA As String = ResourceStrings.GetString(82439336)
            Dim infoB As String = ResourceStrings.GetString(82437233)
            Dim reportDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim sampleDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Dim textA As String
            Dim constantText As String
            Dim textB As String
            Dim textC As String
            Dim textD As String
            textA = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82386066))
            constantText = ResourceStrings.GetString(82433432)
            textB = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82439233))
            textC = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442456))
            textD = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390088))
            Dim decodedText As String = HexToString(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82314850)).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, textA)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, constantText)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, textB)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, textC)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, textD)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, decodedText)
            Dim statusText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442432))
            Select Case statusText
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
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, statusText)

            Try

                Dim total As Integer = 0, countB As Integer = 0, countA As Integer = 0, countE As Integer = 0, countD As Integer = 0, countC As Integer = 0
                Dim extraValue As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82439498))
                Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                Dim pageText As String
                Try
                    pageText = client.DownloadString(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82375531))
                Finally
                    client.Dispose()
                End Try
                pageText = pageText.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(Chr(34), Chr(39))
                _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, pageText)
                _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, ResourceStrings.GetString(82319628))
                Dim parts As New ArrayList
                parts.Clear()
                parts.AddRange(pageText.Split("|"c))
                For Each item As Object In parts
                    _logger.TraceLog(ResourceStrings.GetString(82323342) & item, pageText)
                    If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        total = total + CInt(pieces(0).Trim)
                    End If
                    If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        countA = countA + CInt(pieces(0).Trim)
                    End If
                    If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        countC = countC + CInt(pieces(0).Trim)
                    End If
                    If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        countB = countB + CInt(pieces(0).Trim)
                    End If
                    If item.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        countD = countD + CInt(pieces(0).Trim)
                    End If
                    If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                        Dim pieces As String() = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        countE = countE + CInt(pieces(0).Trim)
                    End If
                Next

                If total.Equals(0) Then
                    total = countA + countB + countC
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82436922) & total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82437526) & countA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82437538) & countB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82380239) & countD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82437485) & countE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & textD & ResourceStrings.GetString(82381431) & extraValue)

                StoreTonerPercent(hostAddress, community, versionText, sampleDate, total, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, textA, ResourceStrings.GetString(82433432), _deviceSerial, textD)
                StoreTonerPercent(hostAddress, community, versionText, sampleDate, total, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, textA, ResourceStrings.GetString(82433432), _deviceSerial, textD)
                StoreTonerPercent(hostAddress, community, versionText, sampleDate, total, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, textA, ResourceStrings.GetString(82433432), _deviceSerial, textD)

                WriteXMLData(hostAddress, community, versionText, constantText, textA, textD, reportDate)

                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, constantText, textA, textD, decodedText, textC, statusText, String.Empty, String.Empty, hostAddress, textB, infoA, infoB)
                Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, textD, _deviceName, _deviceSerial, total)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82323342) & hostAddress, ex.Message)
        End Try
    End Sub

#End Region

End Class
