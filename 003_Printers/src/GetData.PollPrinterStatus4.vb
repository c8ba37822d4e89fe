' Polls one networked printer over SNMP and turns the answers into counter, supply and inventory
' records. A single Get request fetches eight values; these are read back by position and combined
' with many further single-value queries from QueryValueInt. The results are appended as delimited
' lines to _reportLines, which is shared with the rest of GetData. Each supply unit is then handed
' to QueryTonerLevels, and alerts, events, the XML output and the inventory report follow in that
' order. SNMP failures, and failures while writing the outputs, are recorded in _errorLog and
' flushed by GravaLogError rather than aborting the caller.
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.IO.Ports
Imports System.Text
Imports System.Management
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Net

Partial Public Class GetData

    'Monta a String dos Alertas
    'Arraylist de Retorno
    'Arraylist auxiliar
    'Variáveis para Alertas Genéricos


    'Rotina VB que coleta informações do Equipamento via SNMP
    'Parâmetros: Endereço de Rede (endereco), Comunidade (comunidade), Versão SNMP (versao)
    Private Sub PollPrinterStatus4(ByVal endereco As String, ByVal comunidade As String, ByVal versao As String, ByVal opcao As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught by this outer block. Any other exception, such
        ' as a failed CInt conversion or a missing response position, leaves the method and
        ' reaches the caller.
        Try

            'Variável para o Retorno do Request Pdu
            Dim operatorPdu As String
            'Variável utilizada no Request para diferenciação da Consulta
            Dim oidBase As String
            'Pdu
            Dim pduConsulta As SnmpSharpNet.Pdu
            'Variável com os Dados das Versões SNMP para conexão
            Dim resultado As Object
            'Variáveis Auxiliares
            Dim totalContador As Integer
            'Tempo de Início da Consulta
            Dim tempoLeitura As String
            ' Two timestamps are taken with different formats. tempoLeitura prefixes every report
            ' line and goes to the XML and inventory writers; dataLeitura is only passed to
            ' QueryTonerLevels.
            Dim dataLeitura As String

            'Define as Variáveis de Versão e Comunidade SNMP, conforme versão utilizada
            Dim comunidadeOctet As New SnmpSharpNet.OctetString(comunidade)
            ' The community string is wrapped once here. The SNMP version on parametros is set by
            ' the Select Case below, before the request is sent.
            Dim parametros As New SnmpSharpNet.AgentParameters(comunidadeOctet)

            ' Both values are read once and only forwarded, unchanged, to SaveInventoryReport at
            ' the end.
            Dim Toner_Hex As String = ResourceStrings.GetString(82443000)
            Dim tempo1_Hex As String = ResourceStrings.GetString(82437233)

            'Tempo de Leitura Snmp
            tempoLeitura = Format(Date.Now, ResourceStrings.GetString(82439080))

            'Tempo de Leitura Snmp
            dataLeitura = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both collections are class fields shared with other GetData methods, so anything
            ' left by a previous poll is discarded here. _detailLines is not written again in this
            ' method.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The configured version is upper-cased and trimmed before comparison, so letter case
            ' and surrounding spaces do not affect the match. If no case matches, parametros keeps
            ' its default version.
            Select Case versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    parametros.Version = SnmpVersion.Ver1
                    resultado = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    parametros.Version = SnmpVersion.Ver2
                    resultado = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    parametros.Version = SnmpVersion.Ver3
                    resultado = New SnmpV3Packet()
            End Select

            ' The request goes to UDP port 161 with a 2000 ms timeout and one retry. endereco must
            ' parse as an IP address for this to succeed.
            Dim targ As New SnmpSharpNet.IpAddress(endereco)
            Dim target1 As New UdpTarget(targ, 161, 2000, 1)

            ' All eight OIDs go out in one Get PDU. The response is read by position below (0 to
            ' 7), so the order of these Add calls must stay aligned with the indexes used when
            ' reading; reordering them silently swaps values.
            pduConsulta = New SnmpSharpNet.Pdu(PduType.Get)
            pduConsulta.VbList.Add(ResourceStrings.GetString(82401073))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82392063))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82391976))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82439209))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82436139))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82408234))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82436187))
            pduConsulta.VbList.Add(ResourceStrings.GetString(82436163))

            ' Close runs in Finally so the UDP socket is released even when Request throws. The
            ' exception still continues to the outer handler.
            Try
                resultado = target1.Request(pduConsulta, parametros)
            Finally
                target1.Close()
            End Try

            ' oidBase is not used for a query in this method. It is only forwarded to
            ' QueryTonerLevels, WriteXMLData and SaveInventoryReport.
            oidBase = ResourceStrings.GetString(82408263)

            ' Each value is read through a late-bound chain on resultado: a property, then an
            ' indexed property taking the response position, then a property whose value is
            ' converted with ToString. The member names come from resource strings. Position 0
            ' becomes operatorPdu, 1 tempo, 2 valor2, 3 serialnumber2, 4 tempos3, 5 totalContador,
            ' 6 Toner_cor and 7 Time.
            operatorPdu = CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim serialnumber As String = String.Empty
            Dim serialnumber2 As String = CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim valor2 As String = CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim tempo As String = CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' totalContador is the base for the black-page arithmetic below and is passed to every
            ' QueryTonerLevels call. Text at position 5 that is not numeric makes CInt throw, and
            ' that exception is not caught here.
            totalContador = CInt(CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three substrings are stripped from the raw text at position 6 before HexToString
            ' converts what remains. The same treatment is applied to position 7 on the next line.
            Dim Toner_cor As String = HexToString(CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Time As String = HexToString(CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' pagina3 stays String.Empty when the position-4 reading matches none of the five
            ' cases below. In that case an empty value reaches SaveInventoryReport.
            Dim pagina3 As String = String.Empty
            Dim tempos3 As String = CallByName(CallByName(CallByName(resultado, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Translates the position-4 reading into one of five fixed resource texts. This is an
            ' exact string comparison with no trimming or case folding.
            Select Case tempos3
                Case ResourceStrings.GetString(82437027)
                    pagina3 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    pagina3 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    pagina3 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    pagina3 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    pagina3 = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line shares the same prefix: device name, serial, read time and tempo,
            ' joined by one separator, followed by a label and a value. This first line carries
            ' the raw totalContador.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82436922) & totalContador)
            Dim iConfig As Integer = 0
            Dim tempoToner As Integer = 0
            Dim tempoPapel As Integer = 0
            Dim ig_Preto As Integer = 0
            Dim ig_PretoNivel As Integer = 0
            Dim tempoTonerPreto As Integer = 0
            Dim tempoImagemPreto As Integer = 0

            ''PRETO
            ig_PretoNivel = QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82408471)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409131))
            ' ig_Preto is the total counter minus the sum of two separately queried counters. For
            ' example, a total of 10000 with queries returning 2500 and 1500 gives ig_PretoNivel
            ' 4000 and ig_Preto 6000. The result goes negative if the two queries exceed the
            ' total.
            ig_Preto = totalContador - ig_PretoNivel

            ' Each term is its own SNMP round trip through QueryValueInt, so this line alone makes
            ' six requests. iConfig is the sum of the toner and paper figures; for example, 1200
            ' and 300 give 1500.
            tempoToner = QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409081)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82408883)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409047)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82408997)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409459)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409409))
            tempoPapel = QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409375)) + QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82408933))
            iConfig = tempoPapel + tempoToner

            ' Two more single queries. Their values are only reported and are not combined with
            ' anything else.
            tempoTonerPreto = QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409325))
            tempoImagemPreto = QueryValueInt(endereco, comunidade, versao, ResourceStrings.GetString(82409273))


            ' Seven lines with the same prefix, each carrying a different label and value. Their
            ' order here is the order they appear in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82443894) & ig_PretoNivel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82443870) & ig_Preto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82380239) & iConfig)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82380222) & tempoPapel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82380196) & tempoToner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82390642) & tempoImagemPreto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tempoLeitura & ResourceStrings.GetString(82438990) & tempo & ResourceStrings.GetString(82437485) & tempoTonerPreto)

            'K1 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, operatorPdu, oidBase, _deviceSerial, tempo)

            'K2 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, operatorPdu, oidBase, _deviceSerial, tempo)

            'K3 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, operatorPdu, oidBase, _deviceSerial, tempo)

            'K4 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, operatorPdu, oidBase, _deviceSerial, tempo)

            ' This call and the next three repeat the four colour calls above for a second kind of
            ' unit, each with its own three resource keys. Here the unit-kind argument from _dh is
            ' converted with CStr. Every call shares totalContador, ig_Preto, operatorPdu,
            ' oidBase, the serial and tempo from this poll.
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Cyan, operatorPdu, oidBase, _deviceSerial, tempo)
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Magenta, operatorPdu, oidBase, _deviceSerial, tempo)
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Yellow, operatorPdu, oidBase, _deviceSerial, tempo)
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Black, operatorPdu, oidBase, _deviceSerial, tempo)

            'K5 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Belt, _dh.Color_Na, operatorPdu, oidBase, _deviceSerial, tempo)

            'K6 - Konica
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Transfer_Unit, _dh.Color_Na, operatorPdu, oidBase, _deviceSerial, tempo)

            ' Last supply call. Like the two before it, it passes Color_Na, so the unit carries no
            ' colour.
            QueryTonerLevels(endereco, comunidade, versao, dataLeitura, totalContador, ig_Preto, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, operatorPdu, oidBase, _deviceSerial, tempo)

            'Insere Alertas na String
            Alertas = GetDeviceAlerts(endereco, comunidade, versao)
            'Insere Eventos em Tabela

            Eventos = _deviceEvents.GetDeviceAlerts(endereco, comunidade, versao, tempo, _deviceName, _deviceSerial, totalContador)
            ' Failures in these two calls are logged here and do not abort the poll. If
            ' WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory report
                ' is not written for this poll, and only the error block below runs.
                WriteXMLData(endereco, comunidade, versao, oidBase, operatorPdu, tempo, tempoLeitura)
                SaveInventoryReport(_deviceName, _deviceSerial, tempoLeitura, oidBase, operatorPdu, tempo, serialnumber, serialnumber2, pagina3, Time, Toner_cor, endereco, valor2, Toner_Hex, tempo1_Hex)
            Catch ex As Exception
                'Loga Erro de execução da rotina
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The error block is framed by the same separator line before and after. The
                ' middle lines are each timestamped and record the message key, the address and
                ' the exception text.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all five entries are appended, so the framed
                ' block is flushed as one unit.
                GravaLogError()
            End Try

        Catch snmpError As SnmpSharpNet.SnmpException
            'Mostra erro caso não consiga disparar o Snmp sem mudar as versões e comunidades

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Same five-line layout as the inner handler, with a different message key. It records
            ' SNMP failures from the request or from any of the later SNMP queries.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & endereco)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpError.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
