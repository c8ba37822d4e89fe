' Reads page counters, status and supply levels from one networked printer over SNMP and records
' them in report rows, per-supply saves and an inventory record. Both methods query values with
' QueryValueText or QueryValueInt, using the address, community and version they receive. They
' clear and refill the shared _reportLines and _detailLines lists, call the sheet-counter helper,
' write through WriteXMLData and SaveInventoryReport, and finally refresh Alertas and Eventos.
' CollectSupplyCounters reads eight supplies itself, each in its own Try, so one failing supply
' only produces a _logger entry. CollectSupplyCountersHex reads no supplies itself and hands that
' work to PollPrinterBasic. Both methods report SNMP failures as separator-framed blocks in
' _errorLog, followed by a GravaLogError call.
Imports System.Data.OleDb
Imports Resources
Imports SnmpSharpNet
Imports Printers.DatabaseIntegration
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.ServiceProcess
Imports System.Data.Odbc

Partial Public Class GetData

#Region "LEXMARK"

    ''' <summary>
    ''' Uses _dh, _logger and _deviceEvents, so these must be set before the call. Failures are
    ''' handled at two levels. Each supply has its own Catch that logs the error and moves on to the
    ''' next supply. The outer Try catches only SnmpException, so any other exception from the
    ''' header queries, the report rows or the final alert calls leaves this method and reaches the
    ''' caller.
    ''' </summary>
    Private Sub CollectSupplyCounters(ByVal as_ip As String, ByVal as_community As String, ByVal as_version As String)

        ' DeviceHomolog is assigned before any SNMP query, so it is set even when every query
        ' below fails. CollectSupplyCountersHex never assigns it.
        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            Dim ls_supply_type, ls_supply_description, ls_supply_part_number, ls_object_color, ls_supply_level As String
            Dim ll_uso_atual, ll_uso_maximo As Integer
            Dim ls_device_model, ldt_date_update_with_time As String
            Dim ll_paginas_total As Integer
            Dim ls_device_alerts, ls_device_alerts_column As String
            Dim ll_paginas_coloridas As Integer
            Dim ldt_date_update, ls_status_traduzido, ls_status As String
            Dim ll_percent_black, ll_percent_cyan, ll_percent_magenta, ll_percent_yellow, ll_percent_transfer, ll_percent_imaging, ll_percent_maintenance, ll_percent_waste As Integer
            ' The device code and reference come from resources, not from the device. They pass
            ' unchanged to SaveInventoryReport at the end.
            Dim ls_device_code As String = ResourceStrings.GetString(82443000)
            Dim ls_device_reference As String = ResourceStrings.GetString(82439333)

            ' Two timestamps are kept: the date-only one goes into report rows and device status,
            ' the one with time into detail rows and SaveSupplyLevel.
            ldt_date_update = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both timestamps are taken from separate DateTime.Now calls, so at a boundary the two
            ' may differ by a moment.
            ldt_date_update_with_time = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are instance state shared across calls. Clearing them first keeps the
            ' rows added below limited to this device. If an SnmpException ends the method part
            ' way, the lists keep whatever rows were added up to that point.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The header values are queried one after another. An SnmpException from any of them
            ' skips the report rows, all supplies and the inventory write, and jumps straight to
            ' the outer Catch.
            ls_device_alerts = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82433742))
            ls_device_model = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439309))
            Dim ls_device_errors As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439279))
            Dim ls_mac_address As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439233))
            Dim ls_error_message As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82442456))
            ' These two are never filled in this method, so SaveInventoryReport receives empty
            ' strings for them. The hex variant fills them from queried values.
            Dim ls_kit_status As String = String.Empty
            Dim ls_color_alert As String = String.Empty

            ' The total and colour counters are read with QueryValueInt. The separate supply
            ' blocks later reuse these two numbers as the page counter in their rows.
            ll_paginas_total = QueryValueInt(as_ip, as_community, as_version, ResourceStrings.GetString(82444192))
            ll_paginas_coloridas = QueryValueInt(as_ip, as_community, as_version, ResourceStrings.GetString(82440652))
            ' Black pages are derived, not queried: total minus colour. For example, 10000 total
            ' and 2500 colour gives 7500. A colour count above the total gives a negative number.
            Dim ll_paginas_preto As Integer = ll_paginas_total - ll_paginas_coloridas

            ' Starts empty so that a status matching none of the cases below reaches
            ' SaveInventoryReport as an empty string.
            ls_status_traduzido = String.Empty
            ls_status = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82442432))
            ' Compares the raw status text with five resource strings and stores the matching
            ' replacement in a separate variable. The raw ls_status itself is not passed on after
            ' this point.
            Select Case ls_status
                Case ResourceStrings.GetString(82437027) : ls_status_traduzido = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : ls_status_traduzido = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : ls_status_traduzido = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : ls_status_traduzido = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : ls_status_traduzido = ResourceStrings.GetString(82436943)
            End Select

            ' The same alerts column is passed to every SaveSupplyLevel call and to the status
            ' write.
            ls_device_alerts_column = ResourceStrings.GetString(82439669)

            ' The three report rows share the same prefix: name, serial, date-only timestamp and
            ' model, joined by the same separator resource. They differ only in the label resource
            ' and the counter, in this order: total, derived black, then colour pages.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82436922) + CStr(ll_paginas_total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82443894) + CStr(ll_paginas_preto))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82443870) + CStr(ll_paginas_coloridas))

            ' The sheet counters are recorded with the date-only timestamp and the model before
            ' any supply is read. An SnmpException thrown here would skip all supplies.
            LexmarkGetCounters_sheets(as_ip, as_version, as_community, _deviceName, _deviceSerial, ldt_date_update, ls_device_model)

            ls_supply_description = String.Empty
            ls_supply_part_number = String.Empty
            ls_supply_level = String.Empty
            ll_uso_atual = 0
            ll_uso_maximo = 0
            ls_supply_type = String.Empty
            ls_object_color = String.Empty

            '
            ' obtem o percentual de uso atual, maximo e atual do toner do equipamento impresso corrente
            '
            Try
                ' Each block resets the shared working variables first. If a query fails, the
                ' Catch log then names this block's type and colour, and no description, part
                ' number or usage from the previous supply can reach this block's row or save.
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Toner
                ls_object_color = _dh.Color_Black
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436107))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436577))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440610))
                ' The maximum and current usage arrive as text and are converted with CInt. An
                ' empty or non-numeric reply throws, this block's Catch logs it, and neither the
                ' detail row nor SaveSupplyLevel runs for this supply.
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436551)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436508)))
                ' The / operator divides as Double, and CInt then rounds to the nearest integer,
                ' ties to even. For example, 3000 of 12000 gives 25, and 1 of 3 gives 33.33, which
                ' becomes 33. A maximum of zero yields Infinity or NaN, which CInt rejects with an
                ' OverflowException, so the supply is logged and skipped.
                ll_percent_black = CInt(ll_uso_atual / ll_uso_maximo * 100)
                ' The detail row fields, in order, are: name, serial, timestamp with time, model,
                ' page counter, description, part number, level text, supply type, percentage,
                ' colour. The black toner row uses the total page count as its counter.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_total) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_black) + ResourceStrings.GetString(82438990) + _dh.Color_Black)
                ' SaveSupplyLevel receives the same page counter and percentage as the detail row
                ' above, so the two outputs for a supply always agree.
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_total, ls_supply_part_number, ll_percent_black)
            Catch ex As Exception
                ' The log entry holds the address, the type and colour set at the top of this
                ' block, and the exception message. Execution then continues with the next supply,
                ' so one unreadable supply never stops the rest.
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Toner
                ls_object_color = _dh.Color_Cyan
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436469))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436427))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440568))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436385)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436358)))
                ll_percent_cyan = CInt(ll_uso_atual / ll_uso_maximo * 100)
                ' The cyan, magenta and yellow blocks record the colour page count instead of the
                ' total, both in the detail row and in SaveSupplyLevel.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_coloridas) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_cyan) + ResourceStrings.GetString(82438990) + _dh.Color_Cyan)
                ' The percentage variable is only assigned on success. A failed block leaves it at
                ' its default of zero, and nothing reads it again afterwards.
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_coloridas, ls_supply_part_number, ll_percent_cyan)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Toner
                ls_object_color = _dh.Color_Magenta
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440458))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82442796))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440928))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440902)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440863)))
                ll_percent_magenta = CInt(ll_uso_atual / ll_uso_maximo * 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_coloridas) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_magenta) + ResourceStrings.GetString(82438990) + _dh.Color_Magenta)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_coloridas, ls_supply_part_number, ll_percent_magenta)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Toner
                ls_object_color = _dh.Color_Yellow
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441016))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82443392))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440990))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441460)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441421)))
                ll_percent_yellow = CInt(ll_uso_atual / ll_uso_maximo * 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_coloridas) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_yellow) + ResourceStrings.GetString(82438990) + _dh.Color_Yellow)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_coloridas, ls_supply_part_number, ll_percent_yellow)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ' The four non-toner blocks use _dh.Color_Na as colour and the total page count as
                ' counter. Otherwise they follow the same query, percentage, row and save steps as
                ' the toner blocks, each with its own query resources.
                ls_supply_type = _dh.Transfer_Unit
                ls_object_color = _dh.Color_Na
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436831))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436789))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440542))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436747)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436704)))
                ll_percent_transfer = CInt(ll_uso_atual / ll_uso_maximo * 100)
                ' The colour field is written from _dh.Color_Na directly rather than from
                ' ls_object_color. Both hold the same value here, so changing one without the
                ' other would make the row and the save disagree.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_total) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_transfer) + ResourceStrings.GetString(82438990) + _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_total, ls_supply_part_number, ll_percent_transfer)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Image_Transfer_Kit
                ls_object_color = _dh.Color_Na
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436665))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436639))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440500))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82437109)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82437066)))
                ll_percent_imaging = CInt(ll_uso_atual / ll_uso_maximo * 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_total) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_imaging) + ResourceStrings.GetString(82438990) + _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_total, ls_supply_part_number, ll_percent_imaging)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Maintenance_Kit
                ls_object_color = _dh.Color_Na
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440820))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82443160))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440778))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82440736)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441209)))
                ll_percent_maintenance = CInt(ll_uso_atual / ll_uso_maximo * 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_total) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_maintenance) + ResourceStrings.GetString(82438990) + _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_total, ls_supply_part_number, ll_percent_maintenance)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            Try
                ls_supply_description = String.Empty
                ls_supply_part_number = String.Empty
                ls_supply_level = String.Empty
                ll_uso_atual = 0
                ll_uso_maximo = 0
                ls_supply_type = String.Empty
                ls_object_color = String.Empty
                ls_supply_type = _dh.Waste_Toner
                ls_object_color = _dh.Color_Na
                ls_supply_description = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441182))
                ls_supply_part_number = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82443028))
                ls_supply_level = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441140))
                ll_uso_maximo = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441098)))
                ll_uso_atual = CInt(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82441059)))
                ll_percent_waste = CInt(ll_uso_atual / ll_uso_maximo * 100)
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update_with_time + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82438990) + CStr(ll_paginas_total) + ResourceStrings.GetString(82438990) + ls_supply_description + ResourceStrings.GetString(82438990) + ls_supply_part_number + ResourceStrings.GetString(82438990) + ls_supply_level + ResourceStrings.GetString(82438990) + ls_supply_type + ResourceStrings.GetString(82438990) + CStr(ll_percent_waste) + ResourceStrings.GetString(82438990) + _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, ldt_date_update_with_time, ls_device_alerts, ls_device_alerts_column, ls_device_model, ls_supply_type, ls_object_color, ls_supply_description, ll_paginas_total, ls_supply_part_number, ll_percent_waste)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) + as_ip, ResourceStrings.GetString(82381838) + ls_supply_type + ResourceStrings.GetString(82412121) + ls_object_color + ResourceStrings.GetString(82415561) + ex.Message)
            End Try

            ' The inventory output runs after all supply blocks, so it happens even when some
            ' supplies failed. WriteXMLData and SaveInventoryReport share this Try, so an
            ' exception in WriteXMLData skips SaveInventoryReport.
            Try
                WriteXMLData(as_ip, as_community, as_version, ls_device_alerts_column, ls_device_alerts, ls_device_model, ldt_date_update)
                ' Receives the translated status, the two empty kit and colour fields, the MAC
                ' address, the error values read at the start, and the resource-based code and
                ' reference.
                SaveInventoryReport(_deviceName, _deviceSerial, ldt_date_update, ls_device_alerts_column, ls_device_alerts, ls_device_model, ls_device_errors, ls_error_message, ls_status_traduzido, ls_color_alert, ls_kit_status, as_ip, ls_mac_address, ls_device_code, ls_device_reference)
            Catch ex As Exception
                ' The failure is written to _errorLog as a framed block: a separator line, two
                ' date-stamped lines, and a closing separator. GravaLogError is then called.
                ' Unlike the supply Catches, this path does not use _logger, and execution
                ' continues to the alert calls.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are refreshed last. This happens only when no SnmpException has
            ' escaped earlier. _deviceEvents receives the model and total page count already read,
            ' rather than querying them again.
            Alertas = GetDeviceAlerts(as_ip, as_community, as_version)
            Eventos = _deviceEvents.GetDeviceAlerts(as_ip, as_community, as_version, ls_device_model, _deviceName, _deviceSerial, ll_paginas_total)

        Catch snmpEx As SnmpException
            ' Only SnmpException is handled here. It is logged in the same framed format, with the
            ' device address and the exception message on separate date-stamped lines, before
            ' GravaLogError is called.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_ip)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same header, inventory and alert flow as CollectSupplyCounters, with these
    ''' differences. It writes only the total report row, with no black or colour split. It fills
    ''' kit status and colour alert from two queried values run through HexToString. It reads no
    ''' supplies itself and calls PollPrinterBasic instead. It does not assign DeviceHomolog.
    ''' </summary>
    Private Sub CollectSupplyCountersHex(ByVal as_ip As String, ByVal as_community As String, ByVal as_version As String)

        Try
            Dim ls_status, ls_device_model, ldt_date_update, ls_device_alerts As String
            Dim ll_paginas_total As Integer
            Dim ls_device_alerts_column As String
            ' The device code comes from a different resource than in CollectSupplyCounters. The
            ' reference uses the same resource.
            Dim ls_device_code As String = ResourceStrings.GetString(82439336)
            Dim ls_device_reference As String = ResourceStrings.GetString(82439333)

            ' Only the date-only timestamp is kept. It is used for the report row, the sheet
            ' counters, the inventory write and the error lines.
            ldt_date_update = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ls_device_alerts = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82433742))
            ls_device_model = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439309))
            Dim ls_device_errors As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439279))
            Dim ls_mac_address As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82439233))
            Dim ls_error_message As String = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82442456))
            ' Every occurrence of the separator resource is removed from the queried text before
            ' HexToString converts it. These two queries run inside the outer Try, so an
            ' SnmpException here ends the method before any report row exists.
            Dim ls_kit_status As String = HexToString(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ls_color_alert As String = HexToString(QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The total comes from a different query resource than in CollectSupplyCounters, and
            ' no colour count is read, so only one counter row is possible.
            ll_paginas_total = QueryValueInt(as_ip, as_community, as_version, ResourceStrings.GetString(82439498))

            ls_status = QueryValueText(as_ip, as_community, as_version, ResourceStrings.GetString(82442432))
            ' Unlike CollectSupplyCounters, the replacement overwrites ls_status itself. An
            ' unmatched status therefore reaches SaveInventoryReport as the raw device text rather
            ' than as an empty string.
            Select Case ls_status
                Case ResourceStrings.GetString(82437027) : ls_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : ls_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : ls_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : ls_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : ls_status = ResourceStrings.GetString(82436943)
            End Select

            ls_device_alerts_column = ResourceStrings.GetString(82439669)

            ' This is the only report row written in this method: the same prefix as in
            ' CollectSupplyCounters, followed by the total label and total pages.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ldt_date_update + ResourceStrings.GetString(82438990) + ls_device_model + ResourceStrings.GetString(82436922) + CStr(ll_paginas_total))

            LexmarkGetCounters_sheets(as_ip, as_version, as_community, _deviceName, _deviceSerial, ldt_date_update, ls_device_model)
            ' PollPrinterBasic is called after the sheet counters and before the inventory write.
            ' No detail row or SaveSupplyLevel call is made in this method itself.
            PollPrinterBasic(as_ip, as_community, as_version)

            ' As in CollectSupplyCounters, a failure in WriteXMLData skips SaveInventoryReport.
            ' The error goes to _errorLog, and execution continues to the alert refresh.
            Try
                WriteXMLData(as_ip, as_community, as_version, ls_device_alerts_column, ls_device_alerts, ls_device_model, ldt_date_update)
                SaveInventoryReport(_deviceName, _deviceSerial, ldt_date_update, ls_device_alerts_column, ls_device_alerts, ls_device_model, ls_device_errors, ls_error_message, ls_status, ls_color_alert, ls_kit_status, as_ip, ls_mac_address, ls_device_code, ls_device_reference)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' This is reached only when no SnmpException escaped above. The total page count
            ' passed here is the single counter read at the start.
            Alertas = GetDeviceAlerts(as_ip, as_community, as_version)
            Eventos = _deviceEvents.GetDeviceAlerts(as_ip, as_community, as_version, ls_device_model, _deviceName, _deviceSerial, ll_paginas_total)

        Catch snmpEx As SnmpException
            ' Uses the same framed SnmpException block as CollectSupplyCounters. Any other
            ' exception type from the outer section is not caught here and reaches the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_ip)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
