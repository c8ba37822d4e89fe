Imports SnmpSharpNet
Imports System.Net.NetworkInformation
Imports System.Xml
Imports System.Management
Imports System.Text
Imports System.Math
Imports System.Net
Imports System.Net.Security

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Functions"

    Private Sub PollDeviceByVersion(ByVal ipaddress As String, ByVal community As String, ByVal senha As String, ByVal dobrasimples As Boolean)
        Try
            'Variaveis
            Dim serialNumber As String
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim dateText As String
            Dim supplySerial As String
            Dim supplyInfo As String
            Dim supplyColor As String
            Dim totalPages As Integer
            Dim deviceCode As String
            Dim deviceType As String
            Dim statusText As String
            Dim statusCode As String
            Dim timeText As String
            Dim oneSidePages As Integer
            Dim cartridgeType As String
            Dim scanLines() As String
            Dim versionText As String

            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim batchParam1 As String = ResourceStrings.GetString(82443000)
            Dim batchParam2 As String = ResourceStrings.GetString(82437233)

            'Formata Dados Data e Hora
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeText = Format(Date.Now, "HH:mm:ss")

            'Limpa Variaveis de Retorno
            _reportLines.Clear()
            _detailLines.Clear()

            versionText = senha.ToUpper.Trim
            Select Case versionText
                Case "SNMPV1"
                    agentParams.Version = SnmpVersion.Ver1
                    Dim v1Packet As SnmpV1Packet = New SnmpV1Packet

                Case "SNMPV2"
                    agentParams.Version = SnmpVersion.Ver2
                    Dim v2Packet As SnmpV2Packet = New SnmpV2Packet

                Case "SNMPV3"
                    agentParams.Version = SnmpVersion.Ver3
                    Dim v3Packet As SnmpV3Packet = New SnmpV3Packet

            End Select

            Dim target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipaddress)
            Dim udp As UdpTarget = New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            Try
                udp.Request(requestPdu, agentParams)
            Finally
                udp.Close()
            End Try

            deviceCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.3.1")
            deviceType = "Printer" 'Tipo do Dispositivo
            Dim location As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.1.6.0") 'Nome Localizacao
            Dim modelName As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.47.1.1.1.1.12") 'Nome Comercializacao
            statusText = String.Empty
            statusCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.25.3.5.1.1") 'Status Impressora
            Select Case statusCode
                Case "3"
                    statusText = "Sleeping."
                Case "4"
                    statusText = "Warming up."
                Case "5"
                    statusText = "Printing."
                Case "6"
                    statusText = "IO active."
                Case "7"
                    statusText = "Unable to print due to paper."
            End Select
            serialNumber = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.17.1")
            Dim firmware As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.47.1.1.1.1.10") 'Nome Firmware
            Dim supply1 As String = HexToString(QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.1").Replace("0x", String.Empty)) 'Nome Suprimento 1
            Dim supply2 As String = HexToString(QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.2").Replace("0x", String.Empty)) 'Nome Suprimento 2
            totalPages = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.25.3.5.1.2.1")
            Dim doubleSidedPages As Integer = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.6.1.1.3.1.1")
            oneSidePages = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.6.1.1.3.1.2")

            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages Printed|" + CStr(totalPages))
            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages Double Sided|" + CStr(doubleSidedPages))
            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages One Side|" + CStr(oneSidePages))

            'Coleta Nivel Suprimentos
            Try
                supplyName = String.Empty
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyInfo = String.Empty
                cartridgeType = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty
                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.1").Replace("|", String.Empty)
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.1") 'Valor Atual
                supplyColor = _dh.Color_Black
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)

                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalPages, supplySerial, supplyLevel)

                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.2").Replace("|", String.Empty)
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.2") 'Valor Atual
                supplyColor = _dh.Color_Cyan
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)

                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, oneSidePages, supplySerial, supplyLevel)

                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.3").Replace("|", String.Empty)
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.3") 'Valor Atual
                supplyColor = _dh.Color_Magenta
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)

                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, oneSidePages, supplySerial, supplyLevel)

                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.4").Replace("|", String.Empty)
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.4") 'Valor Atual
                supplyColor = _dh.Color_Yellow
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)

                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, oneSidePages, supplySerial, supplyLevel)

            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Getting Supplies for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try

            'Coleta Total de Digitalizacao
            Try
                scanLines = Web_Request("http://" + ipaddress + "/wcd/asset_info.xml", String.Empty).ToString.Split(Chr(13))
                Dim pages2 As Integer = CInt(scanLines(scanLines.Count - 2).Trim)
                Dim pages3 As Integer = CInt(scanLines(scanLines.Count - 1).Trim)
                Dim pagex As Integer = pages3 + pages2
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages Scanned|" + CStr(pagex))
            Catch ex As Exception
                'Adiciona Log
                _logger.TraceLog(ipaddress, "Error in changing xml values. Message: " + ex.Message)
            End Try

            'Coleta Eventos de Alerta
            Alertas = GetDeviceAlerts(ipaddress, community, senha)

            'Coleta Eventos de Alerta
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, senha, serialNumber, _deviceName, _deviceSerial, totalPages)

            'Grava XML
            Try
                WriteXMLData(ipaddress, community, senha, deviceType, deviceCode, serialNumber, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceType, deviceCode, serialNumber, firmware, modelName, statusText, supply1, supply2, ipaddress, location, batchParam1, batchParam2)
            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Adding Values Xml Phase One for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try
        Catch ex As SnmpException
            'Adiciona Log
            _errorLog.Add("===============================================================")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Received Response from ")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
            _errorLog.Add("===============================================================")

            'Grava Log Erro
            GravaLogError()
        End Try
    End Sub

    Private Sub PollDeviceWebPage(ByVal ipaddress As String, ByVal community As String, ByVal senha As String, ByVal dobrasimples As Boolean)
        Try
            'Variaveis
            Dim pageText As String
            Dim serialNumber As String
            Dim index As Integer
            Dim dateText As String
            Dim statusText As String
            Dim statusCode As String
            Dim totalPages As Integer
            Dim parts() As String
            Dim deviceCode As String
            Dim deviceType As String
            Dim scanTotal As Integer
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim client As WebClient
            Dim supplySerial As String
            Dim supplyInfo As String
            Dim supplyColor As String

            Dim batchParam1 As String = ResourceStrings.GetString(82439336)
            Dim batchParam2 As String = ResourceStrings.GetString(82437233)

            'Formata Dados Data e Hora
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim timeText As String = Format(Date.Now, "HH:mm:ss")

            'Limpa Variaveis de Retorno
            _reportLines.Clear()
            _detailLines.Clear()

            deviceCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.3.1")
            deviceType = "Printer" 'Tipo do Dispositivo
            Dim location As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.1.6.0") 'Nome Localizacao
            Dim modelName As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.47.1.1.1.1.12") 'Nome Comercializacao
            statusText = String.Empty
            statusCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.25.3.5.1.1") 'Status Impressora
            Select Case statusCode
                Case "3"
                    statusText = "Sleeping."
                Case "4"
                    statusText = "Warming up."
                Case "5"
                    statusText = "Printing."
                Case "6"
                    statusText = "IO active."
                Case "7"
                    statusText = "Unable to print due to paper."
            End Select
            serialNumber = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.17.1")
            Dim firmware As String = QueryValueText(ipaddress, community, senha, ResourceStrings.GetString(82331496)) 'Nome Firmware
            Dim supply1 As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.1") 'Nome Suprimento 1
            Dim supply2 As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.2") 'Nome Suprimento 2
            totalPages = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.6.1.1.3.1.1")
            Dim secondCounter As Integer = QueryValueInt(ipaddress, community, senha, ResourceStrings.GetString(82337674))

            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages Printed|" + CStr(totalPages))
            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + ResourceStrings.GetString(82437526) + CStr(secondCounter))

            'Coleta Total de Digitalizacao
            Try
                client = New DeviceWebClient(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).Address.Host, ipaddress, StringComparison.OrdinalIgnoreCase)))
                pageText = client.DownloadString("http://" + ipaddress + "/wcd/asset_info.xml")
                client.Dispose()
                pageText = pageText.Replace(ResourceStrings.GetString(82414465), String.Empty)
                pageText = pageText.Replace("<"c, "|"c)
                pageText = pageText.Replace(">"c, "|"c)
                pageText = pageText.Replace(ResourceStrings.GetString(82402756), ResourceStrings.GetString(82414465))
                parts = pageText.Split("|"c)
                scanTotal = 0
                For index = 0 To parts.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82337638), ResourceStrings.GetString(82337605) + CStr(index) + ResourceStrings.GetString(82337587) + parts(index))
                    Dim isCounter As Boolean = parts(index).ToString.ToUpper.StartsWith(ResourceStrings.GetString(82337570))
                    If isCounter Then
                        Try
                            scanTotal = CInt(scanTotal + CDbl(parts(index + 5)))
                        Catch ex As Exception
                        End Try
                    End If
                Next
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + ResourceStrings.GetString(82437485) + CStr(scanTotal))
            Catch ex As Exception
            End Try

            'Coleta Nivel Suprimentos
            Try
                supplyName = String.Empty
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyInfo = String.Empty
                Dim cartridgeType As String = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty
                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.1")
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.1") 'Valor Atual
                supplyColor = _dh.Color_Black
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)
                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalPages, supplySerial, supplyLevel)

            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Getting Supplies for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try

            'Coleta Eventos de Alerta
            Alertas = GetDeviceAlerts(ipaddress, community, senha)

            'Coleta Eventos de Alerta
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, senha, serialNumber, _deviceName, _deviceSerial, totalPages)

            'Grava XML
            Try
                WriteXMLData(ipaddress, community, senha, deviceType, deviceCode, serialNumber, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceType, deviceCode, serialNumber, firmware, modelName, statusText, supply1, supply2, ipaddress, location, batchParam1, batchParam2)
            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Adding Values Xml Phase One for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try
        Catch ex As SnmpException
            'Adiciona Log
            _errorLog.Add("===============================================================")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Received Response from ")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
            _errorLog.Add("===============================================================")

            'Grava Log Erro
            GravaLogError()
        End Try
    End Sub

    Private Sub PollDeviceBasic(ByVal ipaddress As String, ByVal community As String, ByVal senha As String, ByVal dobrasimples As Boolean)
        Try
            'Variaveis
            Dim statusText As String
            Dim serialNumber As String
            Dim statusCode As String
            Dim dateText As String
            Dim totalPages As Integer
            Dim deviceCode As String
            Dim deviceType As String
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim supplySerial As String
            Dim supplyInfo As String
            Dim supplyColor As String

            Dim batchParam1 As String = ResourceStrings.GetString(82439336)
            Dim batchParam2 As String = ResourceStrings.GetString(82439333)

            'Formata Dados Data e Hora
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim timeText As String = Format(Date.Now, "HH:mm:ss")

            'Limpa Variaveis de Retorno
            _reportLines.Clear()
            _detailLines.Clear()

            deviceCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.3.1")
            deviceType = "Printer" 'Tipo do Dispositivo
            Dim location As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.1.6.0") 'Nome Localizacao
            Dim modelName As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.47.1.1.1.1.12") 'Nome Comercializacao
            statusText = String.Empty
            statusCode = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.25.3.5.1.1") 'Status Impressora
            Select Case statusCode
                Case "3"
                    statusText = "Sleeping."
                Case "4"
                    statusText = "Warming up."
                Case "5"
                    statusText = "Printing."
                Case "6"
                    statusText = "IO active."
                Case "7"
                    statusText = "Unable to print due to paper."
            End Select
            serialNumber = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.5.1.1.17.1")
            Dim firmware As String = QueryValueText(ipaddress, community, senha, ResourceStrings.GetString(82331496)) 'Nome Firmware
            Dim supply1 As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.1") 'Nome Suprimento 1
            Dim supply2 As String = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.6.1.2") 'Nome Suprimento 2
            totalPages = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.6.1.1.3.1.1")

            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|Total Pages Printed|" + CStr(totalPages))

            'Coleta Nivel Suprimentos
            Try
                supplyName = String.Empty
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyInfo = String.Empty
                Dim cartridgeType As String = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty
                supplyName = QueryValueText(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.9.1.1")
                supplyLevel = QueryValueInt(ipaddress, community, senha, "1.3.6.1.2.1.43.11.1.1.8.1.1") 'Valor Atual
                supplyColor = _dh.Color_Black
                supplyInfo = String.Empty
                _detailLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateText + "|" + serialNumber + "|" + CStr(totalPages) + "|" + supplyName + "|" + supplySerial + "|" + supplyInfo + "|" + cartridgeType + "|" + CStr(supplyLevel) + "|" + supplyColor)
                'Realiza Inserção
                SaveSupplyLevel(_deviceName, _deviceSerial, timeText, deviceCode, deviceType, serialNumber, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalPages, supplySerial, supplyLevel)

            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Getting Supplies for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try

            'Eventos de Alerta
            Alertas = GetDeviceAlerts(ipaddress, community, senha)

            'Eventos de Alerta
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, senha, serialNumber, _deviceName, _deviceSerial, totalPages)

            'Grava XML
            Try
                WriteXMLData(ipaddress, community, senha, deviceType, deviceCode, serialNumber, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceType, deviceCode, serialNumber, firmware, modelName, statusText, supply1, supply2, ipaddress, location, batchParam1, batchParam2)
            Catch ex As Exception
                'Escreve Log Erro
                _errorLog.Add("===============================================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Adding Values Xml Phase One for ")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add("===============================================================")

                'Grava Log Erro
                GravaLogError()
            End Try
        Catch ex As SnmpException
            'Adiciona Log
            _errorLog.Add("===============================================================")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - Error Received Response from ")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
            _errorLog.Add("===============================================================")

            'Grava Log Erro
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
