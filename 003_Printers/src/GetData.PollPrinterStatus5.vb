' Polls one printer over SNMP and turns the answers into report lines, supply-level records,
' alerts and saved output, in two near-identical variants. Each variant sends one Get request with
' eight entries and reads the eight returned values by position through late binding. It then
' derives the page counters from further QueryValueInt calls and hands the supplies to
' QueryTonerLevels. Both rely on class state: _reportLines and _detailLines are cleared first,
' _deviceName and _deviceSerial prefix every report line, and Alertas and Eventos are overwritten
' on every poll. The variant drops paginasantigas, sums two queries for TamanhoImpressora and uses
' other keys for the waste-toner call.
Imports SnmpSharpNet


Partial Public Class GetData


    ''' <summary>
    ''' Reads the first response, derives the mono and color counters, and queues six report lines
    ''' before querying supplies and alerts and calling the writers. Nothing is returned; results
    ''' leave only through class fields and the helpers called here. An SnmpException outside the
    ''' inner Try is logged by the outer handler and ends the poll without rethrowing.
    ''' </summary>
    Private Sub PollPrinterStatus5(ip As String, comunity As String, version As String, fastMode As Boolean)
        Try

            Dim versao_equipamento As String
            Dim inputX As Object
            Dim pdux As SnmpSharpNet.Pdu
            Dim DateAtual As String
            Dim contTotal As Integer
            Dim TotalCor As Integer
            Dim tipoEquipamento As String
            Dim modeloEquipamento As String
            Dim statusImpressora As String
            Dim Date_Print As String
            Dim StatusPrinter As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim version_ As String
            Dim paginasantigas As Integer
            Dim TotalMono As Integer
            Dim TamanhoImpressora As Integer
            Dim EventsFecth As Integer
            ' The community text becomes an OctetString so AgentParameters can carry it with the
            ' request sent below.
            Dim comunidade As New SnmpSharpNet.OctetString(comunity)
            param = New SnmpSharpNet.AgentParameters(comunidade)

            ' OkID and Error_Print are not used in this method except as the last two arguments of
            ' SaveInventoryReport.
            Dim OkID As String = ResourceStrings.GetString(82443000)
            Dim Error_Print As String = ResourceStrings.GetString(82437233)

            ' DateAtual stamps every report line and uses the same format as the error-log
            ' timestamps; Date_Print uses a second format and goes only to QueryTonerLevels.
            DateAtual = Format(Date.Now, ResourceStrings.GetString(82439080))
            Date_Print = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields, so clearing them here keeps lines from a previously
            ' polled device out of this device's report.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match ignore letter case and surrounding spaces;
            ' text matching none of the three cases leaves param.Version as AgentParameters set
            ' it. Only the version setting matters, because inputX is replaced by the result of
            ' Request below.
            version_ = version.ToUpper().Trim()
            Select Case version_
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    inputX = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    inputX = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    inputX = New SnmpV3Packet()
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(ip)
            ' Per the SnmpSharpNet UdpTarget constructor this targets the standard agent port 161
            ' with a 2000 ms timeout and one retry.
            Dim targetX As New UdpTarget(agentAddress, 161, 2000, 1)

            '  Pdu class used for all requests
            pdux = New Pdu(PduType.Get)

            ' Eight entries go into a single Get; their order fixes which position each value has
            ' when the response is read by index 0 through 7 below.
            pdux.VbList.Add(ResourceStrings.GetString(82401073))
            pdux.VbList.Add(ResourceStrings.GetString(82392063))
            pdux.VbList.Add(ResourceStrings.GetString(82391976))
            pdux.VbList.Add(ResourceStrings.GetString(82439209))
            pdux.VbList.Add(ResourceStrings.GetString(82436139))
            pdux.VbList.Add(ResourceStrings.GetString(82408234))
            pdux.VbList.Add(ResourceStrings.GetString(82436187))
            pdux.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' The Finally closes the UDP target even when Request throws, so the socket is
                ' released before the exception reaches the outer SnmpException handler.
                inputX = targetX.Request(pdux, param)
            Finally
                targetX.Close()
            End Try

            ' tipoEquipamento is a fixed resource string, not a value read from the device.
            tipoEquipamento = ResourceStrings.GetString(82408263)
            ' Each read walks three late-bound properties named by resource strings, the middle
            ' one indexed; the index picks one of the eight returned values. Here position 0 gives
            ' modeloEquipamento, and later lines use 1 to 7 for the other fields.
            modeloEquipamento = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' alertaEquipamento stays empty and is passed unchanged to SaveInventoryReport.
            Dim alertaEquipamento As String = String.Empty
            Dim eventoEquipamento As String = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim contador_atual As String = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            versao_equipamento = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt throws InvalidCastException if position 5 holds non-numeric text, and that
            ' exception is not of the type the outer handler catches.
            contTotal = CInt(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource-defined substrings are removed from the raw text before HexToString
            ' converts it; the same cleanup is applied to position 7 on the next line.
            Dim Device_id_ As String = HexToString(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim StatusEquipamento As String = HexToString(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            statusImpressora = String.Empty
            StatusPrinter = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Maps five device codes to five labels; a code outside those five leaves
            ' statusImpressora as the empty string set just above.
            Select Case StatusPrinter
                Case ResourceStrings.GetString(82437027)
                    statusImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressora = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line shares one layout: name, serial, DateAtual and versao_equipamento
            ' joined by the same separator, then a per-line label and a number. Here, if contTotal
            ' is 12000, the line ends with the counter label followed by 12000.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82436922) & contTotal)

            ' Counters start at zero so a failure partway through cannot leave values from an
            ' earlier call in these locals.
            paginasantigas = 0
            TotalCor = 0
            TotalMono = 0
            TamanhoImpressora = 0
            EventsFecth = 0

            ' TotalCor is the sum of five separate QueryValueInt lookups, all using the same ip,
            ' community and version as the first request.
            TotalCor = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408602)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408829)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408779)) +
                        QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408552)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408729))

            ' Mono is whatever the total counter holds beyond the color sum. For example,
            ' contTotal 12000 and TotalCor 4500 give TotalMono 7500; nothing clamps the result if
            ' the color sum exceeds the total.
            TotalMono = contTotal - TotalCor

            ' paginasantigas, TamanhoImpressora and EventsFecth each come from one QueryValueInt
            ' lookup; only the first of these is specific to this method.
            paginasantigas = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408518))
            TamanhoImpressora = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82409325))
            EventsFecth = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82409273))

            ' With the counter line above, the report holds six lines in fixed order: total, mono,
            ' color, paginasantigas, EventsFecth, TamanhoImpressora.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82443894) & TotalMono)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82443870) & TotalCor)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82380239) & paginasantigas)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82390642) & EventsFecth)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82437485) & TamanhoImpressora)

            'toners e residuos de tokens
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            ' Each QueryTonerLevels call, including the cyan one above, passes three resource keys
            ' plus a supply kind and color from _dh, along with contTotal, TotalCor and the device
            ' fields read earlier. The fifth call pairs _dh.Waste_Toner with _dh.Color_Na.
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)

            'Events - Codigo de erro

            Alertas = GetDeviceAlerts(ip, comunity, version)

            ''''geração dos eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunity, version, versao_equipamento, _deviceName, _deviceSerial, contTotal)

            ' Alertas and Eventos, assigned just above, are class members replaced on each poll.
            ' This inner Try catches any Exception, so an SnmpException raised inside WriteXMLData
            ' or SaveInventoryReport is logged here under the output header, not by the outer
            ' handler.
            Try

                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and only
                ' the log block below runs.
                WriteXMLData(ip, comunity, version, tipoEquipamento, modeloEquipamento, versao_equipamento, DateAtual)
                ''Gravando os XML's.
                SaveInventoryReport(_deviceName, _deviceSerial, DateAtual, tipoEquipamento, modeloEquipamento, versao_equipamento,
                         alertaEquipamento, eventoEquipamento, statusImpressora, StatusEquipamento, Device_id_, ip, contador_atual, OkID, Error_Print)

            Catch ex As Exception
                ' The log block is framed by the same separator line at start and end; between
                ' them are timestamped lines for the header, the ip and the exception message.
                ' GravaLogError is then called once for the whole block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


        Catch oEx As SnmpSharpNet.SnmpException
            ' Reached for SnmpException from the first Request and from helpers called outside the
            ' inner Try. It writes the same five-line block with its own header, and any other
            ' exception type propagates to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub


    ''' <summary>
    ''' Follows the same flow as PollPrinterStatus5 with three differences: no paginasantigas lookup
    ''' or report line, TamanhoImpressora summed from two lookups, and different resource keys for
    ''' the waste-toner supply. The first request, its eight entries and the position-based reads
    ''' are identical, so a change to one method's read order must be mirrored in the other.
    ''' </summary>
    Private Sub PollPrinterStatusVariant(ip As String, comunity As String, version As String, fastMode As Boolean)
        Try

            Dim versao_equipamento As String
            Dim inputX As Object
            Dim pdux As SnmpSharpNet.Pdu
            Dim contTotal As Integer
            Dim TotalCor As Integer
            Dim DateAtual As String
            Dim tipoEquipamento As String
            Dim modeloEquipamento As String
            Dim statusImpressora As String
            Dim Date_Print As String
            Dim StatusPrinter As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim version_ As String
            Dim TotalMono As Integer
            Dim TamanhoImpressora As Integer
            Dim EventsFecth As Integer
            Dim comunidade As New SnmpSharpNet.OctetString(comunity)
            param = New SnmpSharpNet.AgentParameters(comunidade)

            Dim OkID As String = ResourceStrings.GetString(82443000)
            Dim Error_Print As String = ResourceStrings.GetString(82437233)

            DateAtual = Format(Date.Now, ResourceStrings.GetString(82439080))
            Date_Print = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' As in the first method, clearing these shared lists keeps lines from the previous
            ' device out of this report.
            _reportLines.Clear()
            _detailLines.Clear()

            version_ = version.ToUpper().Trim()
            Select Case version_
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    inputX = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    inputX = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    inputX = New SnmpV3Packet()
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(ip)
            Dim targetX As New UdpTarget(agentAddress, 161, 2000, 1)

            '  Pdu class used for all requests
            pdux = New Pdu(PduType.Get)

            pdux.VbList.Add(ResourceStrings.GetString(82401073))
            pdux.VbList.Add(ResourceStrings.GetString(82392063))
            pdux.VbList.Add(ResourceStrings.GetString(82391976))
            pdux.VbList.Add(ResourceStrings.GetString(82439209))
            pdux.VbList.Add(ResourceStrings.GetString(82436139))
            pdux.VbList.Add(ResourceStrings.GetString(82408234))
            pdux.VbList.Add(ResourceStrings.GetString(82436187))
            pdux.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' Closing in Finally releases the target whether Request returns or throws.
                inputX = targetX.Request(pdux, param)
            Finally
                targetX.Close()
            End Try

            ' The eight positional reads below map to the same fields as in PollPrinterStatus5, so
            ' both methods report the same model, counter and status values for the same response.
            tipoEquipamento = ResourceStrings.GetString(82408263)
            modeloEquipamento = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim alertaEquipamento As String = String.Empty
            Dim eventoEquipamento As String = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim contador_atual As String = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            versao_equipamento = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            contTotal = CInt(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Device_id_ As String = HexToString(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim StatusEquipamento As String = HexToString(CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            statusImpressora = String.Empty
            StatusPrinter = CallByName(CallByName(CallByName(inputX, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case StatusPrinter
                Case ResourceStrings.GetString(82437027)
                    statusImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressora = ResourceStrings.GetString(82436943)
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82436922) & contTotal)

            ' paginasantigas is not declared here, so only four counters are reset.
            TotalCor = 0
            TotalMono = 0
            TamanhoImpressora = 0
            EventsFecth = 0

            ' Same five-lookup color sum as the first method, so TotalCor and TotalMono agree
            ' between both variants for the same device.
            TotalCor = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408602)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408829)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408779)) +
                        QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408552)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82408729))

            TotalMono = contTotal - TotalCor

            ' TamanhoImpressora adds a second lookup to the one the first method uses. For
            ' example, readings of 300 and 200 give 500.
            TamanhoImpressora = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82409325)) + QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82348623))
            EventsFecth = QueryValueInt(ip, comunity, version, ResourceStrings.GetString(82409273))

            ' With the counter line above this method queues five lines: total, mono, color,
            ' EventsFecth, TamanhoImpressora; the paginasantigas line of the first method is
            ' absent.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82443894) & TotalMono)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82443870) & TotalCor)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82390642) & EventsFecth)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAtual & ResourceStrings.GetString(82438990) & versao_equipamento & ResourceStrings.GetString(82437485) & TamanhoImpressora)

            'toners e residuos de tokens
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)
            ' The waste-toner call uses three resource keys different from the ones the first
            ' method uses, while keeping _dh.Waste_Toner and _dh.Color_Na.
            QueryTonerLevels(ip, comunity, version, Date_Print, contTotal, TotalCor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Waste_Toner, _dh.Color_Na, modeloEquipamento, tipoEquipamento, _deviceSerial, versao_equipamento)

            'Events - Codigo de erro

            Alertas = GetDeviceAlerts(ip, comunity, version)

            ''''geração dos eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunity, version, versao_equipamento, _deviceName, _deviceSerial, contTotal)

            ' Alertas and Eventos are replaced just above, as in the first method. An exception
            ' from either writer is logged here, and the poll then ends normally.
            Try

                ' If WriteXMLData throws, SaveInventoryReport does not run for this device.
                WriteXMLData(ip, comunity, version, tipoEquipamento, modeloEquipamento, versao_equipamento, DateAtual)
                ''Gravando os XML's.
                SaveInventoryReport(_deviceName, _deviceSerial, DateAtual, tipoEquipamento, modeloEquipamento, versao_equipamento,
                         alertaEquipamento, eventoEquipamento, statusImpressora, StatusEquipamento, Device_id_, ip, contador_atual, OkID, Error_Print)

            Catch ex As Exception
                ' The log block uses the same header and layout as the first method's output
                ' handler, so log entries from both variants look alike.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


        Catch oEx As SnmpSharpNet.SnmpException
            ' Same SnmpException block as the first method; exceptions of other types, such as a
            ' failed CInt, are not caught here.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub

End Class
