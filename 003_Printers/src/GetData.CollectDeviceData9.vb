Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Xml
Imports System.ServiceProcess
Imports SnmpSharpNet
Imports System.Globalization

Partial Public Class GetData

#Region "Declarações"

#End Region '/ End Region "Declarações"

#Region "Obtem dados do SNMP"

    ''' <summary>
    ''' Obtem os contadores da impressora via SNMP e o arquivo de contadores exportado pela página web do equipamento.
    ''' </summary>
    ''' <param name="DeviceIp">Ip da impressora</param>
    ''' <param name="SNMPComunity">Comunidade SNMP</param>
    ''' <param name="SNMPVersion">Versão do SNMP a usar</param>
    ''' <param name="SNMPNativeNoNative">Não utilizado</param>
    Private Sub CollectDeviceData9(ByVal DeviceIp As String, ByVal SNMPComunity As String, ByVal SNMPVersion As String, ByVal SNMPNativeNoNative As Boolean)

        Dim PrinterSerial, ReadDate, StatusText As String
        Dim TotalCount As Integer
        Dim StatusCode As String
        Dim ColorCount As Integer
        Dim Linhas As ArrayList
        Dim Leitor As System.IO.StreamReader
        Dim PrinterModel As String
        Dim MonoCount As Integer
        Dim DataSource As String
        Dim ScanCount As Integer
        Dim Cliente As WebClient
        Dim ExtraValue1, ExtraValue2, Info1, Info2, Info3, Info4, Info5 As String
        Dim Cultura As CultureInfo
        Dim Campos() As String

        Try

            ExtraValue1 = ResourceStrings.GetString(82443000)
            ExtraValue2 = ResourceStrings.GetString(82437233)
            ReadDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            DataSource = ResourceStrings.GetString(82391832)
            PrinterModel = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82386066))
            PrinterSerial = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82390088))
            Info1 = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82392673))
            Info2 = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82439233))
            Info3 = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82442456))
            Info4 = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82436163))
            Info5 = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82436187))

            'Traduz o código de status da impressora
            StatusText = String.Empty
            StatusCode = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82442432))

            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            TotalCount = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82439498))
            ColorCount = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82392781))
            MonoCount = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82392361))
            ScanCount = 0

            'Caso a soma não bata com o total, recalcula o valor a partir do total
            If (ColorCount + MonoCount).Equals(TotalCount) Then
            Else
                ColorCount = TotalCount - MonoCount
            End If

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82436922) + CStr(TotalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82443894) + CStr(MonoCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82443870) + CStr(ColorCount))

            Try

                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                'Aceita o certificado próprio da impressora consultada
                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              Return policyErrors = SslPolicyErrors.None OrElse (request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, DeviceIp, StringComparison.OrdinalIgnoreCase))
                                                                          End Function

                'O arquivo de contadores deve ficar na mesma pasta do prefixo configurado
                Dim ArquivoContadores As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + PrinterSerial
                Dim PastaContadores As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135)))
                If Not String.Equals(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(ArquivoContadores)), PastaContadores, StringComparison.OrdinalIgnoreCase) Then
                    Throw New UnauthorizedAccessException()
                End If

                'Baixa o arquivo de contadores da página web do equipamento
                Cliente = New DeviceWebClient(validation)
                Cliente.DownloadFile(ResourceStrings.GetString(82381403) + DeviceIp + ResourceStrings.GetString(82396159), ArquivoContadores)
                Cliente.Dispose()

                Linhas = New ArrayList()
                Linhas.Clear()

                Cultura = New CultureInfo(ResourceStrings.GetString(82396114))
                Leitor = New System.IO.StreamReader(ArquivoContadores, System.Text.Encoding.GetEncoding(Cultura.TextInfo.ANSICodePage))

                While Not Leitor.EndOfStream
                    Linhas.Add(Leitor.ReadLine())
                End While

                Leitor.Close()
                Leitor.Dispose()

                If Linhas.Count > 1 Then
                    Campos = Linhas(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    ScanCount = CInt(Campos(40).Trim)
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82437485) + CStr(ScanCount))
                End If

                Try
                    System.IO.File.Delete(ArquivoContadores)
                Catch oEx As Exception
                End Try

            Catch oEx As Exception
            End Try

            QueryInkLevels(DeviceIp, SNMPComunity, SNMPVersion, PrinterModel, PrinterSerial, TotalCount, ColorCount)

            Alertas = GetDeviceAlerts(DeviceIp, SNMPComunity, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIp, SNMPComunity, SNMPVersion, PrinterSerial, _deviceName, _deviceSerial, TotalCount)

            Try
                WriteXMLData(DeviceIp, SNMPComunity, SNMPVersion, DataSource, PrinterModel, PrinterSerial, ReadDate)
                SaveInventoryReport(_deviceName, _deviceSerial, ReadDate, DataSource, PrinterModel, PrinterSerial, Info1, Info3, StatusText, Info4, Info5, DeviceIp, Info2, ExtraValue1, ExtraValue2)
            Catch oEx As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + oEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch oEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82401785))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + DeviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + oEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Obtem os dados e contadores da impressora via SNMP usando a DLL SnmpSharpNet.
    ''' </summary>
    ''' <param name="DeviceIp">Ip da impressora</param>
    ''' <param name="SNMPComunity">Comunidade SNMP</param>
    ''' <param name="SNMPVersion">Versão do SNMP a usar</param>
    ''' <param name="SNMPNativeNoNative">Não utilizado</param>
    Private Sub PollDeviceStatus3(ByVal DeviceIp As String, ByVal SNMPComunity As String, ByVal SNMPVersion As String, ByVal SNMPNativeNoNative As Boolean)

        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim Resultado As Object
            Dim PrinterSerial As String
            Dim Requisicao As Pdu
            Dim ReadDate, StatusText, StatusCode As String
            Dim Parametros As AgentParameters
            Dim TotalCount As Integer
            Dim PrinterModel As String
            Dim MonoCount, ColorCount As Integer
            Dim DataSource As String
            Dim Comunidade As OctetString = New OctetString(SNMPComunity)
            Parametros = New AgentParameters(Comunidade)
            Dim ExtraValue1 As String = ResourceStrings.GetString(82443000)
            Dim ExtraValue2 As String = ResourceStrings.GetString(82437233)

            ReadDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            'Ajusta a versão do SNMP
            Select Case SNMPVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Resultado = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Resultado = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Resultado = New SnmpV3Packet()
            End Select

            Dim Agente As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(DeviceIp)
            Dim Alvo As UdpTarget = New UdpTarget(CType(Agente, System.Net.IPAddress), 161, 2000, 1)

            Requisicao = New Pdu(PduType.Get)
            Requisicao.VbList.Add(ResourceStrings.GetString(82412720))
            Requisicao.VbList.Add(ResourceStrings.GetString(82392063))
            Requisicao.VbList.Add(ResourceStrings.GetString(82396021))
            Requisicao.VbList.Add(ResourceStrings.GetString(82391976))
            Requisicao.VbList.Add(ResourceStrings.GetString(82439209))
            Requisicao.VbList.Add(ResourceStrings.GetString(82397990))
            Requisicao.VbList.Add(ResourceStrings.GetString(82398015))
            Requisicao.VbList.Add(ResourceStrings.GetString(82436139))
            Requisicao.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                Resultado = Alvo.Request(Requisicao, Parametros)
            Finally
                Alvo.Close()
            End Try

            'Traduz o código de status da impressora
            StatusText = String.Empty
            StatusCode = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            TotalCount = CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            MonoCount = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82397270)) + QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82395774))
            ColorCount = TotalCount - MonoCount

            Dim ScanCount As Integer = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82397211)) + QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82397679))
            Dim CounterC As Integer = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82395821))
            Dim CounterA As Integer = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82397360))
            Dim CounterB As Integer = QueryValueInt(DeviceIp, SNMPComunity, SNMPVersion, ResourceStrings.GetString(82397947))

            DataSource = ResourceStrings.GetString(82391832)

            PrinterModel = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            PrinterSerial = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Info1 As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Info2 As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Info3 As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Info4 As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Info5 As String = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82436922) + CStr(TotalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82443894) + CStr(MonoCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82443870) + CStr(ColorCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82437538) + CStr(CounterA))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82437526) + CStr(CounterB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82401715) + CStr(CounterC))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + PrinterSerial + ResourceStrings.GetString(82437485) + CStr(ScanCount))

            QueryTonerLevels(DeviceIp, SNMPComunity, SNMPVersion, PrinterModel, PrinterSerial, TotalCount, ColorCount)

            Alertas = GetDeviceAlerts(DeviceIp, SNMPComunity, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIp, SNMPComunity, SNMPVersion, PrinterSerial, _deviceName, _deviceSerial, TotalCount)

            Try
                WriteXMLData(DeviceIp, SNMPComunity, SNMPVersion, DataSource, PrinterModel, PrinterSerial, ReadDate)
                SaveInventoryReport(_deviceName, _deviceSerial, ReadDate, DataSource, PrinterModel, PrinterSerial, Info1, Info3, StatusText, Info4, Info5, DeviceIp, Info2, ExtraValue1, ExtraValue2)
            Catch oEx As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + oEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch oEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + DeviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + oEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Obtem a descrição, capacidade e nível de um suprimento via SNMP e registra a leitura.
    ''' </summary>
    Private Sub RecordDeviceMetrics(ByVal DeviceIp As String, ByVal SNMPComunity As String, ByVal SNMPVersion As String, ByVal SupplyName As String, ByVal BlackCounter As Integer, ByVal ColorCounter As Integer, ByVal DescriptionOid As String, ByVal MaxCapacityOid As String, ByVal LevelOid As String, ByVal PartNumberOid As String, ByVal SupplyType As String, ByVal SupplyColor As String, ByVal DeviceModel As String, ByVal DeviceBrand As String, ByVal DeviceSerial As String, ByVal ReadDate As String)

        Try

            Dim Resultado As Object
            Dim PartNumber As String
            Dim Parametros As AgentParameters
            Dim Requisicao As Pdu
            Dim Descricao As String
            Dim Contador As Integer
            Dim Suprimento, Tipo, Cor As String
            Dim Percentual As Integer
            Dim Comunidade As OctetString = New OctetString(SNMPComunity)
            Parametros = New AgentParameters(Comunidade)

            Suprimento = SupplyName

            'Ajusta a versão do SNMP
            Select Case SNMPVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Resultado = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Resultado = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parametros.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Resultado = New SnmpV3Packet()
            End Select

            Dim Agente As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(DeviceIp)
            Dim Alvo As UdpTarget = New UdpTarget(CType(Agente, System.Net.IPAddress), 161, 2000, 1)

            Requisicao = New Pdu(PduType.Get)
            Requisicao.VbList.Add(DescriptionOid)
            Requisicao.VbList.Add(MaxCapacityOid)
            Requisicao.VbList.Add(LevelOid)

            Try
                Resultado = Alvo.Request(Requisicao, Parametros)
            Finally
                Alvo.Close()
            End Try

            'Suprimentos pretos usam o contador preto, os demais o contador colorido
            If SupplyColor.Equals(_dh.Color_Black) Or SupplyColor.Equals(_dh.Color_Black_K2) Or SupplyColor.Equals(_dh.Color_Na) Then
                Contador = BlackCounter
            Else
                Contador = ColorCounter
            End If

            Descricao = String.Empty

            Try

                Descricao = CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim

                Dim Observacao As String = String.Empty

                PartNumber = QueryValueText(DeviceIp, SNMPComunity, SNMPVersion, PartNumberOid)

                If PartNumber.Equals(ResourceStrings.GetString(82414517)) Or PartNumber.Equals(ResourceStrings.GetString(82386035)) Then
                    PartNumber = String.Empty
                End If

                Tipo = SupplyType
                Cor = SupplyColor

                'Percentual do nível em relação à capacidade máxima
                Percentual = CInt(CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(Resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + DeviceSerial + ResourceStrings.GetString(82438990) + Suprimento + ResourceStrings.GetString(82438990) + ReadDate + ResourceStrings.GetString(82438990) + CStr(Contador) + ResourceStrings.GetString(82438990) + Descricao + ResourceStrings.GetString(82438990) + PartNumber + ResourceStrings.GetString(82438990) + Observacao + ResourceStrings.GetString(82438990) + Tipo + ResourceStrings.GetString(82438990) + CStr(Percentual) + ResourceStrings.GetString(82438990) + Cor)

                SaveSupplyLevel(_deviceName, DeviceSerial, Suprimento, DeviceModel, DeviceBrand, ReadDate, Tipo, Cor, Descricao, Contador, PartNumber, Percentual)

            Catch oEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) + DeviceModel + ResourceStrings.GetString(82413855) + ReadDate, ResourceStrings.GetString(82438937) + Descricao + ResourceStrings.GetString(82414465) + SupplyColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + DeviceModel + ResourceStrings.GetString(82413855) + ReadDate, ResourceStrings.GetString(82439418) + DeviceModel + ResourceStrings.GetString(82414465) + ReadDate)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + DeviceModel + ResourceStrings.GetString(82413855) + ReadDate, oEx.Message)
            End Try

        Catch oEx As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82390112), ResourceStrings.GetString(82439368) + oEx.Message)
        End Try

    End Sub

#End Region '/ End Region "Obtem dados do SNMP"

#Region "Insert dades no servidor"

    Public Sub SamsungDirectAccounting(ByVal DeviceSerial As String, ByVal DeviceModel As String, ByVal HostName As String, ByVal Endereco As String, ByVal Color As String)

        Try

            'Cria as pastas, caso não existam
            If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401703)).Equals(False) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401703))
            End If

            If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401655)).Equals(False) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401655))
            End If

            'Pasta com o número de série do equipamento
            If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401604) + DeviceSerial.Trim).Equals(False) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401604) + DeviceSerial.Trim)
            End If

            Dim Request As XmlTextWriter = New XmlTextWriter(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82401604) + DeviceSerial.Trim + ResourceStrings.GetString(82401559), Nothing)

            'Grava o cabeçalho
            Request.WriteStartDocument()
            Request.Formatting = Formatting.Indented

            'Grava o nó com os dados do equipamento
            Request.WriteStartElement(ResourceStrings.GetString(82414402))
            Request.WriteElementString(ResourceStrings.GetString(82391652), DeviceModel)
            Request.WriteElementString(ResourceStrings.GetString(82414828), DeviceSerial)
            Request.WriteElementString(ResourceStrings.GetString(82391635), HostName)
            Request.WriteElementString(ResourceStrings.GetString(82391628), Endereco)

            Request.WriteEndElement()
            Request.Close()

        Catch Ex As Exception

            _logger.TraceLog(ResourceStrings.GetString(82402045), ResourceStrings.GetString(82391607) + Ex.Message)

        End Try

    End Sub

#End Region '/ End Region "Insert Dades no servidor"

End Class
