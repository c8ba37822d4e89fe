' Three collectors each read one networked printer over SNMP and turn the readings into delimited
' report lines, supply-level records, alert data, XML output and an inventory record. Each one
' clears the shared _reportLines and _detailLines buffers, reads values through QueryValueText and
' QueryValueInt with the IP, community and version it was given, and builds lines that start with
' _deviceName, _deviceSerial, a formatted timestamp and the identification value. The same values
' then go to the save and alert helpers. CollectDeviceData11 records one toner level itself, while
' the other two pass each supply to RecordSupplyLevels. In every method WriteXMLData runs before
' SaveInventoryReport, and CollectDeviceData11 alone writes an SnmpException to _errorLog.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Sends one SNMP Get request and then reads each field with a separate helper query, producing
    ''' one report line, one detail line, one supply record, alert data, XML output and an inventory
    ''' record. Only SnmpException is caught at the outer level. Any other exception type raised
    ''' outside the two inner Try blocks goes back to the caller, and whatever lines were already
    ''' added stay in the shared buffers.
    ''' </summary>
    Private Sub CollectDeviceData11(ByVal Endereco_IP As String, ByVal Comunidade As String, ByVal Versao_Snmp As String, ByVal IsHomolog As Boolean)

        Try
            'Log Debug
            _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82443804))

            Dim request As Pdu, StatusTexto As String, Identificacao As String, StatusCodigo As String
            Dim AgentParam As AgentParameters
            Dim DateNow As String
            Dim Num_Paginas_impressas As Integer
            Dim Model As String, Marca As String, DescricaoToner As String
            Dim NivelToner As Integer

            'Atribui o valor de string informada na community para a variável OctetString
            Dim community As New OctetString(Comunidade)

            'Cria um objeto do tipo AgentParameters para setar a versão de SNMP e a communitystring 
            AgentParam = New AgentParameters(community)

            ' Info_Extra1 and Info_Extra2 use different keys from the other two collectors. They
            ' are passed on unchanged to SaveInventoryReport.
            Dim Info_Extra1 As String = ResourceStrings.GetString(82439336)
            Dim Info_Extra2 As String = ResourceStrings.GetString(82439333)

            'Coleta Data do Sistema
            DateNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' NumSerie_XML uses a different format pattern from DateNow and goes only to
            ' SaveSupplyLevel, not to the text lines. The two Format calls read the clock
            ' separately.
            Dim NumSerie_XML As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpar array.
            _reportLines.Clear()
            ' Both buffers are class-level fields shared with the other collectors, so clearing
            ' them here drops whatever an earlier device left behind before this device's lines
            ' are added.
            _detailLines.Clear()

            ' The setting is upper-cased and trimmed before the comparison, so lowercase or padded
            ' input can still match. Input that matches none of the three cases leaves AgentParam
            ' with the version set by its constructor.
            Select Case Versao_Snmp.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Define Agent Parameters Version to 1
                    AgentParam.Version = SnmpVersion.Ver1
                    Dim target2 As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Define Agent Parameters Version to 2
                    AgentParam.Version = SnmpVersion.Ver2
                    Dim target2 As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Define Agent Parameters Version to 3
                    AgentParam.Version = SnmpVersion.Ver3
                    Dim target3 As New SnmpV3Packet
            End Select

            ' Default port is 161, timeout set to 2000ms (2 sec), 1 retry
            Dim target As New UdpTarget(CType(New IpAddress(Endereco_IP), System.Net.IPAddress), 161, 2000, 1)
            'Cria um objeto PDU
            request = New Pdu(PduType.Get)

            'Adiciona as variáveis da lista no OID
            _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82443786))
            ' These keys are the same OIDs that the helper queries below read one at a time.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82386131))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82357710))
            request.VbList.Add(ResourceStrings.GetString(82357666))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82346378))

            'Faz a requisição
            Try
                ' The Finally closes the UdpTarget even when Request throws. An SnmpException from
                ' Request still reaches the outer catch, and in that case nothing else is
                ' collected for this device.
                target.Request(request, AgentParam)
            Finally
                target.Close()
            End Try

            ' Model and the other fields come from their own QueryValueText calls with the same
            ' endpoint, community and version, not from the response to the request above.
            Model = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82386066))
            ' Marca is a fixed resource value and is not read from the device. All three
            ' collectors use the same key.
            Marca = ResourceStrings.GetString(82433409)
            Dim InfoDispositivo As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82386131))
            Dim NomeSistema As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442456))

            StatusTexto = String.Empty
            ' Select Case compares strings for exact equality and takes the first match. A code
            ' with different spacing or case matches none of the five cases. The same five-way
            ' mapping appears in the other two collectors.
            StatusCodigo = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442432))
            ' A status code that matches none of the five cases leaves StatusTexto empty, and the
            ' empty value is what reaches SaveInventoryReport.
            Select Case StatusCodigo
                Case ResourceStrings.GetString(82437027) : StatusTexto = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : StatusTexto = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : StatusTexto = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : StatusTexto = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : StatusTexto = ResourceStrings.GetString(82436943)
            End Select

            'Log Debug get OIDs
            _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82444280))
            ' Identificacao is the fourth field of every report and detail line. It also goes to
            ' the alert, XML, supply and inventory calls, so an empty reading spreads to all of
            ' them.
            Identificacao = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357710))
            Dim Localizacao As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357666))
            Dim Contato As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436163))
            Dim Descricao As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436187))

            _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82355923))
            ' This single count is reused in the report line, the detail line, SaveSupplyLevel and
            ' _deviceEvents.GetDeviceAlerts.
            Num_Paginas_impressas = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82346648))

            _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82411395))
            ' The prefix fields are joined by one separator resource, and a different resource
            ' sits before the page count. The & operator turns the Integer into text, so a count
            ' of 1500 is appended as the characters 1500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82436922) & Num_Paginas_impressas)

            Try
                'Colete as Informações
                _logger.TraceLog(ResourceStrings.GetString(82355757), ResourceStrings.GetString(82411413))
                ' This inner Try keeps a failed toner reading from stopping the alert, XML and
                ' inventory steps that follow it.
                DescricaoToner = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442369))
                ' Both values stay empty in this collector, so their two columns are blank in the
                ' detail line.
                Dim TonerMagenta As String = String.Empty
                Dim TonerAmarelo As String = String.Empty
                ' TonerPreto fills the ninth column of the detail line. _dh.Toner is also passed
                ' directly to SaveSupplyLevel.
                Dim TonerPreto As String = _dh.Toner
                ' CInt throws on a reading that is not numeric. In that case neither the detail
                ' line nor SaveSupplyLevel runs, and the catch below records the failure.
                NivelToner = CInt(QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82346378)))
                Dim CorImpressora As String = _dh.Color_Black

                ' The detail line holds eleven fields joined by the same separator: name, serial,
                ' date, identification, page count, toner description, magenta, yellow, black,
                ' level and color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82438990) & Num_Paginas_impressas & ResourceStrings.GetString(82438990) & DescricaoToner & ResourceStrings.GetString(82438990) & TonerMagenta & ResourceStrings.GetString(82438990) & TonerAmarelo & ResourceStrings.GetString(82438990) & TonerPreto & ResourceStrings.GetString(82438990) & NivelToner & ResourceStrings.GetString(82438990) & CorImpressora)

                ' SaveSupplyLevel gets the same page count and level that were written to the detail
                ' line just above.
                SaveSupplyLevel(_deviceName, _deviceSerial, NumSerie_XML, Model, Marca, Identificacao, _dh.Toner, _dh.Color_Black, DescricaoToner, Num_Paginas_impressas, CStr(_dh.Spl_Serial_Doc), NivelToner)

            Catch ex As Exception
                ' The block starts and ends with the same framing resource line and records the IP
                ' address and the exception message. GravaLogError then writes out the accumulated
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Endereco_IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Alertas
            Alertas = GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp)
            ' Both alert calls sit outside the inner Try blocks. An SnmpException here skips
            ' WriteXMLData and SaveInventoryReport and goes to the outer catch.
            Eventos = _deviceEvents.GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp, Identificacao, _deviceName, _deviceSerial, Num_Paginas_impressas)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this device
            ' and only one error block is logged.
            Try
                WriteXMLData(Endereco_IP, Comunidade, Versao_Snmp, Marca, Model, Identificacao, DateNow)

                'Valida Histórico
                SaveInventoryReport(_deviceName, _deviceSerial, DateNow, Marca, Model, Identificacao, Localizacao, NomeSistema, StatusTexto, Contato, Descricao, Endereco_IP, InfoDispositivo, Info_Extra1, Info_Extra2)

            Catch ex As Exception
                ' Unlike the toner catch above, this block does not record the IP address, only
                ' the message under its own heading resource.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SnmpEx As SnmpException
            ' An SnmpException from the request, any helper query outside the inner Try blocks, or
            ' either alert call ends up here. The logged block includes the IP address, and
            ' GravaLogError writes it out.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Endereco_IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reads identification, descriptive texts, four page counters and status, then writes four
    ''' report lines and records four color supplies through RecordSupplyLevels. No Get request is
    ''' built first, and no detail lines are added, so _detailLines stays empty after the clear.
    ''' </summary>
    Private Sub CollectColorToners(ByVal Endereco_IP As String, ByVal Comunidade As String, ByVal Versao_Snmp As String, ByVal IsHomolog As Boolean)

        Try
            'Log Debug
            _logger.TraceLog(ResourceStrings.GetString(82434857), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is a class-level field, so the fixed value set on entry remains after
            ' the method returns.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'Limpar array.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82434857), ResourceStrings.GetString(82379712))
            Dim Identificacao As String
            Dim Marca As String = ResourceStrings.GetString(82433409)
            ' Model is a fixed resource value. The same key is the trace category for this
            ' method's TraceLog calls.
            Dim Model As String = ResourceStrings.GetString(82434857)
            Identificacao = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357710))
            Dim DateNow As String
            Dim Num_Paginas_impressas As Integer
            Dim StatusTexto As String
            Dim PaginasCor As Integer
            Dim StatusCodigo As String, NumSerie_XML As String
            ' InfoDispositivo here reads a different key from the one CollectDeviceData11 uses for
            ' the same field.
            Dim InfoDispositivo As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82439233))
            Dim NomeSistema As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource substring is removed from the raw reading before
            ' HexToString converts it. Descricao on the next line is handled the same way.
            Dim Contato As String = HexToString(QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Descricao As String = HexToString(QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Localizacao is stored as read, without the substring removal and HexToString step
            ' used for Contato and Descricao.
            Dim Localizacao As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357666))

            'Coleta Data do Sistema
            DateNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            NumSerie_XML = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Info_Extra1 As String = ResourceStrings.GetString(82443000)
            Dim Info_Extra2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82434857), ResourceStrings.GetString(82379703))
            ' Each counter is a separate QueryValueInt call. The total and the color count are
            ' also passed to every RecordSupplyLevels call below.
            Num_Paginas_impressas = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82346648))
            Dim PaginasPB As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352847))
            PaginasCor = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352558))
            Dim ContadorExtra As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357546))

            _logger.TraceLog(ResourceStrings.GetString(82434857), ResourceStrings.GetString(82379679))
            StatusTexto = String.Empty
            StatusCodigo = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442432))
            Select Case StatusCodigo
                Case ResourceStrings.GetString(82437027) : StatusTexto = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : StatusTexto = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : StatusTexto = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : StatusTexto = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : StatusTexto = ResourceStrings.GetString(82436943)
            End Select

            ' The four lines share the same prefix and differ only in the label resource and the
            ' counter appended: total, color, black-and-white, then the extra counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82436922) & Num_Paginas_impressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82443870) & PaginasCor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82443894) & PaginasPB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82390642) & ContadorExtra)

            _logger.TraceLog(ResourceStrings.GetString(82434857), ResourceStrings.GetString(82379655))
            ' Each call passes the same NumSerie_XML, page counts, model, brand, serial and
            ' identification. Only the first key, a repeated second key and the _dh color member
            ' change, with Color_Black, Color_Cyan, Color_Magenta and Color_Yellow in that order.
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, Model, Marca, _deviceSerial, Identificacao)

            'Alertas
            Alertas = GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp)
            ' Alertas and Eventos are class-level fields. An SnmpException from either alert call
            ' skips the XML and inventory step and goes to the outer catch.
            Eventos = _deviceEvents.GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp, Identificacao, _deviceName, _deviceSerial, Num_Paginas_impressas)

            Try
                ' WriteXMLData must succeed for SaveInventoryReport to run, and a failure in
                ' either adds one error block.
                WriteXMLData(Endereco_IP, Comunidade, Versao_Snmp, Marca, Model, Identificacao, DateNow)

                'Valida Histórico
                SaveInventoryReport(_deviceName, _deviceSerial, DateNow, Marca, Model, Identificacao, Localizacao, NomeSistema, StatusTexto, Contato, Descricao, Endereco_IP, InfoDispositivo, Info_Extra1, Info_Extra2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SnmpEx As SnmpException
            ' An SnmpException is only traced under its own category with the message appended.
            ' Nothing goes to _errorLog, and any report lines added before the failure stay in the
            ' shared buffer until the next collector clears it.
            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379631) & SnmpEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same sequence as CollectColorToners but reads eleven counters for eleven report
    ''' lines and records a fifth, waste-toner supply after the four colors. Its descriptive fields,
    ''' status mapping and error handling match that method, and this one also adds no detail lines.
    ''' </summary>
    Private Sub CollectPrinterCounters2(ByVal Endereco_IP As String, ByVal Comunidade As String, ByVal Versao_Snmp As String, ByVal IsHomolog As Boolean)

        Try
            'Log Debug
            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379739))
            ' DeviceHomolog gets the same fixed value as in CollectColorToners, whatever IsHomolog
            ' holds.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'Limpar array.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379712))
            Dim Identificacao As String, DateNow As String
            Dim Marca As String = ResourceStrings.GetString(82433409)
            ' Model is the fixed resource value that also serves as the trace category for this
            ' method.
            Dim Model As String = ResourceStrings.GetString(82435097)
            Identificacao = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357710))
            Dim Num_Paginas_impressas As Integer, PaginasCor As Integer
            Dim StatusTexto As String, NumSerie_XML As String, StatusCodigo As String
            Dim InfoDispositivo As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82439233))
            Dim NomeSistema As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442456))
            Dim Contato As String = HexToString(QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Descricao As String = HexToString(QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Localizacao As String = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82357666))

            'Coleta Data do Sistema
            DateNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            NumSerie_XML = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Info_Extra1 As String = ResourceStrings.GetString(82443000)
            Dim Info_Extra2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379703))
            Num_Paginas_impressas = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82346648))
            ' The black-and-white and color counters use different keys from CollectColorToners.
            ' The key read below for ContadorImpressoes is the one CollectColorToners reads as its
            ' color count.
            Dim PaginasPB As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352634))
            PaginasCor = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352596))
            Dim ContadorCopias As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82346689))
            Dim ContadorImpressoes As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352558))
            Dim ContadorDuplex As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352349))
            ' Two readings are added together, so values of 1200 and 300 give 1500. The addition
            ' is checked Integer arithmetic, so a sum above Integer.MaxValue throws
            ' OverflowException, which the outer SnmpException catch does not handle.
            Dim ContadorSomado As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82355743)) + QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82356200))
            Dim ContadorScan As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352505))
            Dim ContadorFax As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82355291))
            Dim ContadorGrande As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82355253))
            Dim ContadorExtra As Integer = QueryValueInt(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82352467))

            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379679))
            StatusTexto = String.Empty
            StatusCodigo = QueryValueText(Endereco_IP, Comunidade, Versao_Snmp, ResourceStrings.GetString(82442432))
            ' This uses the same five-way status mapping as the other collectors. An unmatched
            ' code leaves StatusTexto empty for SaveInventoryReport.
            Select Case StatusCodigo
                Case ResourceStrings.GetString(82437027) : StatusTexto = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : StatusTexto = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : StatusTexto = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : StatusTexto = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : StatusTexto = ResourceStrings.GetString(82436943)
            End Select

            ' The eleven report lines share one prefix and follow a fixed order: total, color,
            ' black-and-white, impressions, copies, duplex, scan, fax, large, extra and the summed
            ' counter, each after its own label resource.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82436922) & Num_Paginas_impressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82443870) & PaginasCor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82443894) & PaginasPB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82437526) & ContadorImpressoes)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82437538) & ContadorCopias)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82437499) & ContadorDuplex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82380239) & ContadorScan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82380222) & ContadorFax)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82380196) & ContadorGrande)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82390642) & ContadorExtra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateNow & ResourceStrings.GetString(82438990) & Identificacao & ResourceStrings.GetString(82437485) & ContadorSomado)

            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379655))
            ' These four color calls pass the same arguments as in CollectColorToners, so both
            ' models record supplies alike.
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, Model, Marca, _deviceSerial, Identificacao)
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, Model, Marca, _deviceSerial, Identificacao)
            ' The waste-toner call is the only one that passes two different keys and uses
            ' _dh.Waste_Toner and _dh.Color_Na in place of Toner and a color.
            RecordSupplyLevels(Endereco_IP, Comunidade, Versao_Snmp, NumSerie_XML, Num_Paginas_impressas, PaginasCor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, Model, Marca, _deviceSerial, Identificacao)

            'Alertas
            Alertas = GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp)
            ' An SnmpException from either alert call skips WriteXMLData and SaveInventoryReport
            ' for this device.
            Eventos = _deviceEvents.GetDeviceAlerts(Endereco_IP, Comunidade, Versao_Snmp, Identificacao, _deviceName, _deviceSerial, Num_Paginas_impressas)

            Try
                WriteXMLData(Endereco_IP, Comunidade, Versao_Snmp, Marca, Model, Identificacao, DateNow)

                'Valida Histórico
                SaveInventoryReport(_deviceName, _deviceSerial, DateNow, Marca, Model, Identificacao, Localizacao, NomeSistema, StatusTexto, Contato, Descricao, Endereco_IP, InfoDispositivo, Info_Extra1, Info_Extra2)

            Catch ex As Exception
                ' This block records the message without the IP address, then GravaLogError writes
                ' out _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SnmpEx As SnmpException
            ' As in CollectColorToners, an SnmpException is traced but not added to _errorLog, and
            ' the report lines built so far stay in the shared buffer.
            _logger.TraceLog(ResourceStrings.GetString(82435097), ResourceStrings.GetString(82379631) & SnmpEx.Message)
        End Try

    End Sub

End Class
