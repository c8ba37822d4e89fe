' Polls one printer over SNMP for its identity, status, page counters and four toner levels, and
' turns the results into delimited text rows, per-toner supply records, alert results, XML output
' and an inventory record. Control runs straight down: identity queries, status mapping, counter
' rows into _reportLines, toner rows into _detailLines with one SaveSupplyLevel call per toner,
' then alerts and events, then WriteXMLData and SaveInventoryReport. The two row lists and
' _errorLog are class state shared with the rest of GetData. The optional counter, the toner block
' and the output block each catch their own failures, so later steps still run.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Variables "

#End Region

#Region " Get Device Information "

    ''' <summary>
    ''' Reads one printer over SNMP and fills the report and toner lists, the public Alertas and
    ''' Eventos fields, and the error log. The outer handler catches only SnmpException, so other
    ''' exceptions go to the caller.
    ''' </summary>
    Private Sub ReadDeviceReport(ipAddress As String, community As String, version As String, inUse As Boolean)

        ' Every trace call in this method passes the same resource string as its first argument,
        ' so all of its trace lines share one category.
        _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354444))

        ' The inner Try blocks catch Exception, which includes SnmpException. So the outer handler
        ' only sees SNMP failures from queries outside them: identity, status, the three counters,
        ' and the two alert calls. A failure there skips everything after it and can leave
        ' _reportLines partly filled.
        Try
            '' Limpar ArrayLists
            _reportLines.Clear()
            ' Both lists are emptied on entry, so after the call they hold only this device's
            ' rows. A caller that wants earlier rows must read them before calling again.
            _detailLines.Clear()

            '' Definir Variáveis
            Dim serial, printerStatus, supplyName, supplyModel, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor, now_ As String
            Dim pageCount As Integer
            Dim model, brand, supplySerial As String
            Dim monoCount As Integer
            Dim dateText, hostname, location, contact, memory, firmware As String
            Dim colorCount As Integer
            ' These two values go only to SaveInventoryReport.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82439333)

            '' Definir Data + Hora
            now_ = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Two formats of the same moment are kept: now_ stamps every row, the XML and the
            ' inventory record, while dateText goes only to SaveSupplyLevel.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '' Definir Informação Printer
            model = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066)).Trim()
            brand = ResourceStrings.GetString(82433409)
            hostname = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82347510)).Trim()
            location = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82396346) + model)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354934) + brand)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354919) + hostname)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354898) + location)

            printerStatus = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432)).Trim()

            ' The trimmed status text is compared against five resource strings, and a match is
            ' replaced by its paired string. Text that matches none of them passes through
            ' unchanged into the trace and the inventory record.
            Select Case printerStatus
                Case ResourceStrings.GetString(82437027)
                    printerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82396235) + printerStatus)

            ' Unlike the counters, these values are kept as trimmed text, so an empty reply is
            ' stored as an empty string instead of failing.
            serial = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357710)).Trim()
            contact = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357666)).Trim()
            memory = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Trim()
            firmware = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82440068) + serial)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354883) + contact)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82396269) + memory)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82396251) + firmware)
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354866))

            '' Contadores
            pageCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346648))
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82396216) + CStr(pageCount))
            ' Each counter row is device name, device serial, timestamp and printer serial joined
            ' by the same separator string, then a counter-specific label string and the number.
            ' For example, a pageCount of 1520 ends the row with that label followed by "1520".
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82436922) + CStr(pageCount))

            ' The counter is read through QueryValueInt, so empty or non-numeric text gives 0.
            colorCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352847))
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354854) + CStr(colorCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82443894) + CStr(colorCount))

            monoCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352558))
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354824) + CStr(monoCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82443870) + CStr(monoCount))

            Try
                ' CInt on the raw text throws on empty or non-numeric replies. The empty Catch
                ' then drops only this fourth counter row, so a device without this value still
                ' gets its other three rows.
                Dim extraCount As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357546)))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82390642) + CStr(extraCount))
            Catch ex As Exception
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354813))

            '' Toners
            Try
                ' Any exception in any of the four toner steps jumps to the Catch and skips the
                ' remaining toners. Rows already added and levels already saved for earlier toners
                ' stay in place. The supply name is not trimmed, unlike the identity fields.
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82346419))
                supplyModel = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Toner
                ' Unlike the counters, the level goes through CInt on the raw text, so an empty or
                ' non-numeric reply throws here and ends the toner block.
                supplyLevel = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82346378)))
                supplyColor = _dh.Color_Cyan
                ' A detail row has eleven fields joined by the separator. Model and supply serial
                ' are always empty here, so those two fields show up as adjacent separators.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(pageCount) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplyModel + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                ' The supply record takes dateText, not now_, so its date format can differ from
                ' the one in the detail row.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, model, brand, serial, supplyType, supplyColor, supplyName, monoCount, supplyModel, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82351777))
                supplyModel = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82353042)))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(pageCount) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplyModel + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, model, brand, serial, supplyType, supplyColor, supplyName, monoCount, supplyModel, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82351736))
                supplyModel = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82353005)))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(pageCount) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplyModel + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, model, brand, serial, supplyType, supplyColor, supplyName, monoCount, supplyModel, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82351699))
                supplyModel = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82352964)))
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + now_ + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(pageCount) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplyModel + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, model, brand, serial, supplyType, supplyColor, supplyName, pageCount, supplyModel, supplyLevel)

            Catch ex As Exception

                ' The error entry is framed by the same resource string before and after. Each
                ' inner line starts with a timestamp in now_'s format, and the entry records the
                ' printer's address and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs after each error entry is added, so failures are written out
                ' one at a time rather than once at the end.
                GravaLogError()

            End Try

            ' Alerts are read even if the toner block failed. Alertas is overwritten on every
            ' call, so it only reflects the last device read.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' The event reader gets the printer serial and pageCount read above, so it depends on
            ' the counter step having succeeded. Otherwise the outer handler would already have
            ' left the method.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, serial, _deviceName, _deviceSerial, pageCount)

            Try
                ' The XML is written before the device data. If WriteXMLData throws,
                ' SaveInventoryReport does not run.
                WriteXMLData(ipAddress, community, version, brand, model, serial, now_)
                SaveInventoryReport(_deviceName, _deviceSerial, now_, brand, model, serial, contact, location, printerStatus, memory, firmware, ipAddress, hostname, reportField1, reportField2)

            Catch ex As Exception

                ' Unlike the toner error entry, this one does not include the printer address,
                ' only a fixed message and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This entry has the same layout as the toner error entry but a different message
            ' string. When it is reached, the rows, alerts, XML and inventory steps after the
            ' failing query have not run.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356482))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
