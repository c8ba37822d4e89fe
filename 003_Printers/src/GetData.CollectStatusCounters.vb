' Collects one device's status and counters through value queries keyed by resource strings, then
' turns the results into report lines and per-supply detail lines. It also saves the supply
' levels, the alerts, the XML data and an inventory record. The steps run in a fixed order inside
' one Try: identity and status text, nine counter lines into _reportLines, four colour toner
' ratios plus one waste-toner level into _detailLines with a SaveSupplyLevel per supply, then
' alerts, then the XML and inventory output. State is shared through class fields: the two line
' lists are cleared at the start, and DeviceHomolog, Alertas and Eventos are overwritten. An
' SnmpException raised outside the nested Try blocks ends the run and is logged with the device
' ip.
Imports TorneRo.Printers.Library.Constantes
Imports System.Net.NetworkInformation
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Text
Imports SnmpSharpNet
Imports System.Management
Imports System.Xml.XPath
Imports System.ServiceProcess

Partial Public Class GetData

    ''' <summary>
    ''' Every query below receives the same ip, community and modelo, and differs only in the
    ''' resource-string key it passes.
    ''' </summary>
    Private Sub CollectStatusCounters(ByVal ip As String, ByVal community As String, ByVal modelo As String, ByVal ignoraEventos As Boolean)

        ' Never assigned, so every SaveSupplyLevel call below passes 0 for this argument.
        Dim valor_padrao As Integer

        Try
            ' Overwrites a class field on every call, so whatever reads DeviceHomolog later sees
            ' the value from the most recent device.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim device_type As String
            Dim ultima_coleta As String
            Dim suprimento_desc As String
            Dim info_suprimento As String
            Dim tipo_suprimento As String
            Dim cor As String
            Dim nivel_pc As Integer
            Dim estado As String
            Dim info_adicional As String
            Dim toner_total As Integer
            Dim nome As String
            Dim host_name As String
            Dim hora_coleta_formatada As String
            Dim toner_black_total As Integer
            Dim toner_black_level_atual As Integer

            Dim desc As String = ResourceStrings.GetString(82443000)
            Dim contato As String = ResourceStrings.GetString(82437233)
            ' Each timestamp calls DateTime.Now separately, with its own format. ultima_coleta
            ' goes into the report lines, detail lines, XML and inventory, while
            ' hora_coleta_formatada is passed only to SaveSupplyLevel.
            ultima_coleta = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hora_coleta_formatada = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' These lists are class fields, so they must be cleared first. Otherwise lines from
            ' the previous device would remain alongside this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            nome = ResourceStrings.GetString(82349209)
            ' The fields read here are kept for later output, but the report and detail lines use
            ' the _deviceName and _deviceSerial fields rather than host_name or serie.
            host_name = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82412659))
            device_type = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82390088))
            Dim serie As String = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82349204))
            Dim marca As String = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82408655))
            Dim modelo_ As String = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82442456))
            Dim dado_extra1 As String = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82436163))
            Dim dado_extra2 As String = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82436187))
            estado = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82442432))

            ' Maps the raw status text to a replacement text when it matches one of five resource
            ' strings. Any other value, including an empty one, passes through unchanged.
            Select Case estado
                Case ResourceStrings.GetString(82437027)
                    estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    estado = ResourceStrings.GetString(82436943)
            End Select

            toner_total = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408234))
            toner_black_total = 0
            ' The key used here (82409131) is read again for contador_extra4, and key 82408471 is
            ' read three times in this block. Each read is a separate query, so repeated reads of
            ' one key are not guaranteed to agree.
            toner_black_level_atual = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82409131)) + QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408471))
            Dim main_tray_pc As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82348219))
            ' This is the sum of the two values that are read again below as contador_extra1 and
            ' contador_extra2. For example, 3000 + 500 gives 3500 when both reads agree.
            Dim toner_black_level_total As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408471)) + QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408602))
            Dim contador_extra1 As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408471))
            Dim contador_extra2 As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408602))
            Dim contador_extra3 As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82409273))
            Dim contador_extra4 As Integer = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82408552)) + QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82409131))

            ' Replaces the zero set above. For example, a toner_total of 10000 and a
            ' toner_black_level_atual of 6000 give 4000. A level above the total yields a negative
            ' result, which is still reported.
            toner_black_total = toner_total - toner_black_level_atual

            ' All nine report lines share one prefix: device name, serial, collection time and
            ' device type, separated by the 82438990 string. After the prefix, each line has its
            ' own label string followed by one counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82436922) & toner_total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82443894) & toner_black_level_atual)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82443870) & toner_black_total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82380239) & main_tray_pc)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82437526) & toner_black_level_total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82349153) & contador_extra1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82349142) & contador_extra2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82390642) & contador_extra3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82437538) & contador_extra4)

            ' The description is read outside the inner Try. A failure here therefore ends the
            ' whole run through the outer Catch instead of skipping only this supply.
            suprimento_desc = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82442369))
            ' Reset for each supply so that no text carries over from the previous block.
            ' info_adicional appears in the detail line but is not passed to SaveSupplyLevel.
            info_suprimento = String.Empty
            info_adicional = String.Empty
            tipo_suprimento = _dh.Toner
            cor = _dh.Color_Cyan
            ' VB "/" on Integers yields a Double, so the ratio is not truncated before scaling.
            ' For example, 450 / 600 * 100 gives 75. CInt rounds halves to even, so 1 / 40 * 100 =
            ' 2.5 becomes 2. A zero capacity (a supply the device lacks) gives Infinity or NaN and
            ' CInt throws OverflowException. The empty Catch drops only that supply, as in the other
            ' readers, so the remaining supplies, alerts and saves still run.
            Try
                nivel_pc = CInt(QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442309)) / QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442339)) * 100)
                ' The detail line has eleven separated fields, ending with supply type, level and
                ' colour. It is added only when the level division succeeds, so a failed supply
                ' leaves no detail line and no saved level.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82438990) & toner_total & ResourceStrings.GetString(82438990) & suprimento_desc & ResourceStrings.GetString(82438990) & info_suprimento & ResourceStrings.GetString(82438990) & info_adicional & ResourceStrings.GetString(82438990) & tipo_suprimento & ResourceStrings.GetString(82438990) & nivel_pc & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_coleta_formatada, host_name, nome, device_type, tipo_suprimento, cor, suprimento_desc, valor_padrao, info_suprimento, nivel_pc)
            Catch
            End Try

            suprimento_desc = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82442279))
            info_suprimento = String.Empty
            info_adicional = String.Empty
            tipo_suprimento = _dh.Toner
            cor = _dh.Color_Magenta
            Try
                ' Follows the same current/capacity rule as the cyan block. If this throws,
                ' nivel_pc keeps its earlier value, but that value is neither added nor saved,
                ' because both of those steps come after the division.
                nivel_pc = CInt(QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442715)) / QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442745)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82438990) & toner_total & ResourceStrings.GetString(82438990) & suprimento_desc & ResourceStrings.GetString(82438990) & info_suprimento & ResourceStrings.GetString(82438990) & info_adicional & ResourceStrings.GetString(82438990) & tipo_suprimento & ResourceStrings.GetString(82438990) & nivel_pc & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_coleta_formatada, host_name, nome, device_type, tipo_suprimento, cor, suprimento_desc, valor_padrao, info_suprimento, nivel_pc)
            Catch
            End Try

            suprimento_desc = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82437954))
            info_suprimento = String.Empty
            info_adicional = String.Empty
            tipo_suprimento = _dh.Toner
            cor = _dh.Color_Yellow
            Try
                ' The yellow level uses its own pair of keys, scaled the same way. For example,
                ' 120 / 400 * 100 gives 30.
                nivel_pc = CInt(QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82437894)) / QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82437924)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82438990) & toner_total & ResourceStrings.GetString(82438990) & suprimento_desc & ResourceStrings.GetString(82438990) & info_suprimento & ResourceStrings.GetString(82438990) & info_adicional & ResourceStrings.GetString(82438990) & tipo_suprimento & ResourceStrings.GetString(82438990) & nivel_pc & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_coleta_formatada, host_name, nome, device_type, tipo_suprimento, cor, suprimento_desc, valor_padrao, info_suprimento, nivel_pc)
            Catch
            End Try

            suprimento_desc = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82442932))
            info_suprimento = String.Empty
            info_adicional = String.Empty
            tipo_suprimento = _dh.Toner
            cor = _dh.Color_Black
            Try
                ' The black level uses its own pair of keys. Unlike the three colour blocks, its
                ' failure is likewise swallowed only for this supply.
                nivel_pc = CInt(QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442856)) / QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82442902)) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82438990) & toner_total & ResourceStrings.GetString(82438990) & suprimento_desc & ResourceStrings.GetString(82438990) & info_suprimento & ResourceStrings.GetString(82438990) & info_adicional & ResourceStrings.GetString(82438990) & tipo_suprimento & ResourceStrings.GetString(82438990) & nivel_pc & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_coleta_formatada, host_name, nome, device_type, tipo_suprimento, cor, suprimento_desc, valor_padrao, info_suprimento, nivel_pc)
            Catch
            End Try

            suprimento_desc = QueryValueText(ip, community, modelo, ResourceStrings.GetString(82410169))
            info_suprimento = String.Empty
            info_adicional = String.Empty
            tipo_suprimento = _dh.Waste_Toner
            cor = _dh.Color_Na
            ' The waste-toner level is taken directly as a single value, not as a ratio, and it
            ' sits outside any inner Try. An SnmpException here goes to the outer Catch, and any
            ' other exception leaves this method.
            nivel_pc = QueryValueInt(ip, community, modelo, ResourceStrings.GetString(82410111))
            _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ultima_coleta & ResourceStrings.GetString(82438990) & device_type & ResourceStrings.GetString(82438990) & toner_total & ResourceStrings.GetString(82438990) & suprimento_desc & ResourceStrings.GetString(82438990) & info_suprimento & ResourceStrings.GetString(82438990) & info_adicional & ResourceStrings.GetString(82438990) & tipo_suprimento & ResourceStrings.GetString(82438990) & nivel_pc & ResourceStrings.GetString(82438990) & cor)
            SaveSupplyLevel(_deviceName, _deviceSerial, hora_coleta_formatada, host_name, nome, device_type, tipo_suprimento, cor, suprimento_desc, valor_padrao, info_suprimento, nivel_pc)

            ' Both results are stored in class fields. The second call goes through _deviceEvents
            ' and also receives the device type, name, serial and toner_total.
            Alertas = GetDeviceAlerts(ip, community, modelo)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, modelo, device_type, _deviceName, _deviceSerial, toner_total)


            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped, and both
                ' failures are handled by the Catch below.
                WriteXMLData(ip, community, modelo, nome, host_name, device_type, ultima_coleta)

                ' The inventory record uses the mapped estado text and the values queried at the
                ' start. For marca, desc and contato, the inventory save is their only use in this
                ' method.
                SaveInventoryReport(_deviceName, _deviceSerial, ultima_coleta, nome, host_name, device_type, serie, modelo_, estado, dado_extra1, dado_extra2, ip, marca, desc, contato)

            Catch ex As Exception

                ' Catches every exception type, including SnmpException, so failures in the output
                ' step are logged here and never reach the outer handler.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch exSNMP As SnmpException

            ' Lines already added to _reportLines and _detailLines, and supply levels already
            ' saved, remain after this point. Only the steps after the failing query are skipped.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82349118))
            ' The ip is logged on its own timestamped line, so the failing device can be
            ' identified apart from the exception message that follows.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSNMP.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
