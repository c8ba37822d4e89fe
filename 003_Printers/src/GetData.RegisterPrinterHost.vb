Imports System.IO
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    Private Shared Sub RegisterPrinterHost(ByVal host As String)
        SyncLock _printerHosts
            _printerHosts.Add(host.Trim())
        End SyncLock
    End Sub

    Private Shared Function AcceptPrinterCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        If sslPolicyErrors = SslPolicyErrors.None Then Return True
        Dim request As WebRequest = TryCast(sender, WebRequest)
        If request Is Nothing OrElse request.RequestUri Is Nothing Then Return False
        SyncLock _printerHosts
            Return _printerHosts.Contains(request.RequestUri.DnsSafeHost) OrElse _printerHosts.Contains(request.RequestUri.Host)
        End SyncLock
    End Function

    Private Sub QueryPrinterStatus(ByVal strIPAddress As String, _
                                   ByVal strCommunity As String, _
                                   ByVal strSNMPVerion As String, _
                                   ByVal isSchedule As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, ResourceStrings.GetString(82358185))
        'We create a pkt as Object to avoid a compilation error as pkt can be SnmpV1Packet or SnmpV2Packet or SnmpV3Packet
        Dim pkt As Object
        Dim strModel As String
        Dim dtnow As String
        Dim requestPdu As Pdu
        Dim strStatusText As String
        Dim totalPages As Integer
        Dim xmlDoc As XmlDocument
        Dim lifetimePages As Integer
        Dim strSerialNo As String
        Dim colorPages As Integer
        Dim strPrinterType As String
        Dim blackPages As Integer
        Dim strFilePath As String
        Dim strDeviceName As String
        Dim strStatusInfo As String
        Dim strFirmware As String
        Dim client As WebClient
        Dim strHostAddress As String
        Dim strPortAdd As String
        Dim strDateStamp As String
        Dim strXml As String

        Try
            Dim NewParam As New AgentParameters(New OctetString(strCommunity))

            strHostAddress = ResourceStrings.GetString(82443000)
            strPortAdd = ResourceStrings.GetString(82439333)
            dtnow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case strSNMPVerion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    NewParam.Version = SnmpVersion.Ver1
                    pkt = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    NewParam.Version = SnmpVersion.Ver2
                    pkt = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    NewParam.Version = SnmpVersion.Ver3
                    pkt = New SnmpSharpNet.SnmpV3Packet()
            End Select

            '---UDPTarget
            Dim IPA As New SnmpSharpNet.IpAddress(strIPAddress)
            Dim UDPT As New UdpTarget(IPA, 161, 2000, 1)

            '---For SNMPv1 & SNMPv2c packet
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                pkt = UDPT.Request(requestPdu, NewParam)
            Finally
                UDPT.Close()
            End Try

            strSerialNo = pkt.Pdu.VbList(0).Value.ToString()
            strPrinterType = ResourceStrings.GetString(82433432)
            strDeviceName = pkt.Pdu.VbList(1).Value.ToString()
            strStatusInfo = pkt.Pdu.VbList(2).Value.ToString()
            strModel = HexToString(pkt.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            strFirmware = HexToString(pkt.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strSerialNo)
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strPrinterType)
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strDeviceName)
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strStatusInfo)
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strModel)
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strFirmware)

            strStatusText = String.Empty
            Select Case pkt.Pdu.VbList(3).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    strStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatusText = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, strStatusText)

            Try
                totalPages = 0
                blackPages = 0
                colorPages = 0
                RegisterPrinterHost(strIPAddress)
                client = New DeviceWebClient(AddressOf AcceptPrinterCertificate)
                strXml = client.DownloadString(ResourceStrings.GetString(82381403) + strIPAddress + ResourceStrings.GetString(82370850))
                client.Dispose()
                If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If
                strFilePath = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + strIPAddress + ResourceStrings.GetString(82402613) + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(strFilePath, strXml.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                xmlDoc = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(strFilePath)
                totalPages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                blackPages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                colorPages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                lifetimePages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And totalPages < lifetimePages Then
                    totalPages = lifetimePages
                End If
                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And totalPages < lifetimePages Then
                    totalPages = lifetimePages
                End If

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82436922) + CStr(totalPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82443894) + CStr(blackPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82443870) + CStr(colorPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82443833) + CStr(colorPages + blackPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82371168) + CStr(lifetimePages))
                Finally
                    File.Delete(strFilePath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(strIPAddress, strDateStamp, strSerialNo, strModel, totalPages, colorPages)
                WriteXMLData(strIPAddress, strCommunity, strSNMPVerion, strPrinterType, strSerialNo, strModel, dtnow)
                SaveInventoryReport(_deviceName, _deviceSerial, dtnow, strPrinterType, strSerialNo, strModel, strFirmware, strStatusInfo, strStatusText, String.Empty, String.Empty, strIPAddress, strDeviceName, strHostAddress, strPortAdd)
            Catch exc As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, ResourceStrings.GetString(82371497) + exc.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319709) + strIPAddress, ex.Message)
        End Try

    End Sub

    Private Sub QueryInkLevels(ByVal strIPAddress As String, _
                               ByVal strCommunity As String, _
                               ByVal strSNMPVerion As String, _
                               ByVal isSchedule As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, ResourceStrings.GetString(82358185))
        Try
            'We create a pkt as Object to avoid a compilation error as pkt can be SnmpV1Packet or SnmpV2Packet or SnmpV3Packet
            Dim pkt As Object
            Dim colorPages As Integer
            Dim strModel As String
            Dim blackPages As Integer
            Dim requestPdu As Pdu
            Dim strStatusText As String
            Dim dtnow As String
            Dim totalPages As Integer
            Dim strDateStamp As String
            Dim strPrinterType As String
            Dim otherPages As Integer
            Dim strData As String
            Dim valueList As System.Collections.ArrayList
            Dim strSerialNo As String
            Dim strDeviceName As String
            Dim strStatusInfo As String
            Dim strFirmware As String
            Dim client As WebClient

            Dim NewParam As New AgentParameters(New OctetString(strCommunity))
            Dim strHostAddress As String = ResourceStrings.GetString(82443000)
            Dim strPortAdd As String = ResourceStrings.GetString(82437233)
            dtnow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strDateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case strSNMPVerion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    NewParam.Version = SnmpVersion.Ver1
                    pkt = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    NewParam.Version = SnmpVersion.Ver2
                    pkt = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    NewParam.Version = SnmpVersion.Ver3
                    pkt = New SnmpSharpNet.SnmpV3Packet()
            End Select

            '---UDPTarget
            Dim IPA As New SnmpSharpNet.IpAddress(strIPAddress)
            Dim UDPT As New UdpTarget(IPA, 161, 2000, 1)

            '---For SNMPv1 & SNMPv2c packet
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))
            requestPdu.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                pkt = UDPT.Request(requestPdu, NewParam)
            Finally
                UDPT.Close()
            End Try

            strSerialNo = pkt.Pdu.VbList(0).Value.ToString()
            strPrinterType = ResourceStrings.GetString(82433432)
            strDeviceName = pkt.Pdu.VbList(1).Value.ToString()
            strStatusInfo = pkt.Pdu.VbList(2).Value.ToString()
            strModel = HexToString(pkt.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            strFirmware = HexToString(pkt.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strSerialNo)
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strPrinterType)
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strDeviceName)
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strStatusInfo)
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strModel)
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strFirmware)

            strStatusText = String.Empty
            Select Case pkt.Pdu.VbList(3).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    strStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatusText = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, strStatusText)

            Try
                totalPages = 0
                blackPages = 0
                colorPages = 0
                otherPages = 0
                RegisterPrinterHost(strIPAddress)
                client = New DeviceWebClient(AddressOf AcceptPrinterCertificate)
                strData = client.DownloadString(ResourceStrings.GetString(82389888) + strIPAddress + ResourceStrings.GetString(82375531))
                client.Dispose()
                strData = strData.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                valueList = New System.Collections.ArrayList()
                valueList.Clear()
                valueList.AddRange(strData.Split("|"c))
                _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, ResourceStrings.GetString(82319628))

                For Each entry As Object In valueList
                    If entry.ToString().Contains(ResourceStrings.GetString(82320107)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320107), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        blackPages = blackPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82320001)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320001), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        blackPages = blackPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82319912)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82319912), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        blackPages = blackPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82320336)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320336), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        colorPages = colorPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82320263)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320263), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        colorPages = colorPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82320171)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320171), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        colorPages = colorPages + CInt(rowdet(0).Trim())
                    End If
                    If entry.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                        Dim rowdet As String() = entry.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        otherPages = otherPages + CInt(rowdet(0).Trim())
                    End If
                Next

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82443894) + CStr(blackPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82443870) + CStr(colorPages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82436922) + CStr(colorPages + blackPages))
                totalPages = colorPages + blackPages
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtnow + ResourceStrings.GetString(82438990) + strModel + ResourceStrings.GetString(82396728) + CStr(otherPages))

                StoreTonerPercent(strIPAddress, strCommunity, strSNMPVerion, strDateStamp, totalPages, colorPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Ink_Cartridge, _dh.Color_Black, strSerialNo, ResourceStrings.GetString(82433432), _deviceSerial, strModel)
                StoreTonerPercent(strIPAddress, strCommunity, strSNMPVerion, strDateStamp, totalPages, colorPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Ink_Cartridge, _dh.Color_Cyan, strSerialNo, ResourceStrings.GetString(82433432), _deviceSerial, strModel)
                StoreTonerPercent(strIPAddress, strCommunity, strSNMPVerion, strDateStamp, totalPages, colorPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Ink_Cartridge, _dh.Color_Magenta, strSerialNo, ResourceStrings.GetString(82433432), _deviceSerial, strModel)
                StoreTonerPercent(strIPAddress, strCommunity, strSNMPVerion, strDateStamp, totalPages, colorPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Ink_Cartridge, _dh.Color_Yellow, strSerialNo, ResourceStrings.GetString(82433432), _deviceSerial, strModel)
                WriteXMLData(strIPAddress, strCommunity, strSNMPVerion, strPrinterType, strSerialNo, strModel, dtnow)
                SaveInventoryReport(_deviceName, _deviceSerial, dtnow, strPrinterType, strSerialNo, strModel, strFirmware, strStatusInfo, strStatusText, String.Empty, String.Empty, strIPAddress, strDeviceName, strHostAddress, strPortAdd)
            Catch exc As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, ResourceStrings.GetString(82371497) + exc.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319672) + strIPAddress, ex.Message)
        End Try
    End Sub

End Class
