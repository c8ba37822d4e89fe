Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice47(ByVal ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal Grava As Boolean)

        Try

            Dim Status As Object
            Dim Vel As String
            Dim TecAsse As String

            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim kk As OctetString = New OctetString(Comunidade)
            Dim aParam As AgentParameters = New AgentParameters(kk)

            Dim InfoExtra1 As String = ResourceStrings.GetString(82443000)
            Dim InfoExtra2 As String = ResourceStrings.GetString(82437233)

            Dim Hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aParam.Version = SnmpVersion.Ver1
                    Status = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aParam.Version = SnmpVersion.Ver2
                    Status = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aParam.Version = SnmpVersion.Ver3
                    Status = New SnmpV3Packet()
            End Select

            Dim Agent As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            Dim Target As UdpTarget = New UdpTarget(CType(Agent, System.Net.IPAddress), 161, 2000, 1)
            Dim requestPdu As Pdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82396021))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                Status = Target.Request(requestPdu, aParam)
            Finally
                Target.Close()
            End Try
            TecAsse = String.Empty

            Vel = Status.Pdu.VbList(7).Value.ToString

            Select Case Vel

                Case ResourceStrings.GetString(82437027)
                    TecAsse = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    TecAsse = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    TecAsse = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    TecAsse = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TecAsse = ResourceStrings.GetString(82436943)

            End Select

            Dim SNMP_PAGENUMBER As Integer = CInt(Status.Pdu.VbList(8).Value.ToString)
            Dim CopiasImpresssas As Integer = 0
            Dim TotalPrinterInfo As Integer = 0
            Dim Status2 As Integer = 0
            Dim Cpc As Integer = 0
            Dim Cor2 As Integer = 0

            Dim porcSuprimentos As String = ResourceStrings.GetString(82391832)
            Dim Preto As String = Status.Pdu.VbList(0).Value.ToString
            Dim Ciano As String = Status.Pdu.VbList(1).Value.ToString
            Dim Magenta As String = Status.Pdu.VbList(2).Value.ToString
            Dim Amarelo As String = Status.Pdu.VbList(3).Value.ToString
            Dim Cartucho As String = Status.Pdu.VbList(4).Value.ToString
            Dim TotalPrinterV2 As String = Status.Pdu.VbList(5).Value.ToString
            Dim SextoValor As String = Status.Pdu.VbList(6).Value.ToString

            Try

                Dim DiretorioXml As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                'Verifica se o diretório existe
                If DiretorioXml = True Then

                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))

                End If

                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              Return policyErrors = SslPolicyErrors.None OrElse (request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase))
                                                                          End Function

                Dim arquivoDados As String = Path.GetFullPath(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Ciano)
                Dim pastaDados As String = Path.GetDirectoryName(Path.GetFullPath(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135)))
                If Not String.Equals(Path.GetDirectoryName(arquivoDados), pastaDados, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException(arquivoDados)
                End If

                Dim client As WebClient = New DeviceWebClient(validation)

                Dim reader As StreamReader
                client.DownloadFile(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82396159), arquivoDados)
                client.Dispose()

                Dim filereader As New ArrayList()

                filereader.Clear()

                Dim Cult As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                reader = New StreamReader(arquivoDados, System.Text.Encoding.GetEncoding(Cult.TextInfo.ANSICodePage))

                Do While reader.EndOfStream = False
                    filereader.Add(reader.ReadLine())
                Loop
                reader.Close()
                reader.Dispose()

                If filereader.Count > 1 Then

                    Dim infoTrafPagina As String() = filereader(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)

                    TotalPrinterInfo = CInt(infoTrafPagina(9).Trim)
                    CopiasImpresssas = CInt(infoTrafPagina(8).Trim)

                    If Me._deviceName.ToUpper.Equals(ResourceStrings.GetString(82395668)) Then
                        TotalPrinterInfo = CInt(infoTrafPagina(9).Trim)
                        CopiasImpresssas = CInt(infoTrafPagina(8).Trim)
                    End If

                    Status2 = CInt(infoTrafPagina(10).Trim)
                    Cor2 = CInt(infoTrafPagina(11).Trim)
                    Cpc = CInt(infoTrafPagina(38).Trim)

                End If

                Try

                    IO.File.Delete(arquivoDados)

                Catch

                End Try

            Catch
            End Try

            Dim UsuarioHomolog1 As Integer = QueryValueInt(ip, Comunidade, Versao, ResourceStrings.GetString(82392781))
            Dim UsuarioHomolog2 As Integer = QueryValueInt(ip, Comunidade, Versao, ResourceStrings.GetString(82392361))
            QueryValueInt(ip, Comunidade, Versao, ResourceStrings.GetString(82395165))
            QueryValueInt(ip, Comunidade, Versao, ResourceStrings.GetString(82392735))

            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82436922) & CStr(SNMP_PAGENUMBER))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82443894) & CStr(TotalPrinterInfo))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82443870) & CStr(CopiasImpresssas))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82380239) & CStr(Status2))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82380222) & CStr(UsuarioHomolog2))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82380196) & CStr(UsuarioHomolog1))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82379870) & CStr(Cor2))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82380173) & CStr(TotalPrinterInfo - UsuarioHomolog2))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82380147) & CStr(CopiasImpresssas - UsuarioHomolog1))
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & Ciano & ResourceStrings.GetString(82437485) & CStr(Cpc))

            Alertas = GetDeviceAlerts(ip, Comunidade, Versao) 'Busca alertas
            Eventos = _deviceEvents.GetDeviceAlerts(ip, Comunidade, Versao, Ciano, Me._deviceName, Me._deviceSerial, SNMP_PAGENUMBER)  ' Busca eventos

            ReadInkLevels2(ip, Comunidade, Versao, Preto, Ciano, SNMP_PAGENUMBER, CopiasImpresssas)

            Try

                WriteXMLData(ip, Comunidade, Versao, porcSuprimentos, Preto, Ciano, Hora)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Hora, porcSuprimentos, Preto, Ciano, Magenta, Cartucho, TecAsse, TotalPrinterV2, SextoValor, ip, Amarelo, InfoExtra1, InfoExtra2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
