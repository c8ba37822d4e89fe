' Polls one printer over SNMP with a single Get request of 35 variable bindings, then reads extra
' counters from fixed lines of the printer's web page, then turns four toner, four drum and one
' fuser reading into percentages. Results go into the shared lists _reportLines and _detailLines,
' which are cleared first, and each supply is also passed to SaveSupplyLevel. After that it
' gathers alerts and events, writes the XML and saves the inventory record. The web, supply and
' save stages each have their own Try that logs to _errorLog and calls GravaLogError, so a failure
' in one does not stop the next; the outer handler catches only SnmpException.
Imports System.Data.Odbc
Imports System.Net
Imports System.Text
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' Rotina utilizada para buscar informações via protocolo SNMP
    ''' </summary>
    ''' <param name="Ip">Informe o IP do dispositivo a ser interrogado</param>
    ''' <param name="Community">Informe o community do dispositivo a ser interrogado</param>
    ''' <param name="Version">Informe a versão SNMP que será utilizada</param>
    Private Sub PollPrinterSupplies(ByVal Ip As String, ByVal Community As String, ByVal Version As String, ByVal Tipo_Pesquisa As Boolean)
        Try
            ' Typed as Object so one variable can hold a V1, V2 or V3 packet, with members such as
            ' Pdu resolved late-bound at run time. The packet created in the version Select Case
            ' is replaced by the response that Target.Request returns.
            Dim SnmpPacket               As Object                  'Pacote Informação SNMP
            Dim Pdu                      As SnmpSharpNet.Pdu        'Pdu
            Dim Imp_Tipo_Dispositivo     As String
            ' Holds the pieces of a raw supply name after the '@' split: element 0 is the supply
            ' name and element 1 is the capacity text kept in arrayCapacidades.
            Dim Name_Printer_Array()     As String  'Variável Utilizada para separar o Nome do Suprimento
            Dim Toner_Name_Array         As String
            Dim arrayCapacidades         As String
            ' Capacity and current level are reused by all nine supply blocks; each block
            ' overwrites both before computing its own percentage.
            Dim Toner_Capacidade         As Integer        'Capacidade do Toner
            Dim Toner_Atual              As Integer
            Dim Toner_Cor                As String
            Dim Toner_Descricao          As String         'Descrição do Item que está sendo pesquisado
            Dim Data_Hora_Atual          As String         'Data atual
            Dim Toner_tipo               As String
            Dim Imp_Contador             As Integer        'Contador de Vida da Impressora
            Dim Impressora_Modelo        As String         'Modelo da impressora
            Dim Impressora_Fabricante    As String
            Dim Data_Hora_Coleta         As String
            Dim Pagina_Web()             As String
            Dim Obs                      As String
            ' Receives the colour total from the web page and is the counter passed to
            ' SaveSupplyLevel for the cyan, magenta and yellow toners and drums.
            Dim Contador_Color           As Integer
            Dim Impressora_Status        As String         'Status da Impressora
            Dim Parameter                As SnmpSharpNet.AgentParameters
            Dim Descricao()              As String         'Descrição do Dispositivo
            Dim My_Count                 As Integer        'Contador Generico
            Dim Imp_TotalColor           As Integer
            Dim CommunityUser            As SnmpSharpNet.OctetString
            Dim Target                   As SnmpSharpNet.UdpTarget  'Endereço alvo do protocolo SNMP - Endereço IP

            ' The community text becomes the OctetString that AgentParameters sends with the
            ' request; the SNMP version is set on the same Parameter object below.
            CommunityUser = New SnmpSharpNet.OctetString(Community)
            Parameter = New SnmpSharpNet.AgentParameters(CommunityUser)
            ' Both additional-information texts are fixed resources, not values from the device,
            ' and are only passed through to SaveInventoryReport at the end.
            Dim Info_Adicional1 As String = ResourceStrings.GetString(82443000)
            Dim Info_Adicional2 As String = ResourceStrings.GetString(82437233)
            'Inicializa as datas da coleta
            Data_Hora_Atual = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Two timestamps are taken from separate DateTime.Now calls with different resource
            ' formats. Data_Hora_Atual goes into the report and detail lines, the XML and the
            ' inventory record; Data_Hora_Coleta is used only for SaveSupplyLevel.
            Data_Hora_Coleta = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpa Lista de Dispositivos
            _reportLines.Clear()

            'Limpa Lista de Toners
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces do not matter. If no case matches, Parameter.Version keeps the
            ' value set by the AgentParameters constructor.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parameter.Version = SnmpSharpNet.SnmpVersion.Ver1
                    SnmpPacket = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parameter.Version = SnmpSharpNet.SnmpVersion.Ver2
                    SnmpPacket = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parameter.Version = SnmpSharpNet.SnmpVersion.Ver3
                    SnmpPacket = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim IP_Address        As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(Ip)
            ' Port 161 is the standard SNMP agent port; UdpTarget waits 2000 ms per attempt and
            ' makes 1 retry.
            Target = New SnmpSharpNet.UdpTarget(IP_Address, 161, 2000, 1)
            'Este objeto Pdu, ou Protocol Data Unit, será utilizado para fazer as requisições SNMP
            Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            'Caminhos para dados do dispositivo
            Pdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' With the Add just above, these six OIDs become response indices 0 to 5, which the
            ' parsing below reads by position: 0 the description split on ';', 1 the device type,
            ' 2 the description text, 3 the serial, 4 the status code and 5 the life counter.
            ' Inserting or reordering any Add shifts every index after it.
            Pdu.VbList.Add(ResourceStrings.GetString(82392063))
            Pdu.VbList.Add(ResourceStrings.GetString(82391976))
            Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu.VbList.Add(ResourceStrings.GetString(82439184))

            'Caminhos para toners, tambores e fusor: nome, capacidade máxima e capacidade atual
            Pdu.VbList.Add(ResourceStrings.GetString(82439468))
            ' Together with the Add above, these 27 OIDs fill indices 6 to 32 in groups of three
            ' (name, maximum capacity, current level): toners cyan, magenta, yellow and black
            ' start at 6, 9, 12 and 15, drums in the same colour order at 18, 21, 24 and 27, and
            ' the fuser at 30.
            Pdu.VbList.Add(ResourceStrings.GetString(82439425))
            Pdu.VbList.Add(ResourceStrings.GetString(82439906))
            Pdu.VbList.Add(ResourceStrings.GetString(82439879))
            Pdu.VbList.Add(ResourceStrings.GetString(82439832))
            Pdu.VbList.Add(ResourceStrings.GetString(82439805))
            Pdu.VbList.Add(ResourceStrings.GetString(82439774))
            Pdu.VbList.Add(ResourceStrings.GetString(82439731))
            Pdu.VbList.Add(ResourceStrings.GetString(82439700))
            Pdu.VbList.Add(ResourceStrings.GetString(82398913))
            Pdu.VbList.Add(ResourceStrings.GetString(82402605))
            Pdu.VbList.Add(ResourceStrings.GetString(82398855))
            Pdu.VbList.Add(ResourceStrings.GetString(82398882))
            Pdu.VbList.Add(ResourceStrings.GetString(82402574))
            Pdu.VbList.Add(ResourceStrings.GetString(82398808))
            Pdu.VbList.Add(ResourceStrings.GetString(82403043))
            Pdu.VbList.Add(ResourceStrings.GetString(82403012))
            Pdu.VbList.Add(ResourceStrings.GetString(82402969))
            Pdu.VbList.Add(ResourceStrings.GetString(82402938))
            Pdu.VbList.Add(ResourceStrings.GetString(82402911))
            Pdu.VbList.Add(ResourceStrings.GetString(82402864))
            Pdu.VbList.Add(ResourceStrings.GetString(82404748))
            Pdu.VbList.Add(ResourceStrings.GetString(82404705))
            Pdu.VbList.Add(ResourceStrings.GetString(82404674))
            Pdu.VbList.Add(ResourceStrings.GetString(82404647))
            Pdu.VbList.Add(ResourceStrings.GetString(82405115))
            Pdu.VbList.Add(ResourceStrings.GetString(82405087))

            'Caminhos para nome e status da impressora
            Pdu.VbList.Add(ResourceStrings.GetString(82436187))
            ' With the Add above, these land at indices 33 (printer name) and 34 (status text),
            ' both decoded by HexToString after stripping.
            Pdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' All 35 bindings go out in one Get, so one round trip serves the whole method.
                ' Target is closed in Finally even when Request throws; the exception then leaves
                ' this inner Try and only an SnmpException is handled by the outer catch.
                SnmpPacket = Target.Request(Pdu, Parameter)
            Finally
                Target.Close()
            End Try

            ' The manufacturer is a fixed resource text, not a value read from the printer.
            Impressora_Fabricante = ResourceStrings.GetString(82402837)

            ' The value at index 0 is split on ';': for "ModelA;SysInfo", Descricao(0) is "ModelA"
            ' and Descricao(1) is "SysInfo". A value with no ';' makes Descricao(1) throw
            ' IndexOutOfRangeException, which the outer handler does not catch, so it reaches the
            ' caller.
            Descricao = SnmpPacket.Pdu.VbList(0).Value.ToString().Split(";"c)

            'Variaveis para dispositivos
            Impressora_Modelo = Descricao(0)
            Dim Dados_Sistema As String = Descricao(1)

            ' Serial, description and device type come from indices 3, 2 and 1 and are kept as
            ' text.
            Dim Impressora_Serial As String = SnmpPacket.Pdu.VbList(3).Value.ToString()
            Dim Impressora_Descricao As String = SnmpPacket.Pdu.VbList(2).Value.ToString()
            Imp_Tipo_Dispositivo = SnmpPacket.Pdu.VbList(1).Value.ToString()
            ' CInt parses the life counter text; non-numeric text throws InvalidCastException,
            ' which is not caught in this method. The value is reused in every detail line, as
            ' My_Count and for the fuser record.
            Imp_Contador = CInt(SnmpPacket.Pdu.VbList(5).Value.ToString())    'Contador de Vida
            ' The three Replace calls remove three resource-defined substrings from the raw value
            ' before HexToString decodes the rest into the printer name. The status at index 34
            ' goes through the same three strips.
            Dim Print_Name As String = HexToString(SnmpPacket.Pdu.VbList(33).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Impressora_StrStatus As String = HexToString(SnmpPacket.Pdu.VbList(34).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Obs starts empty, so a status code matching none of the cases below leaves the
            ' observation blank in the inventory record.
            Obs = String.Empty

            Impressora_Status = SnmpPacket.Pdu.VbList(4).Value.ToString()

            ' The status value from index 4 is compared as text against five resource codes, each
            ' match choosing its own observation text; only exact string equality selects a case.
            Select Case Impressora_Status
                Case ResourceStrings.GetString(82437027)
                    Obs = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Obs = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Obs = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Obs = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Obs = ResourceStrings.GetString(82436943)
            End Select

            ' Fields are joined with the separator from resource 82438990: device name, serial,
            ' timestamp and device type, then a label resource and the life counter. _deviceName
            ' and _deviceSerial are class fields not assigned in this method, not values from the
            ' SNMP reply.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82436922) & Imp_Contador)

            ' My_Count keeps the life counter for the black toner and black drum records, while
            ' the colour records use Contador_Color and the fuser uses Imp_Contador.
            My_Count = Imp_Contador

            '----------------------------------------------------------------------------------------------------------------------
            'Rotina que Busca os Contadores na Página Web da Impressora
            '----------------------------------------------------------------------------------------------------------------------
            Try
                ' The page comes from Web_Request with a URL built from a resource prefix, the IP
                ' and a resource suffix, plus a second resource argument, and is split on carriage
                ' return only. Counters are taken from fixed page elements 18, 36, 38, 39, 40, 60,
                ' 78, 41 and 93, so any change in page layout moves every value. A line feed after
                ' a CR stays at the start of the next element.
                Pagina_Web = Web_Request(ResourceStrings.GetString(82381403) & Ip & ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)).Split(ControlChars.Cr)

                ' A missing element or non-numeric text throws here or at any later CInt; control
                ' jumps to the catch, report lines already added stay in _reportLines and the
                ' remaining counters are skipped.
                Dim Contador_Linha18 As Integer = CInt(Pagina_Web(18))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82443894) & Contador_Linha18)

                ' The total from page element 36 is copied into Contador_Color. If this stage
                ' fails before the copy, Contador_Color keeps its Integer default of 0 for the
                ' colour supply records.
                Imp_TotalColor = CInt(Pagina_Web(36))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82443870) & Imp_TotalColor)
                Contador_Color = Imp_TotalColor

                Dim Contador_Linha38 As Integer = CInt(Pagina_Web(38))
                ' Each counter follows the same pattern: its report line repeats the device prefix
                ' and adds its own label resource before the value.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82437538) & Contador_Linha38)

                Dim Contador_Linha39 As Integer = CInt(Pagina_Web(39))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82437526) & Contador_Linha39)

                Dim Contador_Linha40 As Integer = CInt(Pagina_Web(40))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82437499) & Contador_Linha40)

                Dim Contador_Linha60 As Integer = CInt(Pagina_Web(60))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82380222) & Contador_Linha60)

                Dim Contador_Linha78 As Integer = CInt(Pagina_Web(78))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82380196) & Contador_Linha78)

                ' Element 41 is read after 78, so the report lines follow the order of these
                ' statements, not the page order.
                Dim Contador_Linha41 As Integer = CInt(Pagina_Web(41))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82406371) & Contador_Linha41)

                Dim Contador_Linha93 As Integer = CInt(Pagina_Web(93))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82437485) & Contador_Linha93)
            Catch ex As Exception
                ' The log block is framed by the same resource line before and after and records a
                ' time-stamped message, the IP and the exception message before GravaLogError is
                ' called. Execution then continues with the supply stage.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            '----------------------------------------------------------------------------------------------------------------------
            'Rotina que Busca o Status dos Toners, Tambores e Fusores
            '----------------------------------------------------------------------------------------------------------------------
            Try

                'Toner Cyan-------------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Index 6 holds the cyan toner name; one resource substring is replaced by another
                ' before splitting on '@', giving the name in element 0 and the capacity text in
                ' element 1, both trimmed. If the result has no '@', element 1 throws and the
                ' catch abandons this and every later supply.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                ' Maximum and current levels come from indices 7 and 8 and must parse as integers.
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(7).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(8).Value.ToString())
                ' Toner_tipo is set empty in every supply block, so its field in each detail line
                ' is blank.
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Cyan
                Toner_Descricao = _dh.Toner

                ' The percentage uses floating-point division and CInt then rounds half to even:
                ' 3000 of 8000 gives 37.5, rounded to 38; 2250 of 5000 gives exactly 45. A zero
                ' capacity yields Infinity or NaN, CInt throws OverflowException and control goes
                ' to the catch. A negative reading gives a negative result, e.g. -3 of 100 is -3.
                ' The line carries name, serial, timestamp, type, life counter, supply name,
                ' capacity text, type, description, percentage and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                ' The same percentage is recomputed for SaveSupplyLevel, which receives
                ' Data_Hora_Coleta and Contador_Color rather than the timestamp and counter of the
                ' detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Toner Magenta----------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(9).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Magenta repeats the cyan steps on indices 9 to 11.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(10).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(11).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Magenta
                Toner_Descricao = _dh.Toner

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Toner Yellow-----------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(12).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Yellow uses indices 12 to 14.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(13).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(14).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Yellow
                Toner_Descricao = _dh.Toner

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Toner Black------------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Black toner uses indices 15 to 17.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(16).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(17).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Black
                Toner_Descricao = _dh.Toner

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                ' Unlike the colour toners, the black toner record passes My_Count, the life
                ' counter, instead of Contador_Color.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, My_Count, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                '----------------------------------------------------------------------------------------------------------------------
                'Rotina que Busca o status dos Tambores da Impressora

                'Tambor Cyan------------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(18).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' The drum blocks use the same layout from index 18 (name 18, capacity 19, level
                ' 20), with the drum description in place of the toner description.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(19).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(20).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Cyan
                Toner_Descricao = _dh.Drum_Photoconductor

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Tambor Magenta---------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(21).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Magenta drum: indices 21 to 23.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(22).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(23).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Magenta
                Toner_Descricao = _dh.Drum_Photoconductor

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Tambor Yellow----------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(24).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Yellow drum: indices 24 to 26.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(25).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(26).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Yellow
                Toner_Descricao = _dh.Drum_Photoconductor

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Contador_Color, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                'Tambor Black-----------------------------------------------------------------------
                Name_Printer_Array = SnmpPacket.Pdu.VbList(27).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' Black drum: indices 27 to 29.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(28).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(29).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Black
                Toner_Descricao = _dh.Drum_Photoconductor

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                ' As with the black toner, the black drum record uses My_Count rather than
                ' Contador_Color.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, My_Count, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

                '-----------------------------------------------------------------------------------------------------------
                'Rotina para Buscar Status Fusor

                Name_Printer_Array = SnmpPacket.Pdu.VbList(30).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' The fuser reads indices 30 to 32 and is recorded with the colour value Color_Na.
                Toner_Name_Array = Name_Printer_Array(0).Trim
                arrayCapacidades = Name_Printer_Array(1).Trim
                Toner_Capacidade = CInt(SnmpPacket.Pdu.VbList(31).Value.ToString())
                Toner_Atual = CInt(SnmpPacket.Pdu.VbList(32).Value.ToString())
                Toner_tipo = String.Empty
                Toner_Cor = _dh.Color_Na
                Toner_Descricao = _dh.Fuser

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora_Atual & ResourceStrings.GetString(82438990) & Imp_Tipo_Dispositivo & ResourceStrings.GetString(82438990) & Imp_Contador & ResourceStrings.GetString(82438990) & Toner_Name_Array & ResourceStrings.GetString(82438990) & arrayCapacidades & ResourceStrings.GetString(82438990) & Toner_tipo & ResourceStrings.GetString(82438990) & Toner_Descricao & ResourceStrings.GetString(82438990) & CInt(Toner_Atual / Toner_Capacidade * 100) & ResourceStrings.GetString(82438990) & Toner_Cor)
                ' The fuser record passes Imp_Contador, which holds the same value as My_Count
                ' because neither changes after the copy.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Coleta, Impressora_Modelo, Impressora_Fabricante, Imp_Tipo_Dispositivo, Toner_Descricao, Toner_Cor, Toner_Name_Array, Imp_Contador, arrayCapacidades, CInt(Toner_Atual / Toner_Capacidade * 100))

            Catch ex As Exception
                ' One catch covers all nine supply blocks, so detail lines added before the
                ' failure remain while later blocks are skipped. This log also records the model
                ' and the IP joined by a resource separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82404968))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Impressora_Modelo & ResourceStrings.GetString(82414481) & Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alerts and events are gathered after the supply stage and outside any inner Try, so
            ' only an SnmpException from either call is handled in this method.
            Alertas = GetDeviceAlerts(Ip,
                                      Community,
                                      Version)

            ' Eventos comes from the _deviceEvents object, a different receiver from the
            ' unqualified GetDeviceAlerts above, and also receives the device type, name, serial
            ' and life counter; both results go to variables not declared in this method.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip,
                                                    Community,
                                                    Version,
                                                    Imp_Tipo_Dispositivo,
                                                    _deviceName,
                                                    _deviceSerial,
                                                    Imp_Contador)

            '--------------------------------------------------------------------------------------------------------------------
            ' Rotina que grava as informações coletadas pela DLL
            '--------------------------------------------------------------------------------------------------------------------

            Try
                ' The XML is written before the printer record. If WriteXMLData throws,
                ' SaveInventoryReport is skipped for this device.
                WriteXMLData(Ip,
                             Community,
                             Version,
                             Impressora_Fabricante,
                             Impressora_Modelo,
                             Imp_Tipo_Dispositivo,
                             Data_Hora_Atual)

                'MONTA LISTA DE IMPRESSORAS---------------------------------------------------------------------------------
                SaveInventoryReport(_deviceName,
                                   _deviceSerial,
                                   Data_Hora_Atual,
                                   Impressora_Fabricante,
                                   Impressora_Modelo,
                                   Imp_Tipo_Dispositivo,
                                   Dados_Sistema,
                                   Impressora_Serial,
                                   Obs,
                                   Impressora_StrStatus,
                                   Print_Name,
                                   Ip,
                                   Impressora_Descricao,
                                   Info_Adicional1,
                                   Info_Adicional2)

            Catch ex As Exception
                ' Logged when WriteXMLData or SaveInventoryReport throws, with the IP and
                ' exception message; the report and detail lists already built are left as they
                ' are.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException reaches this handler, logged with the same message resource as
            ' the web-counter catch. Because both lists were cleared at the start, they hold only
            ' the lines added before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub

End Class
