' Polls one printer over SNMP and records its page counters, its supply levels and its inventory
' data for the device named in `_deviceName` and `_deviceSerial`. It clears the shared
' `_reportLines` and `_detailLines` lists, then fills `_reportLines` with four counter lines and
' `_detailLines` with one line per supply that reads successfully. Each supply value is also
' passed to `SaveSupplyLevel`. Each supply is read inside its own Try, so one unreadable supply is
' logged through `_logger` and the rest are still read. After the supplies, the XML data and the
' inventory report are written, and errors there go to `_errorLog` and `GravaLogError`. Device
' alerts and events are gathered last. An SNMP failure outside the inner blocks ends the whole
' poll and is recorded in `_errorLog`.
Partial Public Class GetData

#Region " Monitoring Procedure "

    'Proc to collect data (Status)
    Private Sub CollectDeviceData(ipAddress As String, snmpCommunity As String, snmpVersion As String)

        'Init var
        DeviceHomolog = ResourceStrings.GetString(82437252)
        ' Only `SnmpSharpNet.SnmpException` is caught by this outer Try. Any other exception
        ' raised outside the inner Try blocks leaves this Sub and goes to the caller.
        Try

            'Init Vars - My Printer Info 
            Dim supply_type, supply_description, supply_part_number, supply_color, device_identifier, supply_serial As String
            Dim supply_level, supply_capacity As Integer
            Dim hora_cadastro As String
            Dim counter_total_all As Integer
            Dim device_model, device_manufactor As String
            Dim counter_total_color As Integer
            Dim data_cadastro As String
            Dim totalcheck As Integer
            Dim printer_status, printer_status_code As String
            ' Each percentage is set only by its own supply block. None of them is read after that
            ' block, so a failed block has no effect on the others.
            Dim black_percent, cyan_percent, magenta_percent, yellow_percent, transfer_percent, image_transfer_kit_percent, maintenance_kit_percent, waste_toner_percent As Integer

            'Set Vars
            Dim ip_wins As String = ResourceStrings.GetString(82443000)

            ' `ip_wins` and `as_net` come from resources and are used only as the last two
            ' arguments of `SaveInventoryReport`.
            Dim as_net As String = ResourceStrings.GetString(82437233)

            ' `data_cadastro` stamps the report lines, the XML data and the inventory record.
            ' `hora_cadastro` stamps the detail lines and `SaveSupplyLevel`. Both are formatted
            ' from `Date.Now`, each with its own resource format.
            data_cadastro = Format(Date.Now, ResourceStrings.GetString(82439080))
            hora_cadastro = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Clear Actions
            _reportLines.Clear()
            ' The lists are class fields. Clearing them first means that, when this Sub finishes,
            ' they hold only this device's lines.
            _detailLines.Clear()

            'Device Infos
            device_model = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82433742))
            ' `device_identifier` goes into every report line, every detail line and every save
            ' call. It links all the records of one poll to this device.
            device_identifier = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439309))
            ' `device_alert`, `printer_program` and `maintenance_alert` are not used in any
            ' calculation. They are only passed on to `SaveInventoryReport`.
            Dim device_alert As String = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439279))
            Dim printer_program As String = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439233))
            Dim maintenance_alert As String = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442456))
            ' Always empty in this procedure, yet still passed to SaveInventoryReport so that its
            ' field order is kept.
            Dim device_sms As String = String.Empty
            ' Like `device_sms`, this stays empty and is only passed to `SaveInventoryReport` to
            ' keep its argument position.
            Dim ip_ping_status As String = String.Empty

            'Get Counters
            counter_total_all = QueryValueInt(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82444192))
            ' The color counter is queried separately so that the black count can be derived from
            ' the total instead of being read.
            counter_total_color = QueryValueInt(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440652))
            ' The black count is the total minus the color count. For example, a total of 10000
            ' and a color count of 3000 give 7000 black pages.
            Dim counter_total_black As Integer = counter_total_all - counter_total_color

            ' `totalcheck` is the sum of three further counters. For example, 100 + 20 + 5 gives
            ' 125, which is written as the fourth report line.
            totalcheck = 0
            totalcheck = totalcheck + QueryValueInt(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82380028))
            totalcheck = totalcheck + QueryValueInt(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82379986))
            totalcheck = totalcheck + QueryValueInt(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82379944))

            'Printer Status
            printer_status = String.Empty
            ' The status code is read as text and matched exactly against five resource values. An
            ' empty code or one that matches none of them leaves `printer_status` empty, and that
            ' empty value is what `SaveInventoryReport` receives.
            printer_status_code = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case printer_status_code
                Case ResourceStrings.GetString(82437027)
                    printer_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printer_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printer_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printer_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printer_status = ResourceStrings.GetString(82436943)
            End Select

            ' The manufacturer is fixed from a resource, not queried. The same value goes to every
            ' `SaveSupplyLevel` call, to `WriteXMLData` and to `SaveInventoryReport`.
            device_manufactor = ResourceStrings.GetString(82439669)

            ' All four report lines share the same prefix: name, serial, date and identifier,
            ' joined by one separator. Each line then adds its own label resource and one value,
            ' in this order: total, black, color, `totalcheck`.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82436922) & counter_total_all)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82443894) & counter_total_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82443870) & counter_total_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82437485) & totalcheck)

            ' This call takes `snmpVersion` before `snmpCommunity`, the reverse of the order used
            ' by `QueryValueText` and `QueryValueInt`. Keep that order when you edit the
            ' arguments.
            LexmarkGetCounters_sheets(ipAddress, snmpVersion, snmpCommunity, _deviceName, _deviceSerial, data_cadastro, device_identifier)

            'We have to clear vars 
            'as these too are going to conatin counters of other components 
            'so if any toner params are empty or have a prev value we need to reset those 
            supply_description = String.Empty
            ' These resets are repeated at the start of every supply block below, so each block
            ' begins from empty values.
            supply_part_number = String.Empty
            supply_serial = String.Empty
            supply_level = 0
            supply_capacity = 0
            supply_type = String.Empty
            supply_color = String.Empty

            'Black Toner Impressions Information
            Try
                ' Every field is reset before the reads. A field this block has not yet set
                ' therefore never carries a value from the previous supply.
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                ' Type and color are set before any SNMP query. If a later query or conversion
                ' throws, the catch block's log message still names the supply that failed.
                supply_type = _dh.Toner
                supply_color = _dh.Color_Black

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436107))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436577))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440610))
                ' `CInt` on the queried text throws on empty or non-numeric text. The catch below
                ' then logs the error, and no detail line or `SaveSupplyLevel` call is made for
                ' this supply.
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436551)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436508)))
                ' The `/` operator gives a floating-point result, and `CInt` rounds it. For
                ' example, a level of 37 and a capacity of 80 give 46.25, stored as 46. A level
                ' above capacity gives more than 100. A capacity of 0 gives an infinite or NaN
                ' result, so `CInt` throws and the catch logs it.
                black_percent = CInt(supply_level / supply_capacity * 100)

                'Get Toner Levels in %
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_all & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & black_percent & ResourceStrings.GetString(82438990) & _dh.Color_Black)

                ' `SaveSupplyLevel` runs after the detail line has been added. If it throws, the
                ' detail line stays in `_detailLines` while the catch logs the error.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_all, supply_part_number, black_percent)

            Catch vvv As Exception

                ' The exception is only traced with the IP address, the supply type, the color and
                ' the message. Execution then continues with the next supply.
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & vvv.Message)

            End Try

            'Cyan Toner Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                supply_type = _dh.Toner
                ' The color toner blocks pass `counter_total_color` instead of
                ' `counter_total_all`. This happens both in the detail line and in
                ' `SaveSupplyLevel`.
                supply_color = _dh.Color_Cyan

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436469))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436427))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440568))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436385)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436358)))
                ' The percentage is calculated the same way as for black. For example, a level of
                ' 150 and a capacity of 200 give 75.
                cyan_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_color & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & cyan_percent & ResourceStrings.GetString(82438990) & _dh.Color_Cyan)

                ' The arguments follow the black toner call, with `counter_total_color` and
                ' `cyan_percent` as the counter and the level.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_color, supply_part_number, cyan_percent)

            Catch vvv As Exception

                ' A failed cyan read is logged in the same format as black, and magenta is still
                ' attempted.
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & vvv.Message)

            End Try

            'Magenta Toner Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                supply_type = _dh.Toner
                ' Magenta follows the cyan pattern. It uses the color counter and its own set of
                ' resource keys for description, part number, serial, capacity and level.
                supply_color = _dh.Color_Magenta

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440458))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82442796))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440928))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440902)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440863)))
                magenta_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_color & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & magenta_percent & ResourceStrings.GetString(82438990) & _dh.Color_Magenta)

                ' Magenta is saved with `counter_total_color`, matching the value written in its
                ' detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_color, supply_part_number, magenta_percent)

            Catch ddd As Exception

                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & ddd.Message)

            End Try

            'Yellow Toner Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                supply_type = _dh.Toner
                ' Yellow is the last color toner. It uses the same color counter and its own
                ' resource keys.
                supply_color = _dh.Color_Yellow

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441016))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82443392))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440990))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441460)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441421)))
                yellow_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_color & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & yellow_percent & ResourceStrings.GetString(82438990) & _dh.Color_Yellow)

                ' Yellow is saved with `counter_total_color` and `yellow_percent`.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_color, supply_part_number, yellow_percent)

            Catch xxx As Exception

                ' A yellow failure is logged, and the non-toner supplies below are still read.
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & xxx.Message)

            End Try

            'Transfer Kit Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                'Transfer Description 
                supply_type = _dh.Transfer_Unit
                ' Supplies that are not tied to one toner color use `Color_Na`. This is set both
                ' here and as the last field of the detail line. They are counted against
                ' `counter_total_all`.
                supply_color = _dh.Color_Na

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436831))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436789))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440542))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436747)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436704)))
                ' The transfer unit percentage is calculated like the toner percentages. A
                ' capacity of 0 or non-numeric text fails here and is logged by the catch below.
                transfer_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_all & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & transfer_percent & ResourceStrings.GetString(82438990) & _dh.Color_Na)

                ' The transfer unit is saved with `counter_total_all` and `transfer_percent`.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_all, supply_part_number, transfer_percent)

            Catch tcr As Exception

                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & tcr.Message)

            End Try

            'Image Transfer Kit Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                ' The image transfer kit uses the same layout as the transfer unit. Only the
                ' supply type and the resource keys differ.
                supply_type = _dh.Image_Transfer_Kit
                supply_color = _dh.Color_Na

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436665))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82436639))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440500))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82437109)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82437066)))
                ' For example, a level of 9000 and a capacity of 12000 give 75.
                image_transfer_kit_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_all & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & image_transfer_kit_percent & ResourceStrings.GetString(82438990) & _dh.Color_Na)

                ' The image transfer kit is saved with `counter_total_all` and
                ' `image_transfer_kit_percent`.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_all, supply_part_number, image_transfer_kit_percent)

            Catch vvv As Exception

                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & vvv.Message)

            End Try

            'Maintenance Kit
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                ' The maintenance kit is read with its own resource keys and stored under
                ' `Color_Na`.
                supply_type = _dh.Maintenance_Kit
                supply_color = _dh.Color_Na

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440820))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82443160))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440778))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82440736)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441209)))
                ' The maintenance kit percentage is calculated the same way. For example, a level
                ' of 50000 and a capacity of 200000 give 25.
                maintenance_kit_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_all & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & maintenance_kit_percent & ResourceStrings.GetString(82438990) & _dh.Color_Na)

                ' The maintenance kit is saved with `counter_total_all` and
                ' `maintenance_kit_percent`.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_all, supply_part_number, maintenance_kit_percent)

            Catch zzx As Exception

                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & zzx.Message)

            End Try

            'Waste Kit Impressions Information
            Try
                supply_description = String.Empty
                supply_part_number = String.Empty
                supply_serial = String.Empty
                supply_level = 0
                supply_capacity = 0
                supply_type = String.Empty
                supply_color = String.Empty

                ' The waste toner block is the last supply read. Its failure is logged like the
                ' others and does not stop the XML and inventory step below.
                supply_type = _dh.Waste_Toner
                supply_color = _dh.Color_Na

                supply_description = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441182))
                supply_part_number = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82443028))
                supply_serial = QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441140))
                supply_capacity = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441098)))
                supply_level = CInt(QueryValueText(ipAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82441059)))
                ' The waste toner percentage uses the same level-over-capacity formula as the
                ' other supplies.
                waste_toner_percent = CInt(supply_level / supply_capacity * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hora_cadastro & ResourceStrings.GetString(82438990) & device_identifier & ResourceStrings.GetString(82438990) & counter_total_all & ResourceStrings.GetString(82438990) & supply_description & ResourceStrings.GetString(82438990) & supply_part_number & ResourceStrings.GetString(82438990) & supply_serial & ResourceStrings.GetString(82438990) & supply_type & ResourceStrings.GetString(82438990) & waste_toner_percent & ResourceStrings.GetString(82438990) & _dh.Color_Na)

                ' The waste toner is saved with `counter_total_all` and `waste_toner_percent`.
                SaveSupplyLevel(_deviceName, _deviceSerial, hora_cadastro, device_model, device_manufactor, device_identifier, supply_type, supply_color, supply_description, counter_total_all, supply_part_number, waste_toner_percent)

            Catch zzx As Exception

                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supply_type & ResourceStrings.GetString(82412121) & supply_color & ResourceStrings.GetString(82415561) & zzx.Message)

            End Try

            ' The XML data and the totals are written inside one Try. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this poll.
            Try

                ' `WriteXMLData` receives the connection parameters together with the
                ' manufacturer, model, identifier and `data_cadastro` gathered above.
                Call WriteXMLData(ipAddress, snmpCommunity, snmpVersion, device_manufactor, device_model, device_identifier, data_cadastro)

                ' `SaveInventoryReport` receives the device-level values from this poll, including
                ' the status text, the alert and program values, and the always-empty ping status
                ' and SMS fields.
                SaveInventoryReport(_deviceName, _deviceSerial, data_cadastro, device_manufactor, device_model, device_identifier, device_alert, maintenance_alert, printer_status, ip_ping_status, device_sms, ipAddress, printer_program, ip_wins, as_net)

            Catch esse As Exception

                ' Each error block in `_errorLog` is framed by the same separator resource before
                ' and after its entries. The timestamped entries use the same date format as
                ' `data_cadastro`, and `GravaLogError` is called once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & esse.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' The alert collection runs after the XML and inventory Try, whether that step
            ' succeeded or failed. It is skipped only when an `SnmpException` has already left the
            ' outer Try.
            Alertas = GetDeviceAlerts(ipAddress, snmpCommunity, snmpVersion)
            ' The `_deviceEvents` version of `GetDeviceAlerts` receives the identifier, name,
            ' serial and total counter in addition to the connection parameters. Its result is
            ' stored separately in `Eventos`.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, snmpCommunity, snmpVersion, device_identifier, _deviceName, _deviceSerial, counter_total_all)

        Catch eee As SnmpSharpNet.SnmpException

            ' An SNMP failure writes one framed error block to `_errorLog`. Unlike the XML error
            ' block above, it also records the IP address that was being polled. `GravaLogError`
            ' is then called.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & eee.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
