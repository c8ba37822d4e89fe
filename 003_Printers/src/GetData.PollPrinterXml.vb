Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Private"
#End Region

    Private Sub PollPrinterXml(ByVal ip As String, ByVal ComunitySNMP As String, ByVal VersionSNMP As String, ByVal Flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, ResourceStrings.GetString(82358185))
        Try
            ' SNMP community name
            Dim oCommunity As New OctetString(ComunitySNMP)
            Dim oParam As New AgentParameters(oCommunity)
            Dim oDefault1 As String = ResourceStrings.GetString(82443000)
            Dim oDefault2 As String = ResourceStrings.GetString(82439333)
            Dim oDataLeitura As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim oDataArquivo As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim oSnmpPacket As Object

            _reportLines.Clear()

            Select Case VersionSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    oParam.Version = SnmpVersion.Ver1
                    oSnmpPacket = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    oParam.Version = SnmpVersion.Ver2
                    oSnmpPacket = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    oParam.Version = SnmpVersion.Ver3
                    oSnmpPacket = New SnmpV3Packet()
            End Select

            Dim ipep As New SnmpSharpNet.IpAddress(ip)
            Dim target As New UdpTarget(CType(ipep, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            ' Add object identifiers
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                oSnmpPacket = target.Request(pdu, oParam)
            Finally
                target.Close()
            End Try

            Dim oValor0 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oTipo As String = ResourceStrings.GetString(82433432)
            Dim oValor1 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oValor2 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oModelo As String = HexToString(CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim oValor5 As String = HexToString(CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oValor0)
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oTipo)
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oValor1)
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oValor2)
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oModelo)
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oValor5)

            Dim oEstado As String = String.Empty
            Select Case CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    oEstado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    oEstado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    oEstado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    oEstado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    oEstado = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, oEstado)

            'Counters Current
            Try
                Dim iCount1 As Integer = 0
                Dim iCount2 As Integer = 0
                Dim iCount3 As Integer = 0
                Dim iCount4 As Integer = 0
                Dim iCount5 As Integer = 0
                Dim iCount6 As Integer = 0
                Dim iCount7 As Integer = 0
                Dim iCount8 As Integer = 0

                Dim objWC As New DeviceWebClient(New RemoteCertificateValidationCallback(
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                        Return policyErrors = SslPolicyErrors.None OrElse (request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase))
                    End Function))
                Dim oResposta As String = objWC.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))
                objWC.Dispose()

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim oArq As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & ip & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(oArq, oResposta.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim oDoc_XML As New XmlDocument()
                oDoc_XML.XmlResolver = Nothing
                oDoc_XML.Load(oArq)

                iCount1 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                iCount2 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                iCount3 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                Dim iCountLog As Integer = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And iCount1 < iCountLog Then
                    iCount1 = iCountLog
                End If
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And iCount1 < iCountLog Then
                    iCount1 = iCountLog
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82436922) & CStr(iCount1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82443894) & CStr(iCount2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82443870) & CStr(iCount3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82443833) & CStr(iCount3 + iCount2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82371168) & CStr(iCountLog))

                iCount4 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                iCount5 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                iCount6 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82437526) & CStr(iCount4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82407848) & CStr(iCount5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82407824) & CStr(iCount6))

                iCount7 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                iCount8 = CInt(oDoc_XML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82437499) & CStr(iCount8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82437485) & CStr(iCount7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82381431) & SendSetRequest(ip, ComunitySNMP, ResourceStrings.GetString(82414588), ResourceStrings.GetString(82314376)))

                Finally
                    File.Delete(oArq)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(ip, oDataArquivo, oValor0, oModelo, iCount1, iCount3)

                WriteXMLData(ip, ComunitySNMP, VersionSNMP, oTipo, oValor0, oModelo, oDataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, oDataLeitura, oTipo, oValor0, oModelo, oValor5, oValor2, oEstado, String.Empty, String.Empty, ip, oValor1, oDefault1, oDefault2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82313796) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try
                WriteXMLData(ip, ComunitySNMP, VersionSNMP, oTipo, oValor0, oModelo, oDataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, oDataLeitura, oTipo, oValor0, oModelo, oValor5, oValor2, oEstado, String.Empty, String.Empty, ip, oValor1, oDefault1, oDefault2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314408) & ip, ex.Message)
        End Try

    End Sub

    Private Sub PollPrinterText(ByVal ip As String, ByVal ComunitySNMP As String, ByVal VersionSNMP As String, ByVal Flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, ResourceStrings.GetString(82358185))
        Try
            Dim oSnmpPacket As Object

            ' SNMP community name
            Dim oCommunity As New OctetString(ComunitySNMP)
            Dim oParam As New AgentParameters(oCommunity)
            Dim oDefault1 As String = ResourceStrings.GetString(82443000)
            Dim oDefault2 As String = ResourceStrings.GetString(82439333)
            Dim oDataLeitura As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim oDataArquivo As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case VersionSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    oParam.Version = SnmpVersion.Ver1
                    oSnmpPacket = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    oParam.Version = SnmpVersion.Ver2
                    oSnmpPacket = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    oParam.Version = SnmpVersion.Ver3
                    oSnmpPacket = New SnmpV3Packet()
            End Select

            Dim ipep As New SnmpSharpNet.IpAddress(ip)
            Dim target As New UdpTarget(CType(ipep, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            ' Add object identifiers
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                oSnmpPacket = target.Request(pdu, oParam)
            Finally
                target.Close()
            End Try

            Dim oValor0 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oTipo As String = ResourceStrings.GetString(82433432)
            Dim oValor1 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oValor2 As String = CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim oModelo As String = HexToString(CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim oValor5 As String = HexToString(CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oValor0)
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oTipo)
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oValor1)
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oValor2)
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oModelo)
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oValor5)

            Dim oEstado As String = String.Empty
            Select Case CallByName(CallByName(CallByName(oSnmpPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    oEstado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    oEstado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    oEstado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    oEstado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    oEstado = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, oEstado)

            'Counters Current
            Dim aLinhas1 As String()
            If oModelo.Equals(ResourceStrings.GetString(82314322)) Then
                aLinhas1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314309)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
            Else
                aLinhas1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316418)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
            End If
            Dim aLinhas2 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314744)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
            Dim aLinhas3 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314683)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

            Dim iCount1 As Integer = CInt(aLinhas1(1).Trim.Replace("."c, ","c))
            Dim iCount2 As Integer = CInt(aLinhas2(2).Trim.Replace("."c, ","c))
            Dim iCount3 As Integer = CInt(aLinhas3(2).Trim.Replace("."c, ","c))
            Dim iCount4 As Integer = CInt(iCount1 / 16.3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82436922) & CStr(iCount1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82443894) & CStr(iCount2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82443870) & CStr(iCount3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & oDataLeitura & ResourceStrings.GetString(82438990) & oModelo & ResourceStrings.GetString(82314624) & CStr(iCount4))

            HP_Ink_OfficeJet_MCYK_XML(ip, oDataArquivo, oValor0, oModelo, iCount1, iCount3)

            Try
                WriteXMLData(ip, ComunitySNMP, VersionSNMP, oTipo, oValor0, oModelo, oDataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, oDataLeitura, oTipo, oValor0, oModelo, oValor5, oValor2, oEstado, String.Empty, String.Empty, ip, oValor1, oDefault1, oDefault2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314347) & ip, ex.Message)
        End Try

    End Sub

End Class
