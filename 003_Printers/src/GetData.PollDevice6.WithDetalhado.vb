' Polls one printer over SNMP with SnmpSharpNet and turns its answers into report lines, detail
' lines and error-log entries held in class fields. PollDevice6 sends one Get request with fifteen
' OIDs and reads each answer by its position in the reply's variable-binding list. It then reads
' further counters one at a time through QueryValueInt. The same values then feed SaveSupplyLevel,
' the alert and event lookups, WriteXMLData and SaveInventoryReport. Failures in the supply step
' and in the XML/inventory step are logged by their own handlers so the poll goes on, while an
' SnmpException anywhere else ends it.
Imports System.Data.SqlClient
Imports System.Text
Imports SnmpSharpNet
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports System.Net.Mail
Imports System.Net
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.IO.Ports
Imports System.Data


Partial Public Class GetData

    'Variáveis privadas


    '***************************************************************************************************************************************
    '********************************************ROTINA RESPONSÁVEL PELA COLETA DE DADOS EM IMPRESSORAS UTILIZANDO PROTOCOLO SNMP COM SNMP.NET*************************
    '***************************************************************************************************************************************
    Private Sub PollDevice6(ip As String, comunidade As String, protocolo As String, detalhado As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level. Other exceptions raised outside
        ' the two inner handlers, such as a CInt failure on a counter below, leave this method and
        ' reach the caller.
        Try

            Dim resposta As Object
            Dim idEquipamento, dataHora As String
            Dim pdu As SnmpSharpNet.Pdu
            Dim statusTexto, statusCodigo As String
            Dim parametros As SnmpSharpNet.AgentParameters

            ' Holds the value at position 8 of the reply. It is written into every detail and
            ' report line and passed to SaveSupplyLevel and to the event lookup.
            Dim contadorPrincipal As Integer
            Dim descricao, modelo, protocoloSelecionado, leituraSuprimento, codigoSuprimento, tipoSuprimento As String

            Dim percentual As Integer
            Dim corSuprimento As String

            Dim comunidadeOctet As SnmpSharpNet.OctetString
            comunidadeOctet = New SnmpSharpNet.OctetString(comunidade)
            ' The community string becomes the credentials for the request; the Select below then
            ' sets the protocol version on these same parameters.
            parametros = New SnmpSharpNet.AgentParameters(comunidadeOctet)

            'Inicializa variáveis
            Dim serialPadrao As String = ResourceStrings.GetString(82439336)
            ' These two defaults are never changed here and are passed only to
            ' SaveInventoryReport.
            Dim statusPadrao As String = ResourceStrings.GetString(82437233)
            ' Two timestamps in different formats: dataHora goes into the report, detail and
            ' status lines, and dataHoraColeta only into SaveSupplyLevel.
            dataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataHoraColeta As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Limpa a arrayList toda vez antes de iniciar o processamento
            _reportLines.Clear()
            ' Both lists are class fields; clearing them first means they hold only lines from
            ' this poll before new ones are appended.
            _detailLines.Clear()

            protocoloSelecionado = protocolo.ToUpper.Trim
            ' The protocol text is upper-cased and trimmed, so values like " v2 " still match.
            ' Each case sets the SNMP version on parametros. The packet object assigned here is
            ' replaced by the result of target.Request below.
            Select Case protocoloSelecionado
                Case ResourceStrings.GetString(82414588)
                    'Coleta de dados utilizando o protocolo SNMP v1
                    parametros.Version = SnmpVersion.Ver1
                    'Define o tipo de pacote que será processado ao se conectar com o servidor SNMP, que será o padrão V1
                    resposta = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    'Coleta de dados utilizando o protocolo SNMP v2
                    parametros.Version = SnmpVersion.Ver2
                    'Define o tipo de pacote que será processado ao se conectar com o servidor SNMP, para essa versão será SNMPv2
                    resposta = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    'Coleta de dados utilizando o protocolo SNMP v3
                    parametros.Version = SnmpVersion.Ver3
                    'Define o tipo de pacote que será processado ao se conectar com o servidor SNMP, para essa versão será SNMPv3
                    resposta = New SnmpV3Packet
            End Select

            'Define o endereço IP, Porta e  configurações de time-out e de retentativas de resposta.
            Dim target As SnmpSharpNet.UdpTarget
            Dim ipSnmp As SnmpSharpNet.IpAddress
            ipSnmp = New SnmpSharpNet.IpAddress(ip)
            ' Port 161 is the standard SNMP agent port. The timeout is 2000 ms with one retry, so
            ' an unreachable device gives up after about two tries.
            target = New SnmpSharpNet.UdpTarget(CType(ipSnmp, System.Net.IPAddress), 161, 2000, 1)
            'Pdu é uma clase que representa a criação e definição de um PDU SNMP a ser processado pelo servidor SNMP com as configurações de acesso definidas.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The order of these Add calls fixes the index of each answer in resposta.Pdu.VbList
            ' (first = 0, last = 14). Inserting or removing an OID here shifts every VbList(n)
            ' read below.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82326636))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82329601))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82326999))
            pdu.VbList.Add(ResourceStrings.GetString(82326957))
            pdu.VbList.Add(ResourceStrings.GetString(82326915))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))


            'Envia o PDU através do target para o servidor SNMP e obtem o valor de resposta, ou seja, executa a requisição no servidor SNMP.
            Try
                ' A timeout or protocol error raises an SnmpException, which skips everything
                ' below and goes to the outer handler.
                resposta = target.Request(pdu, parametros)
            Finally
                ' The Finally closes the UDP target even when Request throws, so the socket is
                ' released before the exception moves on.
                target.Close()
            End Try

            ' Index 0 gives the description, while modelo is a fixed resource text and is not read
            ' from the device.
            descricao = resposta.Pdu.VbList(0).Value.ToString
            modelo = ResourceStrings.GetString(82326873)
            Dim valorOid1 As String = resposta.Pdu.VbList(1).Value.ToString
            Dim valorOid2 As String = resposta.Pdu.VbList(2).Value.ToString

            statusTexto = String.Empty
            statusCodigo = resposta.Pdu.VbList(3).Value.ToString
            ' Maps the device's status code to a display text. A code that matches none of the
            ' five cases leaves statusTexto empty, and that empty text is what SaveInventoryReport
            ' receives.
            Select Case statusCodigo
                Case ResourceStrings.GetString(82437027)
                    statusTexto = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusTexto = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusTexto = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusTexto = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusTexto = ResourceStrings.GetString(82436943)
            End Select

            ' Index 4 gives the equipment identifier that appears in every report and detail line
            ' and in the event lookup.
            idEquipamento = resposta.Pdu.VbList(4).Value.ToString
            Dim valorOid5 As String = resposta.Pdu.VbList(5).Value.ToString
            ' A fixed resource substring is removed from the raw value before HexToString converts
            ' it; positions 6 and 7 are handled the same way.
            Dim valorOid6 As String = HexToString(resposta.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valorOid7 As String = HexToString(resposta.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The four counters at positions 8–11 must be numeric text; CInt raises
            ' InvalidCastException otherwise, and the outer handler does not catch that.
            contadorPrincipal = CInt(resposta.Pdu.VbList(8).Value.ToString)
            Dim contadorOid9 As Integer = CInt(resposta.Pdu.VbList(9).Value.ToString)
            Dim contadorOid10 As Integer = CInt(resposta.Pdu.VbList(10).Value.ToString)
            Dim contadorOid11 As Integer = CInt(resposta.Pdu.VbList(11).Value.ToString)

            ' Each report line has the form device name, serial, timestamp and equipment id joined
            ' by one separator, then a per-counter resource text, then the value. Only the label
            ' text and the value differ between these lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82436922) & CStr(contadorPrincipal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82437538) & CStr(contadorOid9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82437526) & CStr(contadorOid10))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82437485) & CStr(contadorOid11))

            'Dessa forma conseguimos obter informações de diversos dados a partir de OIDs utilizando a instrução QueryValueInt para receber os valores
            Dim valorContador1 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82333348))
            Dim valorContador2 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332384))
            Dim valorContador3 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332620))
            Dim valorContador4 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332660))
            Dim valorContador5 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332580))
            Dim valorContador6 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332540))
            Dim valorContador7 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332500))
            Dim valorContador8 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332460))
            Dim valorContador9 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332420))
            Dim valorContador10 As Integer = QueryValueInt(ip, comunidade, protocolo, ResourceStrings.GetString(82332892))

            ' These ten lines follow the same layout as the four above, one line per QueryValueInt
            ' result.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82437499) & CStr(valorContador1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82379870) & CStr(valorContador2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82395569) & CStr(valorContador3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82392937) & CStr(valorContador4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82332721) & CStr(valorContador5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82395528) & CStr(valorContador6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82377512) & CStr(valorContador7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82323044) & CStr(valorContador8))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82330087) & CStr(valorContador9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82330058) & CStr(valorContador10))

            Try
                ' Position 12 gives the supply reading; positions 13 and 14 give the maximum and
                ' current level used for the percentage.
                leituraSuprimento = resposta.Pdu.VbList(12).Value.ToString
                ' The supply code and description stay empty and are written that way into the
                ' detail line and SaveSupplyLevel.
                codigoSuprimento = String.Empty
                Dim descricaoSuprimento As String = String.Empty
                tipoSuprimento = _dh.Toner
                Dim nivelAtual As Integer = CInt(resposta.Pdu.VbList(14).Value.ToString)
                Dim nivelMaximo As Integer = CInt(resposta.Pdu.VbList(13).Value.ToString)
                ' Integer "/" in Visual Basic gives a Double, and CInt rounds to even: current 450
                ' over maximum 1000 gives 0.45 × 100 = 45, while 1 over 8 gives 12.5, which
                ' becomes 12. A maximum of 0 gives a non-finite value, CInt throws, and the Catch
                ' below logs it instead of saving.
                percentual = CInt(CInt(resposta.Pdu.VbList(14).Value.ToString) / CInt(resposta.Pdu.VbList(13).Value.ToString) * 100)
                corSuprimento = _dh.Color_Black
                ' Unlike the report lines, the detail line joins every field with the same
                ' separator: identity, timestamp, id, main counter, supply reading, code,
                ' description, type, percentage and color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & idEquipamento & ResourceStrings.GetString(82438990) & CStr(contadorPrincipal) & ResourceStrings.GetString(82438990) & leituraSuprimento & ResourceStrings.GetString(82438990) & codigoSuprimento & ResourceStrings.GetString(82438990) & descricaoSuprimento & ResourceStrings.GetString(82438990) & tipoSuprimento & ResourceStrings.GetString(82438990) & CStr(percentual) & ResourceStrings.GetString(82438990) & corSuprimento)
                ' Runs only if every conversion above succeeded, so a supply level is saved only
                ' together with its detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHoraColeta, descricao, modelo, idEquipamento, tipoSuprimento, corSuprimento, leituraSuprimento, contadorPrincipal, codigoSuprimento, percentual)

            Catch ex3 As Exception

                ' Each error block is framed by the same separator entry. The two timestamped
                ' lines hold a fixed message and the exception text, and GravaLogError is then
                ' called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex3.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' After the error is logged the method continues, so a bad supply reading does not
                ' stop the alert, XML and inventory steps.
                GravaLogError()

            End Try


            '****************************************************************************************************************************
            'Verifica os alertas que o equipamento possui
            Alertas = GetDeviceAlerts(ip, comunidade, protocolo)

            ' This call sits outside the inner handlers. Only an SnmpException from it is caught,
            ' by the outer handler, which then skips the XML and inventory steps.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidade, protocolo, idEquipamento, _deviceName, _deviceSerial, contadorPrincipal)

            Try
                ' Both calls share one handler, so if WriteXMLData throws, SaveInventoryReport is
                ' skipped for this device.
                WriteXMLData(ip, comunidade, protocolo, modelo, descricao, idEquipamento, dataHora)
                ' Many string values go to the inventory record here; valorOid1, valorOid2,
                ' valorOid5, valorOid6 and valorOid7 appear nowhere else.
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, modelo, descricao, idEquipamento, valorOid5, valorOid2, statusTexto, valorOid6, valorOid7, ip, valorOid1, serialPadrao, statusPadrao)

            Catch ex3 As Exception

                ' Same block layout as the supply error, with a different fixed message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex3.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try
            '****************************************************************************************************************************


        Catch ex2 As SnmpSharpNet.SnmpException

            ' Unlike the other blocks, this one also logs the device IP on its own line, so the
            ' failing printer can be identified from the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' After logging, the method returns without the supply, alert or inventory steps that
            ' had not yet run. Lines already added to _reportLines stay in the list.
            GravaLogError()


        End Try

    End Sub

End Class
