' Reads one network printer per call over SNMP and turns its identity, page counters and supply
' levels into report lines, an XML file and a database record. The readers here share one path:
' log a trace step, reset DeviceHomolog, clear the shared _reportLines and _detailLines, query
' identity text with QueryValueText and counters with QueryValueInt, build one report line per
' counter, poll supplies with PollPrinterStatus, fetch alerts and events, then call WriteXMLData
' followed by SaveInventoryReport. They differ in which counters are read, how the scanned total
' is formed, which supplies are polled and which resource keys tag the module and the stored user
' and command text. A failure in the XML or database write is recorded in _errorLog and flushed by
' GravaLogError. An SnmpException raised outside that inner block ends the reading with only a
' trace entry.
Imports TorneRo.Resources
Imports System.Math
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Net
Imports System.IO
Imports System.Text


Partial Public Class GetData


#Region "Fields"

    ' //!< error messages storage

    ' //!< result lines storage

    ' //!< other messages storage

    ' //!< device instance name

    '//!< device alerts

    '//!< device events

    ' //!< device homolog


    ' //!< system variables

    '//!< debug class

    '//!< events class

#End Region

#Region "HP9"
    ''' <summary>
    ''' Reads a device that reports toner, drum and fuser supplies. For a matching device name, the
    ''' page figure passed to PollPrinterStatus and to the events reader includes the copy count.
    ''' The flag parameter is accepted like the other readers' but is not read in this body.
    ''' </summary>
    Private Sub ReadPrinterWithFuser(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        ' The outer Try catches only SnmpException. Any other exception type thrown by the queries
        ' leaves this method unhandled, for example an OverflowException from the counter sum
        ' under VB's default overflow checking. After an SnmpException the method returns
        ' normally, and its trace entry is the only record.
        Try

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379739))

            '// reset device identifier
            DeviceHomolog = ResourceStrings.GetString(82437252)

            '//initiate variables
            _reportLines.Clear()
            ' Both lists are instance fields that every reader in this class clears and refills.
            ' Once this line runs they hold only lines from this reading, even if the reading
            ' stops partway through.
            _detailLines.Clear()

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379712))

            ' model and timeStamp are declared without values and assigned before first use. model
            ' comes from the first SNMP query, so a failure there stops the method before anything
            ' is added to the lists.
            Dim model As String
            ' pageCount may be raised by copyCount further down. That raised figure, not the raw
            ' query result, is what the report line, every PollPrinterStatus call and the events
            ' reader receive.
            Dim pageCount As Integer
            Dim timeStamp As String

            '// set message source
            Dim sourceName As String = ResourceStrings.GetString(82364652)
            ' moduleName uses the same key as the first argument of every _logger.TraceLog call in
            ' this method. Trace entries, supply polls, the XML write and the database save
            ' therefore carry one module tag. sourceName comes from the same key in all five
            ' readers.
            Dim moduleName As String = ResourceStrings.GetString(82358284)

            '//!< device model
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            '//!< serial number
            Dim serialNumber As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            '//!< firmware version
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            '//!< host name
            Dim hostName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The same substring is removed before HexToString, as for hostName. Commas in the
            ' result are swapped for '#' only when passed to SaveInventoryReport.
            Dim hostInfo As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '//!< ip
            Dim addressParts() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Commas are turned into semicolons first, so the reply splits the same way with
            ' either separator. For example, "a,b;c" becomes {"a","b","c"} and ipText is "b". A
            ' reply with no separator yields one element, and ipText is then empty.
            Dim ipText As String = If(addressParts.Length > 1, addressParts(1), String.Empty)

            '// format current date
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' readingDate comes from a second DateTime.Now call with a different format key. It
            ' goes only to PollPrinterStatus, while timeStamp goes to the report lines,
            ' WriteXMLData and SaveInventoryReport. The two clock reads are separate, so they can
            ' differ slightly.
            Dim readingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//!< user
            Dim userText As String = ResourceStrings.GetString(82439336)

            '//!< command
            Dim commandText As String = ResourceStrings.GetString(82437233)

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379703))

            '//!< page count
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            ' Each counter is its own QueryValueInt call. All counters are read before any report
            ' line is built, so if a query throws, _reportLines stays empty for this reading.
            Dim sampleCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82363924))

            Dim scanCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))

            ' copyCount gets its own report line and may also be folded into pageCount by the
            ' photocopy check below.
            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053))

            ' scannedTotal adds two separately queried counters; for example, 30 and 12 give 42.
            ' Both queries always run, left to right. Under VB's default overflow checking, a sum
            ' past Integer.MaxValue raises OverflowException, which the SnmpException catch does
            ' not handle.
            Dim scannedTotal As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82370463)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82370410))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379679))

            ' //status
            Dim status As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            '// photocopy count
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then pageCount += copyCount

            '// assign results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' Every report line has the same shape: device name, the stored _deviceSerial,
            ' timeStamp and model joined by one separator key, then a label key for the counter
            ' and its value via CStr. The serialNumber queried above is not used here; it reaches
            ' only SaveInventoryReport.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(sampleCount))
            ' Lines are added in a fixed order, one per counter: pages, samples, scans, copies and
            ' scanned total. Anything reading _reportLines by position depends on that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(scanCount))
            ' With a matching device name, the pages line above already includes copyCount, and
            ' copyCount is still reported here on its own. For example, 1000 pages and 200 copies
            ' give lines showing 1200 and 200.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scannedTotal))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379655))

            '// get device consumables levels
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            ' Each PollPrinterStatus call gets the same reading date, page figure, module, source,
            ' serial and model. The calls differ only by three resource keys, the part type and
            ' the colour. Here pageCount is passed for both page figures. The fuser poll below is
            ' tagged _dh.Color_Na instead of a colour.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, moduleName, sourceName, _deviceSerial, model)

            '// get device alerts
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            '// get device events
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, pageCount)

            ' This inner Try covers only the XML and database writes. When either fails, the
            ' report lines, Alertas and Eventos already set are kept, and the failure is written
            ' to _errorLog instead of being thrown. If WriteXMLData throws, SaveInventoryReport is not called.
            Try
                ' //write xml file with device info
                WriteXMLData(ipAddress, community, snmpVersion, sourceName, moduleName, model, timeStamp)

                '// Insert data on database
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, moduleName, model, ipText, firmware, String.Empty, hostName.Replace(","c, "#"c), hostInfo.Replace(","c, "#"c), ipAddress, serialNumber.Replace(","c, "#"c), userText, commandText)

            Catch ex As Exception

                ' The failure record is four lines: a framing key, a timestamped fixed message, a
                ' timestamped message followed by ex.Message, and the framing key again. Each
                ' timestamp is a fresh DateTime.Now in timeStamp's format, not timeStamp itself.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs after all four lines are added, so it sees the full record.
                ' The exception is not rethrown. The report lines, Alertas and Eventos set earlier
                ' stay in place and the method returns normally.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358284), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub
#End Region

#Region "HP10"
    ''' <summary>
    ''' Reads a four-colour device. It writes seven counter lines and makes eight supply polls,
    ''' toner and drum for black, yellow, magenta and cyan. It has no fuser poll and no photocopy
    ''' adjustment of pageCount. The flag parameter is not read in this body.
    ''' </summary>
    Private Sub ReadColorPrinterSupplies(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        ' As in the other readers, only SnmpException is caught at this level; other exception
        ' types leave the method.
        Try

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379739))

            '// reset device identifier
            DeviceHomolog = ResourceStrings.GetString(82437252)

            '//initiate variables
            _reportLines.Clear()
            ' After this clear, a reading that stops early leaves only this device's lines, or
            ' none, in the shared lists.
            _detailLines.Clear()

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379712))

            ' Unlike the first reader, timeStamp is not declared here but where it is assigned
            ' further down.
            Dim model As String
            Dim pageCount As Integer

            '// set message source
            Dim sourceName As String = ResourceStrings.GetString(82364652)
            ' This reader's module key differs from the first reader's. Its trace entries, supply
            ' polls and writes are told apart from theirs by that tag.
            Dim moduleName As String = ResourceStrings.GetString(82358760)

            '//!< device model
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            '//!< serial number
            Dim serialNumber As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            '//!< firmware version
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            '//!< host name
            Dim hostName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' hostInfo gets the same treatment as hostName: the same substring is removed and the
            ' rest goes through HexToString. Commas are swapped for '#' only in the
            ' SaveInventoryReport call.
            Dim hostInfo As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '//!< ip
            Dim addressParts() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Same split as the other readers: ";" and "," both separate fields, and index 1 is
            ' used. Fewer than two fields give an empty ipText.
            Dim ipText As String = If(addressParts.Length > 1, addressParts(1), String.Empty)

            '// format current date
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' readingDate feeds all eight supply polls; timeStamp feeds the report lines and the
            ' two writes.
            Dim readingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//!< contact
            Dim userText As String = ResourceStrings.GetString(82443000)

            '//!< command
            Dim commandText As String = ResourceStrings.GetString(82439333)

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379703))

            ' pageCount is never adjusted after this query, so the raw device figure reaches the
            ' report, the polls and the events reader.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            ' sampleCount uses a different key from the sample queries in the first and
            ' page-counter readers. secondPageCount, duplexCount and simplexCount are read only by
            ' this reader.
            Dim sampleCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365784))

            ' secondPageCount becomes the second page figure for every PollPrinterStatus call
            ' below; the other readers pass pageCount twice.
            Dim secondPageCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365748))

            Dim duplexCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366089))

            Dim simplexCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366001))

            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053))

            ' scannedTotal here comes from one query, not a sum of several.
            Dim scannedTotal As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379679))

            ' //status
            Dim status As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' //results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' The seven lines follow the order pages, second page count, samples, duplex, simplex,
            ' copies and scanned total. The pages line uses the same label key as the other
            ' readers. The duplex line uses the key that the other readers use for their copies
            ' line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(secondPageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(sampleCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(duplexCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(simplexCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82381431) & CStr(scannedTotal))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379655))

            '// get device consumables levels
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            ' Four toner polls run, one per colour, then four drum polls in the same colour order:
            ' black, yellow, magenta, cyan. Each poll has its own three keys and gets both
            ' pageCount and secondPageCount.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, moduleName, sourceName, _deviceSerial, model)
            ' The black drum poll uses the same three keys as the drum poll in the page-counter
            ' and legacy readers.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, moduleName, sourceName, _deviceSerial, model)
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, secondPageCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, moduleName, sourceName, _deviceSerial, model)

            '// get device alerts
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            '// get device events
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, pageCount)

            ' Only WriteXMLData and SaveInventoryReport are guarded here. If the XML write throws,
            ' the database save is skipped and the failure is logged, not propagated.
            Try
                ' //write xml file with device info
                WriteXMLData(ipAddress, community, snmpVersion, sourceName, moduleName, model, timeStamp)


                ' //write data in database
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, moduleName, model, ipText, firmware, String.Empty, hostName.Replace(","c, "#"c), hostInfo.Replace(","c, "#"c), ipAddress, serialNumber.Replace(","c, "#"c), userText, commandText)


            Catch ex As Exception

                ' Same four-line failure record as the first reader: framing key, two lines
                ' stamped with fresh DateTime.Now values, the second carrying ex.Message, then the
                ' framing key.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' After the flush the exception is dropped and the method returns normally with
                ' its report lines intact.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358760), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub
#End Region

#Region "HP11"
    ''' <summary>
    ''' Reads a monochrome device with a single counter. It writes one report line and makes two
    ''' supply polls, black toner and black drum, both given pageCount as each page figure.
    ''' </summary>
    Private Sub ReadMonoPrinterCounters(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379739))

            '// reset device identifier
            DeviceHomolog = ResourceStrings.GetString(82437252)

            '//initiate variables
            _reportLines.Clear()
            ' After this clear the shared lists hold at most the single pages line this reader
            ' adds.
            _detailLines.Clear()

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379712))

            Dim model As String
            Dim pageCount As Integer

            '// set message source
            Dim sourceName As String = ResourceStrings.GetString(82364652)
            ' moduleName again equals the key passed to every TraceLog call in this method, so
            ' logs and stored data share one tag.
            Dim moduleName As String = ResourceStrings.GetString(82358740)

            '//!< device model
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            '//!< serial number
            Dim serialNumber As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            '//!< firmware version
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            '//!< host name
            Dim hostName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' hostInfo is decoded like hostName, after the same substring is removed.
            Dim hostInfo As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '//!< ip
            Dim addressParts() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Index 1 of the reply split on ";" and ",". A single-field reply gives an empty ipText.
            Dim ipText As String = If(addressParts.Length > 1, addressParts(1), String.Empty)

            '// format current date
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' readingDate goes only to the two supply polls; timeStamp goes to the report line and
            ' the two writes.
            Dim readingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//!< contact
            Dim userText As String = ResourceStrings.GetString(82443000)

            '//!< command
            Dim commandText As String = ResourceStrings.GetString(82439333)

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379703))

            ' pageCount is the only counter read here. It reaches the single report line, both
            ' supply polls and the events reader unchanged, because this reader has no photocopy
            ' check.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379679))

            ' //status
            Dim status As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' //results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))


            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379655))

            '// get device consumables levels
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            ' The drum poll uses the same three keys as the first reader's drum poll.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)

            '// get device alerts
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            '// get device events
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, pageCount)


            ' If WriteXMLData throws, SaveInventoryReport is skipped and the failure goes to
            ' _errorLog; neither failure propagates.
            Try
                ' //write xml file with device info
                WriteXMLData(ipAddress, community, snmpVersion, sourceName, moduleName, model, timeStamp)

                ' Host name, host info and serial number have commas replaced by '#' before
                ' saving. ipText, firmware and model are passed as read, and an empty string fills
                ' the ninth argument, as in every reader.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, moduleName, model, ipText, firmware, String.Empty, hostName.Replace(","c, "#"c), hostInfo.Replace(","c, "#"c), ipAddress, serialNumber.Replace(","c, "#"c), userText, commandText)

            Catch ex As Exception

                ' Four-line failure record as elsewhere; both timestamped lines use fresh
                ' DateTime.Now values.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' The exception stops here; the method returns normally after GravaLogError.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358740), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub

#End Region

#Region "HP12"
    ''' <summary>
    ''' Reads a device with five counter lines, where the scanned total sums four queries, and polls
    ''' black toner and drum. Its sequence and keys match the legacy reader below except for the
    ''' module key. The flag parameter is not read in this body.
    ''' </summary>
    Private Sub ReadPageCounterPrinter(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        ' Only SnmpException is caught here. Other exception types, including an OverflowException
        ' from the scanned sum, leave the method.
        Try

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379739))

            '// reset device identifier
            DeviceHomolog = ResourceStrings.GetString(82437252)

            '//initiate variables
            _reportLines.Clear()
            ' After this clear the shared lists hold only lines from this reading.
            _detailLines.Clear()

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379712))

            ' model, pageCount, timeStamp, scannedTotal and status are declared up front. Each is
            ' assigned before it is first read.
            Dim model As String
            Dim pageCount As Integer
            Dim timeStamp As String
            Dim scannedTotal As Integer
            Dim status As String

            '// set message source
            Dim sourceName As String = ResourceStrings.GetString(82364652)
            ' The module key tags this reader's trace entries, supply polls and writes; it also
            ' serves as the first argument of every TraceLog call here.
            Dim moduleName As String = ResourceStrings.GetString(82358716)


            '//!< device model
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            '//!< serial number
            Dim serialNumber As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            '//!< firmware version
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            '//!< host name
            Dim hostName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hostInfo As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '//!< ip
            Dim addressParts() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Index 1 of the reply after "," is treated as ";". A single field gives an empty ipText.
            Dim ipText As String = If(addressParts.Length > 1, addressParts(1), String.Empty)

            '// format current date
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' readingDate goes to the two supply polls; timeStamp goes to the report lines and
            ' writes.
            Dim readingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//!< contact
            Dim userText As String = ResourceStrings.GetString(82439336)

            '//!< command
            Dim commandText As String = ResourceStrings.GetString(82437233)

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379703))

            ' pageCount may be raised by copyCount below for a matching device name. The raised
            ' figure is what the pages line, both polls and the events reader receive.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            ' sampleCount uses a different key from the first reader's sample query. It shares its
            ' key with the legacy reader.
            Dim sampleCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366386))

            Dim scanCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))

            ' copyCount is reported on its own line and may also be added into pageCount.
            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053))

            '//!< total images scanned
            scannedTotal = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82367862))
            ' scannedTotal accumulates four separate queries in order; for example, 10, 5, 3 and 2
            ' give 20. Under VB's default overflow checking, a running total past Integer.MaxValue
            ' raises OverflowException, which neither catch handles.
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369499))
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369449))
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369037))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379679))

            ' //status
            status = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' //photocopy counters
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then pageCount += copyCount

            ' //results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' Each line repeats the name, stored serial, timestamp and model with the separator
            ' key, then adds its own label key and value. The order is pages, samples, scans,
            ' copies, scanned total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(sampleCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(scanCount))
            ' With a matching device name, copyCount appears here alone and also inside the pages
            ' figure two lines up.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scannedTotal))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379655))

            '// get device consumables levels
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            ' The drum poll uses the same keys as the colour reader's black drum poll, not the
            ' first reader's drum keys.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)


            '// get device alerts
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            '// get device events
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, pageCount)

            ' Only the XML write and database save are guarded. An XML failure skips the save and
            ' is recorded rather than thrown.
            Try

                '// write xml file with device info 
                WriteXMLData(ipAddress, community, snmpVersion, sourceName, moduleName, model, timeStamp)

                '// Add data on database
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, moduleName, model, ipText, firmware, String.Empty, hostName.Replace(","c, "#"c), hostInfo.Replace(","c, "#"c), ipAddress, serialNumber.Replace(","c, "#"c), userText, commandText)

            Catch ex As Exception

                ' Same four-line failure record: framing key, two lines stamped with fresh
                ' DateTime.Now values, one ending with ex.Message, then the framing key.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs after the full record is added; the exception is then
                ' dropped.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358716), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub
#End Region

#Region "HP18"
    ''' <summary>
    ''' Follows the same sequence and keys as the page-counter reader above. Only the module key
    ''' differs, and it tags the trace entries, polls and writes. The flag parameter is not read in
    ''' this body.
    ''' </summary>
    Private Sub ReadLegacyPrinterCounters(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        ' Only SnmpException is caught at this level; other exception types propagate to the
        ' caller.
        Try

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379739))

            '// reset device identifier
            DeviceHomolog = ResourceStrings.GetString(82437252)

            '//initiate variables
            _reportLines.Clear()
            ' After this clear the shared lists hold only this reading's lines.
            _detailLines.Clear()

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379712))

            ' These locals are declared up front and each is assigned before it is read.
            Dim model As String
            Dim pageCount As Integer
            Dim timeStamp As String
            Dim scannedTotal As Integer
            Dim status As String

            '// set message source
            Dim sourceName As String = ResourceStrings.GetString(82364652)
            ' moduleName equals the key used for every TraceLog call in this method.
            Dim moduleName As String = ResourceStrings.GetString(82358680)


            '//!< device model
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            '//!< serial number
            Dim serialNumber As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            '//!< firmware version
            Dim firmware As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            '//!< host name
            Dim hostName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hostInfo As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '//!< ip
            Dim addressParts() As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Index 1 of the reply split on ";" and ",". A single field gives an empty ipText.
            Dim ipText As String = If(addressParts.Length > 1, addressParts(1), String.Empty)

            '// format current date
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' readingDate goes to the supply polls, while timeStamp is used for the report lines
            ' and writes.
            Dim readingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//!< contact
            Dim userText As String = ResourceStrings.GetString(82439336)

            '//!< command
            Dim commandText As String = ResourceStrings.GetString(82437233)

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379703))

            ' pageCount may be raised by copyCount for a matching device name before it is
            ' reported, polled or passed to the events reader.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365557))

            Dim sampleCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366386))

            Dim scanCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82365965))

            ' copyCount is both reported alone and, for a matching device name, added into
            ' pageCount.
            Dim copyCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82366053))

            '//!< total images scanned
            scannedTotal = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82367862))
            ' scannedTotal sums four queries in order; for example, 7, 0, 4 and 1 give 12. Under
            ' default overflow checking, a sum past Integer.MaxValue throws OverflowException,
            ' which the SnmpException catch does not handle.
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369499))
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369449))
            scannedTotal = scannedTotal + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82369037))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379679))

            ' //status
            status = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' //photocopy counters
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then pageCount += copyCount

            ' //results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' Same fixed line order as the page-counter reader: pages, samples, scans, copies,
            ' scanned total, each with the shared prefix and its own label key.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(sampleCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(scanCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(copyCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scannedTotal))

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379655))

            '// get device consumables levels
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)
            ' The drum poll uses the same three keys as the page-counter reader's drum poll, with
            ' pageCount as both page figures.
            PollPrinterStatus(ipAddress, community, snmpVersion, readingDate, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, moduleName, sourceName, _deviceSerial, model)

            '// get device alerts
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            '// get device events
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, pageCount)


            ' Guards only the XML write and the database save; an XML failure skips the save.
            Try

                '// write xml file with device info 
                WriteXMLData(ipAddress, community, snmpVersion, sourceName, moduleName, model, timeStamp)

                '// Add data on database
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, moduleName, model, ipText, firmware, String.Empty, hostName.Replace(","c, "#"c), hostInfo.Replace(","c, "#"c), ipAddress, serialNumber.Replace(","c, "#"c), userText, commandText)

            Catch ex As Exception

                ' Four-line failure record, stamped with fresh DateTime.Now values and ending with
                ' the framing key.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' After the flush the exception is dropped and the method returns normally.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            '// debug
            _logger.TraceLog(ResourceStrings.GetString(82358680), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub
#End Region

End Class
