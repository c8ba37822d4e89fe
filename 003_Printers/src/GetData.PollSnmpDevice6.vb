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

            Dim ty As New OctetString(community)
            Dim ap As New AgentParameters(ty)

            'dados do arquivo XML
            Dim cx As String = ResourceStrings.GetString(82443000)
            Dim cw As String = ResourceStrings.GetString(82437233)

            'recupera data e hora
            Dim tb As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim ae As Object

            Select Case snmpVer.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    'define os parâmetros snmp
                    ap.Version = SnmpVersion.Ver1

                    ae = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    'define os parâmetros snmp
                    ap.Version = SnmpVersion.Ver2

                    ae = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    'define os parâmetros snmp
                    ap.Version = SnmpVersion.Ver3

                    ae = New SnmpV3Packet

            End Select

            Dim ag As New SnmpSharpNet.IpAddress(deviceIp)
            Dim ah As New UdpTarget(ag, 161, 2000, 1)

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
                ae = ah.Request(requestPdu, ap)
            Finally
                ah.Close()
            End Try

            'tratamento da string de hexa para texto
            Dim bp As String = String.Empty
            Dim texttovalidate As String = (ae.Pdu.VbList(7)).Value.ToString

            'identificando status
            Select Case texttovalidate
                Case ResourceStrings.GetString(82437027)
                    bp = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    bp = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    bp = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    bp = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    bp = ResourceStrings.GetString(82436943)
            End Select

            'informações básicas do cartucho
            Dim ao As Integer = CInt((ae.Pdu.VbList(8)).Value.ToString)
            Dim am As Integer = 0
            Dim an As Integer = 0
            Dim al As Integer = 0
            Dim tp As String = ResourceStrings.GetString(82391832)

            Dim tr As String = (ae.Pdu.VbList(0)).Value.ToString
            Dim tq As String = (ae.Pdu.VbList(1)).Value.ToString
            Dim ts As String = (ae.Pdu.VbList(2)).Value.ToString
            Dim tt As String = (ae.Pdu.VbList(3)).Value.ToString
            Dim tu As String = (ae.Pdu.VbList(4)).Value.ToString
            Dim tv As String = (ae.Pdu.VbList(5)).Value.ToString
            Dim tw As String = (ae.Pdu.VbList(6)).Value.ToString

            Try

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))

                End If

                Dim reportUri As New Uri(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82396159))
                Dim reportHost As String = reportUri.Host

                System.Net.ServicePointManager.ServerCertificateValidationCallback = _
                    Function(bk As Object, _
                             bj As System.Security.Cryptography.X509Certificates.X509Certificate, _
                             bl As System.Security.Cryptography.X509Certificates.X509Chain, _
                             bm As System.Net.Security.SslPolicyErrors) _
                        bm = System.Net.Security.SslPolicyErrors.None OrElse _
                        (TypeOf bk Is HttpWebRequest AndAlso _
                         String.Equals(DirectCast(bk, HttpWebRequest).RequestUri.Host, reportHost, StringComparison.OrdinalIgnoreCase))

                Dim reportFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Path.GetFileName(tq)

                Using ac As New WebClient

                    ac.DownloadFile(reportUri, reportFile)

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
                    an = CInt(xmlstring(11).Trim)
                    am = CInt(xmlstring(10).Trim)

                    Try
                        al = CInt(xmlstring(69).Trim)
                    Catch
                    End Try

                    QueryTonerLevels(deviceIp, community, snmpVer, tr, tq, ao, am)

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
                If am = 0 And an = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    QueryTonerLevels(deviceIp, community, snmpVer, tr, tq, ao, ao)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                If am = 0 And an = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    am = QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397317)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82396625)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397174))
                    an = ao - am
                    QueryTonerLevels(deviceIp, community, snmpVer, tr, tq, ao, am)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82395668)) Then
                If am = 0 And an = 0 Then
                    'iniciar verificações adicionais mesmo que o MDS não forneça o máximo de paginas do toner!
                    am = QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397317)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82396625)) + QueryValueInt(deviceIp, community, snmpVer, ResourceStrings.GetString(82397174))
                    an = ao - am
                    QueryTonerLevels(deviceIp, community, snmpVer, tr, tq, ao, am)
                End If
            End If

            'inserindo texto no ArrayList
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82436922) & ao)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443894) & an)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443870) & am)

            'adição da informação com o nivel de tolerancia
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82437485) & al)

            'armazena as informações nas classes públicas
            'informações de alertas
            Alertas = GetDeviceAlerts(deviceIp, community, snmpVer)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, snmpVer, tq, _deviceName, _deviceSerial, ao)

            Try

                'gera o arquivo de inventário do equipamento na pasta "Inventory" 
                WriteXMLData(deviceIp, community, snmpVer, tp, tr, tq, tb)

                'grava os dados dentro do banco de dados do webreports
                SaveInventoryReport(_deviceName, _deviceSerial, tb, tp, tr, tq, ts, tu, bp, tv, tw, deviceIp, tt, cx, cw)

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

            Dim tq As String
            Dim cx As String = ResourceStrings.GetString(82443000)
            Dim cw As String = ResourceStrings.GetString(82439333)

            'recupera data e hora
            Dim tb As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim tp As String = ResourceStrings.GetString(82391832)

            'serial base
            Dim tt As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82386066))

            'número de série
            tq = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            'versão do firmware
            Dim tu As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392673))

            'partnumber
            Dim tv As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            'informações adicionais
            Dim tw As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim tx As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim ty As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436187))

            'status da impressora
            Dim tz As String = String.Empty

            Dim ua As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'verificando o status da impressora
            Select Case ua
                Case ResourceStrings.GetString(82437027)
                    tz = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tz = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tz = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tz = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tz = ResourceStrings.GetString(82436943)
            End Select

            Dim ao As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim an As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392781))
            Dim am As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392361))

            'adiciona as informações ao log
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82436922) & ao)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443894) & am)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443870) & an)

            'gera o arquivo XML
            QueryInkLevels(ipaddress, community, snmpVersion, tt, tq, ao, an)

            'Coleta informações de alerta!
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, tq, _deviceName, _deviceSerial, ao)

            Try

                'gera o arquivo de inventário do equipamento
                WriteXMLData(ipaddress, community, snmpVersion, tp, tt, tq, tb)

                'grava as informações na base de dados do WebReports
                SaveInventoryReport(_deviceName, _deviceSerial, tb, tp, tt, tq, tu, tw, tz, tx, ty, ipaddress, tv, cx, cw)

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

            Dim cx As String = ResourceStrings.GetString(82443000)
            Dim cw As String = ResourceStrings.GetString(82439333)

            'recupera data e hora
            Dim tb As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            'limpa collection
            _reportLines.Clear()

            Dim tp As String = ResourceStrings.GetString(82391832)

            'serial base
            Dim tt As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82386066))

            'número de série
            Dim tq As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            'versão do firmware
            Dim tu As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392673))

            'partnumber
            Dim tv As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            'informações adicionais
            Dim tw As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim tx As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim ty As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82436187))

            'status da impressora
            Dim tz As String = String.Empty

            Dim ua As String = QueryValueText(ipaddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            'verificando o status da impressora
            Select Case ua
                Case ResourceStrings.GetString(82437027)
                    tz = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tz = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tz = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tz = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tz = ResourceStrings.GetString(82436943)
            End Select

            Dim ao As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim an As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392781))
            Dim am As Integer = QueryValueInt(ipaddress, community, snmpVersion, ResourceStrings.GetString(82392361))

            'ajusta o contador quando a soma não confere com o total
            If (an + am).Equals(ao) Then
            Else
                an = ao - am
            End If

            'adiciona as informações ao log
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82436922) & ao)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443894) & am)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tb & ResourceStrings.GetString(82438990) & tq & ResourceStrings.GetString(82443870) & an)

            ReadSupplyLevels(ipaddress, community, snmpVersion, an)

            'Coleta informações de alerta!
            Alertas = GetDeviceAlerts(ipaddress, community, snmpVersion)

            'coleta e armazena dados sobre os eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpVersion, tq, _deviceName, _deviceSerial, ao)

            Try

                'gera o arquivo de inventário do equipamento
                WriteXMLData(ipaddress, community, snmpVersion, tp, tt, tq, tb)

                'grava as informações na base de dados do WebReports
                SaveInventoryReport(_deviceName, _deviceSerial, tb, tp, tt, tq, tu, tw, tz, tx, ty, ipaddress, tv, cx, cw)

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
