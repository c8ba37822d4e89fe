' Reads one networked printer over SNMP, turns the readings into delimited text lines and hands
' them to storage and report writers. Every device value is fetched through QueryValueText or
' QueryValueInt with the same address, community and version, using query keys taken from
' ResourceStrings. Summary lines go into _reportLines and per-supply lines into _detailLines; both
' lists are cleared first, so afterwards they hold only this device's data. Each supply is also
' passed to SaveSupplyLevel, then alerts and events are gathered and WriteXMLData and
' SaveInventoryReport run. Nested Try blocks let a supply failure or a writer failure be logged to
' _errorLog without stopping the steps that follow.
Imports SnmpSharpNet


Partial Public Class GetData

#Region " Properties "

#End Region
#Region " Methods "

    ''' <summary>
    ''' Every line built here starts with the _deviceName and _deviceSerial fields, so both must be
    ''' set before this is called; address, community and version are passed unchanged to every
    ''' query.
    ''' </summary>
    Private Sub CollectDeviceReport4(ByVal address As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        ' This outer handler catches only SnmpException. Exceptions of any other type thrown
        ' outside the two inner Try blocks propagate to the caller.
        Try
            Dim deviceModel As String, reportTime As String, supplyText As String
            Dim maxLevel As Integer, installedLevel As Integer
            Dim supplyPart As String

            Dim supplyCode As String, supplyType As String, supplyColor As String
            Dim serialNumber As String, deviceStatus As String
            Dim statusText As String
            Dim reportDate As String, statusCode As String
            Dim blackLevel As Integer

            ' The vendor and model texts come from resources, not from the device, and are used
            ' only by SaveInventoryReport.
            Dim vendorText As String = ResourceStrings.GetString(82443000)
            Dim modelText As String = ResourceStrings.GetString(82437233)

            ' The two timestamps come from separate calls to Now. reportTime goes into every
            ' report and detail line and to the writers, while reportDate goes only to
            ' SaveSupplyLevel.
            reportTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            reportDate = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing drops any lines left from a previous device, so callers must read both
            ' lists before this runs again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' This serial is the value the device reports. It is kept apart from the _deviceSerial
            ' field that prefixes every line.
            serialNumber = QueryValueText(address, community, version, ResourceStrings.GetString(82386066))

            ' deviceStatus is a fixed resource value rather than a device reading; it is passed to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            deviceStatus = ResourceStrings.GetString(82433535)

            Dim deviceAddress As String = QueryValueText(address, community, version, ResourceStrings.GetString(82347510))
            Dim deviceInfo As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))

            ' statusText stays empty unless statusCode equals one of the five case strings below,
            ' so SaveInventoryReport receives an empty string for any other code.
            statusText = String.Empty

            statusCode = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            ' Each case maps one reported code to its paired text; for example, a reply equal to
            ' the first case string sets statusText to that case's text, and the first matching
            ' case wins.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027) : statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : statusText = ResourceStrings.GetString(82436943)
            End Select

            ' deviceModel appears in every report and detail line and is also handed to the event
            ' collector.
            deviceModel = QueryValueText(address, community, version, ResourceStrings.GetString(82357710))
            Dim deviceDescription As String = QueryValueText(address, community, version, ResourceStrings.GetString(82357666))

            Dim hostName As String = QueryValueText(address, community, version, ResourceStrings.GetString(82436163))
            Dim deviceLocation As String = QueryValueText(address, community, version, ResourceStrings.GetString(82436187))

            'Black
            blackLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82346648))

            Dim cyanCurrent As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82352634))
            installedLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82352596))

            Dim magentaLevel As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82352558))

            Dim yellowLevel As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82346689))

            ' The page total is the sum of two separate counter queries; for example, readings of
            ' 1200 and 300 give 1500.
            Dim totalPages As Integer = (QueryValueInt(address, community, version, ResourceStrings.GetString(82352429)) + QueryValueInt(address, community, version, ResourceStrings.GetString(82352391)))

            ' These counters are queried in the order scan, fax, copy, but the report lines below
            ' list them as copy, fax, scan; only the Add order decides their position.
            Dim scanCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82356658))
            Dim faxCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82356620))
            Dim copyCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82354508))

            ' Each of these nine lines is name, serial, time and model joined by the shared
            ' separator, then a per-metric resource text and the value. A metric's index in
            ' _reportLines follows the order of these Add calls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(blackLevel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(cyanCurrent))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(installedLevel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & CStr(magentaLevel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & CStr(yellowLevel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437499) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(faxCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & CStr(scanCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(totalPages))

            ' A failure in any supply query jumps to the handler and skips the remaining supplies.
            ' Lines already added and levels already saved stay, and execution then continues with
            ' alerts.
            Try
                'Verify Black
                supplyText = QueryValueText(address, community, version, ResourceStrings.GetString(82351658))
                ' Part and code are reset to empty for every supply, so each detail line keeps
                ' eleven separated fields: name, serial, time, model, level, text, part, code,
                ' type, maximum and colour.
                supplyPart = String.Empty
                supplyCode = String.Empty
                supplyType = _dh.Toner
                maxLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(blackLevel) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(maxLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel receives the date string rather than the time string, the level
                ' and maximum as integers, and _dh.Spl_Serial_Doc converted with CStr.
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, serialNumber, deviceStatus, deviceModel, _dh.Toner, _dh.Color_Black, supplyText, blackLevel, CStr(_dh.Spl_Serial_Doc), maxLevel)

                'Verify Cyan
                supplyText = QueryValueText(address, community, version, ResourceStrings.GetString(82351621))
                supplyPart = String.Empty
                supplyCode = String.Empty
                supplyType = _dh.Toner
                maxLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(installedLevel) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(maxLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, serialNumber, deviceStatus, deviceModel, _dh.Toner, _dh.Color_Cyan, supplyText, installedLevel, CStr(_dh.Spl_Serial_Doc), maxLevel)

                'Verify Magenta
                supplyText = QueryValueText(address, community, version, ResourceStrings.GetString(82352092))
                supplyPart = String.Empty
                supplyCode = String.Empty
                supplyType = _dh.Toner
                maxLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(installedLevel) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(maxLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, serialNumber, deviceStatus, deviceModel, _dh.Toner, _dh.Color_Magenta, supplyText, installedLevel, CStr(_dh.Spl_Serial_Doc), maxLevel)

                'Verify Yellow
                supplyText = QueryValueText(address, community, version, ResourceStrings.GetString(82352055))
                supplyPart = String.Empty
                supplyCode = String.Empty
                supplyType = _dh.Toner
                maxLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(installedLevel) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(maxLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, serialNumber, deviceStatus, deviceModel, _dh.Toner, _dh.Color_Yellow, supplyText, installedLevel, CStr(_dh.Spl_Serial_Doc), maxLevel)

                'Verify Waste
                supplyText = QueryValueText(address, community, version, ResourceStrings.GetString(82442279))
                supplyPart = String.Empty
                supplyCode = String.Empty
                ' The waste entry uses the waste-toner type and the not-applicable colour from
                ' _dh, in place of a toner colour.
                supplyType = _dh.Waste_Toner
                maxLevel = QueryValueInt(address, community, version, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(installedLevel) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(maxLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, serialNumber, deviceStatus, deviceModel, _dh.Waste_Toner, _dh.Color_Na, supplyText, installedLevel, CStr(_dh.Spl_Serial_Doc), maxLevel)

            Catch ex As Exception
                ' Each handler writes a block framed by the same delimiter entry, with timestamped
                ' lines between, and then calls GravaLogError. This block records the address and
                ' the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Discovery of Alerts Device
            Alertas = GetDeviceAlerts(address, community, version)

            'Discovery of Events Device
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceModel, _deviceName, _deviceSerial, blackLevel)

            ' Both writers share one handler. If WriteXMLData throws, SaveInventoryReport is
            ' skipped for this device.
            Try
                'Write XML File
                WriteXMLData(address, community, version, deviceStatus, serialNumber, deviceModel, reportTime)

                ' Both the address argument that was queried and the address value reported by the
                ' device are passed, along with the resource-based vendor and model texts.
                SaveInventoryReport(_deviceName, _deviceSerial, reportTime, deviceStatus, serialNumber, deviceModel, deviceDescription, deviceInfo, statusText, hostName, deviceLocation, address, deviceAddress, vendorText, modelText)

            Catch ex As Exception
                ' Unlike the other two handlers, this block logs no address, only the timestamped
                ' message and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SnmpException thrown inside the inner blocks is already caught there as Exception.
            ' This handler sees only SnmpException from the queries, alerts or events outside
            ' them, and everything after the failing call is skipped.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
