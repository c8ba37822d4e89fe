Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Private Multi-Part Attribute Declarations"

#End Region

#Region "Private Multi-Part Methods"
    Private Sub CollectSnmpReport(ByVal host As String, ByVal community As String, ByVal version As String)
        Try
            Dim packet As Object
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim reportKey As String = ResourceStrings.GetString(82439336)
            Dim reportSource As String = ResourceStrings.GetString(82437233)
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            Select Case version.ToUpper().Trim()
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
            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            Dim target As UdpTarget = New UdpTarget(peer, 161, 2000, 1)
            Dim pdu As Pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82377560))
            pdu.VbList.Add(ResourceStrings.GetString(82314113))
            pdu.VbList.Add(ResourceStrings.GetString(82314077))
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim primaryCounter As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim secondaryCounter As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim webCounter As Integer = 0
            Dim tertiaryCounter As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Try
                Dim responseLines() As String = Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82377966), ResourceStrings.GetString(82314025)).ToString().Split(ControlChars.Cr)
                Dim lineParts() As String = responseLines(1).Split("."c)
                Dim numberParts() As String = lineParts(0).Replace(ResourceStrings.GetString(82402764), String.Empty).Split(","c)
                webCounter = CInt(numberParts(0))
            Catch webEx As Exception
            End Try
            Dim decodedText As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelName As String = ResourceStrings.GetString(82433432)

            Dim reading0 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim reading1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim reading4 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim reading3 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82436922) & webCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82437526) & secondaryCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82437485) & tertiaryCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82381431) & primaryCounter)

            HP_TonerOnly_Black_SNMP(host, community, version, _deviceName, _deviceSerial, reading0, reading1, primaryCounter, 0)

            Try
                WriteXMLData(host, community, version, modelName, reading0, reading1, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, modelName, reading0, reading1, decodedText, reading4, String.Empty, String.Empty, String.Empty, host, reading3, reportKey, reportSource)
            Catch saveEx As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & saveEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub CollectInkReport(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314472) & host, ResourceStrings.GetString(82358185))
        Try
            Dim packet As Object
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim reportKey As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82439333)
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case version.ToUpper().Trim()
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
            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            Dim target As UdpTarget = New UdpTarget(peer, 161, 2000, 1)
            Dim pdu As Pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try
            Dim reading0 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim modelName As String = ResourceStrings.GetString(82433432)
            Dim reading1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim reading2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim decodedFour As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedFive As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, reading0)
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, modelName)
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, reading1)
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, reading2)
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, decodedFour)
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, decodedFive)
            Dim trayName As String = String.Empty
            Dim trayCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case trayCode
                Case ResourceStrings.GetString(82437027)
                    trayName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    trayName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    trayName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    trayName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    trayName = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, trayName)
            Try
                Dim primaryCount As Integer = 0
                Dim secondaryCount As Integer = 0
                Dim dayCount As Integer = 0
                Dim validation As RemoteCertificateValidationCallback =
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) _
                        policyErrors = SslPolicyErrors.None OrElse
                        (TypeOf sender Is HttpWebRequest AndAlso
                         String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, host, StringComparison.OrdinalIgnoreCase))

                Dim client As WebClient = New DeviceWebClient(validation)
                Dim responseText As String = client.DownloadString(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82370850))
                client.Dispose()
                Dim missingFolder As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If missingFolder Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim filePath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & host & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(filePath, responseText.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                Dim xml As XmlDocument = New XmlDocument()
                xml.Load(filePath)
                primaryCount = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                secondaryCount = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                dayCount = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                Dim supplyLevel As Integer = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                Dim firstMatch As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And primaryCount < supplyLevel
                If firstMatch Then
                    primaryCount = supplyLevel
                End If

                Dim secondMatch As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And primaryCount < supplyLevel
                If secondMatch Then
                    primaryCount = supplyLevel
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & decodedFour & ResourceStrings.GetString(82436922) & primaryCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & decodedFour & ResourceStrings.GetString(82443894) & secondaryCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & decodedFour & ResourceStrings.GetString(82443870) & dayCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & decodedFour & ResourceStrings.GetString(82443833) & (dayCount + secondaryCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & decodedFour & ResourceStrings.GetString(82371168) & supplyLevel)
                Finally
                    File.Delete(filePath)
                End Try
                HP_Ink_OfficeJet_MCYK_XML(host, fileStamp, reading0, decodedFour, primaryCount, dayCount)
                WriteXMLData(host, community, version, modelName, reading0, decodedFour, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, modelName, reading0, decodedFour, decodedFive, reading2, trayName, String.Empty, String.Empty, host, reading1, reportKey, reportSource)
            Catch readEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82314445) & host, ResourceStrings.GetString(82371497) & readEx.Message)
            End Try
        Catch snmpEx As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314472) & host, snmpEx.Message)
        End Try
    End Sub

#End Region

End Class
