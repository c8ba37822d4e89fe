' Polls a printer over SNMP and turns the replies into report lines, supply readings, alerts and a
' stored device record, using two color routines and one monochrome routine that follow the same
' path. Each routine first sets DeviceHomolog and clears the shared _reportLines and alertasLines.
' It then reads identity text and page counters through QueryValueText and QueryValueInt, appends
' one _reportLines entry per counter, calls PollPrinterStatus once per supply with the page totals
' and nTime, and fills Alertas and Eventos. Only after that does it call WriteXMLData and then
' SaveInventoryReport with the gathered serial, date, network field, model and decoded text. Every
' SNMP read sits inside a Try whose handler accepts only SnmpException and just traces it, so a
' failed read stops the routine at that point and skips everything after it. The routines differ
' in trace category, stored device type, serial key, the counters they read and the supplies they
' poll.
#Region " Imports "

Imports SnmpSharpNet

#End Region

Partial Public Class GetData

#Region " Declarations "

  ''' <summary>
  ''' Instance list shared by every routine in this class part. Each routine clears it at the start,
  ''' together with _reportLines, so one GetData object reused across devices begins each poll with
  ''' both lists empty.
  ''' </summary>
  Private alertasLines As New ArrayList

#End Region

#Region " Device Info "

  ''' <summary>
  ''' Polls one color device for identity, page counters, ten supply levels and alerts, then writes
  ''' the XML and the device record. Report lines go to _reportLines, and alerts go to Alertas and
  ''' Eventos.
  ''' </summary>
  Private Sub KyoceraInfo(ByVal SnmpEntity As String, ByVal SnmpCommunity As String, ByVal SnmpVersion As String, ByVal addHomoLogWithoutSerialOnly As Boolean)
    ' Only SnmpException is caught by this outer handler. Any other exception type raised before
    ' the inner Try below leaves the method and reaches the caller, with whatever state was set up
    ' to that point.
    Try

      '------------------------------------------------------------------------------------------------------------------
      'Inicializa os dados
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379739))

      ' DeviceHomolog is assigned before any SNMP traffic, so it holds this value even when the
      ' first read fails. All three routines here assign it from the same resource key.
      Me.DeviceHomolog = ResourceStrings.GetString(82437252)

      '--------------------------------------------------------------------------
      'Cleanup: ArrayLists
      '--------------------------------------------------------------------------
      _reportLines.Clear()
      ' Clearing happens before the first query, so whatever point a failure is reached,
      ' _reportLines holds only lines produced by this call and nothing from the previous device.
      alertasLines.Clear()

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações do Fabricante
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379712))

      Dim nSerial As String
      Dim nDate As String
      Dim nEntity As String = ResourceStrings.GetString(82364652)
      ' nDeviceType comes from the same resource key as the trace category used throughout this
      ' routine, so log entries and the stored device type carry the same text. nEntity uses one
      ' key shared by all three routines.
      Dim nDeviceType As String = ResourceStrings.GetString(82358358)

      ' The device's own serial, read first. It is repeated in every report line and passed to
      ' PollPrinterStatus, _deviceEvents, WriteXMLData and SaveInventoryReport, while
      ' _deviceSerial is a separate value already held by the class.
      nSerial = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367466))

      Dim m_TotalPages As Integer
      Dim m_TotalPagesB As Integer
      Dim nTime As String
      Dim nStatus As String

      ' Each QueryValueText call is its own SNMP request. An SnmpException from any of them jumps
      ' straight to the outer handler, before the date fields or any counter are set.
      Dim nDescription As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82439233))
      ' Description and model are kept as returned. At the save call only the description has its
      ' commas changed to '#'; the model is passed unchanged.
      Dim nModel As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442456))
      ' Every occurrence of a resource-defined substring is removed from the raw reply before
      ' HexToString decodes it. The next line does the same for a second key, and both results
      ' have their commas turned into '#' before storage.
      Dim nHexInfo1 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      Dim nHexInfo2 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      ' Commas become semicolons, so either one separates fields. With no separator, Split
      ' returns a single element, and nNetwork is then empty.
      Dim nNetworkParts As String() = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
      ' Worked example: a reply of "a,b;c" becomes "a;b;c", splits into {"a", "b", "c"}, and
      ' nNetwork is "b". Only the second field is kept, whatever follows it.
      Dim nNetwork As String = If(nNetworkParts.Length > 1, nNetworkParts(1), String.Empty)

      ' nDate and nTime are formatted from separate reads of Now with two resource patterns. nDate
      ' is embedded in every report line and passed to WriteXMLData and SaveInventoryReport, while
      ' nTime goes only to PollPrinterStatus.
      nDate = Format(Now, ResourceStrings.GetString(82439080))
      nTime = Format(Now, ResourceStrings.GetString(82413824))

      ' Unlike nDate and nTime, nData and nHora are fixed resource strings rather than values from
      ' the clock. They are used only as the last two arguments of SaveInventoryReport.
      Dim nData As String = ResourceStrings.GetString(82443000)
      Dim nHora As String = ResourceStrings.GetString(82439333)

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações da Impressora
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379703))

      ' m_TotalPages and m_TotalPagesB are the two page totals handed to every PollPrinterStatus
      ' call below, and m_TotalPages alone also goes to _deviceEvents. A read that fails with
      ' SnmpException ends the method here.
      m_TotalPages = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365557))
      Dim m_PagesA As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365784))
      m_TotalPagesB = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365748))

      ' The total is built from its own two reads, and the next two lines read the same keys again
      ' for the parts. If the device counts pages between reads, the total can differ from the sum
      ' of the parts: 100 + 50 read here gives 150, while the parts may then read 101 and 50.
      Dim m_TotalHist As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366438))
      Dim m_TotalHist_1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365965))
      Dim m_TotalHist_2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366438))

      ' Same pattern as the history total above: a sum from two reads here, then the two parts
      ' read again separately below, so these three numbers come from four queries.
      Dim m_TotalSeparated As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366386)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366337))
      Dim m_TotalSeparated_1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366386))
      Dim m_TotalSeparated_2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366337))

      Dim m_UnusedSum As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82369449))

      ' All counters are read before the first report line is added. An SnmpException while
      ' reading therefore leaves _reportLines empty.
      Dim m_Counter1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366089))
      Dim m_Counter2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366053))
      Dim m_Counter3 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366001))
      Dim m_Counter4 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367425))
      Dim m_Counter5 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367388))
      Dim m_Counter6 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367339))
      Dim m_Counter7 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365938))
      Dim m_Counter8 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367302))
      Dim m_Counter9 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367253))
      ' Each of m_Counter1 to m_Counter10 comes from its own key and is reported as read; none of
      ' them is summed or derived.
      Dim m_Counter10 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367712))

      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379679))

      ' This read also comes before the first report line, so an SnmpException here still leaves
      ' _reportLines with nothing from this call.
      nStatus = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442432))

      ' Every line is _deviceName, _deviceSerial, nDate and nSerial joined by the same separator,
      ' followed by a label string and the value. Only the label and the value vary between lines.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82436922) & CStr(m_TotalPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82443870) & CStr(m_TotalPagesB))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82443894) & CStr(m_PagesA))
      ' The combined history total is appended before its two parts, and the separated total
      ' before its parts further down, so each total line precedes the lines it sums.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437538) & CStr(m_TotalHist))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407803) & CStr(m_TotalHist_1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407778) & CStr(m_TotalHist_2))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437526) & CStr(m_TotalSeparated))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407848) & CStr(m_TotalSeparated_1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407824) & CStr(m_TotalSeparated_2))
      ' The list order follows these Add calls, not the counter numbering: the Counter3 line
      ' precedes the Counter2 line, Counter6 precedes Counter5, and Counter10 precedes Counter9.
      ' Each label key stays paired with its own counter, so any edit must keep label and value
      ' together.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367679) & CStr(m_Counter1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367651) & CStr(m_Counter3))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367629) & CStr(m_Counter2))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367604) & CStr(m_Counter4))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367583) & CStr(m_Counter6))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367548) & CStr(m_Counter5))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367514) & CStr(m_Counter7))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367494) & CStr(m_Counter8))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367982) & CStr(m_Counter10))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367948) & CStr(m_Counter9))

      ' Report lines are complete at this point. From here on, an SnmpException from a supply poll
      ' leaves all the lines above in _reportLines while skipping the alerts and the stored
      ' record.
      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379655))

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Yellow
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Magenta
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Cyan
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Black
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Black K2
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Waste
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Black
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Yellow
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Magenta
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Cyan
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, nDeviceType, nEntity, _deviceSerial, nSerial)

      ' Alertas comes from this class's own query. Eventos comes from _deviceEvents, which also
      ' receives the serial, _deviceName, _deviceSerial and m_TotalPages.
      Alertas = GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion)
      ' Alertas and Eventos are not reset at the start of this routine. If an SnmpException stops
      ' it before this point, they keep whatever an earlier call stored.
      Eventos = _deviceEvents.GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion, nSerial, _deviceName, _deviceSerial, m_TotalPages)

      ' This handler catches any exception from the XML write and the device record. A storage
      ' failure is logged through _errorLog and GravaLogError instead of reaching the caller, and
      ' the values already gathered stay in _reportLines, Alertas and Eventos.
      Try
        ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped but the error
        ' block below is still written. Because this Catch accepts any Exception, an SnmpException
        ' raised inside either call is logged here rather than by the outer trace handler.
        WriteXMLData(SnmpEntity, SnmpCommunity, SnmpVersion, nEntity, nDeviceType, nSerial, nDate)
        ' The ninth argument is always String.Empty here. The two decoded texts and the
        ' description have commas replaced with '#', so none of these three values reaches the
        ' record with a comma, and nNetwork is already one field without commas or semicolons.
        SaveInventoryReport(_deviceName, _deviceSerial, nDate, nEntity, nDeviceType, nSerial, nNetwork, nModel, String.Empty, nHexInfo1.Replace(","c, "#"c), nHexInfo2.Replace(","c, "#"c), SnmpEntity, nDescription.Replace(","c, "#"c), nData, nHora)

      Catch ex As Exception
        ' The error block has four entries: a separator, a timestamped heading, a timestamped line
        ' ending in ex.Message, and the same separator again. Both timestamps use the nDate
        ' pattern but a fresh Now, not nDate itself.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        ' GravaLogError runs once, after all four entries are in _errorLog, so it sees the whole
        ' block.
        GravaLogError()
      End Try

    Catch ex As SnmpSharpNet.SnmpException
      ' SNMP failures are only traced. Nothing is added to _errorLog, and GravaLogError is not
      ' called.
      _logger.TraceLog(ResourceStrings.GetString(82358358), ResourceStrings.GetString(82379631) & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Runs the same sequence as KyoceraInfo, with three differences: it traces under its own
  ''' category key, stores a different device type, and polls nine supplies instead of ten. It has
  ''' no Black K2 toner poll, and its black toner poll uses the same three keys as MonoDeviceInfo
  ''' rather than those in KyoceraInfo.
  ''' </summary>
  Private Sub KyoceraInfoX(ByVal SnmpEntity As String, ByVal SnmpCommunity As String, ByVal SnmpVersion As String, ByVal addHomoLogWithoutSerialOnly As Boolean)
    ' As in KyoceraInfo, only SnmpException is handled at this level. Every other exception
    ' outside the inner Try below goes back to the caller.
    Try

      '------------------------------------------------------------------------------------------------------------------
      'Inicializa os dados
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379739))

      ' Set before any query, from the same key as the other two routines.
      Me.DeviceHomolog = ResourceStrings.GetString(82437252)

      '--------------------------------------------------------------------------
      'Cleanup: ArrayLists
      '--------------------------------------------------------------------------
      _reportLines.Clear()
      ' Both shared lists are emptied first, so their content always reflects whichever routine
      ' ran last.
      alertasLines.Clear()

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações do Fabricante
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379712))

      Dim nSerial As String
      Dim nDate As String
      Dim nEntity As String = ResourceStrings.GetString(82364652)
      ' Here the device type key differs from this routine's trace category, unlike KyoceraInfo,
      ' where both come from one key.
      Dim nDeviceType As String = ResourceStrings.GetString(82358329)

      ' Same serial key as KyoceraInfo. MonoDeviceInfo reads its serial under a different key.
      nSerial = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367466))

      Dim m_TotalPages As Integer
      Dim m_TotalPagesB As Integer
      Dim nTime As String
      Dim nStatus As String

      Dim nDescription As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82439233))
      Dim nModel As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442456))
      ' The raw reply is stripped of the resource-defined substring and then decoded. Commas in
      ' the decoded text are swapped for '#' only at the save call.
      Dim nHexInfo1 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      Dim nHexInfo2 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      ' Without a comma or semicolon in the reply, nNetwork below is empty.
      Dim nNetworkParts As String() = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
      ' Example: a reply "x;y" yields {"x", "y"} and nNetwork "y", and a reply "x,y,z" becomes
      ' "x;y;z" and also yields "y".
      Dim nNetwork As String = If(nNetworkParts.Length > 1, nNetworkParts(1), String.Empty)

      nDate = Format(Now, ResourceStrings.GetString(82439080))
      nTime = Format(Now, ResourceStrings.GetString(82413824))

      Dim nData As String = ResourceStrings.GetString(82443000)
      ' Same fixed nData and nHora keys as KyoceraInfo, so both color routines store identical
      ' values in those fields.
      Dim nHora As String = ResourceStrings.GetString(82439333)

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações da Impressora
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379703))

      m_TotalPages = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365557))
      Dim m_PagesA As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365784))
      ' The two page totals read here feed every supply poll below, and m_TotalPages also feeds
      ' the event query.
      m_TotalPagesB = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365748))

      ' This total comes from its own pair of reads. The parts on the next two lines are separate
      ' reads of the same keys.
      Dim m_TotalHist As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366438))
      Dim m_TotalHist_1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365965))
      Dim m_TotalHist_2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366438))

      Dim m_TotalSeparated As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366386)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366337))
      Dim m_TotalSeparated_1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366386))
      Dim m_TotalSeparated_2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366337))

      Dim m_UnusedSum As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82369449))

      ' All counters are read before any report line is added, so an SnmpException here leaves
      ' _reportLines empty.
      Dim m_Counter1 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366089))
      Dim m_Counter2 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366053))
      Dim m_Counter3 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82366001))
      Dim m_Counter4 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367425))
      Dim m_Counter5 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367388))
      Dim m_Counter6 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367339))
      Dim m_Counter7 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365938))
      Dim m_Counter8 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367302))
      Dim m_Counter9 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367253))
      ' All ten counters use the same keys as in KyoceraInfo, so both color routines report the
      ' same set of values.
      Dim m_Counter10 As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367712))

      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379679))

      ' Read after all counters and before any report line.
      nStatus = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442432))

      ' Every line starts with the same four fields, and only the label key plus the value make
      ' each line distinct. The line order matches KyoceraInfo exactly, including the counter
      ' order.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82436922) & CStr(m_TotalPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82443870) & CStr(m_TotalPagesB))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82443894) & CStr(m_PagesA))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437538) & CStr(m_TotalHist))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407803) & CStr(m_TotalHist_1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407778) & CStr(m_TotalHist_2))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437526) & CStr(m_TotalSeparated))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407848) & CStr(m_TotalSeparated_1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82407824) & CStr(m_TotalSeparated_2))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367679) & CStr(m_Counter1))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367651) & CStr(m_Counter3))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367629) & CStr(m_Counter2))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367604) & CStr(m_Counter4))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367583) & CStr(m_Counter6))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367548) & CStr(m_Counter5))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367514) & CStr(m_Counter7))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367494) & CStr(m_Counter8))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367982) & CStr(m_Counter10))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82367948) & CStr(m_Counter9))

      ' From here on, an SnmpException keeps the report lines but skips Alertas, Eventos and the
      ' stored record.
      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379655))

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Yellow
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Magenta
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Cyan
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Black
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Waste
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Black
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Yellow
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Magenta
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, nDeviceType, nEntity, _deviceSerial, nSerial)

      '------------------------------------------------------------------------------------------------------------------
      'Drum Photoconductor Cyan
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPagesB, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, nDeviceType, nEntity, _deviceSerial, nSerial)

      ' Assigned only after all nine supply polls succeed. A failure before this point leaves both
      ' properties as an earlier call left them.
      Alertas = GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion)
      ' m_TotalPages is the only counter passed on to the event query.
      Eventos = _deviceEvents.GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion, nSerial, _deviceName, _deviceSerial, m_TotalPages)

      ' Storage failures are caught here and logged through _errorLog and GravaLogError. They do
      ' not reach the caller.
      Try
        ' If WriteXMLData throws, SaveInventoryReport does not run for this device.
        WriteXMLData(SnmpEntity, SnmpCommunity, SnmpVersion, nEntity, nDeviceType, nSerial, nDate)
        ' Same argument list as KyoceraInfo apart from nDeviceType, including the empty ninth
        ' argument and the '#' substitution for commas.
        SaveInventoryReport(_deviceName, _deviceSerial, nDate, nEntity, nDeviceType, nSerial, nNetwork, nModel, String.Empty, nHexInfo1.Replace(","c, "#"c), nHexInfo2.Replace(","c, "#"c), SnmpEntity, nDescription.Replace(","c, "#"c), nData, nHora)

      Catch ex As Exception
        ' Same four-entry block as KyoceraInfo, timestamped with fresh Now values.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        ' Called after the whole block is queued in _errorLog.
        GravaLogError()
      End Try

    Catch ex As SnmpSharpNet.SnmpException
      ' SNMP failures are only traced, with no _errorLog entry.
      _logger.TraceLog(ResourceStrings.GetString(82368191), ResourceStrings.GetString(82379631) & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Polls a monochrome device: the serial under its own key, four counters, and black toner only.
  ''' Unlike the color methods, the XML write and the device record have no handler of their own. A
  ''' failure there other than SnmpException leaves this method with no _errorLog entry.
  ''' </summary>
  Private Sub MonoDeviceInfo(ByVal SnmpEntity As String, ByVal SnmpCommunity As String, ByVal SnmpVersion As String, ByVal addHomoLogWithoutSerialOnly As Boolean)
    ' SnmpException is the only type caught here. With no inner handler, this also covers the XML
    ' write and the record, so an SNMP failure in either is traced just like a failed read.
    Try

      '------------------------------------------------------------------------------------------------------------------
      'Inicializa os dados
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379739))

      ' Same DeviceHomolog value as the color routines, assigned before any query.
      Me.DeviceHomolog = ResourceStrings.GetString(82437252)

      '--------------------------------------------------------------------------
      'Cleanup: ArrayLists
      '--------------------------------------------------------------------------
      _reportLines.Clear()
      ' Emptied before the first read, as in the color routines.
      alertasLines.Clear()

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações do Fabricante
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379712))

      Dim nSerial As String
      Dim nDate As String
      Dim nStatus As String
      Dim m_TotalPages As Integer
      Dim nEntity As String = ResourceStrings.GetString(82364652)
      ' nDeviceType uses the same key as this routine's trace category, so log entries and the
      ' stored type match.
      Dim nDeviceType As String = ResourceStrings.GetString(82358304)

      ' The serial comes from a key that neither color routine uses.
      nSerial = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82390088))

      Dim nDescription As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82439233))
      Dim nModel As String = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442456))
      ' Same decode step as the color routines, applied to the same two keys.
      Dim nHexInfo1 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      Dim nHexInfo2 As String = HexToString(QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
      ' Without a comma or semicolon in the reply, nNetwork below is empty.
      Dim nNetworkParts As String() = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
      ' Only index 1 is kept, so "p;q;r" gives "q".
      Dim nNetwork As String = If(nNetworkParts.Length > 1, nNetworkParts(1), String.Empty)

      nDate = Format(Now, ResourceStrings.GetString(82439080))
      ' nTime is declared and assigned in one step here, and it is passed only to the black toner
      ' poll.
      Dim nTime As String = Format(Now, ResourceStrings.GetString(82413824))

      ' These two fixed strings come from keys different from the color routines' nData and nHora,
      ' so the stored record differs in those fields.
      Dim nData As String = ResourceStrings.GetString(82439336)
      Dim nHora As String = ResourceStrings.GetString(82437233)

      '------------------------------------------------------------------------------------------------------------------
      'Busca informações da Impressora
      '------------------------------------------------------------------------------------------------------------------
      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379703))

      ' Only four counters are read. m_TotalPages uses the same key as in the color routines. It
      ' also goes to both page-total arguments of the toner poll and to the event query.
      m_TotalPages = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365557))
      Dim m_CounterA As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367133))
      ' m_CounterB reads the same key as the first history part in the color routines, but here it
      ' is read once and reported on its own.
      Dim m_CounterB As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82365965))
      Dim m_CounterC As Integer = QueryValueInt(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82367006))

      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379679))

      nStatus = QueryValueText(SnmpEntity, SnmpCommunity, SnmpVersion, ResourceStrings.GetString(82442432))

      ' All four values are read before the first Add, so an SnmpException in the reads above
      ' leaves _reportLines empty.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82436922) & CStr(m_TotalPages))
      ' m_CounterA is written under the label key that the color routines use for the separated
      ' total.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437526) & CStr(m_CounterA))
      ' m_CounterB is written under the label key that the color routines use for the combined
      ' history total, though here it is a single read, not a sum.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82437538) & CStr(m_CounterB))
      ' m_CounterC has a label key of its own, not shared with the color routines.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & nDate & ResourceStrings.GetString(82438990) & nSerial & ResourceStrings.GetString(82396728) & CStr(m_CounterC))

      ' The single supply poll below receives m_TotalPages in both page-total arguments, where the
      ' color routines pass m_TotalPages and m_TotalPagesB. No second total is read here.
      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379655))

      '------------------------------------------------------------------------------------------------------------------
      'Cor Toner Black
      '------------------------------------------------------------------------------------------------------------------
      PollPrinterStatus(SnmpEntity, SnmpCommunity, SnmpVersion, nTime, m_TotalPages, m_TotalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, nDeviceType, nEntity, _deviceSerial, nSerial)

      ' Reached only when the toner poll succeeds. Otherwise Alertas and Eventos keep earlier
      ' values.
      Alertas = GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion)
      Eventos = _deviceEvents.GetDeviceAlerts(SnmpEntity, SnmpCommunity, SnmpVersion, nSerial, _deviceName, _deviceSerial, m_TotalPages)

      ' WriteXMLData runs before SaveInventoryReport, so an exception from it means no record is
      ' saved for this device.
      WriteXMLData(SnmpEntity, SnmpCommunity, SnmpVersion, nEntity, nDeviceType, nSerial, nDate)
      ' The arguments follow the color routines' layout, with this routine's nDeviceType, nData
      ' and nHora.
      SaveInventoryReport(_deviceName, _deviceSerial, nDate, nEntity, nDeviceType, nSerial, nNetwork, nModel, String.Empty, nHexInfo1.Replace(","c, "#"c), nHexInfo2.Replace(","c, "#"c), SnmpEntity, nDescription.Replace(","c, "#"c), nData, nHora)

    Catch ex As SnmpSharpNet.SnmpException
      ' SNMP failures are only traced. Nothing is added to _errorLog.
      _logger.TraceLog(ResourceStrings.GetString(82358304), ResourceStrings.GetString(82379631) & ex.Message)
    End Try
  End Sub

#End Region

End Class
