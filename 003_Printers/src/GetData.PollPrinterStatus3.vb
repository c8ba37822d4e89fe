Imports System.Data.SqlClient
Imports System.Management
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Net

Imports TorneRo.Resources
Imports System.Xml
Imports System.Security.AccessControl
Imports SnmpSharpNet
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Partial Public Class GetData


    Private Sub PollPrinterStatus3(ByVal strIP As String, ByVal strComm As String, ByVal DescVersao As String, ByVal TestConnectivity As Boolean)

        Try

            ' Ip Address and community name
            Dim community As OctetString = New OctetString(strComm)

            ' Add parameters to v1/v2c agent
            Dim param As AgentParameters = New AgentParameters(community)

            Dim DateTimeSagaExecution As String = ResourceStrings.GetString(82439336)
            Dim DateTimeMySql As String = ResourceStrings.GetString(82437233)

            'Pdu
            Dim pkt As Object
            Dim valor1 As String
            Dim Monitoramento As String
            Dim Code As String
            Dim FinalCount As Integer
            Dim _Count() As String
            Dim Trei As String
            Dim Quatro As String
            Dim Cinco As String
            Dim Sete As String
            Dim EBPreto As Integer

            Dim Data_Monitoramento_Formatado As String
            Dim Data_Gravacao As String

            Data_Monitoramento_Formatado = Format(DateTime.Now, "dd/MM/yyyy HH:mm")
            Data_Gravacao = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            _reportLines.Clear()

            Select Case DescVersao.ToUpper.Trim

                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet
                Case "V2C"
                    param.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet
                Case Else
                    'Do nothing
            End Select

            ' Target IP 
            Dim ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(strIP)

            ' Create target
            Dim target As UdpTarget = New UdpTarget(ip, 161, 2000, 1)

            ' Create a request packet
            Dim request As Pdu = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82406235))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439832))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439731))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))

            ' Make SNMP request
            Try
                pkt = target.Request(request, param)
            Finally
                target.Close()
            End Try

            Code = ""
            Monitoramento = pkt.Pdu.VbList(0).Value.ToString
            Dim dot2DeviceStatus As String = pkt.Pdu.VbList(2).Value.ToString
            Dim DeviceDescription As String = pkt.Pdu.VbList(4).Value.ToString
            Dim SystemDescription As String = pkt.Pdu.VbList(3).Value.ToString
            valor1 = pkt.Pdu.VbList(1).Value.ToString
            FinalCount = pkt.Pdu.VbList(5).Value.ToString
            Trei = HexToString(pkt.Pdu.VbList(15).Value.ToString.Replace(" ", String.Empty).Replace(":", String.Empty).Replace("-", String.Empty))
            Quatro = HexToString(pkt.Pdu.VbList(16).Value.ToString.Replace(" ", String.Empty).Replace(":", String.Empty).Replace("-", String.Empty))
            Cinco = String.Empty
            Sete = pkt.Pdu.VbList(17).Value.ToString

            Select Case Sete
                Case "TRAINING"
                    Cinco = "Treinamento"
                Case "WARMING"
                    Cinco = "Aquecendo..."
                Case "JAMMED"
                    Cinco = "Papel emperrado"
                Case "TESTING"
                    Cinco = "Testando..."
                Case "DOWN"
                    Cinco = "Desligado"
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82436922) & FinalCount)

            Try
                Dim printerHost As String = strIP

                Dim wc As New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).Address.Host, printerHost, StringComparison.OrdinalIgnoreCase)))
                Dim r As String = wc.DownloadString("http://" + strIP + "/hp/device/DeviceStatus.xml")
                _Count = r.Split(vbCrLf)
                For i As Integer = 0 To _Count.Count() - 1
                    _logger.TraceLog(valor1, "Contator completo Linha: " & i & " => " & _Count(i))
                Next
                Dim _re As Regex = New Regex("[^0-9]") 'Regex para eliminar dos caracteres que não sejam d que 0 até 9
                Dim VBP, VBEP, VBTB As Integer

                VBP = _re.Replace(_Count(115), String.Empty)    'Pretas
                VBEP = _re.Replace(_Count(109), String.Empty)   'Coloridas
                EBPreto = 0
                Try
                    EBPreto = _re.Replace(_Count(205), String.Empty)  'Ecológicas
                Catch
                    EBPreto = 0
                End Try
                VBTB = CInt(_re.Replace(_Count(222), String.Empty)) + CInt(_re.Replace(_Count(235), String.Empty)) 'Preto e Branco

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82406149) & VBEP)       'Color_Prints
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82406646) & VBP)        'Black_Prints
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82406618) & VBTB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82406604) & EBPreto)    'EBPreto

            Catch failWeb As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82406582))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & strIP)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & failWeb.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Dim values() As String
            Dim toner0 As String
            Dim toner1 As String

            Dim Trese As Integer

            Dim HP_fuser As String
            Dim Tredois As Integer

            Try
                values = pkt.Pdu.VbList(6).Value.ToString.Replace(":", ResourceStrings.GetString(82403324)).Split("@")
                toner0 = values(0).Trim
                toner1 = If(values.Length > 1, values(1).Trim, String.Empty)

                Dim MaximumCapacity As Integer = pkt.Pdu.VbList(7).Value.ToString 'prtMarkerSuppliesMaxCapacity
                Dim LevelCapacity As Integer = pkt.Pdu.VbList(8).Value.ToString 'prtMarkerSuppliesLevel

                Dim HPTonerPreto0Porcento As String = String.Empty

                Try
                    values = pkt.Pdu.VbList(6).Value.ToString.Replace(":", ResourceStrings.GetString(82403324)).Split("@")
                    toner0 = values(0).Trim
                    toner1 = values(1).Trim
                Catch
                    toner0 = pkt.Pdu.VbList(6).Value.ToString  'prtMarkerSuppliesDescription
                    toner1 = "No Description"
                End Try

                Try
                    Trese = LevelCapacity / MaximumCapacity * 100
                Catch
                    Trese = 0
                End Try

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82438990) & FinalCount & ResourceStrings.GetString(82438990) & toner0 & ResourceStrings.GetString(82438990) & toner1 & ResourceStrings.GetString(82438990) & HPTonerPreto0Porcento & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & Trese & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Gravacao, Monitoramento, Code, valor1, _dh.Toner, _dh.Color_Black, toner0, FinalCount, toner1, Trese)

                HP_fuser = "FUSOR"
                Tredois = pkt.Pdu.VbList(10).Value.ToString
                Dim Fuser_1 As Integer = pkt.Pdu.VbList(11).Value.ToString

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Monitoramento_Formatado & ResourceStrings.GetString(82438990) & valor1 & ResourceStrings.GetString(82438990) & FinalCount & ResourceStrings.GetString(82438990) & HP_fuser & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & CInt(Fuser_1 / Tredois * 100) & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Gravacao, Monitoramento, Code, valor1, _dh.Fuser, _dh.Color_Na, HP_fuser, FinalCount, String.Empty, CInt(Fuser_1 / Tredois * 100))

            Catch failToner As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " Toner Erro")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & Monitoramento & ") -> " & strIP)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & failToner.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(strIP, strComm, DescVersao)

            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strComm, DescVersao, valor1, _deviceName, _deviceSerial, FinalCount)

            Try
                WriteXMLData(strIP, strComm, DescVersao, Code, Monitoramento, valor1, Data_Monitoramento_Formatado)
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Monitoramento_Formatado, Code, Monitoramento, valor1, dot2DeviceStatus, DeviceDescription, Cinco, Quatro, Trei, strIP, SystemDescription, DateTimeSagaExecution, DateTimeMySql)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " Erro ao gravar informações")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & strIP)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch sex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82406582))
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & strIP)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & sex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
