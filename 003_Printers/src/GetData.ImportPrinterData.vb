' Reads one printer over SNMP and passes what it finds to the class's report, supply-level, XML
' and inventory writers. Both routines run the same sequence. They clear the shared _reportLines
' and _detailLines lists and take one timestamp, then query identity and status text and map the
' status. They read page counters into report lines and four toner entries into detail lines,
' calling SaveSupplyLevel for each toner, then gather alerts and events and finally call
' WriteXMLData and SaveInventoryReport. They differ only in how counters are read:
' ImportPrinterData converts the text reply with CInt, while ImportPrinterDataDirect calls
' QueryValueInt. Errors become bracketed blocks in _errorLog that GravaLogError writes out; the
' nested handlers let later stages run after a toner or output failure.
Partial Public Class GetData

#Region "Variaveis"

#End Region

#Region "GetDataLaser"

    ''' <summary>
    ''' Funcao que faz a leitura da impressora via SNMP
    ''' </summary>
    ''' <param name="IP">IP da impressora</param>
    ''' <param name="Comunidade">comunidade de acesso a impressora</param>
    ''' <param name="snmpversion">versao do protocolo SNMP</param>
    ''' <remarks></remarks>
    Private Sub ImportPrinterData(ByVal IP As String, ByVal Comunidade As String, ByVal snmpversion As String, ByVal PingLost As Boolean)

        ' Every trace entry in this method uses the same first argument, which keeps its entries
        ' apart from those of ImportPrinterDataDirect, whose entries use a different one.
        _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354444))

        ' The outer handler catches only SnmpSharpNet.SnmpException. The inner blocks catch every
        ' exception, but a failure of another type raised outside them, such as a CInt conversion
        ' error on a page counter, is not handled here and passes to the caller.
        Try

            'Limpa as listas
            _reportLines.Clear()
            ' Both lists belong to the instance and are emptied on every call, so after a reading
            ' they hold only this device's lines. Lines from an earlier device are lost, and two
            ' readings running at once on one instance would mix their lines in the same lists.
            _detailLines.Clear()

            Dim tmpDeviceDescription As String 'Descricao do Equipamento
            Dim tmpPrinterStatus As String 'STATUS DA IMPRESSORA
            Dim tmpConsumableName As String 'Nome Toner
            Dim tmpConsumpStatus As String 'Status Toner/Cartucho
            Dim tmpConsumableType As String
            Dim tmpConsumableStock As Integer 'Quantidade Toner
            Dim tmpConsumableColor As String 'Cor Toner
            Dim tmpDataHora As String  'DATA E HORA 
            ' The counters are Integer. CInt on a reply above 2,147,483,647, for example
            ' "3000000000", raises OverflowException instead of storing a value.
            Dim tmpPrinterPageCount As Integer
            Dim tmpDeviceListDescription As String
            Dim tmpPrinterOID As String
            Dim tmpTrayStatus As String 'Status Tray
            Dim tmpPrinterColorCount As Integer
            Dim tmpDate As String 'PEGA A DATA
            Dim tmpPrinterModelOID As String
            Dim tmpPrinterSerial As String 'Numero de Serie
            Dim tmpPrinterModel As String 'MODELO DA IMPRESSORA
            Dim tmpPrinterAssetTag As String
            Dim tmpPrinterSectorTag As String
            ' The mono count is only traced and added as a report line. It is never passed to
            ' SaveSupplyLevel or SaveInventoryReport.
            Dim tmpPrinterMonoCount As Integer
            ' These two values are fixed resource texts handed to SaveInventoryReport. They are not read
            ' from the device.
            Dim tmpPrinterColor As String = ResourceStrings.GetString(82443000)
            Dim tmpPrinterBW As String = ResourceStrings.GetString(82439333)

            'PEGA A DATA E HORA 
            tmpDataHora = Format(Date.Now, ResourceStrings.GetString(82439080))

            'PEGA A DATA
            tmpDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Text replies are trimmed so that padding sent by the device does not reach the logs,
            ' lines or save calls. The toner names read later are not trimmed.
            tmpDeviceListDescription = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82386066)).Trim()
            ' The printer OID is a fixed resource text, not an SNMP read. Every device therefore
            ' gets the same value in SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            tmpPrinterOID = ResourceStrings.GetString(82433409)
            tmpPrinterModelOID = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82347510)).Trim()
            ' The serial read here goes only to the trace and to SaveInventoryReport. Every report
            ' and detail line is keyed by the _deviceSerial field instead, which this method reads
            ' but never sets.
            tmpPrinterSerial = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82442456)).Trim()

            ' These four traces run before any counter is read, so the identity values appear in
            ' the trace even if a later step fails.
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82396346) & tmpDeviceListDescription)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354934) & tmpPrinterOID)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354919) & tmpPrinterModelOID)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354898) & tmpPrinterSerial)

            'PEGA O STATUS
            tmpPrinterStatus = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82442432)).Trim()
            ' The first matching case replaces the raw reply with its display text. A reply that
            ' matches none of the five cases, including an empty one, is kept as the trimmed raw
            ' text and flows on to SaveInventoryReport unchanged.
            Select Case tmpPrinterStatus
                Case ResourceStrings.GetString(82437027)
                    tmpPrinterStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tmpPrinterStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tmpPrinterStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tmpPrinterStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tmpPrinterStatus = ResourceStrings.GetString(82436943)
            End Select

            ' The trace shows the status after mapping, so an unmapped reply appears here exactly
            ' as the device sent it.
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82396235) & tmpPrinterStatus)

            'PEGA A DESCRICAO DA IMPRESSORA
            tmpDeviceDescription = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357710)).Trim()
            ' The model text and the two tags below are used only in the traces and in
            ' SaveInventoryReport. Only the description is also built into the report and detail
            ' lines and passed to the alert and event readers.
            tmpPrinterModel = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357666)).Trim()
            tmpPrinterAssetTag = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82436163)).Trim()
            tmpPrinterSectorTag = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82436187)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82440068) & tmpDeviceDescription)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354883) & tmpPrinterModel)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82396269) & tmpPrinterAssetTag)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82396251) & tmpPrinterSectorTag)
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354866))

            'PEGA AS PAGINAS IMPRESSAS
            tmpPrinterPageCount = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346648)))
            ' The CInt above parses the text reply as a number and rounds it to the nearest even
            ' integer, so "12.5" becomes 12 and "13.5" becomes 14. Text that is not a number, such
            ' as an empty reply, raises InvalidCastException, which the outer handler does not
            ' catch.
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82396216) & tmpPrinterPageCount)
            ' Each report line joins _deviceName, _deviceSerial, the shared timestamp and the
            ' description with one separator text. A counter-specific label text follows before
            ' the number, so the three counter lines differ only in that label and the value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82436922) & tmpPrinterPageCount)

            ' The mono counter is read only after the page-count line has been added. A failure
            ' here leaves the page-count line in _reportLines and ends the method without the
            ' color or extra lines.
            tmpPrinterMonoCount = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352847)))
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354854) & tmpPrinterMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82443894) & tmpPrinterMonoCount)

            ' The color count read here is also the count handed to SaveSupplyLevel for cyan,
            ' magenta and yellow.
            tmpPrinterColorCount = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352558)))
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354824) & tmpPrinterColorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82443870) & tmpPrinterColorCount)

            ' The extra counter is optional. Any failure in the query or the conversion is
            ' swallowed, no report line is added for it, nothing is logged, and the reading
            ' continues.
            Try
                Dim tmpPrinterExtraCount As Integer = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357546)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82390642) & tmpPrinterExtraCount)
            Catch ex As Exception

            End Try

            ' This trace marks the end of the counter section. It runs even when the extra counter
            ' was skipped.
            _logger.TraceLog(ResourceStrings.GetString(82420547), ResourceStrings.GetString(82354813))

            ' The four toners are read one after another inside one handler. If any query or
            ' conversion fails, the toners after it get no detail line and no SaveSupplyLevel
            ' call, while those already saved stay saved. The method then goes on to alerts and
            ' output.
            Try

                'CYAN
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346419))
                ' Consumable status and tray status are always empty strings here. They fill their
                ' places in the detail line so that every detail line has the same eleven fields.
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                ' The stock reply goes through CInt without trimming. CInt accepts surrounding
                ' spaces, but a non-numeric reply throws into the toner handler below.
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346378)))
                tmpConsumableColor = _dh.Color_Cyan

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                ' The supply level is saved right after the detail line for each color. A later
                ' color's failure therefore does not undo this one.
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Magenta
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351777))
                ' Every field is reset for each color, so nothing from the previous toner carries
                ' over into this detail line.
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82353042)))
                tmpConsumableColor = _dh.Color_Magenta

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                ' The magenta save passes the same device, date and OID values as cyan; only the
                ' type, color, name and stock differ.
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Yellow
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351736))
                ' The yellow entry follows the same reset, read and record steps as the two before
                ' it, in a fixed order that decides which toners are lost on a failure.
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82353005)))
                tmpConsumableColor = _dh.Color_Yellow

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Black
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351699))
                ' Black is the last toner read. A failure here loses only the black entry.
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352964)))
                tmpConsumableColor = _dh.Color_Black

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterPageCount, tmpConsumpStatus, tmpConsumableStock)

            Catch ex As Exception
                ' Each error entry is bracketed by the same separator text before and after. The
                ' lines between carry a fresh Date.Now stamp each, so their times can differ
                ' slightly from tmpDataHora and from each other.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                ' The exception message is logged but the exception is not rethrown, so the caller
                ' cannot tell that the toner data is incomplete.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after each entry is added. The log is written at
                ' the point of failure, not once at the end of the reading.
                GravaLogError()
            End Try

            'gera os alertas 
            Alertas = GetDeviceAlerts(IP, Comunidade, snmpversion)

            ' Alerts and events are gathered even when the consumable block failed. An
            ' SnmpException raised here goes to the outer handler and skips WriteXMLData and
            ' SaveInventoryReport below.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Comunidade, snmpversion, tmpDeviceDescription, _deviceName, _deviceSerial, tmpPrinterPageCount)

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is not called for this
                ' reading. A failure in either one logs the same message, and unlike the other
                ' handlers this entry carries no IP.
                WriteXMLData(IP, Comunidade, snmpversion, tmpPrinterOID, tmpDeviceListDescription, tmpDeviceDescription, tmpDataHora)
                ' SaveInventoryReport takes the identity values gathered above plus the two fixed
                ' color and black-and-white texts. Its inputs do not depend on any counter, so it
                ' still runs when counter or toner reads have failed.
                SaveInventoryReport(_deviceName, _deviceSerial, tmpDataHora, tmpPrinterOID, tmpDeviceListDescription, tmpDeviceDescription, tmpPrinterModel, tmpPrinterSerial, tmpPrinterStatus, tmpPrinterAssetTag, tmpPrinterSectorTag, IP, tmpPrinterModelOID, tmpPrinterColor, tmpPrinterBW)
            Catch ex As Exception
                ' This handler writes four entries instead of five, with a message text different
                ' from the toner handler's, and then calls GravaLogError like the others.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' When this handler runs, _reportLines and _detailLines keep whatever lines were added
            ' before the failure. No later stage, including the alert gathering and the final
            ' output calls, runs for this reading.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82355129))
            ' The IP is logged on its own line so the failing device can be identified, since the
            ' message text alone does not name it.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Funcao que faz a leitura da impressora via SNMP, com contadores inteiros
    ''' </summary>
    ''' <param name="IP">IP da impressora</param>
    ''' <param name="Comunidade">comunidade de acesso a impressora</param>
    ''' <param name="snmpversion">versao do protocolo SNMP</param>
    ''' <remarks></remarks>
    Private Sub ImportPrinterDataDirect(ByVal IP As String, ByVal Comunidade As String, ByVal snmpversion As String, ByVal PingLost As Boolean)

        ' This method traces under its own first argument, different from the one
        ' ImportPrinterData uses, so the two routines can be told apart in the trace.
        _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354444))

        ' As in ImportPrinterData, only SnmpException is caught at this level. Counter conversion
        ' here is done by QueryValueInt, whose failures are caught or not according to the
        ' exception type it raises.
        Try

            'Limpa as listas
            _reportLines.Clear()
            ' The shared lists are cleared as in ImportPrinterData, so calling either method
            ' replaces the other's lines.
            _detailLines.Clear()

            Dim tmpDeviceDescription As String 'Descricao do Equipamento
            Dim tmpPrinterStatus As String 'STATUS DA IMPRESSORA
            Dim tmpConsumableName As String 'Nome Toner
            Dim tmpConsumpStatus As String 'Status Toner/Cartucho
            Dim tmpConsumableType As String
            Dim tmpConsumableStock As Integer 'Quantidade Toner
            Dim tmpConsumableColor As String 'Cor Toner
            Dim tmpDataHora As String  'DATA E HORA 
            Dim tmpPrinterPageCount As Integer
            Dim tmpDeviceListDescription As String
            Dim tmpPrinterOID As String
            Dim tmpTrayStatus As String 'Status Tray
            Dim tmpPrinterColorCount As Integer
            Dim tmpDate As String 'PEGA A DATA
            Dim tmpPrinterModelOID As String
            Dim tmpPrinterSerial As String 'Numero de Serie
            Dim tmpPrinterModel As String 'MODELO DA IMPRESSORA
            Dim tmpPrinterAssetTag As String
            Dim tmpPrinterSectorTag As String
            Dim tmpPrinterMonoCount As Integer
            Dim tmpPrinterColor As String = ResourceStrings.GetString(82443000)
            Dim tmpPrinterBW As String = ResourceStrings.GetString(82439333)

            'PEGA A DATA E HORA 
            tmpDataHora = Format(Date.Now, ResourceStrings.GetString(82439080))

            'PEGA A DATA
            tmpDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            tmpDeviceListDescription = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82386066)).Trim()
            ' The printer OID is again the fixed resource text, the same one ImportPrinterData
            ' uses.
            tmpPrinterOID = ResourceStrings.GetString(82433409)
            tmpPrinterModelOID = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82347510)).Trim()
            tmpPrinterSerial = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82442456)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82396346) & tmpDeviceListDescription)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354934) & tmpPrinterOID)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354919) & tmpPrinterModelOID)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354898) & tmpPrinterSerial)

            'PEGA O STATUS
            tmpPrinterStatus = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82442432)).Trim()
            ' The status mapping is identical to ImportPrinterData, case for case, including
            ' keeping unmatched replies as raw text.
            Select Case tmpPrinterStatus
                Case ResourceStrings.GetString(82437027)
                    tmpPrinterStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tmpPrinterStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tmpPrinterStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tmpPrinterStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tmpPrinterStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82396235) & tmpPrinterStatus)

            'PEGA A DESCRICAO DA IMPRESSORA
            tmpDeviceDescription = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357710)).Trim()
            tmpPrinterModel = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357666)).Trim()
            tmpPrinterAssetTag = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82436163)).Trim()
            tmpPrinterSectorTag = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82436187)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82440068) & tmpDeviceDescription)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354883) & tmpPrinterModel)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82396269) & tmpPrinterAssetTag)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82396251) & tmpPrinterSectorTag)
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354866))

            'PEGA AS PAGINAS IMPRESSAS
            tmpPrinterPageCount = QueryValueInt(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346648))
            ' The page count above comes from QueryValueInt rather than from CInt on a text reply.
            ' This, together with the mono, color and extra counters, is the only point where the
            ' counters are read differently from ImportPrinterData.
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82396216) & tmpPrinterPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82436922) & tmpPrinterPageCount)

            ' The mono and color counters below also use QueryValueInt. The report line layout and
            ' the labels are the same as in ImportPrinterData.
            tmpPrinterMonoCount = QueryValueInt(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352847))
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354854) & tmpPrinterMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82443894) & tmpPrinterMonoCount)

            tmpPrinterColorCount = QueryValueInt(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352558))
            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354824) & tmpPrinterColorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82443870) & tmpPrinterColorCount)

            Try
                ' The extra counter stays optional here: any failure, including one from
                ' QueryValueInt, is swallowed and its report line is left out.
                Dim tmpPrinterExtraCount As Integer = QueryValueInt(IP, Comunidade, snmpversion, ResourceStrings.GetString(82357546))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82390642) & tmpPrinterExtraCount)
            Catch ex As Exception

            End Try

            _logger.TraceLog(ResourceStrings.GetString(82420500), ResourceStrings.GetString(82354813))

            ' The toner section still reads stock as text and converts it with CInt, unlike the
            ' counters above, so a non-numeric stock reply fails here in the same way as in
            ' ImportPrinterData.
            Try

                'CYAN
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346419))
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                ' CInt rounds a fractional stock reply such as "45.5" to 46, the nearest even
                ' integer.
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82346378)))
                tmpConsumableColor = _dh.Color_Cyan

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                ' The save calls pass the same arguments in the same places as in
                ' ImportPrinterData, so both routines store supply levels in the same way.
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Magenta
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351777))
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82353042)))
                tmpConsumableColor = _dh.Color_Magenta

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Yellow
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351736))
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82353005)))
                tmpConsumableColor = _dh.Color_Yellow

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterColorCount, tmpConsumpStatus, tmpConsumableStock)

                'Black
                tmpConsumableName = QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82351699))
                tmpConsumpStatus = String.Empty
                tmpTrayStatus = String.Empty
                tmpConsumableType = _dh.Toner
                tmpConsumableStock = CInt(QueryValueText(IP, Comunidade, snmpversion, ResourceStrings.GetString(82352964)))
                tmpConsumableColor = _dh.Color_Black

                'REGISTRA
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & tmpDataHora & ResourceStrings.GetString(82438990) & tmpDeviceDescription & ResourceStrings.GetString(82438990) & tmpPrinterPageCount & ResourceStrings.GetString(82438990) & tmpConsumableName & ResourceStrings.GetString(82438990) & tmpConsumpStatus & ResourceStrings.GetString(82438990) & tmpTrayStatus & ResourceStrings.GetString(82438990) & tmpConsumableType & ResourceStrings.GetString(82438990) & tmpConsumableStock & ResourceStrings.GetString(82438990) & tmpConsumableColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, tmpDate, tmpDeviceListDescription, tmpPrinterOID, tmpDeviceDescription, tmpConsumableType, tmpConsumableColor, tmpConsumableName, tmpPrinterPageCount, tmpConsumpStatus, tmpConsumableStock)

            Catch ex As Exception
                ' The toner handler logs a message text different from the one in
                ' ImportPrinterData, so the log shows which routine failed.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82355063))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'gera os alertas 
            Alertas = GetDeviceAlerts(IP, Comunidade, snmpversion)

            ' Events are gathered after the toner block whatever its outcome. The page count
            ' passed here is the value QueryValueInt returned.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Comunidade, snmpversion, tmpDeviceDescription, _deviceName, _deviceSerial, tmpPrinterPageCount)

            Try
                ' As above, a failure in WriteXMLData means SaveInventoryReport is skipped, and the entry
                ' is logged without the IP.
                WriteXMLData(IP, Comunidade, snmpversion, tmpPrinterOID, tmpDeviceListDescription, tmpDeviceDescription, tmpDataHora)
                ' The output stage matches ImportPrinterData: the same arguments, and the
                ' inventory report is skipped when WriteXMLData throws.
                SaveInventoryReport(_deviceName, _deviceSerial, tmpDataHora, tmpPrinterOID, tmpDeviceListDescription, tmpDeviceDescription, tmpPrinterModel, tmpPrinterSerial, tmpPrinterStatus, tmpPrinterAssetTag, tmpPrinterSectorTag, IP, tmpPrinterModelOID, tmpPrinterColor, tmpPrinterBW)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SnmpException message text here differs from the one in ImportPrinterData, while
            ' the bracketing and the IP and message entries follow the same layout.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82354976))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' As in the other handlers, the log is written immediately, and the method returns
            ' normally to its caller.
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
