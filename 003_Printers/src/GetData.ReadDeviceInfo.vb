' Reads a printer's data over SNMP with SnmpSharpNet and turns it into report lines, an XML file
' and an inventory record, one device per call. ReadDeviceInfo does a short pass and fetches each
' value with its own QueryValueText or QueryValueInt call. ReadSupplyLevels sends one Get with
' eight OIDs, then adds counter totals, per-supply levels and device alerts. Both clear and refill
' the shared _reportLines and _detailLines lists and read the _deviceName and _deviceSerial
' fields, so those fields must hold the current device before the call, and the next call replaces
' its lines. Both end with WriteXMLData and then SaveInventoryReport, and both write failures to
' _errorLog before calling GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

    '''<summary>
    ''' Recebe parametros de comunicação SNMP, consulta o device e grava os dados lidos.
    ''' </summary>
    ''' <param name="IP">Endereço IP válido de Destino para consultar</param>
    ''' <param name="COMUNIDADE">Comunidade SNMP em variável TEXTO</param>
    ''' <param name="VERSAO_SNMP">Versão SNMP pode ser 1, 2 ou 3</param>
    Private Sub ReadDeviceInfo(ByVal IP As String, ByVal COMUNIDADE As String,
                            ByVal VERSAO_SNMP As String, ByVal REMOTE As Boolean)
        ' The outer handler catches only SnmpException, so any other exception raised outside the
        ' inner Try goes up to the caller.
        Try
            ' DeviceHomolog is class state set before any network work, so it keeps this value
            ' even when the SNMP part below fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'define as variáveis que serão utilizadas
            Dim StatusEquipamento, StatusCode As String
            Dim param As AgentParameters
            Dim DateTimeLastRead, TAG_ASSET, strversao, SystemDescr, MANUFACTURER As String
            Dim DateLastRead As String

            'SNMPv1 por default
            Dim p As SnmpPacket = Nothing

            ' The community string becomes an OctetString inside AgentParameters; the Select below
            ' sets the version on this same object.
            Dim comm As New OctetString(COMUNIDADE)
            param = New AgentParameters(comm)
            ' ExtraInfo1 and ExtraInfo2 are fixed resource values that go unchanged to
            ' SaveInventoryReport; ReadSupplyLevels uses different resource keys for them.
            Dim ExtraInfo1 As String = ResourceStrings.GetString(82439336)
            Dim ExtraInfo2 As String = ResourceStrings.GetString(82439333)

            'Ve a hora e data atual
            DateTimeLastRead = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both stamps come from DateTime.Now with two resource formats; DateTimeLastRead is
            ' the one used in the report line, the XML and the inventory record.
            DateLastRead = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'limpar a lista para não duplicar
            _reportLines.Clear()
            ' Clearing both lists first means the report lines hold only this device's reading.
            _detailLines.Clear()

            'validação da versão do SNMP
            strversao = VERSAO_SNMP.ToUpper.Trim
            ' The version text is upper-cased and trimmed before the compare. If it matches none
            ' of the three cases, param keeps its constructor default and p stays Nothing.
            Select Case strversao
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    p = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    p = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    p = New SnmpV3Packet()
            End Select

            ' Prepare the peer address from the user input
            ' Our user will enter it as a string, but we need it as a IPAddress
            Dim peerIP As New IpAddress(IP)
            ' UdpTarget is given port 161, a 2000 ms timeout and 1 retry; the Using block disposes
            ' it before the value queries below run.
            Using target As New UdpTarget(CType(peerIP, System.Net.IPAddress), 161, 2000, 1)
            Dim requestPDU As New Pdu(PduType.Get)
            ' This Get carries no variables. If the library raises SnmpException here, control
            ' jumps to the outer handler and none of the queries or writes below run.
            target.Request(requestPDU, param)
            End Using

            ' Each value comes from a separate helper call that takes IP, community and version
            ' again, so the param object built above is not used for these reads.
            SystemDescr = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82386066))
            ' The manufacturer is a fixed resource value and is not read from the device.
            MANUFACTURER = ResourceStrings.GetString(82408263)
            Dim SystemName As String = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82439233))
            Dim SERIAL As String = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82442456))
            QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, String.Empty)

            ' DETERMINA O STATUS
            StatusEquipamento = String.Empty
            ' StatusCode is mapped to a label through five fixed pairs. Any other code, including
            ' an empty reply, leaves StatusEquipamento empty. ReadSupplyLevels uses the same
            ' table, so any change must be made in both places.
            StatusCode = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82436139))
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusEquipamento = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusEquipamento = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusEquipamento = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusEquipamento = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusEquipamento = ResourceStrings.GetString(82436943)
            End Select

            TAG_ASSET = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82390088))
            ' Location and contact stay empty in this method; only ReadSupplyLevels reads them
            ' from the device.
            Dim PrinterLocation As String = String.Empty
            Dim PrinterContact As String = String.Empty

            'identifica o modelo
            Dim MODELO As String = QueryValueText(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409207))
            ' PrintTOT is the single counter this method reads, and it becomes the value at the
            ' end of the one report line.
            Dim PrintTOT As Integer = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82439498))

            ' The line is device name, serial, timestamp and tag, joined by the same separator
            ' resource, followed by a label resource and the number. After this call, _reportLines
            ' holds exactly this one line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82436922) & PrintTOT)

            ' A failure while writing XML or saving is logged and swallowed, so the reading
            ' still counts as done. If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                'grava XML
                WriteXMLData(IP, COMUNIDADE, VERSAO_SNMP, MANUFACTURER, SystemDescr, TAG_ASSET, DateTimeLastRead)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeLastRead, MANUFACTURER, SystemDescr, TAG_ASSET, MODELO, SERIAL, StatusEquipamento, PrinterLocation, PrinterContact, IP, SystemName, ExtraInfo1, ExtraInfo2)
            Catch ex As Exception
                ' The entry is framed by the same marker line at the start and the end, and each
                ' inner line is prefixed with a timestamp. Unlike the matching handler in
                ' ReadSupplyLevels, it adds no line with the IP.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex2 As SnmpException
            ' The SNMP failure entry records, between two marker lines, a message, the target IP
            ' and the exception text, each with a timestamp. GravaLogError is then called to write
            ' it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    '''<summary>
    ''' Recebe parametros de comunicação SNMP, consulta o device, totaliza contadores e grava os níveis dos suprimentos.
    ''' </summary>
    ''' <param name="IP">Endereço IP válido de Destino para consultar</param>
    ''' <param name="COMUNIDADE">Comunidade SNMP em variável TEXTO</param>
    ''' <param name="VERSAO_SNMP">Versão SNMP pode ser 1, 2 ou 3</param>
    Private Sub ReadSupplyLevels(ByVal IP As String, ByVal COMUNIDADE As String,
                            ByVal VERSAO_SNMP As String, ByVal REMOTE As Boolean)
        ' As in ReadDeviceInfo, only SnmpException is caught here, so exceptions of other types
        ' leave the method.
        Try
            Dim TAG_ASSET, SystemDescr As String
            Dim PrintTOT As Integer
            Dim MANUFACTURER As String
            Dim TotalMonocromatico As Integer
            Dim DateLastRead As String
            ' reply first holds an empty packet and then whatever target.Request returns. Because
            ' it is typed Object, every field below is read by late binding.
            Dim reply As Object
            Dim DateTimeLastRead As String
            Dim requestPDU As Pdu
            Dim StatusEquipamento, StatusCode As String
            Dim param As AgentParameters
            Dim COUNT_PRT, COUNT_COP, TotalColor As Integer
            Dim strversao As String
            Dim COUNT_PRTCOP, COUNT_OTHER1, COUNT_OTHER2 As Integer

            ' The community and version handling is the same as in ReadDeviceInfo, and ExtraInfo1
            ' and ExtraInfo2 again come from fixed resources.
            Dim comm As New OctetString(COMUNIDADE)
            param = New AgentParameters(comm)
            Dim ExtraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim ExtraInfo2 As String = ResourceStrings.GetString(82437233)

            'Ve a hora e data atual
            DateTimeLastRead = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' DateLastRead goes to every supply query below, while DateTimeLastRead goes to the
            ' report lines, the XML and the inventory record.
            DateLastRead = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'limpar a lista para não duplicar
            _reportLines.Clear()
            _detailLines.Clear()

            'validação da versão do SNMP
            strversao = VERSAO_SNMP.ToUpper.Trim
            ' Here the packet chosen by the version is overwritten by the Request result. So an
            ' unmatched version only affects param, which keeps its default.
            Select Case strversao
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    reply = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    reply = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    reply = New SnmpV3Packet()
            End Select

            ' Prepare the peer address from the user input
            ' Our user will enter it as a string, but we need it as a IPAddress
            Dim peerIP As New IpAddress(IP)
            ' The settings match ReadDeviceInfo: agent port 161, a 2000 ms timeout and 1 retry.
            Using target As New UdpTarget(CType(peerIP, System.Net.IPAddress), 161, 2000, 1)
            requestPDU = New Pdu(PduType.Get)
            ' The order of these eight additions matters. The reads below take positions 0 to 7 of
            ' the reply, so position 0 is this first OID and position 7 is the last one added.
            ' Reordering the additions moves values into the wrong variables.
            requestPDU.VbList.Add(ResourceStrings.GetString(82401073))
            requestPDU.VbList.Add(ResourceStrings.GetString(82392063))
            requestPDU.VbList.Add(ResourceStrings.GetString(82391976))
            requestPDU.VbList.Add(ResourceStrings.GetString(82439209))
            requestPDU.VbList.Add(ResourceStrings.GetString(82436139))
            requestPDU.VbList.Add(ResourceStrings.GetString(82408234))
            requestPDU.VbList.Add(ResourceStrings.GetString(82436187))
            requestPDU.VbList.Add(ResourceStrings.GetString(82436163))
            ' All eight values come back in one round trip. A failure reported by the library ends
            ' the method through the SnmpException handler.
            reply = target.Request(requestPDU, param)
            End Using

            MANUFACTURER = ResourceStrings.GetString(82408263)
            ' Each read goes through three member names held in resources, and the middle one
            ' takes an index. Index 0 here, the first OID, gives SystemDescr. Index 1 gives
            ' TAG_ASSET, 2 gives SystemName and 3 gives SERIAL.
            SystemDescr = CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim MODELO As String = String.Empty
            ' MODELO stays empty in this method, so the inventory record gets no model from this
            ' pass.
            Dim SERIAL As String = CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim SystemName As String = CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            TAG_ASSET = CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Index 5 is the total counter. If its text is not numeric, CInt throws
            ' InvalidCastException, which the SnmpException handler does not catch.
            PrintTOT = CInt(CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Indexes 6 and 7 are read as text, three resource substrings are removed from it, and
            ' the rest goes through HexToString to give contact and location.
            Dim PrinterContact As String = HexToString(CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PrinterLocation As String = HexToString(CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' When the device description equals one specific resource value, a replacement
            ' description from resources is used instead.
            If SystemDescr.Equals(ResourceStrings.GetString(82429220)) Then
                SystemDescr = ResourceStrings.GetString(82409155)
            End If

            ' DETERMINA O STATUS
            StatusEquipamento = String.Empty
            ' Index 4 is the status code. It goes through the same five-pair table as in
            ' ReadDeviceInfo.
            StatusCode = CallByName(CallByName(CallByName(reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusEquipamento = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusEquipamento = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusEquipamento = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusEquipamento = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusEquipamento = ResourceStrings.GetString(82436943)
            End Select

            ' This first report line has the same layout as the one in ReadDeviceInfo. Seven
            ' counter lines follow it below.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82436922) & PrintTOT)

            'totalizadores
            COUNT_PRTCOP = 0
            COUNT_PRT = 0
            COUNT_COP = 0
            TotalMonocromatico = 0
            TotalColor = 0
            COUNT_OTHER1 = 0
            COUNT_OTHER2 = 0
            ' The color total is the sum of two separate counter queries.
            TotalColor = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82408471)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409131))
            ' Monochrome is whatever the total counter has left after color. For example, PrintTOT
            ' 10000 with TotalColor 2500 gives 7500. If the device reports more color than total,
            ' the result is negative.
            TotalMonocromatico = PrintTOT - TotalColor
            ' Six counters are summed into the print count. The sum is checked Integer arithmetic,
            ' so one that passes Integer.MaxValue throws OverflowException.
            COUNT_PRT = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409081)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82408883)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409047)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82408997)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409459)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409409))
            COUNT_COP = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409375)) + QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82408933))
            ' The combined count is copies plus prints. For example, 300 copies and 1200 prints
            ' give 1500.
            COUNT_PRTCOP = COUNT_COP + COUNT_PRT
            COUNT_OTHER1 = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409325))
            COUNT_OTHER2 = QueryValueInt(IP, COMUNIDADE, VERSAO_SNMP, ResourceStrings.GetString(82409273))

            ' These seven lines reuse the prefix of the first line, each with its own label
            ' resource. After them _reportLines holds eight lines, in this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82443894) & TotalColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82443870) & TotalMonocromatico)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82380239) & COUNT_PRTCOP)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82380222) & COUNT_COP)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82380196) & COUNT_PRT)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82390642) & COUNT_OTHER2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeLastRead & ResourceStrings.GetString(82438990) & TAG_ASSET & ResourceStrings.GetString(82437485) & COUNT_OTHER1)

            'suprimentos
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            ' Waste toner is the one supply read through QueryStatusSupply and not
            ' QueryTonerLevels. Like the parts that follow, it passes Color_Na because it has no
            ' color.
            QueryStatusSupply(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)
            ' This supply-type member is converted with CStr before being passed, unlike the other
            ' _dh supply members.
            QueryTonerLevels(IP, COMUNIDADE, VERSAO_SNMP, DateLastRead, PrintTOT, TotalMonocromatico, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, SystemDescr, MANUFACTURER, _deviceSerial, TAG_ASSET)

            'alertas do device
            Alertas = GetDeviceAlerts(IP, COMUNIDADE, VERSAO_SNMP)
            ' Two alert sources are kept: this class's own GetDeviceAlerts result goes into
            ' Alertas, and _deviceEvents, which also gets the tag, name, serial and total counter,
            ' fills Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, COMUNIDADE, VERSAO_SNMP, TAG_ASSET, _deviceName, _deviceSerial, PrintTOT)

            ' A failure in the XML write or the save is logged here and the reading still counts
            ' as done. If WriteXMLData throws, SaveInventoryReport does not run.
            Try
                'grava XML
                WriteXMLData(IP, COMUNIDADE, VERSAO_SNMP, MANUFACTURER, SystemDescr, TAG_ASSET, DateTimeLastRead)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeLastRead, MANUFACTURER, SystemDescr, TAG_ASSET, MODELO, SERIAL, StatusEquipamento, PrinterLocation, PrinterContact, IP, SystemName, ExtraInfo1, ExtraInfo2)
            Catch ex As Exception
                ' This entry also records the target IP, between the two marker lines, before
                ' GravaLogError writes it.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex2 As SnmpException
            ' The SNMP failure entry has the same layout as in ReadDeviceInfo but starts with its
            ' own message resource, so entries from the two methods can be told apart.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
End Class
