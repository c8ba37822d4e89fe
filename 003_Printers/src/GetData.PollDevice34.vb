' Polls one printer over SNMP. A single batched Get reads seven identity values, and separate
' helper queries then fetch the system name, four page counters and the toner and drum levels.
' Results build up in the shared _reportLines and _detailLines lists, which are cleared first so
' they hold only this device's lines. Supply levels are stored through SaveSupplyLevel, the
' inventory record through WriteXMLData and SaveInventoryReport, and alerts and events are
' gathered into Alertas and Eventos in between. Failures are handled at several levels: a failed
' supply block is only traced, a failed write goes to _errorLog, and an SnmpException ends the
' poll with its own _errorLog entry.
Imports System.IO.Path
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Records everything under the _deviceName and _deviceSerial already set on this instance. The
    ''' version text must match one of three resource values after upper-casing and trimming, and
    ''' community and version are passed again to every follow-up query.
    ''' </summary>
    Private Sub PollDevice34(ByVal host As String, ByVal community As String, ByVal version As String, ByVal persist As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, ResourceStrings.GetString(82339181))

            Dim impressora_id_semantico As String
            Dim ver_snmp As Object
            Dim data As String
            Dim result As Pdu
            Dim codigo_descr As String
            Dim totalpages As Integer
            Dim modelo As String
            Dim tipo_versao_snmp As String
            Dim codigo As String
            Dim paramVers As AgentParameters
            Dim toner_trademark As String
            Dim toner_modelo As String
            Dim toner_nivel As Integer
            Dim toner_describle_color As String
            Dim cilindro_trademark As String
            Dim cilindro_modelo As String
            Dim cilindro_nivel As Integer
            Dim cilindro_describle_color As String
            Dim data_hr As String
            Dim descr As String
            Dim samsung_serial As String
            Dim sysname As String
            Dim id_semantico As String
            Dim id_semantico_ext As String
            Dim toner_serial As String
            Dim toner_manufactdate As String
            Dim cilindro_serial As String
            Dim cilindro_manufactdate As String
            Dim octetos As OctetString
            Dim versao_snmp As String
            Dim impressora_tipo As String
            Dim ip As IpAddress
            Dim target As UdpTarget

            ' The community string becomes the credential in the agent parameters used by the
            ' batched request below. The helper queries receive the raw community and version
            ' instead.
            octetos = New OctetString(community)
            paramVers = New AgentParameters(octetos)

            ' Both values are fixed for every call and are only passed through to
            ' SaveInventoryReport.
            versao_snmp = ResourceStrings.GetString(82439336)
            impressora_tipo = ResourceStrings.GetString(82437233)

            'Acerto da data do Evento
            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'Acerto da data da Coleta
            data_hr = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are instance state shared within GetData. Clearing them here means that
            ' if the SNMP request fails, they stay empty rather than keeping the previous device's
            ' lines.
            _reportLines.Clear()
            _detailLines.Clear()

            'Definição da versão do SNMP
            Select Case version.ToUpper.Trim

                ' If no case matches, paramVers keeps the version it was constructed with, and
                ' ver_snmp stays Nothing until Request assigns it.
                Case ResourceStrings.GetString(82414588)
                    paramVers.Version = SnmpVersion.Ver1
                    ver_snmp = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    paramVers.Version = SnmpVersion.Ver2
                    ver_snmp = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    paramVers.Version = SnmpVersion.Ver3
                    ver_snmp = New SnmpV3Packet

            End Select

            ' The SnmpSharpNet address is converted to System.Net.IPAddress because UdpTarget
            ' takes that type.
            ip = New IpAddress(host)

            ' Targets the standard SNMP agent port 161 with a 2000 ms timeout and one retry, so an
            ' unresponsive device gives up after these attempts.
            target = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

            'Definição da PDU Request
            result = New Pdu(PduType.Get)

            'Carrega o Vbs da PDU
            result.VbList.Add(ResourceStrings.GetString(82386066))
            ' The order of these seven OIDs fixes the indexes 0 to 6 read from the response below.
            ' Inserting or reordering one shifts every value that follows it.
            result.VbList.Add(ResourceStrings.GetString(82439233))
            result.VbList.Add(ResourceStrings.GetString(82442456))
            result.VbList.Add(ResourceStrings.GetString(82442432))
            result.VbList.Add(ResourceStrings.GetString(82339158))
            result.VbList.Add(ResourceStrings.GetString(82436163))
            result.VbList.Add(ResourceStrings.GetString(82436187))

            ' The Finally releases the UDP target whether or not Request throws. An SnmpException
            ' goes to the outer handler, and any other exception type leaves this method.
            Try
                ver_snmp = target.Request(result, paramVers)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, ResourceStrings.GetString(82339106))

            ' ver_snmp is declared as Object, so .Pdu and the VbList lookups are resolved
            ' late-bound at run time on the packet returned by Request.
            modelo = ver_snmp.Pdu.VbList(0).Value.ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, modelo)

            ' This label is a fixed resource value and does not depend on the version argument.
            tipo_versao_snmp = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, tipo_versao_snmp)

            descr = ver_snmp.Pdu.VbList(1).Value.ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, descr)

            samsung_serial = ver_snmp.Pdu.VbList(2).Value.ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, samsung_serial)

            ' If the code matches no case, the description stays empty for the trace and for
            ' SaveInventoryReport.
            codigo_descr = String.Empty

            ' The raw code is compared as text against five resource values. Only the mapped
            ' description is kept, not codigo itself.
            codigo = ver_snmp.Pdu.VbList(3).Value.ToString()

            Select Case codigo

                Case ResourceStrings.GetString(82437027)
                    codigo_descr = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    codigo_descr = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    codigo_descr = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    codigo_descr = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    codigo_descr = ResourceStrings.GetString(82436943)

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, codigo_descr)

            impressora_id_semantico = ver_snmp.Pdu.VbList(4).Value.ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, impressora_id_semantico)

            ' sysname comes from a separate QueryValueText call, not from the batched Get.
            sysname = QueryValueText(host, community, version, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, sysname)

            ' Both extended identifiers arrive as hex text. A separator defined in the resources
            ' is removed before HexToString converts the remaining digits.
            id_semantico = HexToString(ver_snmp.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, id_semantico)

            id_semantico_ext = HexToString(ver_snmp.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, id_semantico_ext)

            _logger.TraceLog(ResourceStrings.GetString(82344585) & host, ResourceStrings.GetString(82339559))

            ' Each counter is its own query and sits outside the supply Try blocks. All four must
            ' succeed before any report line is added.
            totalpages = QueryValueInt(host, community, version, ResourceStrings.GetString(82338528))
            Dim contadorA As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82337935))
            Dim contadorB As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82337873))
            Dim contadorC As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82337827))

            'Carrega estrutura para importação de dados
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82436922) & CStr(totalpages))
            ' Every report line has the same prefix: _deviceName, _deviceSerial, data and
            ' impressora_id_semantico, joined by the shared separator resource. A counter-specific
            ' label resource and the value follow, so the four lines differ only in those last two
            ' parts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82437526) & CStr(contadorA))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82437538) & CStr(contadorB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82437485) & CStr(contadorC))

            'Carrega as informações do toner
            Try

                ' toner_serial and toner_manufactdate are never filled after this reset, so they
                ' go out empty in the detail line and in SaveSupplyLevel.
                toner_trademark = String.Empty
                toner_serial = String.Empty
                toner_manufactdate = String.Empty

                toner_modelo = String.Empty
                toner_nivel = 0
                toner_describle_color = String.Empty

                ' Model and color come from _dh, not from the device; only the brand and the level
                ' are queried.
                toner_modelo = _dh.Toner
                toner_trademark = QueryValueText(host, community, version, ResourceStrings.GetString(82442369))

                ' The level is a percentage of two queried values. With Integer operands, / gives
                ' a Double, and CInt rounds half to even. For example, 3456 / 8000 * 100 = 43.2
                ' becomes 43, and 1 / 8 * 100 = 12.5 becomes 12. If the second query returns 0,
                ' the result is infinite or NaN and CInt throws. The Catch below then logs it, and
                ' neither a detail line nor a SaveSupplyLevel call is made for the toner.
                toner_nivel = CInt(QueryValueInt(host, community, version, ResourceStrings.GetString(82442309)) / QueryValueInt(host, community, version, ResourceStrings.GetString(82442339)) * 100)
                toner_describle_color = _dh.Color_Black
                toner_manufactdate = String.Empty

                ' The fields are device name, serial, date, identifier, total pages, brand, supply
                ' serial, manufacturing date, model, level and color, all joined by the same
                ' separator. The line is added only after the level computation has succeeded.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82438990) & CStr(totalpages) & ResourceStrings.GetString(82438990) & toner_trademark & ResourceStrings.GetString(82438990) & toner_serial & ResourceStrings.GetString(82438990) & toner_manufactdate & ResourceStrings.GetString(82438990) & toner_modelo & ResourceStrings.GetString(82438990) & CStr(toner_nivel) & ResourceStrings.GetString(82438990) & toner_describle_color)

                ' SaveSupplyLevel stores both toner and drum records. Only the supply fields differ
                ' between the two calls.
                SaveSupplyLevel(_deviceName, _deviceSerial, data_hr, modelo, tipo_versao_snmp,
                impressora_id_semantico, toner_modelo, toner_describle_color,
                toner_trademark, totalpages, toner_serial, toner_nivel)

            Catch ex As Exception
                ' The failure is only traced: no _errorLog entry is written, and the drum block
                ' and the rest of the poll still run.
                _logger.TraceLog(ResourceStrings.GetString(82344585) & host, ResourceStrings.GetString(82340654) & ex.Message)
            End Try

            ' Follows the same structure as the toner block, but with drum OIDs. It runs even when
            ' the toner block failed.
            Try

                cilindro_trademark = String.Empty
                cilindro_serial = String.Empty
                cilindro_manufactdate = String.Empty

                cilindro_modelo = String.Empty
                cilindro_nivel = 0
                cilindro_describle_color = String.Empty

                cilindro_modelo = _dh.Drum_Photoconductor
                cilindro_trademark = QueryValueText(host, community, version, ResourceStrings.GetString(82442279))

                ' Uses the same percentage rule as the toner. For example, 7500 / 10000 * 100 =
                ' 75, and a second value of 0 makes CInt throw, which skips the drum detail line
                ' and save.
                cilindro_nivel = CInt(QueryValueInt(host, community, version, ResourceStrings.GetString(82442715)) / QueryValueInt(host, community, version, ResourceStrings.GetString(82442745)) * 100)
                cilindro_describle_color = _dh.Color_Black
                cilindro_manufactdate = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & impressora_id_semantico & ResourceStrings.GetString(82438990) & CStr(totalpages) & ResourceStrings.GetString(82438990) & cilindro_trademark & ResourceStrings.GetString(82438990) & cilindro_serial & ResourceStrings.GetString(82438990) & cilindro_manufactdate & ResourceStrings.GetString(82438990) & cilindro_modelo & ResourceStrings.GetString(82438990) & CStr(cilindro_nivel) & ResourceStrings.GetString(82438990) & cilindro_describle_color)

                SaveSupplyLevel(_deviceName, _deviceSerial, data_hr, modelo, tipo_versao_snmp,
                impressora_id_semantico, cilindro_modelo, cilindro_describle_color,
                cilindro_trademark, totalpages, cilindro_serial, cilindro_nivel)

            Catch ex As Exception
                ' The message resource differs from the toner one, so the two supply failures can
                ' be told apart in the trace.
                _logger.TraceLog(ResourceStrings.GetString(82344585) & host, ResourceStrings.GetString(82339606) & ex.Message)
            End Try

            ' Alertas comes from this class's own GetDeviceAlerts.
            Alertas = GetDeviceAlerts(host, community, version)

            ' Eventos goes through _deviceEvents, which also receives the identifier, device name,
            ' serial and page total gathered above.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, impressora_id_semantico, _deviceName, _deviceSerial, totalpages)

            'Copia os dados para o XML
            Try
                'Grava XML
                WriteXMLData(host, community, version, tipo_versao_snmp, modelo, impressora_id_semantico, data)

                'Grava Base
                SaveInventoryReport(_deviceName, _deviceSerial, data, tipo_versao_snmp, modelo, impressora_id_semantico, sysname, samsung_serial, codigo_descr, id_semantico, id_semantico_ext, host, descr, versao_snmp, impressora_tipo)
            Catch ex As Exception

                'Gravando em LOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Reached when WriteXMLData or SaveInventoryReport throws; if the XML write fails,
                ' the inventory save is skipped. The block adds five entries: a separator, the
                ' timestamped message, the timestamped host, the timestamped exception text, and
                ' another separator.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Called after the five entries are added, so it receives the complete block.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            'Gravando em log
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Catches an SnmpException from any step in the outer Try, including Request and any
            ' helper query that raises one. Nothing after the failing step runs, but lines already
            ' added to the lists and supply records already saved remain. The entry layout matches
            ' the inner handler, with a different message resource.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' Called here so that an SNMP failure is also passed on as a complete five-entry
            ' block.
            GravaLogError()

        End Try

    End Sub

End Class
