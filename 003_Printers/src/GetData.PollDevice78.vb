Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "SNMP V1 / V2 / V3"

    Private Sub PollDevice78(ByVal wIP As String, ByVal Comunidade As String, ByVal VersaoSNMP As String, ByVal bconsultar As Boolean)
        Try
            Dim data As Object
            Dim inOID As Pdu
            Dim EstadoImpressora As String
            Dim UltMSGDT As String
            Dim TotalPaginas As Integer
            Dim Erro As String
            Dim Niveis As ArrayList
            Dim Serieimpressora As String
            Dim NomeImpressora As String
            Dim CodErro As String
            Dim DescConsumivel As String
            Dim Consumivel As String
            Dim Nivel As Integer
            Dim Cor As String
            Dim UltMSGTM As String
            Dim Linhas As ArrayList
            Dim Computador As String
            Dim Impressora As String
            Dim LeituraA As Integer
            Dim LeituraB As Integer
            Dim DescToner As String
            Dim HorasToner As Integer
            Dim Cliente As WebClient
            Dim Linha As Object

            Dim Com As New OctetString(Comunidade)
            Dim paramsV23 As New AgentParameters(Com)
            Dim SystemObjectID As String = ResourceStrings.GetString(82439336)
            Dim InfoExtra As String = ResourceStrings.GetString(82437233)
            UltMSGDT = Format(Date.Now, ResourceStrings.GetString(82439080))
            UltMSGTM = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case VersaoSNMP.ToUpper.Trim
                Case "V1"
                    ' Force v1
                    paramsV23.Version = SnmpVersion.Ver1
                    ' Construct the PDU object
                    data = New SnmpV1Packet
                Case "V2"
                    ' Construct Community SecurityModel v2 parameter object
                    paramsV23.Version = SnmpVersion.Ver2
                    ' Construct the PDU object
                    data = New SnmpV2Packet
                Case "V3"
                    paramsV23.Version = SnmpVersion.Ver3
                    ' Construct the PDU object
                    data = New SnmpV3Packet
            End Select

            ' Target ip address
            Dim address As New SnmpSharpNet.IpAddress(wIP)

            ' Construct target
            Dim target As New UdpTarget(address, 161, 2000, 1)

            ' Pdu class used for all requests
            inOID = New Pdu(PduType.Get)

            ' Add objects to request
            inOID.VbList.Add(ResourceStrings.GetString(82412720))
            inOID.VbList.Add(ResourceStrings.GetString(82347510))
            inOID.VbList.Add(ResourceStrings.GetString(82439209))
            inOID.VbList.Add(ResourceStrings.GetString(82436139))
            inOID.VbList.Add(ResourceStrings.GetString(82346057))
            inOID.VbList.Add(ResourceStrings.GetString(82346028))
            inOID.VbList.Add(ResourceStrings.GetString(82397990))
            inOID.VbList.Add(ResourceStrings.GetString(82398015))
            inOID.VbList.Add(ResourceStrings.GetString(82439184))
            inOID.VbList.Add(ResourceStrings.GetString(82347468))
            inOID.VbList.Add(ResourceStrings.GetString(82347430))
            inOID.VbList.Add(ResourceStrings.GetString(82347376))
            inOID.VbList.Add(ResourceStrings.GetString(82347338))
            inOID.VbList.Add(ResourceStrings.GetString(82347300))
            inOID.VbList.Add(ResourceStrings.GetString(82347774))
            inOID.VbList.Add(ResourceStrings.GetString(82439468))
            inOID.VbList.Add(ResourceStrings.GetString(82439906))

            ' Make SNMP request
            Try
                data = target.Request(inOID, paramsV23)
            Finally
                target.Close()
            End Try

            Serieimpressora = data.Pdu.VbList(0).Value.ToString
            NomeImpressora = ResourceStrings.GetString(82433409)
            Dim SystemLocation As String = data.Pdu.VbList(1).Value.ToString
            Dim DescEstadoImpressora As String = data.Pdu.VbList(2).Value.ToString
            Erro = String.Empty
            CodErro = data.Pdu.VbList(3).Value.ToString
            Select Case CodErro
                Case ResourceStrings.GetString(82437027)
                    Erro = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Erro = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Erro = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Erro = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Erro = ResourceStrings.GetString(82436943)
            End Select
            EstadoImpressora = data.Pdu.VbList(4).Value.ToString
            Dim Modelo As String = data.Pdu.VbList(5).Value.ToString
            Dim UltLeiturasA3BW As String = HexToString(data.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim UltLeiturasA3Color As String = HexToString(data.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            TotalPaginas = CInt(data.Pdu.VbList(8).Value.ToString)
            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82436922) + CStr(TotalPaginas))

            Try
                Dim Leitura9 As Integer = CInt(data.Pdu.VbList(9).Value.ToString)
                Dim Leitura10 As Integer = CInt(data.Pdu.VbList(10).Value.ToString)
                Dim Leitura11 As Integer = CInt(data.Pdu.VbList(11).Value.ToString)
                LeituraA = QueryValueInt(wIP, Comunidade, VersaoSNMP, ResourceStrings.GetString(82347338))
                LeituraB = QueryValueInt(wIP, Comunidade, VersaoSNMP, ResourceStrings.GetString(82347300))
                Dim LeituraTotal As Integer = LeituraB + LeituraA
                Dim Leitura14 As Integer = CInt(data.Pdu.VbList(14).Value.ToString)
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82437538) + CStr(Leitura10))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82437526) + CStr(Leitura9))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82437499) + CStr(Leitura11))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82390642) + CStr(Leitura14))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82437485) + CStr(LeituraTotal))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82347720) + CStr(LeituraB))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + ResourceStrings.GetString(82347696) + CStr(LeituraA))
            Catch ex As Exception
                _errorLog.Add("================================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & wIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & ex.Message)
                _errorLog.Add("================================================================")
                GravaLogError()
            End Try

            Try
                DescToner = data.Pdu.VbList(15).Value.ToString
                Dim NomeComputador As String = String.Empty
                Dim NomeImpressora_ As String = String.Empty
                Dim Toner As String = _dh.Toner
                HorasToner = CInt(data.Pdu.VbList(16).Value.ToString)
                Dim Color_Black As String = _dh.Color_Black
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + "|" + CStr(TotalPaginas) + "|" + DescToner + "|" + NomeComputador + "|" + NomeImpressora_ + "|" + Toner + "|" + CStr(HorasToner) + "|" + Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, UltMSGTM, Serieimpressora, NomeImpressora, EstadoImpressora, _dh.Toner, _dh.Color_Black, DescToner, TotalPaginas, CStr(_dh.Spl_Serial_Doc), HorasToner)
            Catch ex As Exception
                _errorLog.Add("================================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & wIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & ex.Message)
                _errorLog.Add("================================================================")
                GravaLogError()
            End Try

            Try
                SyncLock _deviceHosts
                    _deviceHosts.Add(wIP.Trim)
                End SyncLock
                Linhas = New ArrayList
                Niveis = New ArrayList
                Linhas.Clear()
                Niveis.Clear()
                Cliente = New DeviceWebClient(AddressOf ValidateDeviceCertificate)
                Try
                    Linhas.AddRange(Cliente.DownloadString(ResourceStrings.GetString(82381403) + wIP + ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                Finally
                    Cliente.Dispose()
                End Try
                For Each Linha In Linhas
                    If Linha.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then
                        Dim Campos() As String = Linha.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        Niveis.Add(CInt(CInt(Campos(1)) / 1.6))
                    End If
                Next

                DescConsumivel = ResourceStrings.GetString(82347949)
                Computador = String.Empty
                Impressora = String.Empty
                Consumivel = _dh.Drum_Photoconductor
                Nivel = CInt(Niveis(Niveis.Count - 2))
                Cor = _dh.Color_Black
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + "|" + CStr(TotalPaginas) + "|" + DescConsumivel + "|" + Computador + "|" + Impressora + "|" + Consumivel + "|" + CStr(Nivel) + "|" + Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, UltMSGTM, Serieimpressora, NomeImpressora, EstadoImpressora, Consumivel, Cor, DescConsumivel, TotalPaginas, CStr(_dh.Spl_Serial_Doc), Nivel)

                DescConsumivel = ResourceStrings.GetString(82397788)
                Computador = String.Empty
                Impressora = String.Empty
                Consumivel = _dh.Maintenance_Kit
                Nivel = CInt(Niveis(Niveis.Count - 1))
                Cor = _dh.Color_Na
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + UltMSGDT + "|" + EstadoImpressora + "|" + CStr(TotalPaginas) + "|" + DescConsumivel + "|" + Computador + "|" + Impressora + "|" + Consumivel + "|" + CStr(Nivel) + "|" + Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, UltMSGTM, Serieimpressora, NomeImpressora, EstadoImpressora, Consumivel, Cor, DescConsumivel, TotalPaginas, CStr(_dh.Spl_Serial_Doc), Nivel)
            Catch ex As Exception
                _errorLog.Add("================================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & wIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & ex.Message)
                _errorLog.Add("================================================================")
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(wIP, Comunidade, VersaoSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(wIP, Comunidade, VersaoSNMP, EstadoImpressora, _deviceName, _deviceSerial, TotalPaginas)

            Try
                WriteXMLData(wIP, Comunidade, VersaoSNMP, NomeImpressora, Serieimpressora, EstadoImpressora, UltMSGDT)
                SaveInventoryReport(_deviceName, _deviceSerial, UltMSGDT, NomeImpressora, Serieimpressora, EstadoImpressora, Modelo, DescEstadoImpressora, Erro, UltLeiturasA3BW, UltLeiturasA3Color, wIP, SystemLocation, SystemObjectID, InfoExtra)
            Catch ex As Exception
                _errorLog.Add("================================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - Erro a gravar XML. ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & ex.Message)
                _errorLog.Add("================================================================")
                GravaLogError()
            End Try

        Catch exp As SnmpException

            _errorLog.Add("================================================================")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - Erro De SNMP ")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & wIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & " - " & exp.Message)
            _errorLog.Add("================================================================")
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
