' Both methods poll one printer over SNMP and turn its answers into report lines in the shared
' `_reportLines` and `_detailLines` lists and into saved records. CollectAlertData asks for each
' value with its own `QueryValueText` or `QueryValueInt` call. QuerySnmpPrinter2 sends one Get PDU
' with twelve variables and reads the reply by position. After collecting, both call
' `GetDeviceAlerts`, `_deviceEvents.GetDeviceAlerts`, `WriteXMLData` and `SaveInventoryReport` in
' that order. Failures are written to `_errorLog` and flushed with `GravaLogError`. `_deviceName`
' and `_deviceSerial` are read but never set here, so whatever the caller left in them prefixes
' every line.
Imports System
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Library.Utils
Imports SnmpSharpNet

Imports System.Security.Cryptography
Imports System.Management

Partial Public Class GetData
#Region "Variaveis Locais"
    'GERAÇÃO DE LOG
    'Armazena Counter das impressoras
    'Armazena Toner das impressoras

#End Region
#Region "Funcoes de Leitura de Impressoras com MIB Proprietäria"

    ''' <summary>
    ''' Makes one SNMP round trip per value instead of one batched request. It sums three counters
    ''' into a total and writes five counter lines. For example, counters of 100, 50 and 10 give a
    ''' first line ending in 160 and three lines ending in 100, 50 and 10.
    ''' </summary>
    Private Sub CollectAlertData(ByVal sRedeIP As String, ByVal strComunSNMP As String, ByVal strVersaoSNMP As String, ByVal blnAtualizaGeral As Boolean)
        ' Only SnmpException is caught by this outer Try. Any other exception thrown by the
        ' queries before the inner Try leaves the method and goes to the caller.
        Try
            'OID
            Dim nameDevice, DataMedicao, redeStatus, OidValor, OIDnodeMPSTime, strDescricao As String
            'variaveis counter
            Dim nContador1, nContador2, nContador3, nTotalPages As Integer
            ' Passed unchanged to SaveInventoryReport.
            Dim sParamFixo1 As String = ResourceStrings.GetString(82439336)
            Dim sParamFixo2 As String = ResourceStrings.GetString(82439333)
            Dim HoraMedicao As String

            'Capturando a data do sistema
            DataMedicao = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Each Format call reads the clock separately, so the date and the hour come from two
            ' slightly different instants.
            HoraMedicao = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level and shared by the two methods. Clearing them first keeps
            ' lines from a previously polled device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            'Device Time
            OIDnodeMPSTime = QueryValueText(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82386066))
            ' This value comes from the resources, not from the device, so it is the same for
            ' every printer.
            strDescricao = ResourceStrings.GetString(82326873)
            'Modelo da Impressora
            Dim OIDdevMPSNumber As String = QueryValueText(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82333059))
            'Serial number
            Dim OIDnodeMPSSerialNumber As String = QueryValueText(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82442456))
            ' If the device status text matches none of the five cases below, the status stays
            ' empty.
            redeStatus = String.Empty

            'DeviceStatus
            OidValor = QueryValueText(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82442432))

            ' The queried text is compared as an exact string, so any difference in spacing or
            ' case falls through every case.
            Select Case OidValor
                Case ResourceStrings.GetString(82437027)
                    'unknown
                    redeStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    'running
                    redeStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    'warning
                    redeStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    'testing
                    redeStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    'down
                    redeStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Device Name
            nameDevice = QueryValueText(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82333030))
            ' These three stay empty on this path and are passed to SaveInventoryReport that way.
            Dim strIPAddr As String = String.Empty
            Dim OIDdevFWVersion As String = String.Empty
            Dim OIDdevOSVersion As String = String.Empty

            'Contadores
            nContador1 = QueryValueInt(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82326999))
            ' Each counter query is a separate request to the device. A failed query surfaces here
            ' as an exception rather than a partial result.
            nContador2 = QueryValueInt(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82326957))
            nContador3 = QueryValueInt(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82331900))
            'Total do Contador
            nTotalPages = nContador1 + nContador2 + nContador3
            ' These two counters are not included in `nTotalPages`. They are reported only as
            ' their sum on the fifth line.
            Dim nContador4 As Integer = QueryValueInt(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82331286))
            Dim nContador5 As Integer = QueryValueInt(sRedeIP, strComunSNMP, strVersaoSNMP, ResourceStrings.GetString(82333306))

            'GRAVANDO VALORES DE CONTADOR DE TOTAL de PAGINAS
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82436922) & nTotalPages)
            ' Every line shares the prefix of device name, serial, date and queried name joined by
            ' the same separator. Only the label and the number at the end differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82437538) & nContador1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82437526) & nContador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82437499) & nContador3)
            ' This fifth line carries the sum of the fourth and fifth counters. Counters of 7 and
            ' 3 write 10.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82437485) & (nContador4 + nContador5))

            ' `Alertas` and `Eventos` are class fields. An exception other than SnmpException from
            ' either call skips the XML write and the inventory save.
            Alertas = GetDeviceAlerts(sRedeIP, strComunSNMP, strVersaoSNMP)
            ' The event query also receives the computed total, so the events see the same page
            ' count as the first report line.
            Eventos = _deviceEvents.GetDeviceAlerts(sRedeIP, strComunSNMP, strVersaoSNMP, nameDevice, _deviceName, _deviceSerial, nTotalPages)

            'GRAVANDO ARQUIVO XML
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only the
                ' log entry is written.
                WriteXMLData(sRedeIP, strComunSNMP, strVersaoSNMP, strDescricao, OIDnodeMPSTime, nameDevice, DataMedicao)
                ' On this path the IP address, firmware and OS arguments are the empty strings set
                ' earlier.
                SaveInventoryReport(_deviceName, _deviceSerial, DataMedicao, strDescricao, OIDnodeMPSTime, nameDevice, strIPAddr, OIDnodeMPSSerialNumber, redeStatus, OIDdevFWVersion, OIDdevOSVersion, sRedeIP, OIDdevMPSNumber, sParamFixo1, sParamFixo2)

            Catch ex As Exception
                ' Each log block is framed by the same separator entry before and after the
                ' timestamped lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The log is flushed right after the block is added, so this failure is recorded
                ' even though the method then returns normally.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Unlike the XML failure block, this one also logs the polled IP so the failing device
            ' can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sRedeIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The reports gathered before the SNMP error are left in the lists and are not saved
            ' on this path.
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a single Get request whose variable order fixes the reply indexes 0 to 11 read below.
    ''' The request is sent once, with port 161, a 2000 ms timeout and one retry. It adds firmware,
    ''' OS, IP and toner data that CollectAlertData does not gather.
    ''' </summary>
    Private Sub QuerySnmpPrinter2(ByVal sRedeIP As String, ByVal strComunSNMP As String, ByVal strVersaoSNMP As String, ByVal blnAtualizaGeral As Boolean)
        Try
            'PDU
            Dim objResposta
            ' Declared without a type, so `VbList` and `Item` on it are resolved late, at run
            ' time.
            Dim oPdu As SnmpSharpNet.Pdu
            Dim oAgentparam As SnmpSharpNet.AgentParameters


            'OID
            Dim OidValor, OIDdevMPSNumber, OIDnodeMPSTime, OIDnodeMPSSerialNumber, nameDevice, strIPAddr, OIDdevFWVersion, OIDdevOSVersion, redeStatus, strDescricao As String
            'VARIAVEIS DE PRINT COUNTER Results Gravados no Banco
            Dim nTotalPages As Integer
            'VARIAVEIS PRINT TONER
            Dim OIDdevCurrentTime, OIDPrinterName, nToner, nVLNormalTonerYellow As String
            Dim nVLNormalTonerCyan, nVLNormalTonerMagenta, nVLNormalTonerBlack As Integer

            Dim sParamFixo1, sParamFixo2, DataMedicao, HoraMedicao As String

            'TIPO DE VERSAO DO SNMP
            Dim TipoSNMP As String

            'Montando parametros do agente com a comunidade
            Dim oComunidade As New OctetString(strComunSNMP)
            ' Only the community string is set here. The SNMP version is chosen from `TipoSNMP`
            ' below.
            oAgentparam = New AgentParameters(oComunidade)
            ' Passed unchanged to SaveInventoryReport, as in CollectAlertData.
            sParamFixo1 = ResourceStrings.GetString(82439336)
            sParamFixo2 = ResourceStrings.GetString(82439333)

            'Capturando a data do sistema
            DataMedicao = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' The hour string is the one passed to `SaveSupplyLevel`. The date string goes to the
            ' report lines, the XML and the inventory.
            HoraMedicao = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            'CAPTURA TIPO DE SNMP VERSAO
            TipoSNMP = strVersaoSNMP.ToUpper.Trim


            ' The version text is upper-cased and trimmed before comparison. An unmatched value
            ' leaves the agent parameters at the version they were created with.
            Select Case TipoSNMP
                Case ResourceStrings.GetString(82414588)
                    'SNMPV1
                    oAgentparam.Version = SnmpVersion.Ver1
                    ' The packet created in each case is replaced by whatever `Target.Request`
                    ' returns below.
                    objResposta = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    'SNMPV2
                    oAgentparam.Version = SnmpVersion.Ver2
                    objResposta = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    'SNMPV3
                    oAgentparam.Version = SnmpVersion.Ver3
                    objResposta = New SnmpV3Packet

            End Select


            'snmp version (1,2 or 3)

            ' IpAddress class is easy way to pass string IPAddress to Agent and Target Class
            Dim oIp As New SnmpSharpNet.IpAddress(sRedeIP)
            'Construct target

            Dim Target As New UdpTarget(CType(oIp, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            oPdu = New Pdu(PduType.Get)


            'SNMP DEVICE TIME
            oPdu.VbList.Add(ResourceStrings.GetString(82386066))
            'model device
            oPdu.VbList.Add(ResourceStrings.GetString(82333059))
            'Serial number
            oPdu.VbList.Add(ResourceStrings.GetString(82442456))

            ' Reply index 3 is the device status. The order of adds fixes every index: 0 time, 1
            ' model, 2 serial, 3 status, 4 name, 5 IP, 6 firmware, 7 OS, 8 total.
            oPdu.VbList.Add(ResourceStrings.GetString(82442432))
            'Name
            oPdu.VbList.Add(ResourceStrings.GetString(82333030))
            'IP Address
            oPdu.VbList.Add(ResourceStrings.GetString(82332989))
            'Firmware
            oPdu.VbList.Add(ResourceStrings.GetString(82436163))
            'SO
            oPdu.VbList.Add(ResourceStrings.GetString(82332945))
            'Total
            oPdu.VbList.Add(ResourceStrings.GetString(82327039))

            ' Index 9 is read later as the device's current time.
            oPdu.VbList.Add(ResourceStrings.GetString(82439468))
            ' Index 10 is read later as the magenta value.
            oPdu.VbList.Add(ResourceStrings.GetString(82439425))
            ' Index 11 is read later as the cyan value. Because of this, the two toner reads below
            ' use the indexes in reverse order.
            oPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' Send the PDU and keep the reply packet; all later values are read from it by
                ' position.
                objResposta = Target.Request(oPdu, oAgentparam)
            Finally
                ' The UDP target is closed even when `Request` throws. The exception then
                ' continues to the outer SnmpException handler.
                Target.Close()
            End Try

            ' Make SNMP request

            'Device Time
            OIDnodeMPSTime = objResposta.VbList.Item(0).ToString
            ' As in CollectAlertData, this description is a fixed resource value.
            strDescricao = ResourceStrings.GetString(82326873)

            'Modelo da Impressora
            OIDdevMPSNumber = objResposta.VbList.Item(1).ToString
            'Serial number
            OIDnodeMPSSerialNumber = objResposta.VbList.Item(2).ToString

            ' Empty is what reaches SaveInventoryReport for a status outside the five known values.
            redeStatus = String.Empty
            'DeviceStatus
            OidValor = objResposta.VbList.Item(3).ToString

            ' Same status mapping as in CollectAlertData, applied to the reply's index 3.
            Select Case OidValor
                Case ResourceStrings.GetString(82437027)
                    'unknown
                    redeStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    'running
                    redeStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    'warning
                    redeStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    'testing
                    redeStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    'down
                    redeStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Device Name
            nameDevice = objResposta.VbList.Item(4).ToString

            'Ip Device
            strIPAddr = objResposta.VbList.Item(5).ToString
            'Firmware
            OIDdevFWVersion = HexToString(objResposta.VbList.Item(6).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            'SO
            OIDdevOSVersion = HexToString(objResposta.VbList.Item(7).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            'Total do Contador
            nTotalPages = CInt(objResposta.VbList.Item(8).ToString)


            'GRAVANDO VALORES DE CONTADOR DE TOTAL de PAGINAS
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82436922) & nTotalPages)





            'ENTRANDO NO SEMAFARO PARA LEITURA DE DADOS (Printer status, Print Toner, Print Counter), So sai quando os dados estiverem com semaforo OK
            Try

                ' Failures from reading indexes 9 to 11 or converting them are caught only by this
                ' inner Try, so the rest of the method still runs.
                OIDdevCurrentTime = objResposta.VbList.Item(9).ToString
                ' The printer name and consumable serial are always empty on this path.
                OIDPrinterName = String.Empty
                Dim OIDconsPrinterSerialNumber As String = String.Empty

                'Separando os valores de Pretos e Coloridos
                nToner = _dh.Toner
                'Toner
                nVLNormalTonerCyan = CInt(objResposta.VbList.Item(11).ToString)
                ' Read from index 10, not 11; the cyan value above comes from index 11.
                nVLNormalTonerMagenta = CInt(objResposta.VbList.Item(10).ToString)
                ' The division is floating point before CInt rounds the result. Cyan 30 and
                ' magenta 120 give 0.25 × 100 = 25, and 1 and 3 give 33.33, which rounds to 33. A
                ' magenta of 0 makes CInt throw, which lands in the Catch below.
                nVLNormalTonerBlack = CInt((nVLNormalTonerCyan / nVLNormalTonerMagenta) * 100)
                ' Taken from `_dh` rather than from the SNMP reply, as is `nToner` above.
                nVLNormalTonerYellow = _dh.Color_Black


                'GRAVANDO VALORES DE TONER
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMedicao & ResourceStrings.GetString(82438990) & nameDevice & ResourceStrings.GetString(82438990) & nTotalPages & ResourceStrings.GetString(82438990) & OIDdevCurrentTime & ResourceStrings.GetString(82438990) & OIDPrinterName & ResourceStrings.GetString(82438990) & OIDconsPrinterSerialNumber & ResourceStrings.GetString(82438990) & nToner & ResourceStrings.GetString(82438990) & nVLNormalTonerBlack & ResourceStrings.GetString(82438990) & nVLNormalTonerYellow)

                ' This save uses the hour string, while the report lines use the date string.
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraMedicao, OIDnodeMPSTime, strDescricao, nameDevice, nToner, nVLNormalTonerYellow, OIDdevCurrentTime, nTotalPages, OIDPrinterName, nVLNormalTonerBlack)

            Catch ex As Exception
                'So cai dentro da exceção se alguma variavel retornar OIDnosuch (no such instance) Não cai por Timeout
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Reaching here skips the detail line and SaveSupplyLevel. Alerts, events
                ' and the XML are still gathered afterwards.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82333264))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' After the log is flushed, execution continues with the alert and event queries.
                GravaLogError()
            End Try

            ' The total passed on from here is the reply's index 8. A non-numeric value there
            ' would already have thrown at the CInt conversion, outside any handler except the
            ' outer one.
            Alertas = GetDeviceAlerts(sRedeIP, strComunSNMP, strVersaoSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(sRedeIP, strComunSNMP, strVersaoSNMP, nameDevice, _deviceName, _deviceSerial, nTotalPages)

            'saindo do Semafaro 


            'GRAVANDO ARQUIVO XML
            Try
                ' If WriteXMLData throws, SaveInventoryReport does not run for this device.
                WriteXMLData(sRedeIP, strComunSNMP, strVersaoSNMP, strDescricao, OIDnodeMPSTime, nameDevice, DataMedicao)
                ' Unlike CollectAlertData, the IP, firmware and OS arguments here come from reply
                ' indexes 5, 6 and 7.
                SaveInventoryReport(_deviceName, _deviceSerial, DataMedicao, strDescricao, OIDnodeMPSTime, nameDevice, strIPAddr, OIDnodeMPSSerialNumber, redeStatus, OIDdevFWVersion, OIDdevOSVersion, sRedeIP, OIDdevMPSNumber, sParamFixo1, sParamFixo2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException reaches this block. Other exceptions raised outside the inner Try
            ' blocks, such as a failed CInt on the total, leave the method.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sRedeIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Nothing is saved for this device once this handler runs, because every save call
            ' comes after the failing point.
            GravaLogError()
        End Try

    End Sub
#End Region
End Class
