Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports SnmpSharpNet
Partial Public Class GetData

#Region "Declarations"



#End Region

#Region "Functions"

    Private Sub GravaHPDataClaria(ip As String, community As String, version As String, compare As Boolean)
        Try
            Dim networkPrinter As OctetString = New OctetString(community)
            Dim aparam As AgentParameters = New AgentParameters(networkPrinter)
            ' Modelo e Serial
            Dim modelSerialMib As String = ResourceStrings.GetString(82443000)
            Dim modelNameMib As String = ResourceStrings.GetString(82437233)

            'sistema DateTime:
            Dim hjDBT As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hjOnlyDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            Select Case version.ToUpper().Trim()
                ' SNMP v1
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    Dim rcvPacket As SnmpV1Packet = New SnmpV1Packet
                    ' SNMP v2c
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    Dim rcvPacket As SnmpV2Packet = New SnmpV2Packet
                    ' SNMP v3
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    Dim rcvPacket As SnmpV3Packet = New SnmpV3Packet
            End Select

            ' Construct target
            Dim ipadd As IpAddress = New IpAddress(ip)
            Dim target As UdpTarget = New UdpTarget(ipadd, 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu As Pdu = New Pdu(PduType.Get)

            Try
                target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try


            Dim dpInkReplace As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            Dim hp_modMib As String = ResourceStrings.GetString(82433320)

            ' Alertas

            Dim hp_Prt_alrt_0_Index As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))

            Dim hp_Prt_alrt_0_Code As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))

            Dim ImpressorStatus As String = String.Empty

            Select Case QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
                Case ResourceStrings.GetString(82437027) : ImpressorStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : ImpressorStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : ImpressorStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : ImpressorStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : ImpressorStatus = ResourceStrings.GetString(82436943)
            End Select


            'printers counters:
            Dim hp_snMib As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82331539))
            Dim deviceInfo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82337553))
            Dim decodedText1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hp_Prt_self_insert_0_INTEGERTotalClaria As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            Dim hp_Prt_self_insert_0_INTEGER32Claria As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82331421))
            Dim hp_Prt_self_insert_1_INTEGER32Claria As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82335991))


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82436922) & hp_Prt_self_insert_0_INTEGERTotalClaria)


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82443894) & hp_Prt_self_insert_0_INTEGER32Claria)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82443870) & hp_Prt_self_insert_1_INTEGER32Claria)

            Try
                Dim totalCounter1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336593))
                Dim partCounter1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336552))
                Dim diffCounter1 As Integer = totalCounter1 - partCounter1
                Dim totalCounter2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336515))
                Dim partCounter2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336986))
                Dim diffCounter2 As Integer = totalCounter2 - partCounter2
                Dim totalCounter3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336949))
                Dim partCounter3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336908))
                Dim diffCounter3 As Integer = totalCounter3 - partCounter3
                Dim totalCounter4 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336871))
                Dim partCounter4 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336830))
                Dim diffCounter4 As Integer = totalCounter4 - partCounter4
                Dim totalCounter5 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336777))
                Dim partCounter5 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337248))
                Dim diffCounter5 As Integer = totalCounter5 - partCounter5
                Dim totalCounter6 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337211))
                Dim partCounter6 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337170))
                Dim diffCounter6 As Integer = totalCounter6 - partCounter6
                Dim totalCounter7 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337133))
                Dim partCounter7 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337092))
                Dim diffCounter7 As Integer = totalCounter7 - partCounter7
                Dim totalCounter8 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337055))
                Dim partCounter8 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337526))
                Dim diffCounter8 As Integer = totalCounter8 - partCounter8

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82380239) & totalCounter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82380222) & diffCounter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82380196) & partCounter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82379870) & totalCounter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82380173) & diffCounter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82380147) & partCounter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82392937) & totalCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330673) & diffCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330663) & partCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337453) & totalCounter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337413) & diffCounter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337436) & partCounter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82349351) & totalCounter5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330775) & diffCounter5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330749) & partCounter5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82395569) & totalCounter6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330722) & diffCounter6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82330696) & partCounter6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337387) & totalCounter7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337343) & diffCounter7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337360) & partCounter7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82401323) & totalCounter8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337285) & diffCounter8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82337307) & partCounter8)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82425258), ResourceStrings.GetString(82407319) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82425258), ResourceStrings.GetString(82333857))
                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) _
                    policyErrors = SslPolicyErrors.None OrElse _
                    (TypeOf sender Is System.Net.HttpWebRequest AndAlso _
                     String.Equals(DirectCast(sender, System.Net.HttpWebRequest).RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase))
                Dim pageText As String
                Using client As System.Net.WebClient = New DeviceWebClient(validation)
                    pageText = client.DownloadString(ResourceStrings.GetString(82389888) & ip & ResourceStrings.GetString(82335791))
                End Using
                pageText = pageText.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))
                Dim pageParts As System.Collections.ArrayList = New System.Collections.ArrayList
                pageParts.Clear()
                pageParts.AddRange(pageText.Split(New Char() {"$"c}))
                Dim pageTotal As Integer = 0
                For pageIndex As Integer = 0 To pageParts.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82425258), ResourceStrings.GetString(82333814) & pageParts(pageIndex))
                    Dim isCounterEntry As Boolean = pageParts(pageIndex).ToString().Contains(ResourceStrings.GetString(82333721)) Or pageParts(pageIndex).ToString().Contains(ResourceStrings.GetString(82333709))
                    If isCounterEntry Then
                        pageTotal = pageTotal + CInt(String.Join(Nothing, Regex.Split(CStr(pageParts(pageIndex + 3)), ResourceStrings.GetString(82406153))))
                    End If
                Next
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82437485) & pageTotal)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82425258), ResourceStrings.GetString(82407319) & ex.Message)
            End Try

            Try
                Dim inkLevel As String = String.Empty
                Dim splSerialDoc As String = CStr(_dh.Spl_Serial_Doc)
                Dim hpRegReplaceString As String = String.Empty
                Dim inkCartridge As String = _dh.Ink_Cartridge
                Dim cartridgeIndex As Integer = 0
                Dim ColorType As String = String.Empty

                'BLACK
                inkLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'Nível de Impressão do Preto

                cartridgeIndex = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                ColorType = _dh.Color_Black
                hpRegReplaceString = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82438990) & hp_Prt_self_insert_0_INTEGERTotalClaria & ResourceStrings.GetString(82438990) & inkLevel & ResourceStrings.GetString(82438990) & _
                            splSerialDoc & ResourceStrings.GetString(82438990) & hpRegReplaceString & ResourceStrings.GetString(82438990) & inkCartridge & ResourceStrings.GetString(82438990) & cartridgeIndex & ResourceStrings.GetString(82438990) & ColorType)

                'LOG
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hjOnlyDate, dpInkReplace, hp_modMib, hp_snMib, _dh.Ink_Cartridge, _dh.Color_Black, inkLevel, hp_Prt_self_insert_0_INTEGERTotalClaria, splSerialDoc, cartridgeIndex)

                'CYAN
                inkLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'Nível de Impressão do Ciano

                cartridgeIndex = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715))
                ColorType = _dh.Color_Cyan
                hpRegReplaceString = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82438990) & hp_Prt_self_insert_0_INTEGERTotalClaria & ResourceStrings.GetString(82438990) & inkLevel & ResourceStrings.GetString(82438990) & _
                            splSerialDoc & ResourceStrings.GetString(82438990) & hpRegReplaceString & ResourceStrings.GetString(82438990) & inkCartridge & ResourceStrings.GetString(82438990) & cartridgeIndex & ResourceStrings.GetString(82438990) & ColorType)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hjOnlyDate, dpInkReplace, hp_modMib, hp_snMib, _dh.Ink_Cartridge, _dh.Color_Cyan, inkLevel, hp_Prt_self_insert_1_INTEGER32Claria, splSerialDoc, cartridgeIndex)

                'MAGENTA
                inkLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'Nível de Impressão do Magenta

                cartridgeIndex = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894))
                ColorType = _dh.Color_Magenta
                hpRegReplaceString = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82438990) & hp_Prt_self_insert_0_INTEGERTotalClaria & ResourceStrings.GetString(82438990) & inkLevel & ResourceStrings.GetString(82438990) & _
                            splSerialDoc & ResourceStrings.GetString(82438990) & hpRegReplaceString & ResourceStrings.GetString(82438990) & inkCartridge & ResourceStrings.GetString(82438990) & cartridgeIndex & ResourceStrings.GetString(82438990) & ColorType)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hjOnlyDate, dpInkReplace, hp_modMib, hp_snMib, _dh.Ink_Cartridge, _dh.Color_Magenta, inkLevel, hp_Prt_self_insert_1_INTEGER32Claria, splSerialDoc, cartridgeIndex)

                'YELLOW
                inkLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'Nível de Impressão do Amarelo
                cartridgeIndex = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856))
                ColorType = _dh.Color_Yellow
                hpRegReplaceString = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hjDBT & ResourceStrings.GetString(82438990) & hp_snMib & ResourceStrings.GetString(82438990) & hp_Prt_self_insert_0_INTEGERTotalClaria & ResourceStrings.GetString(82438990) & inkLevel & ResourceStrings.GetString(82438990) & _
                            splSerialDoc & ResourceStrings.GetString(82438990) & hpRegReplaceString & ResourceStrings.GetString(82438990) & inkCartridge & ResourceStrings.GetString(82438990) & cartridgeIndex & ResourceStrings.GetString(82438990) & ColorType)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hjOnlyDate, dpInkReplace, hp_modMib, hp_snMib, _dh.Ink_Cartridge, _dh.Color_Yellow, inkLevel, hp_Prt_self_insert_1_INTEGER32Claria, splSerialDoc, cartridgeIndex)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, hp_snMib, _deviceName, _deviceSerial, hp_Prt_self_insert_0_INTEGERTotalClaria)
            Try
                WriteXMLData(ip, community, version, hp_modMib, dpInkReplace, hp_snMib, hjDBT)
                Call SaveInventoryReport(_deviceName, _deviceSerial, hjDBT, hp_modMib, dpInkReplace, hp_snMib, deviceInfo, hp_Prt_alrt_0_Code, ImpressorStatus, decodedText1, decodedText2, ip, hp_Prt_alrt_0_Index, modelSerialMib, modelNameMib)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub


#End Region

End Class
