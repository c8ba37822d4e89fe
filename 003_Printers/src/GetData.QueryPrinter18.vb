Imports TorneRo.Printers.Library.Common.Application

Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.IO
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub QueryPrinter18(ByVal Ip As String, ByVal Community As String,
                               ByVal SNMP_Version As String, ByVal Flag As Boolean)
#Region "Checked"
        _logger.TraceLog(constIP + Ip, "-------------------------- Inicio Nova Leitura -----------------------------------")

        Dim reportSerial As String
        Dim strUpTime As String
        Dim doc As XmlDocument
        Dim packet As Object
        Dim StatusPrinter As String
        Dim result As Pdu
        Dim TotalContadorPB As Integer
        Dim serial_number As String
        Dim TotalLargePB As Integer
        Dim TotalModelo As String
        Dim statusCode As String
        Dim params As AgentParameters
        Dim TotalLarge As Integer
        Dim PrinterStatus As String
        Dim pageCountText As String
        Dim hexInfo As String
        Dim TotalContadorColor As Integer
        Dim XMLPath As String
        Dim TimeoutSNMP As String
        Dim TotalDoorOpen As String
        Dim TotalCopiasPB As Integer
        Dim TotalCopiasColor As Integer
        Dim TotalLargeCopiasPB As Integer
        Dim TotalHPFax As Integer
        Dim TotalScan As Integer
        Dim TotalGeral As Integer
        Dim TotalMono As Integer
        Dim TotalLargeColor As Integer
        Dim TotalSmall As Integer
        Dim webClient As WebClient
        Dim os As OctetString
        Dim dataxml As String
        Dim host As SnmpSharpNet.IpAddress
        Dim target As UdpTarget
        Dim xmlContent As String

        Try

            os = New OctetString(Community) 'Community name
            params = New AgentParameters(os)

            TimeoutSNMP = Global.ResourceStrings.GetString(82443000)
            TotalDoorOpen = Global.ResourceStrings.GetString(82439333)

            strUpTime = Format(System.DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            dataxml = Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss")

            _reportLines.Clear()

            Select Case SNMP_Version.ToUpper.Trim

                Case constV1

                    params.Version = SnmpVersion.Ver1

                    packet = New SnmpV1Packet()

                Case constV2

                    params.Version = SnmpVersion.Ver2

                    packet = New SnmpV2Packet()

                Case constV3

                    params.Version = SnmpVersion.Ver3

                    packet = New SnmpV3Packet()

            End Select

            ' Target Host is the IP Address of the SNMP Agent
            host = New SnmpSharpNet.IpAddress(Ip)

            target = New UdpTarget(CType(host, System.Net.IPAddress), 161, 2000, 1)

            result = New Pdu(PduType.Get)

            result.VbList.Add(Global.ResourceStrings.GetString(82412720))
            result.VbList.Add(Global.ResourceStrings.GetString(82391976))
            result.VbList.Add(Global.ResourceStrings.GetString(82439209))
            result.VbList.Add(Global.ResourceStrings.GetString(82436139))
            result.VbList.Add(Global.ResourceStrings.GetString(82368311))
            result.VbList.Add(Global.ResourceStrings.GetString(82371372))

            Try
                packet = target.Request(result, params)
            Finally
                target.Close()
            End Try

            serial_number = packet.Pdu.VbList(0).Value.ToString
            TotalModelo = Global.ResourceStrings.GetString(82433432)
            PrinterStatus = packet.Pdu.VbList(1).Value.ToString
            pageCountText = packet.Pdu.VbList(2).Value.ToString

            reportSerial = HexToString(packet.Pdu.VbList(4).Value.ToString.Replace(Global.ResourceStrings.GetString(82396542), String.Empty).Replace(Global.ResourceStrings.GetString(82368270), String.Empty).Replace(Global.ResourceStrings.GetString(82372857), String.Empty).Replace(Global.ResourceStrings.GetString(82396521), String.Empty).Replace(Global.ResourceStrings.GetString(82412121), String.Empty))
            hexInfo = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(Global.ResourceStrings.GetString(82396542), String.Empty).Replace(Global.ResourceStrings.GetString(82368270), String.Empty).Replace(Global.ResourceStrings.GetString(82372857), String.Empty).Replace(Global.ResourceStrings.GetString(82396521), String.Empty).Replace(Global.ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(constIP + Ip, serial_number)
            _logger.TraceLog(constIP + Ip, TotalModelo)
            _logger.TraceLog(constIP + Ip, PrinterStatus)
            _logger.TraceLog(constIP + Ip, pageCountText)
            _logger.TraceLog(constIP + Ip, reportSerial)
            _logger.TraceLog(constIP + Ip, hexInfo)

            StatusPrinter = String.Empty

            statusCode = packet.Pdu.VbList(3).Value.ToString

            Select Case statusCode

                Case Global.ResourceStrings.GetString(82437027)

                    StatusPrinter = Global.ResourceStrings.GetString(82436987)

                Case Global.ResourceStrings.GetString(82437019)

                    StatusPrinter = Global.ResourceStrings.GetString(82436983)

                Case Global.ResourceStrings.GetString(82437011)

                    StatusPrinter = Global.ResourceStrings.GetString(82436965)

                Case Global.ResourceStrings.GetString(82437003)

                    StatusPrinter = Global.ResourceStrings.GetString(82436958)

                Case Global.ResourceStrings.GetString(82436995)

                    StatusPrinter = Global.ResourceStrings.GetString(82436943)

            End Select

            _logger.TraceLog(constIP + Ip, StatusPrinter)

            Try

                TotalContadorPB = 0
                TotalContadorColor = 0
                TotalLarge = 0
                TotalCopiasPB = 0
                TotalCopiasColor = 0
                TotalLargeCopiasPB = 0
                TotalHPFax = 0
                TotalScan = 0
                TotalGeral = 0
                TotalLargePB = 0
                TotalMono = 0
                TotalLargeColor = 0
                TotalSmall = 0

                Try

                    TotalGeral = CInt(packet.Pdu.VbList(6).Value.ToString)
                    _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82381431) + CStr(TotalGeral))

                Catch ex As Exception

                End Try

                Try

                    Dim responseLines As String() = Web_Request(constHTTP + Ip + constPathXML, Global.ResourceStrings.GetString(82316418)).Split(Chr(13))

                Catch ex As Exception

                End Try

                Dim certCallback As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                                                                              If policyErrors = SslPolicyErrors.None Then
                                                                                  Return True
                                                                              End If
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, Ip, StringComparison.OrdinalIgnoreCase)
                                                                          End Function

                webClient = New DeviceWebClient(certCallback)

                xmlContent = webClient.DownloadString(constHTTP + Ip + constPathXML)

                webClient.Dispose()

                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + HpXMLPath).Equals(False) Then

                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + HpXMLPath)

                End If

                XMLPath = My.Application.Info.DirectoryPath + (HpXMLPath + constBarraXML) + Ip + constXMLAspas + Format(System.DateTime.Now, "dd_MM_yyyy") + constTipoArquivoXML

                Try
                System.IO.File.WriteAllText(XMLPath, xmlContent.Replace(constCharXMLHTML, String.Empty).Replace(constHTMLXML, String.Empty)) ' Criando e Escrevendo no arquivo XML

                doc = New XmlDocument
                doc.XmlResolver = Nothing

                'Declarando o doc como um arquivo XML do Path XML
                doc.Load(XMLPath)

                'Lendo o Arquivo
                Try

                    TotalContadorPB = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82371279)).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalContadorColor = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82371252)).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalLarge = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82371216)).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalLargePB = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalCopiasPB = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371149)).SelectSingleNode(Global.ResourceStrings.GetString(82371279)).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalCopiasColor = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371149)).SelectSingleNode(Global.ResourceStrings.GetString(82371252)).InnerText)

                Catch ex As Exception

                End Try

                Try

                    TotalLargeCopiasPB = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371149)).SelectSingleNode(Global.ResourceStrings.GetString(82371216)).InnerText)

                Catch ex As Exception

                End Try

                Try
                    TotalHPFax = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371112)).SelectSingleNode(Global.ResourceStrings.GetString(82371095)).InnerText)
                Catch ex As Exception
                End Try

                Try
                    TotalScan = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371580)).SelectSingleNode(Global.ResourceStrings.GetString(82371279)).InnerText)
                Catch ex As Exception
                End Try

                Try
                    TotalMono = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82313409)).SelectSingleNode(Global.ResourceStrings.GetString(82371279)).InnerText.Replace("."c, ","c))
                Catch ex As Exception
                End Try

                Try
                    TotalSmall = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82313409)).SelectSingleNode(Global.ResourceStrings.GetString(82371216)).InnerText.Replace("."c, ","c))
                Catch ex As Exception
                End Try

                Try
                    TotalLargeColor = CInt(doc.SelectSingleNode(Global.ResourceStrings.GetString(82371314)).SelectSingleNode(Global.ResourceStrings.GetString(82371288)).SelectSingleNode(Global.ResourceStrings.GetString(82313409)).SelectSingleNode(Global.ResourceStrings.GetString(82371252)).InnerText.Replace("."c, ","c))
                Catch ex As Exception
                End Try

                If _deviceName.ToUpper().Equals(constHP) And TotalContadorPB < TotalLargePB Then

                    TotalContadorPB = TotalLargePB

                End If
                If _deviceName.ToUpper().Equals(constHPCA) And TotalContadorPB < TotalLargePB Then

                    TotalContadorPB = TotalLargePB

                End If

                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + MensagemVAZIO + CStr(TotalContadorPB))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + InkLevelBlack + CStr(TotalContadorColor))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + InkLevelCyan + CStr(TotalLarge))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82366122) + CStr(TotalMono))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82369394) + CStr(TotalLargeColor))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82314786) + CStr(TotalSmall))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82443833) + CStr(TotalLarge + TotalContadorColor))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82371168) + CStr(TotalLargePB))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82437526) + CStr(TotalCopiasPB))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82407848) + CStr(TotalCopiasColor))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82407824) + CStr(TotalLargeCopiasPB))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82437499) + CStr(TotalScan))
                _reportLines.Add(_deviceName + constDelimitadorPontoEVirgula + _deviceSerial + constDelimitadorPontoEVirgula + strUpTime + constDelimitadorPontoEVirgula + reportSerial + Global.ResourceStrings.GetString(82437485) + CStr(TotalHPFax))

                Finally
                    System.IO.File.Delete(XMLPath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(Ip, dataxml, serial_number, reportSerial, TotalContadorPB, TotalLarge)

                WriteXMLData(Ip, Community, SNMP_Version, TotalModelo, serial_number, reportSerial, strUpTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strUpTime, TotalModelo, serial_number, reportSerial,
                                        hexInfo, pageCountText, StatusPrinter, String.Empty, String.Empty, Ip,
                                        PrinterStatus, TimeoutSNMP, TotalDoorOpen)

            Catch ex As Exception

                _logger.TraceLog(Global.ResourceStrings.GetString(82314580) + Ip, "Normal Erro:" + ex.Message)

            End Try

            Try

                WriteXMLData(Ip, Community, SNMP_Version, TotalModelo, serial_number, reportSerial, strUpTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strUpTime, TotalModelo, serial_number, reportSerial,
                                        hexInfo, pageCountText, StatusPrinter, String.Empty, String.Empty, Ip,
                                        PrinterStatus, TimeoutSNMP, TotalDoorOpen)

            Catch ex As Exception

                _errorLog.Add(Global.ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, "yyyy/MM/dd HH:mm:ss") + Global.ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, "yyyy/MM/dd HH:mm:ss") + Global.ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(Global.ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException
            _logger.TraceLog(constIPErro + Ip, constErroComunicacao)
            _logger.TraceLog(constIPErro + Ip, ex.Message)
        End Try
#End Region
    End Sub

End Class
