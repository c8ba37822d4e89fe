Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData



#Region "SNMPv1 SNMPv2c SNMPv3"

#Region "SNMP HP OfficeJet Pro"
    Private Sub PollPrinter61(ByVal hostAddress As String,
                         ByVal communityName As String,
                         ByVal versionName As String,
                         ByVal enabled As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, ResourceStrings.GetString(82358185))

        Try
            Dim communityString As OctetString = New OctetString(communityName)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim extraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim extraInfo2 As String = ResourceStrings.GetString(82439333)
            Dim timestamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim inkTimestamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Dim packet As Object
            Select Case versionName.ToUpper.Trim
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

            Dim agentAddress As IpAddress = New IpAddress(hostAddress)
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, Net.IPAddress), 161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            Dim value0 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim label As String = ResourceStrings.GetString(82433432)
            Dim value1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim decodedValue4 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue5 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, value0)
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, label)
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, value1)
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, value2)
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, decodedValue4)
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, decodedValue5)

            Dim statusText As String = String.Empty

            Dim statusCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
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

            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, statusText)

            Try
                Dim group1First As Integer = 0
                Dim group1Second As Integer = 0
                Dim group1Third As Integer = 0
                Dim group2First As Integer = 0
                Dim group2Second As Integer = 0
                Dim group2Third As Integer = 0
                Dim group3Value As Integer = 0
                Dim group4Value As Integer = 0
                Dim altTotal As Integer

                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                                                                                  Dim request As Net.HttpWebRequest = TryCast(sender, Net.HttpWebRequest)
                                                                                  If request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, hostAddress, StringComparison.OrdinalIgnoreCase) Then
                                                                                      Return True
                                                                                  End If
                                                                                  Return policyErrors = SslPolicyErrors.None
                                                                              End Function

                Dim result As String
                Using webClient As New DeviceWebClient(validation)
                    result = webClient.DownloadString(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82370850))
                End Using
                Dim exists As Boolean = Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False)
                If exists Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If
                Dim xmlPath As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + hostAddress + ResourceStrings.GetString(82402613) + Format(Date.Now, ResourceStrings.GetString(82374233)) + ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlPath, result.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim doc As New XmlDocument
                doc.Load(xmlPath)
                group1First = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                group1Second = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                group1Third = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                altTotal = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                If (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441))) And (group1First < altTotal) Then
                    group1First = altTotal
                End If

                If (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431))) And (group1First < altTotal) Then
                    group1First = altTotal
                End If
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82436922) + CStr(group1First))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82443894) + CStr(group1Second))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82443870) + CStr(group1Third))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82443833) + CStr(group1Third + group1Second))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82371168) + CStr(altTotal))


                group2First = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                group2Second = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                group2Third = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82437526) + CStr(group2First))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82407848) + CStr(group2Second))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82407824) + CStr(group2Third))

                group3Value = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                group4Value = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82437499) + CStr(group4Value))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + decodedValue4 + ResourceStrings.GetString(82437485) + CStr(group3Value))

                Finally
                    File.Delete(xmlPath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(hostAddress, inkTimestamp, value0, decodedValue4, group1First, group1Third)
                WriteXMLData(hostAddress, communityName, versionName, label, value0, decodedValue4, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, label, value0, decodedValue4, decodedValue5, value2, statusText, String.Empty, String.Empty, hostAddress, value1, extraInfo1, extraInfo2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, ResourceStrings.GetString(82371497) + ex.Message)
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82313796) + hostAddress, ex.Message)
        End Try
    End Sub


#End Region

#End Region

End Class
