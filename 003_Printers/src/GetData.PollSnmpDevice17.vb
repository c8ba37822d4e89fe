Imports System.IO
Imports System.Net
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Impressoras"
    Private Sub PollSnmpDevice17(ByVal sIP As String, ByVal sCommunity As String, ByVal sVersion As String,
                                 ByVal bMetodoTroca As Boolean)

        Try

            Dim pkt_in As Object

            Dim reply As SnmpSharpNet.Pdu

            Dim modelo As String
            Dim dataatual As String
            Dim grupo As String
            Dim fabricante As String

            Dim valor_oid As String
            Dim total As Integer
            Dim totalColor As Integer
            Dim versao As String
            Dim arrayOID() As String
            Dim totalPB As Integer

            Dim community_string As New SnmpSharpNet.OctetString(sCommunity) ' Definição da commnunity SNMP
            Dim peer1 As New AgentParameters(community_string)

            Dim infoColeta As String = ResourceStrings.GetString(82443000)
            Dim infoMetodo As String = ResourceStrings.GetString(82439333)

            dataatual = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Dim horaatual As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            versao = sVersion.ToUpper.Trim

            Select Case versao
                Case ResourceStrings.GetString(82414588)
                    peer1.Version = SnmpVersion.Ver1
                    pkt_in = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    peer1.Version = SnmpVersion.Ver2
                    pkt_in = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    peer1.Version = SnmpVersion.Ver3
                    pkt_in = New SnmpV3Packet
            End Select

            Dim ipp As New SnmpSharpNet.IpAddress(sIP)

            Dim UDPTarget As New SnmpSharpNet.UdpTarget(ipp, 161, 2000, 1) 'Target para equipamentos UDP

            'Definição do PDU de Requisção
            reply = New SnmpSharpNet.Pdu(PduType.Get)

            reply.VbList.Add(ResourceStrings.GetString(82412720))
            reply.VbList.Add(ResourceStrings.GetString(82391976))
            reply.VbList.Add(ResourceStrings.GetString(82439209))
            reply.VbList.Add(ResourceStrings.GetString(82436139))
            reply.VbList.Add(ResourceStrings.GetString(82390088))
            reply.VbList.Add(ResourceStrings.GetString(82370789))
            reply.VbList.Add(ResourceStrings.GetString(82370678))
            reply.VbList.Add(ResourceStrings.GetString(82372839))
            reply.VbList.Add(ResourceStrings.GetString(82372784))

            Try
                pkt_in = UDPTarget.Request(reply, peer1)
            Finally
                UDPTarget.Close()
            End Try

            valor_oid = pkt_in.Pdu.VbList(0).Value.ToString

            arrayOID = valor_oid.Split(" "c)

            Dim nomeSistema As String = pkt_in.Pdu.VbList(1).Value.ToString

            Dim serie As String = pkt_in.Pdu.VbList(2).Value.ToString

            grupo = String.Empty

            fabricante = pkt_in.Pdu.VbList(3).Value.ToString

            Select Case fabricante
                Case ResourceStrings.GetString(82437027)
                    grupo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    grupo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    grupo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    grupo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    grupo = ResourceStrings.GetString(82436943)
            End Select

            modelo = pkt_in.Pdu.VbList(4).Value.ToString

            Dim fw As String = HexToString(pkt_in.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            total = CInt(pkt_in.Pdu.VbList(6).Value.ToString)
            totalPB = CInt(pkt_in.Pdu.VbList(7).Value.ToString)
            totalColor = CInt(pkt_in.Pdu.VbList(8).Value.ToString)

            Dim totalSoma As Integer = totalColor + totalPB

            Dim dataultimaleituratotal As String = String.Empty
            Dim dataultimaleituracolor As String = String.Empty

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82436922) & CStr(total))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & CStr(totalPB))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & CStr(totalColor))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443833) & CStr(totalSoma))

            HP_TonerOnly_BCMY_SNMP(sIP, sCommunity, sVersion, Me._deviceName, Me._deviceSerial, valor_oid, modelo, total, totalColor)

            Dim sAlertas As String

            sAlertas = GetDeviceAlerts(sIP, sCommunity, sVersion)

            Me.Alertas = sAlertas
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(sIP, sCommunity, sVersion, modelo, Me._deviceName, Me._deviceSerial, total)

            Try

                WriteXMLData(sIP, sCommunity, sVersion, arrayOID(0), valor_oid, modelo, dataatual)

                SaveInventoryReport(Me._deviceName, Me._deviceSerial, dataatual, arrayOID(0), valor_oid, modelo, fw, serie, grupo, dataultimaleituratotal, dataultimaleituracolor, sIP, nomeSistema, infoColeta, infoMetodo)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sIP)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region
#Region "HP Printers"
    Private Sub PollSnmpDeviceWithXml(ByVal sIP As String, ByVal sCommunity As String, ByVal sVersion As String,
                                      ByVal bMetodoTroca As Boolean)

        Dim total As Integer
        Dim totalColor As Integer

        Try

            Dim modelo As String

            Dim pkt_in As Object

            Dim dataatual As String

            Dim xmlDoc As XmlDocument

            Dim reply As SnmpSharpNet.Pdu

            Dim grupo As String
            Dim fabricante As String

            Dim valor_oid As String

            Dim contadorSoma As Integer

            Dim versao As String
            Dim caminhoArquivo As String

            Dim arraySupplyCommands As String()
            Dim arrayOID() As String

            Dim dataultimaleituratotal As String
            Dim dataultimaleituracolor As String

            Dim totalPB As Integer
            Dim contadorExtra1 As Integer
            Dim contadorExtra2 As Integer

            Dim webClient As WebClient

            Dim xmlResposta As String
            Dim criarPasta As Boolean

            Dim arrayInsertCommands As String()

            Dim community_string As New SnmpSharpNet.OctetString(sCommunity) ' Definição da commnunity SNMP
            Dim peer1 As New AgentParameters(community_string)

            Dim infoColeta As String = ResourceStrings.GetString(82443000)
            Dim infoMetodo As String = ResourceStrings.GetString(82437233)

            dataatual = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim horaatual As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            versao = sVersion.ToUpper.Trim

            Select Case versao
                Case ResourceStrings.GetString(82414588)
                    peer1.Version = SnmpVersion.Ver1
                    pkt_in = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    peer1.Version = SnmpVersion.Ver2
                    pkt_in = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    peer1.Version = SnmpVersion.Ver3
                    pkt_in = New SnmpV3Packet
            End Select

            Dim ipp As New SnmpSharpNet.IpAddress(sIP)

            Dim UDPTarget As New SnmpSharpNet.UdpTarget(ipp, 161, 2000, 1) 'Target para equipamentos UDP

            'Definição do PDU de Requisção
            reply = New SnmpSharpNet.Pdu(PduType.Get)

            reply.VbList.Add(ResourceStrings.GetString(82412720))
            reply.VbList.Add(ResourceStrings.GetString(82391976))
            reply.VbList.Add(ResourceStrings.GetString(82439209))
            reply.VbList.Add(ResourceStrings.GetString(82436139))
            reply.VbList.Add(ResourceStrings.GetString(82368311))
            reply.VbList.Add(ResourceStrings.GetString(82370789))

            Try
                pkt_in = UDPTarget.Request(reply, peer1)
            Finally
                UDPTarget.Close()
            End Try

            valor_oid = pkt_in.Pdu.VbList(0).Value.ToString

            arrayOID = valor_oid.Split(" "c)

            Dim nomeSistema As String = pkt_in.Pdu.VbList(1).Value.ToString

            Dim serie As String = pkt_in.Pdu.VbList(2).Value.ToString

            grupo = String.Empty

            fabricante = pkt_in.Pdu.VbList(3).Value.ToString

            Select Case fabricante
                Case ResourceStrings.GetString(82437027)
                    grupo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    grupo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    grupo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    grupo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    grupo = ResourceStrings.GetString(82436943)
            End Select

            modelo = HexToString(pkt_in.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim fw As String = HexToString(pkt_in.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            dataultimaleituratotal = String.Empty
            dataultimaleituracolor = String.Empty

            Try

                contadorExtra1 = 0
                contadorSoma = 0
                contadorExtra2 = 0

                webClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, sIP))
                Try
                    xmlResposta = webClient.DownloadString(ResourceStrings.GetString(82381403) & sIP & ResourceStrings.GetString(82370850))
                Finally
                    webClient.Dispose()
                End Try

                criarPasta = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If criarPasta Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                caminhoArquivo = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & sIP & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)

                Try
                File.WriteAllText(caminhoArquivo, xmlResposta.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmlDoc = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(caminhoArquivo)

                total = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                totalPB = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                totalColor = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82436922) & CStr(total))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & CStr(totalColor))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & CStr(totalPB))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443833) & CStr(totalColor + totalPB))

                contadorExtra1 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437526) & CStr(contadorExtra1))

                contadorSoma = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82378663)).InnerText)
                contadorSoma = contadorSoma + CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82378647)).InnerText)

                contadorExtra2 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437499) & CStr(contadorExtra2))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataatual & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437485) & CStr(contadorSoma))

                Finally
                    File.Delete(caminhoArquivo)
                End Try

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82378619) & sIP,
                                 ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try

                arrayInsertCommands = Web_Request(ResourceStrings.GetString(82381403) & sIP & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)).Split(Chr(13))

                arraySupplyCommands = Web_Request(ResourceStrings.GetString(82381403) & sIP & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)).Split(Chr(13))

                HP_Toner_LaserJet_XML(sIP, horaatual, valor_oid, modelo, total, totalColor)

                dataultimaleituratotal = arraySupplyCommands(arraySupplyCommands.Count - 1)
                dataultimaleituracolor = arrayInsertCommands(arrayInsertCommands.Count - 1)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82378579))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Me.Alertas = GetDeviceAlerts(sIP, sCommunity, sVersion)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(sIP, sCommunity, sVersion, modelo, Me._deviceName, Me._deviceSerial, total)

            Try

                WriteXMLData(sIP, sCommunity, sVersion, arrayOID(0), valor_oid, modelo, dataatual)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, dataatual, arrayOID(0), valor_oid, modelo, fw, serie, grupo, dataultimaleituratotal, dataultimaleituracolor, sIP, nomeSistema, infoColeta, infoMetodo)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82378508))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sIP)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region


End Class
