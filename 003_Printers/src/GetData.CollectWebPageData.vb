Imports System.IO
Imports SnmpSharpNet
Imports System.Net
Imports System.Xml
Imports Resources

Partial Public Class GetData

#Region "   TELEMETRIA    "

    Private Sub CollectWebPageData(ByVal deviceAddress As String, ByVal deviceReadCom As String, ByVal deviceVersion As String, ByVal flag As Boolean)
        Try
            Dim serial As String
            Dim dataLeitura As String
            Dim statusDescricao As String
            Dim statusCode As String
            Dim total As Integer
            Dim mac As String
            Dim paginasImpressas As Integer
            Dim campoExtra1 As String = ResourceStrings.GetString(82439336)
            Dim campoExtra2 As String = ResourceStrings.GetString(82439333)

            dataLeitura = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataArquivo As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            mac = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82386066))
            Dim nomeDns As String = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82439233))
            Dim estado As String = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82442456))

            'STATUS ALERTA
            statusDescricao = String.Empty
            statusCode = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82442432))

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusDescricao = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDescricao = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDescricao = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDescricao = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDescricao = ResourceStrings.GetString(82436943)
            End Select

            serial = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82390088))
            Dim versao As String = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82370789))
            Dim descricaoErro As String = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82436187))
            Dim statusCartucho As String = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82377753))

            paginasImpressas = 0

            Dim contador1 As Integer
            Dim contador2 As Integer
            Dim contador3 As Integer
            Dim contador4 As Integer
            Dim contador5 As Integer
            Dim contador6 As Integer
            Dim contador7 As Integer

            Try
                paginasImpressas = CInt(Web_HP2(ResourceStrings.GetString(82389888) & deviceAddress & ResourceStrings.GetString(82377966)).Split(Chr(13))(106).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0))
            Catch ex As Exception
            End Try

            total = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82377728)) + QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378192))
            contador1 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82439498))
            contador2 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378144))
            contador3 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378099))
            contador4 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378048))
            contador5 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378001))
            contador6 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378478))
            contador7 = QueryValueInt(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378431))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82377864) & paginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82381431) & contador1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82379870) & contador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82377512) & contador3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & contador4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82395528) & contador5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82377503) & contador6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82392937) & contador7)

            HP_TonerOnly_Black_SNMP(deviceAddress, deviceReadCom, deviceVersion, _deviceName, _deviceSerial, mac, serial, total, total)

            Alertas = GetDeviceAlerts(deviceAddress, deviceReadCom, deviceVersion)
            'PRINTER ERROR LIST
            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, deviceReadCom, deviceVersion, serial, _deviceName, _deviceSerial, total)

            Try
                WriteXMLData(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82433432), mac, serial, dataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, dataLeitura, ResourceStrings.GetString(82433432), mac, serial, versao, estado, statusDescricao, statusCartucho, descricaoErro, deviceAddress, nomeDns, campoExtra1, campoExtra2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            'time out snmp v2
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82377832))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub CollectSnmpData4(ByVal deviceAddress As String, ByVal deviceReadCom As String, ByVal deviceVersion As String, ByVal flag As Boolean)
        Try
            Dim result As Object
            Dim linhas As String()
            Dim statusDescricao As String
            Dim dataLeitura As String
            Dim pkt As SnmpSharpNet.Pdu
            Dim descricao As String
            Dim statusCode As String
            Dim agent As SnmpSharpNet.AgentParameters
            Dim versaoCompleta As String
            Dim versionsnmp As String
            Dim versaoPartes As String()
            Dim community = New SnmpSharpNet.OctetString(deviceReadCom)
            agent = New SnmpSharpNet.AgentParameters(community)
            Dim campoExtra1 As String = ResourceStrings.GetString(82439336)
            Dim campoExtra2 As String = ResourceStrings.GetString(82439333)

            dataLeitura = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            'VERIFICA SER ESTA ATIVA
            versionsnmp = deviceVersion.ToUpper().Trim
            Select Case versionsnmp
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet

            End Select

            Dim addr As New SnmpSharpNet.IpAddress(deviceAddress)
            Dim target As New UdpTarget(addr, 161, 2000, 1)
            pkt = New Pdu(PduType.Get)
            pkt.VbList.Add(ResourceStrings.GetString(82412720))
            pkt.VbList.Add(ResourceStrings.GetString(82391976))
            pkt.VbList.Add(ResourceStrings.GetString(82439209))
            pkt.VbList.Add(ResourceStrings.GetString(82436139))
            Try
                result = target.Request(pkt, agent)
            Finally
                target.Close()
            End Try

            'VERSAO
            versaoCompleta = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            versaoPartes = versaoCompleta.Split(" "c)
            'NOME ou DNS
            Dim nomeDns As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim estado As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            'STATUS ALERTA
            statusDescricao = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusDescricao = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDescricao = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDescricao = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDescricao = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDescricao = ResourceStrings.GetString(82436943)
            End Select

            'MONO INFO ***************************************
            linhas = Web_HP(ResourceStrings.GetString(82381403) & deviceAddress & ResourceStrings.GetString(82372462)).Split(Chr(13))
            descricao = linhas(3).Trim()
            Dim erroTecnico As String = linhas(5).Trim()
            Dim descricaoErro As String = linhas(13).Trim()
            Dim statusCartucho As String = linhas(12).Trim()

            Dim nivelPreto As Integer = CInt(linhas(22).Trim().Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Dim tonerPercentagem As Integer = CInt(linhas(31).Trim().Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Dim tonerPercent As Integer = CInt(linhas(36).Trim().Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82436922) & nivelPreto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82437526) & tonerPercentagem)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82437499) & tonerPercent)

            Try
                WriteXMLData(deviceAddress, deviceReadCom, deviceVersion, versaoPartes(0), versaoCompleta, descricao, dataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, dataLeitura, versaoPartes(0), versaoCompleta, descricao, erroTecnico, estado, statusDescricao, statusCartucho, descricaoErro, deviceAddress, nomeDns, campoExtra1, campoExtra2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            'time out snmp v2
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82378383))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

    Private Sub CollectXmlDeviceData(ByVal deviceAddress As String, ByVal deviceReadCom As String, ByVal deviceVersion As String, ByVal flag As Boolean)
        Dim serial As String
        Dim dataLeitura As String
        Dim documento As XmlDocument
        Dim statusDescricao As String
        Dim total As Integer
        Dim statusCode As String
        Dim contadorGeral As Integer
        Dim mac As String
        Dim contador2 As Integer
        Dim versaoXml As String
        Dim contador1 As Integer
        Dim nivelPreto As Integer
        Dim caminhoXml As String
        Dim nomeDns As String
        Dim estado As String
        Dim versao As String
        Dim contador3 As Integer
        Dim contador4 As Integer
        Dim contador5 As Integer
        Dim contador6 As Integer
        Dim contador7 As Integer
        Dim cliente As WebClient
        Dim campoExtra1 As String
        Dim campoExtra2 As String
        Dim dataArquivo As String
        Dim conteudo As String
        Dim criarPasta As Boolean
        Dim usarContadorGeral As Boolean
        Dim usarContadorGeral2 As Boolean

        Try
            campoExtra1 = ResourceStrings.GetString(82443000)
            campoExtra2 = ResourceStrings.GetString(82437233)

            dataLeitura = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataArquivo = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            mac = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82386066))
            versaoXml = ResourceStrings.GetString(82433432)
            nomeDns = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82439233))
            estado = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82442456))
            serial = HexToString(QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82368311)).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            versao = HexToString(QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82371372)).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, mac)
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, versaoXml)
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, nomeDns)
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, estado)
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, serial)
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, versao)

            'STATUS ALERTA
            statusDescricao = String.Empty
            statusCode = QueryValueText(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82442432))

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusDescricao = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDescricao = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDescricao = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDescricao = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDescricao = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, statusDescricao)

            Try
                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82373099))

                total = 0
                contador1 = 0
                contador2 = 0
                contador3 = 0
                contador4 = 0
                contador5 = 0
                contador6 = 0
                contador7 = 0
                nivelPreto = 0

                Try
                    nivelPreto = CInt(SendSetRequest(deviceAddress, deviceReadCom, deviceVersion, ResourceStrings.GetString(82378270)))
                Catch ex As Exception
                    nivelPreto = 0
                End Try

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82381431) & nivelPreto)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82437027))

                cliente = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, deviceAddress))
                conteudo = cliente.DownloadString(ResourceStrings.GetString(82381403) & deviceAddress & ResourceStrings.GetString(82370850))
                cliente.Dispose()

                criarPasta = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If criarPasta Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                caminhoXml = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & deviceAddress & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(caminhoXml, conteudo.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                documento = New XmlDocument()
                documento.XmlResolver = Nothing
                documento.Load(caminhoXml)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82437019))

                total = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                contador1 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                contador2 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82437011))

                contadorGeral = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                usarContadorGeral = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And contadorGeral > total
                If usarContadorGeral Then
                    total = contadorGeral
                End If

                usarContadorGeral2 = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And total < contadorGeral
                If usarContadorGeral2 Then
                    total = contadorGeral
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & contador1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & contador2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443833) & (contador2 + contador1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82371168) & contadorGeral)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82437003))

                contador3 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                contador4 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                contador5 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & contador3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82407848) & contador4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82407824) & contador5)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82436995))

                contador6 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                contador7 = CInt(documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437499) & contador7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeitura & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & contador6)

                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82369045))

                Finally
                    File.Delete(caminhoXml)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(deviceAddress, dataArquivo, mac, serial, total, contador2)
                WriteXMLData(deviceAddress, deviceReadCom, deviceVersion, versaoXml, mac, serial, dataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, dataLeitura, versaoXml, mac, serial, versao, estado, statusDescricao, String.Empty, String.Empty, deviceAddress, nomeDns, campoExtra1, campoExtra2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            'time out snmp v2
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82378301) & deviceAddress, ex.Message)
        End Try
    End Sub

#End Region

End Class
