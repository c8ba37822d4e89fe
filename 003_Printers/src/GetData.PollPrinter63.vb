Imports System.IO
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.Xml
Imports SnmpSharpNet
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates


Partial Public Class GetData

    Private Sub PollPrinter63(ByVal printerAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Dim snmpResult As Object
        Dim timestamp As String
        Dim requestPdu As Pdu
        Dim itemValue1 As String
        Dim xmlDoc As XmlDocument
        Dim statusText, statusCode As String
        Dim agentParams As AgentParameters
        Dim totalZ As Integer
        Dim deviceNameText, versionKey As String
        Dim totalY As Integer
        Dim xmlPath, fixedLabel As String
        Dim totalX, detailX, detailY, detailZ, extraA, extraB As Integer
        Dim client As WebClient
        Dim communityString As OctetString
        Dim fixedText1, fixedText2, dateText As String
        Dim address As SnmpSharpNet.IpAddress
        Dim target As UdpTarget
        Dim itemValue0, xmlContent As String
        Dim listValue As Integer
        Dim folderMissing As Boolean

        Try
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            fixedText1 = ResourceStrings.GetString(82443000)
            fixedText2 = ResourceStrings.GetString(82439333)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            versionKey = versionName.ToUpper.Trim
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet
            End Select

            address = New SnmpSharpNet.IpAddress(printerAddress)
            target = New UdpTarget(address, 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392030))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371027))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370939))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370903))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            Try
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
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

            deviceNameText = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Trim
            deviceNameText = HexToString(deviceNameText.Replace(ResourceStrings.GetString(82412121), String.Empty))
            fixedLabel = ResourceStrings.GetString(82433432)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82436922) & CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82390642) & CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            itemValue1 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            itemValue0 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Try
                totalX = 0
                totalY = 0
                totalZ = 0
                detailX = 0
                detailY = 0
                detailZ = 0
                extraA = 0
                extraB = 0

                client = New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, printerAddress, StringComparison.OrdinalIgnoreCase)))
                Try
                    xmlContent = client.DownloadString(ResourceStrings.GetString(82381403) & printerAddress & ResourceStrings.GetString(82370850))
                Finally
                    client.Dispose()
                End Try

                folderMissing = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If folderMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                xmlPath = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & printerAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlPath, xmlContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmlDoc = New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlPath)
                totalX = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText
                totalY = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText
                totalZ = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82443894) & totalY)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82443870) & totalZ)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82443833) & CStr(totalZ + totalY))

                HP_Toner_LaserJet_XML(printerAddress, dateText, itemValue0, itemValue1, totalX, totalZ)

                listValue = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82371168) & listValue)

                Try
                    detailX = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText
                    detailY = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText
                    detailZ = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82437526) & detailX)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82407848) & detailY)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82407824) & detailZ)
                Catch
                End Try

                Try
                    extraA = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText
                    extraB = xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82437499) & extraB)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & itemValue1 & ResourceStrings.GetString(82437485) & extraA)
                Catch
                End Try

                Finally
                    File.Delete(xmlPath)
                End Try
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82315187) & printerAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try
                WriteXMLData(printerAddress, community, versionName, fixedLabel, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, fixedLabel, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, deviceNameText, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString, statusText, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString, printerAddress, CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString, fixedText1, fixedText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()
        End Try
    End Sub
End Class
