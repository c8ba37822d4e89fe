' Three routines collect one printer's counters, supply levels, alerts and identity over SNMP,
' each for a different set of query keys. Each run clears the shared _reportLines and
' _detailLines, reads identity text and maps the model string through a fixed table, then builds
' four counter lines that share a prefix of device name, serial, collect date and device ID.
' Supply readings follow: two routines read three supplies inline, each in its own Try, while the
' color routine hands four toner entries to QuerySupply. Alerts and events are then fetched,
' WriteXMLData runs before SaveInventoryReport, and failures in that step or any uncaught
' SnmpException are written to _errorLog and flushed with GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData


#Region " Variaveis "

#End Region

#Region " Procedimento SNMP "

    ''' <summary>
    ''' Reads a printer that reports separate drum, toner and maintenance kit supplies, deriving
    ''' copy pages from total minus print pages, and stores counters, supply levels and inventory
    ''' for it.
    ''' </summary>
    Private Sub LogDeviceAlertsStandard(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal manual As Boolean)
        ' This outer Try catches only SnmpException. Any other exception raised outside the inner
        ' Try blocks, such as one from HexToString or from the alert and event calls, leaves the
        ' routine without an entry in _errorLog.
        Try

            Dim deviceId, modelName, collectDate As String
            Dim totalPages As Integer
            Dim model, manufacturer, collectTime As String
            Dim printPages As Integer
            Dim drumName, drumSerial, drumType As String
            Dim drumLevel As Integer
            Dim drumColor, tonerName, tonerSerial, tonerType As String
            Dim tonerLevel As Integer
            Dim tonerColor, kitName, kitSerial, kitType As String
            Dim kitLevel As Integer
            Dim kitColor As String

            ' routineName and routineStatus are used only by SaveInventoryReport at the end. This
            ' routine and LogDeviceAlertsWithTotals use the same routine name key; the color
            ' routine uses its own.
            Dim routineName As String = ResourceStrings.GetString(82439336)
            Dim routineStatus As String = ResourceStrings.GetString(82437233)

            ' Date and time are taken once, so every report line, detail line and SaveSupplyLevel call
            ' from this run shares them. The error log entries take a fresh Date.Now instead.
            collectDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            collectTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared by all three routines. Clearing them first means
            ' that after a run they hold only this device's lines, and the next routine call wipes
            ' them again, so anything reading them must do so between runs.
            _reportLines.Clear()
            _detailLines.Clear()

            'Pega Dados via SNMP
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343473))
            ' manufacturer comes from a fixed resource string rather than an SNMP query, and it is
            ' the same in all three routines.
            manufacturer = ResourceStrings.GetString(82433310)
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' Exactly five reported strings are replaced by their mapped names. Any other value,
            ' including an empty one, passes through unchanged. The same five-entry table is
            ' repeated in all three routines, so a change here must be made in each.
            Select Case modelName

                Case ResourceStrings.GetString(82437027)

                    modelName = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    modelName = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    modelName = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    modelName = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    modelName = ResourceStrings.GetString(82436943)

            End Select

            ' The device ID key used here differs from the one used by the other two routines.
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343443))
            Dim extraInfo As String = String.Empty
            ' Every occurrence of the separator string is stripped from the raw reply before
            ' HexToString converts it. panelText below is built the same way from a different key.
            Dim statusText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim panelText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' totalPages is used in every report line and detail line, in every SaveSupplyLevel
            ' call, and in the event query.
            totalPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82444192))
            printPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82379559))
            ' Copy pages are derived rather than read. For example, a total of 12000 and 9500
            ' print pages gives 2500. Nothing clamps the result, so a print count above the total
            ' yields a negative number.
            Dim copyPages As Integer = totalPages - printPages
            Dim scanPages As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343925))

            'GERAÇÃO DAS LINHAS DE CONTADORES
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & printPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)

            ' Each supply has its own Try with an empty Catch. Any failure, SnmpException
            ' included, is swallowed here and never reaches the outer handler or _errorLog, and
            ' the next supply is still read.
            Try

                drumName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442369))
                drumSerial = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436577))
                Dim drumModel As String = String.Empty
                ' The supply type comes from _dh and is stored in both the detail line and
                ' SaveSupplyLevel, so it decides how the stored row is classified.
                drumType = _dh.Drum_Photoconductor
                ' Level is current divided by maximum, times 100. VB "/" divides in floating
                ' point, so 37 of 50 gives 74. CInt rounds half to even, so 1 of 8 (12.5) gives
                ' 12. A maximum of zero gives Infinity or NaN and CInt throws. The empty Catch
                ' then drops this supply, so it gets no detail line and no SaveSupplyLevel call.
                drumLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442309)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442339)) * 100)
                drumColor = _dh.Color_Black

                ' Eleven fields joined by the same separator. The model field is always empty in
                ' these blocks. The line is added before SaveSupplyLevel, so it stays in _detailLines
                ' even if that call throws.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & drumSerial & ResourceStrings.GetString(82438990) & drumModel & ResourceStrings.GetString(82438990) & drumType & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & drumColor)

                ' SaveSupplyLevel receives collectTime, whereas the detail line above carries
                ' collectDate. It also receives the queried model and the fixed manufacturer.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, drumType, drumColor, drumName, totalPages, drumSerial, drumLevel)

            Catch


            End Try

            ' Same pattern as the drum block, with its own name, serial and level keys. Toner type
            ' and black color are set from _dh.
            Try

                tonerName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442279))
                tonerSerial = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436427))
                Dim tonerModel As String = String.Empty
                tonerType = _dh.Toner
                ' Current level over maximum times 100, as for the drum. For example, 150 of 200
                ' gives 75. These keys reappear in the color routine as the cyan entry.
                tonerLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442715)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442745)) * 100)
                tonerColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, tonerType, tonerColor, tonerName, totalPages, tonerSerial, tonerLevel)

            Catch


            End Try

            ' The maintenance kit has no serial query. Its serial and model stay empty, and its
            ' color is the _dh "not applicable" value.
            Try

                kitName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437954))
                kitSerial = String.Empty
                Dim kitModel As String = String.Empty
                kitType = _dh.Maintenance_Kit
                ' For example, a current value of 45000 over a maximum of 60000 gives 75. A
                ' maximum of zero throws in CInt, and the kit is then skipped silently.
                kitLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437894)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437924)) * 100)
                kitColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & kitModel & ResourceStrings.GetString(82438990) & kitType & ResourceStrings.GetString(82438990) & kitLevel & ResourceStrings.GetString(82438990) & kitColor)

                ' Like the other supplies, the kit is stored with the run's shared collectTime and
                ' totalPages, so all supply rows from one run line up with the same counter
                ' reading.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, kitType, kitColor, kitName, totalPages, kitSerial, kitLevel)

            Catch


            End Try

            'ALERTAS E ERROS
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            'EVENT LOG
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)

            'Escreve os dados de Contadores no Banco de Dados
            Try

                'Grava dados XML
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, model, deviceId, collectDate)

                ' If WriteXMLData throws, SaveInventoryReport is skipped and the failure is logged
                ' through the Catch below.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, manufacturer, model, deviceId, extraInfo, deviceDescription, modelName, statusText, panelText, ipAddress, systemName, routineName, routineStatus)

            Catch ex As Exception
                ' The entry is framed by the same separator line at the start and the end. Each
                ' inner line takes a fresh Date.Now in the collect date format, not the shared
                ' collectDate, so its time can differ from the report's.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs right after the entries are added, so each failure is flushed
                ' at once instead of waiting for the end of the run.
                Call GravaLogError()
            End Try

        Catch ex As SnmpException

            ' For SNMP failures, the log also records ipAddress, so the failing device can be
            ' identified. Any lines already added to _reportLines or _detailLines before the
            ' exception remain in the lists.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Reads a color printer. The model comes from a fixed string, and four toner levels (black,
    ''' cyan, magenta, yellow) are delegated to QuerySupply instead of being computed inline.
    ''' </summary>
    Private Sub LogColorDeviceAlerts(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal manual As Boolean)
        Try

            Dim modelName, deviceId As String
            Dim totalPages As Integer
            Dim collectDate, model, manufacturer As String
            Dim copyPages As Integer
            Dim collectTime As String
            Dim printPages As Integer

            ' This routine name key is used only here, which marks inventory rows from the color
            ' routine apart from those of the other two routines.
            Dim routineName As String = ResourceStrings.GetString(82443000)
            Dim routineStatus As String = ResourceStrings.GetString(82437233)

            ' As in the other routines, the date and time are formatted once and shared by every
            ' line and supply call of this run.
            collectDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            collectTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The shared lists are reset so this run's lines do not mix with those of a previous
            ' device.
            _reportLines.Clear()
            _detailLines.Clear()

            'Pega Dados via SNMP
            model = ResourceStrings.GetString(82343653)
            ' Unlike the other two routines, model is set just above from a fixed resource string
            ' rather than queried, so every color device reports the same model value to
            ' WriteXMLData, SaveInventoryReport and QuerySupply.
            manufacturer = ResourceStrings.GetString(82433310)
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' This is the same five-entry mapping as in the other routines. Unmatched values are
            ' kept as reported.
            Select Case modelName

                Case ResourceStrings.GetString(82437027)

                    modelName = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    modelName = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    modelName = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    modelName = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    modelName = ResourceStrings.GetString(82436943)

            End Select

            ' This device ID key is shared with LogDeviceAlertsWithTotals but not with
            ' LogDeviceAlertsStandard.
            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343882))
            Dim extraInfo As String = String.Empty
            Dim statusText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim panelText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The total and print counters use keys of their own. Copy pages are still derived by
            ' subtraction, so 8000 total and 5000 print give 3000, and the result can go negative.
            totalPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343833))
            printPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82340481))
            copyPages = totalPages - printPages
            Dim scanPages As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82340812))

            'GERAÇÃO DAS LINHAS DE CONTADORES
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            ' The print and copy lines use different label strings from the other routines. The
            ' total and scan lines share theirs.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & printPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)

            ' No Try wraps these four calls. Unlike the supply blocks in the other routines, an
            ' exception escaping QuerySupply ends the run here, and only an SnmpException is
            ' logged by the outer handler. Relative to the inline formula elsewhere, each call
            ' passes the name key, then the divisor's key, then the dividend's key. All four
            ' entries are typed Toner, and copyPages is passed in addition to totalPages.
            QuerySupply(ipAddress, community, snmpVersion, collectTime, totalPages, copyPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, deviceId)
            QuerySupply(ipAddress, community, snmpVersion, collectTime, totalPages, copyPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, model, manufacturer, _deviceSerial, deviceId)
            QuerySupply(ipAddress, community, snmpVersion, collectTime, totalPages, copyPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, model, manufacturer, _deviceSerial, deviceId)
            ' The yellow entry uses keys that none of the other routines read.
            QuerySupply(ipAddress, community, snmpVersion, collectTime, totalPages, copyPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, model, manufacturer, _deviceSerial, deviceId)

            'ALERTAS E ERROS
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            'EVENT LOG
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)

            'Escreve os dados de Contadores no Banco de Dados
            Try

                'Grava dados XML
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, model, deviceId, collectDate)

                ' extraInfo is always empty in this routine. The same ordering holds as elsewhere:
                ' if WriteXMLData throws, the inventory save is skipped and logged below.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, manufacturer, model, deviceId, extraInfo, deviceDescription, modelName, statusText, panelText, ipAddress, systemName, routineName, routineStatus)

            Catch ex As Exception
                ' The error entry has the same shape as in the other routines. The timestamps are
                ' taken fresh from Date.Now, not from collectDate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP failure message key differs from the one used by the other two routines,
            ' which share theirs.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82343798))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Reads a printer that exposes separate print, copy and two scan counters, plus an extra
    ''' identity field, and stores toner, a second toner cartridge and a maintenance kit.
    ''' </summary>
    Private Sub LogDeviceAlertsWithTotals(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal manual As Boolean)
        Try

            Dim deviceId, modelName, collectDate As String
            Dim totalPages As Integer
            Dim model, manufacturer, collectTime, tonerName, tonerSerial, tonerType As String
            Dim tonerLevel As Integer
            Dim tonerColor, cartridgeName, cartridgeSerial, cartridgeType As String
            Dim cartridgeLevel As Integer
            Dim cartridgeColor, kitName, kitSerial, kitType As String
            Dim kitLevel As Integer
            Dim kitColor As String

            ' This uses the same routine name key as LogDeviceAlertsStandard, so inventory rows
            ' from both routines carry the same routine name.
            Dim routineName As String = ResourceStrings.GetString(82439336)
            Dim routineStatus As String = ResourceStrings.GetString(82437233)

            collectDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            collectTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            'Pega Dados via SNMP
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343716))
            manufacturer = ResourceStrings.GetString(82433310)
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' The same mapping table as in the other routines is applied here.
            Select Case modelName

                Case ResourceStrings.GetString(82437027)

                    modelName = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    modelName = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    modelName = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    modelName = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    modelName = ResourceStrings.GetString(82436943)

            End Select

            deviceId = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343882))
            ' Only this routine queries extraInfo. The others pass an empty string, so
            ' SaveInventoryReport gets a real value from this routine alone.
            Dim extraInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544880))
            Dim statusText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim panelText As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            totalPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343833))
            ' Print and copy pages are both read directly here, so copyPages is not derived and
            ' need not equal the total minus print.
            Dim printPages As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544844))
            Dim copyPages As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544797))
            ' Scan pages are the sum of two separate counters. For example, 300 and 45 give 345.
            ' An Integer overflow in this sum throws an exception that is not an SnmpException, so
            ' it escapes the outer handler unlogged.
            Dim scanPages As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544746)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82544701))

            'GERAÇÃO DAS LINHAS DE CONTADORES
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & printPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82396728) & scanPages)

            ' The first supply uses the same name and level keys as the drum in
            ' LogDeviceAlertsStandard, but it is typed as toner, and its serial is left empty
            ' instead of queried.
            Try

                tonerName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442369))
                tonerSerial = String.Empty
                Dim tonerModel As String = String.Empty
                tonerType = _dh.Toner
                ' For example, 150 of 200 gives 75. A zero maximum makes CInt throw, and the empty
                ' Catch drops this supply with no detail line and no stored level.
                tonerLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442309)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442339)) * 100)
                tonerColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, tonerType, tonerColor, tonerName, totalPages, tonerSerial, tonerLevel)

            Catch


            End Try

            ' The second supply reuses the toner keys from LogDeviceAlertsStandard, including its
            ' serial query. It is stored with the same type and color as the first block.
            Try

                cartridgeName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442279))
                cartridgeSerial = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436427))
                Dim cartridgeModel As String = String.Empty
                cartridgeType = _dh.Toner
                cartridgeLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442715)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442745)) * 100)
                cartridgeColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & cartridgeName & ResourceStrings.GetString(82438990) & cartridgeSerial & ResourceStrings.GetString(82438990) & cartridgeModel & ResourceStrings.GetString(82438990) & cartridgeType & ResourceStrings.GetString(82438990) & cartridgeLevel & ResourceStrings.GetString(82438990) & cartridgeColor)

                ' If this call throws, the detail line added above remains in _detailLines, even
                ' though no level was stored.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, cartridgeType, cartridgeColor, cartridgeName, totalPages, cartridgeSerial, cartridgeLevel)

            Catch


            End Try

            ' The maintenance kit block is identical to the one in LogDeviceAlertsStandard: same
            ' keys, empty serial and model, and the _dh "not applicable" color.
            Try

                kitName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437954))
                kitSerial = String.Empty
                Dim kitModel As String = String.Empty
                kitType = _dh.Maintenance_Kit
                ' For example, 12000 over 48000 gives 25. The level depends on both keys
                ' answering; a failed query or a zero maximum skips the kit silently.
                kitLevel = CInt(QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437894)) / QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437924)) * 100)
                kitColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & kitModel & ResourceStrings.GetString(82438990) & kitType & ResourceStrings.GetString(82438990) & kitLevel & ResourceStrings.GetString(82438990) & kitColor)

                ' The kit is stored with the shared collectTime and totalPages, like every other
                ' supply in this run.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, model, manufacturer, deviceId, kitType, kitColor, kitName, totalPages, kitSerial, kitLevel)

            Catch


            End Try

            'ALERTAS E ERROS
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            'EVENT LOG
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)

            'Escreve os dados de Contadores no Banco de Dados
            Try

                'Grava dados XML
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, model, deviceId, collectDate)

                ' Here extraInfo carries the value queried earlier, unlike in the other two
                ' routines.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, manufacturer, model, deviceId, extraInfo, deviceDescription, modelName, statusText, panelText, ipAddress, systemName, routineName, routineStatus)

            Catch ex As Exception
                ' The failure in the XML or inventory step is logged with a fresh timestamp and
                ' the exception message, then flushed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This uses the same SNMP failure message key as LogDeviceAlertsStandard. Lines
            ' already added to the shared lists before the failure are left in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try
    End Sub

#End Region

End Class
