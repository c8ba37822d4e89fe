' Polls one network printer over SNMP and turns its counters and supply readings into report
' lines, samples, an XML write, a saved inventory report and refreshed alerts. The five Collect
' methods follow the same path with different queries. Each clears the shared _reportLines list,
' reads identity text and integer counters through QueryValueText and QueryValueInt, and appends
' one line per counter. It then passes per-supply readings to a sample reader, writes XML, saves
' the report, and finally assigns Alertas and Eventos. _deviceName and _deviceSerial are only read
' here, so they must already hold the current printer before any Collect method is called.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet
Imports TorneRo.Resources.Library


Partial Public Class GetData

#Region "GLL"

    ''' <summary>
    ''' Reads one fixed model string, a device text and six integer counters, and builds five or six
    ''' report lines. It passes three supply readings to ReadSnmpSampleRounded, saves, and then
    ''' refreshes alerts and events. An SnmpException at any step skips everything after it.
    ''' </summary>
    Private Sub CollectCounterData(ByVal strPrinter_IP As String, ByVal strCommunity As String, ByVal strVersion As String)

        Try
            Dim Device_Info, now_hst As String
            Dim Total_Pages As Integer
            Dim Model, now_hst_odbc, Max_Capa_Impr As String
            ' Report_Tag and Report_Type are used only by the SaveInventoryReport call at the end.
            ' Each Collect method picks its own pair of these resource strings.
            Dim Report_Tag As String = ResourceStrings.GetString(82439336)
            Dim Report_Type As String = ResourceStrings.GetString(82439333)
            ' now_hst stamps every report line, the XML write and the save. now_hst_odbc uses a
            ' different format and goes only to the sample readers. Each is formatted from its own
            ' DateTime.Now read.
            now_hst = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            now_hst_odbc = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is a field shared by all Collect methods. Clearing it first means that,
            ' after this run, it holds only this printer's lines. If a query below throws, the
            ' list stays empty because no line has been added yet.
            _reportLines.Clear()
            Model = ResourceStrings.GetString(82384761)
            ' Every query sends the same address, community and version; only the key string
            ' changes. The first query that raises SnmpException stops all later queries.
            Device_Info = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387172))
            Total_Pages = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387072))
            Dim Counter_2 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387112))
            Dim Counter_3 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82393332))
            Dim Counter_4 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82391206))
            Dim Counter_5 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387688))
            QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82386978))
            Dim Counter_6 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387216))
            Max_Capa_Impr = ResourceStrings.GetString(82390056)

            ' Every line has the same shape: device name, serial, now_hst and Device_Info joined
            ' by one separator string, then a per-counter label string and the integer. The &
            ' operator turns the integer into its decimal text. For example, with Total_Pages =
            ' 12345 the line ends with the label followed by 12345.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82436922) & Total_Pages)
            ' Lines appear in the order they are added here, not the order in which the counters
            ' were queried. Counter_5 comes before Counter_2.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82437526) & Counter_5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82380239) & Counter_2)
            ' String.Equals is an ordinal, case-sensitive comparison. So the Counter_3 line is
            ' added only when _deviceName matches the resource string exactly. A match yields six
            ' lines; any other name yields five.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82379870) & Counter_3)
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82391166) & Counter_4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82437485) & Counter_6)

            ' Each call covers one supply, identified by its three key strings and two _dh values.
            ' This variant passes Total_Pages in both counter positions, where the other
            ' sample-reading methods pass Total_Pages and then Diff_Counter.
            ReadSnmpSampleRounded(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Total_Pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSampleRounded(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Total_Pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSampleRounded(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Total_Pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)

            ' The inner Try catches every exception, so a failed XML write or save is logged and
            ' polling still goes on to alerts and events. If WriteXMLData throws, SaveInventoryReport
            ' is skipped for this device.
            Try
                WriteXMLData(strPrinter_IP, strCommunity, strVersion, Max_Capa_Impr, Model, Device_Info, now_hst)
                SaveInventoryReport(_deviceName, _deviceSerial, now_hst, Max_Capa_Impr, Model, Device_Info, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, strPrinter_IP, String.Empty, Report_Tag, Report_Type)
            Catch ex As System.Exception
                ' The four entries are framed by the same marker string at the start and end. Each
                ' timestamp comes from a fresh DateTime.Now in the now_hst format. GravaLogError
                ' runs only after all entries are in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are reached only if no SnmpException occurred above. After an
            ' SNMP failure they keep whatever values the previous call left.
            Alertas = GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion)
            ' The event lookup receives the same Total_Pages, Device_Info, name and serial that
            ' head the report lines.
            Eventos = _deviceEvents.GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion, Device_Info, _deviceName, _deviceSerial, Total_Pages)


        Catch ex As SnmpException
            ' Only SnmpException is handled here. An exception of any other type raised outside
            ' the inner Try leaves the method. Unlike the inner handler, this block also logs the
            ' printer address, so the log shows which device failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strPrinter_IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
    ''' <summary>
    ''' Maps a status code to text, reads a total and a partial counter and their difference, plus
    ''' four more counters, and builds eight report lines. It then takes eleven supply samples
    ''' through ReadSnmpSample before saving and refreshing alerts.
    ''' </summary>
    Private Sub CollectSupplyLevels(ByVal strPrinter_IP As String, ByVal strCommunity As String, ByVal strVersion As String)

        Try
            Dim Device_Info As String
            Dim Total_Pages As Integer
            Dim Model As String
            Dim Diff_Counter As Integer
            Dim now_hst_odbc, now_hst, Status_Text, Status_Code, Max_Capa_Impr As String
            Dim Total_Counter, Partial_Counter As Integer
            Dim octetCommunity As OctetString = New OctetString(strCommunity)
            Dim agentParams As New AgentParameters(octetCommunity)
            Dim Report_Tag As String = ResourceStrings.GetString(82443000)
            Dim Report_Type As String = ResourceStrings.GetString(82437233)
            now_hst = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            now_hst_odbc = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Model = ResourceStrings.GetString(82384737)
            Device_Info = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387172))
            Dim Device_Text1 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82390491))
            Dim Device_Text2 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim Device_Text3 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            ' Status_Code is the raw text from the printer. Only the five codes matched below
            ' produce a Status_Text.
            Status_Code = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82436187))
            QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82436163))
            Status_Text = String.Empty
            ' The first matching Case wins, and there is no Case Else. An unmatched or empty code
            ' leaves Status_Text as String.Empty, which is what SaveInventoryReport then receives.
            ' For example, a code equal to the third Case string sets Status_Text to that case's
            ' paired resource string.
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Text = ResourceStrings.GetString(82436943)
            End Select
            Max_Capa_Impr = ResourceStrings.GetString(82390056)
            ' Total_Counter is a copy of Total_Pages, so the first and fourth report lines carry
            ' the same number.
            Total_Pages = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387018))
            Total_Counter = Total_Pages
            Partial_Counter = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82394688))
            ' For example, a total of 48210 and a partial of 47900 give Diff_Counter = 310. A
            ' partial larger than the total gives a negative value, which passes unchanged into
            ' the report line and every ReadSnmpSample call.
            Diff_Counter = Total_Counter - Partial_Counter
            Dim Counter_3 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82391140))
            Dim Counter_4 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82391100))
            Dim Counter_5 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82394039))
            Dim Counter_6 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82393999))

            ' The eight lines are always added in this order: total, partial, difference, the
            ' total again under another label, then Counter_3 through Counter_6.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82436922) & Total_Counter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82443894) & Partial_Counter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82443870) & Diff_Counter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82388777) & Total_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82394916) & Counter_3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82394885) & Counter_4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82391060) & Counter_5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82391540) & Counter_6)

            ' There are eleven calls, one per supply and color pair, run in order. Each receives
            ' Total_Pages and Diff_Counter in the two counter positions. An SnmpException in one
            ' call skips the remaining calls, the save and the alert refresh.
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)

            ' Compared with CollectCounterData, this save fills three more positions:
            ' Device_Text1, Device_Text3 and Status_Text where that method passes String.Empty,
            ' and Device_Text2 after the address.
            Try
                WriteXMLData(strPrinter_IP, strCommunity, strVersion, Max_Capa_Impr, Model, Device_Info, now_hst)
                SaveInventoryReport(_deviceName, _deviceSerial, now_hst, Max_Capa_Impr, Model, Device_Info, Device_Text1, Device_Text3, Status_Text, String.Empty, String.Empty, strPrinter_IP, Device_Text2, Report_Tag, Report_Type)
            Catch ex As System.Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try
            ' Runs even if the XML write or save failed, because the inner handler swallows that
            ' exception.
            Alertas = GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion, Device_Info, _deviceName, _deviceSerial, Total_Pages)


        Catch ex As SnmpException
            ' This block writes the same five-entry log as the other outer handlers, including the
            ' printer address.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strPrinter_IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub
    ''' <summary>
    ''' Differs from the other Collect methods in several ways. There is no inner Try, the report is
    ''' saved before the XML is written, and the total is fixed at 0 instead of queried. An
    ''' SnmpException goes to _logger.TraceLog rather than to _errorLog.
    ''' </summary>
    Private Sub CollectPageCount(ByVal strPrinter_IP As String, ByVal strCommunity As String, ByVal strVersion As String)
        Try
            Dim Device_Info As String
            Dim Total_Pages As Integer
            Dim now_hst, Model, Max_Capa_Impr As String
            Dim Report_Tag As String = ResourceStrings.GetString(82443000)
            Dim Report_Type As String = ResourceStrings.GetString(82439333)
            now_hst = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            Model = ResourceStrings.GetString(82391508)
            ' Device_Info here comes from a different key than the one the other four methods use.
            Device_Info = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387537))
            Dim Device_Text1 As String = String.Empty
            Dim Device_Text2 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim Device_Text3 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            ' CanonWebCounter_Page takes only the address, not the SNMP community or version. CStr
            ' turns its result into text.
            Dim Web_Counter As String = CStr(CanonWebCounter_Page(strPrinter_IP))
            Max_Capa_Impr = ResourceStrings.GetString(82390056)
            ' Total_Pages is not queried. So the single report line ends in 0, and both
            ' ReadInkLevels and the event lookup receive 0.
            Total_Pages = 0

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82436922) & Total_Pages)

            ' ReadInkLevels receives Total_Pages in both counter positions, so both get 0 here.
            ReadInkLevels(strPrinter_IP, strCommunity, strVersion, Model, Device_Info, Total_Pages, Total_Pages)
            ' Because the save comes first, a failure in WriteXMLData happens after the report is
            ' already saved. Any exception other than SnmpException from either call leaves the
            ' method. An SnmpException from either call also skips the alert and event refresh.
            SaveInventoryReport(_deviceName, _deviceSerial, now_hst, Max_Capa_Impr, Model, Device_Info, Device_Text1, Device_Text3, String.Empty, String.Empty, String.Empty, strPrinter_IP, Device_Text2, Report_Tag, Report_Type)
            WriteXMLData(strPrinter_IP, strCommunity, strVersion, Max_Capa_Impr, Model, Device_Info, now_hst)
            Alertas = GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion, Device_Info, _deviceName, _deviceSerial, Total_Pages)

        Catch ex As SnmpException
            ' Two trace entries are written, keyed by the address plus a suffix string: a fixed
            ' message, then ex.Message. Nothing is added to _errorLog, and GravaLogError is not
            ' called.
            _logger.TraceLog(strPrinter_IP & ResourceStrings.GetString(82391486), ResourceStrings.GetString(82391459))
            _logger.TraceLog(strPrinter_IP & ResourceStrings.GetString(82391486), ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a status code to text and reads four integer counters into four report lines. It then
    ''' hands counter collection to QueryPrinterCountersWithFallback instead of per-supply sample
    ''' calls, before saving and refreshing alerts.
    ''' </summary>
    Private Sub CollectStatusCounters(ByVal strPrinter_IP As String, ByVal strCommunity As String, ByVal strVersion As String)
        Try
            Dim Device_Info, now_hst, Status_Text, Status_Code As String
            Dim Total_Pages As Integer
            Dim Model, Max_Capa_Impr As String
            Dim octetCommunity As OctetString = New OctetString(strCommunity)
            Dim agentParams As New AgentParameters(octetCommunity)
            Dim Report_Tag As String = ResourceStrings.GetString(82439336)
            Dim Report_Type As String = ResourceStrings.GetString(82437233)
            now_hst = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            Model = ResourceStrings.GetString(82384691)
            Device_Info = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387172))
            Dim Device_Text1 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82390491))
            Dim Device_Text2 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim Device_Text3 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            Status_Code = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            Status_Text = String.Empty
            ' Same five-way mapping as in CollectSupplyLevels. An unmatched code leaves
            ' Status_Text empty for the save.
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Text = ResourceStrings.GetString(82436943)
            End Select
            ' These counter keys are specific to this method; the other variants use different
            ' ones.
            Total_Pages = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82388216))
            Dim Counter_2 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82388190))
            Dim Counter_3 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82388148))
            Dim Counter_4 As Integer = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387648))
            Max_Capa_Impr = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82436922) & Total_Pages)
            ' The labels reuse strings from CollectCounterData: Counter_2 takes the label used
            ' there for Counter_5, and Counter_4 the one used for Counter_6.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82437526) & Counter_2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82437538) & Counter_3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82437485) & Counter_4)

            ' Total_Pages is passed in both counter positions. An SnmpException from this call
            ' skips the XML write, the save and the alert refresh.
            QueryPrinterCountersWithFallback(strPrinter_IP, strCommunity, strVersion, Model, Device_Info, Total_Pages, Total_Pages)

            ' Any exception from the XML write or save is logged here, so alerts and events are
            ' still refreshed.
            Try
                WriteXMLData(strPrinter_IP, strCommunity, strVersion, Max_Capa_Impr, Model, Device_Info, now_hst)
                SaveInventoryReport(_deviceName, _deviceSerial, now_hst, Max_Capa_Impr, Model, Device_Info, Device_Text1, Device_Text3, Status_Text, String.Empty, String.Empty, strPrinter_IP, Device_Text2, Report_Tag, Report_Type)
            Catch ex As System.Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Reached only if every SNMP query above succeeded; otherwise Alertas and Eventos keep
            ' their earlier values.
            Alertas = GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion, Device_Info, _deviceName, _deviceSerial, Total_Pages)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strPrinter_IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same status mapping, total and partial counters, and eleven ReadSnmpSample calls as
    ''' CollectSupplyLevels. It writes only three report lines, and reads Device_Text2 from a
    ''' different key.
    ''' </summary>
    Private Sub CollectTonerReadings(ByVal strPrinter_IP As String, ByVal strCommunity As String, ByVal strVersion As String)
        Try
            Dim Device_Info, Model As String
            Dim Total_Pages, Diff_Counter As Integer
            Dim now_hst_odbc, Status_Text, now_hst, Status_Code, Max_Capa_Impr As String
            Dim Total_Counter, Partial_Counter As Integer
            Dim octetCommunity As OctetString = New OctetString(strCommunity)
            Dim agentParams As New AgentParameters(octetCommunity)
            Dim Report_Tag As String = ResourceStrings.GetString(82443000)
            Dim Report_Type As String = ResourceStrings.GetString(82437233)
            now_hst = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            now_hst_odbc = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Model = ResourceStrings.GetString(82384666)
            Device_Info = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387172))
            Dim Device_Text1 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82390491))
            ' This key differs from the one CollectSupplyLevels and CollectStatusCounters use for
            ' Device_Text2.
            Dim Device_Text2 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82393683))
            Dim Device_Text3 As String = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            Status_Code = QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82436187))
            QueryValueText(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82436163))
            Status_Text = String.Empty
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Text = ResourceStrings.GetString(82436943)
            End Select
            Max_Capa_Impr = ResourceStrings.GetString(82390056)
            Total_Pages = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82387018))
            Total_Counter = Total_Pages
            Partial_Counter = QueryValueInt(strPrinter_IP, strCommunity, strVersion, ResourceStrings.GetString(82394688))
            ' As in CollectSupplyLevels, Diff_Counter is total minus partial and can be negative
            ' when the partial counter is larger.
            Diff_Counter = Total_Counter - Partial_Counter

            ' Only the total, partial and difference lines are written. Unlike
            ' CollectSupplyLevels, no extra counters are queried.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82436922) & Total_Counter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82443894) & Partial_Counter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & now_hst & ResourceStrings.GetString(82438990) & Device_Info & ResourceStrings.GetString(82443870) & Diff_Counter)

            ' The key strings and supply and color pairs match CollectSupplyLevels one for one and
            ' in the same order. A change to one list usually needs the same change in the other.
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)
            ReadSnmpSample(strPrinter_IP, strCommunity, strVersion, now_hst_odbc, Total_Pages, Diff_Counter, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, Model, ResourceStrings.GetString(82390056), _deviceSerial, Device_Info)

            ' An exception from WriteXMLData skips SaveInventoryReport. Either failure is logged,
            ' and the method goes on to refresh alerts and events.
            Try
                WriteXMLData(strPrinter_IP, strCommunity, strVersion, Max_Capa_Impr, Model, Device_Info, now_hst)
                SaveInventoryReport(_deviceName, _deviceSerial, now_hst, Max_Capa_Impr, Model, Device_Info, Device_Text1, Device_Text3, Status_Text, String.Empty, String.Empty, strPrinter_IP, Device_Text2, Report_Tag, Report_Type)

            Catch ex As System.Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try
            ' Reached only if no SnmpException occurred above, so Alertas and Eventos reflect this
            ' printer only after a fully successful run of queries.
            Alertas = GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strPrinter_IP, strCommunity, strVersion, Device_Info, _deviceName, _deviceSerial, Total_Pages)


        Catch ex As SnmpException
            ' Same five-entry SNMP failure log as the other outer handlers. Exceptions of other
            ' types are not caught here.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strPrinter_IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

#End Region


End Class
