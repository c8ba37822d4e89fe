' Collects counters, supply readings and alerts from one network device over SNMP and passes them
' to the class's XML and inventory writers. ProcessDeviceData2 makes one query per value through
' QueryValueText and QueryValueInt, derives extra counters from them and polls each supply with
' PollPrinterStatus. QueryDeviceSnmp12 instead packs fourteen variable bindings into a single
' SnmpSharpNet Get request and reads the answers back by position, then leaves supplies to
' QueryPrinterSupplies. Both clear the shared _reportLines and _detailLines lists, fill
' _reportLines, set DeviceHomolog, Alertas and Eventos, and only then call WriteXMLData followed
' by SaveInventoryReport.
Imports System.ServiceProcess
Imports System.Management
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Inicialização "

#End Region

#Region " XML Output Creation "

    ''' <summary>
    ''' Coleta contadores, suprimentos e alertas do dispositivo por consultas SNMP individuais e grava os dados
    ''' </summary>
    ''' <param name="Ip">Endereço IP do Dispositivo</param>
    ''' <param name="Community">Community do Dispositivo</param>
    ''' <param name="Versao">Versão do SNMP Utilizado</param>
    ''' <param name="InfoExtra">Dispositivo Utiliza Firmware ou Driver para a coleta. (normal para parâmetro false)</param>
    ''' <remarks></remarks>
    Private Sub ProcessDeviceData2(ByVal Ip As String, ByVal Community As String, ByVal Versao As String, ByVal InfoExtra As Boolean)
        ' The outer handler catches only SnmpException, so any other exception raised before the
        ' inner Try, for example from a query helper or PollPrinterStatus, leaves this method and
        ' reaches the caller.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82360644), ResourceStrings.GetString(82363957))
            ' DeviceHomolog gets a different resource string from the one QueryDeviceSnmp12
            ' assigns.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim Model As String
            Dim ImpTot As Integer
            Dim DateExect, SNMPVersion, TextVer As String
            Dim ImpCount2 As Integer
            Dim HourStart As String
            Dim CounterSum As Integer
            Dim StatusCode As String
            Dim ImpCount3, ImpCount4, ImpCount1, ImpCount5 As Integer
            ' FixedInfo1 matches the value QueryDeviceSnmp12 uses, but FixedInfo2 comes from a
            ' different resource string; both go unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim FixedInfo1 As String = ResourceStrings.GetString(82443000)
            Dim FixedInfo2 As String = ResourceStrings.GetString(82437233)

            ' Date.Now is read once for each format, so every report line and the XML share one
            ' DateExect stamp even though the queries below take time. HourStart is passed to each
            ' PollPrinterStatus call.
            DateExect = Format(Date.Now, ResourceStrings.GetString(82439080))
            HourStart = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class fields. Clearing them first stops lines left by the previous
            ' device on this instance from being mixed into this device's output.
            _reportLines.Clear()
            _detailLines.Clear()
            ' SNMPVersion and TextVer are fixed resource strings and are not derived from the
            ' Versao argument. TextVer reuses the string this method also passes as its trace
            ' source.
            SNMPVersion = ResourceStrings.GetString(82364652)
            TextVer = ResourceStrings.GetString(82360644)
            ' Each helper call is a separate SNMP round trip with the same Ip, Community and
            ' Versao. Eighteen such queries run before any supply is polled, so a slow or
            ' unreachable device delays this method many times over.
            Model = QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82390088))
            Dim DeviceInfo1 As String = QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82439233))
            Dim DeviceInfo2 As String = QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82442456))
            ' Both hex values go through HexToString here. At the SaveInventoryReport call they
            ' are stripped of two resource strings.
            Dim HexInfo1 As String = HexToString(QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82436163)))
            Dim HexInfo2 As String = HexToString(QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82436187)))
            ' InfoField is never filled in this route, so SaveInventoryReport receives an empty
            ' value where QueryDeviceSnmp12 passes the first comma-separated field of its first
            ' answer.
            Dim InfoField As String = String.Empty
            _logger.TraceLog(ResourceStrings.GetString(82360644), ResourceStrings.GetString(82379703))
            ImpTot = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82365557))
            ImpCount1 = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82365784))
            ImpCount2 = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82365748))
            ImpCount3 = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82366053))
            ImpCount4 = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82366001))
            ImpCount5 = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82369225))
            Dim ImpCount6 As Integer = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82439498))
            ' Derived counters, for example with ImpTot=1000, ImpCount3=150, ImpCount4=250,
            ' ImpCount1=300 and ImpCount2=700: PartialSum=400, Remainder=600, Diff1=150 and
            ' Diff2=450. Nothing clamps them, so if ImpCount3 exceeds ImpCount1, Diff1 is written
            ' as a negative number.
            Dim PartialSum As Integer = ImpCount4 + ImpCount3
            Dim Remainder As Integer = ImpTot - PartialSum
            Dim Diff1 As Integer = ImpCount1 - ImpCount3
            Dim Diff2 As Integer = ImpCount2 - ImpCount4
            ' CounterSum adds five separately queried counters. For example, 10+20+0+5+5 gives 45,
            ' which is written on the last report line.
            CounterSum = QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82364351))
            CounterSum = CounterSum + QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82364298))
            CounterSum = CounterSum + QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82364249))
            CounterSum = CounterSum + QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82364212))
            CounterSum = CounterSum + QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82364163))
            _logger.TraceLog(ResourceStrings.GetString(82360644), ResourceStrings.GetString(82379679))
            StatusCode = QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82442432))
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Every report line has the same prefix: device name, serial and DateExect joined by
            ' one separator string, then Model. After that come a per-counter label string and the
            ' value. The order of these Add calls sets the order of the lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82436922) & ImpTot)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82443894) & ImpCount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82443870) & ImpCount2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82380222) & ImpCount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82380196) & ImpCount4)
            ' This recomputes ImpCount4 + ImpCount3, which equals PartialSum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82380239) & (ImpCount4 + ImpCount3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82379870) & Remainder)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82380173) & Diff1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82380147) & Diff2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82437526) & ImpCount5)
            ' This value is ImpTot minus ImpCount5. For example, 1000 - 120 gives 880.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82437538) & (ImpTot - ImpCount5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82381431) & ImpCount6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82437485) & CounterSum)
            _logger.TraceLog(ResourceStrings.GetString(82360644), ResourceStrings.GetString(82379655))

            ' PollPrinterStatus is called once for each supply, twelve times in all: four toner
            ' colors, four drum colors, then fuser, waste toner and two transfer parts with
            ' Color_Na. Each call gets its own three resource strings plus the shared HourStart,
            ' ImpTot, ImpCount2, TextVer, SNMPVersion, serial and model.
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, TextVer, SNMPVersion, _deviceSerial, Model)
            ' These two _dh members are converted with CStr, while the other calls pass their _dh
            ' supply member directly.
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, TextVer, SNMPVersion, _deviceSerial, Model)
            PollPrinterStatus(Ip, Community, Versao, HourStart, ImpTot, ImpCount2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, TextVer, SNMPVersion, _deviceSerial, Model)

            ' Alertas comes from this class's GetDeviceAlerts, and Eventos comes from
            ' _deviceEvents, which also receives model, name, serial and ImpTot. Both are assigned
            ' before the writers run.
            Alertas = GetDeviceAlerts(Ip, Community, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, Versao, Model, _deviceName, _deviceSerial, ImpTot)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. The failure is written to
            ' _errorLog as four lines (a separator, a timestamped header, a timestamped message
            ' and a closing separator), GravaLogError is called, and the method then returns
            ' normally.
            Try
                WriteXMLData(Ip, Community, Versao, SNMPVersion, TextVer, Model, DateExect)
                ' Two resource strings are removed from InfoField, HexInfo1 and HexInfo2, and one
                ' of them is the same separator that joins the report line fields. DeviceInfo1 and
                ' DeviceInfo2 are passed unstripped, DeviceInfo2 in eighth place and DeviceInfo1
                ' in thirteenth. The status argument is String.Empty.
                SaveInventoryReport(_deviceName, _deviceSerial, DateExect, SNMPVersion, TextVer, Model, InfoField.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), DeviceInfo2, String.Empty, HexInfo1.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), HexInfo2.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), Ip, DeviceInfo1, FixedInfo1, FixedInfo2)
            Catch exc As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SnmpException from any step is only traced with its message. Nothing is added to
            ' _errorLog, and whatever was already added to _reportLines stays there.
            _logger.TraceLog(ResourceStrings.GetString(82360644), ResourceStrings.GetString(82368734) & ex.Message)
        End Try
    End Sub

#End Region

#Region " SNMP with SnmpSharpNet "

    ''' <summary>
    ''' Coleta contadores, status e suprimentos do dispositivo em uma única requisição SNMP
    ''' </summary>
    ''' <param name="Ip">Endereço IP do dispositivo</param>
    ''' <param name="Community">Community do dispositivo</param>
    ''' <param name="Versao">Versão do SNMP utilizado</param>
    ''' <param name="InfoExtra">Dispositivo Utiliza Firmware ou Driver para a coleta. (normal para parâmetro false)</param>
    ''' <remarks></remarks>
    Private Sub QueryDeviceSnmp12(ByVal Ip As String, ByVal Community As String, ByVal Versao As String, ByVal InfoExtra As Boolean)
        ' The whole method runs inside one catch-all handler, so a timeout, a short or non-numeric
        ' answer or a failed cast ends the collection with two trace lines. No XML or inventory
        ' data is then written for the device.
        _logger.TraceLog(Ip, ResourceStrings.GetString(82362824))
        Try
            Dim Result As Object
            Dim RequestPdu As Pdu
            Dim Model, DateExect, Status, TextVer, SNMPVersion, StatusCode As String
            Dim Param As AgentParameters
            Dim DeviceInfo1, DeviceInfo2, HexInfo1, HexInfo2 As String
            Dim InfoFields() As String
            Dim ImpTot As Integer
            Dim FixedInfo1, FixedInfo2 As String
            Dim ImpCount2, ImpCount1 As Integer
            ' The community goes into SnmpSharpNet's OctetString and AgentParameters. The trace
            ' shows "****" instead of the real community.
            Dim CommunityString As New OctetString(Community)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82362783) & "****")
            Param = New AgentParameters(CommunityString)
            FixedInfo1 = ResourceStrings.GetString(82443000)
            ' FixedInfo2 differs from the resource string ProcessDeviceData2 uses, while
            ' FixedInfo1 is the same.
            FixedInfo2 = ResourceStrings.GetString(82439333)
            DateExect = Format(Date.Now, ResourceStrings.GetString(82439080))
            _detailLines.Clear()
            _reportLines.Clear()
            DeviceHomolog = ResourceStrings.GetString(82362575)

            ' Versao is upper-cased and trimmed before it is matched against three resource
            ' strings that select Ver1, Ver2 or Ver3. If no case matches, Param.Version keeps its
            ' AgentParameters default. Result is replaced by the return value of Target.Request in
            ' any case.
            Select Case Versao.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Param.Version = Global.SnmpSharpNet.SnmpVersion.Ver1
                    Result = New SnmpV1Packet()
                    _logger.TraceLog(Ip, ResourceStrings.GetString(82362752) & Versao)
                Case ResourceStrings.GetString(82414568)
                    Param.Version = Global.SnmpSharpNet.SnmpVersion.Ver2
                    Result = New SnmpV2Packet()
                    _logger.TraceLog(Ip, ResourceStrings.GetString(82362752) & Versao)
                Case ResourceStrings.GetString(82414564)
                    Param.Version = Global.SnmpSharpNet.SnmpVersion.Ver3
                    Result = New SnmpV3Packet()
                    _logger.TraceLog(Ip, ResourceStrings.GetString(82362752) & Versao)
            End Select

            Dim AgentIp As New IpAddress(Ip)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82362740) & Ip)
            ' SnmpSharpNet's UdpTarget takes peer address, port, timeout in milliseconds and retry
            ' count here: UDP port 161, a 2000 ms timeout and 1 retry. The library IpAddress is
            ' cast to System.Net.IPAddress for this constructor.
            Dim Target As New UdpTarget(CType(AgentIp, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU carries fourteen bindings. Their order is what the reads below rely on:
            ' index 0 feeds InfoParts, 1 Model, 2 DeviceInfo1, 3 DeviceInfo2, 4 and 5 the hex
            ' values, 6 StatusCode, 7 ImpTot, 8 ImpCount2, 9 ImpCount1 and 10 to 13 ImpCount6 to
            ' ImpCount9. Inserting or reordering a binding means shifting those indexes.
            RequestPdu = New Pdu(PduType.Get)
            RequestPdu.VbList.Add(ResourceStrings.GetString(82412659))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            _logger.TraceLog(Ip, ResourceStrings.GetString(82362724))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82365557))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82365748))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82365784))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82363507))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82363895))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82369724))
            ' Finally closes the UDP target even when Request throws. The exception then goes on
            ' to the outer catch.
            Try
                Result = Target.Request(RequestPdu, Param)
            Finally
                Target.Close()
            End Try
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363123))

            SNMPVersion = ResourceStrings.GetString(82364652)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363102) & SNMPVersion)
            ' Each answer is read by late binding through three nested CallByName property gets
            ' whose names come from resource strings. The middle get is indexed by the binding
            ' position. The first answer's text is split on ';', so for example "a;b,c" gives
            ' InfoParts {"a", "b,c"}.
            Dim InfoParts() As String = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            TextVer = ResourceStrings.GetString(82360608)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82396346) & TextVer)
            Model = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim()
            _logger.TraceLog(Ip, ResourceStrings.GetString(82440068) & Model)
            DeviceInfo1 = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363075) & DeviceInfo1)
            DeviceInfo2 = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363058) & DeviceInfo2)
            HexInfo1 = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _logger.TraceLog(Ip, ResourceStrings.GetString(82396269) & HexInfo1)
            HexInfo2 = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363043) & HexInfo2)
            ' InfoParts(1) needs at least one ';' in the first answer, otherwise an
            ' IndexOutOfRangeException reaches the outer catch. Continuing the example, "b,c"
            ' gives InfoFields {"b", "c"}, and only InfoFields(0) is used later.
            InfoFields = InfoParts(1).Trim().Split(","c)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82354883) & InfoFields(0))
            Dim DeviceIp As String = Ip
            _logger.TraceLog(Ip, ResourceStrings.GetString(82440085) & DeviceIp)

            Status = String.Empty
            ' The status code is mapped through five pairs of resource strings. A code that
            ' matches none leaves Status as String.Empty, and that empty value is then traced and
            ' saved.
            StatusCode = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(Ip, ResourceStrings.GetString(82396235) & Status)

            ' CInt is applied to each answer's text, so any counter answer that is not numeric
            ' text throws InvalidCastException. The method then stops before any report line is
            ' added.
            ImpTot = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ImpCount2 = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ImpCount1 = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ImpCount6 As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ImpCount7 As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ImpCount8 As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ImpCount9 As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Unlike ProcessDeviceData2, this route does not fetch the two counters that make up
            ' Remainder. Its second line therefore carries ImpTot under the label
            ' ProcessDeviceData2 uses for Remainder.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82436922) & ImpTot)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82379870) & ImpTot)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82443894) & ImpCount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82443870) & ImpCount2)
            ' ImpCount7 to ImpCount9 appear only in this route, each under its own label.
            ' ImpCount6 shares its label with ProcessDeviceData2.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82369672) & ImpCount7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82369646) & ImpCount8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82369613) & ImpCount9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateExect & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82381431) & ImpCount6)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363027))

            ' Supplies come from QueryPrinterSupplies, which receives ImpCount2 and ImpCount1,
            ' instead of the per-supply PollPrinterStatus calls of the other route.
            QueryPrinterSupplies(Ip, Community, Versao, Model, TextVer, ImpCount2, ImpCount1)
            ' Alerts and events are fetched exactly as in ProcessDeviceData2 and are assigned
            ' before the writers run.
            Alertas = GetDeviceAlerts(Ip, Community, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, Versao, Model, _deviceName, _deviceSerial, ImpTot)
            _logger.TraceLog(Ip, ResourceStrings.GetString(82362929))
            _logger.TraceLog(Ip, ResourceStrings.GetString(82362898))

            ' Every value is traced before WriteXMLData and SaveInventoryReport, so a failure in
            ' either still leaves its inputs in the trace. The failure itself is only traced and
            ' is not added to _errorLog.
            Try
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363361))
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363334) & Ip)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82362783) & "****")
                _logger.TraceLog(Ip, ResourceStrings.GetString(82354934) & SNMPVersion)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82396346) & TextVer)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82440068) & Model)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363305) & DateExect)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363293))
                WriteXMLData(Ip, Community, Versao, SNMPVersion, TextVer, Model, DateExect)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363261))
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363223) & _deviceName)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363207) & _deviceSerial)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363305) & DateExect)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82354934) & SNMPVersion)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82396346) & TextVer)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82440068) & Model)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82354883) & InfoFields(0).Trim())
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363058) & DeviceInfo2)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363191) & Status)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82396269) & HexInfo1)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82396251) & HexInfo2)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363334) & Ip)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363075) & DeviceInfo1)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363163) & FixedInfo1)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363139) & FixedInfo2)
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363636))
                ' This route passes SNMPVersion, TextVer, Model and InfoFields(0) trimmed,
                ' together with the mapped Status. HexInfo1 and HexInfo2 are passed without the
                ' separator stripping ProcessDeviceData2 applies.
                SaveInventoryReport(_deviceName, _deviceSerial, DateExect, SNMPVersion.Trim(), TextVer.Trim(), Model.Trim(), InfoFields(0).Trim(), DeviceInfo2, Status, HexInfo1, HexInfo2, Ip, DeviceInfo1, FixedInfo1, FixedInfo2)
            Catch exc As Exception
                _logger.TraceLog(Ip, ResourceStrings.GetString(82363593))
                _logger.TraceLog(Ip, exc.Message)
            End Try

        Catch ex As Exception
            ' The catch-all also covers SnmpException from Target.Request. If the failure happens
            ' after the report lines are added, they remain in _reportLines until the next
            ' collection clears them.
            _logger.TraceLog(Ip, ResourceStrings.GetString(82363566))
            _logger.TraceLog(Ip, ex.Message)
        End Try
    End Sub

#End Region

End Class
