' Reads printer counters and consumable levels from one network device over SNMP, in four variants
' for four kinds of device, and hands the results to reporting and saving routines in the rest of
' GetData. Each variant follows the same path: clear the shared _reportLines and _detailLines
' lists, read identity fields and page counters through QueryValueText and QueryValueInt, and add
' one text line per counter to _reportLines. It then makes one PollPrinterStatus call per
' consumable, fills the Alertas and Eventos fields, and ends with WriteXMLData and
' SaveInventoryReport. Every query takes the same IpAddress, comm and snmpVersion, and every query
' key and label comes from ResourceStrings by numeric id. Only SnmpException is caught around the
' whole sequence, and CollectTonerAndDrumCounters also wraps the two save calls in its own
' handler.
Imports TorneRo.Resources.Library
Imports System.Text
Imports SNMP = SnmpSharpNet

Partial Public Class GetData

#Region " Properties "

#End Region

#Region " Specifig Models Treat "

    ''' <summary>
    ''' Reads one colour device: page splits, four toners, a fuser and a transfer unit. Only
    ''' SnmpException is caught and traced. Any other exception, such as a failed index, cast or
    ''' overflow below, leaves the method before WriteXMLData and SaveInventoryReport run.
    ''' </summary>
    Private Sub CollectTonerCounters(IpAddress As String, comm As String, snmpVersion As String, OidType As Boolean)

        Try
            ' The first TraceLog argument is the same resource string that is later assigned to
            ' modelName, so every trace entry from this method carries that tag, including the
            ' failure entry in the catch block.
            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is set to the same resource string by all four Collect methods. It is
            ' set before any query runs, so it keeps this value even when a later step throws.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' *** clear collections
            _reportLines.Clear()
            ' _reportLines and _detailLines are class-level lists shared by all four Collect
            ' methods, so they are emptied first to stop lines from a previously read device from
            ' mixing with this one.
            _detailLines.Clear()

            ' The fields below come from separate queries, one per resource key, and run in the
            ' order written. A failure partway through stops the later queries.
            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379712))

            ' *** get data from device
            Dim serial, lastReadDate As String
            ' sysDescr is a fixed resource string, not a device reply, and it is passed unchanged
            ' to every PollPrinterStatus call, to WriteXMLData and to SaveInventoryReport.
            Dim sysDescr As String = ResourceStrings.GetString(82364652)
            ' modelName is also fixed per method rather than read from the device. Each Collect
            ' method uses its own resource id, which matches the tag it gives its trace entries.
            Dim modelName As String = ResourceStrings.GetString(82361047)
            ' The serial read from the device is kept apart from the _deviceSerial field. Both
            ' appear in every report line and are passed together to PollPrinterStatus.
            serial = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82390088))
            Dim totalPages, totalPagesColor As Integer
            Dim collectDate, status As String
            Dim location As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442456))
            ' The reply has every occurrence of one resource string removed before HexToString
            ' converts it. printerDescription on the next line is built the same way from a
            ' different key.
            Dim printerName As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerDescription As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons so either separator splits the same way. For
            ' example, "A,B;C" becomes "A;B;C", giving {"A","B","C"} and version "B". A reply
            ' with no separator leaves version empty.
            Dim versionParts As String() = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim version As String = If(versionParts.Length > 1, versionParts(1), String.Empty)
            ' Two separate DateTime.Now reads are formatted with two different patterns.
            ' lastReadDate goes into report lines, WriteXMLData and SaveInventoryReport, and
            ' collectDate goes only to PollPrinterStatus.
            lastReadDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' deviceKind and colorKind are fixed resource strings used only as the last two
            ' arguments of SaveInventoryReport. The other methods pick different ids for them.
            Dim deviceKind As String = ResourceStrings.GetString(82439336)
            Dim colorKind As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379703))
            ' totalPages is reused in three places: the first report line, every PollPrinterStatus
            ' call and the _deviceEvents call.
            totalPages = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365557))
            Dim totalPagesBlack As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365784))
            totalPagesColor = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365748))
            ' The copy count is the sum of two separate queries. For example, replies of 120 and
            ' 30 give totalPagesCopy = 150. The printer and duplex counts below are built the same
            ' way from their own pairs of keys.
            Dim totalPagesCopy As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366386)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366337))
            Dim totalPagesPrinter As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366438))
            ' The scanner count comes from a single query, unlike the copy, printer and duplex
            ' counts around it.
            Dim totalPagesScanner As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82367183))
            Dim totalPagesDuplex As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379679))
            ' This is the last device query before the report lines are built.
            status = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442432))

            ' *** insert first info line
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalPages)
            ' Each report line repeats one prefix: _deviceName, _deviceSerial, lastReadDate and
            ' serial, joined by the same resource string. A label string for each counter follows,
            ' and then the counter value. Only the label and the value differ from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & totalPagesBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & totalPagesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & totalPagesPrinter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & totalPagesCopy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437499) & totalPagesScanner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & totalPagesDuplex)

            ' Each PollPrinterStatus call gets three resource keys for its queries, an item type
            ' from _dh and a colour from _dh. The counts and identity fields passed to all six
            ' calls are the same. The calls run in order, so a failure stops the rest.
            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379655))

            ' *** inserts toners and photocutores info
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Transfer_Unit, _dh.Color_Na, modelName, sysDescr, _deviceSerial, serial)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from the
            ' _deviceEvents object's method of the same name, which also receives the device
            ' serial, both _device fields and totalPages.
            Alertas = GetDeviceAlerts(IpAddress, comm, snmpVersion)

            ' *** INSERINDO EVENTOS NA BASE DE DADOS COM WSEED
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, comm, snmpVersion, serial, _deviceName, _deviceSerial, totalPages)

            ' *** Save device data into an external archive to control
            WriteXMLData(IpAddress, comm, snmpVersion, sysDescr, modelName, serial, lastReadDate)

            ' Commas in the free-text device fields are replaced with "#" so that no comma from
            ' the device reaches SaveInventoryReport in those fields.
            SaveInventoryReport(_deviceName, _deviceSerial, lastReadDate, sysDescr, modelName, serial, version, model, String.Empty, printerName.Replace(","c, "#"c), printerDescription.Replace(","c, "#"c), IpAddress, location.Replace(","c, "#"c), deviceKind, colorKind)

        Catch ex As SNMP.SnmpException
            ' After this entry is logged, the method returns normally, so a caller sees no
            ' exception and the save calls for this device have not run.
            _logger.TraceLog(ResourceStrings.GetString(82361047), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one device with a single toner. It reads four page counters and makes one
    ''' PollPrinterStatus call. Its clearing, identity reads, alerts and save sequence match
    ''' CollectTonerCounters, and it has the same SnmpException-only handler.
    ''' </summary>
    Private Sub CollectBlackTonerCounters(IpAddress As String, comm As String, snmpVersion As String, OidType As Boolean)

        Try
            ' Trace entries here are tagged with the resource string that also becomes modelName
            ' for this method.
            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' *** clear collections
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379712))

            ' *** get data from device
            Dim serial, lastReadDate, status As String
            Dim totalPages As Integer
            Dim sysDescr As String = ResourceStrings.GetString(82364652)
            ' modelName and the trace tag share this method's own resource id, which differs from
            ' the colour methods' ids.
            Dim modelName As String = ResourceStrings.GetString(82361360)
            serial = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82390088))
            Dim location As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442456))
            Dim printerName As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerDescription As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim versionParts As String() = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' As in the other Collect methods, version is empty when the reply does not split
            ' into at least two parts.
            Dim version As String = If(versionParts.Length > 1, versionParts(1), String.Empty)
            lastReadDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim collectDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim deviceKind As String = ResourceStrings.GetString(82439336)
            ' This colorKind id differs from the one the colour methods use, and
            ' CollectSolidInkCounters uses the same id.
            Dim colorKind As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379703))
            totalPages = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365557))
            ' The copy count here is a single query on its own key, whereas CollectTonerCounters
            ' adds two different keys for its copy count.
            Dim totalPagesCopy As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82367133))
            ' This reads the same key as the first term of CollectTonerCounters' printer sum,
            ' without the second term.
            Dim totalPagesPrinter As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365965))
            ' totalPagesExtra adds two queries. For example, replies of 40 and 2 give 42, written
            ' under its own label on the last report line.
            Dim totalPagesExtra As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82367094)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82367042))

            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379679))
            status = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442432))

            ' *** insert first info line
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalPages)
            ' The order here is copy before printer, the reverse of CollectTonerCounters, so line
            ' order in _reportLines differs between device kinds.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & totalPagesCopy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & totalPagesPrinter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82396728) & totalPagesExtra)

            ' The single PollPrinterStatus call uses the key triple that CollectTonerCounters
            ' pairs with cyan, here paired with Color_Black. totalPages is passed in both count
            ' positions because this method reads no separate colour counter.
            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379655))

            ' *** inserts toners and photocutores info
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, sysDescr, _deviceSerial, serial)

            ' Alerts and events are gathered the same way as in the colour method, with totalPages
            ' as the event count.
            Alertas = GetDeviceAlerts(IpAddress, comm, snmpVersion)

            ' *** INSERINDO EVENTOS NA BASE DE DADOS COM WSEED
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, comm, snmpVersion, serial, _deviceName, _deviceSerial, totalPages)

            ' *** Save device data into an external archive to control
            WriteXMLData(IpAddress, comm, snmpVersion, sysDescr, modelName, serial, lastReadDate)

            SaveInventoryReport(_deviceName, _deviceSerial, lastReadDate, sysDescr, modelName, serial, version, model, String.Empty, printerName.Replace(","c, "#"c), printerDescription.Replace(","c, "#"c), IpAddress, location.Replace(","c, "#"c), deviceKind, colorKind)

        Catch ex As SNMP.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82361360), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one colour device with four toners and four drum units, and works out print counts by
    ''' subtracting copy counts from totals. It is the only one of the four methods whose save calls
    ''' have their own handler, which records failures to _errorLog instead of letting them escape.
    ''' </summary>
    Private Sub CollectTonerAndDrumCounters(IpAddress As String, comm As String, snmpVersion As String, OidType As Boolean)

        Try
            ' Trace entries are tagged with the resource string that is also used as modelName at
            ' the start of the method.
            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' *** clear collections
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379712))

            ' *** get data from device
            Dim serial, lastReadDate As String
            Dim totalPages As Integer
            Dim sysDescr As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82361852)
            serial = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82390088))
            Dim totalPagesColor As Integer
            Dim collectDate, status As String
            Dim totalPagesBlack, copyTotal, copyColor, copyBlack As Integer
            Dim location As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442456))
            Dim printerName As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerDescription As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim versionParts As String() = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim version As String = If(versionParts.Length > 1, versionParts(1), String.Empty)
            lastReadDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This deviceKind id is also used by CollectSolidInkCounters, and it differs from the
            ' one used by the other two methods.
            Dim deviceKind As String = ResourceStrings.GetString(82443000)
            Dim colorKind As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379703))
            totalPages = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365557))
            totalPagesBlack = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365784))
            totalPagesColor = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365748))
            ' The three copy counters are read separately because each is subtracted from its
            ' matching total further down.
            copyTotal = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366089))
            copyColor = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366001))
            copyBlack = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366053))
            ' The scanner count uses a different key from the one CollectTonerCounters reads for
            ' its scanner line.
            Dim totalPagesScanner As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82439498))
            ' Print counts are differences with no check on their inputs. For example, totalPages
            ' 1000 and copyTotal 300 give printTotal 700, and a copy reply larger than the total
            ' gives a negative value, which is reported as is.
            Dim printTotal As Integer = totalPages - copyTotal
            Dim printBlack As Integer = totalPagesBlack - copyBlack
            ' The colour print count pairs totalPagesColor with copyColor, in the same way as the
            ' two lines above.
            Dim printColor As Integer = totalPagesColor - copyColor
            ' Duplex is the sum of the same two keys that CollectTonerCounters adds for its duplex
            ' count.
            Dim totalPagesDuplex As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379679))
            status = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442432))

            ' *** insert first info line
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalPages)
            ' Colour comes before black here, the reverse of CollectTonerCounters, so line order
            ' within _reportLines depends on which method ran.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & totalPagesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & totalPagesBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & copyTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380196) & copyColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380222) & copyBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82381431) & totalPagesScanner)
            ' The three print lines use the derived values from above rather than device replies.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82379870) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380173) & printBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380147) & printColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & totalPagesDuplex)

            ' The toner key triples that CollectTonerCounters pairs with cyan, magenta, yellow and
            ' black are paired here with black, yellow, magenta and cyan. The first drum triple is
            ' the one CollectTonerCounters uses for its transfer unit. The colour for each key
            ' triple therefore belongs to each method.
            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379655))

            ' *** inserts toners and photocutores info
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, modelName, sysDescr, _deviceSerial, serial)
            ' The four drum calls follow the same colour order as the toner calls above: black,
            ' yellow, magenta, cyan.
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelName, sysDescr, _deviceSerial, serial)

            ' These two calls sit outside the inner handler, so their failures reach only the
            ' outer SnmpException catch.
            Alertas = GetDeviceAlerts(IpAddress, comm, snmpVersion)

            ' *** INSERINDO EVENTOS NA BASE DE DADOS COM WSEED
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, comm, snmpVersion, serial, _deviceName, _deviceSerial, totalPages)

            ' Only the save steps are wrapped. Any exception from WriteXMLData or SaveInventoryReport is
            ' recorded here, and the method then returns normally. An exception from WriteXMLData
            ' still skips SaveInventoryReport.
            Try
                ' *** Save device data into an external archive to control
                WriteXMLData(IpAddress, comm, snmpVersion, sysDescr, modelName, serial, lastReadDate)

                ' SaveInventoryReport uses the same argument list and comma replacement as the
                ' other Collect methods.
                SaveInventoryReport(_deviceName, _deviceSerial, lastReadDate, sysDescr, modelName, serial, version, model, String.Empty, printerName.Replace(","c, "#"c), printerDescription.Replace(","c, "#"c), IpAddress, location.Replace(","c, "#"c), deviceKind, colorKind)
            Catch exSave As Exception
                ' Four entries are added: the same framing resource string at the start and the
                ' end, and two timestamped lines between them, the second of which carries
                ' exSave.Message. All four are in _errorLog before GravaLogError runs.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSave.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after the entries have been added, so it runs on a
                ' complete record of this failure.
                GravaLogError()
            End Try

        Catch ex As SNMP.SnmpException
            ' Because the inner handler catches every Exception, including SnmpException, an SNMP
            ' failure in the save calls ends up in _errorLog. Only failures from the earlier
            ' queries, polls and alert calls reach this handler.
            _logger.TraceLog(ResourceStrings.GetString(82361852), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one device with four solid-ink colours, two further consumables, three extra counters
    ''' and a five-part duplex sum. Most page and copy counters are converted from text with CInt
    ''' rather than read through QueryValueInt.
    ''' </summary>
    Private Sub CollectSolidInkCounters(IpAddress As String, comm As String, snmpVersion As String, OidType As Boolean)

        Try
            ' Trace entries are tagged with this method's modelName resource string.
            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' *** clear collections
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379712))

            ' *** get data from device
            Dim serial, lastReadDate As String
            Dim sysDescr As String = ResourceStrings.GetString(82364652)
            Dim modelName As String = ResourceStrings.GetString(82361816)
            serial = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82390088))
            Dim totalPages, totalPagesColor As Integer
            Dim collectDate, status As String
            Dim location As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82439233))
            Dim model As String = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442456))
            Dim printerName As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerDescription As String = HexToString(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim versionParts As String() = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim version As String = If(versionParts.Length > 1, versionParts(1), String.Empty)
            lastReadDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim deviceKind As String = ResourceStrings.GetString(82443000)
            ' This colorKind id is the same one CollectBlackTonerCounters uses.
            Dim colorKind As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379703))
            ' QueryValueInt gives 0 for empty or non-numeric text and rounds decimal text to the
            ' nearest even value.
            totalPages = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365557))
            ' CInt on a string throws InvalidCastException for empty or non-numeric text. That
            ' exception is not an SnmpException, so it leaves the method, and no report lines,
            ' alerts or saves are produced for this device. CInt rounds halves to even, so "12.5"
            ' gives 12.
            Dim totalPagesBlack As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365784)))
            totalPagesColor = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82365748)))
            ' The three copy counters are read in total, black, colour order, and their report
            ' lines follow that same order.
            Dim copyTotal As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366089)))
            Dim copyBlack As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366053)))
            Dim copyColor As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82366001)))
            ' Each of counterA, counterB and counterC comes from its own key, goes through the
            ' same CInt conversion, and is written under its own label.
            Dim counterA As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82363507)))
            Dim counterB As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82363895)))
            Dim counterC As Integer = CInt(QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82369724)))
            ' Duplex here adds five queries on keys that differ from the two-key duplex sum of the
            ' other methods. For example, replies of 10, 20, 0, 5 and 5 give 40.
            Dim totalPagesDuplex As Integer = QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82364212)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82364163)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82364351)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82364298)) + QueryValueInt(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82364249))

            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379679))
            ' status is read after all counters, in the same position as in the other methods.
            status = QueryValueText(IpAddress, comm, snmpVersion, ResourceStrings.GetString(82442432))

            ' *** insert first info line
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & totalPagesBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & totalPagesColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & copyTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380222) & copyBlack)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380196) & copyColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82363843) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82363823) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82363787) & counterC)
            ' The duplex line reuses the duplex label from the other methods, even though the keys
            ' behind it differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lastReadDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & totalPagesDuplex)

            ' The four colour calls use the same key triples as CollectTonerCounters' toners, each
            ' with the item type set to _dh.Solid_Ink. The colour order here is black, cyan,
            ' magenta, yellow.
            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379655))

            ' *** inserts toners and photocutores info
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Solid_Ink, _dh.Color_Black, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Solid_Ink, _dh.Color_Cyan, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Solid_Ink, _dh.Color_Magenta, modelName, sysDescr, _deviceSerial, serial)
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Solid_Ink, _dh.Color_Yellow, modelName, sysDescr, _deviceSerial, serial)
            ' Only this item-type argument is passed through CStr. It reuses the key triple that
            ' CollectTonerCounters uses for its fuser.
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Waste_Tray), _dh.Color_Na, modelName, sysDescr, _deviceSerial, serial)
            ' The cleaner unit reuses the key triple that CollectTonerCounters uses for its
            ' transfer unit, with Color_Na as the colour.
            PollPrinterStatus(IpAddress, comm, snmpVersion, collectDate, totalPages, totalPagesColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Cleaner_Unit, _dh.Color_Na, modelName, sysDescr, _deviceSerial, serial)

            ' Alerts and events are gathered in the same way as in the other three methods.
            Alertas = GetDeviceAlerts(IpAddress, comm, snmpVersion)

            ' *** INSERINDO EVENTOS NA BASE DE DADOS COM WSEED
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, comm, snmpVersion, serial, _deviceName, _deviceSerial, totalPages)

            ' *** Save device data into an external archive to control
            WriteXMLData(IpAddress, comm, snmpVersion, sysDescr, modelName, serial, lastReadDate)

            ' Unlike CollectTonerAndDrumCounters, this save has no inner handler, so any exception
            ' other than SnmpException from WriteXMLData or SaveInventoryReport leaves the method.
            SaveInventoryReport(_deviceName, _deviceSerial, lastReadDate, sysDescr, modelName, serial, version, model, String.Empty, printerName.Replace(","c, "#"c), printerDescription.Replace(","c, "#"c), IpAddress, location.Replace(","c, "#"c), deviceKind, colorKind)

        Catch ex As SNMP.SnmpException
            ' This entry is tagged the same way as the method's other trace entries, with
            ' ex.Message appended after the failure text.
            _logger.TraceLog(ResourceStrings.GetString(82361816), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

#End Region

End Class
