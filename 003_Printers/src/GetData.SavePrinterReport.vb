Imports System.Management
Imports System.Text
Imports System.Threading
Imports SnmpSharpNet
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

#Region "Declarações"

#End Region

#Region "Coleta de Dados via SNMP"
    Private Sub SavePrinterReport(ByVal IPAddress As String,
                                  ByVal snmpCommunity As String,
                                  ByVal snmpVersion As String,
                                  ByVal UpdateRecord As Boolean)
        Try
            'Declara as variaveis
            Dim SerialNum As String
            Dim ContadorTotal As Integer
            Dim ColetaHora As String
            Dim StatusEquipment As String
            Dim ModeloEquipamento As String
            Dim StatusCode As String
            Dim ColetaData As String
            Dim TonerRemain As String
            Dim XMLDataClass As String
            Dim TonerName As String
            Dim TonerPercent As Integer
            Dim DrumName As String
            Dim DrumPercent As Integer
            Dim DrumRemain As String
            Dim FuserName As String
            Dim FuserPercent As Integer
            Dim FuserRemain As String
            Dim FixedInfo1 As String = ResourceStrings.GetString(82439336)
            Dim FixedInfo2 As String = ResourceStrings.GetString(82439333)

            ColetaData = Format(Date.Now, ResourceStrings.GetString(82439080))
            ColetaHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            XMLDataClass = ResourceStrings.GetString(82433432)
            ModeloEquipamento = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82386066))
            SerialNum = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82390088))
            Dim DeviceInfo1 As String = String.Empty
            Dim DeviceInfo5 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439233))
            Dim DeviceInfo2 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442456))
            Dim DeviceInfo3 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436163))
            Dim DeviceInfo4 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436187))

            StatusEquipment = String.Empty
            StatusCode = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusEquipment = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusEquipment = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusEquipment = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusEquipment = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusEquipment = ResourceStrings.GetString(82436943)
            End Select

            ContadorTotal = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439498))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                             _deviceSerial & ResourceStrings.GetString(82438990) &
                             ColetaData & ResourceStrings.GetString(82438990) &
                             SerialNum & ResourceStrings.GetString(82436922) & CStr(ContadorTotal))

            'Toner
            Try
                TonerName = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442369))
                Dim TonerCapacity As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442339)))
                Dim TonerLevel As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442309)))
                TonerPercent = CInt(TonerLevel / TonerCapacity * 100)
                TonerRemain = String.Empty
                Dim TonerNA As String = String.Empty

                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82323371)) Then
                    TonerRemain = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82403079))
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaHora & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82438990) &
                                 CStr(ContadorTotal) & ResourceStrings.GetString(82438990) &
                                 TonerName & ResourceStrings.GetString(82438990) &
                                 TonerRemain & ResourceStrings.GetString(82438990) &
                                 TonerNA & ResourceStrings.GetString(82438990) &
                                 _dh.Toner & ResourceStrings.GetString(82438990) &
                                 CStr(TonerPercent) & ResourceStrings.GetString(82438990) &
                                 _dh.Color_Black)

                SaveSupplyLevel(_deviceName, _deviceSerial, ColetaHora, ModeloEquipamento, ResourceStrings.GetString(82433432), SerialNum, _dh.Toner, _dh.Color_Black, TonerName, ContadorTotal, TonerRemain, TonerPercent)
            Catch ex As Exception
            End Try

            'Drum
            Try
                DrumName = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442279))
                Dim DrumCapacity As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442745)))
                Dim DrumLevel As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442715)))
                DrumPercent = CInt(DrumLevel / DrumCapacity * 100)
                DrumRemain = String.Empty
                Dim DrumNA As String = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaHora & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82438990) &
                                 CStr(ContadorTotal) & ResourceStrings.GetString(82438990) &
                                 DrumName & ResourceStrings.GetString(82438990) &
                                 DrumRemain & ResourceStrings.GetString(82438990) &
                                 DrumNA & ResourceStrings.GetString(82438990) &
                                 _dh.Drum_Photoconductor & ResourceStrings.GetString(82438990) &
                                 CStr(DrumPercent) & ResourceStrings.GetString(82438990) &
                                 _dh.Color_Black)

                SaveSupplyLevel(_deviceName, _deviceSerial, ColetaHora, ModeloEquipamento, ResourceStrings.GetString(82433432), SerialNum, _dh.Drum_Photoconductor, _dh.Color_Black, DrumName, ContadorTotal, DrumRemain, DrumPercent)
            Catch ex As Exception
            End Try

            'Fuser
            Try
                FuserName = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82437954))
                Dim FuserCapacity As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82437924)))
                Dim FuserLevel As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82437894)))
                FuserPercent = CInt(FuserLevel / FuserCapacity * 100)
                FuserRemain = String.Empty
                Dim FuserNA As String = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaHora & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82438990) &
                                 CStr(ContadorTotal) & ResourceStrings.GetString(82438990) &
                                 FuserName & ResourceStrings.GetString(82438990) &
                                 FuserRemain & ResourceStrings.GetString(82438990) &
                                 FuserNA & ResourceStrings.GetString(82438990) &
                                 _dh.Fuser & ResourceStrings.GetString(82438990) &
                                 CStr(FuserPercent) & ResourceStrings.GetString(82438990) &
                                 _dh.Color_Na)

                SaveSupplyLevel(_deviceName, _deviceSerial, ColetaHora, ModeloEquipamento, ResourceStrings.GetString(82433432), SerialNum, _dh.Fuser, _dh.Color_Na, FuserName, ContadorTotal, FuserRemain, FuserPercent)
            Catch ex As Exception
            End Try

            Alertas = GetDeviceAlerts(IPAddress, snmpCommunity, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(IPAddress, snmpCommunity, snmpVersion, SerialNum, _deviceName, _deviceSerial, ContadorTotal)

            Try
                Call WriteXMLData(IPAddress,
                                  snmpCommunity,
                                  snmpVersion,
                                  XMLDataClass,
                                  ModeloEquipamento,
                                  SerialNum,
                                  ColetaData)

                Call SaveInventoryReport(_deviceName,
                                    _deviceSerial,
                                    ColetaData,
                                    XMLDataClass,
                                    ModeloEquipamento,
                                    SerialNum,
                                    DeviceInfo1,
                                    DeviceInfo2,
                                    StatusEquipment,
                                    DeviceInfo3,
                                    DeviceInfo4,
                                    IPAddress,
                                    DeviceInfo5,
                                    FixedInfo1,
                                    FixedInfo2)
            Catch ex As Exception
                'Grava log de erro
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SnmpEx As SnmpSharpNet.SnmpException
            'Error in SNMP request. Propably a timeout or unreachable destination
            'Grava log de erro
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IPAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub SavePrinterSummary(ByVal IPAddress As String,
                                   ByVal snmpCommunity As String,
                                   ByVal snmpVersion As String,
                                   ByVal UpdateRecord As Boolean)
        Try
            'Declara as variaveis
            Dim SerialNum As String
            Dim ColetaData As String
            Dim StatusEquipment As String
            Dim ContadorTotal As Integer
            Dim StatusCode As String
            Dim ModeloEquipamento As String
            Dim ColetaHora As String
            Dim XMLDataClass As String
            Dim ThirdCounter As Integer
            Dim TonerName As String
            Dim TonerPercent As Integer
            Dim TonerRemain As String
            Dim FixedInfo1 As String = ResourceStrings.GetString(82439336)
            Dim FixedInfo2 As String = ResourceStrings.GetString(82439333)

            ColetaData = Format(Date.Now, ResourceStrings.GetString(82439080))
            ColetaHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            XMLDataClass = ResourceStrings.GetString(82433432)
            ModeloEquipamento = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82386066))
            SerialNum = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82390088))
            Dim DeviceInfo1 As String = String.Empty
            Dim DeviceInfo5 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439233))
            Dim DeviceInfo2 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442456))
            Dim DeviceInfo3 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436163))
            Dim DeviceInfo4 As String = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436187))

            StatusEquipment = String.Empty
            StatusCode = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusEquipment = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusEquipment = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusEquipment = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusEquipment = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusEquipment = ResourceStrings.GetString(82436943)
            End Select

            ContadorTotal = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439498))
            Dim SecondCounter As Integer = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82372839))
            ThirdCounter = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82372749))

            If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaData & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82436922) & CStr(ContadorTotal + ThirdCounter))
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaData & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82436922) & CStr(ContadorTotal))
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                             _deviceSerial & ResourceStrings.GetString(82438990) &
                             ColetaData & ResourceStrings.GetString(82438990) &
                             SerialNum & ResourceStrings.GetString(82437538) & CStr(SecondCounter))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                             _deviceSerial & ResourceStrings.GetString(82438990) &
                             ColetaData & ResourceStrings.GetString(82438990) &
                             SerialNum & ResourceStrings.GetString(82390642) & CStr(ThirdCounter))

            'Toner
            Try
                TonerName = QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442369))
                Dim TonerCapacity As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442339)))
                Dim TonerLevel As Integer = CInt(QueryValueText(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442309)))
                TonerPercent = CInt(TonerLevel / TonerCapacity * 100)
                TonerRemain = String.Empty
                Dim TonerNA As String = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaHora & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82438990) &
                                 CStr(ContadorTotal) & ResourceStrings.GetString(82438990) &
                                 TonerName & ResourceStrings.GetString(82438990) &
                                 TonerRemain & ResourceStrings.GetString(82438990) &
                                 TonerNA & ResourceStrings.GetString(82438990) &
                                 _dh.Toner & ResourceStrings.GetString(82438990) &
                                 CStr(TonerPercent) & ResourceStrings.GetString(82438990) &
                                 _dh.Color_Black)

                SaveSupplyLevel(_deviceName, _deviceSerial, ColetaHora, ModeloEquipamento, ResourceStrings.GetString(82433432), SerialNum, _dh.Toner, _dh.Color_Black, TonerName, ContadorTotal, TonerRemain, TonerPercent)
            Catch ex As Exception
            End Try

            Alertas = GetDeviceAlerts(IPAddress, snmpCommunity, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(IPAddress, snmpCommunity, snmpVersion, SerialNum, _deviceName, _deviceSerial, ContadorTotal)

            Try
                Call WriteXMLData(IPAddress,
                                  snmpCommunity,
                                  snmpVersion,
                                  XMLDataClass,
                                  ModeloEquipamento,
                                  SerialNum,
                                  ColetaData)

                Call SaveInventoryReport(_deviceName,
                                    _deviceSerial,
                                    ColetaData,
                                    XMLDataClass,
                                    ModeloEquipamento,
                                    SerialNum,
                                    DeviceInfo1,
                                    DeviceInfo2,
                                    StatusEquipment,
                                    DeviceInfo3,
                                    DeviceInfo4,
                                    IPAddress,
                                    DeviceInfo5,
                                    FixedInfo1,
                                    FixedInfo2)
            Catch ex As Exception
                'Grava log de erro
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SnmpEx As SnmpSharpNet.SnmpException
            'Error in SNMP request. Propably a timeout or unreachable destination
            'Grava log de erro
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IPAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub PollSnmpDevice2(ByVal IPAddress As String,
                                ByVal snmpCommunity As String,
                                ByVal snmpVersion As String,
                                ByVal UpdateRecord As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ResourceStrings.GetString(82358185))

        Try
            'Declara as variaveis
            Dim snmpInput As Object
            Dim snmpData As Pdu
            Dim SerialNum As String
            Dim StatusEquipment As String
            Dim ModeloEquipamento As String
            Dim StatusCode As String
            Dim PaginasWeb As Integer
            Dim Parameters As AgentParameters
            Dim ColetaData As String
            Dim XMLDataClass As String
            Dim SnmpProtocolo As String
            Dim ContadorTotal As Integer
            Dim PaginaHttps As String
            Dim LinhasHttps As ArrayList
            Dim PaginaHttp As String
            Dim LinhasHttp As ArrayList
            Dim ColetaHora As String
            Dim DeviceInfo5 As String
            Dim DeviceInfo2 As String
            Dim DeviceInfo1 As String
            Dim PaginasCor As Integer
            Dim webHttps As WebClient
            Dim LinhaHttps As Object
            Dim webHttp As WebClient
            Dim LinhaHttp As Object

            Dim AgentSerialParam As New SnmpSharpNet.OctetString(snmpCommunity)
            Parameters = New AgentParameters(AgentSerialParam)
            Dim FixedInfo1 As String = ResourceStrings.GetString(82443000)
            Dim FixedInfo2 As String = ResourceStrings.GetString(82437233)

            ColetaData = Format(Date.Now, ResourceStrings.GetString(82439080))
            ColetaHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            SnmpProtocolo = snmpVersion.ToUpper().Trim()
            Select Case SnmpProtocolo
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    snmpInput = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    snmpInput = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    snmpInput = New SnmpV3Packet()
            End Select

            Dim IpPrinter As New SnmpSharpNet.IpAddress(IPAddress)
            Dim objPrinter As New UdpTarget(IpPrinter, 161, 2000, 1)

            snmpData = New Pdu(PduType.Get)

            snmpData.VbList.Add(ResourceStrings.GetString(82412720))
            snmpData.VbList.Add(ResourceStrings.GetString(82391976))
            snmpData.VbList.Add(ResourceStrings.GetString(82439209))
            snmpData.VbList.Add(ResourceStrings.GetString(82436139))
            snmpData.VbList.Add(ResourceStrings.GetString(82368311))
            snmpData.VbList.Add(ResourceStrings.GetString(82371372))
            snmpData.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                snmpInput = objPrinter.Request(snmpData, Parameters)
            Finally
                objPrinter.Close()
            End Try

            ModeloEquipamento = CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                                      ResourceStrings.GetString(82414538), CallType.Get, 0),
                                           ResourceStrings.GetString(82414521), CallType.Get).ToString()
            XMLDataClass = ResourceStrings.GetString(82433432)
            DeviceInfo5 = CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                                ResourceStrings.GetString(82414538), CallType.Get, 1),
                                     ResourceStrings.GetString(82414521), CallType.Get).ToString()
            DeviceInfo2 = CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                                ResourceStrings.GetString(82414538), CallType.Get, 2),
                                     ResourceStrings.GetString(82414521), CallType.Get).ToString()
            SerialNum = HexToString(CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                                          ResourceStrings.GetString(82414538), CallType.Get, 4),
                                               ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            DeviceInfo1 = HexToString(CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                                            ResourceStrings.GetString(82414538), CallType.Get, 5),
                                                 ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ModeloEquipamento)
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, XMLDataClass)
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, DeviceInfo5)
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, DeviceInfo2)
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, SerialNum)
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, DeviceInfo1)

            StatusEquipment = String.Empty
            StatusCode = CallByName(CallByName(CallByName(snmpInput, ResourceStrings.GetString(82414544), CallType.Get),
                                               ResourceStrings.GetString(82414538), CallType.Get, 3),
                                    ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusEquipment = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusEquipment = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusEquipment = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusEquipment = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusEquipment = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, StatusEquipment)

            Try
                PaginasWeb = 0
                PaginasCor = 0
                ContadorTotal = 0

                Try
                    webHttps = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, IPAddress))
                    PaginaHttps = webHttps.DownloadString(ResourceStrings.GetString(82389888) & IPAddress & ResourceStrings.GetString(82375531))
                    webHttps.Dispose()
                    PaginaHttps = PaginaHttps.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    LinhasHttps = New ArrayList()
                    LinhasHttps.Clear()
                    LinhasHttps.AddRange(PaginaHttps.Split("|"c))
                    _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ResourceStrings.GetString(82319628))

                    For Each LinhaHttps In LinhasHttps
                        If LinhaHttps.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim Campos As String() = LinhaHttps.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PaginasWeb = CInt(Campos(0).Trim())
                            ContadorTotal = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439498))
                        End If
                    Next
                Catch httpsEx As Exception
                    webHttp = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, IPAddress))
                    PaginaHttp = webHttp.DownloadString(ResourceStrings.GetString(82381403) & IPAddress & ResourceStrings.GetString(82375531))
                    webHttp.Dispose()
                    PaginaHttp = PaginaHttp.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    LinhasHttp = New ArrayList()
                    LinhasHttp.Clear()
                    LinhasHttp.AddRange(PaginaHttp.Split("|"c))
                    _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ResourceStrings.GetString(82319628))

                    For Each LinhaHttp In LinhasHttp
                        If LinhaHttp.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim Campos As String() = LinhaHttp.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PaginasWeb = CInt(Campos(0).Trim())
                            ContadorTotal = QueryValueInt(IPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439498))
                        End If
                    Next
                End Try

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaData & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82436922) & CStr(PaginasWeb))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) &
                                 _deviceSerial & ResourceStrings.GetString(82438990) &
                                 ColetaData & ResourceStrings.GetString(82438990) &
                                 SerialNum & ResourceStrings.GetString(82381431) & CStr(ContadorTotal))

                StoreTonerPercent(IPAddress, snmpCommunity, snmpVersion, ColetaHora, PaginasWeb, PaginasCor,
                                  ResourceStrings.GetString(82442369),
                                  ResourceStrings.GetString(82442339),
                                  ResourceStrings.GetString(82442309),
                                  ResourceStrings.GetString(82372650),
                                  _dh.Toner, _dh.Color_Black, ModeloEquipamento,
                                  ResourceStrings.GetString(82433432), _deviceSerial, SerialNum)

                StoreTonerPercent(IPAddress, snmpCommunity, snmpVersion, ColetaHora, PaginasWeb, PaginasCor,
                                  ResourceStrings.GetString(82442279),
                                  ResourceStrings.GetString(82442745),
                                  ResourceStrings.GetString(82442715),
                                  ResourceStrings.GetString(82372912),
                                  _dh.Maintenance_Kit, _dh.Color_Na, ModeloEquipamento,
                                  ResourceStrings.GetString(82433432), _deviceSerial, SerialNum)

                Call WriteXMLData(IPAddress,
                                  snmpCommunity,
                                  snmpVersion,
                                  XMLDataClass,
                                  ModeloEquipamento,
                                  SerialNum,
                                  ColetaData)

                Call SaveInventoryReport(_deviceName,
                                    _deviceSerial,
                                    ColetaData,
                                    XMLDataClass,
                                    ModeloEquipamento,
                                    SerialNum,
                                    DeviceInfo1,
                                    DeviceInfo2,
                                    StatusEquipment,
                                    String.Empty,
                                    String.Empty,
                                    IPAddress,
                                    DeviceInfo5,
                                    FixedInfo1,
                                    FixedInfo2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch SnmpEx As SnmpSharpNet.SnmpException
            'Error in SNMP request. Propably a timeout or unreachable destination
            'Grava log de erro
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82323366) & IPAddress, SnmpEx.Message)
        End Try
    End Sub

#End Region

End Class
