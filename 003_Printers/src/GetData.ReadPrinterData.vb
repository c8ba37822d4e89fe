' Reads one printer's identity, counters and supply levels over SNMP and a separate page query,
' turns them into report lines and stores the result. Both methods share class state and run the
' same steps: clear _reportLines and _detailLines, add counter lines, poll each supply through
' PollSnmpDevice, refresh the Alertas and Eventos fields, then call WriteXMLData and
' SaveInventoryReport. They differ in the trace category used as manufacturer and in the stored
' device flag. ReadPrinterDataAlt also polls seven supplies instead of eight, leaving out the
' pickup roller. An SnmpException before the save step ends a run with only a trace entry, while
' save failures go to the error log.
Partial Public Class GetData

    ''' <summary>
    ''' The same ip, device id and customer id are passed to every query, so all lookups target one
    ''' device record. The trace category string also serves as the manufacturer value below, so the
    ''' two change together. Only SnmpException is handled by the outer block; any other exception
    ''' raised outside the save step propagates to the caller.
    ''' </summary>
    Private Sub ReadPrinterData(ByVal ip As String, ByVal device_id As String, ByVal customer_id As String)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' These buffers are shared with the other methods of the class, so clearing them keeps
            ' lines from a previously read device out of this report. If an SnmpException stops
            ' the run part way, the lines already added stay in the buffers until the next call
            ' clears them.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379712))

            Dim sn As String
            Dim device_type As String = ResourceStrings.GetString(82439669)
            Dim manufacturer As String = ResourceStrings.GetString(82438651)
            ' The serial number read here ends every report line and is passed to each supply poll
            ' and to the event lookup.
            sn = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439309))
            Dim Contador_Impressoes_Color, total_prints As Integer
            Dim file_time, dt_now, tipo_impressora As String
            Dim Contador_Impressoes_Mono As Integer

            Dim product_name As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439233))
            Dim nome_cliente As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82442456))
            ' Site and floor are read as hex text. A resource-string fragment is stripped out
            ' first, and HexToString decodes what is left. Their commas are replaced only later,
            ' in the SaveInventoryReport call.
            Dim nome_site As String = HexToString(QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nome_andar As String = HexToString(QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim software_version As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439279))

            ' dt_now stamps the report lines, the XML output and the inventory record, while
            ' file_time, in another format, goes only to PollSnmpDevice. The two come from
            ' separate DateTime.Now reads, so they can fall on either side of a clock boundary.
            dt_now = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            file_time = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Fixed values stored with the inventory record. Of these, only the device flag
            ' differs between the two methods.
            Dim device_timezone As String = ResourceStrings.GetString(82443000)
            Dim device_flag As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379703))

            ' Both counters come from QueryValueInt. For example, mono 1200 and color 300 give
            ' total_prints 1500. With default project settings the Integer sum is
            ' overflow-checked, so a total above Integer.MaxValue raises OverflowException, which
            ' the outer handler does not catch.
            Contador_Impressoes_Mono = QueryValueInt(ip, device_id, customer_id, ResourceStrings.GetString(82442401))
            Contador_Impressoes_Color = QueryValueInt(ip, device_id, customer_id, ResourceStrings.GetString(82442964))

            total_prints = Contador_Impressoes_Mono + Contador_Impressoes_Color

            ' This counter is read through Lexmark_PegaScanWeb from an address built as resource
            ' prefix + ip + resource suffix, independent of the SNMP counters. It appears only in
            ' its own report line and is not part of total_prints.
            Dim Contador_Geral As Integer = Lexmark_PegaScanWeb(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82379303))

            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379679))

            tipo_impressora = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82442432))
            Select Case tipo_impressora
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    Exit Select
            End Select

            ' All four report lines share one prefix: device name, device serial, dt_now and sn,
            ' joined by the same separator. Each is followed by a per-counter label and a value.
            ' With the example counts the values are 1500, 1200 and 300, then the separately read
            ' general counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82436922) + CStr(total_prints))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82443894) + CStr(Contador_Impressoes_Mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82443870) + CStr(Contador_Impressoes_Color))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82437485) + CStr(Contador_Geral))

            ' Runs after the four counter lines are in _reportLines and before supply polling. It
            ' receives the same name, serial, dt_now and sn.
            LexmarkGetCounters_sheets(ip, customer_id, device_id, _deviceName, _deviceSerial, dt_now, sn)

            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379655))
            ' One PollSnmpDevice call per supply, each with four resource-string arguments of its
            ' own, a _dh kind and a color tag. Cyan, magenta, yellow and black toner come first,
            ' then waste toner, fuser, transfer unit and pickup roller tagged Color_Na. Every call
            ' also receives file_time, total_prints, the color count, manufacturer, device type
            ' and both serials.
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82436577), _dh.Toner, _dh.Color_Cyan, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82436427), _dh.Toner, _dh.Color_Magenta, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82436789), _dh.Toner, _dh.Color_Yellow, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82436639), _dh.Toner, _dh.Color_Black, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82442796), _dh.Waste_Toner, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82443160), _dh.Fuser, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82443028), _dh.Transfer_Unit, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)
            ' The pickup roller kind goes through CStr, unlike the other kinds. ReadPrinterDataAlt
            ' has no equivalent of this call.
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82443392), CStr(_dh.Pickup_Roller), _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)

            '-- Atualizando os Eventos

            Alertas = GetDeviceAlerts(ip, device_id, customer_id)

            '--- get eventos no formato da tabela
            Eventos = _deviceEvents.GetDeviceAlerts(ip, device_id, customer_id, sn, _deviceName, _deviceSerial, total_prints)

            ' Saving has its own handler, so a storage failure is logged without discarding the
            ' alerts and events already gathered above. WriteXMLData runs first; if it throws,
            ' SaveInventoryReport is skipped.
            Try
                WriteXMLData(ip, device_id, customer_id, device_type, manufacturer, sn, dt_now)
                ' Site, floor and product name are device-supplied text and have every comma
                ' turned into '#'. The customer name, software version, ip and serial pass
                ' unchanged, and one argument is always String.Empty.
                SaveInventoryReport(_deviceName, _deviceSerial, dt_now, device_type, manufacturer, sn, software_version, nome_cliente, String.Empty, nome_site.Replace(","c, "#"c), nome_andar.Replace(","c, "#"c), ip, product_name.Replace(","c, "#"c), device_timezone, device_flag)

            Catch ex As Exception
                ' Each save failure adds a four-line block: a separator, a timestamped message, a
                ' timestamped message with the exception text, and the separator again.
                ' GravaLogError is called only after the whole block is in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SNMP failures raised before the save step reach here. One trace line with the
            ' exception message is written, and the method returns without saving. Alertas,
            ' Eventos and the buffers keep whatever state they had reached.
            _logger.TraceLog(ResourceStrings.GetString(82438651), ResourceStrings.GetString(82379631) + ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Follows the same steps as ReadPrinterData, with its own trace category that also serves as
    ''' the manufacturer and a different device flag. Supply polling stops after the transfer unit,
    ''' so no pickup roller data is collected.
    ''' </summary>
    Private Sub ReadPrinterDataAlt(ByVal ip As String, ByVal device_id As String, ByVal customer_id As String)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Cleared for the same reason as in ReadPrinterData. An SnmpException later in this
            ' method likewise leaves earlier lines in place.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379712))

            Dim sn As String
            Dim device_type As String = ResourceStrings.GetString(82439669)
            Dim manufacturer As String = ResourceStrings.GetString(82438636)
            sn = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439309))
            Dim Contador_Impressoes_Color, total_prints As Integer
            Dim dt_now, file_time, tipo_impressora As String
            Dim Contador_Impressoes_Mono As Integer

            Dim product_name As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439233))
            Dim nome_cliente As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82442456))
            Dim nome_site As String = HexToString(QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim nome_andar As String = HexToString(QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim software_version As String = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82439279))

            dt_now = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            file_time = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim device_timezone As String = ResourceStrings.GetString(82443000)
            ' Apart from the manufacturer, this flag is the only stored value that differs from
            ' ReadPrinterData.
            Dim device_flag As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379703))

            ' Same counters and sum as in ReadPrinterData, with the same overflow behavior: mono
            ' 1200 plus color 300 gives total_prints 1500.
            Contador_Impressoes_Mono = QueryValueInt(ip, device_id, customer_id, ResourceStrings.GetString(82442401))
            Contador_Impressoes_Color = QueryValueInt(ip, device_id, customer_id, ResourceStrings.GetString(82442964))

            total_prints = Contador_Impressoes_Mono + Contador_Impressoes_Color

            ' Fetched from the same address pattern of prefix, ip and suffix, and reported
            ' separately from total_prints.
            Dim Contador_Geral As Integer = Lexmark_PegaScanWeb(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82379303))

            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379679))

            tipo_impressora = QueryValueText(ip, device_id, customer_id, ResourceStrings.GetString(82442432))
            Select Case tipo_impressora
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    Exit Select
            End Select

            ' Same shared prefix and the same four labels, in the same order, as in
            ' ReadPrinterData.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82436922) + CStr(total_prints))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82443894) + CStr(Contador_Impressoes_Mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82443870) + CStr(Contador_Impressoes_Color))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_now + ResourceStrings.GetString(82438990) + sn + ResourceStrings.GetString(82437485) + CStr(Contador_Geral))

            LexmarkGetCounters_sheets(ip, customer_id, device_id, _deviceName, _deviceSerial, dt_now, sn)

            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379655))
            ' Seven supply polls: the four toner colors, then waste toner, fuser and transfer
            ' unit. Each uses the same resource strings as its counterpart in ReadPrinterData.
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82436577), _dh.Toner, _dh.Color_Cyan, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82436427), _dh.Toner, _dh.Color_Magenta, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82436789), _dh.Toner, _dh.Color_Yellow, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82436639), _dh.Toner, _dh.Color_Black, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82442796), _dh.Waste_Toner, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82443160), _dh.Fuser, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)
            PollSnmpDevice(ip, device_id, customer_id, file_time, total_prints, Contador_Impressoes_Color, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82443028), _dh.Transfer_Unit, _dh.Color_Na, manufacturer, device_type, _deviceSerial, sn)

            '-- Atualizando os Eventos

            Alertas = GetDeviceAlerts(ip, device_id, customer_id)

            '--- get eventos no formato da tabela
            Eventos = _deviceEvents.GetDeviceAlerts(ip, device_id, customer_id, sn, _deviceName, _deviceSerial, total_prints)

            Try
                ' WriteXMLData runs before SaveInventoryReport, so if it throws, the inventory
                ' record is not saved and control goes to the catch below.
                WriteXMLData(ip, device_id, customer_id, device_type, manufacturer, sn, dt_now)
                ' Commas in the site, floor and product name are turned into '#', as in
                ' ReadPrinterData. The device flag is this method's own value.
                SaveInventoryReport(_deviceName, _deviceSerial, dt_now, device_type, manufacturer, sn, software_version, nome_cliente, String.Empty, nome_site.Replace(","c, "#"c), nome_andar.Replace(","c, "#"c), ip, product_name.Replace(","c, "#"c), device_timezone, device_flag)

            Catch ex As Exception
                ' The error block has the same four-line shape as in ReadPrinterData, written
                ' under this method's timestamps before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' The trace entry uses this method's category, so SNMP failures from the two readers
            ' can be told apart in the trace log.
            _logger.TraceLog(ResourceStrings.GetString(82438636), ResourceStrings.GetString(82379631) + ex.Message)

        End Try


    End Sub

End Class
