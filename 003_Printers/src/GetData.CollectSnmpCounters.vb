Imports TorneRo.Resources
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis Globais"
    '##### Variaveis da Classe #####
    Private Shared ReadOnly TrustedPrinterHosts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Processando Contadores - Fabricante Generica SYSDESCR MCYK"
    Private Sub CollectSnmpCounters(ByVal host As String, ByVal community As String, ByVal protocol As String, ByVal refresh As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82378619) & host, ResourceStrings.GetString(82358185))

        Dim serialbase As String
        Dim p1xml As XmlDocument
        Dim data As String
        Dim packet As Object
        Dim getnext As Pdu
        Dim dispositivo As String
        Dim pageColorLife As Integer
        Dim esValor As String
        Dim pageCourotaTotal As Integer
        Dim agentParams As AgentParameters
        Dim sysdescr As String
        Dim pageColor As Integer
        Dim brand As String
        Dim Protocolo As String
        Dim pageBlack As Integer
        Dim path As String
        Dim model As String
        Dim serial As String
        Dim hostname As String
        Dim pageFuserMagenta As Integer
        Dim pageFuserYellow As Integer
        Dim pageTotalToner As Integer
        Dim pageBlackLife As Integer
        Dim client As WebClient
        Dim pageFuserCiano As Integer
        Dim communityText As OctetString
        Dim defaultValue1 As String
        Dim defaultValue2 As String
        Dim dataex As String
        Dim iptarget As SnmpSharpNet.IpAddress
        Dim targety As UdpTarget
        Dim reply As String
        Dim existData As Boolean

        Try
            communityText = New OctetString(community)
            agentParams = New AgentParameters(communityText)

            defaultValue1 = ResourceStrings.GetString(82443000)
            defaultValue2 = ResourceStrings.GetString(82439333)

            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dataex = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Protocolo = protocol.ToUpper().Trim()

            Select Case Protocolo
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            iptarget = New SnmpSharpNet.IpAddress(host)
            targety = New UdpTarget(CType(iptarget, System.Net.IPAddress), 161, 2000, 1)

            getnext = New Pdu(PduType.Get)
            getnext.VbList.Add(ResourceStrings.GetString(82412720))
            getnext.VbList.Add(ResourceStrings.GetString(82391976))
            getnext.VbList.Add(ResourceStrings.GetString(82439209))
            getnext.VbList.Add(ResourceStrings.GetString(82436139))
            getnext.VbList.Add(ResourceStrings.GetString(82368311))
            getnext.VbList.Add(ResourceStrings.GetString(82371372))
            getnext.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                packet = targety.Request(getnext, agentParams)
            Finally
                targety.Close()
            End Try

            sysdescr = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            brand = ResourceStrings.GetString(82433432)

            model = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            serial = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            serialbase = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            hostname = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, sysdescr)
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, brand)
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, model)
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, serial)
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, serialbase)
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, hostname)

            dispositivo = String.Empty

            esValor = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case esValor
                Case ResourceStrings.GetString(82437027)
                    dispositivo = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    dispositivo = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    dispositivo = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    dispositivo = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    dispositivo = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, dispositivo)

            Try
                pageBlack = 0
                pageColor = 0
                pageCourotaTotal = 0
                pageFuserMagenta = 0
                pageFuserYellow = 0
                pageTotalToner = 0
                pageColorLife = 0
                pageBlackLife = 0

                SyncLock TrustedPrinterHosts
                    TrustedPrinterHosts.Add(host)
                End SyncLock

                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslErrors As SslPolicyErrors)
                                                                              If sslErrors = SslPolicyErrors.None Then Return True
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              If request Is Nothing Then Return False
                                                                              SyncLock TrustedPrinterHosts
                                                                                  Return TrustedPrinterHosts.Contains(request.RequestUri.Host)
                                                                              End SyncLock
                                                                          End Function

                client = New DeviceWebClient(validation)

                Try
                    reply = client.DownloadString(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82370850))
                Finally
                    client.Dispose()
                    SyncLock TrustedPrinterHosts
                        TrustedPrinterHosts.Remove(host)
                    End SyncLock
                End Try

                '##### CREATE CACHE DIRECTORY #####
                existData = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If (existData) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                path = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & host & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)

                '##### ESCREVENDO ARQUIVO #####
                Try
                File.WriteAllText(path, reply.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                p1xml = New XmlDocument()
                p1xml.XmlResolver = Nothing
                p1xml.Load(path)

                pageBlack = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                pageColor = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                pageCourotaTotal = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                pageFuserCiano = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                If _deviceName.Equals(ResourceStrings.GetString(82319460)) Then
                    pageColor = pageFuserCiano - pageCourotaTotal
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82436922) & pageBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82443894) & pageColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82443870) & pageCourotaTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82443833) & (pageCourotaTotal + pageColor))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82371168) & pageFuserCiano)

                pageFuserMagenta = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                pageFuserYellow = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                pageTotalToner = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82437526) & pageFuserMagenta)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82407848) & pageFuserYellow)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82407824) & pageTotalToner)

                pageColorLife = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                pageBlackLife = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                If _deviceName.Equals(ResourceStrings.GetString(82319460)) Then
                    pageColorLife = CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                    pageColorLife = pageColorLife + CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText)
                    pageColorLife = pageColorLife + CInt(p1xml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText)
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82437499) & pageBlackLife)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82437485) & pageColorLife)

                Finally
                    File.Delete(path)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(host, dataex, sysdescr, serialbase, pageBlack, pageCourotaTotal)

                WriteXMLData(host, community, protocol, brand, sysdescr, serialbase, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, brand, sysdescr, serialbase, hostname, serial, dispositivo, String.Empty, String.Empty, host, model, defaultValue1, defaultValue2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82378619) & host, ResourceStrings.GetString(82371497) & ex.Message)

            End Try

        Catch exx As SnmpException
            '############ ADICIONANDO ERRO AO LOG ##########
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82378619) & host, exx.Message)

        End Try

    End Sub
#End Region

#Region "Processando Contadores - Fabricante Generica com Query Host"
    Private Sub CollectDeviceData17(ByVal host As String, ByVal community As String, ByVal protocol As String, ByVal refresh As Boolean)
        Try
            Dim serialbase As String
            Dim dispositivo As String
            Dim esValor As String
            Dim pages As Integer
            Dim data As String
            Dim sysdescr As String
            Dim timeget As String
            Dim brand As String
            Dim supplyName As String
            Dim supplyPercent As Integer
            Dim supplyType As String
            Dim defaultValue1 As String = ResourceStrings.GetString(82439336)
            Dim defaultValue2 As String = ResourceStrings.GetString(82439333)

            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeget = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            brand = ResourceStrings.GetString(82433432)

            sysdescr = QueryValueText(host, community, protocol, ResourceStrings.GetString(82386066))
            serialbase = QueryValueText(host, community, protocol, ResourceStrings.GetString(82390088))

            Dim hostname As String = String.Empty
            Dim model As String = QueryValueText(host, community, protocol, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(host, community, protocol, ResourceStrings.GetString(82442456))
            Dim descriptionDrumLifeBlack As String = QueryValueText(host, community, protocol, ResourceStrings.GetString(82436163))
            Dim descriptionDrumLifeColor As String = QueryValueText(host, community, protocol, ResourceStrings.GetString(82436187))

            dispositivo = String.Empty

            esValor = QueryValueText(host, community, protocol, ResourceStrings.GetString(82442432))

            Select Case esValor
                Case ResourceStrings.GetString(82437027)
                    dispositivo = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    dispositivo = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    dispositivo = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    dispositivo = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    dispositivo = ResourceStrings.GetString(82436943)
            End Select

            pages = QueryValueInt(host, community, protocol, ResourceStrings.GetString(82439498))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82436922) & pages)

            Try
                supplyName = QueryValueText(host, community, protocol, ResourceStrings.GetString(82442369))

                Dim supplyMax As Integer = CInt(QueryValueText(host, community, protocol, ResourceStrings.GetString(82442339)))
                Dim supplyLevel As Integer = CInt(QueryValueText(host, community, protocol, ResourceStrings.GetString(82442309)))

                supplyPercent = CInt(supplyLevel / supplyMax * 100)

                supplyType = String.Empty
                Dim supplyColor As String = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeget & ResourceStrings.GetString(82438990) & serialbase & ResourceStrings.GetString(82438990) & pages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyColor & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)

                SaveSupplyLevel(_deviceName, _deviceSerial, timeget, sysdescr, ResourceStrings.GetString(82433432), serialbase, _dh.Toner, _dh.Color_Black, supplyName, pages, supplyType, supplyPercent)

            Catch ex As Exception
            End Try

            Alertas = GetDeviceAlerts(host, community, protocol)

            Eventos = _deviceEvents.GetDeviceAlerts(host, community, protocol, serialbase, _deviceName, _deviceSerial, pages)

            Try
                WriteXMLData(host, community, protocol, brand, sysdescr, serialbase, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, brand, sysdescr, serialbase, hostname, serial, dispositivo, descriptionDrumLifeBlack, descriptionDrumLifeColor, host, model, defaultValue1, defaultValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch exx As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region

End Class
