' Reads one printer's identity, status, page counters and supply levels over SNMP, then turns them
' into report lines, supply records, alert data and an inventory record. The two methods here run
' the same sequence in the same order: they query text and integer values through QueryValueText
' and QueryValueInt and fill the shared _reportLines and _detailLines lists. They then pass each
' supply reading to SaveSupplyLevel, collect alerts into Alertas and Eventos, and finish with
' WriteXMLData and SaveInventoryReport. Every line and record starts with the class fields
' _deviceName and _deviceSerial, next to the identity the device reports itself. Failures are
' caught at three levels, so an error in the supply block is logged and the alert and output steps
' still run.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Global Vars And Properties"

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Obtem as particularidades do dispositivo e grava os logs
    ''' </summary>
    ''' <param name="ipaddress">IPADDRESS - Caminho IP</param>
    ''' <param name="comunnity">COMMUNITY - Comunidade ou Password</param>
    ''' <param name="deviceVersion">DEVICEVERSION - Versão utilizada comunitity</param>
    ''' <param name="loadXML">XML</param>
    Private Sub CollectDeviceReport3(ByVal ipaddress As String, ByVal comunnity As String, ByVal deviceVersion As String, ByVal loadXML As Boolean)

        ' The outer Try catches only SnmpException. An SnmpException from any step outside the two
        ' inner Try blocks (the early queries or either alert call) jumps to the handler at the
        ' end. The device then gets no supply records, alerts or inventory record from this call.
        ' Exceptions of other types from those steps are not caught here and leave the method.
        Try

            ' These are declared without initial values. Each one is assigned before it is first
            ' read below.
            Dim deviceSerial As String
            Dim tmpNow As String
            Dim deviceFirmaware As String
            Dim deviceChainName As String
            Dim deviceCostPrinter As String
            Dim deviceType As String
            Dim deviceStatusPrinter As String
            Dim deviceDay As String
            Dim deviceStatusRaw As String
            Dim log1_pag_mono As Integer
            Dim log1_utl_mono As Integer

            ' These two values go only to SaveInventoryReport. They are fixed resource text, not values
            ' read from the device.
            Dim deviceCost As String = ResourceStrings.GetString(82443000)
            Dim deviceExtra As String = ResourceStrings.GetString(82437233)

            ' tmpNow is taken once and reused in every report and detail line and in both output
            ' calls. All records from one run therefore share a single timestamp, even though the
            ' queries between them take time.
            tmpNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' A day-level date kept apart from tmpNow. Only SaveSupplyLevel receives it.
            deviceDay = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists live at class level and keep their contents between calls. Clearing them
            ' here means that, after this method, they hold only lines from this call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' deviceCostPrinter is read from the device. Together with deviceType it goes into
            ' every SaveSupplyLevel call and into WriteXMLData and SaveInventoryReport.
            deviceCostPrinter = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82386066))
            ' deviceType is fixed resource text, not a device query, so every device handled by
            ' this method is recorded under the same type value.
            deviceType = ResourceStrings.GetString(82433409)

            ' The firmware and chain-name values are not written to any log line. They are only
            ' handed on to SaveInventoryReport.
            deviceFirmaware = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82347510))
            deviceChainName = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442456))

            ' If the raw status matches none of the cases below, the status stays empty and an
            ' empty string is passed to SaveInventoryReport.
            deviceStatusPrinter = String.Empty
            ' The raw status gets its own query and is kept apart from the display value.
            ' deviceStatusPrinter only ever receives one of the five mapped resource texts below,
            ' never the raw text.
            deviceStatusRaw = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442432))

            ' Select Case tests the case expressions from top to bottom and takes the first one
            ' equal to deviceStatusRaw. If two of the compared resource values were equal, only
            ' the earlier mapping would ever apply.
            Select Case deviceStatusRaw
                Case ResourceStrings.GetString(82437027)
                    deviceStatusPrinter = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatusPrinter = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatusPrinter = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatusPrinter = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatusPrinter = ResourceStrings.GetString(82436943)
            End Select

            ' deviceSerial is the serial the device reports, which is distinct from the stored
            ' _deviceSerial field. Both appear in every report and detail line and both reach
            ' SaveSupplyLevel and SaveInventoryReport. deviceName, deviceLocal and deviceModel go
            ' only to SaveInventoryReport.
            deviceSerial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82357710))
            Dim deviceName As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82357666))
            Dim deviceLocal As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82436163))
            Dim deviceModel As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82436187))

            ' log1_pag_mono is used in three places: its own report line, the counter for the
            ' black toner record, and the counter argument for _deviceEvents.GetDeviceAlerts.
            log1_pag_mono = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346648))
            Dim log1_pag_color As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352634))

            ' The mono and colour values for pag and utl each get one report line below. Of these
            ' four, only the two mono values are reused in the supply records.
            log1_utl_mono = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352596))
            Dim log1_utl_color As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352558))

            Dim log1_utl_grand As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346689))
            ' log1_pag_grand is the sum of two separate integer queries; for example, 1200 and 300
            ' give 1500. Under Visual Basic's default overflow checking, a sum above
            ' Integer.MaxValue raises an OverflowException, which the outer SnmpException handler
            ' does not catch.
            Dim log1_pag_grand As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82350994)) + QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82356658))
            Dim log1_utl_fax As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352505))
            Dim log1_utl_scan As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82354508))


            '**************************************************************************************
            ')))))))))))                           Grava LOG                           ((((((((((((((
            '**************************************************************************************

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82436922) & log1_pag_mono)
            ' Like the line above, each of these eight report lines is built as: stored name,
            ' separator, stored serial, separator, timestamp, separator, queried serial, then a
            ' label resource and the counter value. Only the label resource and the number change
            ' from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443894) & log1_pag_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443870) & log1_utl_mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437526) & log1_utl_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437538) & log1_utl_grand)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82380239) & log1_utl_scan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82390642) & log1_utl_fax)
            ' The grand page total comes last and uses the summed value from two queries. It is
            ' written separately from log1_utl_grand, which has its own line further up.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437485) & log1_pag_grand)

            'Logs para cada TONER do Dispositivo
            Try

                ' Five supply readings follow, four toner colours and then waste toner, and all of
                ' them reuse these variables. For each one, the supply serial and level come from
                ' queries, bin and name are blanked, and type and colour come from _dh. A detail
                ' line is then added and SaveSupplyLevel is called.
                Dim log_param_serial As String
                Dim log_param_bin As String
                Dim log_param_name As String
                Dim log_param_type As String
                Dim log_param_level As Integer
                Dim log_param_color As String

                ' This block catches every Exception type, so even an SnmpException raised here is
                ' logged by the inner handler rather than the outer one. A failure skips the
                ' readings after the failing one, while the alert and output steps below still
                ' run.
                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82351658))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                ' log_param_type and log_param_color feed only the detail line. SaveSupplyLevel
                ' receives the same _dh values directly, so changing only these variables would
                ' not change the saved record.
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346378))
                log_param_color = _dh.Color_Black

                ' The detail line layout is: stored name, stored serial, timestamp, queried
                ' serial, counter, supply serial, bin, name, type, level, colour, all joined by
                ' the same separator resource. In this method bin and name are set to String.Empty
                ' in each reading, so they appear as adjacent separators.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_pag_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                ' The argument order here must match SaveSupplyLevel's signature: stored name and
                ' serial, day, cost, type, queried serial, supply type, colour, supply serial,
                ' counter, Spl_Serial_Doc as text, then level.
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Black, log_param_serial, log1_pag_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                ' For cyan, and likewise for magenta, yellow and waste toner, the counter written
                ' to the detail line and to SaveSupplyLevel is log1_utl_mono. Only the black
                ' reading above uses log1_pag_mono.
                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82351621))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82353042))
                log_param_color = _dh.Color_Cyan

                ' The cyan detail line has the same layout as the black one; only the counter,
                ' supply serial, level and colour differ.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Cyan, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352092))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82353005))
                log_param_color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Magenta, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352055))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352964))
                log_param_color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Yellow, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                ' The last reading is waste toner, stored with type _dh.Waste_Toner and colour
                ' _dh.Color_Na. Apart from those two values it is recorded exactly like the toner
                ' readings.
                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442279))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Waste_Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442715))
                log_param_color = _dh.Color_Na

                ' The waste-toner record also carries log1_utl_mono as its counter, and its serial
                ' and level come from their own queries.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Waste_Toner, _dh.Color_Na, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

            Catch exp As Exception

                ' The error entry is built the same way in all three handlers: a separator line,
                ' then timestamped lines for a header text, the IP address and the exception
                ' message, then another separator. GravaLogError is called after the entries have
                ' been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each handler uses a different header resource: the supply block here, the output
                ' step, and the outer SNMP handler. The header is what tells the entries apart.
                ' Each timestamp comes from a fresh DateTime.Now in the tmpNow format, so it can
                ' differ from the report timestamp.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exp.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' After GravaLogError, execution continues with the alert step below rather than
                ' leaving the method.
                GravaLogError()

            End Try

            'Grava LOG de Eventos
            Alertas = GetDeviceAlerts(ipaddress, comunnity, deviceVersion)

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from the
            ' _deviceEvents object, which also receives the queried serial, both stored identity
            ' fields and log1_pag_mono. Both calls sit outside any inner Try, so an SnmpException
            ' from either one skips the output step.
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, comunnity, deviceVersion, deviceSerial, _deviceName, _deviceSerial, log1_pag_mono)

            ' The output pair runs only once both alert calls have returned. This handler catches
            ' any Exception type, not just SnmpException.
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only one error
                ' entry is logged for the pair.
                WriteXMLData(ipaddress, comunnity, deviceVersion, deviceType, deviceCostPrinter, deviceSerial, tmpNow)
                ' SaveInventoryReport receives the widest set of values: stored identity,
                ' timestamp, deviceType, deviceCostPrinter, queried serial, deviceName,
                ' deviceChainName, mapped status, deviceLocal, deviceModel, the IP address,
                ' firmware, and the two fixed resource values.
                SaveInventoryReport(_deviceName, _deviceSerial, tmpNow, deviceType, deviceCostPrinter, deviceSerial, deviceName, deviceChainName, deviceStatusPrinter, deviceLocal, deviceModel, ipaddress, deviceFirmaware, deviceCost, deviceExtra)
            Catch eGrvXml As Exception
                ' This entry is shorter than the other two handlers' entries. It has no IP address
                ' line, only the header and the message between separators.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & eGrvXml.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSNMP As SnmpException

            ' The outer SnmpException handler. Any report lines added before the failure stay in
            ' _reportLines, because nothing here clears them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSNMP.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Once GravaLogError has run, the method returns normally, so the caller never sees
            ' the SnmpException.
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Obtem as particularidades do dispositivo e grava os logs
    ''' </summary>
    ''' <param name="ipaddress">IPADDRESS - Caminho IP</param>
    ''' <param name="comunnity">COMMUNITY - Comunidade ou Password</param>
    ''' <param name="deviceVersion">DEVICEVERSION - Versão utilizada comunitity</param>
    ''' <param name="loadXML">XML</param>
    Private Sub CollectDeviceReportRetry(ByVal ipaddress As String, ByVal comunnity As String, ByVal deviceVersion As String, ByVal loadXML As Boolean)

        ' Runs the same queries, report lines, supply records, alert calls and output calls, in
        ' the same order and with the same error handling, as CollectDeviceReport3 above. To keep
        ' both methods producing records in the same layout, a change made to one has to be made
        ' in the other as well.
        Try

            Dim deviceSerial As String
            Dim tmpNow As String
            Dim deviceFirmaware As String
            Dim deviceChainName As String
            Dim deviceCostPrinter As String
            Dim deviceType As String
            Dim deviceStatusPrinter As String
            Dim deviceDay As String
            Dim deviceStatusRaw As String
            Dim log1_pag_mono As Integer
            Dim log1_utl_mono As Integer

            Dim deviceCost As String = ResourceStrings.GetString(82443000)
            Dim deviceExtra As String = ResourceStrings.GetString(82437233)

            ' The timestamp and the day date use the same format resources as the method above, so
            ' records from both methods share these formats.
            tmpNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'capturar a data do dia para gravar
            deviceDay = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These are the same class-level lists that CollectDeviceReport3 fills, so running
            ' either method discards the lines the other one left behind.
            _reportLines.Clear()
            _detailLines.Clear()

            deviceCostPrinter = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82386066))
            deviceType = ResourceStrings.GetString(82433409)

            deviceFirmaware = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82347510))
            deviceChainName = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442456))

            'Carregar qual e status do dispositivo
            deviceStatusPrinter = String.Empty
            ' This is the same five-way status mapping as above. An unmatched raw value leaves
            ' deviceStatusPrinter empty, and that empty value reaches SaveInventoryReport.
            deviceStatusRaw = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442432))

            ' As in the first method, the first case equal to the raw status wins and the
            ' remaining cases are not tested.
            Select Case deviceStatusRaw
                Case ResourceStrings.GetString(82437027)
                    deviceStatusPrinter = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatusPrinter = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatusPrinter = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatusPrinter = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatusPrinter = ResourceStrings.GetString(82436943)
            End Select

            ' The queried serial here plays the same role as above: it appears next to the stored
            ' _deviceSerial in every line and record.
            deviceSerial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82357710))
            Dim deviceName As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82357666))
            Dim deviceLocal As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82436163))
            Dim deviceModel As String = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82436187))

            log1_pag_mono = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346648))
            Dim log1_pag_color As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352634))

            log1_utl_mono = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352596))
            Dim log1_utl_color As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352558))

            Dim log1_utl_grand As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346689))
            ' This is the same two-query sum as above; for example, 800 and 50 give 850. An
            ' Integer overflow on the sum is not caught by this method's SnmpException handler.
            Dim log1_pag_grand As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82350994)) + QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82356658))
            Dim log1_utl_fax As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352505))
            Dim log1_utl_scan As Integer = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82354508))

            '**************************************************************************************
            ')))))))))))                           Grava LOG                           ((((((((((((((
            '**************************************************************************************

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82436922) & log1_pag_mono)
            ' The report uses the same eight-line layout as above, in the same order, and ends
            ' with the summed grand total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443894) & log1_pag_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82443870) & log1_utl_mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437526) & log1_utl_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437538) & log1_utl_grand)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82380239) & log1_utl_scan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82390642) & log1_utl_fax)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82437485) & log1_pag_grand)

            'Logs para cada TONER do Dispositivo
            Try

                Dim log_param_serial As String
                Dim log_param_bin As String
                Dim log_param_name As String
                Dim log_param_type As String
                Dim log_param_level As Integer
                Dim log_param_color As String

                ' This supply block mirrors the one above. Any exception here is logged by the
                ' inner handler and skips the remaining readings, while the alert step still runs.
                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82351658))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82346378))
                log_param_color = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_pag_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                ' This call must keep the same argument order as the matching call in
                ' CollectDeviceReport3, since both feed the same SaveSupplyLevel. Black uses
                ' log1_pag_mono as its counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Black, log_param_serial, log1_pag_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82351621))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82353042))
                log_param_color = _dh.Color_Cyan

                ' Cyan, and the readings after it, use log1_utl_mono as the counter, as in the
                ' first method.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Cyan, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352092))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82353005))
                log_param_color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Magenta, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352055))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82352964))
                log_param_color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Toner, _dh.Color_Yellow, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

                ' The waste-toner reading is stored with _dh.Waste_Toner and _dh.Color_Na, exactly
                ' as above.
                log_param_serial = QueryValueText(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442279))
                log_param_bin = String.Empty
                log_param_name = String.Empty
                log_param_type = _dh.Waste_Toner
                log_param_level = QueryValueInt(ipaddress, comunnity, deviceVersion, ResourceStrings.GetString(82442715))
                log_param_color = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpNow & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & log1_utl_mono & ResourceStrings.GetString(82438990) & log_param_serial & ResourceStrings.GetString(82438990) & log_param_bin & ResourceStrings.GetString(82438990) & log_param_name & ResourceStrings.GetString(82438990) & log_param_type & ResourceStrings.GetString(82438990) & log_param_level & ResourceStrings.GetString(82438990) & log_param_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, deviceDay, deviceCostPrinter, deviceType, deviceSerial, _dh.Waste_Toner, _dh.Color_Na, log_param_serial, log1_utl_mono, CStr(_dh.Spl_Serial_Doc), log_param_level)

            Catch exp As Exception

                ' This is the same five-entry error block and GravaLogError call as the supply
                ' handler in the first method, with the same header resource.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exp.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'Grava LOG de Eventos
            Alertas = GetDeviceAlerts(ipaddress, comunnity, deviceVersion)

            ' Alertas and Eventos are overwritten on every call of either method, so they only
            ' hold results from the most recent call.
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, comunnity, deviceVersion, deviceSerial, _deviceName, _deviceSerial, log1_pag_mono)

            ' The output pair sits in its own Try, which catches any Exception type, so an output
            ' failure is logged and the method still returns normally.
            Try
                ' If WriteXMLData throws, SaveInventoryReport does not run.
                WriteXMLData(ipaddress, comunnity, deviceVersion, deviceType, deviceCostPrinter, deviceSerial, tmpNow)
                SaveInventoryReport(_deviceName, _deviceSerial, tmpNow, deviceType, deviceCostPrinter, deviceSerial, deviceName, deviceChainName, deviceStatusPrinter, deviceLocal, deviceModel, ipaddress, deviceFirmaware, deviceCost, deviceExtra)
            Catch eGrvXml As Exception
                ' This entry omits the IP address and records only the header and the exception
                ' message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & eGrvXml.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSNMP As SnmpException

            ' The outer SnmpException handler is the same as in the first method. After
            ' GravaLogError the method returns without rethrowing.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSNMP.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
