' Polls one printer over SNMP and records its identity, status, page counters and the state of ten
' consumables. A single Get request with seven variables supplies the description, model, serial,
' status code, printer status and two hex-encoded values, which are read back by position.
' Everything else comes from separate QueryValueText and QueryValueInt calls. Counters feed four
' lines in _reportLines, and each consumable adds one line to _detailLines and makes one
' SaveSupplyLevel call. Alert collection, WriteXMLData and SaveInventoryReport run last and use
' the values gathered earlier. Consumable failures are only traced, while save failures and
' SnmpException outside those blocks go to _errorLog and GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Get Data From Device"

    ''' <summary>
    ''' Takes the printer address, community and version text and passes the same three values to
    ''' every helper query, so all queries in one poll share one version and community. Nothing is
    ''' returned. Results leave through the two line lists, SaveSupplyLevel, WriteXMLData,
    ''' SaveInventoryReport and the Alertas and Eventos assignments.
    ''' </summary>
    Private Sub PollDevice31(ByVal printerIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        ' The outer handler catches only SnmpException. Any other exception raised outside the
        ' inner Try blocks propagates to the caller, such as an overflow when adding the counters.
        Try
            ' Traces in this method pair a resource prefix joined with printerIp as the first
            ' argument and the message as the second, so one device's entries can be grouped by
            ' address.
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339181))

            'Construção do Pacote de Dados
            Dim Status_Printer, System_Date As String
            ' The consumable variables declared among these are reused by all ten blocks below.
            ' Each block resets them to empty or zero before querying, so every block starts from
            ' known values.
            Dim Impressões As Integer
            Dim Device_Description, Device_Category As String
            Dim packet As Object
            Dim Status_Date As String
            Dim requestPdu As Pdu
            Dim Impressões_Cor As Integer
            Dim Status_Description, Status_Code As String
            Dim agentParams As AgentParameters
            Dim name_TONER_Sensor As String
            Dim name_LAST_OBJ_Type As String
            Dim name_LAST_Percent As Integer
            Dim name_LAST_Color As String
            Dim name_LAST_Level As String
            Dim Memory_VendorStatus As String
            Dim deviceModel, deviceSN, Status_Local, Decoded_Info1, Decoded_Info2 As String
            Dim Impressões_PB As Integer
            ' The community is wrapped in an OctetString only for the batched request; the helper
            ' queries receive the raw string.
            Dim communityString As New OctetString(community) 'Definição dos Parâmetros de Autenticação do pacote SNMP
            agentParams = New AgentParameters(communityString)
            ' Domain and Servico are fixed resource values, read once here and used only as the
            ' last two arguments to SaveInventoryReport.
            Dim Domain As String = ResourceStrings.GetString(82443000)
            Dim Servico As String = ResourceStrings.GetString(82437233)
            ' Both stamps are taken once per poll, so every line and registration from this poll
            ' shares them. System_Date goes to the report, detail, XML and device records;
            ' Status_Date goes only to SaveSupplyLevel.
            System_Date = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' The two stamps come from separate reads of the clock with different formats, so they
            ' are not guaranteed to describe the same instant.
            Status_Date = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are not local and are only appended to in this method. Clearing them
            ' first means they hold just this device's lines once the poll ends. A poll that fails
            ' early leaves them empty or partly filled.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource values, so case and surrounding spaces in the input do not matter. The
            ' packet objects created here are replaced by the response from target.Request below;
            ' the lasting effect of the match is agentParams.Version. When nothing matches, the
            ' version stays as the AgentParameters constructor left it.
            Select Case versionText.ToUpper.Trim 'Seleção do Tipo de Versão SNMP
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim printerAddress As IpAddress = New IpAddress(printerIp)
            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and one retry,
            ' so an unreachable device fails only after the timeout and a single retry.
            Dim target As UdpTarget = New UdpTarget(printerAddress, 161, 2000, 1) 'Definição de Destino 

            ' The order of these seven Add calls is a contract. The response is read by index 0 to
            ' 6 below, in this order: description, model, serial, status code, printer status and
            ' the two hex values. Inserting or reordering an OID here shifts every read that
            ' follows.
            requestPdu = New Pdu(PduType.Get) 'Tipo de Transação SNMP
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82339158))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            ' The Finally releases the UDP socket whether Request succeeds or throws. A failed
            ' request that raises SnmpException goes to the outer handler before any value has
            ' been read.
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339106))

            ' Because packet is declared As Object, values are read with late-bound CallByName.
            ' The chain reads a property of the packet, then an indexed property of that at
            ' position 0, then a property of the result, whose text becomes the value. Index 0 is
            ' the first OID added to the request.
            Device_Description = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Each value is traced right after it is read, so the trace shows how far a poll got
            ' before a failure.
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Device_Description)

            ' Device_Category does not come from the device. It is a fixed resource value passed
            ' to every SaveSupplyLevel call, WriteXMLData and SaveInventoryReport.
            Device_Category = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Device_Category)

            ' Position 1, the second OID in the request.
            deviceModel = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, deviceModel)

            ' Position 2. deviceSN comes from the device and is passed only to
            ' SaveInventoryReport; the report and detail lines use the instance field
            ' _deviceSerial instead.
            deviceSN = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, deviceSN)

            'Definição do Status do Dispositivo
            Status_Description = String.Empty
            ' Position 3 of the response.
            Status_Code = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Status_Code is matched as text against five resource values. An unmatched code
            ' leaves Status_Description empty, and that empty text is what SaveInventoryReport
            ' receives.
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Description = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Description = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Description = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Description = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Description = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Status_Description)

            ' Position 4. This text is repeated in every report and detail line, passed to each
            ' SaveSupplyLevel call, and given to the events query and WriteXMLData.
            Status_Printer = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Status_Printer)

            ' Status_Local is not part of the batched request and is fetched by its own helper
            ' query. If that query raises SnmpException, the poll ends before any counter or
            ' consumable is read.
            Status_Local = QueryValueText(printerIp, community, versionText, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Status_Local)

            ' Position 5. Every occurrence of one resource substring is removed from the value's
            ' text before HexToString decodes it, so the decoder receives the text without that
            ' substring.
            Decoded_Info1 = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString _
                                    .Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Decoded_Info1)

            ' Position 6, cleaned and decoded the same way as the previous value.
            Decoded_Info2 = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), _
                                    ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString _
                                    .Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, Decoded_Info2)

            _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339559))

            'Definição do Numero de Impressões Total 
            Impressões_PB = QueryValueInt(printerIp, community, versionText, ResourceStrings.GetString(82338528))
            ' The counters are queried outside the consumable Try blocks. If one of these queries
            ' raises SnmpException, no report line, detail line or supply level is produced for
            ' the device.
            Impressões_Cor = QueryValueInt(printerIp, community, versionText, ResourceStrings.GetString(82338483))
            ' Impressões is Impressões_Cor plus Impressões_PB, for example 300 + 1200 = 1500;
            ' Contador_Adicional is not included. An Int32 overflow in this sum is not an
            ' SnmpException, so it leaves the method.
            Impressões = Impressões_Cor + Impressões_PB
            ' Contador_Adicional appears only in the fourth report line. It is not summed and not
            ' passed to any save call.
            Dim Contador_Adicional As Integer = QueryValueInt(printerIp, community, versionText, ResourceStrings.GetString(82339739))

            ' Four report lines are written in a fixed order: total, Impressões_PB,
            ' Impressões_Cor, then Contador_Adicional. They share the same name, serial, date and
            ' status prefix, joined by one separator resource, and differ only in the label
            ' resource placed before each counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & _
                             ResourceStrings.GetString(82438990) & Status_Printer & ResourceStrings.GetString(82436922) & Impressões)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & _
                             ResourceStrings.GetString(82438990) & Status_Printer & ResourceStrings.GetString(82443894) & Impressões_PB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & _
                             ResourceStrings.GetString(82438990) & Status_Printer & ResourceStrings.GetString(82443870) & Impressões_Cor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & _
                             ResourceStrings.GetString(82438990) & Status_Printer & ResourceStrings.GetString(82437485) & Contador_Adicional)

            ' Each of the ten consumable blocks has its own Try, so a failed query or calculation
            ' for one part is traced and the next part is still read. Within a block, the detail
            ' line is added before SaveSupplyLevel runs, so a failing save still leaves that line
            ' in _detailLines.
            Try
                'Definição do Nível de Toner de Preto
                name_TONER_Sensor = String.Empty
                ' name_LAST_Level and Memory_VendorStatus are never given any value but empty in
                ' these blocks. As a result, their detail-line fields and the level argument to
                ' SaveSupplyLevel are empty for every part.
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                ' The type comes from _dh. The blocks use four of its members: Toner for the four
                ' toners, Drum_Photoconductor for the four drums, then Belt and Fuser.
                name_LAST_OBJ_Type = _dh.Toner 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82442369)) 'Estado do Toner (Preto)

                ' The percentage is the first query divided by the second, times 100. VB's /
                ' operator yields a Double, and CInt rounds to nearest with ties to even: 3500 /
                ' 7000 * 100 gives 50, and 2 / 3 * 100 = 66.67 becomes 67. A zero second value
                ' gives an infinite or NaN quotient, CInt throws OverflowException, and the catch
                ' skips this part's line and save.
                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82442309)) / _
                                    QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82442339))) * 100) 'Percentual 

                ' The detail line always carries the total Impressões, but the counter passed to
                ' SaveSupplyLevel varies. Black toner, black drum, belt and fuser pass the
                ' total; the cyan, magenta and yellow toner and drum blocks pass Impressões_Cor.
                name_LAST_Color = _dh.Color_Black

                Memory_VendorStatus = String.Empty

                ' The detail line holds these fields in order: name, serial, System_Date, status,
                ' total count, sensor state, level, vendor status, type, percent and colour. They
                ' are joined by the same separator resource as the report lines. Every block
                ' repeats this layout, so changing a field means changing all ten.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                ' Consumable failures reach only the trace log, as a per-part message resource
                ' followed by the exception text. They are not added to _errorLog and do not
                ' trigger GravaLogError.
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82340654) & ex.Message)
            End Try

            'Definição do Nível de Toner de Ciano
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Toner 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82442279)) 'Estado do Toner (Ciano)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82442715)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82442745))) * 100) 'Percentual (Ciano)

                ' Across the four toner blocks, only the sensor query, the two percentage queries
                ' and the colour change; the type and the line layout stay the same.
                name_LAST_Color = _dh.Color_Cyan 'Ciano

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                ' This catch pairs printerIp with a prefix resource that differs from the one used
                ' by the other traces in this method, so its entries do not share that prefix.
                _logger.TraceLog(ResourceStrings.GetString(82344437) & printerIp, ResourceStrings.GetString(82339699) & ex.Message)
            End Try

            'Definição do Nível de Toner de Magenta
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Toner 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82437954)) 'Estado do Toner (Magenta)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82437894)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82437924))) * 100) 'Percentual (Magenta)

                name_LAST_Color = _dh.Color_Magenta 'Magenta

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339667) & ex.Message)
            End Try

            'Definição do Nível de Toner de Amarelo
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Toner 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82442932)) 'Estado do Toner (Amarelo)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82442856)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82442902))) * 100) 'Percentual (Amarelo)

                name_LAST_Color = _dh.Color_Yellow 'Amarelo

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339636) & ex.Message)
            End Try

            'Definição do Estado do Drum Preto 
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                ' From here, the four drum blocks use Drum_Photoconductor as the type. They mirror
                ' the toner blocks, each with its own sensor and percentage queries.
                name_LAST_OBJ_Type = _dh.Drum_Photoconductor 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82442826)) 'Estado do Drum

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82443236)) / _
                                    QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82442754))) * 100) 'Percentual (Drum Preto)

                name_LAST_Color = _dh.Color_Black

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82339606) & ex.Message)
            End Try

            'Definição do Estado do Drum Ciano 
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Drum_Photoconductor 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82443206)) 'Estado do Drum (Ciano)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443088)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443134))) * 100) 'Percentual (Ciano)

                name_LAST_Color = _dh.Color_Cyan 'Ciano

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82344182) & ex.Message)
            End Try

            'Definição do Estado do Drum Magenta 
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Drum_Photoconductor 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82443058)) 'Estado do Drum (Magenta)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443468)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443498))) * 100) 'Percentual (Magenta)

                name_LAST_Color = _dh.Color_Magenta 'Magenta

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82344151) & ex.Message)
            End Try

            'Definição do Estado do Drum Yellow 
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Drum_Photoconductor 'Definição do Tipo de Sensor

                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82443438)) 'Estado do Drum (Yellow)

                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443320)) / _
                                                    QueryValueInt(printerIp, community, versionText, _
                                                    ResourceStrings.GetString(82443366))) * 100) 'Percentual (Yellow)

                name_LAST_Color = _dh.Color_Yellow 'Yellow

                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões_Cor, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82344105) & ex.Message)
            End Try

            'Definição do Estado do Main Belt
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Belt 'Definição do Tipo de Sensor
                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82443290)) 'Estado do Main Belt
                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82443700)) / _
                                    QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82443730))) * 100) 'Percentual (Main Belt)
                ' The belt block, like the fuser block, uses _dh.Color_Na as its colour value.
                name_LAST_Color = _dh.Color_Na
                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82344072) & ex.Message)
            End Try

            'Definição do Estado do Fuser
            Try
                name_TONER_Sensor = String.Empty
                name_LAST_Level = String.Empty
                Memory_VendorStatus = String.Empty
                name_LAST_OBJ_Type = String.Empty
                name_LAST_Percent = 0
                name_LAST_Color = String.Empty

                name_LAST_OBJ_Type = _dh.Fuser 'Definição do Tipo de Sensor
                name_TONER_Sensor = QueryValueText(printerIp, community, versionText, _
                                            ResourceStrings.GetString(82443670)) 'Estado do Fuser
                name_LAST_Percent = CInt((QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82443557)) / _
                                    QueryValueInt(printerIp, community, versionText, _
                                    ResourceStrings.GetString(82443584))) * 100) 'Percentual (Fuser)
                name_LAST_Color = _dh.Color_Na
                Memory_VendorStatus = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & System_Date & ResourceStrings.GetString(82438990) & _
                                        Status_Printer & ResourceStrings.GetString(82438990) & Impressões & ResourceStrings.GetString(82438990) & name_TONER_Sensor & _
                                        ResourceStrings.GetString(82438990) & name_LAST_Level & ResourceStrings.GetString(82438990) & Memory_VendorStatus & ResourceStrings.GetString(82438990) & _
                                        name_LAST_OBJ_Type & ResourceStrings.GetString(82438990) & name_LAST_Percent & ResourceStrings.GetString(82438990) & name_LAST_Color)

                'Registro do Monitoramento
                SaveSupplyLevel(_deviceName, _deviceSerial, Status_Date, Device_Description, Device_Category, Status_Printer, name_LAST_OBJ_Type, _
                                                  name_LAST_Color, name_TONER_Sensor, Impressões, name_LAST_Level, name_LAST_Percent)
            Catch ex As Exception
                ' After the fuser block, the poll goes on to alerts and saving whether or not any
                ' consumable block failed.
                _logger.TraceLog(ResourceStrings.GetString(82343938) & printerIp, ResourceStrings.GetString(82341093) & ex.Message)
            End Try

            'Definição dos Alertas Atuais 
            Alertas = GetDeviceAlerts(printerIp, community, versionText)
            ' These two calls sit outside the inner Try blocks. An SnmpException here skips
            ' WriteXMLData and SaveInventoryReport, and any other exception leaves the method.
            Eventos = _deviceEvents.GetDeviceAlerts(printerIp, community, versionText, Status_Printer, _deviceName, _deviceSerial, Impressões)

            'Cadastro ou Atualização do Dispositivo e de seus Atributos
            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and the failure
                ' goes to the error log below.
                WriteXMLData(printerIp, community, versionText, Device_Category, _
                                 Device_Description, Status_Printer, _
                                 System_Date)
                ' SaveInventoryReport gets both the instance serial and the deviceSN read from the
                ' device. It also gets Status_Local, Status_Description, the two decoded values,
                ' the address, the model, and the Domain and Servico resources.
                SaveInventoryReport(_deviceName, _deviceSerial, System_Date, Device_Category, Device_Description, Status_Printer, _
                               Status_Local, deviceSN, Status_Description, _
                               Decoded_Info1, Decoded_Info2, printerIp, deviceModel, Domain, Servico)
            Catch ex As Exception
                ' The error entry is framed by the same resource line before and after. Between
                ' them are three lines stamped by a fresh clock read in the System_Date format: a
                ' heading, the address and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIp)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all five lines are in _errorLog, so it
                ' receives the complete entry.
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler uses the same five-line layout as the save failure, with a different
            ' heading resource. It is reached when the batched request raises SnmpException, or
            ' when a helper query outside the consumable blocks and the final save block raises
            ' it, including the two alert queries.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82344408))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIp)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region


End Class
