' Polls one printer over SNMP and turns its answers into report lines, supply rows and inventory
' data. A single Get request fetches nineteen values, which are read back by their position in the
' response. Page counters go to _reportLines at once. Supply levels come from separate
' QueryValueInt calls, and supply rows go to both _detailLines and SaveSupplyLevel. Alerts and
' events are then collected, and WriteXMLData and SaveInventoryReport end the poll. Each later
' phase has its own handler that writes to _errorLog and calls GravaLogError, so a failure in one
' phase does not stop the phases after it.
Option Strict Off
Imports System.Data.OleDb
Imports System.Math

Partial Public Class GetData

#Region "HP Business Not Style Function Get Printers Data "
    ''' <summary>
    ''' Função com propósito de Get Data de Impressoras
    ''' </summary>
    ''' <param name="endereco">Endereço IP ou HostName</param>
    ''' <param name="ComunidadeSNMP">Comunidade SNMP</param>
    ''' <param name="VersaoSNMP">Versão do Valor SNMP</param>
    ''' <param name="GeraAlerta">Boolean para se criar alerta ou não</param>
    Private Sub PollDevice28(ByVal endereco As String, ByVal ComunidadeSNMP As String, ByVal VersaoSNMP As String, ByVal GeraAlerta As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level, so any other exception raised
        ' outside the three inner Try blocks leaves the method and reaches the caller. That covers
        ' the request, the reads of the response, the CInt conversions and the alert calls.
        Try
            Dim num_serie_imp As String
            Dim data As String
            ' Both black-and-white counters go into report lines. Only valor_contador_pb_cp is
            ' repeated in every detail line and passed to the events call.
            Dim valor_contador_pb_cp, valor_contador_pb_lp As Integer
            Dim valor_contador_color_cp As Integer
            Dim nome_Impressora As String
            Dim Descricao_Modelo As String
            Dim Tipo_Impressora As String
            Dim DataHora_Dispositivo As String
            Dim Complemento As String
            Dim Texto_Convertido_1, Texto_Convertido_2 As String

            ' The community string, wrapped in an OctetString, becomes the credential set of the
            ' agent parameters. The local named Ip holds that community, not an address.
            Dim snmp As SnmpSharpNet.AgentParameters
            Dim Ip As New SnmpSharpNet.OctetString(ComunidadeSNMP)

            snmp = New SnmpSharpNet.AgentParameters(Ip)

            ' These two resource strings are only passed on to SaveInventoryReport at the end.
            ' They are not added to the request below.
            Dim oid_Serial As String = ResourceStrings.GetString(82443000)
            Dim oid_Printer_Name As String = ResourceStrings.GetString(82437233)

            ' Typed as Object and read through CallByName. It first holds an empty packet of the
            ' chosen version, and the request below then overwrites it with the response packet.
            Dim componentGetBulkRequest As Object

            ' Both stamps are taken once, so every line of this poll carries the same time.
            ' DateTimeGet goes into text lines, WriteXMLData and the inventory report, while
            ' ActionTime goes only to SaveSupplyLevel.
            Dim DateTimeGet As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim ActionTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpamos variaveis para iniciar nosso processo 
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before the comparison, so a case matches
            ' only when its resource string is itself upper-case and has no surrounding spaces.
            ' With no Case Else, an unmatched version leaves snmp with the version its constructor
            ' set, and the request still goes out.
            Select Case VersaoSNMP.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    snmp.Version = SnmpSharpNet.SnmpVersion.Ver1

                    'initialize a Get Data Snmp V1 
                    componentGetBulkRequest = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    snmp.Version = SnmpSharpNet.SnmpVersion.Ver2

                    'initialize a Get Data Snmp V2 
                    componentGetBulkRequest = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    snmp.Version = SnmpSharpNet.SnmpVersion.Ver3

                    'initialize a Get Data Snmp V3 
                    componentGetBulkRequest = New SnmpSharpNet.SnmpV3Packet

            End Select

            ' Port 161, a 2000 ms timeout and a retry count of 1 are passed to UdpTarget in that
            ' order.
            Dim Ip_Address As New SnmpSharpNet.IpAddress(endereco)
            Dim targetUdp As New SnmpSharpNet.UdpTarget(Ip_Address, 161, 2000, 1)
            ' A plain Get PDU, so the agent answers every listed OID in one response, in the order
            ' they were added.
            Dim pduRequest As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of these nineteen Add calls fixes the positions read below. Position 0
            ' becomes data, 1 nome_Impressora, 2 DataHora_Dispositivo, 3 the type code, 4
            ' num_serie_imp, 6 and 7 the converted texts, 8 to 10 the counters, and 11 to 18 the
            ' four supply text and capacity pairs. Inserting or removing an OID here shifts every
            ' later position.
            pduRequest.VbList.Add(ResourceStrings.GetString(82386066))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439233))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439209))
            pduRequest.VbList.Add(ResourceStrings.GetString(82436139))
            pduRequest.VbList.Add(ResourceStrings.GetString(82331539))
            pduRequest.VbList.Add(ResourceStrings.GetString(82334996))
            pduRequest.VbList.Add(ResourceStrings.GetString(82397990))
            pduRequest.VbList.Add(ResourceStrings.GetString(82398015))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439498))
            pduRequest.VbList.Add(ResourceStrings.GetString(82331421))
            pduRequest.VbList.Add(ResourceStrings.GetString(82335991))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442369))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442309))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442279))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442715))
            pduRequest.VbList.Add(ResourceStrings.GetString(82437954))
            pduRequest.VbList.Add(ResourceStrings.GetString(82437894))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442932))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442856))

            'Fazemos o request com método SNMPSharpNet
            Try
                ' Finally closes the UDP socket whether or not the request succeeds. If Request
                ' throws, everything after this point is skipped, and the outer handler logs the
                ' failure only when it is an SnmpException.
                componentGetBulkRequest = targetUdp.Request(pduRequest, snmp)
            Finally
                targetUdp.Close()
            End Try

            ' Three nested CallByName calls walk the response by late binding. They read a
            ' property of the packet, then an indexed property called with the varbind position (0
            ' here), then a property of that entry, whose ToString text is kept. Every later read
            ' uses the same chain with a different position.
            data = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The model description is a fixed resource string, not a value read from the device,
            ' so every printer polled through this method reports the same description.
            Descricao_Modelo = ResourceStrings.GetString(82433320)

            nome_Impressora = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            DataHora_Dispositivo = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Starts empty, and the Select below overwrites it only when position 3 matches one of
            ' five known codes. An unknown code reaches SaveInventoryReport as an empty string.
            Tipo_Impressora = String.Empty

            Select Case CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                Case ResourceStrings.GetString(82437027)
                    Tipo_Impressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Tipo_Impressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Tipo_Impressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Tipo_Impressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Tipo_Impressora = ResourceStrings.GetString(82436943)
            End Select

            ' The printer serial from position 4 is the key repeated in every report line, detail
            ' line, SaveSupplyLevel call and the events call.
            num_serie_imp = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Never assigned again, so SaveInventoryReport always receives an empty Complemento
            ' from this method.
            Complemento = String.Empty
            ' A resource-defined substring is removed from the raw text of positions 6 and 7
            ' before HexToString converts what remains.
            Texto_Convertido_1 = HexToString(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Texto_Convertido_2 = HexToString(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt on the response text throws for text that is not numeric or lies outside the
            ' Integer range. Such an exception is not an SnmpException, so it leaves the method
            ' before any report line is written.
            valor_contador_pb_cp = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            valor_contador_pb_lp = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            valor_contador_color_cp = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each report line is the same four-field prefix (device name, device serial, poll
            ' time, printer serial) joined by one separator string. A metric-specific label and
            ' the number follow it. For example, a counter of 1520 ends the line with its label
            ' followed by the text 1520.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82436922) & valor_contador_pb_cp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82443894) & valor_contador_pb_lp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82443870) & valor_contador_color_cp)

            ' All the queries run before any line is added. One failing query therefore drops
            ' every level and status line from this block, while the three counter lines above
            ' remain. The catch logs the failure, and the supply block below still runs.
            Try

                ' Each QueryValueInt call receives the same address, community and version plus
                ' its own OID, and the seventeen calls in this block run one after another.
                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336593))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336552))

                ' Each derived value is current minus maximum, and the result is reported as it
                ' comes out. With a current value of 40 and a maximum of 100, the black line shows
                ' -60. The cyan, magenta, yellow, drum, waste bottle, imaging and fuser pairs
                ' below use the same subtraction.
                Dim valor_TOTAL_PRINTER_LEVEL_BLACK As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_CYAN As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336515))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_CYAN As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336986))

                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_CYAN_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_CYAN - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_CYAN

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_MAGENTA As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336949))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_MAGENTA As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336908))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_MAGENTA_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_MAGENTA - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_MAGENTA

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_YELLOW As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336871))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_YELLOW As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336830))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_YELLOW_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_YELLOW - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_YELLOW

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_DRUM As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336777))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_DRUM As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337248))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_DRUM_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_DRUM - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_DRUM

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_WASTE_BOTTLE As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337211))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_WASTE_BOTTLE As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337170))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_WASTE_BOTTLE_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_WASTE_BOTTLE - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_WASTE_BOTTLE

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_IMAGING As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337133))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_IMAGING As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337092))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_IMAGING_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_IMAGING - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_IMAGING

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_FUSOR As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337055))
                Dim valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_FUSOR As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82337526))

                Dim valor_TOTAL_PRINTERR_CURRENT_LEVEL_FUSOR_LEVEL_REAL As Integer = valor_TOTAL_PRINTERR_CURRENT_LEVEL_FUSOR - valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_FUSOR

                ' Status is a single raw value with no derived line.
                Dim valor_TOTAL_PRINTER_STATUS As Integer = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82334363))

                ' Each of the seven supplies adds three lines in a fixed order: current value,
                ' derived difference, maximum. With the status line this block adds 22 lines, for
                ' 25 report lines in a fully successful poll.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82380239) & valor_TOTAL_PRINTERR_CURRENT_LEVEL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82380222) & valor_TOTAL_PRINTER_LEVEL_BLACK)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82380196) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82379870) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_CYAN)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82380173) & valor_TOTAL_PRINTER_CURRENT_LEVEL_CYAN_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82380147) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_CYAN)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82392937) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_MAGENTA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330673) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_MAGENTA_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330663) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_MAGENTA)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337453) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_YELLOW)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337413) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_YELLOW_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337436) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_YELLOW)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82349351) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_DRUM)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330775) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_DRUM_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330749) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_DRUM)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82395569) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_WASTE_BOTTLE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330722) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_WASTE_BOTTLE_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82330696) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_WASTE_BOTTLE)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337387) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_IMAGING)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337343) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_IMAGING_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337360) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_IMAGING)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82401323) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_FUSOR)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337285) & valor_TOTAL_PRINTERR_CURRENT_LEVEL_FUSOR_LEVEL_REAL)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82337307) & valor_TOTAL_PRINTER_CURRENT_LEVEL_MAX_FUSOR)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82437485) & valor_TOTAL_PRINTER_STATUS)

            Catch ex As Exception

                ' The entry is framed by two delimiter lines, with the address and the exception
                ' message each stamped with the current time. Unlike the two handlers below, it
                ' has no line naming the failing phase.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()

            End Try

            ' A failure in any supply stops the remaining supplies. Records already passed to
            ' SaveSupplyLevel stay as they are. Dr_Serial and Suprimento come from _dh and
            ' are the same for every row.
            Try
                ' Dr_Serial and Suprimento are read once and reused. Suprimentos,
                ' Capacidade_Folhas and Cor are reassigned for each of the five rows, while
                ' Calibragem stays empty on every row.
                Dim Suprimentos As String = String.Empty
                Dim Dr_Serial As String = _dh.Spl_Serial_Doc
                Dim Calibragem As String = String.Empty
                Dim Suprimento As String = _dh.Ink_Cartridge
                Dim Capacidade_Folhas As Integer = 0
                Dim Cor As String = String.Empty

                ' Black uses positions 11 and 12, cyan 13 and 14, magenta 15 and 16, and yellow 17
                ' and 18. The field separator string is stripped from the supply text so the value
                ' cannot add extra fields to the detail line built from that same separator.
                Suprimentos = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Capacidade_Folhas = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Cor = _dh.Color_Black
                Calibragem = String.Empty
                ' A detail line has eleven fields in this order: device name, device serial, poll
                ' time, printer serial, counter, supply text, Dr_Serial, calibration, supply type,
                ' capacity and colour. Every row carries valor_contador_pb_cp here, including the
                ' colour rows.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82438990) & valor_contador_pb_cp & ResourceStrings.GetString(82438990) & Suprimentos & ResourceStrings.GetString(82438990) & Dr_Serial & ResourceStrings.GetString(82438990) & Calibragem & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & Capacidade_Folhas & ResourceStrings.GetString(82438990) & Cor)
                ' SaveSupplyLevel gets ActionTime rather than DateTimeGet, plus data from position
                ' 0. For the cyan, magenta and yellow rows below it receives
                ' valor_contador_color_cp, while the detail lines keep the black-and-white
                ' counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, ActionTime, data, Descricao_Modelo, num_serie_imp, _dh.Ink_Cartridge, _dh.Color_Black, Suprimentos, valor_contador_pb_cp, Dr_Serial, Capacidade_Folhas)

                Suprimentos = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Capacidade_Folhas = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Cor = _dh.Color_Cyan
                Calibragem = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82438990) & valor_contador_pb_cp & ResourceStrings.GetString(82438990) & Suprimentos & ResourceStrings.GetString(82438990) & Dr_Serial & ResourceStrings.GetString(82438990) & Calibragem & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & Capacidade_Folhas & ResourceStrings.GetString(82438990) & Cor)
                ' If a read or CInt for a later supply throws, the rows already added and saved
                ' stay, and the rest of the supplies are skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, ActionTime, data, Descricao_Modelo, num_serie_imp, _dh.Ink_Cartridge, _dh.Color_Cyan, Suprimentos, valor_contador_color_cp, Dr_Serial, Capacidade_Folhas)

                Suprimentos = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Capacidade_Folhas = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Cor = _dh.Color_Magenta
                Calibragem = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82438990) & valor_contador_pb_cp & ResourceStrings.GetString(82438990) & Suprimentos & ResourceStrings.GetString(82438990) & Dr_Serial & ResourceStrings.GetString(82438990) & Calibragem & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & Capacidade_Folhas & ResourceStrings.GetString(82438990) & Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, ActionTime, data, Descricao_Modelo, num_serie_imp, _dh.Ink_Cartridge, _dh.Color_Magenta, Suprimentos, valor_contador_color_cp, Dr_Serial, Capacidade_Folhas)

                Suprimentos = CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                Capacidade_Folhas = CInt(CallByName(CallByName(CallByName(componentGetBulkRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Cor = _dh.Color_Yellow
                Calibragem = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82438990) & valor_contador_pb_cp & ResourceStrings.GetString(82438990) & Suprimentos & ResourceStrings.GetString(82438990) & Dr_Serial & ResourceStrings.GetString(82438990) & Calibragem & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & Capacidade_Folhas & ResourceStrings.GetString(82438990) & Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, ActionTime, data, Descricao_Modelo, num_serie_imp, _dh.Ink_Cartridge, _dh.Color_Yellow, Suprimentos, valor_contador_color_cp, Dr_Serial, Capacidade_Folhas)

                ' The fifth row takes its supply text from _dh rather than from the response, and
                ' its capacity comes from a separate QueryValueInt call. The detail line puts
                ' _dh.Waste_Ink in both the supply-text and supply-type fields.
                Suprimentos = _dh.Waste_Ink
                Capacidade_Folhas = QueryValueInt(endereco, ComunidadeSNMP, VersaoSNMP, ResourceStrings.GetString(82336463))
                Cor = _dh.Color_Na
                Calibragem = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeGet & ResourceStrings.GetString(82438990) & num_serie_imp & ResourceStrings.GetString(82438990) & valor_contador_pb_cp & ResourceStrings.GetString(82438990) & Suprimentos & ResourceStrings.GetString(82438990) & Dr_Serial & ResourceStrings.GetString(82438990) & Calibragem & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & Capacidade_Folhas & ResourceStrings.GetString(82438990) & Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, ActionTime, data, Descricao_Modelo, num_serie_imp, _dh.Waste_Ink, _dh.Color_Na, Suprimentos, valor_contador_pb_cp, Dr_Serial, Capacidade_Folhas)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the handler above, this one adds a timestamped line naming the phase
                ' before the address and message.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()

            End Try

            ' Alertas and Eventos are fields assigned outside any inner Try. An exception from
            ' either call skips WriteXMLData and SaveInventoryReport, and only an SnmpException is
            ' then logged by the outer handler.
            Alertas = GetDeviceAlerts(endereco, ComunidadeSNMP, VersaoSNMP)
            ' The events call receives the printer identity and the black-and-white counter in
            ' addition to the connection parameters.
            Eventos = _deviceEvents.GetDeviceAlerts(endereco, ComunidadeSNMP, VersaoSNMP, num_serie_imp, _deviceName, _deviceSerial, valor_contador_pb_cp)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll
                ' and the failure is logged the same way as the supply errors.
                WriteXMLData(endereco, ComunidadeSNMP, VersaoSNMP, Descricao_Modelo, data, num_serie_imp, DateTimeGet)

                ' This call receives every value read from positions 0 to 4, 6 and 7, along with
                ' the poll time, the fixed model description and the two resource strings held in
                ' oid_Serial and oid_Printer_Name.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeGet, Descricao_Modelo, data, num_serie_imp, Complemento, DataHora_Dispositivo, Tipo_Impressora, Texto_Convertido_1, Texto_Convertido_2, endereco, nome_Impressora, oid_Serial, oid_Printer_Name)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' It is reached only by an SnmpException thrown outside the inner Try blocks, since
            ' those catch every exception type themselves. If the request itself failed,
            ' _reportLines and _detailLines stay empty after the clearing at the start.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            Call GravaLogError()
        End Try

    End Sub
#End Region

End Class
