Option Strict Off
Option Explicit On

Imports SnmpSharpNet
Imports System.IO
Imports System.Net
Imports System.Management
Imports System.Xml
Imports System.Xml.XPath
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class GetData

    Private Sub CollectPrinterData12(ByVal IP As String, ByVal Comunidade As String, ByVal Versao As String, ByVal RetVazio As Boolean)

        Try

            Dim ArrayValores As Object
            Dim objCommunity As New OctetString(Comunidade)

            Dim agent As AgentParameters = New AgentParameters(objCommunity)

            Dim Type_SNMP_Counter As String = ResourceStrings.GetString(82443000)
            Dim Descricao_Type_SNMP_Counter As String = ResourceStrings.GetString(82439333)

            Dim dataFinal As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DataHoje As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()


            Select Case Versao.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    ArrayValores = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    ArrayValores = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    ArrayValores = New SnmpV3Packet

            End Select

            Dim ipadd As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IP)
            Dim target As New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)

            Dim pdu As Pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82371027))
            pdu.VbList.Add(ResourceStrings.GetString(82370991))
            pdu.VbList.Add(ResourceStrings.GetString(82370939))
            pdu.VbList.Add(ResourceStrings.GetString(82370903))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            Try
                ArrayValores = target.Request(pdu, agent)
            Finally
                target.Close()
            End Try

            Dim EstadoToner As String = String.Empty

            Select Case CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString

                Case ResourceStrings.GetString(82437027)
                    EstadoToner = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    EstadoToner = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    EstadoToner = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    EstadoToner = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    EstadoToner = ResourceStrings.GetString(82436943)
            End Select

            Dim Nserie As String = CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Trim

            Nserie = HexToString(Nserie.Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Resposta2 As String = ResourceStrings.GetString(82433432)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82436922) & CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82390642) & CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim valorContador As String = CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim numSerie As String = CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Try

                Dim xmlCont As XmlDocument
                Dim path As String
                Dim nContadorPB As Integer = 0
                Dim nContadorCor As Integer = 0
                Dim nContador As Integer = 0
                Dim nContadorPb_B As Integer = 0
                Dim nContadorPb_PB As Integer = 0
                Dim nContadorPb_Cor As Integer = 0
                Dim nContadorAux1 As Integer = 0
                Dim nContadorAux2 As Integer = 0
                Dim toner As Integer

                Dim certPolicy As RemoteCertificateValidationCallback = Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, IP)


                Dim wc As New DeviceWebClient(certPolicy)

                Dim strResult As String = wc.DownloadString(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82370850))

                wc.Dispose()

                Dim existe As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If existe Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                path = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & IP & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(path, strResult.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmlCont = New XmlDocument
                xmlCont.XmlResolver = Nothing

                xmlCont.Load(path)

                nContadorPB = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText
                nContadorCor = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText
                nContador = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82443894) & nContadorCor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82443870) & nContador)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82443833) & (nContador + nContadorCor))

                HP_Toner_LaserJet_XML(IP, DataHoje, numSerie, valorContador, nContadorPB, nContador)

                toner = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes.Item(0).InnerText
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82371168) & toner)

                Try
                    nContadorPb_B = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText
                    nContadorPb_PB = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText
                    nContadorPb_Cor = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82437526) & nContadorPb_B)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82407848) & nContadorPb_PB)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82407824) & nContadorPb_Cor)

                Catch ex As Exception

                End Try

                Try
                    nContadorAux1 = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText
                    nContadorAux2 = xmlCont.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82437499) & nContadorAux2)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataFinal & ResourceStrings.GetString(82438990) & valorContador & ResourceStrings.GetString(82437485) & nContadorAux1)

                Catch ex As Exception

                End Try

                Finally
                    IO.File.Delete(path)
                End Try

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82371544) & IP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try

                WriteXMLData(IP, Comunidade, Versao, Resposta2, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, dataFinal)

                SaveInventoryReport(_deviceName, _deviceSerial, dataFinal, Resposta2, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, Nserie, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString, EstadoToner, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString, IP, CallByName(CallByName(CallByName(ArrayValores, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString, Type_SNMP_Counter, Descricao_Type_SNMP_Counter)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch oEX As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEX.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try
    End Sub

End Class
