' Polls one networked printer over SNMP and stores what it reads: identity, status text, page
' counters and supply levels. Both routines follow the same path. They build agent parameters from
' the community and version text and send one GET through a UdpTarget, then read each value with
' its own QueryValueText or QueryValueInt call. They fill the shared _reportLines and _detailLines
' lists, which are cleared at the start of every poll, and call SaveSupplyLevel once per supply
' row. They finish with GetDeviceAlerts, _deviceEvents.GetDeviceAlerts, WriteXMLData and
' SaveInventoryReport. Errors go into _errorLog and are flushed by GravaLogError.
' PollPrinterDetailed records black plus waste and decodes state text with HexToString, while
' PollPrinterSummary records black, cyan, magenta, yellow and waste and keeps state text as read.
Imports System.Data.SqlClient
Imports TorneRo.Resources
Imports SnmpSharpNet
Imports System.Management
Imports System.Text
Imports System.Security.Cryptography

Partial Public Class GetData
#Region "Atributos"

    'Varáveis de escopo LOCAL para uso em rotinas secundárias

#End Region

#Region "Tarefas Secundárias de Apoio"

    ''' <summary>
    ''' Detailed poll of one device. It uses _deviceName and _deviceSerial as set by the caller,
    ''' reads _dh for supply labels, and overwrites the shared Alertas and Eventos. The isColor
    ''' argument is not read in the body, so the set of supply rows depends only on the device-name
    ''' test further down. Only SnmpException is caught at the outer level. Any other exception
    ''' raised outside the inner Try blocks reaches the caller, leaving the report lists partly
    ''' filled.
    ''' </summary>
    Private Sub PollPrinterDetailed(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal isColor As Boolean)
        '***********************************************************************
        ' Objetivo...: Obter dados de equipamento (Imp, Cop, Multi Lexmark)
        '
        ' Parametros.: deviceIp    : String  : IP
        '              community   : String  : Nome do Acesso SNMP
        '              versionText : String  : Versão do SNMP
        '              isColor     : Boolean : Seleção Cores
        '
        ' Criação....: 20/11/2015
        '***********************************************************************

        Try

            'DEFINIÇÃO VARIÁVEIS
            Dim request As Pdu
            Dim agentParams As AgentParameters
            Dim hora As String

            Dim communityName As New OctetString(community)
            ' The community string is wrapped as an OctetString because AgentParameters expects
            ' the SNMP community in that form. The protocol version is set afterwards from
            ' versionText.
            agentParams = New AgentParameters(communityName)

            ' These two fixed resource values are carried unchanged to the last argument pair of
            ' SaveInventoryReport.
            Dim configValue1 As String = ResourceStrings.GetString(82443000)
            Dim configValue2 As String = ResourceStrings.GetString(82437233)
            Dim timestamp As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' hora goes to Grava, while timestamp goes to the report lines and SaveInventoryReport. They
            ' come from two separate DateTime.Now calls.
            hora = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            '***************************************
            _reportLines.Clear()
            ' Both lists are class fields shared by the polling routines. Clearing them first
            ' means they hold only this device's lines. Without it, rows from the previously
            ' polled printer would be written again under this poll.
            _detailLines.Clear()
            '***************************************
            Select Case versionText.ToUpper.Trim
                ' The version text is upper-cased and trimmed before comparison, so case and
                ' surrounding spaces in the configured value do not matter. If no case matches,
                ' agentParams keeps whatever version its constructor set.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Dim packetV1 As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Dim packetV2 As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    Dim packetV3 As New SnmpV3Packet
            End Select

            'INICIALIZAÇÃO VARIÁVEL SNMP
            Dim address As New IpAddress(deviceIp)
            ' UdpTarget arguments are peer address, port 161 (the standard SNMP agent port), a
            ' 2000 ms timeout and 1 retry. An unreachable device therefore costs a few seconds
            ' before the request fails. The CType relies on SnmpSharpNet's conversion from its
            ' IpAddress to System.Net.IPAddress.
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            ' A GET PDU; each VbList.Add below appends one OID taken from the resource table, in
            ' the order the request carries them.
            request = New Pdu(PduType.Get)

            '************ ESTADO DO EQUIPAMENTO **************
            request.VbList.Add(ResourceStrings.GetString(82386066)) 'GET Nome Equipamento
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))

            request.VbList.Add(ResourceStrings.GetString(82331539)) 'GET Status de operacao
            request.VbList.Add(ResourceStrings.GetString(82331496)) 'GET Estado 

            request.VbList.Add(ResourceStrings.GetString(82397990)) 'GET Agendamento (Inicio)
            request.VbList.Add(ResourceStrings.GetString(82398015)) 'GET Agendamento (Fim)
            request.VbList.Add(ResourceStrings.GetString(82439498)) 'GET Numero de Paginas

            request.VbList.Add(ResourceStrings.GetString(82331421)) 'GET Tipo de Erro
            request.VbList.Add(ResourceStrings.GetString(82331421)) 'GET Alerta Detalhe

            '************ SUPRIMENTOS **************

            ' Black
            request.VbList.Add(ResourceStrings.GetString(82442369)) 'GET ID Black
            request.VbList.Add(ResourceStrings.GetString(82442309)) 'GET Nivel Black

            'Cyan
            request.VbList.Add(ResourceStrings.GetString(82442279)) 'GET ID 
            request.VbList.Add(ResourceStrings.GetString(82442715)) 'GET Nivel

            ' Magent
            request.VbList.Add(ResourceStrings.GetString(82437954)) 'GET ID 
            request.VbList.Add(ResourceStrings.GetString(82437894)) 'GET Nivel 

            ' Yellow
            request.VbList.Add(ResourceStrings.GetString(82442932)) 'GET ID 
            request.VbList.Add(ResourceStrings.GetString(82442856)) 'GET Nivel 

            ' Invoca PDU 
            Try
                ' The PDU goes out once here. Finally closes the UDP socket even when Request
                ' throws, so no socket is left open. An SnmpException raised here, for example
                ' after the timeout and retry run out, skips every read below and lands in the
                ' outer Catch, which logs the device IP.
                target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' From here each value is fetched again with its own QueryValueText call, one round
            ' trip per OID, using the same IP, community and version text as the initial request.
            Dim equipmentName As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82386066)) ' GET Nome Equipamento
            ' The vendor name is a fixed resource string and is not read from the device, so every
            ' row saved by this routine carries the same vendor.
            Dim vendorName As String = ResourceStrings.GetString(82433320)
            Dim serial As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82439233))
            ' contador is kept as text and handed to SaveInventoryReport as is; it is not parsed,
            ' so an empty reply is stored empty.
            Dim contador As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442456))
            Dim color As String = String.Empty
            ' If the reply matches none of the five cases, color stays empty and SaveInventoryReport
            ' stores it that way.
            Select Case QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442432))
                ' The raw reply is compared to five resource values, and each match picks a
                ' matching display value. Comparison is exact, since VB Select Case on strings is
                ' case-sensitive under the default Option Compare Binary.
                Case ResourceStrings.GetString(82437027)
                    color = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    color = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    color = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    color = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    color = ResourceStrings.GetString(82436943)
            End Select

            Dim operStatus As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82331539)) 'GET Status de operacao
            Dim deviceState As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82331496)) 'GET Estado 

            ' Every occurrence of one resource substring is removed from the reply before
            ' HexToString, so only the remaining characters are decoded. detailText is built the
            ' same way from a different OID.
            Dim stateText As String = HexToString(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim detailText As String = HexToString(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' pageCount is reused below for the total line, for the A4 derivation, for every
            ' supply row and for the event check, so all of them share this one reading.
            Dim pageCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82439498))
            QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82331421))
            QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82331421))
            ' These two counters only feed the second and third report lines.
            Dim paperSizeCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82336593))
            Dim noPaperSizeCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82336515))

            ' Each report line joins device name, serial, timestamp and operational status with
            ' the resource separator, then appends a label resource and the number. The label
            ' comes straight after the status, so any separator it needs is part of that resource.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82436922) & pageCount) 'GET Contadores 
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82380239) & paperSizeCount) 'GET Tamanho Papel 
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82379870) & noPaperSizeCount) 'GET Sem Tamanho Papel 

            'Inserir a conta da impressora A3 com a A4
            Try
                ' The A3 total is the sum of eight counters read as text and converted with CType.
                ' An empty or non-numeric reply, or a sum beyond Integer range, throws before
                ' either line is added, and the empty Catch drops both the A3 and the A4 line for
                ' this poll.
                Dim a3 As Integer
                a3 = CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336409)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336368)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336331)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336290)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336765)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336724)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336687)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336646)), Integer)
                '
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82390617) & a3)
                ' A4 is what remains of the total once the A3 counters are taken out. For example,
                ' pageCount 1000 and A3 counters summing to 150 give a3 = 150 and a4 = 850.
                ' Nothing clamps the result, so a larger A3 sum yields a negative value.
                Dim a4 As Integer = pageCount - a3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82390642) & a4)
            Catch
            End Try

            ' Copy and print counters come from an HTTP page rather than SNMP. The URL is a
            ' resource prefix, the device IP and a resource suffix, and the reply text is split on
            ' carriage returns into numbered lines.
            Try

                'Contadores de Copia mais contadores de impressao
                Dim lines() As String = Web_Request(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(vbCr)

                Dim i As Integer = 0
                For Each obj As String In lines
                    ' Every line is traced with its zero-based index before parsing, so the log
                    ' shows which positions hold which values if the page layout changes.
                    _logger.TraceLog(ResourceStrings.GetString(82333893), ResourceStrings.GetString(82337744) & i & ResourceStrings.GetString(82337743) & obj)
                    i += 1
                Next
                Dim clTotalBW As Integer = CType(lines(43), Integer) + CType(lines(44), Integer)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82437485) & clTotalBW)

            Catch
            End Try

            Try

                Dim id As String = String.Empty
                ' Defaults for a supply row: serdoc starts as the _dh document serial, preto as
                ' the ink cartridge label, and pag stays empty in every row written here.
                Dim serdoc As String = (_dh.Spl_Serial_Doc)
                Dim pag As String = String.Empty
                Dim preto As String = _dh.Ink_Cartridge
                Dim percent As Integer = 0
                Dim tpcor As String = String.Empty

                ''Black ****************************************************************

                'GET Nome do Toner Black  
                id = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                'GET Estado do Toner Black 
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82442309))
                tpcor = _dh.Color_Black
                pag = String.Empty
                ' Only when the device name equals this resource value is serdoc replaced by a
                ' serial read from the device. The same test below also suppresses the waste row
                ' for that device.
                If (_deviceName.Equals(ResourceStrings.GetString(82444050))) Then serdoc = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82334322)) 'Serial Black
                ' Detail row layout: name, serial, timestamp, status, pageCount, supply id,
                ' serdoc, pag, cartridge label, percent and colour, all joined by the same
                ' separator. The id had every separator occurrence removed when it was read, so a
                ' reply containing it cannot shift the later fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & preto & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)
                ' The supply level is saved with hora, not timestamp, and with the total
                ' pageCount, both taken near the start of this poll.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Ink_Cartridge, _dh.Color_Black, id, pageCount, serdoc, percent)
                ' The Then branch is empty on purpose, so the waste row is written and saved only
                ' for devices whose name does not match the resource value.
                If (_deviceName.Equals(ResourceStrings.GetString(82444050))) Then
                Else
                    'Waste Encha 
                    id = _dh.Waste_Ink
                    percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82442309))
                    tpcor = _dh.Color_Na
                    pag = String.Empty
                    ' In the waste row the cartridge-label column holds _dh.Waste_Ink instead of
                    ' preto, and the colour column holds _dh.Color_Na.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)
                    Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Waste_Ink, _dh.Color_Na, id, pageCount, serdoc, percent)
                End If


            Catch ex As Exception

                ' Each error entry is framed by two separator lines. Every message line starts
                ' with the current time, followed by the step message, the device IP and the
                ' exception text. GravaLogError is called right away, so the failure is stored
                ' before the poll moves on.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento

            End Try

            ' Alerts and events are read even when the supply block failed, and they use pageCount
            ' as read above. This sits outside the inner Try, so a non-SNMP exception here reaches
            ' the caller and skips WriteXMLData and SaveInventoryReport.
            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            ' Eventos receives the operational status and pageCount read earlier in this poll, not
            ' fresh values.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, operStatus, _deviceName, _deviceSerial, pageCount)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll and
                ' the failure is logged like the supply errors.
                WriteXMLData(deviceIp, community, versionText, vendorName, equipmentName, operStatus, timestamp)
                ' SaveInventoryReport receives timestamp, not hora. stateText and detailText reach
                ' it here in decoded form.
                Call SaveInventoryReport(_deviceName, _deviceSerial, timestamp, vendorName, equipmentName, operStatus, deviceState, contador, color, stateText, detailText, deviceIp, serial, configValue1, configValue2)
            Catch ex As Exception
                'TCP
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento
            End Try

        Catch snex As SnmpException

            ' Only SNMP failures are caught at this level. The log entry uses its own message
            ' resource, and rows already added to _reportLines or _detailLines stay in the lists
            ' until the next poll clears them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento

        End Try

    End Sub

    ''' <summary>
    ''' Summary poll of one device. It follows the same sequence as PollPrinterDetailed but always
    ''' records black, cyan, magenta, yellow and waste rows and keeps the state text as read. It
    ''' reads its counters from different OIDs and web page and traces web-page failures instead of
    ''' ignoring them. isColor is not read in the body either.
    ''' </summary>
    Private Sub PollPrinterSummary(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal isColor As Boolean)
        '***********************************************************************
        ' Objetivo...: Obter dados de equipamento (Imp, Cop, Multi LEXMARK)
        '
        ' Parametros.: deviceIp    : String  : IP
        '              community   : String  : Nome do Acesso SNMP
        '              versionText : String  : Versão do SNMP
        '              isColor     : Boolean : Seleção Cores
        '
        ' Criação....: 18/12/2015
        '***********************************************************************

        Dim equipmentName As String
        Dim vendorName As String
        Dim operStatus As String
        Try

            'DEFINIÇÃO VARIÁVEIS
            Dim lineIndex As Integer
            Dim pageCount As Integer
            Dim agentParams As AgentParameters

            Dim communityName As New OctetString(community)
            agentParams = New AgentParameters(communityName)

            Dim configValue1 As String = ResourceStrings.GetString(82443000)
            Dim configValue2 As String = ResourceStrings.GetString(82437233)
            Dim timestamp As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' timestamp feeds the report lines and SaveInventoryReport, while hora feeds
            ' SaveSupplyLevel. Each comes from its own DateTime.Now call.
            Dim hora As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            '***************************************
            _reportLines.Clear()
            ' As in the detailed poll, clearing the shared lists keeps rows from a previous device
            ' out of this one.
            _detailLines.Clear()
            '***************************************
            Select Case versionText.ToUpper.Trim
                ' The same version matching as the detailed poll: upper-cased, trimmed text
                ' against three resource values, leaving the constructor's version if none match.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Dim packetV1 As New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Dim packetV2 As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    Dim packetV3 As New SnmpV3Packet
            End Select

            'INICIALIZAÇÃO VARIÁVEL SNMP
            Dim address As New IpAddress(deviceIp)
            ' Port 161 with a 2000 ms timeout and 1 retry, the same as the detailed poll.
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            ' No OIDs are added here, so this GET goes out with an empty binding list. The effect
            ' that matters is that an SnmpException from Request, such as a timeout, ends the poll
            ' in the outer Catch before any per-value reads.
            Dim request As New Pdu(PduType.Get)

            '************ ESTADO DO EQUIPAMENTO *********************
            Try
                target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is fetched with its own query from here on, the same way as in the
            ' detailed poll.
            equipmentName = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82386066))
            vendorName = ResourceStrings.GetString(82433320)
            Dim serial As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82439233))
            Dim contador As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442456))
            Dim color As String = String.Empty
            ' Colour is mapped with the same five resource pairs as the detailed poll. An
            ' unmatched reply leaves color empty.
            Select Case QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442432))
                Case ResourceStrings.GetString(82437027)
                    color = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    color = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    color = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    color = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    color = ResourceStrings.GetString(82436943)
            End Select

            operStatus = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82331539)) 'GET Status de operacao
            Dim deviceState As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82331496)) 'GET Estado 
            ' Stored as read, without HexToString, so the same SaveInventoryReport fields hold a different
            ' format than after a detailed poll.
            Dim stateText As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty) 'GET Estado de Operação
            Dim detailText As String = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty) 'GET Estado detalhado
            ' pageCount feeds the total line, the A4 derivation, the black and waste supply rows,
            ' and the event check.
            pageCount = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82439498)) 'GET Numero de Paginas impressas
            Dim paperSizeCount As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82331421)) 'GET Tipo de Erro
            ' clTotalPb feeds the third report line and is also passed as the page count for the
            ' cyan, magenta and yellow SaveSupplyLevel calls.
            Dim clTotalPb As Integer = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82335991))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82436922) & pageCount) 'GET Contadores 
            ' The second and third lines use different label resources from the detailed poll, so
            ' the two routines produce distinct report rows.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82443894) & paperSizeCount) 'GET Tamanho Papel
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82443870) & clTotalPb) 'GET Sem Tamanho Papel 

            'Inserir a conta da impressora A3 com a A4
            Try
                Dim a3 As Integer
                a3 = CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336409)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336368)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336331)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336290)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336765)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336724)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336687)), Integer)
                a3 += CType(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336646)), Integer)
                '
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82390617) & a3)
                Dim a4 As Integer = pageCount - a3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82390642) & a4)
            Catch
            End Try
            ' The HTTP page is fetched from a different resource prefix than in the detailed poll,
            ' with the same suffix and second argument, and split on carriage returns.
            Try

                'Contadores de Copia mais contadores de impressao
                Dim lines() As String = Web_Request(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(vbCr)

                'INFORMAÇÃO
                For lineIndex = 0 To lines.Count - 1
                    ' Each line is traced with its index under this routine's own log resources.
                    _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82387461) & lineIndex & ResourceStrings.GetString(82335050) & lines(lineIndex))
                Next

                ' Positions 43 and 44 are summed as the black-and-white total, e.g. 800 + 200 =
                ' 1000.
                Dim clTotalBW As Integer = CType(lines(43), Integer) + CType(lines(44), Integer)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82437485) & clTotalBW)
            Catch ex As Exception
                ' Unlike the detailed poll, a failure here is traced with a fixed message and the
                ' exception text. It still only drops this line and polling continues.
                _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82335035))
                _logger.TraceLog(ResourceStrings.GetString(82335075), ex.Message)
            End Try

            Try

                ' Row defaults as in the detailed poll. serdoc is never replaced from the device
                ' here, so every row carries the _dh document serial.
                Dim id As String = String.Empty
                Dim serdoc As String = (_dh.Spl_Serial_Doc)
                Dim pag As String = String.Empty
                Dim preto As String = _dh.Ink_Cartridge
                Dim percent As Integer = 0
                Dim tpcor As String = String.Empty

                ''Black ****************************************************************

                id = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'GET Nome do Toner Black
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82442309)) 'GET Estado do Toner Black 
                tpcor = _dh.Color_Black
                pag = String.Empty
                ' Black row with the same field layout as the detailed poll. The id had separator
                ' occurrences removed so the field count stays fixed.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & preto & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)

                ' The black level is saved against the total pageCount.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Ink_Cartridge, _dh.Color_Black, id, pageCount, serdoc, percent)

                ' Cyan row. The colour rows keep preto in the cartridge-label column and differ
                ' only in OID, colour constant and the page count passed to SaveSupplyLevel.
                id = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442279)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'GET ID Cyan
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82442715)) 'GET Estado do Toner
                tpcor = _dh.Color_Cyan
                pag = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & preto & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)

                ' Cyan, magenta and yellow are saved against clTotalPb rather than pageCount,
                ' while their detail rows still show pageCount.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Ink_Cartridge, _dh.Color_Cyan, id, clTotalPb, serdoc, percent)

                ' Magenta row, built and saved the same way as cyan.
                id = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82437954)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'GET ID Magent
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82437894)) 'GET Estado do Toner
                tpcor = _dh.Color_Magenta
                pag = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & preto & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Ink_Cartridge, _dh.Color_Magenta, id, clTotalPb, serdoc, percent)

                ' Yellow row, built and saved the same way as cyan.
                id = QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82442932)).Replace(ResourceStrings.GetString(82438990), String.Empty) 'GET ID Yellow
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82442856)) 'GET Estado do Toner
                tpcor = _dh.Color_Yellow
                pag = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & preto & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Ink_Cartridge, _dh.Color_Yellow, id, clTotalPb, serdoc, percent)

                'Waste Encha 
                id = _dh.Waste_Ink
                ' The waste level comes from its own OID, and its id is the _dh.Waste_Ink label
                ' rather than a device reply.
                percent = QueryValueInt(deviceIp, community, versionText, ResourceStrings.GetString(82336463)) 'GET Estado
                tpcor = _dh.Color_Na
                pag = String.Empty
                ' In the waste row the cartridge-label column holds _dh.Waste_Ink and the colour
                ' column _dh.Color_Na.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & operStatus & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & id & ResourceStrings.GetString(82438990) & serdoc & ResourceStrings.GetString(82438990) & pag & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & percent & ResourceStrings.GetString(82438990) & tpcor)

                ' The waste level is saved against the total pageCount, like black.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, equipmentName, vendorName, operStatus, _dh.Waste_Ink, _dh.Color_Na, id, pageCount, serdoc, percent)


            Catch ex As Exception

                ' A failure anywhere in the supply block stops the remaining rows. Rows already
                ' saved stay saved. The error is framed, timestamped with the device IP and
                ' message, and persisted at once.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento

            End Try

            ' Alerts and events are read even when the supply block failed. An exception other
            ' than SnmpException here skips WriteXMLData and SaveInventoryReport and reaches the
            ' caller.
            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, operStatus, _deviceName, _deviceSerial, pageCount)

            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory report
                ' is not saved for this poll, and the error is logged with the same message as the
                ' detailed poll.
                WriteXMLData(deviceIp, community, versionText, vendorName, equipmentName, operStatus, timestamp)
                ' Unlike the detailed poll, stateText and detailText are stored without
                ' HexToString decoding.
                Call SaveInventoryReport(_deviceName, _deviceSerial, timestamp, vendorName, equipmentName, operStatus, deviceState, contador, color, stateText, detailText, deviceIp, serial, configValue1, configValue2)
            Catch ex As Exception
                'TCP
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento
            End Try

        Catch snex As SnmpException

            ' Only SnmpException is handled here. The entry is framed and timestamped like the
            ' others and persisted by GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError() ' GUARDA ERROS NA BASE DE DADOS DO Equipamento

        End Try

    End Sub

#End Region
End Class
