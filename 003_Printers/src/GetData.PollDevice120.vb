Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice120(ByVal IP As String, ByVal comunidade As String, ByVal versao As String, ByVal GetEventos As Boolean)

        Try
            ' SNMP community name
            Dim community As New OctetString(comunidade)

            ' Define agent parameters class
            Dim param As New AgentParameters(community)

            Dim VersionPadrãoImpresora As String = "Version1"
            Dim Descrição As String = ""
            Dim data As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm")
            Dim pagColoradf As Integer
            Dim result As Object

            _reportLines.Clear()

            Select Case versao.ToUpper().Trim()
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(IP)

            ' Construct target
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.3.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.1.1.0")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")  'Status
            requestPdu.VbList.Add("1.3.6.1.2.1.1.3.0")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.4")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.3")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.4")
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.4")

            ' Make SNMP request
            Try
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            Dim todasasinf As String = result.Pdu.VbList(0).Value.ToString()

            Dim osinf As String() = todasasinf.Split(New Char() {" "c})

            Dim descr As String = result.Pdu.VbList(1).Value.ToString()
            Dim Status As String = result.Pdu.VbList(2).Value.ToString()
            Dim StatusValue As String = String.Empty
            Dim statusEvent As String = result.Pdu.VbList(3).Value.ToString()

            Select Case statusEvent
                Case "unknown"
                    StatusValue = "Não Informado"

                Case "running"
                    StatusValue = "Rodando"

                Case "warning"
                    StatusValue = "Alerta"

                Case "testing"
                    StatusValue = "Testando"

                Case "down"
                    StatusValue = "Desligada"
            End Select

            Dim modelo As String = result.Pdu.VbList(6).Value.ToString()
            Dim valorPreto As String = result.Pdu.VbList(7).Value.ToString()
            Dim valorCyan As String = HexToString(result.Pdu.VbList(5).Value.ToString().Replace("(OBJECT", String.Empty).Replace("INTEGER", String.Empty).Replace("(STRING)", String.Empty))
            Dim tempoLigada As String = HexToString(result.Pdu.VbList(4).Value.ToString().Replace("(OBJECT", String.Empty).Replace("INTEGER", String.Empty).Replace("(STRING)", String.Empty))
            Dim Total As Integer = CInt(result.Pdu.VbList(8).Value.ToString())

            Dim TotalBlackPagesLot As Integer = 0
            Dim TotalColorPagesLot As Integer = 0
            Dim PagesDuplex As Integer = 0

            Try
                Dim pagBWadf As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & pagBWadf)

                pagColoradf = CInt(result.Pdu.VbList(10).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & pagColoradf)

                Dim contador11 As Integer = CInt(result.Pdu.VbList(11).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82407848) & contador11)

                Dim contador12 As Integer = CInt(result.Pdu.VbList(12).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82407824) & contador12)

                Dim diferencaBW As Integer = pagBWadf - contador11
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82407803) & diferencaBW)

                Dim diferencaColor As Integer = pagColoradf - contador12
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82407778) & diferencaColor)

                Dim somaContadores As Integer = CInt(result.Pdu.VbList(13).Value.ToString()) + CInt(result.Pdu.VbList(14).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437485) & somaContadores)

                Dim contador15 As Integer = CInt(result.Pdu.VbList(15).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82365579) & contador15)

                Dim contador16 As Integer = CInt(result.Pdu.VbList(16).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82365624) & contador16)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - ")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & IP)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                Dim Resposta As String
                Using wc As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, IP))
                    Resposta = wc.DownloadString("https://" & IP & "/xerox/clienteXerox/syspage")
                End Using

                If Directory.Exists(My.Application.Info.DirectoryPath & "\crm").Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\crm")
                End If

                Dim caminhoxml As String = My.Application.Info.DirectoryPath & "\crm\" & IP & "_" & Format(DateTime.Now, "ddMMyyyy") & ".xml"
                Try
                File.WriteAllText(caminhoxml, Resposta.Replace("-8", String.Empty).Replace("ISO859-1", "UTF-8"))
                Dim myXmlDocument As New XmlDocument()
                myXmlDocument.XmlResolver = Nothing
                myXmlDocument.Load(caminhoxml)

                Dim tsl As String() = myXmlDocument.SelectSingleNode("clienteXerox").SelectSingleNode("genericos").SelectSingleNode("totalscl").SelectSingleNode("tsl").InnerText.Split(New Char() {"."c})
                Dim tse As String() = myXmlDocument.SelectSingleNode("clienteXerox").SelectSingleNode("genericos").SelectSingleNode("totalscl").SelectSingleNode("tse").InnerText.Split(New Char() {"."c})
                Dim tscc As String() = myXmlDocument.SelectSingleNode("clienteXerox").SelectSingleNode("genericos").SelectSingleNode("totalscl").SelectSingleNode("tscc").InnerText.Split(New Char() {"."c})

                Dim TPLote As Integer = CInt(myXmlDocument.SelectSingleNode("clienteXerox").SelectSingleNode("tops").ChildNodes(0).InnerText)

                TotalBlackPagesLot = CInt(tsl(0))
                TotalColorPagesLot = CInt(tse(0))
                PagesDuplex = CInt(tscc(0))

                If _deviceName.ToUpper().Equals("HP COLOR LASERJET MFP M776") And Total < TPLote Then
                    Total = TPLote
                End If

                If _deviceName.ToUpper().Equals("HP LASERJET 700 MFP M725F") And Total < TPLote Then
                    Total = TPLote
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & "sclc - " & TotalBlackPagesLot)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & "tse - " & TotalColorPagesLot)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & "ccd - " & PagesDuplex)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & "tps - " & TPLote)
                Finally
                    File.Delete(caminhoxml)
                End Try

            Catch ex As Exception
            End Try

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & "TC - " & Total)
            HP_TonerOnly_BCMY_SNMP_INK_2800(IP, comunidade, versao, _deviceName, _deviceSerial, todasasinf, modelo, Total, pagColoradf)
            Alertas = GetDeviceAlerts(IP, comunidade, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, comunidade, versao, modelo, _deviceName, _deviceSerial, Total)

            Try
                WriteXMLData(IP, comunidade, versao, osinf(0), todasasinf, modelo, data)
                SaveInventoryReport(_deviceName, _deviceSerial, data, osinf(0), todasasinf, modelo, valorPreto, Status, StatusValue, tempoLigada, valorCyan, IP, descr, VersionPadrãoImpresora, Descrição)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - cw")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - Timeout")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & IP)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " - " & e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    Private Shared Function AcceptDeviceCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        If sslPolicyErrors = SslPolicyErrors.None Then
            Return True
        End If
        ' Printers addressed by IP present self-signed certificates
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Dim address As System.Net.IPAddress = Nothing
        Return request IsNot Nothing AndAlso System.Net.IPAddress.TryParse(request.RequestUri.Host, address)
    End Function

End Class
