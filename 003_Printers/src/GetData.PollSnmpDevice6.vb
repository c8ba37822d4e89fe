Imports System.IO
Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData

    'listas com info para armazenamento no webreports

    'informações adicionais

    'informações para envio de alerta por email

    'informações sobre eventos

    'informações sobre compatibilidade

    'classe de processamento de eventos


    Private Sub PollSnmpDevice6(ByVal deviceIp As String, ByVal community As String, ByVal snmpVer As String, ByVal snmpmethod As Boolean)

        Try

            'marca de compatibilidade
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)

            'dados do arquivo XML
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)

            'recupera data e hora
            Dim readDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim packet As Object

            Select Case snmpVer.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    'define os parâmetros snmp
                    agentParams.Version = SnmpVersion.Ver1

                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    'define os parâmetros snmp
                    agentParams.Version = SnmpVersion.Ver2

                    packet = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    'define os parâmetros snmp
                    agentParams.Version = SnmpVersion.Ver3

                    packet = New SnmpV3Packet

            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(deviceIp)
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            'consultando o OID especificado via snmp get
            Dim requestPdu As New Pdu(PduType.Get)

            'informações retornadas
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))

            'partnumber
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))

            'número de série
            requestPdu.VbList.Add(ResourceStrings.GetString(82396021))

            'versão de firmware
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))

            'informações sobre suprimentos
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))

            'dados para inventário
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))

            'recupera resposta
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            'tratamento da string de hexa para texto
            Dim printerStatus As String = String.Empty
            Dim texttovalidate As String = (packet.Pdu.VbList(7)).Value.ToString

            'identificando status
            Select Case texttovalidate
                Case ResourceStrings.GetString(82437027)
                    printerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            'informações básicas do cartucho
            Dim pageCount As Integer = CInt((packet.Pdu.VbList(8)).Value.ToString)
            Dim colorCount As Integer = 0
            Dim monoCount As Integer = 0
            Dim extraCount As Integer = 0
            Dim manufacturer As String = ResourceStrings.GetString(82391832)

            Dim model As String = (packet.Pdu.VbList(0)).Value.ToString
            Dim serialNumber As String = (packet.Pdu.VbList(1)).Value.ToString
            Dim extraSerial As String = (packet.Pdu.VbList(2)).Value.ToString
            Dim firmwareVersion As String = (packet.Pdu.VbList(3)).Value.ToString
            Dim supplyInfo1 As String = (packet.Pdu.VbList(4)).Value.ToString
            Dim supplyInfo2 As String = (packet.Pdu.VbList(5)).Value.ToString
            Dim supplyInfo3 As String = (packet.Pdu.VbList(6)).Value.ToString

            Try

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))

                End If

                Dim reportUri As New Uri(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82396159))
                Dim reportHost As String = reportUri.Host

                Dim reportValidation As System.Net.Security.RemoteCertificateValidationCallback = _
                    Function(sender As Object, _
                             certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
                             chain As System.Security.Cryptography.X509Certificates.X509Chain, _
                             sslPolicyErrors As System.Net.Security.SslPolicyErrors) _
                        sslPolicyErrors = System.Net.Security.SslPolicyErrors.None OrElse _
                        (TypeOf sender Is HttpWebRequest AndAlso _
                         String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, reportHost, StringComparison.OrdinalIgnoreCase))

                Dim reportFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Path.GetFileName(serialNumber)

                Using webClient As New DeviceWebClient(reportValidation)

                    webClient.DownloadFile(reportUri, reportFile)

                    'dispose do objeto!
                End Using

                Dim lines As New ArrayList
                lines.Clear()

                Dim culture As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

                Dim scontent As New IO.StreamReader(reportFile, System.Text.Encoding.GetEncoding(culture.TextInfo.ANSICodePage))

                While scontent.EndOfStream = False
                    lines.Add(scontent.ReadLine)
                End While

                scontent.Close()
                scontent.Dispose()

                If lines.Count > 1 Then

                    Dim xmlstring() As String = lines.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    monoCount = CInt(xmlstring(11).Trim)
                    colorCount = CInt(xmlstring(10).Trim)

                    Try
                        extraCount = CInt(xmlstring(69).Trim)
                    Catch
                    End Try

                    QueryTonerLevels(deviceIp, community, snmpVer, model, serialNumber, pageCount, colorCount)

                End If

                'deleta o arquivo sfdp
                Try
                    File.Delete(reportFile)
                Catch
                End Try

            Catch
            End Try

            'verificação adicional para impressoras que não conseguem
            'guardar informações sobre a granularidade, que podem ser
            'consultadas no OID "pd"
            If _deviceName.Equals(ResourceStrings.GetString(82397108)) Then
                If colorCount = 0 And monoCount = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    QueryTonerLevels(deviceIp, community, snmpVer, model, serialNumber, pageCount, pageCount)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                If colorCount = 0 And monoCount = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    colorCount = QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397317)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82396625)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397174))
                    monoCount = pageCount - colorCount
                    QueryTonerLevels(deviceIp, community, snmpVer, model, serialNumber, pageCount, colorCount)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82395668)) Then
                If colorCount = 0 And monoCount = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    colorCount = QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397317)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82396625)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397174))
                    monoCount = pageCount - colorCount
                    QueryTonerLevels(deviceIp, community, snmpVer, model, serialNumber, pageCount, colorCount)
                End If
            End If

            'inserindo texto no ArrayList
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorCount)

            'adição da informação com o nivel de tolerancia
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & extraCount)

            'armazena as informações nas classes públicas
            'informações de alertas
            Alertas = GetDeviceAlerts(deviceIp, community, snmpVer)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, snmpVer, serialNumber, _deviceName, _deviceSerial, pageCount)

            Try

                'gera o arquivo de inventário do equipamento na pasta "Inventory" 
                WriteXMLData(deviceIp, community, snmpVer, manufacturer, model, serialNumber, readDate)

                'grava os dados dentro do banco de dados do webreports
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, model, serialNumber, extraSerial, supplyInfo1, printerStatus, supplyInfo2, supplyInfo3, deviceIp, firmwareVersion, reportField1, reportField2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                'grava log de erro
                GravaLogError()

            End Try


        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava log de erro
            GravaLogError()

        End Try


    End Sub

    Private Sub ReadStoredDevice(ByVal ipaddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal snmpmethod As Boolean)

        Try

            Dim serialNumber As String
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82439333)

            'recupera data e hora
            Dim readDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim manufacturer As String = ResourceStrings.GetString(82391832)

            'serial base
            Dim model As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82386066))

            'número de série
            serialNumber = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            'versão do firmware
            Dim firmwareVersion As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392673))

            'partnumber
            Dim partNumber As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            'informações adicionais
            Dim additionalInfo1 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim additionalInfo2 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim additionalInfo3 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436187))

            'status da impressora
            Dim printerStatus As String = String.Empty

            Dim statusCode As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'verificando o status da impressora
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    printerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            Dim pageCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim colorCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392781))
            Dim monoCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392361))

            'adiciona as informações ao log
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorCount)

            'gera o arquivo XML
            QueryInkLevels(ipaddress, community, snmpVersion, model, serialNumber, pageCount, colorCount)

            'Coleta informações de alerta!
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, pageCount)

            Try

                'gera o arquivo de inventário do equipamento
                WriteXMLData(ipaddress, community, snmpVersion, manufacturer, model, serialNumber, readDate)

                'grava as informações na base de dados do WebReports
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, model, serialNumber, firmwareVersion, additionalInfo1, printerStatus, additionalInfo2, additionalInfo3, ipaddress, partNumber, reportField1, reportField2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                'grava log de erro
                GravaLogError()


            End Try

        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava log de erro
            GravaLogError()

        End Try

    End Sub

    Private Sub ComputeDeviceCounts(ByVal ipaddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal snmpmethod As Boolean)

        Try

            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82439333)

            'recupera data e hora
            Dim readDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim manufacturer As String = ResourceStrings.GetString(82391832)

            'serial base
            Dim model As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82386066))

            'número de série
            Dim serialNumber As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            'versão do firmware
            Dim firmwareVersion As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392673))

            'partnumber
            Dim partNumber As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            'informações adicionais
            Dim additionalInfo1 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim additionalInfo2 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim additionalInfo3 As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436187))

            'status da impressora
            Dim printerStatus As String = String.Empty

            Dim statusCode As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'verificando o status da impressora
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    printerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            Dim pageCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim colorCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392781))
            Dim monoCount As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392361))

            'ajusta o contador quando a soma não confere com o total
            If (colorCount + monoCount).Equals(pageCount) Then
            Else
                colorCount = pageCount - monoCount
            End If

            'adiciona as informações ao log
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorCount)

            ReadSupplyLevels(ipaddress, community, snmpVersion, colorCount)

            'Coleta informações de alerta!
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, pageCount)

            Try

                'gera o arquivo de inventário do equipamento
                WriteXMLData(ipaddress, community, snmpVersion, manufacturer, model, serialNumber, readDate)

                'grava as informações na base de dados do WebReports
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, model, serialNumber, firmwareVersion, additionalInfo1, printerStatus, additionalInfo2, additionalInfo3, ipaddress, partNumber, reportField1, reportField2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                'grava log de erro
                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava log de erro
            GravaLogError()

        End Try

    End Sub


End Class
