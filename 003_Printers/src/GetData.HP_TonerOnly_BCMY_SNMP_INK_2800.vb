Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Xml
Imports TorneRo.Resources.Library

Imports SnmpSharpNet

''' <summary>
''' Libreria de Impressoras Utilizada pelo TorneRo
''' </summary>
''' <remarks>Coleta de Dados</remarks>
Partial Public Class GetData

#Region " Private Fields "

#End Region

    Public Sub HP_TonerOnly_BCMY_SNMP_INK_2800(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        ' -------------------------------------------------------------------- '
        ' Declaração de Variaveis
        ' -------------------------------------------------------------------- '

        Dim ReciveStr As String = String.Empty
        Dim ColorStr As String = String.Empty
        Dim UnitStr As String = String.Empty
        Dim TypeStr As String = String.Empty
        Dim Level As Integer = 0
        Dim RedeType As String = String.Empty

        Dim DateCounter As String
        Dim ID As String = ""

        Dim Response As Object
        Dim Pdu As Pdu = Nothing

        Try

            ' -------------------------------------------------------------------- '
            ' Bloco de conexão SNMP
            ' -------------------------------------------------------------------- '

            Dim SnmpReqST As AgentParameters = New AgentParameters(New OctetString(Comunidade))

            DateCounter = Format(DateTime.Now, ("yyyy/MM/dd"))

            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    SnmpReqST.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet

                Case "V2"
                    SnmpReqST.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet

                Case "V3"
                    SnmpReqST.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet

            End Select

            Dim Sender As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(Endereco)
            Dim Target As UdpTarget = New UdpTarget(Sender, 161, 2000, 1)

            Pdu = New Pdu(PduType.Get)

            Pdu.VbList.Add(ResourceStrings.GetString(82442369))
            Pdu.VbList.Add(ResourceStrings.GetString(82373145))
            Pdu.VbList.Add(ResourceStrings.GetString(82372650))
            Pdu.VbList.Add(ResourceStrings.GetString(82442339))
            Pdu.VbList.Add(ResourceStrings.GetString(82442309))

            Pdu.VbList.Add(ResourceStrings.GetString(82442279))
            Pdu.VbList.Add(ResourceStrings.GetString(82373611))
            Pdu.VbList.Add(ResourceStrings.GetString(82372912))
            Pdu.VbList.Add(ResourceStrings.GetString(82442745))
            Pdu.VbList.Add(ResourceStrings.GetString(82442715))

            Pdu.VbList.Add(ResourceStrings.GetString(82437954))
            Pdu.VbList.Add(ResourceStrings.GetString(82373565))
            Pdu.VbList.Add(ResourceStrings.GetString(82373335))
            Pdu.VbList.Add(ResourceStrings.GetString(82437924))
            Pdu.VbList.Add(ResourceStrings.GetString(82437894))

            Pdu.VbList.Add(ResourceStrings.GetString(82442932))
            Pdu.VbList.Add(ResourceStrings.GetString(82373519))
            Pdu.VbList.Add(ResourceStrings.GetString(82373226))
            Pdu.VbList.Add(ResourceStrings.GetString(82442902))
            Pdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                Response = Target.Request(Pdu, SnmpReqST)
            Finally
                Target.Close()
            End Try

            ' -------------------------------------------------------------------- '
            ' Ink (Color Black)
            ' -------------------------------------------------------------------- '

            Try

                ReciveStr = Response.Pdu.VbList(0).Value.ToString
                TypeStr = String.Empty
                UnitStr = String.Empty
                RedeType = _dh.Ink_Cartridge
                ColorStr = _dh.Color_Black
                Level = CInt(Response.Pdu.VbList(4).Value.ToString)

                _detailLines.Add(Revenda & "|" & Cliente & "|" & DateCounter & "|" & DeviceSerial & "|" & MonoCounter & "|" & ReciveStr & "|" & UnitStr & "|" & TypeStr & "|" & RedeType & "|" & Level & "|" & ColorStr)
                SaveSupplyLevel(Revenda, Cliente, DateCounter, Modelo, ID, DeviceSerial, RedeType, ColorStr, ReciveStr, MonoCounter, UnitStr, Level)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & ReciveStr & ResourceStrings.GetString(82414465) & ColorStr)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

            End Try

            ' -------------------------------------------------------------------- '
            ' Ink (Color Cyan)
            ' -------------------------------------------------------------------- '

            Try

                ReciveStr = Response.Pdu.VbList(5).Value.ToString
                TypeStr = String.Empty
                UnitStr = String.Empty
                RedeType = _dh.Ink_Cartridge
                ColorStr = _dh.Color_Cyan
                Level = CInt(Response.Pdu.VbList(9).Value.ToString)

                _detailLines.Add(Revenda & "|" & Cliente & "|" & DateCounter & "|" & DeviceSerial & "|" & ColorCounter & "|" & ReciveStr & "|" & UnitStr & "|" & TypeStr & "|" & RedeType & "|" & Level & "|" & ColorStr)
                SaveSupplyLevel(Revenda, Cliente, DateCounter, Modelo, ID, DeviceSerial, RedeType, ColorStr, ReciveStr, ColorCounter, UnitStr, Level)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & ReciveStr & ResourceStrings.GetString(82414465) & ColorStr)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

            End Try

            ' -------------------------------------------------------------------- '
            ' Ink (Color Magenta)
            ' -------------------------------------------------------------------- '

            Try

                ReciveStr = Response.Pdu.VbList(10).Value.ToString
                TypeStr = String.Empty
                UnitStr = String.Empty
                RedeType = _dh.Ink_Cartridge
                ColorStr = _dh.Color_Magenta
                Level = CInt(Response.Pdu.VbList(14).Value.ToString)

                _detailLines.Add(Revenda & "|" & Cliente & "|" & DateCounter & "|" & DeviceSerial & "|" & ColorCounter & "|" & ReciveStr & "|" & UnitStr & "|" & TypeStr & "|" & RedeType & "|" & Level & "|" & ColorStr)
                SaveSupplyLevel(Revenda, Cliente, DateCounter, Modelo, ID, DeviceSerial, RedeType, ColorStr, ReciveStr, ColorCounter, UnitStr, Level)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & ReciveStr & ResourceStrings.GetString(82414465) & ColorStr)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

            End Try

            ' -------------------------------------------------------------------- '
            ' Ink (Color Yellow)
            ' -------------------------------------------------------------------- '

            Try

                ReciveStr = Response.Pdu.VbList(15).Value.ToString
                TypeStr = String.Empty
                UnitStr = String.Empty
                RedeType = _dh.Ink_Cartridge
                ColorStr = _dh.Color_Yellow
                Level = CInt(Response.Pdu.VbList(19).Value.ToString)

                _detailLines.Add(Revenda & "|" & Cliente & "|" & DateCounter & "|" & DeviceSerial & "|" & ColorCounter & "|" & ReciveStr & "|" & UnitStr & "|" & TypeStr & "|" & RedeType & "|" & Level & "|" & ColorStr)
                SaveSupplyLevel(Revenda, Cliente, DateCounter, Modelo, ID, DeviceSerial, RedeType, ColorStr, ReciveStr, ColorCounter, UnitStr, Level)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & ReciveStr & ResourceStrings.GetString(82414465) & ColorStr)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

            End Try

        Catch ex As Exception

            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, "Error (General Block)")
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

        End Try

    End Sub

    Public Sub HP_Ink_OfficeJet_MCYK_XML_BKP(ByVal Endereco As String, ByVal SplUpdate As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCount As Integer)

        Try

            'XML - Pagina da Impressora
            Dim XMLNames As String() = Web_Request("http://" & Endereco & "/DevMgmt/ConsumableConfigDyn.xml", "<consumableLabelCode>").Split(CChar(vbCrLf))
            Dim XMLLevels As String() = Web_Request("http://" & Endereco & "/DevMgmt/ConsumableConfigDyn.xml", "<percentFull>").Split(CChar(vbCrLf))
            Dim XMLMaxCapacty As String() = Web_Request("http://" & Endereco & "/DevMgmt/ConsumableConfigDyn.xml", "<maxCapacity>").Split(CChar(vbCrLf))

            Dim i As Integer
            Dim Data As String
            Dim ReciveAlert As String
            Dim Counter As Integer
            Dim RedeAlert As String
            Dim ColorAlert As String
            Dim UnitAlert As String = String.Empty

            RedeAlert = _dh.Ink_Cartridge
            Dim ID As String = ""

            For i = 1 To XMLNames.Count() - 1

                If XMLNames(i).ToString.ToUpper.Trim.Equals("BLACK") = True Then

                    Data = ResourceStrings.GetString(82374351) & XMLNames(i).Trim & ResourceStrings.GetString(82374325)

                    ReciveAlert = XMLMaxCapacty(i).Trim
                    Counter = CInt(XMLLevels(i).Trim)
                    ColorAlert = _dh.Color_Black

                    _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Data & "|" & ReciveAlert & "|" & UnitAlert & "|" & RedeAlert & "|" & Counter & "|" & ColorAlert)
                    SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, ID, DeviceSerial, RedeAlert, ColorAlert, Data, MonoCounter, ReciveAlert, Counter)

                End If

                If XMLNames(i).ToString.ToUpper.Trim.Equals("CYAN") = True Then

                    Data = ResourceStrings.GetString(82374351) & XMLNames(i).Trim & ResourceStrings.GetString(82374325)

                    ReciveAlert = XMLMaxCapacty(i).Trim
                    Counter = CInt(XMLLevels(i).Trim)
                    ColorAlert = _dh.Color_Cyan

                    _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Data & "|" & ReciveAlert & "|" & UnitAlert & "|" & RedeAlert & "|" & Counter & "|" & ColorAlert)
                    SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, ID, DeviceSerial, RedeAlert, ColorAlert, Data, ColorCount, ReciveAlert, Counter)

                End If

                If XMLNames(i).ToString.ToUpper.Trim.Equals("MAGENTA") = True Then

                    Data = ResourceStrings.GetString(82374351) & XMLNames(i).Trim & ResourceStrings.GetString(82374325)

                    ReciveAlert = XMLMaxCapacty(i).Trim
                    Counter = CInt(XMLLevels(i).Trim)
                    ColorAlert = _dh.Color_Magenta

                    _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Data & "|" & ReciveAlert & "|" & UnitAlert & "|" & RedeAlert & "|" & Counter & "|" & ColorAlert)
                    SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, ID, DeviceSerial, RedeAlert, ColorAlert, Data, ColorCount, ReciveAlert, Counter)

                End If

                If XMLNames(i).ToString.ToUpper.Trim.Equals("YELLOW") = True Then

                    Data = ResourceStrings.GetString(82374351) & XMLNames(i).Trim & ResourceStrings.GetString(82374325)

                    ReciveAlert = XMLMaxCapacty(i).Trim
                    Counter = CInt(XMLLevels(i).Trim)
                    ColorAlert = _dh.Color_Yellow

                    _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Data & "|" & ReciveAlert & "|" & UnitAlert & "|" & RedeAlert & "|" & Counter & "|" & ColorAlert)
                    SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, ID, DeviceSerial, RedeAlert, ColorAlert, Data, ColorCount, ReciveAlert, Counter)

                End If

            Next

        Catch ex As Exception

            _logger.TraceLog(ResourceStrings.GetString(82374293) & DeviceSerial, ResourceStrings.GetString(82374257) & ex.Message)

        End Try

    End Sub

    Public Sub HP_Ink_OfficeJet_MCYK_XML_2(ByVal Endereco As String, ByVal SplUpdate As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCount As Integer)

        Try

            Dim validation As RemoteCertificateValidationCallback =
                Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse
                    (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, Endereco, StringComparison.OrdinalIgnoreCase))

            Dim XMLDownload As WebClient = New DeviceWebClient(validation)
            Dim XMLClient As String = XMLDownload.DownloadString("http://" & Endereco & "/DevMgmt/ConsumableConfigDyn.xml")

            XMLDownload.Dispose()

            If Directory.Exists(My.Application.Info.DirectoryPath & "\xml").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\xml")
            End If

            Dim XMLDevicePage As String

            XMLDevicePage = My.Application.Info.DirectoryPath & "\xml\" & Endereco & "_" & Format(DateTime.Now, "yyyyMMdd") & ".xml"

            Try
            File.WriteAllText(XMLDevicePage, XMLClient.Replace("xmlns=""http://www.hp.com/schemas/imaging/con/ledm/consumableconfigdyn/2004/10/08""", String.Empty).Replace("ccdyn:", String.Empty))

            Dim XMLDoc As XmlDocument = New XmlDocument
            XMLDoc.XmlResolver = Nothing
            XMLDoc.Load(XMLDevicePage)
            Dim XMLNodes As XmlNodeList = XMLDoc.SelectNodes("ConsumableConfigDyn/consumable")

            Dim XMLNode As XmlNode
            Dim AlertLevel As String = String.Empty
            Dim Name As String = String.Empty
            Dim ColorAlert As String = String.Empty
            Dim UnitAlert As String = String.Empty
            Dim RedeAlert As String = _dh.Ink_Cartridge
            Dim Counter As Integer = 0
            Dim Name1 As String = String.Empty

            For Each XMLNode In XMLNodes

                AlertLevel = String.Empty
                Name1 = String.Empty

                ColorAlert = String.Empty
                UnitAlert = String.Empty
                Name = XMLNode.SelectSingleNode("consumableLabelCode").InnerText

                Select Case Name.ToUpper
                    Case "MAGENTA" 'magenta
                        Try
                            Name1 = "magenta"
                            AlertLevel = XMLNode.SelectSingleNode("percentFull").InnerText
                            ColorAlert = _dh.Color_Magenta
                            Try
                                Counter = CInt(XMLNode.SelectSingleNode("serverFullCapacity").InnerText.Replace("."c, ","c))
                            Catch ex As Exception
                                Counter = 0
                            End Try
                            _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Name1 & "|" & Counter & "|" & UnitAlert & "|" & RedeAlert & "|" & AlertLevel & "|" & ColorAlert)
                            SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, "", DeviceSerial, RedeAlert, ColorAlert, Name1, ColorCount, Counter, AlertLevel)
                        Catch ex As Exception

                        End Try
                    Case "CYAN" 'ciano
                        Try
                            Name1 = "ciano"
                            AlertLevel = XMLNode.SelectSingleNode("percentFull").InnerText
                            ColorAlert = _dh.Color_Cyan
                            Try
                                Counter = CInt(XMLNode.SelectSingleNode("serverFullCapacity").InnerText.Replace("."c, ","c))
                            Catch ex As Exception
                                Counter = 0
                            End Try
                            _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Name1 & "|" & Counter & "|" & UnitAlert & "|" & RedeAlert & "|" & AlertLevel & "|" & ColorAlert)
                            SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, "", DeviceSerial, RedeAlert, ColorAlert, Name1, ColorCount, Counter, AlertLevel)
                        Catch ex As Exception

                        End Try
                    Case "YELLOW" 'amarelo
                        Try
                            Name1 = "amarelo"
                            AlertLevel = XMLNode.SelectSingleNode("percentFull").InnerText
                            ColorAlert = _dh.Color_Yellow
                            Try
                                Counter = CInt(XMLNode.SelectSingleNode("serverFullCapacity").InnerText.Replace("."c, ","c))
                            Catch ex As Exception
                                Counter = 0
                            End Try
                            _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Name1 & "|" & Counter & "|" & UnitAlert & "|" & RedeAlert & "|" & AlertLevel & "|" & ColorAlert)
                            SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, "", DeviceSerial, RedeAlert, ColorAlert, Name1, ColorCount, Counter, AlertLevel)
                        Catch ex As Exception

                        End Try
                    Case "BLACK" 'preto
                        Try
                            Name1 = "preto"
                            AlertLevel = XMLNode.SelectSingleNode("percentFull").InnerText
                            ColorAlert = _dh.Color_Black
                            Try
                                Counter = CInt(XMLNode.SelectSingleNode("serverFullCapacity").InnerText.Replace("."c, ","c))
                            Catch ex As Exception
                                Counter = 0
                            End Try
                            _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & SplUpdate & "|" & DeviceSerial & "|" & MonoCounter & "|" & Name1 & "|" & Counter & "|" & UnitAlert & "|" & RedeAlert & "|" & AlertLevel & "|" & ColorAlert)
                            SaveSupplyLevel(_deviceName, _deviceSerial, SplUpdate, Modelo, "", DeviceSerial, RedeAlert, ColorAlert, Name1, MonoCounter, Counter, AlertLevel)
                        Catch ex As Exception

                        End Try
                End Select

            Next

            Finally
                File.Delete(XMLDevicePage)
            End Try

        Catch ex As Exception

            _logger.TraceLog(ResourceStrings.GetString(82374293) & DeviceSerial, ResourceStrings.GetString(82374257) & ex.Message)

        End Try

    End Sub

End Class
