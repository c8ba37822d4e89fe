Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports SnmpSharpNet
Imports System.Net


Partial Public Class GetData

#Region "Coleta de Contadores e Alertas SNMP"
    ' Variaveis Locais de Classe

    ' Objetos e variaveis de Classe

#End Region

#Region "Funcoes Locais SNMP"

    ''' <summary>
    ''' Sends a single SNMP Get for all the OIDs below and reads the answers by position: VbList
    ''' item n is the (n+1)th OID added, so reordering or inserting an Add shifts every later index.
    ''' Only SnmpException is caught at this level; a CInt or indexing failure on items 0 to 7, 11
    ''' or 12 goes to the caller.
    ''' </summary>
    Private Sub PollDevice93(ByVal printerIp As String, ByVal community As String, ByVal snmpVer As String, ByVal flag As Boolean)
        Try
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim description, currentDate, securityLevel, securityName As String
            Dim agentParams As AgentParameters
            Dim pageCount As Integer
            Dim interfaceName, collectType, selectedVersion, fallbackDescription As String
            Dim productInfo() As String
            Dim item9Value, serialDoc, toner As String
            Dim minToner As Integer
            Dim colorBlack As String

            Dim communityKey As New OctetString(community)
            agentParams = New AgentParameters(communityKey)
            ' Fixed label text passed to SaveInventoryReport, not page counts.
            Dim freePagesA As String = "Free PagesA"
            Dim freePagesB As String = "Free PagesB"
            currentDate = Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") ' Data
            ' Compact 14-digit form with no separators, passed to SaveSupplyLevel; currentDate above
            ' is the form used inside report and detail lines.
            Dim timeStamp As String = Format(System.DateTime.Now, "yyyyMMddHHmmss") ' Data e Hora
            ' Cleared even when the request later fails, so after an SnmpException both lists stay
            ' empty for this device.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Any value other than "1", "2" or "3" leaves agentParams.Version unchanged.
            selectedVersion = snmpVer.ToUpper.Trim
            Select Case selectedVersion
                Case "1"
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "2"
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "3"
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            ' Objeto que contem o IP da impressora
            Dim targetIp As New SnmpSharpNet.IpAddress(printerIp)

            ' Objeto que contem o Target
            Dim target As New UdpTarget(targetIp, 161, 2000, 1)

            'Cria Objeto Pack e adiciona as var binds
            requestPdu = New Pdu(PduType.Get)

            ' MIB Para Teste de Porta
            requestPdu.VbList.Add("1.3.6.1.2.1.2.2.1.2.1")

            ' PRT_MAX_TON
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")

            ' MIB Status da Impressora
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")

            ' PRT_PAGE_COUNT
            requestPdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")

            ' PRT_COVER_DESC
            requestPdu.VbList.Add("1.3.6.1.2.1.43.6.1.1.2.1.1")

            ' PRT_COVER_STATUS
            requestPdu.VbList.Add("1.3.6.1.2.1.43.6.1.1.3.1.1")

            ' PRT_CARTDRG_MODEL
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")

            ' PRT_TON_UNITS
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.7.1.1")

            ' PRT_MIN_TON
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")

            ' PRT_PROC_MEM
            requestPdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.1.1.3.0")

            ' PRT_INPUT_STATUS
            requestPdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.10.1.2")

            ' PRT_OUTPUT_STATUS
            requestPdu.VbList.Add("1.3.6.1.2.1.43.9.2.1.4.1.1")

            ' PRT_TON_INDEX
            requestPdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.1.1.7.1.2")

            ' Faz Requisição e grava objeto packet retornado
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Extrai Valores
            interfaceName = packet.VbList.Item(0).Value.ToString
            collectType = "SNMP"
            ' Used in place of item 4 when item 4 is blank or whitespace.
            fallbackDescription = packet.VbList.Item(1).Value.ToString
            Dim statusText As String = packet.VbList.Item(2).Value.ToString

            ' Extrai parametros de Segurança
            securityLevel = String.Empty
            ' Values not listed below leave securityLevel as an empty string for SaveInventoryReport.
            securityName = packet.VbList.Item(3).Value.ToString
            Select Case securityName
                Case "noAuthNoPriv"
                    securityLevel = "1"
                Case "authNoPriv"
                    securityLevel = "2"
                Case "authPriv"
                    securityLevel = "3"
                Case "1"
                    securityLevel = "4"
                Case "2"
                    securityLevel = "5"
            End Select

            description = packet.VbList.Item(4).Value.ToString
            Dim item5Value, hexValue6, hexValue7 As String
            Dim counter11, counter12 As Integer
            If description.Trim.Equals(String.Empty) Then
                description = fallbackDescription
            End If
            item5Value = packet.VbList.Item(5).Value.ToString
            ' Replace removes every "0x" in the text, not only a leading one, before HexToString.
            hexValue6 = HexToString(packet.VbList.Item(6).Value.ToString.Replace("0x", String.Empty))
            hexValue7 = HexToString(packet.VbList.Item(7).Value.ToString.Replace("0x", String.Empty))
            ' CInt throws on a non-numeric reply, and that exception is not an SnmpException.
            pageCount = CInt(packet.VbList.Item(3).Value.ToString)
            counter11 = CInt(packet.VbList.Item(11).Value.ToString)
            counter12 = CInt(packet.VbList.Item(12).Value.ToString)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & "Contador Total" & vbTab & CStr(pageCount))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & "Contador A" & vbTab & CStr(counter11))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & "Contador B" & vbTab & CStr(counter12))
            ' A failure here is logged and polling continues; only the two free-page report lines
            ' are skipped.
            Try

                'Extract Free Page Information
                productInfo = Web_Request("http://" & printerIp & "/web/guest/en/websys/webArch/getStatus.cgi", "HEWP_DeviceInit").Split(ControlChars.Cr)
                Dim freePagesCount As Integer = CInt(productInfo(10))
                Dim freePagesColor As Integer = CInt(productInfo(6))

                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & "Paginas Livres A" & vbTab & CStr(freePagesCount))
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & "Paginas Livres B" & vbTab & CStr(freePagesColor))
            Catch ex3 As Exception
                ' Each failure is logged as a block: blank line, step name, message, blank line,
                ' then GravaLogError.
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Coleta de Paginas Livres")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro : " + ex3.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try

            ' Busca Valores da class que comtem informações do Sistema
            Try
                ' Items 9 and 10 are read inside this Try, so a bad value here skips SaveSupplyLevel
                ' and the detail line but not alerts, events or XML.
                item9Value = packet.VbList.Item(9).Value.ToString
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                Dim emptyField As String = String.Empty
                toner = _dh.Toner
                minToner = CInt(packet.VbList.Item(10).Value.ToString)
                colorBlack = _dh.Color_Black

                ' Grava Saidas
                Call SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, interfaceName, collectType, description, toner, colorBlack, item9Value, pageCount, serialDoc, minToner)

                ' emptyField keeps an empty eighth column so later columns stay aligned.
                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & currentDate & vbTab & description & vbTab & CStr(pageCount) & vbTab & item9Value & vbTab & serialDoc & vbTab & emptyField & vbTab & toner & vbTab & CStr(minToner) & vbTab & colorBlack)
            Catch ex2 As Exception
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Coleta de Variaveis do Sistema")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro : " + ex2.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try


            ' Busca Alertas do Dispositivo
            Alertas = GetDeviceAlerts(printerIp, community, snmpVer)

            ' LOG - Alertas
            Eventos = _deviceEvents.GetDeviceAlerts(printerIp, community, snmpVer, description, _deviceName, _deviceSerial, pageCount)


            ' Gravação da Estrutura XML
            Try
                ' SaveInventoryReport runs only if WriteXMLData returns without throwing.
                WriteXMLData(printerIp, community, snmpVer, collectType, interfaceName, description, currentDate)
                ' Chamada do procedimento para gravação do arquivo walk
                Call SaveInventoryReport(_deviceName, _deviceSerial, currentDate, collectType, interfaceName, description, item5Value, statusText, securityLevel, hexValue6, hexValue7, printerIp, fallbackDescription, freePagesA, freePagesB)

            Catch ex1 As Exception
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Gravacao da Estrutura XML")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro : " + ex1.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(vbCrLf)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Coleta de Dados SNMP")
            ' The printer IP is logged only for SNMP failures.
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro : " & printerIp)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro : " + ex.Message)
            _errorLog.Add(vbCrLf)
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
