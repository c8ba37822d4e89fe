Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

    ' --------- Parâmetros do getdata ---------

#Region ".:: Inicialização de componentes ::."

#End Region

#Region ".:: Métodos de Montagem de XML ::."

#Region ".:: Methodos Privados ::."

    Private Sub PollDevice88(ByVal Ip_Disp As String, ByVal Sys_Comm As String, ByVal Versao_Comunicacao As String, ByVal Log_Coleta As Boolean)

        Try
            Dim obj_Packet As Object
            Dim obj_Pdu As Pdu

            Dim Codigo_Produto_OID As String
            Dim SPMV As String
            Dim Familia_Produto_OID As String
            Dim Status_Device As String
            Dim Data_Status_Device As String
            Dim Versao_Produto_OID As String

            Dim Ip_Modem_OID As String
            Dim Hexa_Modem_OID As String
            Dim Sys_Name As String
            Dim Sys_Descricao As String
            Dim Ip_Modem_OctetString As OctetString
            Dim Ip_Modem_AgentParameters As AgentParameters

            Dim Mes_Registro As String
            Dim Ano_Registro As String

            Dim VersaoSnmp As String
            Dim NivelSeguranca As String
            Dim Tipo_Modem_OID As Integer
            Dim Tempo As Integer
            Dim Tempo_Laser As Integer

            Dim Serie_Produto_OID As String
            Dim Nivel_Toner_Black As Integer

            Dim Serie_Consumivel As String
            Dim Codigo_Consumivel As String
            Dim Familia_Consumivel As String
            Dim Nome_Consumivel As String
            Dim Percentual_Consumivel As Integer
            Dim Cor_Consumivel As String

            Dim consumablesHigh As ArrayList
            Dim consumablesHighDutyPercent As ArrayList
            Dim Client As WebClient
            Dim itemConsumable As Object

            '--- Parâmetro de conexão SNMP -------------------------------------------
            Ip_Modem_OctetString = New OctetString(Sys_Comm)
            Ip_Modem_AgentParameters = New AgentParameters(Ip_Modem_OctetString)

            VersaoSnmp = ResourceStrings.GetString(82439336)
            NivelSeguranca = ResourceStrings.GetString(82437233)

            '--- Data e Hora de Coleta ----------------------------------------------
            Mes_Registro = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Ano_Registro = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            '--- Seleciona o tipo de conexão publica/privada e entrega o pacote correto
            Select Case Versao_Comunicacao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Ip_Modem_AgentParameters.Version = SnmpVersion.Ver1
                    obj_Packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Ip_Modem_AgentParameters.Version = SnmpVersion.Ver2
                    obj_Packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Ip_Modem_AgentParameters.Version = SnmpVersion.Ver3
                    obj_Packet = New SnmpV3Packet()
            End Select

            Dim Target As UdpTarget
            Dim Target_IPAddres As New SnmpSharpNet.IpAddress(Ip_Disp)
            Target = New UdpTarget(Target_IPAddres, 161, 2000, 1)


            '--- Seleciona dados de uma unica vez do dispositivo para alimentar as tabelas ---
            obj_Pdu = New Pdu(PduType.Get)

            obj_Pdu.VbList.Add(ResourceStrings.GetString(82412720))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347510))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82346057))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82346028))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82397990))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82398015))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82439184))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347468))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347430))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347376))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347338))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347300))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82347774))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82439468))
            obj_Pdu.VbList.Add(ResourceStrings.GetString(82439906))

            ' Envio do pacote preparado
            Try
                obj_Packet = Target.Request(obj_Pdu, Ip_Modem_AgentParameters)
            Finally
                Target.Close()
            End Try


            '--- OBTENÇÃO DE INFORMAÇÕES DO DISPOSITIVO

            '1 - Codigo Produto
            Codigo_Produto_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            '2 - SPMV
            SPMV = ResourceStrings.GetString(82433409)
            '3 - Familia_Produto_OID
            Familia_Produto_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            '4 - Versao_Produto_OID
            Versao_Produto_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            '5 - Data_Status_Device
            Data_Status_Device = String.Empty
            '6 - Status_Device
            Status_Device = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case Status_Device
                Case ResourceStrings.GetString(82437027)
                    Data_Status_Device = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Data_Status_Device = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Data_Status_Device = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Data_Status_Device = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Data_Status_Device = ResourceStrings.GetString(82436943)
            End Select


            ' 7 - Ip_Modem
            Ip_Modem_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' 8 - hexa
            Hexa_Modem_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' 9 - Sys_Name
            Sys_Name = HexToString(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' 10 - Sys_Descricao
            Sys_Descricao = HexToString(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' 11 - Tipo_Modem
            Tipo_Modem_OID = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82436922) & Tipo_Modem_OID)

            ' 12 - Contadores de páginas
            Try

                Dim Total_de_Paginas_Laser_OID As Integer = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim Total_de_Paginas_Copiadas_OID As Integer = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim Total_de_Paginas_OID As Integer = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                Tempo = QueryValueInt(Ip_Disp, Sys_Comm, Versao_Comunicacao, ResourceStrings.GetString(82347338))
                Tempo_Laser = QueryValueInt(Ip_Disp, Sys_Comm, Versao_Comunicacao, ResourceStrings.GetString(82347300))
                Dim Tempo_Total As Integer = Tempo_Laser + Tempo
                Dim Total_Deslocamento_Folhagem_OID As Integer = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82437538) & Total_de_Paginas_Copiadas_OID)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82437526) & Total_de_Paginas_Laser_OID)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82437499) & Total_de_Paginas_OID)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82390642) & Total_Deslocamento_Folhagem_OID)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82437485) & Tempo_Total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82347720) & Tempo_Laser)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82347696) & Tempo)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_Disp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' 13 - Serie do produto e nível do toner
            Try

                Serie_Produto_OID = CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim Codigo_Produto_Print As String = CStr(_dh.Spl_Serial_Doc)
                Dim Familia_Produto_Print As String = ResourceStrings.GetString(82392178)
                Dim Versao_Produto_Print As String = _dh.Toner
                Nivel_Toner_Black = CInt(CallByName(CallByName(CallByName(obj_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim Cor_Toner_Print As String = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82438990) & Tipo_Modem_OID & ResourceStrings.GetString(82438990) & Serie_Produto_OID & ResourceStrings.GetString(82438990) & Codigo_Produto_Print & ResourceStrings.GetString(82438990) & Familia_Produto_Print & ResourceStrings.GetString(82438990) & Versao_Produto_Print & ResourceStrings.GetString(82438990) & Nivel_Toner_Black & ResourceStrings.GetString(82438990) & Cor_Toner_Print)
                SaveSupplyLevel(_deviceName, _deviceSerial, Ano_Registro, Codigo_Produto_OID, SPMV, Ip_Modem_OID, _dh.Toner, _dh.Color_Black, Serie_Produto_OID, Tipo_Modem_OID, CStr(_dh.Spl_Serial_Doc), Nivel_Toner_Black)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_Disp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' 14 - Consumíveis lidos da página do dispositivo
            Try
                consumablesHigh = New ArrayList
                consumablesHighDutyPercent = New ArrayList
                consumablesHigh.Clear()
                consumablesHighDutyPercent.Clear()

                Client = New DeviceWebClient(Function(sender As Object, certificado As X509Certificate, cadeia As X509Chain, errosPolitica As SslPolicyErrors) errosPolitica = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, Ip_Disp, StringComparison.OrdinalIgnoreCase)))
                Try
                    consumablesHigh.AddRange(Client.DownloadString(ResourceStrings.GetString(82381403) & Ip_Disp & ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                Finally
                    Client.Dispose()
                End Try

                For Each itemConsumable In consumablesHigh
                    Dim percentConsumablesHigh As String()
                    If itemConsumable.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then
                        percentConsumablesHigh = itemConsumable.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        consumablesHighDutyPercent.Add(CInt(CInt(percentConsumablesHigh(1)) / 1.6))
                    End If
                Next

                Serie_Consumivel = ResourceStrings.GetString(82347949)
                Codigo_Consumivel = String.Empty
                Familia_Consumivel = String.Empty
                Nome_Consumivel = _dh.Drum_Photoconductor
                Percentual_Consumivel = CInt(consumablesHighDutyPercent(consumablesHighDutyPercent.Count - 2))
                Cor_Consumivel = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82438990) & Tipo_Modem_OID & ResourceStrings.GetString(82438990) & Serie_Consumivel & ResourceStrings.GetString(82438990) & Codigo_Consumivel & ResourceStrings.GetString(82438990) & Familia_Consumivel & ResourceStrings.GetString(82438990) & Nome_Consumivel & ResourceStrings.GetString(82438990) & Percentual_Consumivel & ResourceStrings.GetString(82438990) & Cor_Consumivel)
                SaveSupplyLevel(_deviceName, _deviceSerial, Ano_Registro, Codigo_Produto_OID, SPMV, Ip_Modem_OID, Nome_Consumivel, Cor_Consumivel, Serie_Consumivel, Tipo_Modem_OID, CStr(_dh.Spl_Serial_Doc), Percentual_Consumivel)

                Serie_Consumivel = ResourceStrings.GetString(82397788)
                Codigo_Consumivel = String.Empty
                Familia_Consumivel = String.Empty
                Nome_Consumivel = _dh.Maintenance_Kit
                Percentual_Consumivel = CInt(consumablesHighDutyPercent(consumablesHighDutyPercent.Count - 1))
                Cor_Consumivel = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Mes_Registro & ResourceStrings.GetString(82438990) & Ip_Modem_OID & ResourceStrings.GetString(82438990) & Tipo_Modem_OID & ResourceStrings.GetString(82438990) & Serie_Consumivel & ResourceStrings.GetString(82438990) & Codigo_Consumivel & ResourceStrings.GetString(82438990) & Familia_Consumivel & ResourceStrings.GetString(82438990) & Nome_Consumivel & ResourceStrings.GetString(82438990) & Percentual_Consumivel & ResourceStrings.GetString(82438990) & Cor_Consumivel)
                SaveSupplyLevel(_deviceName, _deviceSerial, Ano_Registro, Codigo_Produto_OID, SPMV, Ip_Modem_OID, Nome_Consumivel, Cor_Consumivel, Serie_Consumivel, Tipo_Modem_OID, CStr(_dh.Spl_Serial_Doc), Percentual_Consumivel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_Disp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(Ip_Disp, Sys_Comm, Versao_Comunicacao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip_Disp, Sys_Comm, Versao_Comunicacao, Ip_Modem_OID, _deviceName, _deviceSerial, Tipo_Modem_OID)

            Try
                WriteXMLData(Ip_Disp, Sys_Comm, Versao_Comunicacao, SPMV, Codigo_Produto_OID, Ip_Modem_OID, Mes_Registro)
                SaveInventoryReport(_deviceName, _deviceSerial, Mes_Registro, SPMV, Codigo_Produto_OID, Ip_Modem_OID, Hexa_Modem_OID, Versao_Produto_OID, Data_Status_Device, Sys_Name, Sys_Descricao, Ip_Disp, Familia_Produto_OID, VersaoSnmp, NivelSeguranca)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_Disp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#End Region

#Region ".:: Construção de Arquivos XML ::."

#End Region

End Class
