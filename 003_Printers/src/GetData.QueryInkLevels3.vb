Imports System.Xml
Imports SnmpSharpNet
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library

Partial Public Class GetData


#Region "[ Atributos ]"

#End Region


    Private Sub QueryInkLevels3(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal verifyKnow As Boolean)

        _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, Resources.Texts.TRACE_LOG_FUNCTION_GET_DATA_BY_SNMP)

        'Variáveis necessárias para endereçamento do alvo da consulta
        Dim packet As Object
        Dim ipaddr As SnmpSharpNet.IpAddress
        Dim Target As UdpTarget
        Dim consulta As Pdu

        'Variáveis estáticas para identificação do equipamento
        Dim localDataHora As String
        Dim pt_localDataHora As String
        Dim printerBrand As String
        Dim modeloResult As String
        Dim valorAtribuido As String
        Dim machineType As String
        Dim scannerType As String
        Dim hexInfo As String
        Dim valor As String
        Dim extraField1 As String
        Dim extraField2 As String

        'Contadores lidos da página do equipamento
        Dim totalCount As Integer
        Dim monoCount As Integer
        Dim colorCount As Integer
        Dim altTotalCount As Integer
        Dim group2TotalCount As Integer
        Dim group2MonoCount As Integer
        Dim group2ColorCount As Integer
        Dim group3Count As Integer
        Dim group4Count As Integer

        Dim client As WebClient
        Dim pageContent As String
        Dim xmlFilePath As String
        Dim xmlDoc As XmlDocument
        Dim folderMissing As Boolean
        Dim useAltTotal1 As Boolean
        Dim useAltTotal2 As Boolean

        Try

            'Obtendo o valor a ser configurado para comunidade e versão do SNMP
            Dim comOct As OctetString = New OctetString(comm)
            Dim aparam As AgentParameters = New AgentParameters(comOct)

            extraField1 = ResourceStrings.GetString(82443000)
            extraField2 = ResourceStrings.GetString(82437233)

            localDataHora = Format(DateTime.Now, Resources.Texts.DATE_INTERNATIONAL)
            pt_localDataHora = Format(DateTime.Now, Resources.Texts.DATE_DEFAULT)

            _reportLines.Clear()

            'Identifica qual versão será usada pelo usuário
            Select Case ver.ToUpper().Trim()
                Case "V1"
                    aparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "V2"
                    aparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "V3"
                    aparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            'Define a Classe de endereço
            ipaddr = New SnmpSharpNet.IpAddress(ip)

            'Cria um alvo de destino do SNMP
            Target = New UdpTarget(ipaddr, 161, 2000, 1)

            'Constrói um PDU de entrada para a consulta SNMP
            consulta = New Pdu(PduType.Get)
            consulta.VbList.Add(Resources.Texts.OID_SERVICE_ID)
            consulta.VbList.Add(Resources.Texts.OID_MACHINE_TYPE)
            consulta.VbList.Add(Resources.Texts.OID_SCANNER_TYPE)
            consulta.VbList.Add(Resources.Texts.OID_SERIAL)
            consulta.VbList.Add(Resources.Texts.OID_SCANNER_SERIAL)
            consulta.VbList.Add(Resources.Texts.OID_PRINTER_COUNTERS)

            'Estabelece sessão SNMP para o alvo e resgata o PDU de retorno da consulta
            Try
                packet = Target.Request(consulta, aparam)
            Finally
                Target.Close()
            End Try

            'Identificação do Equipamento
            modeloResult = packet.VbList.Item(0).ToString
            printerBrand = ResourceStrings.GetString(82433432)
            machineType = packet.VbList.Item(1).ToString
            scannerType = packet.VbList.Item(2).ToString
            valorAtribuido = HexToString(packet.VbList.Item(4).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            hexInfo = HexToString(packet.VbList.Item(5).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, modeloResult)
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, printerBrand)
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, machineType)
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, scannerType)
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, valorAtribuido)
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, hexInfo)

            valor = String.Empty

            Select Case packet.VbList.Item(3).ToString
                Case ResourceStrings.GetString(82437027)
                    valor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    valor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    valor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    valor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    valor = ResourceStrings.GetString(82436943)
            End Select

            Try

                totalCount = 0
                monoCount = 0
                colorCount = 0
                group2TotalCount = 0
                group2MonoCount = 0
                group2ColorCount = 0
                group3Count = 0
                group4Count = 0

                'Obtendo a página de status do equipamento
                client = New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) IsDeviceCertificateAccepted(sender, ip, sslPolicyErrors))
                pageContent = client.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))
                client.Dispose()

                folderMissing = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If folderMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                xmlFilePath = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & ip & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlFilePath, pageContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmlDoc = New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlFilePath)

                totalCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                monoCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                colorCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                altTotalCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                useAltTotal1 = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And totalCount < altTotalCount
                If useAltTotal1 Then
                    totalCount = altTotalCount
                End If

                useAltTotal2 = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And totalCount < altTotalCount
                If useAltTotal2 Then
                    totalCount = altTotalCount
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82436922) & CStr(totalCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82443894) & CStr(monoCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82443870) & CStr(colorCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82443833) & CStr(colorCount + monoCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82371168) & CStr(altTotalCount))

                group2TotalCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                group2MonoCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                group2ColorCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82437526) & CStr(group2TotalCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82407848) & CStr(group2MonoCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82407824) & CStr(group2ColorCount))

                group3Count = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                group4Count = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82437499) & CStr(group4Count))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & localDataHora & ResourceStrings.GetString(82438990) & valorAtribuido & ResourceStrings.GetString(82437485) & CStr(group3Count))

                Finally
                    File.Delete(xmlFilePath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(ip, pt_localDataHora, modeloResult, valorAtribuido, totalCount, colorCount)
                WriteXMLData(ip, comm, ver, printerBrand, modeloResult, valorAtribuido, localDataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, localDataHora, printerBrand, modeloResult, valorAtribuido, hexInfo, scannerType, valor, String.Empty, String.Empty, ip, machineType, extraField1, extraField2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82313796) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try

                WriteXMLData(ip, comm, ver, printerBrand, modeloResult, valorAtribuido, localDataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, localDataHora, printerBrand, modeloResult, valorAtribuido, hexInfo, scannerType, valor, String.Empty, String.Empty, ip, machineType, extraField1, extraField2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, Resources.Texts.DATE_INTERNATIONAL) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, Resources.Texts.DATE_INTERNATIONAL) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(Resources.Texts.TRACE_LOG_STARTING_COLLECTION & ip, ex.Message)
        End Try

    End Sub

    Private Shared Function IsDeviceCertificateAccepted(ByVal sender As Object, ByVal deviceHost As String, ByVal errors As SslPolicyErrors) As Boolean
        If errors = SslPolicyErrors.None Then
            Return True
        End If
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return request IsNot Nothing AndAlso deviceHost IsNot Nothing AndAlso String.Equals(request.Address.Host, deviceHost.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
