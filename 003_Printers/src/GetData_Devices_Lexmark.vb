Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Management
Imports System.Data.OleDb

Imports System.Xml
Imports System.Text

Partial Public Class GetData

#Region "Dispositivos Lexmark"

    ''' <summary>
    ''' Polls one device for identity and state, nine counters and five supplies, then alerts,
    ''' events, XML and the device record. Only SnmpException is caught at this level. Any other
    ''' exception raised outside the two inner Try blocks goes to the caller, and the lists keep
    ''' whatever was added up to that point.
    ''' </summary>
    Private Sub ReadPrinterData2(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal writeDatabase As Boolean)
        ' The outer Try covers every step of the reading, but its handler takes only
        ' SnmpException. An SnmpException from any query before the supply block ends the reading
        ' there, so no supply, alert, event, XML or inventory step runs for this device.
        Try

            ' supplyName and supplyLevel are reused for all five supplies in turn. Each value is
            ' overwritten before it goes into its own detail line and SaveSupplyLevel call, so one
            ' supply's values never carry over to the next.
            Dim serialNumber As String, readDate As String, supplyName As String
            ' colorCount is read once, with the other counters. It is then reused as the counter
            ' field of the cyan, magenta, yellow and waste-toner detail lines and their saves.
            Dim supplyLevel As Integer, colorCount As Integer

            Dim partNumber As String
            Dim capacity As String
            ' supplyKind and supplyColor feed only the detail line. Each SaveSupplyLevel call
            ' passes its kind and colour from _dh directly, so changing one of these variables
            ' leaves the saved record unchanged.
            Dim supplyKind As String
            Dim supplyColor As String
            Dim model As String
            Dim manufacturer As String
            ' stateText is the only result of the state lookup that leaves the method. It goes out
            ' through SaveInventoryReport.
            Dim stateText As String
            Dim fileDate As String
            ' stateCode holds the raw text read from the device and is used only to choose
            ' stateText.
            Dim stateCode As String

            ' totalCount has three uses: the first report line, the counter field of the black
            ' detail line and its save, and the last argument to the event reader.
            Dim totalCount As Integer

            ' Both fixed values are used only by SaveInventoryReport at the end.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            ' Both values are read once per call and reach SaveInventoryReport unchanged as its
            ' last two arguments.
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)
            ' The timestamp is taken once, so every report and detail line of this reading carries
            ' the same value. fileDate uses a second format and goes only to SaveSupplyLevel.
            ' Error-log entries take a fresh Date.Now instead.
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' fileDate comes from its own Date.Now call. The two stamps can therefore refer to
            ' slightly different instants, for example when a second boundary falls between the
            ' two lines.
            fileDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first keeps lines from the previous device out of this reading.
            _reportLines.Clear()
            ' After this clear, _detailLines gains one entry per supply that completes below, so
            ' it holds at most five lines for this reading.
            _detailLines.Clear()
            ' model is read before anything else from the device. Every SaveSupplyLevel call and
            ' both writes at the end need it.
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82386066))
            ' The manufacturer is a fixed resource value and is not read from the device.
            manufacturer = ResourceStrings.GetString(82433515)
            ' sysDescription and sysName appear in no report or detail line. They are held only
            ' for SaveInventoryReport.
            Dim sysDescription As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82347510))
            Dim sysName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Stays empty when the state code read back matches none of the five cases below.
            stateText = String.Empty
            ' The state is read as text, so the Select Case compares strings. A reply with extra
            ' spaces or another form matches no case and leaves stateText empty.
            stateCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' The match is an exact string comparison against the returned text.
            Select Case stateCode
                ' The Case expressions are evaluated in order until one equals stateCode, and the
                ' first match wins. If two entries ever held the same text, only the earlier
                ' branch would run.
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            ' Read before the counters because it is part of every report and detail line and is
            ' later passed to the event reader.
            serialNumber = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82357710))
            ' Like sysName, macAddress, hostName and firmware are only forwarded to
            ' SaveInventoryReport at the end.
            Dim macAddress As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82357666))
            Dim hostName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187))
            ' Also used as the counter field of the black supply line and passed to the event
            ' reader.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82346648))
            ' pageCount feeds only the second report line.
            Dim pageCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352634))
            ' Besides the third report line, colorCount supplies the counter field of four of the
            ' five supply lines below.
            colorCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352596))
            Dim monoCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352558))
            ' monoCount and colorPrintCount are the two reads that use different keys in
            ' ReadPrinterDataAlt. Their report labels are the same in both methods.
            Dim colorPrintCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82346689))
            ' Two counters are added and kept as one value. For readings of 1200 and 300, the line
            ' carries 1500.
            Dim combinedCount As Integer = (QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352429)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352391)))
            ' The combined sum above is Integer arithmetic. With VB's default overflow checking, a
            ' sum past Integer.MaxValue raises OverflowException, which the SnmpException handler
            ' does not catch, so it reaches the caller.
            Dim duplexCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82356658))
            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82356620))
            ' All counters are read before the first report line is added. A failing query in this
            ' group therefore leaves _reportLines empty for this reading.
            Dim scanCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82354508))
            ' Each line is the device name, device serial, read date and serial number joined by
            ' the same separator entry, then a per-counter label entry and the value. Only the
            ' label and value differ across the nine lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)
            ' Each value is an Integer joined with &, so it appears as its plain decimal text, for
            ' example 1500. Any separator between label and value has to come from the label entry
            ' itself.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & colorPrintCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & scanCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82390642) & duplexCount)
            ' The add order fixes the order of _reportLines: total, page, colour, mono, colour
            ' print, scan, copy, duplex, combined. This differs from the query order above, where
            ' scan is read last.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & combinedCount)

            ' A failure on any supply skips the supplies after it. Supplies already added and
            ' saved stay, and the read goes on to alerts and XML.
            Try
                ' The name is read before the level. If the level query then fails, nothing is
                ' added or saved for this supply and the later supplies are skipped.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82351658))
                ' Part number and capacity are not read here. They are kept as empty fields so
                ' every detail line has the same eleven fields.
                partNumber = String.Empty
                capacity = String.Empty
                ' The kind and colour for each supply are set in code, not read from the device.
                ' Only the name and level come over SNMP.
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Black
                ' Field order is device name, device serial, read date, serial number, counter,
                ' supply name, part number, capacity, kind, level and colour. The black line
                ' carries totalCount in the counter field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' The same values go to SaveSupplyLevel, with fileDate in place of readDate.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Black, supplyName, totalCount, _dh.Spl_Serial_Doc, supplyLevel)

                ' Every supply follows the same order: read the name, empty the part number and
                ' capacity, set the kind, read the level, set the colour, then add the line and
                ' save. Only the two query keys and the kind and colour differ.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82351621))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Cyan
                ' From here on, the colour and waste-toner lines carry colorCount in the counter
                ' field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' The detail line is added before SaveSupplyLevel runs. If the save throws, this
                ' supply's line is already in _detailLines while the later supplies are skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Cyan, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                ' Magenta follows cyan and also carries colorCount. A failure on cyan means no
                ' magenta, yellow or waste-toner line is produced.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352092))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Magenta, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                ' Yellow is the last toner read. Its line and save match magenta's except for the
                ' two keys and the colour.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352055))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Yellow, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                ' The waste-toner name uses its own key, like each toner before it.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442279))
                partNumber = String.Empty
                capacity = String.Empty
                ' The waste-toner entry uses the Waste_Toner kind and the Color_Na colour rather
                ' than a toner colour.
                supplyKind = _dh.Waste_Toner
                ' The waste-toner level is read as an Integer like the toner levels. No scaling is
                ' applied, so the device's value is stored as returned.
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Once this save returns, the block has produced all five detail lines, the only
                ' case in which _detailLines is complete for the device.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Waste_Toner, _dh.Color_Na, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)
            Catch ex As Exception
                ' Block layout is delimiter, context message, device address, exception message,
                ' delimiter.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each timestamped entry formats a new Date.Now, so the entries of one block can
                ' show different times. readDate is not reused in the error log.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all five entries of the block are in
                ' _errorLog.
                GravaLogError()
            End Try

            ' Runs after the supply block whether or not that block failed. An SnmpException here
            ' skips the XML and device record writes.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Uses serialNumber and totalCount read above, so it has to stay after those queries.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, totalCount)

#Region "Opções de gravação XML"
            ' This inner Try catches any Exception, unlike the outer handler. A failure in either
            ' write is logged, and the method then ends normally.
            Try

                ' XML is written first. If it throws, SaveInventoryReport is skipped and only the error
                ' block is logged.
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, model, serialNumber, readDate)

                ' SaveInventoryReport gets readDate rather than fileDate. The inventory record
                ' therefore shares its timestamp with the report and detail lines of this reading.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, model, serialNumber, macAddress, sysName, stateText, hostName, firmware, ipAddress, sysDescription, fixedValue1, fixedValue2)
            Catch ex As Exception
                ' The opening and closing delimiter entries match those of the other two handlers,
                ' so every error block in the log has the same frame.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This block has no address line, unlike the other two handlers.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' When this runs, the supply results already added and saved stay in place. Only
                ' the XML and inventory writes are affected.
                GravaLogError()
            End Try

#End Region

        Catch ex As SnmpException
            ' Reached only for an SnmpException thrown outside the two inner Try blocks.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This context entry differs from the ones used by the supply handler and the write
            ' handler. Each of the three handlers logs its own context entry.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After logging, the method returns normally, so the caller cannot tell from the
            ' return that the reading stopped early.
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ReadPrinterData2, except for the keys used for the mono count and the colour
    ''' print count. A change to one method needs to be mirrored in the other.
    ''' </summary>
    Private Sub ReadPrinterDataAlt(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal writeDatabase As Boolean)
        ' Same outer structure as ReadPrinterData2. Only an SnmpException from a step outside the
        ' two inner Try blocks is caught here, and it ends the reading at that step.
        Try

            ' The working variables have the same roles as in ReadPrinterData2. supplyName and
            ' supplyLevel are overwritten for each supply in turn.
            Dim serialNumber As String, readDate As String, supplyName As String
            Dim supplyLevel As Integer, colorCount As Integer

            Dim partNumber As String
            Dim capacity As String
            Dim supplyKind As String
            Dim supplyColor As String
            Dim model As String
            Dim manufacturer As String
            Dim stateText As String
            Dim fileDate As String
            Dim stateCode As String

            Dim totalCount As Integer

            ' These two entries are used only by SaveInventoryReport at the end, as in the other
            ' method.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)
            ' As in ReadPrinterData2, one timestamp is shared by all lines of this reading.
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' fileDate is formatted from a separate Date.Now and goes only to the SaveSupplyLevel
            ' calls.
            fileDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first keeps lines from the previous device out of this reading.
            _reportLines.Clear()
            _detailLines.Clear()
            ' model is read first because every save and both final writes take it.
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82386066))
            manufacturer = ResourceStrings.GetString(82433515)
            Dim sysDescription As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82347510))
            Dim sysName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            stateText = String.Empty
            ' This is compared as text. A reply that matches none of the five cases leaves
            ' stateText empty for SaveInventoryReport.
            stateCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            ' serialNumber is part of every report and detail line and is later passed to the
            ' event reader, so it is read before the counters.
            serialNumber = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82357710))
            Dim macAddress As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82357666))
            Dim hostName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163))
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187))
            ' totalCount feeds the first report line, the black supply line and save, and the
            ' event reader.
            totalCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82346648))
            Dim pageCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352634))
            ' colorCount is reused for the cyan, magenta, yellow and waste-toner lines below.
            colorCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352596))
            ' This key and the next differ from ReadPrinterData2. Every other query uses the same
            ' key.
            Dim monoCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82356018))
            Dim colorPrintCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352014))
            ' Two Integer reads are added into one value, as in ReadPrinterData2. For 1200 and 300
            ' the combined line carries 1500, and a sum past Integer.MaxValue raises
            ' OverflowException under default checking, which is not caught here.
            Dim combinedCount As Integer = (QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352429)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352391)))
            Dim duplexCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82356658))
            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82356620))
            ' Every counter is read before any report line is added. A failed query here leaves
            ' _reportLines empty for this reading.
            Dim scanCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82354508))
            ' The nine lines below share the four leading fields and the separator, and they use
            ' the same label entries as in ReadPrinterData2. Reports from the two methods
            ' therefore line up field for field.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & colorPrintCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & scanCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82390642) & duplexCount)
            ' The add order (total, page, colour, mono, colour print, scan, copy, duplex,
            ' combined) fixes the order of _reportLines and differs from the query order above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & combinedCount)

            ' A failure here skips the remaining supplies but not the alerts, events and XML
            ' steps.
            Try
                ' If any step in this block throws, the supplies after it are not read. Supplies
                ' already added and saved stay as they are.
                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82351658))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Black
                ' Black carries totalCount in the counter field, while the later supplies carry
                ' colorCount.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' The save follows the detail line. A throwing save leaves this supply's line in
                ' _detailLines and skips the rest.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Black, supplyName, totalCount, _dh.Spl_Serial_Doc, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82351621))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Cyan and every supply after it pass colorCount both in the line and in the save.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Cyan, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352092))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Magenta uses the same keys as in ReadPrinterData2. Among the supplies, only the
                ' counter reads differ between the two methods.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Magenta, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352055))
                partNumber = String.Empty
                capacity = String.Empty
                supplyKind = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Yellow is the last toner before the waste-toner entry.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Toner, _dh.Color_Yellow, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442279))
                partNumber = String.Empty
                capacity = String.Empty
                ' The waste-toner entry takes Waste_Toner as its kind and, below, Color_Na as its
                ' colour, matching the values passed to its save.
                supplyKind = _dh.Waste_Toner
                supplyLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & capacity & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Once this returns, all five supply lines are in _detailLines.
                SaveSupplyLevel(_deviceName, _deviceSerial, fileDate, model, manufacturer, serialNumber, _dh.Waste_Toner, _dh.Color_Na, supplyName, colorCount, _dh.Spl_Serial_Doc, supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each entry formats its own Date.Now rather than reusing readDate, so the times
                ' in one block can differ.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all five entries are in _errorLog. The method
                ' then goes on to alerts and events.
                GravaLogError()
            End Try

            ' Runs whether or not the supply block failed.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Called after the supply block, with the serialNumber and totalCount read earlier. It
            ' has to stay below those queries.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, totalCount)

#Region "Opções de gravação XML"
            ' This handler catches any Exception, so a failure in either write is logged and the
            ' method returns normally.
            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped.
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, model, serialNumber, readDate)

                ' Takes readDate, so the inventory record carries the same timestamp as this
                ' reading's report and detail lines.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, model, serialNumber, macAddress, sysName, stateText, hostName, firmware, ipAddress, sysDescription, fixedValue1, fixedValue2)
            Catch ex As Exception
                ' Unlike the supply handler and the outer handler, this block has no address
                ' entry. Its only timestamped entries are the context and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

#End Region

        Catch ex As SnmpException
            ' Catches only SnmpException. Other exceptions raised outside the inner Try blocks go
            ' to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Uses the same context entry as the outer handler of ReadPrinterData2, so log entries
            ' from the two methods cannot be told apart by this line.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After the block is logged, control leaves the method normally. Any lines already
            ' added to _reportLines and _detailLines are kept.
            GravaLogError()
        End Try
    End Sub

#End Region


End Class
