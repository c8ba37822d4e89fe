Imports System.IO
Imports System.Net
Imports SnmpSharpNet
Imports System.Data.OleDb
Imports System.Text
Imports System.Net.Mail
Imports TorneRo.Resources.WebServices
Imports System.Xml
Imports System.ServiceProcess
Imports System.Management
Imports System.Globalization

Partial Public Class GetData

#Region "Declarations"

    'Gravar Log de Transações

#End Region

#Region "Zebrinha"

    Private Sub CollectDeviceData5(ByVal TargetIP As String, ByVal Community As String, ByVal Version As String, ByVal IsMultiFunctional As Boolean)

        Try
            'Homologação
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim Info As String
            Dim snmpReply As Object
            Dim requestPdu As Pdu
            Dim data As String
            Dim intColosso As Integer
            Dim Vendor As String
            Dim VersionResult As String
            Dim aparam As AgentParameters
            Dim Header As String
            Dim DadosMaquinas As String
            Dim ArrayOfDataTmp As ArrayList
            Dim MyReader As System.IO.StreamReader
            Dim StrValues() As String
            Dim intVan As Integer
            Dim intBike As Integer
            Dim intToke As Integer
            Dim PosicaoPage As Integer
            Dim versionText As String
            Dim datahojeBR As String
            Dim arquivoNome As WebClient

            'Parametros de Comunicação
            Dim OctOldCommunity As New OctetString(Community)
            aparam = New AgentParameters(OctOldCommunity)

            Dim componentId5 As String = ResourceStrings.GetString(82443000)
            Dim componentId6 As String = ResourceStrings.GetString(82437233)

            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            datahojeBR = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'Definir com qual Versão do SNMP ira Trabalhar
            versionText = Version.ToUpper.Trim
            Select Case versionText

                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    snmpReply = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    snmpReply = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    snmpReply = New SnmpV3Packet

            End Select

            Dim peer As New SnmpSharpNet.IpAddress(TargetIP)
            Dim target As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            'Device Mapping e OID
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82396110))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))

            'Obter resposta Snmp
            Try
                snmpReply = target.Request(requestPdu, aparam)
            Finally
                target.Close()
            End Try

            Vendor = String.Empty
            VersionResult = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case VersionResult

                Case ResourceStrings.GetString(82437027)
                    Vendor = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    Vendor = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    Vendor = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    Vendor = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    Vendor = ResourceStrings.GetString(82436943)

            End Select

            Header = ResourceStrings.GetString(82391832)
            DadosMaquinas = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Info = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim PowerOn As String = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82396061), String.Empty)
            Dim PrinterModel As String = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim PowerSave As String = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Bandeja_1 As String = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Bandeja_2 As String = CallByName(CallByName(CallByName(snmpReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            intVan = 0
            intBike = 0
            intColosso = 0
            intToke = 0
            PosicaoPage = 0

            Try

                If (Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim sheetBase As String = Path.GetFullPath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135))
                Dim sheetPath As String = Path.GetFullPath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + Info)
                If Not sheetPath.StartsWith(sheetBase, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(Path.GetDirectoryName(sheetPath), Path.GetDirectoryName(sheetBase), StringComparison.OrdinalIgnoreCase) Then
                    Throw New ArgumentException()
                End If

                arquivoNome = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, TargetIP))
                Try
                    arquivoNome.DownloadFile(ResourceStrings.GetString(82381403) + TargetIP + ResourceStrings.GetString(82396159), sheetPath)
                Finally
                    arquivoNome.Dispose()
                End Try

                ArrayOfDataTmp = New ArrayList
                ArrayOfDataTmp.Clear()

                Dim hpInfo As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

                MyReader = New System.IO.StreamReader(sheetPath, System.Text.Encoding.GetEncoding(hpInfo.TextInfo.ANSICodePage))
                Do Until MyReader.EndOfStream
                    ArrayOfDataTmp.Add(MyReader.ReadLine())
                Loop
                MyReader.Close()
                MyReader.Dispose()

                If ArrayOfDataTmp.Count > 1 Then
                    StrValues = ArrayOfDataTmp(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    intVan = CInt(StrValues(12).Trim)
                    intBike = CInt(StrValues(13).Trim)
                    intColosso = intVan + intBike
                    Dim StrValuesTasks() As String = StrValues(9).Split("."c)
                    Dim StrValuesConfi() As String = StrValues(11).Split("."c)
                    intToke = CInt(StrValuesTasks(0))
                    PosicaoPage = CInt(StrValuesConfi(0))
                End If

                Try

                    File.Delete(sheetPath)

                Catch ex As Exception
                End Try

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & TargetIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Exit Sub
            End Try

            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82388268) & intColosso)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82437485) & intColosso)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82396042) & intVan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82396042) & intBike)

            'Pick-up Roller Kit
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82438990) & intColosso & ResourceStrings.GetString(82395930) & _dh.Pickup_Roller & ResourceStrings.GetString(82438990) & intToke & ResourceStrings.GetString(82438990) & _dh.Color_Na)
            SaveSupplyLevel(_deviceName, _deviceSerial, datahojeBR, DadosMaquinas, Header, Info, CStr(_dh.Pickup_Roller), _dh.Color_Na, ResourceStrings.GetString(82395911), intColosso, ResourceStrings.GetString(82413855), intToke)
            'Separation Pad Kit
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82438990) & intColosso & ResourceStrings.GetString(82396394) & _dh.Separation_Pad & ResourceStrings.GetString(82438990) & PosicaoPage & ResourceStrings.GetString(82438990) & _dh.Color_Na)
            SaveSupplyLevel(_deviceName, _deviceSerial, datahojeBR, DadosMaquinas, Header, Info, CStr(_dh.Separation_Pad), _dh.Color_Na, ResourceStrings.GetString(82396375), intColosso, ResourceStrings.GetString(82413855), PosicaoPage)

            'Captura os alertas durante o processo de leitura do equipamento
            Alertas = GetDeviceAlerts(TargetIP, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(TargetIP, Community, Version, Info, _deviceName, _deviceSerial, intColosso)

            Try

                ' Grava XML de Leitura
                WriteXMLData(TargetIP, Community, Version, Header, DadosMaquinas, Info, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, Header, DadosMaquinas, Info, PowerOn, PowerSave, Vendor, Bandeja_1, Bandeja_2, TargetIP, PrinterModel, componentId5, componentId6)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Problema de Comunicação Snmp
        End Try
    End Sub

    Private Sub CollectDeviceBasic(ByVal TargetIP As String, ByVal Community As String, ByVal Version As String, ByVal IsMultiFunctional As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82379739))

        Try

            'Homologação
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim Vendor As String
            Dim Info As String
            Dim VersionResult As String
            Dim data As String
            Dim DadosMaquinas As String
            Dim PageCount As Integer
            Dim Header As String
            Dim PrinterModel As String
            Dim PowerSave As String
            Dim Bandeja_1 As String
            Dim Bandeja_2 As String

            Dim componentId5 As String = ResourceStrings.GetString(82439336)
            Dim componentId6 As String = ResourceStrings.GetString(82439333)

            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Header = ResourceStrings.GetString(82391832)

            DadosMaquinas = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82386066))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396346) & DadosMaquinas)

            Info = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82396331))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82440068) & Info)

            Dim PowerOn As String = String.Empty

            PrinterModel = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82439233))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396292) & PrinterModel)

            PowerSave = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82442456))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396272) & PowerSave)

            Bandeja_1 = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82436163))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396269) & Bandeja_1)

            Bandeja_2 = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82436187))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396251) & Bandeja_2)

            Vendor = String.Empty
            VersionResult = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82442432))

            Select Case VersionResult

                Case ResourceStrings.GetString(82437027)
                    Vendor = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    Vendor = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    Vendor = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    Vendor = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    Vendor = ResourceStrings.GetString(82436943)

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396235) & Vendor)

            PageCount = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82439498))
            _logger.TraceLog(ResourceStrings.GetString(82420052), ResourceStrings.GetString(82396216) & PageCount)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82436922) & PageCount)

            QueryPrinterStatus(TargetIP, Community, Version)

            'Captura os alertas durante o processo de leitura do equipamento
            Alertas = GetDeviceAlerts(TargetIP, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(TargetIP, Community, Version, Info, _deviceName, _deviceSerial, PageCount)

            Try

                ' Grava XML de Leitura
                WriteXMLData(TargetIP, Community, Version, Header, DadosMaquinas, Info, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, Header, DadosMaquinas, Info, PowerOn, PowerSave, Vendor, Bandeja_1, Bandeja_2, TargetIP, PrinterModel, componentId5, componentId6)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Problema de Comunicação Snmp
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & TargetIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    Private Sub CollectDeviceDetails(ByVal TargetIP As String, ByVal Community As String, ByVal Version As String, ByVal IsMultiFunctional As Boolean)

        Try

            Dim requestPdu As Pdu
            Dim Info As String
            Dim data As String
            Dim Vendor As String
            Dim VersionResult As String
            Dim aparam As AgentParameters
            Dim versionText As String
            Dim DadosMaquinas As String
            Dim PageCount As Integer
            Dim Header As String
            Dim snmpReply As Object

            'Parametros de Comunicação
            Dim OctOldCommunity As New OctetString(Community)
            aparam = New AgentParameters(OctOldCommunity)

            Dim componentId5 As String = ResourceStrings.GetString(82439336)
            Dim componentId6 As String = ResourceStrings.GetString(82437233)

            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            'Definir com qual Versão do SNMP ira Trabalhar
            versionText = Version.ToUpper.Trim
            Select Case versionText

                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    snmpReply = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    snmpReply = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    snmpReply = New SnmpV3Packet

            End Select

            Dim peer As New SnmpSharpNet.IpAddress(TargetIP)
            Dim target As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            'Device Mapping e OID
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392851))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397360))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397317))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397947))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398781))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397270))

            'Obter resposta Snmp
            Try
                snmpReply = target.Request(requestPdu, aparam)
            Finally
                target.Close()
            End Try

            Vendor = String.Empty
            VersionResult = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82442432))

            Select Case VersionResult

                Case ResourceStrings.GetString(82437027)
                    Vendor = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    Vendor = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    Vendor = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    Vendor = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    Vendor = ResourceStrings.GetString(82436943)

            End Select

            DadosMaquinas = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82386066))
            Info = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82390088))
            Dim PowerOn As String = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82392851))
            Dim PrinterModel As String = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82439233))
            Dim PowerSave As String = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82442456))
            Dim Bandeja_2 As String = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82436187))
            Dim Bandeja_1 As String = QueryValueText(TargetIP, Community, Version, ResourceStrings.GetString(82436163))
            PageCount = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82439498))
            Dim counterValue1 As Integer = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82397360))
            Dim counterValue2 As Integer = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82397317))
            Dim counterValue3 As Integer = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82397947))
            Dim counterValue4 As Integer = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82398781))
            Dim counterValue5 As Integer = QueryValueInt(TargetIP, Community, Version, ResourceStrings.GetString(82397270))
            Header = ResourceStrings.GetString(82391832)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82436922) & PageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82437538) & counterValue1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82437526) & counterValue2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82437499) & counterValue5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82397900) & counterValue3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Info & ResourceStrings.GetString(82437485) & counterValue4)

            QueryPrinterStatus(TargetIP, Community, Version)

            Try

                ' Grava XML de Leitura
                WriteXMLData(TargetIP, Community, Version, Header, DadosMaquinas, Info, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, Header, DadosMaquinas, Info, PowerOn, PowerSave, Vendor, Bandeja_1, Bandeja_2, TargetIP, PrinterModel, componentId5, componentId6)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Captura os alertas durante o processo de leitura do equipamento
            Alertas = GetDeviceAlerts(TargetIP, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(TargetIP, Community, Version, Info, _deviceName, _deviceSerial, PageCount)

        Catch ex As SnmpException
            'Problema de Comunicação Snmp
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & TargetIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

End Class
