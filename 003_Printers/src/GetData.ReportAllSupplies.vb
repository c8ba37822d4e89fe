' Polls one printer over SNMP and turns the readings into report lines, supply status records,
' alerts, events and a saved inventory entry. Four variants of the same routine differ only in
' which counters they read and which supply entries they poll. Each variant clears the class's
' shared _reportLines and _detailLines, queries identity and network fields, and reads the page
' counters. It then appends one line per counter and calls PollPrinterStatus once per supply entry
' before fetching alerts and events. Only after those steps do WriteXMLData and
' SaveInventoryReport run, inside an inner handler that sends any failure to _errorLog and
' GravaLogError. An SnmpException raised outside that inner block ends the routine with one trace
' message.
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.Text.RegularExpressions

Partial Public Class GetData

    ''' <summary>
    ''' Mono-style variant. It reads black, color-mode and monochrome-mode counters plus a two-key
    ''' sum, writes four report lines and polls five supply entries. In every PollPrinterStatus
    ''' call, both counter arguments receive Counter_Commercial_Black.
    ''' </summary>
    Private Sub ReportAllSupplies(ByVal sIP As String, ByVal sCommunity As String, ByVal sSnmpVer As String, ByVal dummy As Boolean)
        ' Only SnmpException is caught at this level. An exception of any other type raised before
        ' the inner Try leaves the method and reaches the caller. In that case, whatever was
        ' already added to _reportLines stays there.
        Try
            ' The first TraceLog argument uses the same resource key that sMarcaModelo is built
            ' from below. As a result, every trace entry from this method carries the same label
            ' as the saved records.
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is a class member that all four variants set to the same resource
            ' value before any SNMP query. It is therefore already set even when a later query
            ' fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' _reportLines and _detailLines belong to the class, not to this call. Clearing both
            ' first keeps lines from a previous device out of this reading. The next variant call
            ' clears them again, so they must be consumed between calls.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379712))
            Dim ativoMonitorado As String
            Dim Counter_Commercial_Black As Integer
            ' sMarcaEquipamento uses one resource key shared by all four variants, while
            ' sMarcaModelo uses a per-variant key. Both travel unchanged into every
            ' PollPrinterStatus call, WriteXMLData and SaveInventoryReport.
            Dim sMarcaEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sMarcaModelo As String = ResourceStrings.GetString(82361181)
            ' ativoMonitorado is read first because it is embedded in every report line and passed
            ' to each PollPrinterStatus call, the events query and both save calls. In this
            ' variant it is used exactly as returned.
            ativoMonitorado = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82390088))
            Dim Measure_DateTime, Measure_Date, sStatus As String
            ' The model, serial and network fields are queried here but only consumed at the end
            ' by SaveInventoryReport. Because of that, an SnmpException on any of them skips the
            ' whole reading, not just the inventory record.
            Dim sModelo As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82439233))
            Dim sSerialNumberEquipamento As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442456))
            ' One resource substring is removed from the SNMP text before HexToString converts
            ' what remains. The subnet value on the next line gets the same cleanup.
            Dim ProtocoloTCPIP As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim stNetIPAddress_Subnet As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Split keeps empty entries, so "A;;B" becomes {"A", "", "B"} and the asset tag below
            ' ends up empty rather than "B".
            Dim fxsAtivoMonitorado() As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Commas and semicolons both act as separators, and the asset tag is the second field,
            ' so "A,B;C" gives "B". Text with no separator gives a one-element array and an
            ' empty asset tag.
            Dim sAssetTagEquipamento As String = If(fxsAtivoMonitorado.Length > 1, fxsAtivoMonitorado(1), String.Empty)
            ' Taken once and reused, so every report line, WriteXMLData and SaveInventoryReport
            ' carry the same timestamp for this reading. Measure_Date comes from a second Date.Now
            ' call with its own format and goes only to PollPrinterStatus.
            Measure_DateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Measure_Date = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' The DNS server and host name are fixed resource values, not SNMP reads, so every
            ' device reported by this variant gets the same two values.
            Dim stNetIPAddress_DnsServer As String = ResourceStrings.GetString(82439336)
            Dim stNetHostName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379703))
            ' The counters are read through QueryValueInt, so non-numeric or out-of-range text
            ' gives 0. Fractional text is rounded to the nearest even integer.
            Counter_Commercial_Black = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365557))
            Dim Counter_Commercial_ColorMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82363674))
            Dim Counter_Commercial_MonochromeMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365965))
            ' soma adds two separately queried counters, for example 1500 + 300 = 1800. The
            ' addition is on Integer values. With Visual Basic's default overflow checking, a
            ' total above 2,147,483,647 throws OverflowException, which the outer SnmpException
            ' handler does not catch.
            Dim soma As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365696)) + QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379679))
            sStatus = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442432))

            ' Every report line has the same shape. _deviceName, _deviceSerial and
            ' Measure_DateTime are joined by one shared separator key, followed by
            ' ativoMonitorado, then a per-counter label key and the counter value. For example, a
            ' black count of 1234 ends the first line with "1234". Adding a counter needs only one
            ' more Add with its own label key.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82436922) & Counter_Commercial_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437526) & Counter_Commercial_ColorMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437538) & Counter_Commercial_MonochromeMode)
            ' All three mono-style variants use the same label key for the sum line, so consumers
            ' find soma under one label whichever of those variants produced it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437485) & soma)
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379655))

            ' PollPrinterStatus is called once per supply entry. Each call gets three resource
            ' keys for that entry, a supply kind and a color taken from _dh members, and the
            ' shared identity values. Measure_Date, not Measure_DateTime, is the date passed here.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' Entries without a color pass _dh.Color_Na. The calls run one after another, so an
            ' SnmpException in one skips the remaining entries, the alerts, the events and both
            ' saves.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' CStr converts this member to String before it is passed, whereas the other supply
            ' kinds are passed as they are.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), CStr(_dh.Xerox_Bias_Transfer_Roll), _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Maintenance_Kit, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)

            ' Alertas comes from the class's own GetDeviceAlerts, which gets only the connection
            ' arguments. Eventos comes from _deviceEvents, which also receives ativoMonitorado,
            ' the device name, the serial and the black counter. Both are assigned before the save
            ' block runs, so a save failure leaves them set.
            Alertas = GetDeviceAlerts(sIP, sCommunity, sSnmpVer)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sSnmpVer, ativoMonitorado, _deviceName, _deviceSerial, Counter_Commercial_Black)

            Try
                ' This runs after report lines, alerts and events are set, so a failure here
                ' leaves them in place. If WriteXMLData throws, SaveInventoryReport is skipped
                ' for this reading. The handler catches every exception type, including
                ' SnmpException, so save failures go to the error log, not the trace log.
                WriteXMLData(sIP, sCommunity, sSnmpVer, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, Measure_DateTime)
                ' Commas in the protocol, subnet and model text are turned into "#" (Chr(44) to
                ' Chr(35)), so "A,B" is saved as "A#B". The ninth argument is passed as
                ' String.Empty in every variant.
                SaveInventoryReport(_deviceName, _deviceSerial, Measure_DateTime, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, sAssetTagEquipamento, sSerialNumberEquipamento, String.Empty, ProtocoloTCPIP.Replace(Chr(44), Chr(35)), stNetIPAddress_Subnet.Replace(Chr(44), Chr(35)), sIP, sModelo.Replace(Chr(44), Chr(35)), stNetIPAddress_DnsServer, stNetHostName)
            Catch ex As Exception
                ' The error block is framed by the same resource line before and after its two
                ' middle entries. Those two entries read Date.Now when they are logged, not
                ' Measure_DateTime, so they show when the failure was recorded rather than when
                ' the reading started.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only after all four entries are in _errorLog, so it sees the
                ' complete block.
                GravaLogError()
            End Try
        Catch e As SnmpException
            ' The message is the fixed key followed by e.Message, written to the trace log only.
            ' Nothing is added to _errorLog, and any report lines already added stay in
            ' _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82361181), ResourceStrings.GetString(82379631) & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Color variant. It reads six counters and a two-key sum, merges copy counts into the
    ''' commercial totals for one device name, writes seven report lines and polls thirteen supply
    ''' entries. Unlike the other variants, it strips ativoMonitorado with a regular expression. It
    ''' also passes Counter_Commercial_ColorMode, not the black count, as the second counter
    ''' argument to PollPrinterStatus.
    ''' </summary>
    Private Sub ReportTonerLevels(ByVal sIP As String, ByVal sCommunity As String, ByVal sSnmpVer As String, ByVal dummy As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Same reset as in the other variants, for the same reason: both shared lists start
            ' empty for this reading.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379712))
            Dim ativoMonitorado As String
            Dim Counter_Commercial_ColorMode, Counter_Commercial_Black As Integer
            Dim sMarcaEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sMarcaModelo As String = ResourceStrings.GetString(82361144)
            ' Read as raw text here; the regular-expression cleanup further down changes it before
            ' any use.
            ativoMonitorado = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82390088))
            Dim Measure_Date, Measure_DateTime, sStatus As String
            Dim Counter_Commercial_MonochromeMode, Counter_Copy_MonochromeMode, Counter_Copy_ColorMode, Counter_Other As Integer
            Dim sModelo As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82439233))
            Dim sSerialNumberEquipamento As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442456))
            Dim ProtocoloTCPIP As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim stNetIPAddress_Subnet As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The asset tag is split from a separate query, so the regular-expression cleanup
            ' applied to ativoMonitorado does not touch it.
            Dim fxsAtivoMonitorado() As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Same split rule as ReportAllSupplies: without a comma or semicolon the asset tag
            ' is empty.
            Dim sAssetTagEquipamento As String = If(fxsAtivoMonitorado.Length > 1, fxsAtivoMonitorado(1), String.Empty)
            Measure_DateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Measure_Date = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' This variant takes the DNS server value from a different resource key than the other
            ' three. Like them, it is a fixed value and not an SNMP read.
            Dim stNetIPAddress_DnsServer As String = ResourceStrings.GetString(82443000)
            Dim stNetHostName As String = ResourceStrings.GetString(82437233)
            ' Every match of the resource pattern is removed, using default Regex options. This
            ' runs after the read but before any report line, poll, event or save uses the value,
            ' so all of them see the stripped text. Moving it lower would put the raw text into
            ' the earlier consumers.
            ativoMonitorado = Regex.Replace(ativoMonitorado, ResourceStrings.GetString(82406660), String.Empty)
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379703))
            ' Same rules as in ReportAllSupplies: non-numeric or out-of-range text gives 0.
            Counter_Commercial_Black = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365557))
            ' Each counter is traced right after it is read, before the copy merge below. The
            ' trace therefore shows the raw device values even when the report lines show merged
            ' ones.
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82396216) & Counter_Commercial_Black)
            Counter_Commercial_MonochromeMode = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365784))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82366847) & Counter_Commercial_MonochromeMode)
            Counter_Commercial_ColorMode = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365748))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82366826) & Counter_Commercial_ColorMode)
            ' Copy counters are read separately so they can get their own report lines and, for
            ' one device name, be added into the commercial totals.
            Counter_Copy_MonochromeMode = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366053))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82366808) & Counter_Copy_MonochromeMode)
            Counter_Copy_ColorMode = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366001))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82366792) & Counter_Copy_ColorMode)
            Counter_Other = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366089))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82366779) & Counter_Other)
            ' soma here is built from a different pair of keys than in the three mono-style
            ' variants, and its line uses the same sum label key as theirs.
            Dim soma As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82369499)) + QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82369449))
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379679))
            sStatus = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442432))

            ' ToUpper folds only _deviceName. The comparison value is used as stored, so it must
            ' already be uppercase for the merge ever to run. For a matching device with a
            ' monochrome count of 1000 and a copy monochrome count of 200, the monochrome line
            ' shows 1200.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617)) Then
                Counter_Commercial_MonochromeMode = Counter_Commercial_MonochromeMode + Counter_Copy_MonochromeMode
                ' This merged color total is also what every PollPrinterStatus call below receives
                ' as its second counter.
                Counter_Commercial_ColorMode = Counter_Commercial_ColorMode + Counter_Copy_ColorMode
            End If

            ' The black line uses the same label key as the other variants. The monochrome and
            ' color lines that follow use label keys of their own.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82436922) & Counter_Commercial_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82443894) & Counter_Commercial_MonochromeMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82443870) & Counter_Commercial_ColorMode)
            ' Copy counters still get their own lines after the merge. For a matching device, the
            ' copy pages are counted in both the commercial line and the copy line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82380222) & Counter_Copy_MonochromeMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82380196) & Counter_Copy_ColorMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82380239) & Counter_Other)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437485) & soma)
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379655))

            ' Toner is polled in black, yellow, magenta and cyan order. Waste toner, four drum
            ' entries and the fuser follow, then two further black toner entries and one
            ' CStr-converted member.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' Waste toner, like the fuser entry below, has no color and passes _dh.Color_Na.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' The K1 and K2 entries pass the same Toner kind as the first black entry. They differ
            ' only in their three resource keys and their color member.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Toner, _dh.Color_Black_K1, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Toner, _dh.Color_Black_K2, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' As with the bias transfer roll in ReportAllSupplies, CStr converts this member to
            ' String before it is passed.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_ColorMode, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), CStr(_dh.Xerox_Charge_Corotron), _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)

            Alertas = GetDeviceAlerts(sIP, sCommunity, sSnmpVer)
            ' _deviceEvents receives the regex-stripped ativoMonitorado, matching the value
            ' already written into the report lines.
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sSnmpVer, ativoMonitorado, _deviceName, _deviceSerial, Counter_Commercial_Black)

            Try
                WriteXMLData(sIP, sCommunity, sSnmpVer, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, Measure_DateTime)
                ' Protocol, subnet and model get the same comma-to-"#" replacement as in
                ' ReportAllSupplies. The asset tag comes from the separately split field, not from
                ' the stripped ativoMonitorado.
                SaveInventoryReport(_deviceName, _deviceSerial, Measure_DateTime, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, sAssetTagEquipamento, sSerialNumberEquipamento, String.Empty, ProtocoloTCPIP.Replace(Chr(44), Chr(35)), stNetIPAddress_Subnet.Replace(Chr(44), Chr(35)), sIP, sModelo.Replace(Chr(44), Chr(35)), stNetIPAddress_DnsServer, stNetHostName)
            Catch ex As Exception
                ' Same error block as in ReportAllSupplies, with timestamps taken when the failure
                ' is logged.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch e As SnmpException
            ' Only SnmpException lands here; other exception types raised before the inner Try
            ' reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82361144), ResourceStrings.GetString(82379631) & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mono-style variant laid out like ReportAllSupplies. It adds a Counter_Other line before the
    ''' sum and polls three supply entries: toner, drum and fuser. Both counter arguments of each
    ''' PollPrinterStatus call receive Counter_Commercial_Black.
    ''' </summary>
    Private Sub ReportSupplyCounters(ByVal sIP As String, ByVal sCommunity As String, ByVal sSnmpVer As String, ByVal dummy As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clears the shared lists so only this reading's lines remain, as in the other
            ' variants.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379712))
            Dim ativoMonitorado As String
            Dim Counter_Commercial_Black As Integer
            Dim Measure_DateTime As String
            Dim sMarcaEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sMarcaModelo As String = ResourceStrings.GetString(82361122)
            ' Used as returned, with no regular-expression cleanup, in every line, poll, event and
            ' save below.
            ativoMonitorado = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82390088))
            Dim sStatus, Measure_Date As String
            Dim sModelo As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82439233))
            Dim sSerialNumberEquipamento As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442456))
            Dim ProtocoloTCPIP As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim stNetIPAddress_Subnet As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim fxsAtivoMonitorado() As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Same split rule as ReportAllSupplies: without a comma or semicolon the asset tag
            ' is empty.
            Dim sAssetTagEquipamento As String = If(fxsAtivoMonitorado.Length > 1, fxsAtivoMonitorado(1), String.Empty)
            ' One timestamp is taken for all report lines and saves, and a second, separately
            ' formatted one is passed to PollPrinterStatus.
            Measure_DateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Measure_Date = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim stNetIPAddress_DnsServer As String = ResourceStrings.GetString(82439336)
            Dim stNetHostName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379703))
            Counter_Commercial_Black = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365557))
            Dim Counter_Commercial_ColorMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82363674))
            Dim Counter_Commercial_MonochromeMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365965))
            ' Counter_Other is written as its own report line, placed before the sum line.
            Dim Counter_Other As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366053))
            ' The same two keys as ReportAllSupplies feed the sum, with the same Integer overflow
            ' limit.
            Dim soma As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365696)) + QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379679))
            sStatus = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82436922) & Counter_Commercial_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437526) & Counter_Commercial_ColorMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437538) & Counter_Commercial_MonochromeMode)
            ' The Counter_Other line uses the same label key as in ReportTonerLevels.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82380239) & Counter_Other)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437485) & soma)
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379655))

            ' Three entries are polled here. The toner and drum entries pass _dh.Color_Black; the
            ' fuser passes _dh.Color_Na.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)

            ' Alerts and events are fetched before the save block, so they survive a save failure.
            Alertas = GetDeviceAlerts(sIP, sCommunity, sSnmpVer)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sSnmpVer, ativoMonitorado, _deviceName, _deviceSerial, Counter_Commercial_Black)

            Try
                WriteXMLData(sIP, sCommunity, sSnmpVer, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, Measure_DateTime)
                ' Commas in protocol, subnet and model are saved as "#", and the ninth argument is
                ' String.Empty, as in the other variants.
                SaveInventoryReport(_deviceName, _deviceSerial, Measure_DateTime, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, sAssetTagEquipamento, sSerialNumberEquipamento, String.Empty, ProtocoloTCPIP.Replace(Chr(44), Chr(35)), stNetIPAddress_Subnet.Replace(Chr(44), Chr(35)), sIP, sModelo.Replace(Chr(44), Chr(35)), stNetIPAddress_DnsServer, stNetHostName)
            Catch ex As Exception
                ' Same four-entry error block followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch e As SnmpException
            ' Only the trace log records an SnmpException; report lines already added are kept.
            _logger.TraceLog(ResourceStrings.GetString(82361122), ResourceStrings.GetString(82379631) & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ReportSupplyCounters, with two differences. Counter_Other is read with another
    ''' key, and a fourth PollPrinterStatus entry passes _dh.Transfer_Roller with _dh.Color_Na.
    ''' </summary>
    Private Sub ReportTransferRollerStatus(ByVal sIP As String, ByVal sCommunity As String, ByVal sSnmpVer As String, ByVal dummy As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Shared lists are emptied first so this reading does not mix with earlier ones.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379712))
            Dim ativoMonitorado As String
            Dim Counter_Commercial_Black As Integer
            Dim Measure_DateTime As String
            Dim sMarcaEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sMarcaModelo As String = ResourceStrings.GetString(82361102)
            ' Used as returned, without the regex cleanup that only ReportTonerLevels applies.
            ativoMonitorado = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82390088))
            Dim sStatus, Measure_Date As String
            Dim sModelo As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82439233))
            Dim sSerialNumberEquipamento As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442456))
            Dim ProtocoloTCPIP As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim stNetIPAddress_Subnet As String = HexToString(QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim fxsAtivoMonitorado() As String = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Same split rule as ReportAllSupplies: without a comma or semicolon the asset tag
            ' is empty.
            Dim sAssetTagEquipamento As String = If(fxsAtivoMonitorado.Length > 1, fxsAtivoMonitorado(1), String.Empty)
            Measure_DateTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Measure_Date = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim stNetIPAddress_DnsServer As String = ResourceStrings.GetString(82439336)
            Dim stNetHostName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379703))
            Counter_Commercial_Black = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365557))
            Dim Counter_Commercial_ColorMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82363674))
            Dim Counter_Commercial_MonochromeMode As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365965))
            ' This Counter_Other key matches the one ReportTonerLevels uses for its Counter_Other.
            Dim Counter_Other As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366089))
            ' The sum uses the same key pair as ReportAllSupplies and ReportSupplyCounters.
            Dim soma As Integer = QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82365696)) + QueryValueInt(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379679))
            sStatus = QueryValueText(sIP, sCommunity, sSnmpVer, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82436922) & Counter_Commercial_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437526) & Counter_Commercial_ColorMode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437538) & Counter_Commercial_MonochromeMode)
            ' The Counter_Other line is placed before the sum line, as in ReportSupplyCounters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82380239) & Counter_Other)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Measure_DateTime & ResourceStrings.GetString(82438990) & ativoMonitorado & ResourceStrings.GetString(82437485) & soma)
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379655))

            ' Both counter arguments receive Counter_Commercial_Black in all four calls of this
            ' variant.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)
            ' The transfer roller entry reuses the three resource keys that ReportAllSupplies uses
            ' for its bias transfer roll entry, but passes _dh.Transfer_Roller as its kind without
            ' CStr.
            PollPrinterStatus(sIP, sCommunity, sSnmpVer, Measure_Date, Counter_Commercial_Black, Counter_Commercial_Black, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, sMarcaModelo, sMarcaEquipamento, _deviceSerial, ativoMonitorado)

            ' Alerts and events come from the same two sources as in the other variants, and both
            ' are set before saving.
            Alertas = GetDeviceAlerts(sIP, sCommunity, sSnmpVer)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sSnmpVer, ativoMonitorado, _deviceName, _deviceSerial, Counter_Commercial_Black)

            Try
                WriteXMLData(sIP, sCommunity, sSnmpVer, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, Measure_DateTime)
                ' SaveInventoryReport runs only if WriteXMLData returned without throwing.
                SaveInventoryReport(_deviceName, _deviceSerial, Measure_DateTime, sMarcaEquipamento, sMarcaModelo, ativoMonitorado, sAssetTagEquipamento, sSerialNumberEquipamento, String.Empty, ProtocoloTCPIP.Replace(Chr(44), Chr(35)), stNetIPAddress_Subnet.Replace(Chr(44), Chr(35)), sIP, sModelo.Replace(Chr(44), Chr(35)), stNetIPAddress_DnsServer, stNetHostName)
            Catch ex As Exception
                ' The error block is identical to those in the other variants.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch e As SnmpException
            ' The trace message uses this variant's model key as its label, like every other trace
            ' call in the method.
            _logger.TraceLog(ResourceStrings.GetString(82361102), ResourceStrings.GetString(82379631) & e.Message)
        End Try
    End Sub

End Class
