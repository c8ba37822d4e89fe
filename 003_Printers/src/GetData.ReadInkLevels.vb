Imports System.Xml
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub ReadInkLevels(host As String, community As String, version As String, modoDebug As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82319454) & host, ResourceStrings.GetString(82358185))
        Dim xml As XmlDocument
        Dim result As Object
        Dim namex As Pdu
        Dim nome As String
        Dim tipo As String
        Dim estado As String
        Dim Serial As String
        Dim suprimento As String
        Dim Fabricante As String
        Dim codigoCor As String
        Dim cor As String
        Dim Equipamento As String
        Dim Marca As String
        Dim DataLeitura As String
        Dim Timestamp As String
        Dim Arquivo_Temp As String
        Dim conteudo As String
        Dim ContadorTotal As Integer
        Dim ContadorMono As Integer
        Dim ContadorColorido As Integer
        Dim ContadorDigitalizacao As Integer
        Dim ContadorTotal2 As Integer
        Dim ContadorMono2 As Integer
        Dim ContadorColorido2 As Integer
        Dim ContadorExtra As Integer
        Dim ContadorTotal3 As Integer
        Dim ContadorSnmp As Integer
        Dim Nivel1 As Integer
        Dim Nivel2 As Integer
        Dim Nivel3 As Integer
        Try
            Dim Buffer As New OctetString(community)
            Dim Agent As New AgentParameters(Buffer)
            Equipamento = ResourceStrings.GetString(82443000)
            Marca = ResourceStrings.GetString(82439333)
            DataLeitura = Format(Date.Now, ResourceStrings.GetString(82439080))
            Timestamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim Ip As New IpAddress(host)
            Dim Target As New UdpTarget(CType(Ip, System.Net.IPAddress), 161, 2000, 1)
            namex = New Pdu(PduType.Get)
            namex.VbList.Add(ResourceStrings.GetString(82412720))
            namex.VbList.Add(ResourceStrings.GetString(82391976))
            namex.VbList.Add(ResourceStrings.GetString(82439209))
            namex.VbList.Add(ResourceStrings.GetString(82436139))
            namex.VbList.Add(ResourceStrings.GetString(82368311))
            namex.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                result = Target.Request(namex, Agent)
            Finally
                Target.Close()
            End Try
            nome = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Fabricante = ResourceStrings.GetString(82433432)
            tipo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            estado = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Serial = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            suprimento = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, nome)
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, Fabricante)
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, tipo)
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, estado)
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, Serial)
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, suprimento)

            cor = String.Empty
            codigoCor = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case codigoCor
                Case ResourceStrings.GetString(82437027)
                    cor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    cor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    cor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    cor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    cor = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, cor)

            Try
                ContadorTotal = 0
                ContadorMono = 0
                ContadorColorido = 0
                ContadorTotal2 = 0
                ContadorMono2 = 0
                ContadorColorido2 = 0
                ContadorExtra = 0
                ContadorTotal3 = 0
                ContadorSnmp = 0
                ContadorDigitalizacao = 0
                Nivel1 = 0
                Nivel2 = 0
                Nivel3 = 0

                Try
                    ContadorSnmp = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82381431) & ContadorSnmp)
                Catch
                End Try
                Try
                    Dim linhas As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316418)), ResourceStrings.GetString(82356832), CallType.Get, ChrW(13))
                Catch
                End Try
                Dim Maquina As System.Net.WebClient = New DeviceWebClient(Function(sender, certificate, chain, sslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is System.Net.HttpWebRequest AndAlso String.Equals(DirectCast(sender, System.Net.HttpWebRequest).RequestUri.Host, host, StringComparison.OrdinalIgnoreCase)))
                conteudo = Maquina.DownloadString(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82370850))
                Maquina.Dispose()

                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Arquivo_Temp = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & host & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                System.IO.File.WriteAllText(Arquivo_Temp, conteudo.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xml = New XmlDocument
                xml.XmlResolver = Nothing
                xml.Load(Arquivo_Temp)

                Try : ContadorTotal = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText) : Catch : End Try
                Try : ContadorMono = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText) : Catch : End Try
                Try : ContadorColorido = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText) : Catch : End Try
                Try : ContadorDigitalizacao = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText) : Catch : End Try
                Try : ContadorTotal2 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText) : Catch : End Try
                Try : ContadorMono2 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText) : Catch : End Try
                Try : ContadorColorido2 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText) : Catch : End Try
                Try : ContadorExtra = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText) : Catch : End Try
                Try : ContadorTotal3 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText) : Catch : End Try
                Try : Nivel1 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82313409)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText.Replace("."c, ","c)) : Catch : End Try
                Try : Nivel3 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82313409)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText.Replace("."c, ","c)) : Catch : End Try
                Try : Nivel2 = CInt(xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82313409)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText.Replace("."c, ","c)) : Catch : End Try

                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And ContadorTotal < ContadorDigitalizacao Then ContadorTotal = ContadorDigitalizacao
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And ContadorTotal < ContadorDigitalizacao Then ContadorTotal = ContadorDigitalizacao

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & ContadorTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & ContadorMono)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & ContadorColorido)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82366122) & Nivel1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82369394) & Nivel2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82314786) & Nivel3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443833) & (ContadorColorido + ContadorMono))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82371168) & ContadorDigitalizacao)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & ContadorTotal2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407848) & ContadorMono2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407824) & ContadorColorido2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437499) & ContadorTotal3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLeitura & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & ContadorExtra)
                Finally
                    System.IO.File.Delete(Arquivo_Temp)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(host, Timestamp, nome, Serial, ContadorTotal, ContadorColorido)
                WriteXMLData(host, community, version, Fabricante, nome, Serial, DataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, DataLeitura, Fabricante, nome, Serial, suprimento, estado, cor, String.Empty, String.Empty, host, tipo, Equipamento, Marca)
            Catch Ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319454) & host, ResourceStrings.GetString(82371497) & Ex.Message)
            End Try
            Try
                WriteXMLData(host, community, version, Fabricante, nome, Serial, DataLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, DataLeitura, Fabricante, nome, Serial, suprimento, estado, cor, String.Empty, String.Empty, host, tipo, Equipamento, Marca)
            Catch Ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch Ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319454) & host, Ex.Message)
        End Try

    End Sub

End Class
