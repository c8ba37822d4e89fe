' Collects one device's data over SNMP and turns it into report lines, supply status, alerts, XML
' and an inventory record. There are five variants, and they differ mainly in which counters and
' supplies they read. Each variant clears the shared _reportLines and _detailLines. It then reads
' text and integer values through QueryValueText and QueryValueInt, always passing the same toner,
' vet_IPs and vet_Counter arguments. For each counter it appends one line made of device name,
' serial, time, IP, a label and the value. It then calls PollPrinterStatus once per supply, stores
' Alertas and Eventos, and finishes with WriteXMLData followed by SaveInventoryReport.
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Declaracoes de Variaveis Globais"

#End Region

#Region "Function GetData.HPP"

    ''' <summary>
    ''' Uso - Consulta dados dos dispositivos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectStandardReport(ByVal toner As String, ByVal vet_IPs As String, ByVal vet_Counter As String, ByVal Picklist As Boolean)
        ' Collects the counters, supply levels, alerts and device record for one device, then
        ' writes XML and stores the record. Only SnmpException is caught at this level. Any other
        ' exception raised before the inner Try leaves the method.
        Try
            ' Every trace entry in this method uses the same category resource that Marca is set
            ' from a few lines below.
            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set from the same resource in all five collectors, so after any of
            ' them runs it holds the same value.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared lists are emptied before anything is read, so the lines added below
            ' belong to this device only. If the method stops partway, the lists hold only this
            ' device's partial lines and never lines from the previous one.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379712))
            Dim IP As String
            Dim Counter As Integer
            Dim Time As String
            ' IDImpressora comes from the same resource in every collector. Marca comes from a
            ' different resource in each method, and that resource matches the method's trace
            ' category.
            Dim IDImpressora As String = ResourceStrings.GetString(82364652)
            Dim Marca As String = ResourceStrings.GetString(82359232)
            ' IP is the value the device returns, not one of the parameters. It appears in every
            ' report line and is passed to PollPrinterStatus, the event lookup, WriteXMLData and
            ' SaveInventoryReport.
            IP = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82390088))
            Dim Estado As String
            Dim dateNow As String
            Dim TotalPickup As Integer

            ' MachineName and TamanhoCerial are kept exactly as returned. Unlike the two fields
            ' below, they are not passed through HexToString.
            Dim MachineName As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439233))
            Dim TamanhoCerial As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442456))

            ' Every occurrence of one resource substring is removed from the raw reply before
            ' HexToString decodes it. Disponibilidade on the next line is decoded the same way.
            ' Commas in both are replaced with '#' only when the values are passed to
            ' SaveInventoryReport.
            Dim Localizacao As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Disponibilidade As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Commas are turned into semicolons first, so a split on ';' treats both characters as
            ' the same separator.
            Dim vetProductInfo As String() = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' A reply with no comma or semicolon gives a one-element array, and PrinterModel is
            ' then empty. Because the split removes commas, PrinterModel never contains one.
            Dim PrinterModel As String = If(vetProductInfo.Length > 1, vetProductInfo(1), String.Empty)

            ' Time and dateNow come from two separate Date.Now reads with different formats. Time
            ' stamps the report lines, the XML and the inventory record. dateNow is used only by
            ' PollPrinterStatus.
            Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateNow = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both labels go only to SaveInventoryReport. CollectColorReport uses a different
            ' LangTotalPages resource, and it shares its LangStatus resource with the mono and
            ' basic variants.
            Dim LangTotalPages As String = ResourceStrings.GetString(82439336)
            Dim LangStatus As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379703))
            ' Counter is the main page count. It is written on the first report line and passed to
            ' PollPrinterStatus and to the event lookup.
            Counter = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365557))

            Dim TotalBlack As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82363924))
            Dim TotalColor As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365965))
            TotalPickup = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366053))
            ' Duplex is the sum of two integer readings. For example, 300 and 45 give a
            ' TotalDuplex of 345.
            Dim TotalDuplex As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82370463)) + QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82370410))

            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379679))
            Estado = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442432))

            ' When the upper-cased device name equals one resource string, the pickup count is
            ' added into Counter: Counter 1000 with TotalPickup 50 becomes 1050. The first report
            ' line, PollPrinterStatus and the event lookup all see this adjusted value, while the
            ' pickup line still shows 50. If _deviceName is Nothing, ToUpper raises a
            ' NullReferenceException, which the SnmpException handler does not catch.
            If (_deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))) Then
                Counter = Counter + TotalPickup
            End If

            ' Each line joins device name, serial, Time and IP with one separator resource, then
            ' adds a label resource and the value. The & operator turns the Integer into text. The
            ' lines are added in a fixed order: total, black, color, pickup, duplex.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82436922) & Counter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437526) & TotalBlack)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437538) & TotalColor)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82380239) & TotalPickup)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437485) & TotalDuplex)

            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379655))
            ' There is one call per supply, each with its own three resource keys, a supply kind
            ' from _dh and a color. Counter fills both count positions here, whereas
            ' CollectColorReport passes TotalBlack in the second.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, Marca, IDImpressora, Me._deviceSerial, IP)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from the method of
            ' the same name on _deviceEvents, which also receives IP, name, serial and Counter
            ' after any pickup adjustment.
            Me.Alertas = GetDeviceAlerts(toner, vet_IPs, vet_Counter)

            Me.Eventos = _deviceEvents.GetDeviceAlerts(toner, vet_IPs, vet_Counter, IP, Me._deviceName, Me._deviceSerial, Counter)

            ' A failure in WriteXMLData skips SaveInventoryReport. Both failures are recorded in
            ' _errorLog and written through GravaLogError instead of leaving the method.
            Try
                ' WriteXMLData receives the raw query arguments together with the IP, Marca,
                ' IDImpressora and Time worked out above.
                Me.WriteXMLData(toner, vet_IPs, vet_Counter, IDImpressora, Marca, IP, Time)

                ' Location, Disponibilidade and MachineName are stored with their commas replaced
                ' by '#'. PrinterModel contains no commas after the split, and TamanhoCerial is
                ' passed as read. All five collectors pass String.Empty as the ninth argument.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Time, IDImpressora, Marca, IP, PrinterModel, TamanhoCerial, String.Empty, Localizacao.Replace(","c, "#"c), Disponibilidade.Replace(","c, "#"c), toner, MachineName.Replace(","c, "#"c), LangTotalPages, LangStatus)

            Catch ex As Exception
                ' The handler adds four entries: a framing line, a timestamped line, a timestamped
                ' line with the exception message, and the framing line again. GravaLogError then
                ' writes them. The timestamps come from a new Date.Now, not from Time.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This handler is reached only by an SnmpException raised before the inner Try,
            ' because the inner handler takes every exception from WriteXMLData and
            ' SaveInventoryReport. In that case no XML or inventory record is written, and
            ' _reportLines keeps whatever lines were already added.
            _logger.TraceLog(ResourceStrings.GetString(82359232), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uso - Consulta dados dos dispositivos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectReportWithTransferRoller(ByVal toner As String, ByVal vet_IPs As String, ByVal vet_Counter As String, ByVal Picklist As Boolean)
        ' Follows CollectStandardReport, but Counter is never adjusted by device name. Black and
        ' duplex have fallback keys, pickup is read from a different key, and a fourth supply is
        ' polled.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359212), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359212), ResourceStrings.GetString(82379712))
            Dim IP As String
            Dim Counter As Integer
            Dim Time As String
            Dim IDImpressora As String = ResourceStrings.GetString(82364652)
            ' As in the other collectors, Marca comes from the resource this method uses as its
            ' trace category.
            Dim Marca As String = ResourceStrings.GetString(82359212)
            IP = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82390088))
            Dim Estado As String
            Dim dateNow As String
            Dim TotalBlack As Integer
            Dim TotalDuplex As Integer
            Dim TotalColor As Integer
            Dim TotalPickup As Integer

            Dim MachineName As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439233))
            Dim TamanhoCerial As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442456))

            Dim Localizacao As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Disponibilidade As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Same split rule as in CollectStandardReport; without a separator PrinterModel is empty.
            Dim vetProductInfo As String() = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim PrinterModel As String = If(vetProductInfo.Length > 1, vetProductInfo(1), String.Empty)

            Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateNow = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim LangTotalPages As String = ResourceStrings.GetString(82439336)
            Dim LangStatus As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359212), ResourceStrings.GetString(82379703))
            ' The totals are set to zero and then immediately assigned from their queries, so each
            ' value comes from the device reads that follow.
            Counter = 0
            TotalColor = 0
            TotalPickup = 0
            TotalBlack = 0
            TotalDuplex = 0

            Counter = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365557))

            TotalColor = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365965))

            ' Pickup is read from the key that CollectColorReport uses for its first pickup line,
            ' not the key CollectStandardReport uses.
            TotalPickup = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366089))

            TotalBlack = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82363924))

            ' A black count of zero triggers one retry on another key. For example, 0 on the first
            ' read and 2400 on the second gives 2400. A device whose true count is zero is queried
            ' twice and still reports 0.
            If (TotalBlack.Equals(0)) Then
                TotalBlack = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82363674))
            End If

            TotalDuplex = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82370463)) + QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82370410))
            ' If the two duplex readings add up to zero, a second pair of keys is summed instead:
            ' 0 + 0 is replaced by, say, 120 + 30 = 150. Only the sum is tested, so a first pair
            ' such as 80 + 0 is kept.
            If (TotalDuplex.Equals(0)) Then
                TotalDuplex = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365696)) + QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366175))
            End If

            _logger.TraceLog(ResourceStrings.GetString(82359212), ResourceStrings.GetString(82379679))
            Estado = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442432))

            ' These are the same five lines and labels as in CollectStandardReport, but Counter
            ' here is the plain reading with no pickup added.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82436922) & Counter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437526) & TotalBlack)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437538) & TotalColor)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82380239) & TotalPickup)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437485) & TotalDuplex)

            _logger.TraceLog(ResourceStrings.GetString(82359212), ResourceStrings.GetString(82379655))
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, Marca, IDImpressora, Me._deviceSerial, IP)
            ' The fourth call polls the transfer roller with no color. It uses the same three
            ' resource keys that CollectColorReport uses for cyan toner.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Transfer_Roller, _dh.Color_Na, Marca, IDImpressora, Me._deviceSerial, IP)
            Me.Alertas = GetDeviceAlerts(toner, vet_IPs, vet_Counter)

            ' The event lookup receives the unadjusted Counter read above.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(toner, vet_IPs, vet_Counter, IP, Me._deviceName, Me._deviceSerial, Counter)

            Try
                ' Failures here are logged to _errorLog the same way as in CollectStandardReport,
                ' and a failure in WriteXMLData skips SaveInventoryReport.
                Me.WriteXMLData(toner, vet_IPs, vet_Counter, IDImpressora, Marca, IP, Time)

                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Time, IDImpressora, Marca, IP, PrinterModel, TamanhoCerial, String.Empty, Localizacao.Replace(","c, "#"c), Disponibilidade.Replace(","c, "#"c), toner, MachineName.Replace(","c, "#"c), LangTotalPages, LangStatus)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82362350), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uso - Consulta dados dos dispositivos COLOR
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectColorReport(ByVal toner As String, ByVal vet_IPs As String, ByVal vet_Counter As String, ByVal Picklist As Boolean)
        ' Reads separate black and color totals, four pickup counters and a duplex sum. It then
        ' polls toner and drum for each of black, yellow, magenta and cyan.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379712))
            Dim IP As String
            Dim IDImpressora As String = ResourceStrings.GetString(82364652)
            ' Marca matches this method's own trace category resource.
            Dim Marca As String = ResourceStrings.GetString(82359177)
            IP = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82390088))
            Dim Time As String
            Dim Counter As Integer
            Dim TotalBlack As Integer
            Dim dateNow As String
            Dim Estado As String

            Dim MachineName As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439233))
            Dim TamanhoCerial As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442456))

            Dim Localizacao As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Disponibilidade As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Same split rule as in CollectStandardReport; without a separator PrinterModel is empty.
            Dim vetProductInfo As String() = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim PrinterModel As String = If(vetProductInfo.Length > 1, vetProductInfo(1), String.Empty)

            Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateNow = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both labels differ from the standard variant. LangTotalPages uses a resource found
            ' only here, and LangStatus uses the one the mono and basic variants use.
            Dim LangTotalPages As String = ResourceStrings.GetString(82443000)
            Dim LangStatus As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379703))

            Counter = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365557))

            ' TotalColor and TotalBlack are read from keys that appear only in this method, not
            ' from the ones the other collectors use.
            Dim TotalColor As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365784))
            TotalBlack = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365748))
            ' The four pickup counters are kept separate. The first reuses the pickup key of
            ' CollectReportWithTransferRoller, and the third reuses that of CollectStandardReport.
            Dim TotalPickup As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366089))
            Dim TotalPickup2 As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366001))
            Dim TotalPickup3 As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366053))
            Dim TotalPickup4 As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439498))
            ' Duplex is summed from a pair of keys that no other collector here reads.
            Dim TotalDuplex As Integer = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82369037)) + QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379679))
            Estado = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442432))

            ' Eight lines are written: total, black, color, four pickups and duplex. Black and
            ' color have their own label resources. The total, first pickup and duplex labels are
            ' shared with the other methods.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82436922) & Counter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82443870) & TotalBlack)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82443894) & TotalColor)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82380239) & TotalPickup)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82380196) & TotalPickup2)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82380222) & TotalPickup3)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82381431) & TotalPickup4)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82437485) & TotalDuplex)

            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379655))
            ' TotalBlack, not Counter, is passed as the second count in all eight calls. The toner
            ' calls go black, yellow, magenta, cyan, and the drum calls follow in the same color
            ' order.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, Marca, IDImpressora, Me._deviceSerial, IP)

            ' The drum calls use their own resource keys. CollectBasicReport3 reuses the black
            ' drum's keys for its only drum call.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, Marca, IDImpressora, Me._deviceSerial, IP)
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, TotalBlack, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, Marca, IDImpressora, Me._deviceSerial, IP)
            Me.Alertas = GetDeviceAlerts(toner, vet_IPs, vet_Counter)

            ' The event lookup receives Counter, not TotalBlack.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(toner, vet_IPs, vet_Counter, IP, Me._deviceName, Me._deviceSerial, Counter)

            Try
                Me.WriteXMLData(toner, vet_IPs, vet_Counter, IDImpressora, Marca, IP, Time)

                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Time, IDImpressora, Marca, IP, PrinterModel, TamanhoCerial, String.Empty, Localizacao.Replace(","c, "#"c), Disponibilidade.Replace(","c, "#"c), toner, MachineName.Replace(","c, "#"c), LangTotalPages, LangStatus)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82359177), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uso - Consulta dados dos dispositivos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectMonoReport(ByVal toner As String, ByVal vet_IPs As String, ByVal vet_Counter As String, ByVal Picklist As Boolean)
        ' Reads only the total counter, writes a single report line, and polls two black supplies:
        ' toner and drum.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379712))
            Dim IP As String
            Dim Counter As Integer
            Dim Estado As String
            Dim IDImpressora As String = ResourceStrings.GetString(82364652)
            Dim Marca As String = ResourceStrings.GetString(82359157)
            IP = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82390088))
            Dim Time As String
            Dim dateNow As String

            Dim MachineName As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439233))
            Dim TamanhoCerial As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442456))

            Dim Localizacao As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Disponibilidade As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Same split rule as in CollectStandardReport; without a separator PrinterModel is empty.
            Dim vetProductInfo As String() = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim PrinterModel As String = If(vetProductInfo.Length > 1, vetProductInfo(1), String.Empty)

            Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateNow = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim LangTotalPages As String = ResourceStrings.GetString(82439336)
            Dim LangStatus As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379703))
            ' Counter is the only counter read, so only one report line is produced.
            Counter = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379679))
            Estado = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442432))

            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82436922) & Counter)

            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379655))
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            ' The drum uses the same keys as CollectStandardReport's drum call, unlike
            ' CollectBasicReport3.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)

            Me.Alertas = GetDeviceAlerts(toner, vet_IPs, vet_Counter)

            ' Counter is passed to the event lookup exactly as read.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(toner, vet_IPs, vet_Counter, IP, Me._deviceName, Me._deviceSerial, Counter)
            Try
                Me.WriteXMLData(toner, vet_IPs, vet_Counter, IDImpressora, Marca, IP, Time)

                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Time, IDImpressora, Marca, IP, PrinterModel, TamanhoCerial, String.Empty, Localizacao.Replace(","c, "#"c), Disponibilidade.Replace(","c, "#"c), toner, MachineName.Replace(","c, "#"c), LangTotalPages, LangStatus)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82359157), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uso - Consulta dados dos dispositivos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectBasicReport3(ByVal toner As String, ByVal vet_IPs As String, ByVal vet_Counter As String, ByVal Picklist As Boolean)
        ' Uses the same reads and single report line as CollectMonoReport. The drum, however, is
        ' polled through the keys that CollectColorReport uses for the black drum.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379712))
            Dim IP As String
            Dim Counter As Integer
            Dim Estado As String
            Dim IDImpressora As String = ResourceStrings.GetString(82364652)
            Dim Marca As String = ResourceStrings.GetString(82359132)
            IP = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82390088))
            Dim Time As String
            Dim dateNow As String

            Dim MachineName As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82439233))
            Dim TamanhoCerial As String = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442456))

            Dim Localizacao As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Disponibilidade As String = HexToString(QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Same split rule as in CollectStandardReport; without a separator PrinterModel is empty.
            Dim vetProductInfo As String() = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim PrinterModel As String = If(vetProductInfo.Length > 1, vetProductInfo(1), String.Empty)

            Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateNow = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim LangTotalPages As String = ResourceStrings.GetString(82439336)
            Dim LangStatus As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379703))
            ' As in the mono variant, only the total counter is read.
            Counter = QueryValueInt(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379679))
            Estado = QueryValueText(toner, vet_IPs, vet_Counter, ResourceStrings.GetString(82442432))

            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & Time & ResourceStrings.GetString(82438990) & IP & ResourceStrings.GetString(82436922) & Counter)

            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379655))
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)
            ' These are the same three keys as the black drum call in CollectColorReport.
            PollPrinterStatus(toner, vet_IPs, vet_Counter, dateNow, Counter, Counter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Marca, IDImpressora, Me._deviceSerial, IP)

            Me.Alertas = GetDeviceAlerts(toner, vet_IPs, vet_Counter)

            Me.Eventos = _deviceEvents.GetDeviceAlerts(toner, vet_IPs, vet_Counter, IP, Me._deviceName, Me._deviceSerial, Counter)

            ' There is no inner Try here. A failure in WriteXMLData skips SaveInventoryReport and
            ' is not written to _errorLog, and it leaves the method unless it is an SnmpException.
            Me.WriteXMLData(toner, vet_IPs, vet_Counter, IDImpressora, Marca, IP, Time)

            ' Runs only if WriteXMLData returns normally.
            SaveInventoryReport(Me._deviceName, Me._deviceSerial, Time, IDImpressora, Marca, IP, PrinterModel, TamanhoCerial, String.Empty, Localizacao.Replace(","c, "#"c), Disponibilidade.Replace(","c, "#"c), toner, MachineName.Replace(","c, "#"c), LangTotalPages, LangStatus)

        Catch ex As SnmpSharpNet.SnmpException
            ' Because there is no inner handler, an SnmpException thrown by WriteXMLData or
            ' SaveInventoryReport also ends up here and is only traced.
            _logger.TraceLog(ResourceStrings.GetString(82359132), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

#End Region

End Class
