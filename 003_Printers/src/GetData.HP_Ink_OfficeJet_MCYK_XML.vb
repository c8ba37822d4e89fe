Imports System.IO
Imports System.Net
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    Public Sub HP_Ink_OfficeJet_MCYK_XML(ByVal Endereco As String, SplUpdate As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCount As Integer)
        Try

            Dim wClient As New Net.WebClient()
            Dim XmlContent As String = wClient.DownloadString("http://" & Endereco & "/hp/device/DeviceStatus.xml")
            wClient.Dispose()

            If Directory.Exists(My.Application.Info.DirectoryPath & "\XmlDeviceStatus").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\XmlDeviceStatus")
            End If

            Dim NOMEArquivo As String
            NOMEArquivo = My.Application.Info.DirectoryPath & "\XmlDeviceStatus\DeviceStatus_" & Endereco & "_" & Format(Date.Now, "yyyy_MM_dd") & ".xml"
            File.WriteAllText(NOMEArquivo, XmlContent.Replace("<BR>", String.Empty).Replace("<br>", String.Empty))

            Dim ListaInkCartridge As XmlNodeList
            Dim NomeCartridge_Label As String
            Dim ModeloCartridge_ProductCode As String
            Dim CorCartridge As String

            Dim Numero_Tonner As String
            Dim Descricao_Tipo_tonner As String
            Dim NivelMagenta As Integer

            Try
            Dim Query As New XmlDocument()
            Query.Load(NOMEArquivo)

            ListaInkCartridge = Query.SelectNodes("InkCartridges/Cartridge")
            For Each XmlNode_InkCartridge As XmlNode In ListaInkCartridge
                Numero_Tonner = String.Empty
                ModeloCartridge_ProductCode = String.Empty
                NomeCartridge_Label = String.Empty
                CorCartridge = String.Empty

                Descricao_Tipo_tonner = _dh.Ink_Cartridge
                NivelMagenta = 0

                CorCartridge = XmlNode_InkCartridge.SelectSingleNode("Color").InnerText
                Select Case CorCartridge.ToUpper
                    Case "MAGENTA"
                        Try
                            Numero_Tonner = "HP966"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Magenta
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "CYAN"
                        Try
                            Numero_Tonner = "HP966"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Cyan
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "YELLOW"
                        Try
                            Numero_Tonner = "HP966"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Yellow
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "BLACK"
                        Try
                            Numero_Tonner = "HP970/T950"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Black
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, MonoCounter, ModeloCartridge_ProductCode, NivelMagenta)
                        Catch
                        End Try
                End Select

            Next
            Finally
                File.Delete(NOMEArquivo)
            End Try

        Catch ex As Exception
            _logger.TraceLog("[HP_Ink_OfficeJet_MCYK_XML] " & DeviceSerial, "Exception: " & ex.Message)
        End Try
    End Sub

    Public Sub HP_Toner_LaserJet_XML(ByVal Endereco As String, SplUpdate As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCount As Integer)
        Try

            Dim wClient As New Net.WebClient()
            Dim XmlContent As String = wClient.DownloadString("http://" & Endereco & "/hp/device/DeviceStatus.xml")
            wClient.Dispose()

            If Directory.Exists(My.Application.Info.DirectoryPath & "\XmlDeviceStatus").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\XmlDeviceStatus")
            End If

            Dim NOMEArquivo As String
            NOMEArquivo = My.Application.Info.DirectoryPath & "\XmlDeviceStatus\DeviceStatus_" & Endereco & "_" & Format(Date.Now, "yyyy_MM_dd") & ".xml"
            File.WriteAllText(NOMEArquivo, XmlContent.Replace("<BR>", String.Empty).Replace("<br>", String.Empty))

            Dim ListaInkCartridge As XmlNodeList
            Dim NomeCartridge_Label As String
            Dim ModeloCartridge_ProductCode As String
            Dim CorCartridge As String

            Dim Numero_Tonner As String
            Dim Descricao_Tipo_tonner As String
            Dim NivelMagenta As Integer

            Try
            Dim Query As New XmlDocument()
            Query.Load(NOMEArquivo)

            ListaInkCartridge = Query.SelectNodes("InkCartridges/Cartridge")
            For Each XmlNode_InkCartridge As XmlNode In ListaInkCartridge
                Numero_Tonner = String.Empty
                ModeloCartridge_ProductCode = String.Empty
                NomeCartridge_Label = String.Empty
                CorCartridge = String.Empty

                Descricao_Tipo_tonner = _dh.Toner
                NivelMagenta = 0

                CorCartridge = XmlNode_InkCartridge.SelectSingleNode("Color").InnerText
                Select Case CorCartridge.ToUpper
                    Case "MAGENTA"
                        Try
                            Numero_Tonner = "HP783"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Magenta
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "CYAN"
                        Try
                            Numero_Tonner = "HP783"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Cyan
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "YELLOW"
                        Try
                            Numero_Tonner = "HP783"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Yellow
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, ColorCount, ModeloCartridge_ProductCode, NivelMagenta)

                        Catch
                        End Try
                    Case "BLACK"
                        Try
                            Numero_Tonner = "HP655"
                            ModeloCartridge_ProductCode = XmlNode_InkCartridge.SelectSingleNode("ProductCode").InnerText
                            CorCartridge = _dh.Color_Black
                            Try
                                NivelMagenta = CInt((XmlNode_InkCartridge.SelectSingleNode("Level").InnerText))
                            Catch
                                NivelMagenta = 0
                            End Try
                            _detailLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & SplUpdate & "','" & DeviceSerial & "','" & MonoCounter & "','" & Numero_Tonner & "','" & ModeloCartridge_ProductCode & "','" & NomeCartridge_Label & "','" & Descricao_Tipo_tonner & "','" & NivelMagenta & "','" & CorCartridge)
                            Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, SplUpdate, Modelo, "NORMAL", DeviceSerial, Descricao_Tipo_tonner, CorCartridge, Numero_Tonner, MonoCounter, ModeloCartridge_ProductCode, NivelMagenta)
                        Catch
                        End Try
                End Select

            Next
            Finally
                File.Delete(NOMEArquivo)
            End Try

        Catch ex As Exception
            _logger.TraceLog("[HP_Toner_LaserJet_XML] " & DeviceSerial, "Exception: " & ex.Message)
        End Try
    End Sub

    Private Sub QueryPrinterSnmp2(Dispositivo As String, PublicComunit As String, VersaoSNMP As String, Completo As Boolean)

        Try

            Dim privPhrase As New OctetString(PublicComunit)
            Dim aparam As New AgentParameters(privPhrase)

            Dim Aux_OID_SerialNumber As String = "1.3.6.1.4.1.2699.1.2.1.2.1.1.16.30"
            Dim Aux_OID_MacAddress As String = "1.3.6.1.4.1.2699.1.2.1.2.1.1.16.26"

            Dim Data_Atual As String
            Data_Atual = Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff")
            _reportLines.Clear()
            Select Case VersaoSNMP.ToUpper().Trim()
                Case "VERSAO1"
                    aparam.Version = SnmpVersion.Ver1
                    Dim msg As New SnmpV1Packet()
                    Exit Select
                Case "VERSAO2"
                    aparam.Version = SnmpVersion.Ver2
                    Dim msg As New SnmpV2Packet()
                    Exit Select
                Case "VERSAO3"
                    aparam.Version = SnmpVersion.Ver3
                    Dim msg As New SnmpV3Packet()
                    Exit Select
            End Select

            'Target Host
            Dim Ip = New SnmpSharpNet.IpAddress(Dispositivo)
            Dim peer As New UdpTarget(Ip, 161, 2000, 1)
            Dim pdu1 As New Pdu(PduType.Get)

            Try
                peer.Request(pdu1, aparam)
            Finally
                peer.Close()
            End Try

            Dim StatusImpressora As String = String.Empty
            Dim SerNumb As String
            SerNumb = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, OIDs.BLR_Printer_Serial)
            Select Case SerNumb
                Case "ERROR"
                    StatusImpressora = "Erro"
                Case "NO_SUCH_OID"
                    StatusImpressora = "Sem OID"
                Case "NO_SUCH_INSTANCE"
                    StatusImpressora = "Sem instancia"
                Case "EMPTY"
                    StatusImpressora = "Vazio"
                Case "TIMEOUT"
                    StatusImpressora = "Sem resposta"
            End Select

            Dim Ciclo As String = "NORMAL"
            Dim Modelo As String = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, "OID_MODELO")
            Dim NumeroSerie As String = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, "OID_NUMERO_SERIE")
            Dim DescricaoDispositivo As String = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, "OID_DESCRICAO")
            Dim LocalDispositivo As String = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, "OID_LOCAL")
            Dim SituacaoDispositivo As String = QueryValueText(Dispositivo, PublicComunit, VersaoSNMP, "OID_SITUACAO")
            Dim Contador As Integer = QueryValueInt(Dispositivo, PublicComunit, VersaoSNMP, "OID_CONTADOR")

            _reportLines.Add(Me._deviceName & "','" & Me._deviceSerial & "','" & Data_Atual & "','" & NumeroSerie & "','Fim" & Contador)

            HP_TonerOnly_Black_SNMP(Dispositivo, PublicComunit, VersaoSNMP, Me._deviceName, Me._deviceSerial, Modelo, NumeroSerie, Contador, 0)

            Try
                WriteXMLData(Dispositivo, PublicComunit, VersaoSNMP, Ciclo, Modelo, NumeroSerie, Data_Atual)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Data_Atual, Ciclo, Modelo, NumeroSerie, DescricaoDispositivo, SituacaoDispositivo, StatusImpressora, String.Empty, String.Empty, Dispositivo, LocalDispositivo, Aux_OID_SerialNumber, Aux_OID_MacAddress)
            Catch ex As Exception
                _errorLog.Add("------------------------------------------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff") & " - Exception")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff") & " - " & ex.Message)
                _errorLog.Add("------------------------------------------------------------")
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add("------------------------------------------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff") & " - SNMP_SNMPEXCEPTION")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff") & " - " & Dispositivo)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss:fff") & " - " & ex.Message)
            _errorLog.Add("------------------------------------------------------------")
            GravaLogError()
        End Try

    End Sub

End Class
