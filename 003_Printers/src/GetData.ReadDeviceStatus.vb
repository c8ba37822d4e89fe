' Reads one printer over SNMP and records its identity, network settings, page counters and toner
' levels, in three variants: a general reader with one supply, a colour reader with four
' cartridges, and a mono reader with one toner. Each variant follows the same path. It clears the
' shared _reportLines and _detailLines lists, queries identity and network values, appends counter
' lines, then supply lines, each also saved through SaveSupplyLevel. It then refreshes Alertas and
' Eventos and finally calls WriteXMLData and SaveInventoryReport. Failures are written to the
' shared _errorLog and flushed with GravaLogError, so one bad query or write usually ends that
' step and not the whole run.
Imports SnmpSharpNet
Imports TorneRo.Resources.Utils
Imports System.Text

Partial Public Class GetData

    ''' <summary>
    ''' Every query receives ip, community and version unchanged, and the method reads _deviceName
    ''' and _deviceSerial without assigning them. It builds six report lines and one supply detail
    ''' line.
    ''' </summary>
    Private Sub ReadDeviceStatus(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal shared_flag As Boolean)

        ' Only SnmpException is caught here. Any other exception type raised outside the inner Try
        ' blocks reaches the caller. SNMP failures inside the inner blocks are handled there,
        ' because those blocks catch Exception.
        Try
            Dim recebidos As Integer

            ' az and header are only passed through to SaveInventoryReport. ReadColorTonerStatus
            ' uses a different resource for az, and this method and ReadMonoDeviceStatus share the
            ' same one.
            Dim az As String = ResourceStrings.GetString(82439336)

            Dim header As String = ResourceStrings.GetString(82437233)

            ' date_day stamps every report and detail line and goes to WriteXMLData and
            ' SaveInventoryReport. date_hour is passed only to SaveSupplyLevel. The two are
            ' formatted from separate DateTime.Now reads.
            Dim date_day As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim date_hour As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are fields shared by the three readers, so clearing them first leaves
            ' only this device's lines in them before WriteXMLData and SaveInventoryReport are
            ' called.
            _reportLines.Clear()
            _detailLines.Clear()

            ' name_driver is the value that differs per reader: each of the three methods loads a
            ' different resource here. name_file is the same in all three.
            Dim name_driver As String = ResourceStrings.GetString(82421521)
            Dim name_file As String = ResourceStrings.GetString(82433345)

            ' An SnmpException from any of these identity queries skips every later step and goes
            ' straight to the outer handler.
            Dim Marca_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82345200))
            Dim Modelo_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim Marca_Externo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            ' Only five exact query results are swapped for their paired resource string. Any
            ' other value, including an empty reply, is kept as read and passed on to
            ' SaveInventoryReport.
            Select Case Marca_Externo
                Case ResourceStrings.GetString(82437027)
                    Marca_Externo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Marca_Externo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Marca_Externo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Marca_Externo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Marca_Externo = ResourceStrings.GetString(82436943)
            End Select

            ' OID_SerialNumber is the fourth field of every report and detail line and is also
            ' handed to the event, XML and inventory calls, so it ties all outputs to the same
            ' device.
            Dim OID_SerialNumber As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            ' IpAddress stays empty in this method and goes to SaveInventoryReport that way. The
            ' queried ip is passed as a separate argument.
            Dim IpAddress As String = String.Empty
            ' Every occurrence of one resource string is stripped from the raw reply before
            ' HexToString converts it. Gateway below goes through the same two steps.
            Dim SubnetMask As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Gateway As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' recebidos feeds the first report line, the detail line, SaveSupplyLevel and the
            ' event lookup, and it is the total from which impressoras is derived.
            recebidos = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

            Dim Impressas_Color As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345044))
            Dim Impressas_Preto As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342111))
            Dim Impressas_Print As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345134))

            ' With recebidos 1000, Impressas_Print 300 and Impressas_Color 200, impressoras is
            ' 1000 - 500 = 500. Impressas_Preto is not part of the subtraction, and the result
            ' goes negative if the two parts exceed the total.
            Dim impressoras As Integer = recebidos - (Impressas_Print + Impressas_Color)

            ' impressoras_t is read directly from the device, unlike impressoras above, and is
            ' written as the last report line.
            Dim impressoras_t As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342157))

            ' Each report line has the same layout: device name, serial, date_day and
            ' OID_SerialNumber joined by one repeated resource string, then a label resource
            ' specific to the counter, then the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82436922) & recebidos)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437538) & Impressas_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437526) & Impressas_Print)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82390642) & Impressas_Preto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82397900) & impressoras)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437485) & impressoras_t)

            ' The supply step has its own Try, so a failure here is logged and the method still
            ' goes on to alerts, XML and inventory.
            Try
                Dim lv_serialc As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                Dim lv_qtdcyanc As String
                Dim lv_topercyanc As String = String.Empty
                Dim lv_TituloCyan As String = _dh.Toner

                ' C1 is written as read. Unlike the toner readings in the other two methods, a
                ' value of -3 is not changed to 1 here.
                Dim C1 As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309)))
                Dim lv_Cor As String = _dh.Color_Black

                ' Both the quantity and percentage fields stay empty, so the detail line carries
                ' two empty fields between the supply serial and the title.
                lv_qtdcyanc = String.Empty

                ' The detail line has eleven fields: the four report-line fields, recebidos,
                ' supply serial, the two empty fields, title, C1 and colour, all joined by the
                ' same repeated resource string.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serialc & ResourceStrings.GetString(82438990) & lv_qtdcyanc & ResourceStrings.GetString(82438990) & lv_topercyanc & ResourceStrings.GetString(82438990) & lv_TituloCyan & ResourceStrings.GetString(82438990) & C1 & ResourceStrings.GetString(82438990) & lv_Cor)
                ' SaveSupplyLevel takes date_hour rather than date_day. It receives recebidos as
                ' its counter argument and C1 as the level.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_driver, name_file, OID_SerialNumber, lv_TituloCyan, lv_Cor, lv_serialc, recebidos, lv_qtdcyanc, C1)

            Catch ex As Exception

                ' Each error entry is framed by the same resource line before and after. The
                ' time-stamped lines carry a fixed text, the ip and ex.Message, and GravaLogError
                ' runs once the block is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Both alert lookups run outside any inner Try. They therefore run whether or not the
            ' supply step succeeded, and an SnmpException here skips WriteXMLData and
            ' SaveInventoryReport.
            Alertas = GetDeviceAlerts(ip, community, version)

            ' The event lookup also receives recebidos and the device identifiers.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, OID_SerialNumber, _deviceName, _deviceSerial, recebidos)

            Try
                ' Both writers share one Try, so if WriteXMLData throws, SaveInventoryReport is
                ' not called for this device.
                WriteXMLData(ip, community, version, name_file, name_driver, OID_SerialNumber, date_day)

                ' The last four arguments are the ip parameter, Marca_, az and header, in that
                ' order.
                SaveInventoryReport(_deviceName, _deviceSerial, date_day, name_file, name_driver, OID_SerialNumber, IpAddress, Modelo_,
                                Marca_Externo, SubnetMask, Gateway, ip, Marca_, az, header)

            Catch ex As Exception

                ' This handler logs no ip line, only a time-stamped fixed text and ex.Message
                ' inside the framing lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' After logging, the method returns normally, so the caller sees no exception for an
            ' SNMP failure raised outside the inner handlers.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Shares the identity, network, alert and output steps of ReadDeviceStatus. In place of one
    ''' supply it reads cyan, magenta, yellow and black cartridges, each in its own Try, so one
    ''' failing colour does not stop the next.
    ''' </summary>
    Private Sub ReadColorTonerStatus(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal shared_flag As Boolean)

        Try
            Dim recebidos As Integer

            ' az comes from a different resource than in the other two readers; header is the
            ' same.
            Dim az As String = ResourceStrings.GetString(82443000)

            Dim header As String = ResourceStrings.GetString(82437233)

            Dim date_day As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim date_hour As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' name_Driver uses a resource distinct from the other readers, which lets saved supply
            ' and inventory records tell this reader apart.
            Dim name_Driver As String = ResourceStrings.GetString(82426597)
            Dim name_file As String = ResourceStrings.GetString(82433345)

            Dim Marca_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82345200))
            Dim Modelo_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim Marca_Externo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            Select Case Marca_Externo
                Case ResourceStrings.GetString(82437027)
                    Marca_Externo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Marca_Externo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Marca_Externo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Marca_Externo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Marca_Externo = ResourceStrings.GetString(82436943)
            End Select

            Dim OID_SerialNumber As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            Dim IpAddress As String = String.Empty
            Dim SubnetMask As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Gateway As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            recebidos = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

            ' Sums three counters, for example 10 + 20 + 5 = 35. The sum is reported on its own
            ' line and passed as the counter argument for the cyan, magenta and yellow supply
            ' saves.
            Dim Tentativa_Color As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342247)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82342558)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82342507))

            'impressoes
            Dim Impressas_Color As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345173))
            Dim Impressas_Preto As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342111))
            ' Impressas_Print and Impressas_Color here are read from different OIDs than in
            ' ReadDeviceStatus and ReadMonoDeviceStatus. Impressas_Preto uses the same OID in all
            ' three.
            Dim Impressas_Print As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345430))

            ' This reader writes five report lines, not six: there is no derived impressoras line.
            ' Impressas_Print goes under the label that the other readers use for impressoras_t.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82436922) & recebidos)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82443894) & Impressas_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82443870) & Tentativa_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82390642) & Impressas_Preto)
            ' Impressas_Print is the last report line here, in the position the other readers give
            ' to impressoras_t.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437485) & Impressas_Print)

            'Cyan
            Try
                ' The cyan block queries the same serial and level OIDs that the other two readers
                ' use for their single supply. Its Catch is empty, so a cyan failure adds nothing
                ' to _errorLog and magenta still runs.
                Dim lv_serialc As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                Dim lv_qtdcyanc As String
                Dim lv_topercyanc As String = String.Empty

                'titulo
                Dim lv_Titulo As String = _dh.Toner

                ' The level is stored as an integer, and the detail line and SaveSupplyLevel both
                ' use the adjusted value.
                Dim lv_toner_cyan As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309)))
                Dim lv_Color As String = _dh.Color_Cyan

                ' Only an exact -3 is replaced: -3 becomes 1, while -2 or 0 pass through
                ' unchanged. The same rule is applied to every colour below.
                If lv_toner_cyan.Equals(-3) Then lv_toner_cyan = 1

                lv_qtdcyanc = String.Empty

                ' Same eleven-field layout as the ReadDeviceStatus detail line, with lv_Titulo and
                ' the colour from the cyan readings.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serialc & ResourceStrings.GetString(82438990) & lv_qtdcyanc & ResourceStrings.GetString(82438990) & lv_topercyanc & ResourceStrings.GetString(82438990) & lv_Titulo & ResourceStrings.GetString(82438990) & lv_toner_cyan & ResourceStrings.GetString(82438990) & lv_Color)
                ' The counter argument is Tentativa_Color, not recebidos. The detail line above
                ' still records recebidos.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_Driver, name_file, OID_SerialNumber, lv_Titulo, lv_Color, lv_serialc, Tentativa_Color, lv_qtdcyanc, lv_toner_cyan)
            Catch ex As Exception
            End Try

            'Magenta
            Try
                ' Magenta uses its own serial and level OIDs. Unlike cyan, a failure in this block
                ' is logged.
                Dim lv_serialm As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279))
                Dim lv_qtdmagentac As String
                Dim lv_topermagentac As String = String.Empty

                'titulo
                Dim lv_Titulo As String = _dh.Toner

                Dim lv_toner_magenta As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715)))
                Dim lv_Color As String = _dh.Color_Magenta

                ' Same -3 to 1 replacement as for cyan, applied before the value is written
                ' anywhere.
                If lv_toner_magenta.Equals(-3) Then lv_toner_magenta = 1

                lv_qtdmagentac = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serialm & ResourceStrings.GetString(82438990) & lv_qtdmagentac & ResourceStrings.GetString(82438990) & lv_topermagentac & ResourceStrings.GetString(82438990) & lv_Titulo & ResourceStrings.GetString(82438990) & lv_toner_magenta & ResourceStrings.GetString(82438990) & lv_Color)
                ' As with cyan, Tentativa_Color is passed as the counter argument.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_Driver, name_file, OID_SerialNumber, lv_Titulo, lv_Color, lv_serialm, Tentativa_Color, lv_qtdmagentac, lv_toner_magenta)
            Catch ex As Exception

                ' Same five-entry error block as the supply handler in ReadDeviceStatus, including
                ' the ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            'yelow
            Try
                ' Yellow follows the magenta pattern with its own serial and level OIDs.
                Dim lv_serialy As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954))
                Dim lv_qtdyelowc As String
                Dim lv_toneryelowc As String = String.Empty

                'titulo
                Dim lv_Titulo As String = _dh.Toner

                Dim lv_toner_yelow As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894)))
                Dim lv_Color As String = _dh.Color_Yellow
                ' An exact -3 reading is replaced by 1.
                If lv_toner_yelow.Equals(-3) Then lv_toner_yelow = 1

                lv_qtdyelowc = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serialy & ResourceStrings.GetString(82438990) & lv_qtdyelowc & ResourceStrings.GetString(82438990) & lv_toneryelowc & ResourceStrings.GetString(82438990) & lv_Titulo & ResourceStrings.GetString(82438990) & lv_toner_yelow & ResourceStrings.GetString(82438990) & lv_Color)
                ' Tentativa_Color is the counter argument here too.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_Driver, name_file, OID_SerialNumber, lv_Titulo, lv_Color, lv_serialy, Tentativa_Color, lv_qtdyelowc, lv_toner_yelow)
            Catch ex As Exception

                ' A yellow failure is logged with the ip, and the black block still runs
                ' afterwards.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            'Black
            Try
                ' Black reads serial and level from OIDs different from the single supply OIDs of
                ' the other readers.
                Dim lv_serialk As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932))
                Dim lv_qtdblackc As String
                Dim lv_tonerblackc As String = String.Empty

                'titulo
                Dim lv_Titulo As String = _dh.Toner

                Dim lv_toner_black As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856)))
                Dim lv_Color As String = _dh.Color_Black
                ' An exact -3 reading is replaced by 1.
                If lv_toner_black.Equals(-3) Then lv_toner_black = 1

                lv_qtdblackc = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serialk & ResourceStrings.GetString(82438990) & lv_qtdblackc & ResourceStrings.GetString(82438990) & lv_tonerblackc & ResourceStrings.GetString(82438990) & lv_Titulo & ResourceStrings.GetString(82438990) & lv_toner_black & ResourceStrings.GetString(82438990) & lv_Color)
                ' Black is the one colour whose SaveSupplyLevel call receives recebidos as the
                ' counter; cyan, magenta and yellow receive Tentativa_Color.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_Driver, name_file, OID_SerialNumber, lv_Titulo, lv_Color, lv_serialk, recebidos, lv_qtdblackc, lv_toner_black)
            Catch ex As Exception

                ' Same five-entry block as the other colours.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Runs after all four colour blocks, whether or not any of them failed.
            Alertas = GetDeviceAlerts(ip, community, version)

            ' The event lookup gets recebidos, not Tentativa_Color.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, OID_SerialNumber, _deviceName, _deviceSerial, recebidos)

            Try

                ' As in the other readers, a WriteXMLData failure skips SaveInventoryReport.
                WriteXMLData(ip, community, version, name_file, name_Driver, OID_SerialNumber, date_day)
                SaveInventoryReport(_deviceName, _deviceSerial, date_day, name_file, name_Driver, OID_SerialNumber, IpAddress, Modelo_,
                                Marca_Externo, SubnetMask, Gateway, ip, Marca_, az, header)
            Catch ex As Exception

                ' This block logs the fixed text and ex.Message without the ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Outer SNMP handler, identical in shape to ReadDeviceStatus; the method returns
            ' normally after logging.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as ReadDeviceStatus with one toner, but impressoras and impressoras_t are both
    ''' read directly from the device instead of one being derived.
    ''' </summary>
    Private Sub ReadMonoDeviceStatus(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal shared_flag As Boolean)

        Try
            Dim recebidos As Integer

            Dim az As String = ResourceStrings.GetString(82439336)

            Dim Header As String = ResourceStrings.GetString(82437233)

            Dim date_day As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim date_hour As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' name_driver uses the third reader-specific resource.
            Dim name_driver As String = ResourceStrings.GetString(82427077)
            Dim name_file As String = ResourceStrings.GetString(82433345)

            Dim Marca_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82345200))
            Dim Modelo_ As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim Marca_Externo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            Select Case Marca_Externo
                Case ResourceStrings.GetString(82437027)
                    Marca_Externo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Marca_Externo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Marca_Externo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Marca_Externo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Marca_Externo = ResourceStrings.GetString(82436943)
            End Select

            Dim OID_SerialNumber As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            Dim IpAddress As String = String.Empty
            Dim SubnetMask As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Gateway As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' recebidos is read from the same OID as in the other two readers.
            recebidos = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

            'impressoes
            Dim Impressas_Color As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345044))
            Dim Impressas_Print As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345134))
            Dim Impressas_Preto As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342111))
            ' Both of these are queried directly with no subtraction. impressoras_t comes from an
            ' OID different from the one ReadDeviceStatus uses.
            Dim impressoras_t As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345466))
            Dim impressoras As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342468))

            ' Six report lines as in ReadDeviceStatus, but the Print line comes before the Color
            ' line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82436922) & recebidos)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437526) & Impressas_Print)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437538) & Impressas_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82390642) & Impressas_Preto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82397900) & impressoras)
            ' impressoras_t is the last line and uses the same label resource as in
            ' ReadDeviceStatus.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82437485) & impressoras_t)

            'Toner
            Try
                ' The toner block uses the same serial and level OIDs as the ReadDeviceStatus
                ' supply. Its Catch is empty, so a failure here leaves no _errorLog entry and the
                ' method continues with the alerts.
                Dim lv_serial As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                Dim lv_qtdc As String
                Dim lv_topercy As String = String.Empty

                Dim lv_Titulo As String = _dh.Toner

                Dim lv_toner As Integer = (QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309)))
                Dim lv_Cor As String = _dh.Color_Black

                ' Unlike ReadDeviceStatus, an exact -3 reading is replaced by 1 before it is
                ' written.
                If lv_toner.Equals(-3) Then lv_toner = 1

                lv_qtdc = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_day & ResourceStrings.GetString(82438990) & OID_SerialNumber & ResourceStrings.GetString(82438990) & recebidos & ResourceStrings.GetString(82438990) & lv_serial & ResourceStrings.GetString(82438990) & lv_qtdc & ResourceStrings.GetString(82438990) & lv_topercy & ResourceStrings.GetString(82438990) & lv_Titulo & ResourceStrings.GetString(82438990) & lv_toner & ResourceStrings.GetString(82438990) & lv_Cor)
                ' recebidos is the counter argument, as in ReadDeviceStatus.
                SaveSupplyLevel(_deviceName, _deviceSerial, date_hour, name_driver, name_file, OID_SerialNumber, lv_Titulo, lv_Cor, lv_serial, recebidos, lv_qtdc, lv_toner)
            Catch ex As Exception
            End Try

            ' Runs regardless of whether the toner block succeeded. An SnmpException here or in
            ' the event lookup skips the XML and inventory writes.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, OID_SerialNumber, _deviceName, _deviceSerial, recebidos)

            Try
                ' A failure in WriteXMLData prevents SaveInventoryReport from running for this
                ' device.
                WriteXMLData(ip, community, version, name_file, name_driver, OID_SerialNumber, date_day)
                SaveInventoryReport(_deviceName, _deviceSerial, date_day, name_file, name_driver, OID_SerialNumber, IpAddress, Modelo_,
                                Marca_Externo, SubnetMask, Gateway, ip, Marca_, az, Header)
            Catch ex As Exception
                ' Logs a fixed text and ex.Message inside the framing lines, without the ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException
            ' Same outer SNMP handling as the other two readers: the ip and message are logged and
            ' the method returns normally.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
